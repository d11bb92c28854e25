Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD2022_Utility
Imports HyDrawSystem
Imports HyDrawCAD_DataInterface
Imports HyDrawCAD2022_CommonFunction.commonfunction
Imports HyDrawCAD_InsertSymbol
Imports HyDrawControls
Imports VestLocalization
Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Returns True only when both a pump and a motor overlap the adaptor's bounding rectangle and
    ''' both carry the required model data; PumpMount and Framesize are filled from them, and the
    ''' shaft lengths are overwritten only when their values are non-blank.
    ''' </summary>
    Private Function CheckPumpANDMotor(ByVal oAdaptor As BlockReference, ByRef PumpMount As String, ByRef Framesize As String, ByRef oMotorShaftLength As Double, ByRef oPumpShaftLength As Double) As Boolean
        Dim oEnt As Entity
        ' Overlap is judged on axis-aligned XY boxes taken from the best-fit extents, so Z is
        ' ignored and a rotated symbol is represented by its enclosing box.
        Dim MaxPoint As Point3d = oAdaptor.GeometryExtentsBestFit.MaxPoint
        Dim MinPoint As Point3d = oAdaptor.GeometryExtentsBestFit.MinPoint
        Dim oRectanglepoly As Polyline = New Polyline
        ' Five vertices trace the box and return to the start corner, so the edge from the
        ' top-left corner back to the bottom-left corner exists as a real segment even though
        ' Closed is never set.
        oRectanglepoly.AddVertexAt(0, New Point2d(MinPoint.X, MinPoint.Y), 0, 0, 0)
        oRectanglepoly.AddVertexAt(1, New Point2d(MaxPoint.X, MinPoint.Y), 0, 0, 0)
        oRectanglepoly.AddVertexAt(2, New Point2d(MaxPoint.X, MaxPoint.Y), 0, 0, 0)
        oRectanglepoly.AddVertexAt(3, New Point2d(MinPoint.X, MaxPoint.Y), 0, 0, 0)
        oRectanglepoly.AddVertexAt(4, New Point2d(MinPoint.X, MinPoint.Y), 0, 0, 0)
        Dim colPts As New Point3dCollection
        Dim otherGsMarker As System.IntPtr = 0
        Dim thisGsMarker As System.IntPtr = 0
        Dim PumpBlkref As Entity = Nothing
        Dim MotorBlkref As Entity = Nothing

        ' The lock spans the whole model-space scan and is released before any message box is
        ' shown below.
        Using acDocLock As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "ChekmotorPump", "ChekmotorPump", False)
            Using acTrans As Transaction = oDocument.Database.TransactionManager.StartTransaction()
                Try
                    Dim acBlkTbl As BlockTable
                    acBlkTbl = acTrans.GetObject(oDocument.Database.BlockTableId, OpenMode.ForRead)

                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                    Dim acBlkTblEnum As BlockTableRecordEnumerator
                    acBlkTblEnum = acBlkTblRec.GetEnumerator

                    ' Every model-space entity is opened read-only; only block references other
                    ' than the adaptor itself reach the type test.
                    Do While acBlkTblEnum.MoveNext
                        oEnt = acTrans.GetObject(acBlkTblEnum.Current, OpenMode.ForRead)
                        If TypeOf oEnt Is BlockReference And oAdaptor.Handle <> oEnt.Handle Then
                            Dim ComponentType As String = oSymbolProperty.GetComponentTypeGroup(oEnt)
                            ' The match is case-insensitive through upper-casing, and a type group
                            ' containing both words is caught by the PUMP branch first.
                            If ComponentType.ToUpperInvariant.Contains("PUMP") Or ComponentType.ToUpperInvariant.Contains("MOTOR") Then
                                Dim acblkref As BlockReference = oEnt
                                ' Reset for each candidate so intersection points from an earlier
                                ' block cannot mark this one as touching.
                                colPts = New Point3dCollection
                                If oSymbolProperty.IsValidSymbol(oEnt) Then
                                    'Rectangle of the BlockReference
                                    Dim blockRefMaxPoint As Point3d = acblkref.GeometryExtentsBestFit.MaxPoint
                                    Dim blockRefMinPoint As Point3d = acblkref.GeometryExtentsBestFit.MinPoint
                                    Dim BlkrefRectanglepoly As Polyline = New Polyline
                                    BlkrefRectanglepoly.AddVertexAt(0, New Point2d(blockRefMinPoint.X, blockRefMinPoint.Y), 0, 0, 0)
                                    BlkrefRectanglepoly.AddVertexAt(1, New Point2d(blockRefMaxPoint.X, blockRefMinPoint.Y), 0, 0, 0)
                                    BlkrefRectanglepoly.AddVertexAt(2, New Point2d(blockRefMaxPoint.X, blockRefMaxPoint.Y), 0, 0, 0)
                                    BlkrefRectanglepoly.AddVertexAt(3, New Point2d(blockRefMinPoint.X, blockRefMaxPoint.Y), 0, 0, 0)
                                    BlkrefRectanglepoly.AddVertexAt(4, New Point2d(blockRefMinPoint.X, blockRefMinPoint.Y), 0, 0, 0)
                                    BlkrefRectanglepoly.Closed = True
                                    Dim acLine3d As New Line
                                    ' Each rectangle edge is turned into a temporary Line and
                                    ' tested against the adaptor outline; the last pass pairs
                                    ' vertex 4 with vertex 0, which share the same corner.
                                    For i As Integer = 0 To BlkrefRectanglepoly.NumberOfVertices - 1
                                        If BlkrefRectanglepoly.NumberOfVertices > i + 1 Then
                                            acLine3d = New Line(BlkrefRectanglepoly.GetPoint3dAt(i), BlkrefRectanglepoly.GetPoint3dAt(i + 1))
                                        Else
                                            acLine3d = New Line(BlkrefRectanglepoly.GetPoint3dAt(i), BlkrefRectanglepoly.GetPoint3dAt(0))
                                        End If

                                        ' OnBothOperands keeps only points lying on both the edge
                                        ' and the adaptor outline. For example, with an adaptor
                                        ' box from (0,0) to (10,5) and a pump box from (8,1) to
                                        ' (18,4), the pump's bottom edge crosses x=10 at (10,1),
                                        ' so one point is found. A box wholly inside the other
                                        ' yields no crossing and is not matched.
                                        acLine3d.IntersectWith(oRectanglepoly, Intersect.OnBothOperands, colPts, thisGsMarker, otherGsMarker)
                                        If colPts.Count > 0 Then
                                            ' One crossing is enough, so the edge loop stops; if
                                            ' several pumps or motors touch, the one enumerated
                                            ' last overwrites the earlier match.
                                            If ComponentType.ToUpperInvariant.Contains("PUMP") Then
                                                PumpBlkref = acblkref
                                                Exit For
                                            ElseIf ComponentType.ToUpperInvariant.Contains("MOTOR") Then
                                                MotorBlkref = acblkref
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Loop
                    ' Nothing was modified, so committing only ends the read transaction.
                    acTrans.Commit()
                Catch ex As Exception
                    ' Any failure during the scan discards blocks matched before the error, so
                    ' the check below reports that no pump and motor pair was found.
                    PumpBlkref = Nothing
                    MotorBlkref = Nothing
                    acTrans.Abort()
                End Try
            End Using
        End Using


        ' Both partners are required; when either is missing, the two string outputs are cleared
        ' and the shaft lengths are left as the caller passed them.
        If PumpBlkref Is Nothing Or MotorBlkref Is Nothing Then
            PumpMount = String.Empty
            Framesize = String.Empty
            Return False
        Else
            If oSymbolProperty.IsPropertyExistFromInternalName(PumpBlkref, "PumpMount", "ModelData") Then
                PumpMount = oSymbolProperty.GetPropertyValueFromInternalName(PumpBlkref, "PumpMount", "ModelData")
            Else
                ' A missing PumpMount property stops the check with a message; Framesize keeps the
                ' caller's value in this case.
                MsgBox(resManager.GetString("PumpMountPropertyIsNotAvailableInPump"), MsgBoxStyle.Information, Caption)
                Return False
            End If
            If oSymbolProperty.IsPropertyExistFromInternalName(MotorBlkref, "FrameSize", "ModelData") Then
                Framesize = oSymbolProperty.GetPropertyValueFromInternalName(MotorBlkref, "FrameSize", "ModelData")
            Else
                MsgBox(resManager.GetString("FrameSizePropertyIsNotAvailableInMotor"), MsgBoxStyle.Information, Caption)
                Return False
            End If
            'check for shaftlength
            Dim oPumpShaftLengthvalue As String = oSymbolProperty.GetPropertyValueFromInternalName(PumpBlkref, "ShaftLength", "ModelData")
            Dim oMotorShaftLengthvalue As String = oSymbolProperty.GetPropertyValueFromInternalName(MotorBlkref, "ShaftLength", "ModelData")
            ' The non-blank strings are converted implicitly to Double; blank values leave the
            ' caller's numbers unchanged.
            If oPumpShaftLengthvalue.Trim <> String.Empty Then
                oPumpShaftLength = oPumpShaftLengthvalue
            End If
            If oMotorShaftLengthvalue.Trim <> String.Empty Then
                oMotorShaftLength = oMotorShaftLengthvalue
            End If

        End If
        Return True
    End Function
    ''' <summary>
    ''' Each row describes one accessory model: column 0 is the model key used to load properties,
    ''' column 4 the component type ID and column 5 how many copies to create.
    ''' </summary>
    Private Function AddAccessory(ByVal temptable As DataTable) As Accessories
        Dim oCompdata As ComponentData = New ComponentData
        Dim oAccessories As New Accessories
        Dim pSpec As PropertySpec
        Dim modeldata As ModelData
        Dim oaccesorry As Accessory
        Dim proper As Properties
        ' Runs across all rows, so names stay unique in the result. For example, rows with
        ' quantities 2 and 1 give AccessoryID0, AccessoryID1 and AccessoryID2.
        Dim accessID As Integer = 0
        For i As Integer = 0 To temptable.Rows.Count - 1
            ' Properties are loaded once per row in the current drawing unit and reused to build
            ' every copy of that row.
            proper = oCompdata.GetModelProperties(temptable.Rows(i).Item(0), DrgSetting.DrawingUnit)
            ' A quantity of zero creates nothing for the row; an empty table returns an empty
            ' collection.
            For j As Integer = 0 To temptable.Rows(i).Item(5) - 1
                modeldata = New ModelData()
                For k As Integer = 0 To proper.Count - 1
                    pSpec = proper.Item(k)
                    modeldata.AddProperty(pSpec)
                Next
                oaccesorry = New Accessory
                oaccesorry.ModelData = modeldata
                ' Linked documents are looked up again for every copy, and each lookup opens its
                ' own data objects.
                oaccesorry.LinkedData = GetDataLinkedToModel(modeldata.Item("ModelCode").Value)
                oaccesorry.ComponentType = oCompdata.GetCompTypeFromCompTypeID(temptable.Rows(i).Item(4))
                oaccesorry.NameID = "AccessoryID" & accessID
                ' The component code is derived from the type name resolved on the line above, so
                ' it depends on that lookup succeeding.
                oaccesorry.ComponentCode = oCompdata.GetComponentCodeFromComponentType(oaccesorry.ComponentType)
                oAccessories.Add(oaccesorry, False)
                accessID += 1
            Next
        Next
        ' The data object is disposed only after all rows are processed, because it is used for
        ' every property and type lookup.
        If Not oCompdata Is Nothing Then
            oCompdata.Dispose()
            oCompdata = Nothing
        End If
        Return oAccessories
    End Function
    ''' <summary>
    ''' Gathers two document lists for a model code: general linked documents from ComponentData and
    ''' geometry files from GeometryData, both keyed by the model ID resolved here.
    ''' </summary>
    Private Function GetDataLinkedToModel(ByVal ModelCode As String) As LinkedData
        Dim oComponentdata As ComponentData = New ComponentData
        Dim ModelID As Integer = oComponentdata.getModelCodeIDbyModelCode(ModelCode)
        Dim dtTable As DataTable = oComponentdata.GetLinkDocs(ModelID)
        If Not oComponentdata Is Nothing Then
            oComponentdata.Dispose()
            oComponentdata = Nothing
        End If
        Dim oLinkedData As New LinkedData
        ' A null or empty table leaves LinkedDocuments unassigned on the returned object.
        If Not dtTable Is Nothing Then
            If dtTable.Rows.Count > 0 Then
                Dim oLinkedDocuments As LinkedDocuments
                Dim oLinkedDocument As LinkedDocument
                oLinkedDocuments = New LinkedDocuments
                For Index As Integer = 0 To dtTable.Rows.Count - 1
                    oLinkedDocument = New LinkedDocument
                    ' Columns are read by position: 1 is the display file name, 2 the description,
                    ' 3 the stored file name and 4 its folder.
                    oLinkedDocument.FileName = dtTable.Rows(Index).Item(1)
                    oLinkedDocument.Description = dtTable.Rows(Index).Item(2)
                    Dim sFilename As String = dtTable.Rows(Index).Item(3)
                    Dim sPath As String = dtTable.Rows(Index).Item(4)
                    ' The folder and stored name are joined with a backslash. For example, folder
                    ' "Lib\Docs" and file "a.pdf" give "Lib\Docs\a.pdf".
                    oLinkedDocument.FolderPath = sPath & "\" & sFilename
                    oLinkedDocuments.Add(oLinkedDocument)
                    ' The same collection is reassigned on every pass, so the property ends up
                    ' holding all rows.
                    oLinkedData.LinkedDocuments = oLinkedDocuments
                Next
            End If
        End If

        ' The second lookup reuses the ModelID from the first, so an unresolved model code affects
        ' both lists.
        Dim ocompdata As GeometryData = New GeometryData
        dtTable = ocompdata.GetLinkDataByModelCodeID(ModelID)
        If Not ocompdata Is Nothing Then
            ocompdata.Dispose()
            ocompdata = Nothing
        End If
        ' The geometry table uses the same column layout as the linked documents; an empty table
        ' leaves LinkedGeometries unassigned.
        If Not dtTable Is Nothing Then
            If dtTable.Rows.Count > 0 Then
                Dim oLinkedDocuments As LinkedDocuments
                Dim oLinkedDocument As LinkedDocument
                oLinkedDocuments = New LinkedDocuments
                For Index As Integer = 0 To dtTable.Rows.Count - 1
                    oLinkedDocument = New LinkedDocument
                    oLinkedDocument.FileName = dtTable.Rows(Index).Item(1)
                    oLinkedDocument.Description = dtTable.Rows(Index).Item(2)
                    Dim sFilename As String = dtTable.Rows(Index).Item(3)
                    Dim sPath As String = dtTable.Rows(Index).Item(4)
                    oLinkedDocument.FolderPath = sPath & "\" & sFilename
                    oLinkedDocuments.Add(oLinkedDocument)
                    oLinkedData.LinkedGeometries = oLinkedDocuments
                Next
            End If
        End If
        Return oLinkedData
    End Function
    ''' <summary>
    ''' Saves the grid's current object to the library after a write-permission check, a
    ''' required-field check and user confirmation; only Component and Port selections are handled,
    ''' and any other type does nothing.
    ''' </summary>
    Private Sub HyDrawPropertyGrid_ModelDataSaveButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles HyDrawPropertyGrid.ModelDataSaveButtonClick
        Dim oSelectedobject As Object
        oSelectedobject = HyDrawPropertyGrid.SelectedObject
        Dim oUtility As CUtility
        oUtility = New CUtility
        ' The permission check runs before anything is inspected, so a user without write rights
        ' gets no validation messages.
        If oUtility.CheckDataWritePermission(False) = False Then
            Exit Sub
        End If
        If Not oSelectedobject Is Nothing Then
            ' Settings are reread from the document so the save uses the drawing unit currently
            ' stored in the drawing.
            DrgSetting = _
                HyDrawCAD2022_Utility.CUtility.ReadData(oDocument)
            If TypeOf oSelectedobject Is Component Then
                Dim MissingNames As String = String.Empty
                ' The selection is late-bound as Object, so ModelData and InternalProperties are
                ' resolved at run time from the actual Component.
                If Not ValidateForRequiredData(oSelectedobject.ModelData, MissingNames) Then
                    MsgBox(resManager.GetString("Enter") & " " & MissingNames & ".", MsgBoxStyle.OkOnly, Caption)
                    Exit Sub
                End If
                ' The component type doubles as the library table name passed to SaveCompData.
                Dim TableName As String = oSelectedobject.InternalProperties("ComponentType").Value
                Dim SymbolName As String = oSelectedobject.InternalProperties("SymbolName").Value
                Dim SymbolType As String = oSelectedobject.InternalProperties("SymbolType").Value
                Dim LibraryName As String = oSelectedobject.InternalProperties("LibraryName").Value

                ' Cancelling here discards nothing, because the grid object is left unchanged and
                ' no write is made.
                If MsgBox(resManager.GetString("DataWillBeSavedToTheHyDrawLibraryClickOKToContinue"), MsgBoxStyle.OkCancel, Caption) = MsgBoxResult.Ok Then
                    Dim oCompdata As ComponentData = New ComponentData
                    oCompdata.SaveCompData(SymbolName, oSelectedobject.modeldata, TableName, LibraryName, SymbolType, DrgSetting.DrawingUnit)
                    If Not oCompdata Is Nothing Then
                        oCompdata.Dispose()
                        oCompdata = Nothing
                    End If
                End If
            ElseIf TypeOf oSelectedobject Is HyDrawSystem.Port Then
                Dim MissingNames As String = String.Empty
                ' Port validation checks only the fields present in the port's model data, unlike
                ' the component check.
                If Not ValidateForRequiredPortData(oSelectedobject.ModelData, MissingNames) Then
                    MsgBox(resManager.GetString("Enter") & " " & MissingNames & ".", MsgBoxStyle.OkOnly, Caption)
                    Exit Sub
                End If
                If MsgBox(resManager.GetString("DataWillBeSavedToTheHyDrawLibraryClickOKToContinue"), MsgBoxStyle.OkCancel, Caption) = MsgBoxResult.Ok Then
                    Dim oportdata As ExternalPortData = New ExternalPortData
                    oportdata.SavePortDataToLibrary(oSelectedobject.ModelData, DrgSetting.DrawingUnit)
                    If Not oportdata Is Nothing Then
                        oportdata.Dispose()
                        oportdata = Nothing
                    End If
                End If
            End If
        End If
        oUtility = Nothing
    End Sub
    ''' <summary>
    ''' A field is required only if the port's model data contains it, and a value counts as missing
    ''' when it converts to an empty string. The returned message joins earlier names with the Comma
    ''' resources and the last one with the And resource.
    ''' </summary>
    Private Function ValidateForRequiredPortData(ByVal oCompData As ModelData, ByRef MissingDataNames As String) As Boolean
        MissingDataNames = String.Empty
        Dim lastVar As String = String.Empty
        If oCompData.PropertyExists("PortType") Then
            If CStr(oCompData.Item("PortType").Value) = String.Empty Then
                MissingDataNames = resManager.GetString("PortType")
                lastVar = MissingDataNames
            End If
        End If

        If oCompData.PropertyExists("PortSize") Then
            If CStr(oCompData.Item("PortSize").Value) = String.Empty Then
                If MissingDataNames = String.Empty Then
                    MissingDataNames = resManager.GetString("PortSize")
                    lastVar = MissingDataNames
                Else
                    ' lastVar always holds the list as it would read if this were the final
                    ' missing name, while MissingDataNames keeps the comma-only form for the next
                    ' step to extend.
                    lastVar = MissingDataNames & " " & resManager.GetString("AndPortSize")
                    MissingDataNames = MissingDataNames & resManager.GetString("CommaPortSize")
                End If
            End If
        End If

        If oCompData.PropertyExists("Description") Then
            If CStr(oCompData.Item("Description").Value) = String.Empty Then
                If MissingDataNames = String.Empty Then
                    MissingDataNames = resManager.GetString("Description")
                    lastVar = MissingDataNames
                Else
                    lastVar = MissingDataNames & " " & resManager.GetString("AndDescription")
                    MissingDataNames = MissingDataNames & resManager.GetString("CommaDescription")
                End If
            End If
        End If

        If oCompData.PropertyExists("CavityName") Then
            If CStr(oCompData.Item("CavityName").Value) = String.Empty Then
                If MissingDataNames = String.Empty Then
                    MissingDataNames = resManager.GetString("CavityName")
                    lastVar = MissingDataNames
                Else
                    lastVar = MissingDataNames & " " & resManager.GetString("AndCavityName")
                    MissingDataNames = MissingDataNames & resManager.GetString("CommaCavityname")
                End If
            End If
        End If

        If oCompData.PropertyExists("RatedPressure") Then
            If CStr(oCompData.Item("RatedPressure").Value) = String.Empty Then
                If MissingDataNames = String.Empty Then
                    MissingDataNames = resManager.GetString("RatedPressure")
                    lastVar = MissingDataNames
                Else
                    lastVar = MissingDataNames & " " & resManager.GetString("AndRatedPressure")
                    MissingDataNames = MissingDataNames & resManager.GetString("CommaRatedPressure")
                End If
            End If
        End If

        If oCompData.PropertyExists("PressureLineMaxFlow") Then
            If CStr(oCompData.Item("PressureLineMaxFlow").Value) = String.Empty Then
                If MissingDataNames = String.Empty Then
                    MissingDataNames = resManager.GetString("PressureLineMaxFlow")
                    lastVar = MissingDataNames
                Else
                    lastVar = MissingDataNames & " " & resManager.GetString("AndPressureLineMaxFlow")
                    MissingDataNames = MissingDataNames & resManager.GetString("CommaPressureLineMaxFlow")
                End If
            End If
        End If

        If oCompData.PropertyExists("ReturnLineMaxFlow") Then
            If CStr(oCompData.Item("ReturnLineMaxFlow").Value) = String.Empty Then
                If MissingDataNames = String.Empty Then
                    MissingDataNames = resManager.GetString("ReturnLineMaxFlow")
                    lastVar = MissingDataNames
                Else
                    ' This last field builds its joiners from literal " and " and "," around the
                    ' plain ReturnLineMaxFlow resource string.
                    lastVar = MissingDataNames & " and " & resManager.GetString("ReturnLineMaxFlow")
                    MissingDataNames = MissingDataNames & "," & resManager.GetString("ReturnLineMaxFlow")
                End If
            End If
        End If
        ' The "and" form replaces the comma list. For example, with A, B and C missing, the result
        ' is A, then CommaB, then a space, then AndC.
        MissingDataNames = lastVar
        If MissingDataNames = String.Empty Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' All four fields are read without existence checks, so the model data must contain ModelCode,
    ''' BaseModel, Description and Manufacturer. A Nothing value converts to a string that compares
    ''' equal to empty, so it counts as missing.
    ''' </summary>
    Private Function ValidateForRequiredData(ByVal oCompData As ModelData, ByRef MissingDataNames As String) As Boolean
        MissingDataNames = String.Empty
        Dim lastVar As String = String.Empty
        If CStr(oCompData.Item("ModelCode").Value) = String.Empty Then
            MissingDataNames = resManager.GetString("ModelCode")
            lastVar = MissingDataNames
        End If
        ' BaseModel is reported under the ModelFamily resource names, and Manufacturer below under
        ' ManufacturerMsg, CManufacturer and AndManufacturer.
        If CStr(oCompData.Item("BaseModel").Value) = String.Empty Then
            If MissingDataNames = String.Empty Then
                MissingDataNames = resManager.GetString("ModelFamily")
                lastVar = MissingDataNames
            Else
                lastVar = MissingDataNames & " " & resManager.GetString("AndModelFamily")
                MissingDataNames = MissingDataNames & resManager.GetString("CModelFamily")
            End If
        End If
        If CStr(oCompData.Item("Description").Value) = String.Empty Then
            If MissingDataNames = String.Empty Then
                MissingDataNames = resManager.GetString("Description")
                lastVar = MissingDataNames
            Else
                lastVar = MissingDataNames & " " & resManager.GetString("AndDescription")
                MissingDataNames = MissingDataNames & resManager.GetString("CommaDescription")
            End If
        End If
        If CStr(oCompData.Item("Manufacturer").Value) = String.Empty Then
            If MissingDataNames = String.Empty Then
                MissingDataNames = resManager.GetString("ManufacturerMsg")
                lastVar = MissingDataNames
            Else
                lastVar = MissingDataNames & " " & resManager.GetString("AndManufacturer")
                MissingDataNames = MissingDataNames & resManager.GetString("CManufacturer")
            End If
        End If
        MissingDataNames = lastVar
        If MissingDataNames = String.Empty Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Opens the note editor for the selected object and, if the editor returns True, writes the
    ''' note to both the object and its drawing entity, then rebuilds the system entry for that
    ''' entity.
    ''' </summary>
    Private Sub HyDrawPropertyGrid_NoteButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles HyDrawPropertyGrid.NoteButtonClick
        Dim oSelectedobject As Object
        oSelectedobject = HyDrawPropertyGrid.SelectedObject
        If Not oSelectedobject Is Nothing Then
            ' The write lock is held during the modal editor as well, because the entity update
            ' happens inside the same Using block.
            Using acDocLock As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
                Dim Notestr As String = oSelectedobject.DesignData.DesignNote
                ' The shared resource manager must be set before the editor is created so it can
                ' show localized text.
                EditDesignNote.SetResourceManager(resManager)
                Dim oEditDesignNote As New EditDesignNote
                If oEditDesignNote.EditNote(Notestr) Then
                    ' The symbol's ShapeID is treated as the entity handle string used to find the
                    ' drawing entity.
                    Dim Selectedsymboleid As String = CType(oSelectedobject.Symbol.ShapeID, String)
                    Dim oEnt As Entity = GetEntityFromHandle(Selectedsymboleid)
                    oSelectedobject.DesignData.DesignNote = Notestr
                    oSymbolProperty.SaveDesignNote(oEnt.ObjectId, Notestr)

                    ' Reassigning the same object makes the grid show the updated note.
                    HyDrawPropertyGrid.SelectedObject = oSelectedobject

                    ' The cached item for this handle is removed first, and ReadSymbolProperties
                    ' then reads the entity again, so the system holds a new entry built after the
                    ' note was saved.
                    oHydrwSystem.RemoveItembyID(oEnt.Handle.Value)
                    ReadSymbolProperties(oEnt)
                End If
            End Using
        End If
    End Sub
    Private Sub HyDrawPropertyGrid_PropGridEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.GridItem) Handles HyDrawPropertyGrid.PropGridEnter

        Try
            ' Category rows and other items without a descriptor throw here; the empty Catch
            ' leaves the previous help text in place.
            lblHelp.Text = e.PropertyDescriptor.Description
        Catch ex As Exception

        End Try
    End Sub
    Private Sub HyDrawPropertyGrid_SelectedGridItemChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.SelectedGridItemChangedEventArgs) Handles HyDrawPropertyGrid.SelectedGridItemChanged
        ' Category rows have no PropertyDescriptor, so the help label changes only when a real
        ' property is selected.
        If e.NewSelection IsNot Nothing AndAlso e.NewSelection.PropertyDescriptor IsNot Nothing Then
            lblHelp.Text = e.NewSelection.PropertyDescriptor.Description
        End If
    End Sub
End Class
