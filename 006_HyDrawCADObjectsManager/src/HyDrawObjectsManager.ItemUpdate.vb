Imports System.Net.Mail
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Internal

Imports VestLocalization

Imports HyDrawCAD_InsertSymbol
Imports HyDrawCAD_Connections
Imports System.Linq
Imports HyDrawSystem
Imports HyDrawCAD_ObjectsManager.CommonFunctions
Imports HyDrawCAD2022_Utility
Imports System.Diagnostics.Eventing.Reader
Imports System.Runtime.InteropServices.ComTypes
Imports Autodesk.AutoCAD.Windows
Imports HyDrawSystem.LocalizationSection
Imports System.Net.Sockets

Partial Public Class HyDrawObjectsManager
    Implements IExtensionApplication

#Region "Connections"

    ''' <summary>
    ''' Acts only on entities owned by model space. A display text handle found on the entity points
    ''' at the label of the line it was copied from, so that line is looked up and its label copied
    ''' across. With no such handle, the older DBText label format is handled instead. The model
    ''' entry for the entity is refreshed at the end whichever path ran.
    ''' </summary>
    Private Sub CopyConDisplayText(oEntity As Entity, acTrans As Transaction)

        If oEntity.BlockName.Equals("*Model_Space") = True Then
            Dim conProp As New HyDrawCAD_Connections.ConnectionProperties(ActiveDWGDocument)
            ' A blank handle means the entity carries no reference to a display text, so the
            ' lookup below is skipped and the id stays null.
            Dim dispTextHandle As String = conProp.GetHandleOfDisplayText(oEntity)

            Dim dispTextId As ObjectId = ObjectId.Null
            If dispTextHandle.Trim <> String.Empty Then
                dispTextId = GetObjectIDFromHandle(dispTextHandle)
            End If

            ' A null id covers both a blank handle and a handle that did not resolve to an object,
            ' and either case falls back to the older DBText format.
            If dispTextId.IsNull Then
                CopyOldConnectionDisplayText(oEntity, acTrans, conProp)
            Else
                Try

                    ' Maps the label back to the connection line that owns it, which is the source
                    ' of the copy, not the entity being processed.
                    Dim LineId As ObjectId = GetObjectIDFromHandle(conProp.GetLineHandleOfDispText(dispTextId, acTrans))


                    Dim oConline As Polyline = acTrans.GetObject(LineId, OpenMode.ForRead)

                    ' Any failure here is swallowed, so the copy of the label can silently not
                    ' happen while the model update below still runs.
                    CopyDispText(oConline, oEntity, acTrans, conProp)
                Catch ex As System.Exception
                End Try
            End If
            ' Runs with the parts list ignored and raises ActiveHyDrawSystemUpdated.
            UpdateActiveHyDrawSystem(oEntity.ObjectId)
        End If
    End Sub

    ''' <summary>
    ''' Erases every entity in the collection that carries HyDrawConText XData, which marks it as
    ''' connection display text. Entities without that XData are left untouched.
    ''' </summary>
    Private Sub DeleteCopiedDisplayTextConLine(acTrans As Transaction, oColl As ObjectIdCollection)

        For Each objId As ObjectId In oColl
            ' An id that is already erased is skipped, because opening it in the transaction would
            ' fail.
            If objId.IsErased Then Continue For
            Dim oEnt As Entity = acTrans.GetObject(objId, OpenMode.ForRead)
            Dim buffer As ResultBuffer = oEnt.GetXDataForApplication("HyDrawConText")
            If buffer IsNot Nothing Then
                ' The entity was opened for read, so it has to be upgraded to write before Erase
                ' is allowed.
                oEnt.UpgradeOpen()
                oEnt.Erase()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Gives NewLine its own label with the same ItemID and visibility XData as CopiedLine. The
    ''' order matters: old handles are cleared first, then the label value is set, then the new
    ''' label's handle is read. This ensures the handle cannot be the one inherited from the source.
    ''' Any exception stops the sequence where it failed and is swallowed.
    ''' </summary>
    Private Sub CopyDispText(CopiedLine As Polyline, NewLine As Polyline, acTrans As Transaction, oConnection As ConnectionProperties)
        Try
            ' Clears the display text handles that NewLine inherited from CopiedLine, so the two
            ' lines no longer share one label.
            oConnection.RemoveAllDisplayTextHandlesFromLine(NewLine)
            ' The ItemID is read from the source line's InternalProperties group and shown on the
            ' new line.
            Dim ItemID As String = oConnection.GetPropValue(acTrans, CopiedLine, "ItemID", "InternalProperties")

            oConnection.ShowLabelValue(NewLine.ObjectId, ItemID)

            Dim oldtexthandle As String = oConnection.GetHandleOfDisplayText(CopiedLine)

            Dim Mtxt As MText = acTrans.GetObject(GetObjectIDFromHandle(oldtexthandle), OpenMode.ForRead)

            ' The visibility settings of the source label are kept as XData under
            ' HyDrawConTextVisible; this buffer is carried over unchanged.
            Dim mResBufferOld As ResultBuffer = Mtxt.GetXDataForApplication("HyDrawConTextVisible")

            Dim Newtexthandle As String = oConnection.GetHandleOfDisplayText(NewLine)

            ' Opened for write because its XData is replaced on the next line.
            Dim MtxtNew As MText = acTrans.GetObject(GetObjectIDFromHandle(Newtexthandle), OpenMode.ForWrite)

            ' Assigning this buffer sets the HyDrawConTextVisible XData on the new label to the
            ' source label's values.
            MtxtNew.XData = mResBufferOld


            ' Refreshes the new line's label after its XData has changed.
            oConnection.RefreshDisplayText(NewLine.ObjectId)

        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Handles lines whose labels use the older DBText format, where text handles are kept in a VB
    ''' Collection. The new line's label is refreshed first. Then the line that owns the first
    ''' listed text is found and refreshed as well. An empty collection does nothing, and any
    ''' exception is swallowed.
    ''' </summary>
    Private Sub CopyOldConnectionDisplayText(Conline As Polyline, acTrans As Transaction, oconProp As ConnectionProperties)
        Try

            Dim DispTextHandles As Collection = oconProp.GetDisplayTextHandlesOld(Conline)
            If DispTextHandles.Count > 0 Then
                oconProp.RefreshDisplayText(Conline.ObjectId)
                ' VB Collection indexing starts at 1, so Item(1) is the first stored text handle.
                Dim DispText As DBText = acTrans.GetObject(GetObjectIDFromHandle(CStr(DispTextHandles.Item(1))), OpenMode.ForRead)
                Dim LineId As ObjectId = GetObjectIDFromHandle(oconProp.GetLineHandleOfDispTextOLD(DispText))

                ' This id comes from the text, so it can be a different line from Conline, and
                ' both get refreshed.
                oconProp.RefreshDisplayText(LineId)
            End If
        Catch ex As System.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns the name of the first attribute on the first DisplayText element found in the
    ''' envelope XData XML (VESTHyDrawEnv). It returns the attribute's name, not its value. An empty
    ''' string is returned when there is no XData, no element, no attribute, or when parsing fails.
    ''' </summary>
    Private Function GetInternalNameofText(acEnt As Polyline) As String

        Try
            Dim mResBuffer As ResultBuffer
            mResBuffer = acEnt.GetXDataForApplication("VESTHyDrawEnv")
            If mResBuffer IsNot Nothing Then
                ' The XML is stored as binary chunks, which GetStrFromBuffer joins back into a
                ' single string before parsing.
                Dim Extdata As String = GetStrFromBuffer(mResBuffer)


                Dim doc As XDocument = XDocument.Parse(Extdata)
                Dim elements As IEnumerable(Of XElement) = doc.Descendants("DisplayText")

                ' Takes the first DisplayText element at any depth; the Nothing check below covers
                ' XML that has none.
                Dim dText As XElement = elements(0)

                If dText Is Nothing Then Return String.Empty


                If dText.Attributes.Count > 0 Then
                    Return dText.Attributes.ElementAt(0).Name.ToString
                End If

            End If
        Catch ex As System.Exception

        End Try
        Return String.Empty
    End Function
    ''' <summary>
    ''' Joins, in order, the bytes of every BinaryChunk entry in the buffer and converts them to a
    ''' string with ByteArrayToStr. Entries of any other type, such as the application name, are
    ''' skipped. A buffer that is Nothing, or has no chunks, gives an empty string.
    ''' </summary>
    Friend Function GetStrFromBuffer(myResBuffer As ResultBuffer) As String
        If myResBuffer Is Nothing Then Return String.Empty
        ' Only used to tell whether the current chunk is the first one; after the first chunk it
        ' merely counts upward.
        Dim startId As Integer = 1
        Dim resData() As Byte, data() As Byte = Nothing, startIndex As Integer = 0, endIndex As Integer
        Dim ConFile As String = String.Empty
        For Each myTV As Autodesk.AutoCAD.DatabaseServices.TypedValue In myResBuffer
            Try
                If myTV.TypeCode = CInt(DxfCode.BinaryChunk) Then
                    resData = CType(myTV.Value, Byte())

                    If startId = 1 Then
                        startIndex = 0
                        startId = 2
                    Else
                        ' Later chunks start right after the bytes already gathered. For example,
                        ' chunks of 127 and 50 bytes land at 0–126 and then 127–176, giving 177
                        ' bytes in total.
                        startIndex = data.Length
                        startId += 1
                    End If

                    endIndex = startIndex + resData.Length - 1
                    ' Grows the array to hold the new chunk and keeps the earlier chunks in place.
                    ReDim Preserve data(endIndex)
                    resData.CopyTo(data, startIndex)
                End If
            Catch ex As System.Exception

            End Try
        Next

        If Not IsNothing(data) Then
            ConFile = ByteArrayToStr(data)
        End If
        GetStrFromBuffer = ConFile
    End Function

#End Region

    ''' <summary>
    ''' Rebuilds the accessory list of the active model from the drawing. Existing accessories are
    ''' cleared first, so the list reflects only what ReadSystemAccessory finds and repeat calls
    ''' never add duplicates.
    ''' </summary>
    Public Shared Sub UpdateSystemAccessoriesInHyDrawSystemInObjectsManager()
        Dim symProp As New SymbolProperty(ActiveDWGDocument)

        ActiveHydrawSystem.Accessories.RemoveAll()
        symProp.ReadSystemAccessory(ActiveHydrawSystem)


        symProp = Nothing

    End Sub

    ''' <summary>
    ''' Reads one drawing object into the active model and, when automatic numbering is on and
    ''' AssignITemID is True, assigns item numbers on the way. All work runs in one transaction that
    ''' is committed on success and aborted on any exception. The object is classed the same way as
    ''' in UpdateActiveHyDrawSystemPart: port, envelope, connector or component.
    ''' </summary>
    Private Sub AddNewItemsToActiveHyDrawSystem(SymbolID As ObjectId, AssignITemID As Boolean, ISOPrefix As String, drgSetting As Settings, ModelCodeItemIDCol As Collection, ModelCodeItemCountListCol As Collection)
        If SymbolID.IsNull Then Exit Sub
        ' The model is keyed by handle value, so any existing entry is removed first and
        ' re-reading an object replaces it rather than duplicating it. This happens outside the
        ' transaction, so if no branch below adds the object, or a failure aborts, the entry stays
        ' removed.
        If ActiveHydrawSystem.GetItembyID(SymbolID.Handle.Value) IsNot Nothing Then
            ActiveHydrawSystem.RemoveItembyID(SymbolID.Handle.Value)
        End If
        Dim symProp As New SymbolProperty(ActiveDWGDocument)
        Dim conprop As New HyDrawCAD_Connections.ConnectionProperties(ActiveDWGDocument)
        Dim ItemDetail As ItemIDObjectDetails = New ItemIDObjectDetails()
        ' Numbering starts from the ISO prefix; with GroupByComponentCode it is replaced by the
        ' object's component code before the component is numbered.
        Dim ItemID As String = ISOPrefix
        Dim NewItemID As String = String.Empty

        Using acTrans As Transaction = ActiveDWGDocument.Database.TransactionManager.StartTransaction
            ' A single counter for this call, starting at 0, handed to every accessory and
            ' component numbering call made for this object.
            Dim AccItemIdCounter As Integer
            Dim ModelCode As String = Nothing
            Try
                Dim OrigSym As Entity = acTrans.GetObject(SymbolID, OpenMode.ForRead)
                Dim oItemIDUtility As New ItemIDUtility(ActiveDWGDocument, ActiveHydrawSystem)
                oItemIDUtility.CommandInProgress = CommandInProgress
                'Add Components to HyDrawSystem from DWG
                If symProp.IsValidSymbol(OrigSym) Then
                    ActiveSystemUpdated = True
                    Dim [ctype] As String = symProp.GetComponentType(OrigSym)
                    ' A valid symbol marked as a none-component is not added to the model at all.
                    If Not symProp.IsNoneComponentSymbol(OrigSym) Then
                        If [ctype].ToUpperInvariant = "PORT" Then
                            Dim Ptinfo As New Port
                            symProp.ReadData(OrigSym, Ptinfo)
                            ' For ports, only the accessories are numbered; the port itself keeps
                            ' its ItemID, which serves as the model code for those accessories.
                            ModelCode = Ptinfo.Symbol.ItemID.Value
                            If drgSetting.AutomaticNumbering Then
                                If AssignITemID Then
                                    If CType(Ptinfo, ComponentBase).Accessories.Count > 0 Then
                                        oItemIDUtility.AssignNewItemIDToAccessories(Ptinfo.Accessories, ItemID, False, String.Empty, AccItemIdCounter, ModelCode, drgSetting, SymbolID, False)
                                    End If

                                End If
                            End If

                            ActiveHydrawSystem.Ports.Add(Ptinfo)
                        ElseIf symProp.IsEnvelope(OrigSym) Then
                            Dim Ptinfo As New Envelope
                            symProp.ReadData(OrigSym, Ptinfo)
                            If drgSetting.AutomaticNumbering Then
                                If AssignITemID Then
                                    Dim MarkAccAsIncludedInBOM As Boolean = False
                                    ' The envelope gets a number only when IncludedinPartsList is
                                    ' true. Its accessories are then marked as included in the
                                    ' parts list.
                                    If CBool(Ptinfo.InternalProperties.Item("IncludedinPartsList").Value) Then
                                        If drgSetting.GroupByComponentCode Then
                                            ItemID = Ptinfo.InternalProperties.Item("ComponentCode").Value
                                        End If
                                        oItemIDUtility.AssignNewItemIDToComponent(Ptinfo, True, ItemID, drgSetting, SymbolID, AccItemIdCounter, "")
                                        ModelCode = Ptinfo.Symbol.ItemID.Value.ToString

                                        MarkAccAsIncludedInBOM = True

                                    End If
                                    If CBool(CBool(CType(Ptinfo, ComponentBase).Accessories.Count > 0)) Then
                                        ' When the envelope has no IncludedAccessoriesinPartsList
                                        ' property, its accessories are numbered anyway. When the
                                        ' property exists and is false, they are skipped.
                                        If Ptinfo.InternalProperties.PropertyExists("IncludedAccessoriesinPartsList") Then
                                            If CBool(Ptinfo.InternalProperties.Item("IncludedAccessoriesinPartsList").Value) Then
                                                oItemIDUtility.AssignNewItemIDToAccessories(Ptinfo.Accessories, ItemID, MarkAccAsIncludedInBOM, Ptinfo.ModelData.Item("ModelCode").Value, AccItemIdCounter, ModelCode, drgSetting, SymbolID, False)
                                            End If

                                        Else
                                            oItemIDUtility.AssignNewItemIDToAccessories(Ptinfo.Accessories, ItemID, MarkAccAsIncludedInBOM, Ptinfo.ModelData.Item("ModelCode").Value, AccItemIdCounter, ModelCode, drgSetting, SymbolID, False)
                                        End If
                                    End If
                                End If
                            End If
                            ActiveHydrawSystem.Envelopes.Add(Ptinfo)
                        ElseIf symProp.IsHyDrawConnector(OrigSym) Then
                            ' Connections are read through ConnectionProperties rather than
                            ' SymbolProperty, and only their accessories are numbered.
                            Dim Ptinfo As New Connection
                            conprop.ReadData(OrigSym, Ptinfo)
                            If drgSetting.AutomaticNumbering Then
                                If AssignITemID Then
                                    If CType(Ptinfo, ComponentBase).Accessories.Count > 0 Then
                                        oItemIDUtility.AssignNewItemIDToAccessories(Ptinfo.Accessories, ItemID, False, String.Empty, AccItemIdCounter, "", drgSetting, SymbolID, False)
                                    End If
                                End If
                            End If

                            ActiveHydrawSystem.Connections.Add(Ptinfo)
                        Else
                            Dim Ptinfo As New Component
                            symProp.ReadData(OrigSym, Ptinfo)
                            If drgSetting.AutomaticNumbering Then
                                If AssignITemID Then
                                    Dim MarkAccAsIncludedInBOM As Boolean = False
                                    'assign new ItemID to Component that are not hose, or hose that are included in parts list
                                    If CBool(Ptinfo.InternalProperties.Item("IncludedinPartsList").Value) Then
                                        ' A hose gets its own number series unless
                                        ' HoseItemIDSameAsComponent is set, in which case it is
                                        ' numbered like any other component.
                                        If CommonFunctions.IsHoseTypeComponent(Ptinfo) And drgSetting.HoseItemIDSameAsComponent = False Then
                                            oItemIDUtility.AssignNewItemIDToHose(Ptinfo, drgSetting, SymbolID)
                                        Else
                                            If drgSetting.GroupByComponentCode Then
                                                ItemID = Ptinfo.InternalProperties.Item("ComponentCode").Value
                                            End If
                                            oItemIDUtility.AssignNewItemIDToComponent(Ptinfo, False, ItemID, drgSetting, SymbolID, AccItemIdCounter, "")
                                        End If

                                        MarkAccAsIncludedInBOM = True
                                    End If

                                    'assign new ItemID to accessory not included in part list
                                    If CBool(CBool(CType(Ptinfo, ComponentBase).Accessories.Count > 0)) Then
                                        ' The model code for the accessories comes from the
                                        ' component's ItemID, which has just been assigned above
                                        ' when the component is in the parts list.
                                        ModelCode = Ptinfo.Symbol.ItemID.Value.ToString
                                        If Ptinfo.InternalProperties.PropertyExists("IncludedAccessoriesinPartsList") Then
                                            If CBool(Ptinfo.InternalProperties.Item("IncludedAccessoriesinPartsList").Value) Then
                                                oItemIDUtility.AssignNewItemIDToAccessories(Ptinfo.Accessories, ItemID, MarkAccAsIncludedInBOM, Ptinfo.ModelData.Item("ModelCode").Value, AccItemIdCounter, ModelCode, drgSetting, SymbolID, False)
                                            End If
                                        Else
                                            oItemIDUtility.AssignNewItemIDToAccessories(Ptinfo.Accessories, ItemID, MarkAccAsIncludedInBOM, Ptinfo.ModelData.Item("ModelCode").Value, AccItemIdCounter, ModelCode, drgSetting, SymbolID, False)
                                        End If
                                        ' Of the four branches, only this one writes the numbered
                                        ' accessories back to the drawing symbol; they become
                                        ' permanent only on commit.
                                        symProp.SaveAccessories(OrigSym, Ptinfo.Accessories)
                                    End If
                                End If
                            End If

                            ActiveHydrawSystem.Components.Add(Ptinfo)

                        End If

                    End If
                ElseIf symProp.IsHyDrawConnector(OrigSym) Then
                    Dim Ptinfo As New Connection
                    conprop.ReadData(OrigSym, Ptinfo)
                    If drgSetting.AutomaticNumbering Then
                        If AssignITemID Then
                            If CType(Ptinfo, ComponentBase).Accessories.Count > 0 Then
                                oItemIDUtility.AssignNewItemIDToAccessories(Ptinfo.Accessories, ItemID, False, String.Empty, AccItemIdCounter, "", drgSetting, SymbolID, False)
                            End If
                        End If
                    End If

                    ActiveHydrawSystem.Connections.Add(Ptinfo)
                ElseIf symProp.IsEnvelope(OrigSym) Then
                    Dim Ptinfo As New Envelope
                    symProp.ReadData(OrigSym, Ptinfo)
                    If drgSetting.AutomaticNumbering Then
                        If AssignITemID Then
                            Dim MarkAccAsIncludedInBOM As Boolean = False
                            If CBool(Ptinfo.InternalProperties.Item("IncludedinPartsList").Value) Then
                                If drgSetting.GroupByComponentCode Then
                                    ItemID = Ptinfo.InternalProperties.Item("ComponentCode").Value
                                End If
                                oItemIDUtility.AssignNewItemIDToComponent(Ptinfo, True, ItemID, drgSetting, SymbolID, AccItemIdCounter, "")

                                MarkAccAsIncludedInBOM = True
                            End If
                            If CBool(CBool(CType(Ptinfo, ComponentBase).Accessories.Count > 0)) Then
                                ModelCode = Ptinfo.Symbol.ItemID.Value.ToString
                                If Ptinfo.InternalProperties.PropertyExists("IncludedAccessoriesinPartsList") Then
                                    If CBool(Ptinfo.InternalProperties.Item("IncludedAccessoriesinPartsList").Value) Then
                                        oItemIDUtility.AssignNewItemIDToAccessories(Ptinfo.Accessories, ItemID, MarkAccAsIncludedInBOM, Ptinfo.ModelData.Item("ModelCode").Value, AccItemIdCounter, ModelCode, drgSetting, SymbolID, False)
                                    End If

                                Else
                                    oItemIDUtility.AssignNewItemIDToAccessories(Ptinfo.Accessories, ItemID, MarkAccAsIncludedInBOM, Ptinfo.ModelData.Item("ModelCode").Value, AccItemIdCounter, ModelCode, drgSetting, SymbolID, False)
                                End If
                            End If
                        End If
                    End If
                    ActiveHydrawSystem.Envelopes.Add(Ptinfo)
                End If
                ' Commits any numbering written to the drawing during this call.
                acTrans.Commit()
            Catch
                acTrans.Abort()
            End Try
        End Using

        conprop = Nothing
        symProp = Nothing
    End Sub

    ''' <summary>
    ''' Re-reads one drawing object into the shared active model. It refreshes ActiveDWGDocument
    ''' from the active document first. When IgnorePartsList is False, it also passes the read data
    ''' to the matching UpdateforObjectManager routine. Failures abort the transaction and are
    ''' swallowed, which leaves the object's old entry removed.
    ''' </summary>
    Private Shared Sub UpdateActiveHyDrawSystemPart(SymbolID As ObjectId, IgnorePartsList As Boolean)



        If SymbolID.IsNull Then Exit Sub
        ActiveDWGDocument = Core.Application.DocumentManager.MdiActiveDocument
        Dim symProp As New SymbolProperty(ActiveDWGDocument)
        Dim conprop As New HyDrawCAD_Connections.ConnectionProperties(ActiveDWGDocument)

        If ActiveHydrawSystem.GetItembyID(SymbolID.Handle.Value) IsNot Nothing Then
            ActiveHydrawSystem.RemoveItembyID(SymbolID.Handle.Value)
        End If

        Using acTrans As Transaction = ActiveDWGDocument.Database.TransactionManager.StartTransaction
            Try
                Dim OrigSym As Entity = acTrans.GetObject(SymbolID, OpenMode.ForRead)
                'Add Components to HyDrawSystem from DWG
                If OrigSym.BlockName.ToUpperInvariant = "*Model_Space".ToUpperInvariant And symProp.IsRefEditMode(ActiveDWGDocument) = False Or symProp.IsRefEditMode(ActiveDWGDocument) Then

                    If symProp.IsValidSymbol(OrigSym) Then
                        ActiveSystemUpdated = True
                        Dim [ctype] As String = symProp.GetComponentType(OrigSym)
                        If Not symProp.IsNoneComponentSymbol(OrigSym) Then
                            ' Component type is compared case-insensitively, so "Port" and "PORT"
                            ' both match.
                            If [ctype].ToUpperInvariant = "PORT" Then
                                Dim Ptinfo As New Port
                                symProp.ReadData(OrigSym, Ptinfo)
                                If Ptinfo IsNot Nothing Then
                                    ActiveHydrawSystem.Ports.Add(Ptinfo)
                                    If IgnorePartsList = False Then
                                        UpdateforObjectManager_Port(SymbolID, Ptinfo)
                                    End If
                                End If
                            ElseIf symProp.IsEnvelope(OrigSym) Then
                                Dim Ptinfo As New Envelope
                                symProp.ReadData(OrigSym, Ptinfo)
                                If Ptinfo IsNot Nothing Then
                                    ActiveHydrawSystem.Envelopes.Add(Ptinfo)
                                    If IgnorePartsList = False Then
                                        UpdateforObjectManager(SymbolID, Ptinfo)
                                    End If
                                End If
                            ElseIf symProp.IsHyDrawConnector(OrigSym) Then
                                Dim Ptinfo As New Connection
                                conprop.ReadData(OrigSym, Ptinfo)
                                If Ptinfo IsNot Nothing Then
                                    ActiveHydrawSystem.Connections.Add(Ptinfo)
                                    If IgnorePartsList = False Then
                                        UpdateforObjectManager_Connection(SymbolID, Ptinfo)
                                    End If
                                End If

                            ElseIf [ctype].ToUpperInvariant = "HOSE" Then
                                Dim Ptinfo As New Component
                                symProp.ReadData(OrigSym, Ptinfo)
                                If Ptinfo IsNot Nothing Then
                                    ActiveHydrawSystem.Components.Add(Ptinfo)
                                    If IgnorePartsList = False Then
                                        UpdateforObjectManager_Hose(SymbolID, Ptinfo)
                                    End If
                                End If
                            Else
                                Dim Ptinfo As New Component
                                symProp.ReadData(OrigSym, Ptinfo)
                                If Ptinfo IsNot Nothing Then
                                    ActiveHydrawSystem.Components.Add(Ptinfo)
                                    If IgnorePartsList = False Then
                                        UpdateforObjectManager(SymbolID, Ptinfo)
                                    End If
                                End If
                            End If


                        End If
                    ElseIf conprop.IsValidConnectionLine(OrigSym) Then
                        Dim Ptinfo As New Connection
                        conprop.ReadData(OrigSym, Ptinfo)
                        If Ptinfo IsNot Nothing Then
                            ActiveHydrawSystem.Connections.Add(Ptinfo)
                            If IgnorePartsList = False Then
                                UpdateforObjectManager_Connection(SymbolID, Ptinfo)
                            End If
                        End If
                    ElseIf symProp.IsEnvelope(OrigSym) Then
                        Dim Ptinfo As New Envelope
                        symProp.ReadData(OrigSym, Ptinfo)
                        If Ptinfo IsNot Nothing Then
                            ActiveHydrawSystem.Envelopes.Add(Ptinfo)
                            If IgnorePartsList = False Then
                                UpdateforObjectManager(SymbolID, Ptinfo)
                            End If
                        End If
                    End If


                End If

                ' Disposing the opened entity before commit is done by both update paths only
                ' here.
                OrigSym.Dispose()



                acTrans.Commit()
            Catch ex As System.Exception
                acTrans.Abort()

            End Try
        End Using

        conprop = Nothing
        symProp = Nothing

    End Sub
    ''' <summary>
    ''' This function update a single part and ignores parts list
    ''' </summary>
    ''' <param name="SymbolID"></param>
    ''' <remarks></remarks>
    Public Shared Sub UpdateActiveHyDrawSystemIgnorePartsList(SymbolID As ObjectId)
        ' Passes True, so the parts list routines are skipped; listeners are still notified.
        UpdateActiveHyDrawSystemPart(SymbolID, True)
        RaiseEvent ActiveHyDrawSystemUpdated(Nothing, ActiveDWGDocument)
    End Sub
    ''' <summary>
    ''' This function update a single part and ignores parts list
    ''' </summary>
    ''' <param name="SymbolID"></param>
    ''' <remarks></remarks>
    Public Shared Sub UpdateActiveHyDrawSystem(SymbolID As ObjectId)
        ' Same call and arguments as UpdateActiveHyDrawSystemIgnorePartsList, so the parts list is
        ' skipped here too.
        UpdateActiveHyDrawSystemPart(SymbolID, True)
        RaiseEvent ActiveHyDrawSystemUpdated(Nothing, ActiveDWGDocument)
    End Sub
    ''' <summary>
    ''' This function update a single part and ignores parts list
    ''' </summary>
    ''' <param name="SymbolID"></param>
    ''' <remarks></remarks>
    Public Shared Sub UpdateActiveHyDrawSystemWithoutUpdateInPropManager(SymbolID As ObjectId)
        ' Updates the model with the parts list ignored but raises no ActiveHyDrawSystemUpdated
        ' event, so listeners are not told of the change.
        UpdateActiveHyDrawSystemPart(SymbolID, True)

    End Sub
End Class
