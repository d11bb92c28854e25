#Region "Imports"
Imports System.Data
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports VestLocalization
Imports HyDrawCAD_Connections
Imports HyDrawCAD2022_Utility
Imports System
Imports System.IO
Imports HyDrawCAD_InsertSymbol
Imports Autodesk.AutoCAD.DatabaseServices.TransactionManager
Imports System.Collections.Generic
Imports System.Linq

#End Region

Public Class SimplifyDrawing

#Region "Declaration of variables"
    ''' <summary>
    ''' Holds the Tuple(Of String, Integer) returned by SaveDrawingPath as an Object.
    ''' CopyReqObjectstoNewSheet and addTextToDWG read its Item1 path and Item2 filter index by late
    ''' binding.
    ''' </summary>
    Dim oSaveTarget
    Private FilDiaVar As Integer
    ''' <summary>
    ''' The active document at construction time. SimplifyDWG reads it again on every run.
    ''' SetEntityMapping, ProcessSymbol and CreateConnectionDots all work against this source
    ''' document, not the output database.
    ''' </summary>
    Private doc As Document = Nothing
    ''' <summary>
    ''' Created from the source document in SimplifyDWG. ProcessSymbol, SetEntityMapping and
    ''' GetEntityMappingForEnvelope use it to classify block references as symbols, subsystems or
    ''' ports.
    ''' </summary>
    Private oSymProp As SymbolProperty
    ''' <summary>
    ''' Keyed by the envelope handle read from a port's EnvelopeData xdata. Each value lists entries
    ''' shaped "portHandle@position", built by GetPortEnvelopeInfo, where the port handle belongs to
    ''' the simplified database. TrimEnvelope reads it only after every symbol has been processed.
    ''' </summary>
    Private EnvelopePortDict As New Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Maps a source handle, written as the decimal Handle.Value, to the decimal handle of its
    ''' clone in the simplified drawing. Envelope polylines inside subsystem blocks are keyed by the
    ''' string oEntOriginalHandle returns instead.
    ''' </summary>
    Private EntityPair As New Dictionary(Of String, String)

    ''' <summary>
    ''' Holds the ports of the envelope currently being trimmed, grouped by the position code from
    ''' their xdata. SortPorts rebuilds these for every envelope, and TrimEnvelope reads them
    ''' straight afterwards.
    ''' </summary>
    Private TopPorts, BottomPorts, LeftPorts, RightPorts As ObjectIdCollection
    ''' <summary>
    ''' Collects the solid hatches of the connection dots added during one CreateConnectionDots
    ''' call; they are moved to the top of the draw order at its end.
    ''' </summary>
    Private HatchCollection As ObjectIdCollection
    Private JumperConnLine As ObjectIdCollection
    ''' <summary>
    ''' Settings of the source document, read at the start of SimplifyDWG. AttributeToText uses its
    ''' DrawingUnit to scale text heights.
    ''' </summary>
    Private OSetting As Settings
    ''' <summary>
    ''' Supplies the localized prompt and keyword strings. The Yes keyword is compared with the
    ''' prompt result, so both must come from this same resource.
    ''' </summary>
    Dim oresManager As New ResManager

#End Region

    ''' <summary>
    ''' Captures the active document. SimplifyDWG overwrites it on each run, so the document current
    ''' when the command starts is the one used.
    ''' </summary>
    Public Sub New()
        doc = Application.DocumentManager.MdiActiveDocument
    End Sub

#Region "Main Method"
    ''' <summary>
    ''' CommandFlags.Session runs the command in the application context, which is why
    ''' SetEntityMapping locks the document itself before opening objects for write.
    ''' </summary>
    <CommandMethod("SimplifyDrawingTemp", CommandFlags.Session)>
    Sub SimplifyDrawingTemp()
      
        SimplifyDWG()
    End Sub

    ''' <summary>
    ''' Drives the whole command in order: it selects objects, asks for black-and-white output, and
    ''' asks for the target file. It then clones the selection into a new database and saves it, and
    ''' finally has addTextToDWG reopen that file and simplify it. Any exception ends the command
    ''' without a message, since the handler is empty.
    ''' </summary>
    Sub SimplifyDWG()

        Try

            doc = Application.DocumentManager.MdiActiveDocument
            oSymProp = New SymbolProperty(doc)
            ' Both dictionaries start empty on each run, so handles left from an earlier run
            ' cannot reach the mapping and trimming steps.
            EnvelopePortDict = New Dictionary(Of String, List(Of String))
            EntityPair = New Dictionary(Of String, String)
            If doc Is Nothing Then
                Throw New System.Exception(vbLf & " Drawing Document required")
            End If
            Dim ed As Editor = Nothing
            ed = doc.Editor
            ' Read once per run; AttributeToText later relies on OSetting being set here.
            OSetting = CUtility.ReadData(doc)
            Dim opt As New PromptSelectionOptions()
            opt.MessageForAdding = oresManager.GetString("SelectObjects")
            opt.SingleOnly = False

            ' A cancelled or empty selection returns before anything is created or saved.
            Dim res As PromptSelectionResult = ed.GetSelection(opt)
            If res.Status <> PromptStatus.OK Then
                Return
            End If
            Dim sdms As SelectionSetDelayMarshalled = res.Value
            Dim selSet As SelectionSet = sdms
            Dim myCollection As ObjectIdCollection = New ObjectIdCollection

            Dim db As Database = doc.Database
            ' The transaction only brackets copying the selected ids into myCollection. Nothing is
            ' opened or changed, so ending it uncommitted has no effect.
            Using myTrans As Transaction = db.TransactionManager.StartTransaction
                For Each objId As SelectedObject In selSet
                    myCollection.Add(objId.ObjectId)
                Next
            End Using

            Dim btwOption As New PromptKeywordOptions(oresManager.GetString("ExportToBlackAndWhite"))
            btwOption.Keywords.Add(oresManager.GetString("Yes"))
            btwOption.Keywords.Add(oresManager.GetString("No"))
            btwOption.Keywords.Default = oresManager.GetString("Yes")
            btwOption.AllowNone = False
            Dim result = doc.Editor.GetKeywords(btwOption)
            If result.Status = PromptStatus.Cancel Then
                Exit Sub
            End If
            ' The answer is kept in My.Settings.BlackAndWhite and saved. ProcessSymbol,
            ' HatchConvert and addTextToDWG read that setting rather than receiving a parameter.
            If (result.StringResult = oresManager.GetString("Yes")) Then
                My.Settings.BlackAndWhite = True

            Else
                My.Settings.BlackAndWhite = False

            End If
            My.Settings.Save()
            oSaveTarget = SaveDrawingPath() ' result of function must be stored in a variable
            ' SaveDrawingPath returns Nothing when the file prompt is not confirmed, so no file is
            ' created.
            If oSaveTarget Is Nothing Then
                Exit Sub
            End If
            ' This writes the file once with the cloned objects. addTextToDWG then reads that same
            ' file back, simplifies it, and saves it again to the same path.
            CopyReqObjectstoNewSheet(myCollection, oSaveTarget)

            'Check whether default unit is metric or imperial
            Dim unitSetting As Settings = New Settings

            unitSetting = CUtility.ReadData(doc)
            ' This unit check only decides whether addTextToDWG writes an imperial Settings object
            ' at the end; text height scaling uses OSetting instead.
            If unitSetting.DrawingUnit = Settings.EnumUnitType.Imperial Then
                addTextToDWG(oSaveTarget, True)
            Else
                addTextToDWG(oSaveTarget, False)
            End If
        Catch ex As System.Exception
        Finally
        End Try
    End Sub
#End Region

#Region "Copy Function"

    ''' <summary>
    ''' Returns the chosen path together with the filter index in Item2. Indexes 0 to 5 save DWG and
    ''' 6 to 11 write DXF, in the order of the Filter entries. When the prompt is not OK the
    ''' function ends without Return, which yields Nothing.
    ''' </summary>
    Public Function SaveDrawingPath() As Tuple(Of String, Integer)
        'Path string, file type index
        Dim opt As New PromptSaveFileOptions("SaveDrawingAs")
        ' The order of these entries matters: the Select Case blocks in CopyReqObjectstoNewSheet
        ' and addTextToDWG choose the DwgVersion by position in this list.
        opt.Filter = "Hydraw 2018/AutoCAD 2018 Drawing (*.dwg)|*.dwg|AutoCAD 2013/LT2013 Drawing (*.dwg)|*.dwg|" _
                                    & "AutoCAD 2010/LT2010 Drawing (*.dwg)|*.dwg|AutoCAD 2007/LT2007 Drawing (*.dwg)|*.dwg|" _
                                    & "AutoCAD 2004/LT2004 Drawing (*.dwg)|*.dwg|AutoCAD 2000/LT2000 Drawing (*.dwg)|*.dwg|" _
                                    & "Hydraw 2018 DXF (*.dxf)|*.dxf|AutoCAD 2013/LT2013 DXF (*.dxf)|*.dxf|" _
                                    & "AutoCAD 2010/LT2010 DXF (*.dxf)|*.dxf|AutoCAD 2007/LT2007 DXF (*.dxf)|*.dxf|" _
                                    & "AutoCAD 2004/LT2004 DXF (*.dxf)|*.dxf|AutoCAD 2000/LT2000 DXF (*.dxf)|*.dxf"
        Dim res As PromptFileNameResult = Application.DocumentManager.MdiActiveDocument.Editor.GetFileNameForSave(opt)
        If res.Status = PromptStatus.OK Then
            Dim strPath As String = res.StringResult
            Dim filename As String = Path.GetFileNameWithoutExtension(strPath)
            ' Picking the active drawing's own file would overwrite the source, so "Simplified" is
            ' appended to the name. A chosen path ending in Pump.dwg then ends in
            ' PumpSimplified.dwg. The comparison ignores case.
            If strPath.ToUpperInvariant = doc.Name.ToUpperInvariant Then
                Dim strNewName As String = filename & "Simplified"
                strPath = strPath.Replace(filename, strNewName)

            End If

            Return Tuple.Create(strPath, opt.FilterIndex)
        Else
        End If
    End Function

    ''' <summary>
    ''' Builds a new side database, clones the selection into its model space, and writes it to the
    ''' chosen path and format. SetEntityMapping runs between cloning and saving so that later steps
    ''' can find each clone from its source handle.
    ''' </summary>
    Public Sub CopyReqObjectstoNewSheet(SelObjColl As ObjectIdCollection, FilePath As Object)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database

        Try
            ' True, True creates a database with default drawing contents that belongs to no
            ' document. The Using block disposes it after saving, so addTextToDWG must read the
            ' file again.
            Using SimplifiedDWGDatabase As Database = New Database(True, True)

                ' These variables are copied so the new drawing reports the same insertion units
                ' and the same linetype, OLE and viewport scales as the source.
                SimplifiedDWGDatabase.Insunits = db.Insunits
                SimplifiedDWGDatabase.LightingUnits = db.LightingUnits
                SimplifiedDWGDatabase.Ltscale = db.Ltscale
                SimplifiedDWGDatabase.MsLtScale = db.MsLtScale
                SimplifiedDWGDatabase.MsOleScale = db.MsOleScale
                SimplifiedDWGDatabase.ViewportScaleDefault = db.ViewportScaleDefault

                Dim btrModelSpaceId As ObjectId = SymbolUtilityServices.GetBlockModelSpaceId(SimplifiedDWGDatabase)
                Dim mapping As IdMapping = New IdMapping()
                ' WblockCloneObjects also brings along the layers, linetypes and block definitions
                ' the objects depend on. Replace lets source records overwrite same-named records
                ' already in the new database, and mapping receives one IdPair per cloned object.
                db.WblockCloneObjects(SelObjColl, btrModelSpaceId, mapping, DuplicateRecordCloning.Replace, False)

                SetEntityMapping(SelObjColl, mapping, SimplifiedDWGDatabase)
                ' Passed as the precision argument of DxfOut.
                Dim VerNumb As Integer = 16
                Dim strPath As String = FilePath.item1
                Dim intFiletypeIndex As String = FilePath.item2
                ' The cases follow the Filter order of SaveDrawingPath. An index outside 0 to 11
                ' matches no case, and nothing is saved.
                Select Case (intFiletypeIndex)
                    Case 0
                        SimplifiedDWGDatabase.SaveAs(strPath, DwgVersion.AC1032)
                    Case 1
                        SimplifiedDWGDatabase.SaveAs(strPath, DwgVersion.AC1027)
                    Case 2
                        SimplifiedDWGDatabase.SaveAs(strPath, DwgVersion.AC1024)
                    Case 3
                        SimplifiedDWGDatabase.SaveAs(strPath, DwgVersion.AC1021)
                    Case 4
                        SimplifiedDWGDatabase.SaveAs(strPath, DwgVersion.AC1018)
                    Case 5
                        SimplifiedDWGDatabase.SaveAs(strPath, DwgVersion.AC1015)
                    Case 6
                        SimplifiedDWGDatabase.DxfOut(strPath, VerNumb, DwgVersion.AC1032)
                    Case 7
                        SimplifiedDWGDatabase.DxfOut(strPath, VerNumb, DwgVersion.AC1027)
                    Case 8
                        SimplifiedDWGDatabase.DxfOut(strPath, VerNumb, DwgVersion.AC1024)
                    Case 9
                        SimplifiedDWGDatabase.DxfOut(strPath, VerNumb, DwgVersion.AC1021)
                    Case 10
                        SimplifiedDWGDatabase.DxfOut(strPath, VerNumb, DwgVersion.AC1018)
                    Case 11
                        SimplifiedDWGDatabase.DxfOut(strPath, VerNumb, DwgVersion.AC1015)
                End Select

            End Using
        Catch ex As System.Exception
            ' The error is shown, and the command stops before the second pass reads the path.
            Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbLf & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Fills EntityPair for every selected object from mapping. Plain objects map source handle to
    ''' clone handle directly. For a subsystem reference, each polyline in its definition is matched
    ''' against the cloned definition by oEntOriginalHandle. This must run before the save, because
    ''' TrimEnvelope, SaveConnection and AddJumperVertices find clones through EntityPair.
    ''' </summary>
    Private Sub SetEntityMapping(SelObjColl As ObjectIdCollection, mapping As IdMapping, DestDB As Database)
        Dim acTrans As Transaction = doc.TransactionManager.StartTransaction()
        ' A lock is needed because the command runs in session context and block definitions are
        ' opened for write below. Finally releases the lock even when the transaction fails.
        Dim docLock As DocumentLock = doc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        Try
            Using acTrans
                Try
                    For Each objid As ObjectId In SelObjColl
                        ' Mapp.Value is the ObjectId of the clone in DestDB.
                        Dim Mapp As IdPair = mapping.Item(objid)
                        ' Only references that SymbolProperty reports as subsystems take this
                        ' path. Their envelope polylines live in the block definition, and no pair
                        ' is recorded for the reference itself.
                        If (objid.ObjectClass.DxfName = "INSERT") AndAlso (oSymProp.IsValidSubSystem(objid)) Then
                            Dim oSymRef As BlockReference = acTrans.GetObject(objid, OpenMode.ForRead)
                            Dim oBlkDefn As BlockTableRecord = acTrans.GetObject(oSymRef.BlockTableRecord, OpenMode.ForWrite)
                            Dim oBlkEnt As BlockTableRecordEnumerator = oBlkDefn.GetEnumerator()
                            While oBlkEnt.MoveNext()
                                Dim obj As DBObject = acTrans.GetObject(oBlkEnt.Current, OpenMode.ForWrite)
                                If TypeOf obj Is Polyline Then
                                    Dim EnvHandle As String = oSymProp.oEntOriginalHandle(obj)
                                    Dim ValHand As String = GetEntityMappingForEnvelope(DestDB, Mapp.Value, EnvHandle)
                                    ' Set by key, as a second reference of the same sub-system
                                    ' finds the same polylines of its definition again.
                                    EntityPair(EnvHandle) = ValHand
                                End If
                            End While
                        Else
                            ' Handles are stored as decimal strings of Handle.Value;
                            ' GetObjectIDFromHandle turns them back into handles with CLng.
                            EntityPair.Add(objid.Handle.Value.ToString, Mapp.Value.Handle.Value.ToString)
                        End If

                    Next
                    acTrans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()
                End Try
            End Using
        Finally
            docLock.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Searches the definition of the cloned subsystem reference objid in DestDB for a polyline
    ''' whose oEntOriginalHandle equals SourceEnvHandle, and returns its handle as a decimal string.
    ''' It returns an empty string when objid is not a block reference or not a subsystem, or when
    ''' no polyline matches.
    ''' </summary>
    Private Function GetEntityMappingForEnvelope(DestDB As Database, objid As ObjectId, SourceEnvHandle As String) As String
        Dim acTrans As Transaction = DestDB.TransactionManager.StartTransaction()
        Dim EnvHande As String = ""
        Using acTrans
            Try
                ' The DxfName "INSERT" identifies block references without opening the object.
                If (objid.ObjectClass.DxfName = "INSERT") Then
                    Dim oSymRef As BlockReference = acTrans.GetObject(objid, OpenMode.ForRead)
                    If (oSymProp.IsValidSubSystem(oSymRef)) Then
                        Dim oBlkDefn As BlockTableRecord = acTrans.GetObject(oSymRef.BlockTableRecord, OpenMode.ForWrite)
                        Dim oBlkEnt As BlockTableRecordEnumerator = oBlkDefn.GetEnumerator()
                        While oBlkEnt.MoveNext()
                            Dim obj As DBObject = acTrans.GetObject(oBlkEnt.Current, OpenMode.ForWrite)
                            If TypeOf obj Is Polyline Then
                                Dim EnvHandle As String = oSymProp.oEntOriginalHandle(obj)
                                If SourceEnvHandle = EnvHandle Then
                                    EnvHande = obj.Handle.Value.ToString()
                                    Exit While
                                End If
                            End If
                        End While
                    End If
                End If
                acTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTrans.Abort()
            End Try

        End Using
        Return EnvHande
    End Function

    ''' <summary>
    ''' Runs a second pass over the saved file. It reads the file into a documentless database and
    ''' makes that the working database while every model-space entity is processed. It then trims
    ''' envelopes, adds connection dots and jumpers, optionally switches to layer colours, zooms to
    ''' extents, and saves again in the same format.
    ''' </summary>
    Public Sub addTextToDWG(filepath As Object, IsImperial As Boolean)

        Dim mDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = mDoc.Editor
        Dim wdb As Database = HostApplicationServices.WorkingDatabase
        ' False, True starts an empty database that gets its contents from ReadDwgFile. It belongs
        ' to no document, so no lock is needed.
        Dim db As New Database(False, True)
        Try
            'try to use same method of reading as in AddTextToDWG
            If filepath.item2 >= 6 Then db.DxfIn(filepath.item1, Nothing) Else db.ReadDwgFile(filepath.item1, System.IO.FileShare.ReadWrite, False, "")
            ' CloseInput(True) loads everything and releases the file, which lets the SaveAs at
            ' the end write back to the same path.
            db.CloseInput(True)
            ' Operations such as ExplodeToOwnerSpace and SetDatabaseDefaults act on the working
            ' database, so it points at the side database during processing. The previous one is
            ' kept in wdb and restored afterwards.
            HostApplicationServices.WorkingDatabase = db
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' When the file cannot be read, the working database has not been switched yet, so
            ' returning here leaves the session unchanged.
            ed.WriteMessage(vbLf & "Unable to open .dwg file : " & ex.StackTrace)
            Return
        End Try
        Using myTrans As Transaction = db.TransactionManager.StartTransaction()

            Try
                'get block table
                Dim acBlkTbl As BlockTable
                acBlkTbl = TryCast(myTrans.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)

                'get the model space layout and write
                Dim myResBuf As New ResultBuffer
                Dim btr As BlockTableRecord
                btr = TryCast(myTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
                'select the objects in the model space record
                For Each objId As ObjectId In btr
                    Dim ent As Entity = myTrans.GetObject(objId, OpenMode.ForWrite)
                    If (objId.ObjectClass.DxfName = "INSERT") Then
                        ' This local SymbolProperty only decides IsSubSystem; ProcessSymbol itself
                        ' uses the oSymProp field created from the source document.
                        Dim oSymProp As SymbolProperty = New SymbolProperty(mDoc)

                        Dim IsSubSystem As Boolean = True
                        If (oSymProp.IsValidSubSystem(ent)) Then
                            IsSubSystem = True
                        Else
                            IsSubSystem = False
                        End If
                        ' ProcessSymbol reads the JumpingReference and EnvelopeData xdata, so it
                        ' has to run before RemoveAllXDataFromEntity strips the xdata below.
                        ProcessSymbol(myTrans, ent, db, IsSubSystem)
                        oSymProp = Nothing
                    End If
                    If My.Settings.BlackAndWhite AndAlso Not ent.IsErased Then
                        ' Colour index 256 means ByLayer. ChangeColorToBlackAndWhite later sets
                        ' every layer to colour 7, so these entities all draw in that colour.
                        ent.ColorIndex = 256
                    End If
                    RemoveAllXDataFromEntity(ent)
                Next
                ' TrimEnvelope needs EnvelopePortDict, which is complete only after every
                ' model-space symbol has gone through ProcessSymbol in the loop above.
                TrimEnvelope(myTrans, db, btr)
                CreateConnectionDots(myTrans, btr, db)
                If My.Settings.BlackAndWhite Then
                    ChangeColorToBlackAndWhite(myTrans, db)
                End If
                ' Zooming comes last so the extents include the new segments, texts and dots.
                ZoomExtents(db)

                ' On an AutoCAD runtime error this pass is aborted. The working database is still
                ' restored and the file still saved below, with the contents as read.
                myTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                myTrans.Abort()
            End Try
        End Using

        HostApplicationServices.WorkingDatabase = wdb
        If IsImperial Then
            Dim tempSet As New Settings
            tempSet.DrawingUnit = Settings.EnumUnitType.Imperial
            CUtility.SaveData(tempSet, db)
        End If
        ' Uses the same index-to-format table as CopyReqObjectstoNewSheet. This second save
        ' overwrites the file written there with the simplified content.
        Dim VerNumb As Integer = 16
        Dim strPath As String = filepath.item1
        Dim intFiletypeIndex As String = filepath.item2

        Select Case (intFiletypeIndex)
            Case 0
                db.SaveAs(strPath, DwgVersion.AC1032)
            Case 1
                db.SaveAs(strPath, DwgVersion.AC1027)
            Case 2
                db.SaveAs(strPath, DwgVersion.AC1024)
            Case 3
                db.SaveAs(strPath, DwgVersion.AC1021)
            Case 4
                db.SaveAs(strPath, DwgVersion.AC1018)
            Case 5
                db.SaveAs(strPath, DwgVersion.AC1015)
            Case 6
                db.DxfOut(strPath, VerNumb, DwgVersion.AC1032)
            Case 7
                db.DxfOut(strPath, VerNumb, DwgVersion.AC1027)
            Case 8
                db.DxfOut(strPath, VerNumb, DwgVersion.AC1024)
            Case 9
                db.DxfOut(strPath, VerNumb, DwgVersion.AC1021)
            Case 10
                db.DxfOut(strPath, VerNumb, DwgVersion.AC1018)
            Case 11
                db.DxfOut(strPath, VerNumb, DwgVersion.AC1015)
        End Select


    End Sub
    ''' <summary>
    ''' Recomputes the extents and sets the active model-space viewport to show them. Grid, snap and
    ''' grid-major values are copied from the current session's system variables into that viewport.
    ''' </summary>
    Public Sub ZoomExtents(myDB As Database)
        ' Upd the extent of the AutoCAD work area
        myDB.UpdateExt(True)

        Dim acTrans As Transaction = myDB.TransactionManager.StartTransaction()
        Using acTrans
            Try
                ' Check if we are in Model Space
                If myDB.TileMode = True Then
                    ' Get the Viewport Table
                    Dim AcVportTbl As ViewportTable = CType(acTrans.GetObject(myDB.ViewportTableId, OpenMode.ForRead), ViewportTable)
                    ' "*Active" is the viewport table record of the current model-space viewport.
                    Dim AcVportTblRec As ViewportTableRecord = acTrans.GetObject(AcVportTbl.Item("*Active"), OpenMode.ForWrite)

                    With AcVportTblRec
                        .GridIncrements = CType(Application.GetSystemVariable("GRIDUNIT"), Autodesk.AutoCAD.Geometry.Point2d)
                        .SnapIncrements = CType(Application.GetSystemVariable("SNAPUNIT"), Autodesk.AutoCAD.Geometry.Point2d)
                        .GridMajor = CType(Application.GetSystemVariable("GRIDMAJOR"), Integer)


                        Dim maxExt As Autodesk.AutoCAD.Geometry.Point3d = myDB.Extmax
                        Dim minExt As Autodesk.AutoCAD.Geometry.Point3d = myDB.Extmin
                        ' Convert Extents from WCS to ViewportTableRecord DCS
                        Dim maxPnt As Autodesk.AutoCAD.Geometry.Point2d = New Autodesk.AutoCAD.Geometry.Point2d(maxExt.X, maxExt.Y)
                        Dim minPnt As Autodesk.AutoCAD.Geometry.Point2d = New Autodesk.AutoCAD.Geometry.Point2d(minExt.X, minExt.Y)
                        ' Get the Center Point of the Drawing
                        .CenterPoint = minPnt + ((maxPnt - minPnt) / 2.0)
                        ' Get View Height
                        .Height = maxPnt.Y - minPnt.Y
                        ' Get View Width
                        .Width = maxPnt.X - minPnt.X

                    End With
                    myDB.UpdateExt(True)
                Else
                    'Tilemode is not enabled, do nothing
                End If
            Catch ex As System.Exception
                ' Errors are shown in a message box. The transaction is still committed below,
                ' keeping any properties set before the error.
                MsgBox("Erreur de zoom, " & ex.Message)
            End Try
            acTrans.Commit()
        End Using

    End Sub

    ''' <summary>
    ''' Sets every layer, including layer 0, to colour index 7. Combined with the ByLayer colours
    ''' assigned in addTextToDWG and ProcessSymbol, this gives single-colour output.
    ''' </summary>
    Private Sub ChangeColorToBlackAndWhite(acTrans As Transaction, db As Database)
        Dim LayerTable As LayerTable = acTrans.GetObject(db.LayerTableId, OpenMode.ForRead)
        Dim LayerTableRecord As LayerTableRecord
        For Each layerID As ObjectId In LayerTable
            LayerTableRecord = acTrans.GetObject(layerID, OpenMode.ForRead)
            LayerTableRecord.UpgradeOpen()
            LayerTableRecord.Color = Color.FromColorIndex(ColorMethod.ByAci, 7)
        Next
    End Sub

    ''' <summary>
    ''' Simplifies one block reference by editing its block definition in place. Nested port
    ''' references become texts, and rotation arrows and attribute-free nested blocks are exploded.
    ''' Wide closed polylines become thin outlines with a solid hatch, jumper MText is exploded, and
    ''' existing hatches are rebuilt by HatchConvert. Valid nested symbols are handled recursively.
    ''' Because the definition is shared, every reference to the same block shows the edits.
    ''' </summary>
    Private Sub ProcessSymbol(tr As Transaction, oBlkRef As BlockReference, db As Database, IsSubsytem As Boolean)
        Dim oSymbolProp As New SymbolProperty(doc)

        Dim oBlkDefn As BlockTableRecord = tr.GetObject(oBlkRef.BlockTableRecord, OpenMode.ForWrite)

        ' The port is recorded before its definition is touched. The handle stored is this
        ' reference's handle in the simplified database.
        If oSymProp.IsPortSymbol(oBlkRef) Then
            GetPortEnvelopeInfo(oBlkRef)
        End If

        Dim IsJumper As Boolean = False
        ' JumpingReference xdata marks the symbol as a jumper, whose MText is exploded below.
        Dim xdatas As ResultBuffer = oBlkRef.GetXDataForApplication("JumpingReference")
        If xdatas IsNot Nothing Then
            IsJumper = True

        End If

        ' Hatches created below are added to HatchIDs, so the Hatch branch skips them if the
        ' enumeration reaches them.
        Dim oBlkEnt As BlockTableRecordEnumerator = oBlkDefn.GetEnumerator()
        Dim DBObjColl As New DBObjectCollection
        Dim HatchIDs As ObjectIdCollection = New ObjectIdCollection()
        While (oBlkEnt.MoveNext())
            Dim oEnt As Entity = tr.GetObject(oBlkEnt.Current, OpenMode.ForWrite)
            ' convert block references to attributes into attributes only
            If TypeOf oEnt Is BlockReference Then
                Dim subSymBlkRef As BlockReference = oEnt

                ' A nested PORT reference keeps only its PORT_NAME, as plain text in this
                ' definition, and is then erased.
                If (subSymBlkRef.Name.ToUpper = "PORT") Then
                    PortAttributeToText(db, oBlkDefn, oBlkRef, subSymBlkRef)
                    subSymBlkRef.Erase()
                ElseIf (subSymBlkRef.Name.StartsWith("*U") Or subSymBlkRef.Name.StartsWith("RotationArrow")) And subSymBlkRef.IsDynamicBlock Then
                    Dim prototypeBlockDef As BlockTableRecord = tr.GetObject(subSymBlkRef.DynamicBlockTableRecord, OpenMode.ForRead)
                    If prototypeBlockDef.Name = "RotationArrow" Then
                        subSymBlkRef.ExplodeToOwnerSpace()
                        subSymBlkRef.Erase()
                    End If
                ElseIf oSymProp.IsValidSymbol(oEnt) Then
                    ' The nested symbol is simplified first. It is then exploded into this
                    ' definition only when neither the reference nor its dynamic definition
                    ' carries attributes, so references with attributes stay blocks.
                    ProcessSymbol(tr, subSymBlkRef, db, IsSubsytem)
                    If subSymBlkRef.AttributeCollection.Count = 0 Then
                        Dim PrototypeBlockDef As BlockTableRecord = tr.GetObject(subSymBlkRef.DynamicBlockTableRecord, OpenMode.ForRead)
                        If Not PrototypeBlockDef.HasAttributeDefinitions Then
                            subSymBlkRef.ExplodeToOwnerSpace()
                            subSymBlkRef.Erase()
                        End If
                    End If
                Else
                    ' Other nested blocks follow the same rule: they are exploded and erased only
                    ' when they have no attributes and their definition defines none.
                    If subSymBlkRef.AttributeCollection.Count = 0 Then
                        Dim PrototypeBlockDef As BlockTableRecord = tr.GetObject(subSymBlkRef.DynamicBlockTableRecord, OpenMode.ForRead)
                        If Not PrototypeBlockDef.HasAttributeDefinitions Then
                            subSymBlkRef.ExplodeToOwnerSpace()
                            subSymBlkRef.Erase()
                        End If
                    End If
                End If
            ElseIf TypeOf oEnt Is Polyline Then
                Dim oPolyline As Polyline = tr.GetObject(oBlkEnt.Current, OpenMode.ForWrite)
                If My.Settings.BlackAndWhite Then
                    oPolyline.ColorIndex = 256
                End If
                ' Only closed polylines drawn with a constant width are converted. The width is
                ' replaced by a solid hatch bounded by the polyline itself.
                If oPolyline.Closed And oPolyline.ConstantWidth > 0.0 Then
                    Dim LinetypeScale As Double = 1
                    ' For inch-based definitions with a width above 0.5, the half width is scaled
                    ' by about 0.0394. A width of 2 then moves each end by 2 × 0.0394 / 2 ≈ 0.039
                    ' instead of by 1.
                    If oBlkDefn.Units = UnitsValue.Inches And oPolyline.ConstantWidth > 0.5 Then
                        LinetypeScale = 0.03937007874015748
                    End If
                    ' The first segment counts as vertical when its end X values differ by less
                    ' than 0.01; otherwise it is treated as horizontal.
                    If Math.Abs(oPolyline.GetPoint2dAt(0).X - oPolyline.GetPoint2dAt(1).X) < 0.01 Then

                        ' Both ends move outward by half the width, so the thin outline covers the
                        ' length the wide polyline drew. A segment from (0,10) to (0,0) with width
                        ' 2 becomes (0,11) to (0,-1). Point 1 takes the X of point 0, keeping the
                        ' segment exactly vertical.
                        If oPolyline.GetPoint2dAt(0).Y > oPolyline.GetPoint2dAt(1).Y Then

                            oPolyline.SetPointAt(0, New Point2d(oPolyline.GetPoint2dAt(0).X, oPolyline.GetPoint2dAt(0).Y + ((oPolyline.ConstantWidth * LinetypeScale) / 2)))
                            oPolyline.SetPointAt(1, New Point2d(oPolyline.GetPoint2dAt(0).X, oPolyline.GetPoint2dAt(1).Y - ((oPolyline.ConstantWidth * LinetypeScale) / 2)))
                        Else
                            oPolyline.SetPointAt(0, New Point2d(oPolyline.GetPoint2dAt(0).X, oPolyline.GetPoint2dAt(0).Y - ((oPolyline.ConstantWidth * LinetypeScale) / 2)))
                            oPolyline.SetPointAt(1, New Point2d(oPolyline.GetPoint2dAt(0).X, oPolyline.GetPoint2dAt(1).Y + ((oPolyline.ConstantWidth * LinetypeScale) / 2)))
                        End If
                    Else
                        ' In the horizontal case the ends move outward along X by half the width,
                        ' and point 1 takes point 0's Y. For example, (10,3) to (0,3) with width 2
                        ' becomes (11,3) to (-1,3).
                        If oPolyline.GetPoint2dAt(0).X > oPolyline.GetPoint2dAt(1).X Then
                            oPolyline.SetPointAt(0, New Point2d(oPolyline.GetPoint2dAt(0).X + ((oPolyline.ConstantWidth * LinetypeScale) / 2), oPolyline.GetPoint2dAt(0).Y))
                            oPolyline.SetPointAt(1, New Point2d(oPolyline.GetPoint2dAt(1).X - ((oPolyline.ConstantWidth * LinetypeScale) / 2), oPolyline.GetPoint2dAt(0).Y))
                        Else
                            oPolyline.SetPointAt(0, New Point2d(oPolyline.GetPoint2dAt(0).X - ((oPolyline.ConstantWidth * LinetypeScale) / 2), oPolyline.GetPoint2dAt(0).Y))
                            oPolyline.SetPointAt(1, New Point2d(oPolyline.GetPoint2dAt(1).X + ((oPolyline.ConstantWidth * LinetypeScale) / 2), oPolyline.GetPoint2dAt(0).Y))
                        End If
                    End If


                    Dim ObjIDColl As ObjectIdCollection = New ObjectIdCollection()
                    ObjIDColl.Add(oPolyline.ObjectId)

                    Dim hatch_simplify = New Hatch()
                    Dim vector = New Vector3d(0.0, 0.0, 1.0)
                    hatch_simplify.Normal = vector
                    hatch_simplify.Elevation = 0.0
                    hatch_simplify.PatternScale = 2
                    hatch_simplify.SetHatchPattern(HatchPatternType.PreDefined, "SOLID")

                    hatch_simplify.Layer = oPolyline.Layer
                    hatch_simplify.ColorIndex = oPolyline.ColorIndex
                    ' The hatch must belong to a database before Associative and AppendLoop are
                    ' set, so it is appended and registered with the transaction first.
                    oBlkDefn.AppendEntity(hatch_simplify)
                    tr.AddNewlyCreatedDBObject(hatch_simplify, True)
                    hatch_simplify.Associative = True
                    hatch_simplify.AppendLoop(HatchLoopTypes.External, ObjIDColl)
                    ' helps in deciding the toolbar color
                    hatch_simplify.EvaluateHatch(True)
                    ' With the width removed, the polyline stays only as the thin boundary of the
                    ' new hatch.
                    oPolyline.ConstantWidth = 0
                    HatchIDs.Add(hatch_simplify.ObjectId)
                End If

            ElseIf TypeOf oEnt Is MText And IsJumper Then
                Dim tempText As DBText = New DBText
                Dim mTextObj As MText = oEnt
                Dim dbo_coll As DBObjectCollection = New DBObjectCollection()
                mTextObj.Explode(dbo_coll)
                For Each dbo As DBObject In dbo_coll
                    oBlkDefn.AppendEntity(dbo)
                    tr.AddNewlyCreatedDBObject(dbo, True)
                Next
                mTextObj.Erase()
            ElseIf TypeOf oEnt Is Hatch Then
                ' Hatches created above for wide polylines are skipped; every other hatch is
                ' collected for HatchConvert.
                If Not HatchIDs.Contains(oBlkEnt.Current) Then
                    Dim SelHatch As Hatch = tr.GetObject(oBlkEnt.Current, OpenMode.ForWrite)
                    DBObjColl.Add(SelHatch)
                End If
            End If

        End While
        ' Collected hatches are rebuilt after the loop. HatchIDs.Count then tells AttributeToText
        ' whether any wide polylines were converted.
        HatchConvert(DBObjColl, oBlkDefn, tr)
        AttributeToText(db, oBlkDefn, oBlkRef, IsSubsytem, HatchIDs.Count)
        ' A subsystem with at least one converted wide polyline is exploded into its owner and
        ' erased, so its hatches and texts become loose entities there.
        If IsSubsytem And HatchIDs.Count > 0 Then
            oBlkRef.ExplodeToOwnerSpace()
            oBlkRef.Erase()
        End If

    End Sub

    ''' <summary>
    ''' Clears the xdata of every application registered on ent. The names are gathered from group
    ''' code 1001 entries, and assigning a buffer holding only an application name clears that
    ''' application's data. The entity is then downgraded and disposed, and any exception is
    ''' swallowed.
    ''' </summary>
    Public Shared Sub RemoveAllXDataFromEntity(ent As Entity)
        Try
            If ent.XData IsNot Nothing Then
                Dim xdataAppNames As New List(Of String)()
                For Each oTypeVal As TypedValue In ent.XData
                    If oTypeVal.TypeCode = 1001 Then
                        xdataAppNames.Add(oTypeVal.Value.ToString)
                    End If
                Next
                If Not ent.IsWriteEnabled Then
                    ent.UpgradeOpen()
                End If
                For Each appName As String In xdataAppNames
                    ent.XData = New ResultBuffer(New TypedValue(1001, appName))
                Next
                ent.DowngradeOpen()
                ent.Dispose()
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads a port's EnvelopeData xdata. The 1000 string names the envelope and is later
    ''' translated through EntityPair; the 1040 real is the side code. The port is stored as
    ''' "portHandle@side" under that envelope, so handle 419 with side 2.0 gives "419@2". Ports
    ''' without this xdata are ignored, and one without a 1000 entry is filed under an empty key.
    ''' </summary>
    Private Sub GetPortEnvelopeInfo(oPortBlk As BlockReference)
        Try
            Dim xdatas As ResultBuffer = oPortBlk.GetXDataForApplication("EnvelopeData")
            Dim EnvHandle As String = ""
            Dim PosV As String = ""
            If xdatas IsNot Nothing Then
                Dim xdIter As ResultBufferEnumerator = xdatas.GetEnumerator()
                While xdIter.MoveNext
                    Dim typeVal As TypedValue = xdIter.Current
                    If typeVal.TypeCode = 1000 Then
                        EnvHandle = typeVal.Value
                    ElseIf typeVal.TypeCode = 1040 Then
                        PosV = typeVal.Value
                    End If
                End While
                Dim lstPortHandles As List(Of String) = New List(Of String)
                If Not EnvelopePortDict.ContainsKey(EnvHandle) Then
                    lstPortHandles.Add(oPortBlk.Handle.Value.ToString + "@" + PosV)
                    EnvelopePortDict.Add(EnvHandle, lstPortHandles)
                Else
                    lstPortHandles = EnvelopePortDict.Item(EnvHandle)
                    lstPortHandles.Add(oPortBlk.Handle.Value.ToString + "@" + PosV)
                    EnvelopePortDict.Item(EnvHandle) = lstPortHandles
                End If
            End If
        Catch ex As System.Exception
        End Try
    End Sub

#End Region

#Region "Trim Envelopes"
    ''' <summary>
    ''' Translates a source handle into the simplified database through EntityPair and returns the
    ''' ObjectId. A handle missing from EntityPair, or mapped to an empty string, raises an error
    ''' inside the Try, and Return Nothing then yields ObjectId.Null.
    ''' </summary>
    Friend Function GetObjectIDFromHandleFromOtherDatabse(ObjectHandle As String, SimplifiedDWGDatabase As Database) As ObjectId
        Try
            Dim SourceDBObjID As New ObjectId
            Dim hand As New Handle
            hand = New Handle(CLng(EntityPair(ObjectHandle)))
            Dim Retval As Integer
            ' False asks GetObjectId not to create an id for an unknown handle.
            SourceDBObjID = SimplifiedDWGDatabase.GetObjectId(False, hand, Retval)
            Return SourceDBObjID
        Catch ex As System.Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same lookup without EntityPair, for handles that already belong to the simplified database,
    ''' such as the port handles in EnvelopePortDict.
    ''' </summary>
    Friend Function GetObjectIDFromHandle(ObjectHandle As String, SimplifiedDWGDatabase As Database) As ObjectId
        Try
            Dim SourceDBObjID As New ObjectId
            Dim hand As New Handle
            hand = New Handle(CLng(ObjectHandle))
            Dim Retval As Integer
            SourceDBObjID = SimplifiedDWGDatabase.GetObjectId(False, hand, Retval)
            Return SourceDBObjID
        Catch ex As System.Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Splits one envelope's entries into the four side collections by the code after "@", then
    ''' orders each side. Codes are compared as text: "0", "1" and "2" select top, bottom and left,
    ''' and any other code, such as "3", goes right.
    ''' </summary>
    Private Sub SortPorts(db As Database, acTrans As Transaction, PortAndPosList As List(Of String))


        Try
            Dim PortPos As String = ""
            Dim PortHanlde As String = ""
            TopPorts = New ObjectIdCollection()
            BottomPorts = New ObjectIdCollection()
            LeftPorts = New ObjectIdCollection()
            RightPorts = New ObjectIdCollection()
            For Each item As String In PortAndPosList
                ' An entry without "@" makes lstData(1) fail, and the handler ends sorting for
                ' this envelope.
                Dim lstData As String() = item.Split("@".ToCharArray)
                PortHanlde = lstData(0)
                PortPos = lstData(1)
                If PortPos = "0" Then
                    TopPorts.Add(GetObjectIDFromHandle(PortHanlde, db))
                ElseIf PortPos = "1" Then
                    BottomPorts.Add(GetObjectIDFromHandle(PortHanlde, db))
                ElseIf PortPos = "2" Then
                    LeftPorts.Add(GetObjectIDFromHandle(PortHanlde, db))
                Else
                    RightPorts.Add(GetObjectIDFromHandle(PortHanlde, db))
                End If
            Next

            SortPortsAccToPosition(acTrans, TopPorts, 0)
            SortPortsAccToPosition(acTrans, BottomPorts, 1)
            SortPortsAccToPosition(acTrans, LeftPorts, 2)
            SortPortsAccToPosition(acTrans, RightPorts, 3)
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Orders port references along a side by the maximum point of their best-fit extents: X for
    ''' top and bottom, Y for left and right. Top and left come out descending, bottom and right
    ''' ascending, so top ports at X 5, 1 and 3 become 5, 3, 1. Two ports with the same key make
    ''' Dictionary.Add throw, which is not a Runtime.Exception, so SortPorts' handler catches it and
    ''' the remaining sides stay unsorted.
    ''' </summary>
    Private Shared Sub SortPortsAccToPosition(acTrans As Transaction, ByRef SymbolIDs As ObjectIdCollection, oPosition As Integer)
        Dim SortedIDColl As ObjectIdCollection = New ObjectIdCollection()
        Dim SortedPortList As Dictionary(Of Double, ObjectId) = New Dictionary(Of Double, ObjectId)

        Try
            For Each oPtId As ObjectId In SymbolIDs
                Dim oSym As BlockReference = acTrans.GetObject(oPtId, OpenMode.ForRead)
                Dim AttDU As Geometry.Point3d = oSym.GeometryExtentsBestFit.MaxPoint
                If oPosition = 2 Or oPosition = 3 Then
                    Dim APortY As Double = AttDU.Y
                    SortedPortList.Add(APortY, oPtId)
                Else
                    Dim APortX As Double = AttDU.X
                    SortedPortList.Add(APortX, oPtId)
                End If
            Next
            Dim Numbers As List(Of Double) = SortedPortList.Keys.ToList()
            Numbers.Sort()
            ' These orders suit an outline whose vertices run clockwise, where each side meets
            ' first the port farthest from the edge's start. On a top edge from (0,5) to (10,5),
            ' descending X handles the port at 8 before the one at 3, as
            ' CheckIntersectionWithPortAndTrim requires.
            If oPosition = 0 Or oPosition = 2 Then
                For indx As Integer = (Numbers.Count - 1) To 0 Step -1
                    SortedIDColl.Add(SortedPortList(Numbers(indx)))
                Next
            Else
                For Each dPortX As Double In Numbers
                    SortedIDColl.Add(SortedPortList(dPortX))
                Next
            End If
            ' SymbolIDs is ByRef, so the caller's field now refers to the sorted collection.
            SymbolIDs.Clear()
            SymbolIDs = SortedIDColl
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Replaces every envelope polyline that has ports with one two-point polyline per edge, each
    ''' cut where a port box crosses it, and erases the original. The new segments go into the same
    ''' owner: model space, or the block definition holding the envelope.
    ''' </summary>
    Private Sub TrimEnvelope(acTrans As Transaction, db As Database, btr As BlockTableRecord)
        Try
            Dim EnvelpeID As ObjectId = New ObjectId
            Dim PortAndPosList As List(Of String) = New List(Of String)
            Dim acBlockRefTop As Polyline = New Polyline()
            Dim oNewEnv As Polyline = New Polyline()
            Dim myOwner As BlockTableRecord = btr
            For Each KValue As KeyValuePair(Of String, List(Of String)) In EnvelopePortDict
                ' EnvelopePortDict keys are source handles, so they go through EntityPair; port
                ' handles are looked up directly in db.
                EnvelpeID = GetObjectIDFromHandleFromOtherDatabse(KValue.Key, db)
                PortAndPosList = KValue.Value
                SortPorts(db, acTrans, PortAndPosList)
                If PortAndPosList.Count > 0 Then
                    acBlockRefTop = acTrans.GetObject(EnvelpeID, OpenMode.ForWrite)
                    ' BlockName tells whether the envelope lies in model space; otherwise its
                    ' owning definition receives the segments.
                    If Not acBlockRefTop.BlockName = "*Model_Space" Then
                        Dim EnvelopeBlockID As ObjectId = acBlockRefTop.BlockId
                        btr = acTrans.GetObject(EnvelopeBlockID, OpenMode.ForRead)
                    Else
                        btr = myOwner
                    End If

                    ' Edge i runs from vertex i to vertex i+1, and the last edge closes back to
                    ' vertex 0. For the rectangle (0,0),(0,5),(10,5),(10,0), this gives four
                    ' edges, the last being (10,0) to (0,0).
                    For index As Integer = 0 To acBlockRefTop.NumberOfVertices - 1
                        oNewEnv = New Polyline()
                        If acBlockRefTop.NumberOfVertices > index + 1 Then
                            oNewEnv.AddVertexAt(0, New Point2d(acBlockRefTop.GetPoint3dAt(index).X, acBlockRefTop.GetPoint3dAt(index).Y), 0, 0, 0)
                            oNewEnv.AddVertexAt(1, New Point2d(acBlockRefTop.GetPoint3dAt(index + 1).X, acBlockRefTop.GetPoint3dAt(index + 1).Y), 0, 0, 0)
                        Else
                            oNewEnv.AddVertexAt(0, New Point2d(acBlockRefTop.GetPoint3dAt(index).X, acBlockRefTop.GetPoint3dAt(index).Y), 0, 0, 0)
                            oNewEnv.AddVertexAt(1, New Point2d(acBlockRefTop.GetPoint3dAt(0).X, acBlockRefTop.GetPoint3dAt(0).Y), 0, 0, 0)
                        End If
                        CopyEnvelopeProps(oNewEnv, acBlockRefTop, acTrans)
                        ' An edge within 0.1 of horizontal is a top edge when its Y lies within
                        ' 0.01 of the envelope's maximum Y, and a bottom edge otherwise. Vertical
                        ' edges likewise choose right at the maximum X, else left. Slanted edges
                        ' are kept uncut.
                        If Math.Abs(oNewEnv.StartPoint.Y - oNewEnv.EndPoint.Y) <= 0.1 Then
                            If Math.Abs(oNewEnv.StartPoint.Y - acBlockRefTop.Bounds.Value.MaxPoint.Y) < 0.01 Then
                                CheckIntersectionWithPortAndTrim(TopPorts, acTrans, acBlockRefTop, oNewEnv, btr)
                            Else
                                CheckIntersectionWithPortAndTrim(BottomPorts, acTrans, acBlockRefTop, oNewEnv, btr)
                            End If
                        ElseIf Math.Abs(oNewEnv.StartPoint.X - oNewEnv.EndPoint.X) <= 0.1 Then

                            If Math.Abs(oNewEnv.StartPoint.X - acBlockRefTop.Bounds.Value.MaxPoint.X) < 0.01 Then
                                CheckIntersectionWithPortAndTrim(RightPorts, acTrans, acBlockRefTop, oNewEnv, btr)
                            Else
                                CheckIntersectionWithPortAndTrim(LeftPorts, acTrans, acBlockRefTop, oNewEnv, btr)
                            End If

                        End If
                        ' The shortened edge is appended after trimming; pieces beyond ports were
                        ' already appended by CheckIntersectionWithPortAndTrim.
                        btr.AppendEntity(oNewEnv)
                        acTrans.AddNewlyCreatedDBObject(oNewEnv, True)

                    Next
                    acBlockRefTop.Erase()
                End If
            Next
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' For each port, intersects the edge acLine with the port's box. When exactly two crossings
    ''' exist, acLine is cut to end at the crossing nearer its start, and a new polyline carries the
    ''' rest from the farther crossing to the old end. Edge (0,10)–(10,10) with crossings (6,10) and
    ''' (4,10) leaves (0,10)–(4,10) and adds (6,10)–(10,10). A port touching at one point, or at
    ''' more than two, is ignored.
    ''' </summary>
    Private Sub CheckIntersectionWithPortAndTrim(oPortCollection As ObjectIdCollection, acTrans As Transaction, oEnv As Polyline, acLine As Polyline, btr As BlockTableRecord)
        Try
            Dim gapTol As IntPtr = 0
            Dim extendThis As IntPtr = 0
            For Each opId As ObjectId In oPortCollection
                Dim oPortRef As BlockReference = acTrans.GetObject(opId, OpenMode.ForRead)
                Dim PortExtent As Polyline = GetPortExtents(oPortRef, acTrans)
                Dim an_intPtr As Point3dCollection = New Point3dCollection()
                acLine.IntersectWith(PortExtent, Intersect.OnBothOperands, an_intPtr, gapTol, extendThis)
                If an_intPtr.Count > 0 Then
                    If an_intPtr.Count = 2 Then
                        Dim NewPath As Polyline = New Polyline()
                        Dim IntersectionPoint As Point2d
                        ' Distances are measured from acLine's start. A later port is cut only if
                        ' it lies on the shortened start part, which the ordering from SortPorts
                        ' provides.
                        If acLine.GetPoint3dAt(0).DistanceTo(an_intPtr(0)) < acLine.GetPoint3dAt(0).DistanceTo(an_intPtr(1)) Then
                            IntersectionPoint = acLine.GetPoint2dAt(1)
                            acLine.SetPointAt(1, New Point2d(an_intPtr(0).X, an_intPtr(0).Y))
                            NewPath.AddVertexAt(0, New Point2d(an_intPtr(1).X, an_intPtr(1).Y), 0, 0, 0)
                            NewPath.AddVertexAt(1, IntersectionPoint, 0, 0, 0)
                        Else
                            IntersectionPoint = acLine.GetPoint2dAt(1)
                            acLine.SetPointAt(1, New Point2d(an_intPtr(1).X, an_intPtr(1).Y))
                            NewPath.AddVertexAt(0, New Point2d(an_intPtr(0).X, an_intPtr(0).Y), 0, 0, 0)
                            NewPath.AddVertexAt(1, IntersectionPoint, 0, 0, 0)
                        End If
                        CopyEnvelopeProps(NewPath, oEnv, acTrans)
                        btr.AppendEntity(NewPath)
                        acTrans.AddNewlyCreatedDBObject(NewPath, True)


                    End If
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds a closed rectangle around the visible geometry of a port definition, ignoring
    ''' attributes and text, and moves it into place with the reference's BlockTransform. Entities
    ''' spanning (-1,-1) to (1,1), in a port inserted at (20,5) with no rotation or scale and a base
    ''' point at the origin, give the box (19,4) to (21,6). With no visible geometry the box
    ''' collapses to a single point.
    ''' </summary>
    Private Function GetPortExtents(oPort As BlockReference, acTrans As Transaction) As Polyline
        Dim PortExtent As Polyline = New Polyline()
        Try
            Dim minextent() As Double = {0, 0}
            Dim maxextent() As Double = {0, 0}
            Dim oPortDef As BlockTableRecord = acTrans.GetObject(oPort.BlockTableRecord, OpenMode.ForRead)
            Dim blkEnum As BlockTableRecordEnumerator = oPortDef.GetEnumerator
            Dim Isfirst As Boolean = True
            While (blkEnum.MoveNext())
                Dim oEnt As Entity = acTrans.GetObject(blkEnum.Current, OpenMode.ForRead)
                If (TypeOf oEnt Is AttributeDefinition) Or (TypeOf oEnt Is AttributeReference) Or (TypeOf oEnt Is DBText) Then
                    Continue While
                End If
                If oEnt.Visible Then
                    Dim extent3D As Extents3d = oEnt.GeometricExtents
                    If Isfirst = True Then
                        minextent(0) = extent3D.MinPoint.X
                        minextent(1) = extent3D.MinPoint.Y
                        maxextent(0) = extent3D.MaxPoint.X
                        maxextent(1) = extent3D.MaxPoint.Y
                        Isfirst = False
                    Else
                        If extent3D.MinPoint.X <= minextent(0) Then
                            minextent(0) = extent3D.MinPoint.X
                        End If
                        If extent3D.MinPoint.Y <= minextent(1) Then
                            minextent(1) = extent3D.MinPoint.Y
                        End If
                        If extent3D.MaxPoint.X >= maxextent(0) Then
                            maxextent(0) = extent3D.MaxPoint.X
                        End If
                        If extent3D.MaxPoint.Y >= maxextent(1) Then
                            maxextent(1) = extent3D.MaxPoint.Y
                        End If
                    End If
                End If
            End While
            PortExtent.AddVertexAt(0, New Point2d(minextent(0), minextent(1)), 0, 0, 0)
            PortExtent.AddVertexAt(1, New Point2d(maxextent(0), minextent(1)), 0, 0, 0)
            PortExtent.AddVertexAt(2, New Point2d(maxextent(0), maxextent(1)), 0, 0, 0)
            PortExtent.AddVertexAt(3, New Point2d(minextent(0), maxextent(1)), 0, 0, 0)
            PortExtent.Closed = True
            PortExtent.TransformBy(oPort.BlockTransform)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
        Return PortExtent
    End Function

    ''' <summary>
    ''' Copies colour, linetype, linetype scale, layer and lineweight from the envelope. A linetype
    ''' that cannot be assigned is ignored, and the segment keeps its default.
    ''' </summary>
    Private Sub CopyEnvelopeProps(acLine As Polyline, oEnv As Polyline, acTrans As Transaction)
        acLine.Color = oEnv.Color
        Try
            acLine.Linetype = oEnv.Linetype
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
        acLine.LinetypeScale = oEnv.LinetypeScale
        acLine.LayerId = oEnv.LayerId
        acLine.LineWeight = oEnv.LineWeight
    End Sub
#End Region

#Region "AddConnections"
    ''' <summary>
    ''' Uses the connections recorded in the source document and finds each connection line's clone
    ''' through EntityPair. It adds dots at connected ends and jumper arcs, then brings all dot
    ''' hatches to the top of btr's draw order.
    ''' </summary>
    Public Sub CreateConnectionDots(tr As Transaction, btr As BlockTableRecord, db As Database)
        HatchCollection = New ObjectIdCollection()
        ' The connector size from the source document's settings becomes the dot radius.
        Dim connSetting As Settings = CUtility.ReadData(doc)
        Dim ConnectorSize As Double = connSetting.ConnectorSize
        Dim oConnections As Connections = ConnectionsManager.GetAllConnections(doc)
        For Each kvPair As KeyValuePair(Of ObjectId, Connection) In oConnections.GetConnectionsCollection
            SaveConnection(tr, btr, db, ConnectorSize, kvPair.Key, kvPair.Value)
            ' Jumpers are added only when the source connection line still exists and has jumper
            ' points.
            If (Not kvPair.Value.ObjectId.IsErased) And kvPair.Value.JumperPoints.Count > 0 Then
                AddJumperVertices(tr, btr, db, kvPair.Key, kvPair.Value)
            End If
        Next
        ChangeDrawOrder(tr, HatchCollection, btr)
    End Sub

    ''' <summary>
    ''' Adds a connection dot at the start and/or end of the clone of a connection line, according
    ''' to the connection's flags. The dot goes into the same owner as the line.
    ''' </summary>
    Public Sub SaveConnection(acTrans As Transaction, btr As BlockTableRecord, db As Database, ConDotRadius As Double, ConObjID As ObjectId, oCon As Connection)
        Dim ConLineObjID As ObjectId
        Dim acLine As Polyline
        Dim myOwner As BlockTableRecord
        Try
            ConLineObjID = GetObjectIDFromHandleFromOtherDatabse(ConObjID.Handle.Value.ToString, db)
            acLine = acTrans.GetObject(ConLineObjID, OpenMode.ForRead)
            myOwner = btr

            If Not acLine.BlockName = "*Model_Space" Then
                Dim ConnectionLineBlockID As ObjectId = acLine.BlockId
                myOwner = acTrans.GetObject(ConnectionLineBlockID, OpenMode.ForRead)
            Else
                myOwner = myOwner
            End If

            If (oCon.isStartContsToConnection) Then
                AddConnectionDot(myOwner, ConLineObjID, acTrans, acLine.StartPoint, ConDotRadius)
            End If
            If (oCon.isEndContsToConnection) Then
                AddConnectionDot(myOwner, ConLineObjID, acTrans, acLine.EndPoint, ConDotRadius)
            End If
            acLine.Dispose()
        Catch ex As System.Exception
        End Try

    End Sub

    ''' <summary>
    ''' Draws a filled dot of radius ConDotRadius. Two vertices at X ± radius, each with bulge 1,
    ''' form two half circles, that is, a full circle, which is then filled with a solid hatch in
    ''' colour 7. For point (5,5) and radius 0.5 the vertices are (4.5,5) and (5.5,5).
    ''' </summary>
    Private Sub AddConnectionDot(acModelSpaceBlkTblRec As BlockTableRecord, conLineObjID As ObjectId, acTrans As Transaction, acPoint As Geometry.Point3d, ConDotRadius As Double)
        Try
            Dim ObjIDColl As ObjectIdCollection = New ObjectIdCollection()
            Dim oPointList As Geometry.Point2dCollection = New Geometry.Point2dCollection()
            oPointList.Add(New Point2d(acPoint.X - ConDotRadius, acPoint.Y))
            oPointList.Add(New Point2d(acPoint.X + ConDotRadius, acPoint.Y))
            Dim acEnt As Polyline = New Polyline(2)
            acEnt.AddVertexAt(0, oPointList(0), 1, 0, 0)
            acEnt.AddVertexAt(1, oPointList(1), 1, 0, 0)
            acEnt.Closed = True
            acModelSpaceBlkTblRec.AppendEntity(acEnt)
            acTrans.AddNewlyCreatedDBObject(acEnt, True)
            ObjIDColl.Add(acEnt.ObjectId)
            Dim hatch_dot = New Hatch()
            Dim vector = New Vector3d(0.0, 0.0, 1.0)
            hatch_dot.Normal = vector
            hatch_dot.Elevation = 0.0
            hatch_dot.PatternScale = 2
            hatch_dot.SetHatchPattern(HatchPatternType.PreDefined, "SOLID")
            hatch_dot.ColorIndex = 7
            acModelSpaceBlkTblRec.AppendEntity(hatch_dot)
            acTrans.AddNewlyCreatedDBObject(hatch_dot, True)
            hatch_dot.Associative = True
            hatch_dot.AppendLoop(0, ObjIDColl)
            ' helps in deciding the toolbar color
            hatch_dot.EvaluateHatch(True)
            ' Only the hatch is recorded, so ChangeDrawOrder raises the fill while the circle
            ' outline keeps its place.
            HatchCollection.Add(hatch_dot.ObjectId)
            acEnt.Dispose()
        Catch ex As System.Exception
        End Try
    End Sub

    Public Sub ChangeDrawOrder(tr As Transaction, oCol As ObjectIdCollection, btr As BlockTableRecord)
        Try
            Dim dTable As DrawOrderTable = TryCast(tr.GetObject(btr.DrawOrderTableId, OpenMode.ForWrite),
                                                   DrawOrderTable)
            dTable.MoveToTop(oCol)
            dTable.DowngradeOpen()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Inserts jumper arcs into the clone of a connection line. JumperPoints come in pairs: each
    ''' point is assigned to the segment it lies on, and points are ordered along each segment in
    ''' its drawing direction. Every pair then becomes two new vertices with a half-circle bulge
    ''' between them. Segment (0,0)–(10,0) with points (6,0) and (4,0) yields
    ''' (0,0),(4,0),(6,0),(10,0), with an arc of radius 1 from 4 to 6.
    ''' </summary>
    Private Sub AddJumperVertices(acTrans As Transaction, btr As BlockTableRecord, db As Database, ConObjID As ObjectId, oCon As Connection)
        Dim Points As Geometry.Point2dCollection
        Dim ConLineObjID As ObjectId
        Dim acLine As Polyline
        Dim myOwner As BlockTableRecord
        Try
            Points = oCon.JumperPoints
            ConLineObjID = GetObjectIDFromHandleFromOtherDatabse(ConObjID.Handle.Value.ToString, db)
            acLine = acTrans.GetObject(ConLineObjID, OpenMode.ForRead)
            myOwner = btr
            If Not acLine.BlockName = "*Model_Space" Then
                Dim ConnectionLineBlockID As ObjectId = acLine.BlockId
                myOwner = acTrans.GetObject(ConnectionLineBlockID, OpenMode.ForRead)
            Else
                myOwner = myOwner
            End If
            Dim oldSide As Integer = -1
            Dim j As Integer = 0
            Dim SortDict As Dictionary(Of Point2d, Integer) = New Dictionary(Of Point2d, Integer)()
            For i As Integer = 0 To Points.Count - 1 Step +1

                Dim side As Integer = FindSideIndex(acLine, Points(i))
                SortDict.Add(Points(i), side)
            Next
            ' Sorting by side index groups the points segment by segment.
            Dim PointVal = From pair As KeyValuePair(Of Point2d, Integer) In SortDict Order By pair.Value
            Dim ObjData As Dictionary(Of Point2d, Integer) = PointVal.ToDictionary(Function(p) p.Key, Function(p) p.Value)
            Dim TempData As Dictionary(Of Point2d, Integer) = New Dictionary(Of Point2d, Integer)()
            For Index As Integer = 0 To acLine.NumberOfVertices - 2
                Dim TempDict As Dictionary(Of Point2d, Integer) = New Dictionary(Of Point2d, Integer)()
                Dim NewPoints As List(Of KeyValuePair(Of Point2d, Integer)) = ObjData.ToList.FindAll(Function(item As KeyValuePair(Of Point2d, Integer))
                                                                                                         Return item.Value.Equals(Index)
                                                                                                     End Function)
                ' Points are ordered by X along rightward segments and by descending X along
                ' leftward ones, and by Y in its direction along a segment whose ends share an X.
                If (NewPoints.Count > 0 And acLine.GetPoint2dAt(Index + 1).X > acLine.GetPoint2dAt(Index).X) Then
                    Dim PointVal1 = From pair As KeyValuePair(Of Point2d, Integer) In NewPoints Order By pair.Key.X
                    Dim ModObjData As Dictionary(Of Point2d, Integer) = PointVal1.ToDictionary(Function(p) p.Key, Function(p) p.Value)

                    For Each ModData As KeyValuePair(Of Point2d, Integer) In ModObjData
                        TempData.Add(ModData.Key, ModData.Value)
                    Next
                ElseIf (NewPoints.Count > 0 And acLine.GetPoint2dAt(Index + 1).X < acLine.GetPoint2dAt(Index).X) Then

                    Dim PointVal1 = From pair As KeyValuePair(Of Point2d, Integer) In NewPoints Order By pair.Key.X Descending
                    Dim ModObjData As Dictionary(Of Point2d, Integer) = PointVal1.ToDictionary(Function(p) p.Key, Function(p) p.Value)
                    For Each ModData As KeyValuePair(Of Point2d, Integer) In ModObjData
                        TempData.Add(ModData.Key, ModData.Value)
                    Next
                ElseIf NewPoints.Count > 0 Then
                    Dim YDirection As Integer = Math.Sign(acLine.GetPoint2dAt(Index + 1).Y - acLine.GetPoint2dAt(Index).Y)
                    For Each ModData As KeyValuePair(Of Point2d, Integer) In NewPoints.OrderBy(Function(p) p.Key.Y * YDirection)
                        TempData.Add(ModData.Key, ModData.Value)
                    Next
                End If

            Next
            ' Points are taken two at a time. j shifts the insertion index by 2 for each further
            ' pair on the same segment, because each earlier pair has already added two vertices
            ' there.
            For i = 0 To Points.Count - 1 Step +2
                Dim pt As Point2d = TempData.Keys(i)
                Dim side As Integer = FindSideIndex(acLine, pt)
                If oldSide = side Then
                    j = +j + 2
                Else
                    j = 0
                End If
                ' Bulge -1 when going right, and 1 when going left, both place the half circle on
                ' the +Y side of a horizontal segment.
                If (TempData.Keys(i).X < TempData.Keys(i + 1).X) Then
                    acLine.AddVertexAt(side + 1 + j, TempData.Keys(i), -1, 0, 0)
                    acLine.AddVertexAt(side + 2 + j, TempData.Keys(i + 1), 0, 0, 0)
                Else
                    acLine.AddVertexAt(side + 1 + j, TempData.Keys(i), 1, 0, 0)
                    acLine.AddVertexAt(side + 2 + j, TempData.Keys(i + 1), 0, 0, 0)
                End If

                oldSide = side

            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the index of the first segment whose slope equals the slope from that segment's
    ''' start to the point, after rounding coordinates and slopes to two decimals, or -1 if none
    ''' matches. For (4,0) on (0,0)–(10,0) both slopes are 0, giving index 0. Only collinearity is
    ''' tested: a point beyond the segment on its line also matches, while a point exactly at a
    ''' segment start gives 0/0 and never matches that segment.
    ''' </summary>
    Private Shared Function FindSideIndex(Polyline As Polyline, SelectedPoint As Point2d)
        Dim SideIndex As Integer = -1
        For i = 0 To Polyline.NumberOfVertices() - 2
            Dim slopeVal As Double = (Math.Round(Polyline.GetPoint2dAt(i + 1).Y, 2) - Math.Round(Polyline.GetPoint2dAt(i).Y, 2)) / (Math.Round(Polyline.GetPoint2dAt(i + 1).X, 2) - Math.Round(Polyline.GetPoint2dAt(i).X, 2))
            Dim Val As Double = (Math.Round(SelectedPoint.Y, 2) - Math.Round(Polyline.GetPoint2dAt(i).Y, 2)) / (Math.Round(SelectedPoint.X, 2) - Math.Round(Polyline.GetPoint2dAt(i).X, 2))
            If Math.Round(slopeVal, 2) = Math.Round(Val, 2) Then
                SideIndex = i
                Exit For
            End If
        Next
        Return SideIndex
    End Function
#End Region

#Region "Convert Attributes To Text Entities"
    ''' <summary>
    ''' Turns the attributes of blkRef into DBText entities beside it, in its owner, copying their
    ''' appearance: each text is built in block coordinates and placed by the reference's transform,
    ''' since the definition btr is shared by every reference of the block. The attribute is erased.
    ''' Empty or invisible attributes are left alone. ITEM# attributes are converted only for a
    ''' subsystem whose ConnectionDotCount, the number of hatches ProcessSymbol created, is above
    ''' zero.
    ''' </summary>
    Public Sub AttributeToText(db As Database, btr As BlockTableRecord, blkRef As BlockReference, IsSubystem As Boolean, ConnectionDotCount As Integer)

        Try
            Using myTrans As Transaction = db.TransactionManager.StartTransaction()
                For Each objid As ObjectId In blkRef.AttributeCollection
                    Dim AttRef As AttributeReference = myTrans.GetObject(objid, OpenMode.ForWrite)
                    If ((AttRef.TextString <> "" And AttRef.Tag <> "ITEM#" And Not AttRef.Invisible) Or
                    (AttRef.TextString <> "" And IsSubystem And ConnectionDotCount > 0 And Not AttRef.Invisible)) Then

                        If AttRef.TextString <> "" Then
                            If Not AttRef.Invisible Then
                                Dim MyText As DBText = New DBText()
                                MyText.SetDatabaseDefaults()
                                MyText.Color = AttRef.Color
                                MyText.Layer = AttRef.Layer
                                MyText.Linetype = AttRef.Linetype
                                MyText.LinetypeScale = AttRef.LinetypeScale
                                MyText.LineWeight = AttRef.LineWeight
                                MyText.Transparency = AttRef.Transparency
                                MyText.TextStyleId = AttRef.TextStyleId
                                ' Mirroring follows a scale factor of exactly -1; X is checked
                                ' first, so X wins when both are -1.
                                If blkRef.ScaleFactors.X = -1 Then
                                    MyText.IsMirroredInX = True
                                ElseIf blkRef.ScaleFactors.Y = -1 Then
                                    MyText.IsMirroredInY = True
                                End If
                                ' With imperial settings the height is multiplied by 25.4, so 0.1
                                ' becomes 2.54.
                                If OSetting.DrawingUnit = Settings.EnumUnitType.Imperial Then
                                    MyText.Height = AttRef.Height * 25.4
                                Else
                                    MyText.Height = AttRef.Height
                                End If
                                MyText.Rotation = AttRef.Rotation
                                MyText.WidthFactor = AttRef.WidthFactor
                                ' The attribute position is in world coordinates, so the inverse
                                ' block transform places the text at the same spot relative to the
                                ' definition.
                                MyText.Position = AttRef.Position.TransformBy(blkRef.BlockTransform.Inverse())
                                ' Tags containing ACCESSORYID are justified base-left.
                                If AttRef.Tag.ToUpperInvariant.Contains("ACCESSORYID") Then
                                    MyText.Justify = AttachmentPoint.BaseLeft
                                End If
                                MyText.TextString = AttRef.TextString

                                CType(myTrans.GetObject(blkRef.OwnerId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(MyText)
                                myTrans.AddNewlyCreatedDBObject(MyText, True)
                                MyText.TransformBy(blkRef.BlockTransform)
                                AttRef.Erase()
                            End If

                        End If

                    End If


                Next
                myTrans.Commit()
            End Using
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Converts the PORT_NAME attribute of a nested port reference blkRef into a DBText in the
    ''' symbol definition btr. Every attribute of the port is erased afterwards, converted or not.
    ''' The text rotation is 2π minus the symbol's rotation, so a symbol at π/2 gives text at 3π/2.
    ''' Position and alignment point are copied without transformation.
    ''' </summary>
    Public Sub PortAttributeToText(db As Database, btr As BlockTableRecord, SymRef As BlockReference, blkRef As BlockReference)
        Try
            Using myTrans As Transaction = db.TransactionManager.StartTransaction()
                For Each objid As ObjectId In blkRef.AttributeCollection
                    Dim AttRef As AttributeReference = myTrans.GetObject(objid, OpenMode.ForWrite)
                    If AttRef.Tag.ToUpperInvariant() = "PORT_NAME" And Not AttRef.Invisible Then

                        If AttRef.Visible AndAlso AttRef.TextString <> "" Then
                            Dim MyText As DBText = New DBText()
                            MyText.Color = AttRef.Color
                            MyText.Layer = AttRef.Layer
                            MyText.Linetype = AttRef.Linetype
                            MyText.LinetypeScale = AttRef.LinetypeScale
                            MyText.LineWeight = AttRef.LineWeight
                            MyText.Transparency = AttRef.Transparency
                            MyText.TextStyleId = AttRef.TextStyleId
                            MyText.Justify = AttRef.Justify
                            MyText.Height = AttRef.Height
                            MyText.Rotation = 2 * Math.PI - SymRef.Rotation
                            If blkRef.ScaleFactors.X = -1 Then
                                MyText.IsMirroredInX = True
                            ElseIf blkRef.ScaleFactors.Y = -1 Then
                                MyText.IsMirroredInY = True
                            End If
                            MyText.WidthFactor = AttRef.WidthFactor
                            ' The alignment point is copied only when its Y is not zero; otherwise
                            ' Position alone places the text.
                            If AttRef.AlignmentPoint.Y <> 0.0 Then
                                MyText.AlignmentPoint = AttRef.AlignmentPoint
                            End If
                            MyText.Position = AttRef.Position
                            MyText.TextString = AttRef.TextString
                            btr.AppendEntity(MyText)
                            myTrans.AddNewlyCreatedDBObject(MyText, True)

                        End If

                    End If
                    AttRef.Erase()
                Next
                myTrans.Commit()
            End Using
        Catch ex As System.Exception
        End Try
    End Sub
#End Region

#Region "Convert Hatch to Polyline and Change Color"
    ''' <summary>
    ''' Rebuilds the hatches collected by ProcessSymbol as solid, associative hatches in blkdef and
    ''' erases the originals. A non-associative hatch gets a new boundary polyline from its first
    ''' loop. An associative hatch with at most one boundary object reuses those ids. Hatches with
    ''' more boundary objects stay unchanged. In black-and-white mode the new hatch uses colour 7,
    ''' otherwise the original colour.
    ''' </summary>
    Sub HatchConvert(HatchColl As DBObjectCollection, blkdef As BlockTableRecord, tr As Transaction)
        Try
            For Each obj As Hatch In HatchColl
                If Not obj.Associative Then
                    Dim ObjIDColl As ObjectIdCollection = New ObjectIdCollection()
                    ' A polyline loop keeps its vertices and bulges in the new boundary.
                    If TypeOf obj.GetLoopAt(0).Polyline Is BulgeVertexCollection Then
                        Dim bugeVertCollec As BulgeVertexCollection = New BulgeVertexCollection()
                        bugeVertCollec = obj.GetLoopAt(0).Polyline()
                        Dim points As Polyline = New Polyline(bugeVertCollec.Count() - 1)
                        Dim indx As Integer = 0
                        For Each item As BulgeVertex In bugeVertCollec
                            points.AddVertexAt(indx, New Geometry.Point2d(item.Vertex.X, item.Vertex.Y), item.Bulge, 0, 0)
                            indx = indx + 1
                        Next
                        blkdef.AppendEntity(points)
                        tr.AddNewlyCreatedDBObject(points, True)
                        ObjIDColl.Add(points.ObjectId)

                    Else
                        Dim MaxPoint As Geometry.Point3d = obj.GeometricExtents.MaxPoint
                        Dim MinPoint As Geometry.Point3d = obj.GeometricExtents.MinPoint
                        Dim points As Polyline = New Polyline(3)
                        ' A hatch whose extents are thinner than 0.01 in X or Y becomes a triangle
                        ' over its extents. Min (0,0) and max (4,0.005) give (0,0.005), (2,0) and
                        ' (4,0.005).
                        If (Math.Abs(MinPoint.X - MaxPoint.X) < 0.01 Or Math.Abs(MinPoint.Y - MaxPoint.Y) < 0.01) Then

                            points.AddVertexAt(0, New Geometry.Point2d(MinPoint.X, MaxPoint.Y), 0, 0, 0)
                            points.AddVertexAt(1, New Geometry.Point2d(MinPoint.X + (MaxPoint.X - MinPoint.X) / 2, MinPoint.Y), 0, 0, 0)
                            points.AddVertexAt(2, New Geometry.Point2d(MaxPoint.X, MaxPoint.Y), 0, 0, 0)
                            points.Closed = True
                        Else
                            ' Otherwise the boundary joins the start points of the loop's curves
                            ' with straight segments, so any arc in the loop becomes a chord.
                            Dim obj_curve_coll As Geometry.Curve2dCollection = obj.GetLoopAt(0).Curves
                            For i As Integer = 0 To obj_curve_coll.Count - 1 Step +1

                                points.AddVertexAt(i, obj_curve_coll(i).StartPoint, 0, 0, 0)
                            Next
                            points.Closed = True
                        End If
                        blkdef.AppendEntity(points)
                        tr.AddNewlyCreatedDBObject(points, True)
                        ObjIDColl.Add(points.ObjectId)
                    End If
                    Dim hatch_simplify = New Hatch()
                    Dim vector = New Vector3d(0.0, 0.0, 1.0)
                    hatch_simplify.Normal = vector
                    hatch_simplify.Elevation = 0.0
                    hatch_simplify.PatternScale = 2
                    hatch_simplify.SetHatchPattern(HatchPatternType.PreDefined, "SOLID")

                    hatch_simplify.Layer = obj.Layer
                    If My.Settings.BlackAndWhite Then
                        hatch_simplify.ColorIndex = 7
                    Else
                        hatch_simplify.ColorIndex = obj.ColorIndex
                    End If
                    blkdef.AppendEntity(hatch_simplify)
                    tr.AddNewlyCreatedDBObject(hatch_simplify, True)
                    hatch_simplify.Associative = True
                    hatch_simplify.AppendLoop(0, ObjIDColl)
                    ' helps in deciding the toolbar color
                    hatch_simplify.EvaluateHatch(True)
                ElseIf obj.GetAssociatedObjectIds.Count <= 1 Then

                    Dim hatch_simplify = New Hatch()
                    Dim vector = New Vector3d(0.0, 0.0, 1.0)
                    hatch_simplify.Normal = vector
                    hatch_simplify.Elevation = 0.0
                    hatch_simplify.PatternScale = obj.PatternScale
                    hatch_simplify.SetHatchPattern(HatchPatternType.PreDefined, "SOLID")

                    hatch_simplify.Layer = obj.Layer
                    If My.Settings.BlackAndWhite Then
                        hatch_simplify.ColorIndex = 7
                    Else
                        hatch_simplify.ColorIndex = obj.ColorIndex

                    End If
                    blkdef.AppendEntity(hatch_simplify)
                    tr.AddNewlyCreatedDBObject(hatch_simplify, True)
                    hatch_simplify.Associative = True

                    ' The new hatch reuses the original's boundary objects, so it follows the same
                    ' outline.
                    hatch_simplify.AppendLoop(0, obj.GetAssociatedObjectIds)
                    ' helps in deciding the toolbar color
                    hatch_simplify.EvaluateHatch(True)
                Else
                    ' Hatches with several boundary objects skip the erase below and remain as
                    ' they were.
                    Continue For
                End If
                If Not obj.IsWriteEnabled Then
                    obj.UpgradeOpen()
                End If
                obj.Erase()
            Next
        Catch ex As System.Exception
        End Try
    End Sub
#End Region

End Class
