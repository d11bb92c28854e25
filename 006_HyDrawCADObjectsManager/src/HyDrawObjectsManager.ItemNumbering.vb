Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawSystem
Imports HyDrawCAD_InsertSymbol
Imports System
Imports HyDrawCAD2022_Utility
Imports HyDrawCAD_Connections
Imports Autodesk.AutoCAD

Partial Public Class HyDrawObjectsManager
    Implements IExtensionApplication

    ''' <summary>
    ''' Adds AppName to the drawing's registered-application table unless it is already there;
    ''' extended data can only be attached under a registered application name, so this must run
    ''' before any buffer built by GetBufferFromString is written. The table is opened through
    ''' ObjectId.GetObject, which uses the database's top transaction, so oTrans should be that
    ''' active transaction and the document must allow writing.
    ''' </summary>
    Friend Shared Sub RegisterXDataApp(ByVal acDocument As Document, ByVal oTrans As Transaction, ByVal AppName As String)
        Dim acRegAppTbl As RegAppTable
        acRegAppTbl = acDocument.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
        If acRegAppTbl.Has(AppName) = False Then
            Dim acRegAppTblRec As New RegAppTableRecord
            acRegAppTblRec.Name = AppName
            acRegAppTbl.Add(acRegAppTblRec)
            oTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
        End If
    End Sub

    ''' <summary>
    ''' Packs Str into an extended-data buffer: a 1001 entry naming AppName, then the UTF-8 bytes of
    ''' Str split into 1004 binary chunks of at most 127 bytes each. Reading it back means joining
    ''' the 1004 chunks in order and decoding them as UTF-8. For an empty Str the buffer holds only
    ''' the 1001 entry.
    ''' </summary>
    Friend Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As ResultBuffer
        Dim res As New ResultBuffer
        res.Add(New TypedValue(1001, AppName))
        Dim enc As New System.Text.UTF8Encoding()
        Dim StrByte() As Byte
        ' Fixed 127-byte chunk buffer used for every full chunk; it is resized only for the final,
        ' shorter chunk.
        Dim strByte1(126) As Byte
        Dim intPos As Integer = 0
        StrByte = enc.GetBytes(Str)
        ' Pass count comes from CInt, which rounds. For 300 bytes, 299/127 = 2.35 rounds to 2,
        ' giving passes 0 to 2: two full chunks of 127, then 46 bytes. For 127 bytes, 126/127
        ' rounds to 1, giving two passes; the second finds intPos = 127 and the ElseIf guard adds
        ' nothing.
        For i = 0 To CInt((StrByte.Length - 1) / 127)
            ' Strict "less than" means a remainder of exactly 127 bytes falls to the ElseIf
            ' branch. It is then copied into a buffer sized to the remaining length rather than
            ' into the shared buffer.
            If intPos < (StrByte.Length - 127) Then
                Array.Copy(StrByte, intPos, strByte1, 0, 127)
                res.Add(New TypedValue(1004, strByte1))
                intPos += 127
            ElseIf intPos < StrByte.Length Then
                ' Byte count still unread; always between 1 and 127 here, so the ReDim below never
                ' sizes the buffer to zero.
                Dim intBufInt As Integer = StrByte.Length - intPos
                ReDim strByte1(intBufInt - 1)
                Array.Copy(StrByte, intPos, strByte1, 0, intBufInt)
                res.Add(New TypedValue(1004, strByte1))
                ' Moving past the end makes every later pass skip both branches.
                intPos += 127
            End If
        Next
        Return res
    End Function

    ''' <summary>
    ''' Builds a system model from the entities inside the block definition of the given sub-system
    ''' block reference. Each entity is classified and handed to the AddPort, AddEnvelope,
    ''' AddConnection or AddComponent helper. Returns Nothing on any exception, so callers must
    ''' check for Nothing before use.
    ''' </summary>
    Public Shared Function GetHyDrawSystemForSubSystem(SubSystemObjectID As ObjectId) As HyDSystem
        Dim acTrans As Transaction = ActiveDWGDocument.Database.TransactionManager.StartTransaction()
        Dim HyDrawSystem As New HyDSystem
        Try
            ' Throws, and so yields Nothing, if SubSystemObjectID is not a block reference.
            Dim oSubSystemRef As BlockReference = CType(acTrans.GetObject(SubSystemObjectID, OpenMode.ForRead), BlockReference)
            Dim oSubSystemDef As BlockTableRecord = CType(acTrans.GetObject(oSubSystemRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
            ' Walks the definition's entity IDs, not the reference, so every entity inside the
            ' sub-system is visited once.
            Dim btrIter As BlockTableRecordEnumerator = oSubSystemDef.GetEnumerator
            Dim acSymProp As New SymbolProperty(ActiveDWGDocument)
            Dim acConnProp As New ConnectionProperties(ActiveDWGDocument)

            Do While btrIter.MoveNext
                Dim oEnt As Entity = acTrans.GetObject(btrIter.Current, OpenMode.ForRead)
                ' Block references that are not valid symbols, and valid symbols flagged as
                ' non-components, are skipped entirely.
                If TypeOf oEnt Is BlockReference Then
                    If acSymProp.IsValidSymbol(oEnt) = True Then
                        Dim strComponentType As String = acSymProp.GetComponentType(oEnt)
                        If acSymProp.IsNoneComponentSymbol(oEnt) = False Then
                            ' Order of the tests decides the category. A "PORT" component type
                            ' wins even if the symbol would also test as an envelope or connector,
                            ' and AddComponent receives only what matched none of them. The
                            ' comparison is case-insensitive.
                            If strComponentType.ToUpperInvariant = "PORT" Then
                                AddPort(HyDrawSystem, oEnt, acSymProp)
                            ElseIf acSymProp.IsEnvelope(oEnt) = True Then
                                AddEnvelope(HyDrawSystem, oEnt, acSymProp)
                            ElseIf acSymProp.IsHyDrawConnector(oEnt) = True Then
                                AddConnection(HyDrawSystem, oEnt, acConnProp)
                            Else
                                AddComponent(HyDrawSystem, oEnt, acSymProp)
                            End If
                        End If
                    End If
                ElseIf TypeOf oEnt Is Polyline Then
                    If acConnProp.IsValidConnectionLine(oEnt) = True Then
                        AddConnection(HyDrawSystem, oEnt, acConnProp)
                    ElseIf acSymProp.IsEnvelope(oEnt) = True Then
                        AddEnvelope(HyDrawSystem, oEnt, acSymProp)
                    End If
                End If
                oEnt.Dispose()
                oEnt = Nothing
            Loop
            ' Commit is needed even though everything was opened for read; an aborted transaction
            ' would be the only alternative.
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
            Return Nothing
        Finally
            acTrans.Dispose()
        End Try
        Return HyDrawSystem
    End Function

    ''' <summary>
    ''' Builds a system model from the whole drawing instead of one block definition, in two
    ''' selection passes. The first pass takes every entity carrying "VESTHyDraw" extended data and
    ''' classifies it exactly as GetHyDrawSystemForSubSystem does. The second takes entities
    ''' carrying "VESTHyDrawEnv" and adds only the polylines that test as envelopes. Returns Nothing
    ''' if anything throws.
    ''' </summary>
    Public Shared Function GetHyDrawSystemForSubSystemFromModelSpace() As HyDSystem
        Dim HyDrawSystem As New HyDSystem
        Dim filList(0) As TypedValue
        Dim SSet As SelectionSet = Nothing
        Dim acTrans As Transaction = ActiveDWGDocument.Database.TransactionManager.StartTransaction()
        Try
            Dim acSymProp As New SymbolProperty(ActiveDWGDocument)
            Dim acConnProp As New ConnectionProperties(ActiveDWGDocument)
            ' A 1001 filter entry matches entities that have extended data registered under that
            ' application name, whatever the data holds.
            filList.SetValue(New TypedValue(1001, "VESTHyDraw"), 0)
            Dim sFilter As SelectionFilter = New SelectionFilter(filList)
            Dim ssPrompt As PromptSelectionResult = ActiveDWGDocument.Editor.SelectAll(sFilter)
            ' When nothing matches, SelectAll does not return OK, SSet stays Nothing and the pass
            ' is skipped without error.
            If ssPrompt.Status = PromptStatus.OK Then
                SSet = ssPrompt.Value
            End If
            If SSet IsNot Nothing Then
                Dim IDs As ObjectId() = SSet.GetObjectIds()
                For Each oID As ObjectId In IDs
                    Dim oEnt As Entity = acTrans.GetObject(oID, OpenMode.ForRead)
                    If TypeOf oEnt Is BlockReference Then
                        If acSymProp.IsValidSymbol(oEnt) = True Then
                            Dim strComponentType As String = acSymProp.GetComponentType(oEnt)
                            If acSymProp.IsNoneComponentSymbol(oEnt) = False Then
                                If strComponentType.ToUpperInvariant = "PORT" Then
                                    AddPort(HyDrawSystem, oEnt, acSymProp)
                                ElseIf acSymProp.IsEnvelope(oEnt) = True Then
                                    AddEnvelope(HyDrawSystem, oEnt, acSymProp)
                                ElseIf acSymProp.IsHyDrawConnector(oEnt) = True Then
                                    AddConnection(HyDrawSystem, oEnt, acConnProp)
                                Else
                                    AddComponent(HyDrawSystem, oEnt, acSymProp)
                                End If
                            End If
                        End If
                    ElseIf TypeOf oEnt Is Polyline Then
                        If acConnProp.IsValidConnectionLine(oEnt) = True Then
                            AddConnection(HyDrawSystem, oEnt, acConnProp)
                        ElseIf acSymProp.IsEnvelope(oEnt) = True Then
                            AddEnvelope(HyDrawSystem, oEnt, acSymProp)
                        End If
                    End If
                    oEnt.Dispose()
                    oEnt = Nothing
                Next
            End If
            ' Fresh single-entry filter for the envelope pass. SSet is reset below so a failed
            ' second selection cannot reuse the first pass's results.
            filList = New TypedValue(0) {}
            filList.SetValue(New TypedValue(1001, "VESTHyDrawEnv"), 0)
            sFilter = New SelectionFilter(filList)
            ssPrompt = ActiveDWGDocument.Editor.SelectAll(sFilter)
            SSet = Nothing
            If ssPrompt.Status = PromptStatus.OK Then
                SSet = ssPrompt.Value
            End If
            If SSet IsNot Nothing Then
                Dim IDs As ObjectId() = SSet.GetObjectIds()
                For Each oID As ObjectId In IDs
                    Dim oEnt As Entity = acTrans.GetObject(oID, OpenMode.ForRead)
                    ' Only polylines are taken from the envelope selection. Block-reference
                    ' envelopes are picked up only by the first pass.
                    If TypeOf oEnt Is Polyline Then
                        If acSymProp.IsEnvelope(oEnt) = True Then
                            AddEnvelope(HyDrawSystem, oEnt, acSymProp)
                        End If
                    End If
                    oEnt.Dispose()
                    oEnt = Nothing
                Next
            End If
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
            Return Nothing
        Finally
            acTrans.Dispose()
        End Try
        Return HyDrawSystem
    End Function

    ''' <summary>
    ''' Returns the first block reference of the block currently being edited in place, found
    ''' through the document's active long transaction. With no long transaction in progress the
    ''' return value is never assigned, so the result is ObjectId.Null. The same happens when an
    ''' exception is caught, for example when the origin block has no references and Item(0) throws.
    ''' </summary>
    Public Shared Function GetSubSystemObjId() As ObjectId
        Dim someObjId As ObjectId = Core.Application.LongTransactionManager.CurrentLongTransactionFor(ActiveDWGDocument)
        ' The lock lets the long transaction be opened for write even when this is called outside
        ' a command context.
        Using doclock As DocumentLock = ActiveDWGDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Dim acTrans As Transaction
            acTrans = ActiveDWGDocument.Database.TransactionManager.StartTransaction()
            Try
                If someObjId <> ObjectId.Null Then
                    Dim acLTran As LongTransaction
                    ' Opened through the transaction started above, since ObjectId.GetObject uses
                    ' the top transaction.
                    acLTran = someObjId.GetObject(OpenMode.ForWrite, False)
                    Dim oldBlockidOrigin As ObjectId = acLTran.OriginBlock
                    Dim oldBlockOrigin As BlockTableRecord
                    oldBlockOrigin = oldBlockidOrigin.GetObject(OpenMode.ForRead, False)
                    ' directOnly = True limits the result to references inserted directly, not
                    ' ones nested inside other blocks. forceValidity = False skips the extra
                    ' validity check.
                    Dim oIDsColl As ObjectIdCollection = oldBlockOrigin.GetBlockReferenceIds(True, False)
                    GetSubSystemObjId = oIDsColl.Item(0)
                End If
                acTrans.Commit()
            Catch Ex As System.Exception
                acTrans.Abort()
            Finally
                acTrans.Dispose()
            End Try
        End Using

    End Function

    ''' <summary>
    ''' Numbers one symbol from what is stored on it in the drawing: it reads the data into an
    ''' Envelope or Component, asks ItemIDUtility for a new item ID, numbers its accessories under
    ''' that ID and draws the balloon. RepalcedItemID lets a replaced symbol's ID be reused.
    ''' ReplacedSymbolHandle drops the replaced item from ActiveHydrawSystem first, so it is not
    ''' counted when a new ID is chosen. Exceptions abort the transaction without being reported.
    ''' </summary>
    Public Shared Sub AssignItemID(SymbolID As ObjectId, Optional RepalcedItemID As String = "", Optional ReplacedSymbolHandle As String = "")
        If SymbolID.IsNull = True Then
            Exit Sub
        End If
        Dim HydSettings As Settings = CUtility.ReadData(ActiveDWGDocument)
        ' Strips the assembly ID from the front, or else the end, of the reused ID and one joining
        ' "." or "-", only when assembly IDs are displayed. For example, with assembly "A1",
        ' "A1.12" becomes ".12" and then "12"; "12-A1" becomes "12"; with assembly "1", "1.11"
        ' becomes "11". Only one separator is removed at each end.
        If RepalcedItemID <> "" Then
            Dim acAsmSymProp As New SymbolProperty(ActiveDWGDocument)
            If HydSettings.DisplayAssemblyID = True Then
                Dim strAsmID As String = acAsmSymProp.GetAssemblyID(SymbolID)
                If strAsmID <> "" Then
                    If RepalcedItemID.Contains(strAsmID) = True Then
                        If RepalcedItemID.StartsWith(strAsmID) = True Then
                            RepalcedItemID = RepalcedItemID.Remove(0, strAsmID.Length)
                        ElseIf RepalcedItemID.EndsWith(strAsmID) = True Then
                            RepalcedItemID = RepalcedItemID.Remove(RepalcedItemID.Length - strAsmID.Length)
                        End If
                        If RepalcedItemID.StartsWith(".") = True Or RepalcedItemID.StartsWith("-") = True Then
                            RepalcedItemID = RepalcedItemID.Remove(0, 1)
                        End If
                        If RepalcedItemID.EndsWith(".") = True Or RepalcedItemID.EndsWith("-") = True Then
                            RepalcedItemID = RepalcedItemID.Remove(RepalcedItemID.Length - 1, 1)
                        End If
                    End If
                End If
            End If
        End If
        Dim strGroupByComponentCode As String = String.Empty
        ' Under ISO naming the ISO prefix is the grouping key. GroupByComponentCode later replaces
        ' it with the component's own code.
        If HydSettings.NamingStyle = Settings.EnumNamingStyle.ISO Then
            strGroupByComponentCode = CUtility.GetISOPrefix(ActiveDWGDocument)
        End If
        Dim acSymProp As New SymbolProperty(ActiveDWGDocument)
        Dim objCompImportDetails As New ItemIDObjectDetails
        Dim strMainComponentItemID As String = String.Empty
        Dim strAccessoryItemID As String = String.Empty
        Dim acTrans As Transaction = ActiveDWGDocument.Database.TransactionManager.StartTransaction()
        ' Starts at zero and is handed to both the component call and the accessory call, so both
        ' work from the same sub-item counter.
        Dim intSubItemIDCounter As Integer
        Try
            If ReplacedSymbolHandle <> String.Empty Then
                If ActiveHydrawSystem.GetItembyID(ReplacedSymbolHandle) IsNot Nothing Then
                    ActiveHydrawSystem.RemoveItembyID(ReplacedSymbolHandle)
                End If
            End If
            Dim oSymbol As Entity = acTrans.GetObject(SymbolID, OpenMode.ForRead)
            Dim acItemID As New ItemIDUtility(ActiveDWGDocument, ActiveHydrawSystem)
            ' Symbols that are not valid are left untouched. Valid non-component symbols are
            ' numbered only when they are envelopes; all others have their item ID cleared below.
            If acSymProp.IsValidSymbol(oSymbol) = True Then
                Dim strBlkComponentType As String = acSymProp.GetComponentType(oSymbol)
                If acSymProp.IsNoneComponentSymbol(oSymbol) = False Then
                    If acSymProp.IsEnvelope(oSymbol) = True Then
                        Dim oEnvelope As New Envelope
                        acSymProp.ReadData(oSymbol, oEnvelope)
                        Dim isAssigned As Boolean = False
                        If CBool(oEnvelope.InternalProperties.Item("IncludedinPartsList").Value) = True Then
                            If HydSettings.GroupByComponentCode Then
                                strGroupByComponentCode = oEnvelope.InternalProperties.Item("ComponentCode").Value
                            End If
                            ' Envelopes never reuse RepalcedItemID; they always get a fresh ID.
                            acItemID.AssignNewItemIDToComponent(oEnvelope, True, strGroupByComponentCode, HydSettings, SymbolID, intSubItemIDCounter, "")
                            isAssigned = True
                        End If
                        ' Accessories are numbered even when the main item is not in the parts
                        ' list. isAssigned tells the utility whether a main ID exists to number
                        ' them under.
                        If oEnvelope.Accessories.Count > 0 Then
                            strMainComponentItemID = oEnvelope.Symbol.ItemID.Value.ToString().ToString()
                            acItemID.AssignNewItemIDToAccessories(oEnvelope.Accessories, strGroupByComponentCode, isAssigned, oEnvelope.ModelData.Item("ModelCode").Value, _
                                            intSubItemIDCounter, strMainComponentItemID, HydSettings, SymbolID, False)
                            acSymProp.SaveEnvelopeAccessories(oSymbol, oEnvelope.Accessories)
                        End If
                    Else
                        Dim HyComp As New Component
                        acSymProp.ReadData(oSymbol, HyComp)
                        Dim isAssigned As Boolean = False
                        If CBool(HyComp.InternalProperties.Item("IncludedinPartsList").Value) = True Then
                            ' Hoses are numbered separately only when HoseItemIDSameAsComponent is
                            ' off. Otherwise a hose takes the normal path but still gets the hose
                            ' balloon further down.
                            If CommonFunctions.IsHoseTypeComponent(HyComp) And HydSettings.HoseItemIDSameAsComponent = False Then
                                ' With automatic numbering off, the next ID comes from CUtility
                                ' and is written straight to the symbol, bypassing ItemIDUtility.
                                If HydSettings.AutomaticNumbering = False Then
                                    Dim strHoseID As String = CUtility.GetNewHoseID(ActiveDWGDocument)
                                    acSymProp.UpadateItemID(oSymbol, strHoseID)
                                Else
                                    acItemID.AssignNewItemIDToHose(HyComp, HydSettings, SymbolID)
                                End If
                                acSymProp.ChangeItemIDTextHeight(SymbolID, HydSettings.ItemIDTextSize)
                                acSymProp.DrawBalloon(SymbolID, HydSettings.HoseBalloonType, False)
                            Else
                                If HydSettings.AutomaticNumbering = False Then
                                    Dim strItemID As String = CUtility.GetNewItemID(ActiveDWGDocument)
                                    acSymProp.UpadateItemID(oSymbol, strItemID)
                                Else
                                    If HydSettings.GroupByComponentCode Then
                                        strGroupByComponentCode = HyComp.InternalProperties.Item("ComponentCode").Value
                                    End If
                                    acItemID.AssignNewItemIDToComponent(HyComp, False, strGroupByComponentCode, HydSettings, SymbolID, intSubItemIDCounter, RepalcedItemID)
                                End If
                                acSymProp.ChangeItemIDTextHeight(SymbolID, HydSettings.ItemIDTextSize)
                                ' First match picks the balloon style: a valid sub-system first,
                                ' then a hose, then an envelope, then the default balloon type.
                                If acSymProp.IsValidSubSystem(SymbolID) Then
                                    acSymProp.DrawBalloon(SymbolID, HydSettings.SubSystemBalloonType, False)
                                ElseIf CommonFunctions.IsHoseTypeComponent(HyComp) Then
                                    acSymProp.DrawBalloon(SymbolID, HydSettings.HoseBalloonType, False)
                                ElseIf acSymProp.IsEnvelope(SymbolID) Then
                                    acSymProp.DrawEnvelopeBalloon(SymbolID, HydSettings.BalloonType)
                                Else
                                    acSymProp.DrawBalloon(SymbolID, HydSettings.BalloonType, False)
                                End If
                            End If
                            isAssigned = True
                        End If
                        ' Accessory IDs are derived from the main item's ID as it stands after the
                        ' steps above, then written back onto the symbol.
                        If HyComp.Accessories.Count > 0 Then
                            strMainComponentItemID = HyComp.Symbol.ItemID.Value.ToString()
                            acItemID.AssignNewItemIDToAccessories(HyComp.Accessories, strGroupByComponentCode, isAssigned, HyComp.ModelData.Item("ModelCode").Value, _
                                           intSubItemIDCounter, strMainComponentItemID, HydSettings, SymbolID, False)
                            acSymProp.SaveAccessories(oSymbol, HyComp.Accessories)
                        End If
                    End If
                ElseIf acSymProp.IsEnvelope(oSymbol) = True Then
                    Dim oEnvelope As New Envelope
                    acSymProp.ReadData(oSymbol, oEnvelope)
                    Dim isAssigned As Boolean = False
                    If CBool(oEnvelope.InternalProperties.Item("IncludedinPartsList").Value) = True Then
                        If HydSettings.GroupByComponentCode Then
                            strGroupByComponentCode = oEnvelope.InternalProperties.Item("ComponentCode").Value
                        End If
                        acItemID.AssignNewItemIDToComponent(oEnvelope, True, strGroupByComponentCode, HydSettings, SymbolID, intSubItemIDCounter, "")
                        isAssigned = True
                    End If
                    If oEnvelope.Accessories.Count > 0 Then
                        strMainComponentItemID = oEnvelope.Symbol.ItemID.Value.ToString()
                        acItemID.AssignNewItemIDToAccessories(oEnvelope.Accessories, strGroupByComponentCode, isAssigned, oEnvelope.ModelData.Item("ModelCode").Value, _
                                                        intSubItemIDCounter, strMainComponentItemID, HydSettings, SymbolID, False)
                        acSymProp.SaveEnvelopeAccessories(oSymbol, oEnvelope.Accessories)
                    End If
                Else
                    ' Non-component symbols that are not envelopes get an empty item ID, which
                    ' removes any number they carried.
                    acSymProp.UpadateItemID(oSymbol.ObjectId, String.Empty)
                End If
            End If
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        acSymProp = Nothing
    End Sub

    ''' <summary>
    ''' Numbers a symbol whose component data the caller has already read into HydrwComp. When
    ''' RepalcedItemID is given, that ID is reused directly and nothing new is generated. Otherwise
    ''' new IDs come from ItemIDUtility. This overload draws no balloons and writes no accessories
    ''' back to the symbol.
    ''' </summary>
    Public Shared Sub AssignItemID(SymbolID As ObjectId, HydrwComp As ComponentBase, Optional RepalcedItemID As String = "", Optional ReplacedSymbolHandle As String = "")
        If SymbolID.IsNull = True Or HydrwComp Is Nothing Then
            Exit Sub
        End If
        Dim intSubItemIDCounter As Integer
        ' Unlike the other overload, the assembly ID is stripped here whatever DisplayAssemblyID
        ' is set to. The same "A1.12" to "12" trimming applies before the ID is written to both
        ' the drawing and HydrwComp.
        If RepalcedItemID <> "" Then
            Dim acSymProp As New SymbolProperty(ActiveDWGDocument)
            Dim strAsmID As String = acSymProp.GetAssemblyID(SymbolID)
            If strAsmID <> "" Then
                If RepalcedItemID.Contains(strAsmID) = True Then
                    If RepalcedItemID.StartsWith(strAsmID) = True Then
                        RepalcedItemID = RepalcedItemID.Remove(0, strAsmID.Length)
                    ElseIf RepalcedItemID.EndsWith(strAsmID) = True Then
                        RepalcedItemID = RepalcedItemID.Remove(RepalcedItemID.Length - strAsmID.Length)
                    End If
                    If RepalcedItemID.StartsWith(".") = True Or RepalcedItemID.StartsWith("-") = True Then
                        RepalcedItemID = RepalcedItemID.Remove(0, 1)
                    End If
                    If RepalcedItemID.EndsWith(".") = True Or RepalcedItemID.EndsWith("-") = True Then
                        RepalcedItemID = RepalcedItemID.Remove(RepalcedItemID.Length - 1, 1)
                    End If
                End If
            End If
            ' Runs outside any transaction started here.
            acSymProp.UpadateItemID(SymbolID, RepalcedItemID)
            HydrwComp.Symbol.ItemID.Value = RepalcedItemID
        Else
            Dim HydSettings As Settings = CUtility.ReadData(ActiveDWGDocument)
            Dim strGroupByComponentCode As String = String.Empty
            If HydSettings.NamingStyle = Settings.EnumNamingStyle.ISO Then
                strGroupByComponentCode = CUtility.GetISOPrefix(ActiveDWGDocument)
            End If
            Dim acTrans As Transaction = ActiveDWGDocument.Database.TransactionManager.StartTransaction()
            Try
                ' The replaced item is removed from the active system before a new ID is chosen,
                ' so it is not counted.
                If ReplacedSymbolHandle <> String.Empty Then
                    If ActiveHydrawSystem.GetItembyID(ReplacedSymbolHandle) IsNot Nothing Then
                        ActiveHydrawSystem.RemoveItembyID(ReplacedSymbolHandle)
                    End If
                End If
                Dim oSymbol As Entity = acTrans.GetObject(SymbolID, OpenMode.ForRead)
                Dim acItemID As New ItemIDUtility(ActiveDWGDocument, ActiveHydrawSystem)
                Dim HydrwCompType As String = HydrwComp.ComponentType
                Dim componentAssigned As Boolean = False
                If CBool(HydrwComp.InternalProperties.Item("IncludedinPartsList").Value) = True Then
                    ' Hoses numbered separately always go through AssignNewItemIDToHose here;
                    ' there is no manual-numbering branch.
                    If CommonFunctions.IsHoseTypeComponent(HydrwComp) And HydSettings.HoseItemIDSameAsComponent = False Then
                        acItemID.AssignNewItemIDToHose(HydrwComp, HydSettings, SymbolID)
                    Else
                        If HydSettings.GroupByComponentCode Then
                            strGroupByComponentCode = HydrwComp.InternalProperties.Item("ComponentCode").Value
                        End If
                        ' RepalcedItemID is always empty on this branch, so the component always
                        ' gets a fresh ID.
                        acItemID.AssignNewItemIDToComponent(HydrwComp, False, strGroupByComponentCode, HydSettings, SymbolID, intSubItemIDCounter, RepalcedItemID)
                    End If
                    componentAssigned = True
                End If
                If HydrwComp.Accessories.Count > 0 Then
                    ' Read after the component call, so the accessories are based on the ID just
                    ' assigned, or on the existing one when the item is not in the parts list.
                    Dim strMainComponentItemID As String = HydrwComp.Symbol.ItemID.Value.ToString()
                    acItemID.AssignNewItemIDToAccessories(HydrwComp.Accessories, strGroupByComponentCode, componentAssigned, HydrwComp.ModelData.Item("ModelCode").Value, _
                                                    intSubItemIDCounter, strMainComponentItemID, HydSettings, SymbolID, False)
                End If
                acTrans.Commit()
            Catch ex As System.Exception
                acTrans.Abort()
            Finally
                acTrans.Dispose()
            End Try
        End If
    End Sub


End Class
