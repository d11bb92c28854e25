Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2022_Utility
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' Helpers of the extension entry point: the trace log, the symbol-editing session kept in the
''' drawing (the AddEditType record in the extension dictionary of the named objects dictionary),
''' the block editor's scaling, grid and insertion-point marker, and the images and layer colours of
''' the ribbon's connection buttons.
''' </summary>
''' <remarks>
''' The AddEditType record holds, by position: 0 the parent symbol's id, 1 the edit mode (EditMode),
''' 2 what is edited (COMPONENT, SUBSYSTEM, ...), 3 the library type, 4 whether the symbol was found
''' by a search, 5 the editor type (EditorType), 6 the nested blocks still to edit (names separated
''' by "|"), 7 the kind of session ("1" from the search window, "3" a symbol edit).
''' </remarks>
Public Module PublicModule

    Public Enum EditMode
        None = 0
        IsEditMaster = 1
        IsAddMaster = 2
        IsEditSymbol = 3
        IsBuildSymbol = 4
    End Enum

    Public Enum EditorType
        IsBlockEditor = 0
        IsSymbolEditor = 1
        IsLibraryEditor = 2
    End Enum

    Private Const EditRecordName As String = "AddEditType"
    Private Const EditModeIndex As Integer = 1
    Private Const EditWhatIndex As Integer = 2
    Private Const LibraryTypeIndex As Integer = 3
    Private Const EditorTypeIndex As Integer = 5
    Private Const NestedBlocksIndex As Integer = 6
    Private Const SessionKindIndex As Integer = 7
    Private Const InsertionPointerAppName As String = "HyDrawInsertionPointer"
    Private Const LayerSettingsAppName As String = "HyDrawLayerSettings"

    ''' <summary>Writes a line to the trace listeners (nothing is shown to the user).</summary>
    Public Sub log(ByVal Message As String)
        Trace.WriteLine("HyDrawCAD: " & Message)
    End Sub

#Region "Editing session record"

    ''' <summary>
    ''' The data of the named xrecord in the extension dictionary of the active drawing's named
    ''' objects dictionary; Nothing when there is none.
    ''' </summary>
    Public Function ReadDocumentXData(ByVal XRecordName As String) As ResultBuffer
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        If oDoc Is Nothing Then Return Nothing
        Return ReadDocumentXData(oDoc, XRecordName)
    End Function

    Private Function ReadDocumentXData(ByVal oDoc As Document, ByVal XRecordName As String) As ResultBuffer
        Using oTrans As OpenCloseTransaction = oDoc.Database.TransactionManager.StartOpenCloseTransaction()
            Dim oNod As DBObject = oTrans.GetObject(oDoc.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
            If oNod.ExtensionDictionary.IsNull Then Return Nothing
            Dim oDict As DBDictionary = CType(oTrans.GetObject(oNod.ExtensionDictionary, OpenMode.ForRead), DBDictionary)
            If Not oDict.Contains(XRecordName) Then Return Nothing
            Dim oRec As Xrecord = CType(oTrans.GetObject(oDict.GetAt(XRecordName), OpenMode.ForRead), Xrecord)
            Return oRec.Data
        End Using
    End Function

    ''' <summary>Replaces the values of the active drawing's editing-session record.</summary>
    Private Sub WriteEditRecord(ByVal oDoc As Document, ByVal aValues As TypedValue())
        Using oDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using oTrans As OpenCloseTransaction = oDoc.Database.TransactionManager.StartOpenCloseTransaction()
                Dim oNod As DBObject = oTrans.GetObject(oDoc.Database.NamedObjectsDictionaryId, OpenMode.ForWrite)
                If oNod.ExtensionDictionary.IsNull Then oNod.CreateExtensionDictionary()
                Dim oDict As DBDictionary = CType(oTrans.GetObject(oNod.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)
                Dim oRec As Xrecord
                If oDict.Contains(EditRecordName) Then
                    oRec = CType(oTrans.GetObject(oDict.GetAt(EditRecordName), OpenMode.ForWrite), Xrecord)
                Else
                    oRec = New Xrecord()
                    oDict.SetAt(EditRecordName, oRec)
                    oTrans.AddNewlyCreatedDBObject(oRec, True)
                End If
                oRec.Data = New ResultBuffer(aValues)
                oTrans.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>The values of the editing-session record, padded to eight; Nothing without a record.</summary>
    Private Function ReadEditRecord(ByVal oDoc As Document) As TypedValue()
        If oDoc Is Nothing Then Return Nothing
        Dim oData As ResultBuffer = ReadDocumentXData(oDoc, EditRecordName)
        If oData Is Nothing Then Return Nothing
        Dim oValues As New List(Of TypedValue)(oData.AsArray())
        While oValues.Count <= SessionKindIndex
            oValues.Add(New TypedValue(CInt(DxfCode.Text), ""))
        End While
        Return oValues.ToArray()
    End Function

    Private Function ValueText(ByVal aValues As TypedValue(), ByVal Index As Integer) As String
        If aValues(Index).Value Is Nothing Then Return ""
        Return CStr(aValues(Index).Value)
    End Function

    ''' <summary>True while the block editor is open.</summary>
    Public Function IsOpenINBE() As Boolean
        Return Autodesk.AutoCAD.Internal.AcAeUtilities.IsInBlockEditor()
    End Function

    ''' <summary>
    ''' True when the active drawing holds an editing session; Result gets the session's kind.
    ''' </summary>
    Public Function IsOpenForEditing(ByRef Result As String) As Boolean
        Dim aValues As TypedValue() = ReadEditRecord(Application.DocumentManager.MdiActiveDocument)
        If aValues Is Nothing Then Return False
        Result = ValueText(aValues, SessionKindIndex)
        Return True
    End Function

    Private Function ToEditMode(ByVal aValues As TypedValue()) As EditMode
        Dim iMode As Integer
        If Integer.TryParse(ValueText(aValues, EditModeIndex), iMode) AndAlso [Enum].IsDefined(GetType(EditMode), iMode) Then
            Return CType(iMode, EditMode)
        End If
        Return EditMode.None
    End Function

    ''' <summary>
    ''' The edit mode of the active drawing's editing session (None without one); EditWhat gets what
    ''' is edited (COMPONENT, SUBSYSTEM, ...).
    ''' </summary>
    Public Function ReadEditModeFromXData(ByRef EditWhat As String) As EditMode
        Dim aValues As TypedValue() = ReadEditRecord(Application.DocumentManager.MdiActiveDocument)
        If aValues Is Nothing Then Return EditMode.None
        EditWhat = ValueText(aValues, EditWhatIndex)
        Return ToEditMode(aValues)
    End Function

    ''' <summary>
    ''' The edit mode of the active drawing's editing session (None without one); Editor gets the
    ''' editor type and LibraryType the library type.
    ''' </summary>
    Public Function ReadEditModeAndTypeFromXData(ByRef Editor As EditorType, ByRef LibraryType As String) As EditMode
        Dim aValues As TypedValue() = ReadEditRecord(Application.DocumentManager.MdiActiveDocument)
        If aValues Is Nothing Then Return EditMode.None
        Dim iEditor As Integer
        If Integer.TryParse(ValueText(aValues, EditorTypeIndex), iEditor) Then Editor = CType(iEditor, EditorType)
        LibraryType = ValueText(aValues, LibraryTypeIndex)
        Return ToEditMode(aValues)
    End Function

    ''' <summary>Records the editor type in the drawing's editing session (nothing without one).</summary>
    Public Sub UpdateEditTypeInXData(ByVal oDoc As Document, ByVal Editor As EditorType)
        Dim aValues As TypedValue() = ReadEditRecord(oDoc)
        If aValues Is Nothing Then Exit Sub
        aValues(EditorTypeIndex) = New TypedValue(CInt(DxfCode.Text), CStr(CInt(Editor)))
        WriteEditRecord(oDoc, aValues)
    End Sub

    Private Function NestedBlocks(ByVal aValues As TypedValue()) As List(Of String)
        Return ValueText(aValues, NestedBlocksIndex).Split("|"c).Where(Function(s) s.Trim() <> "").ToList()
    End Function

    ''' <summary>The number of nested blocks still to edit in the drawing's editing session.</summary>
    Public Function GetNestedBlockListCount(ByVal oDoc As Document) As Integer
        Dim aValues As TypedValue() = ReadEditRecord(oDoc)
        If aValues Is Nothing Then Return 0
        Return NestedBlocks(aValues).Count
    End Function

    ''' <summary>
    ''' Keeps the list of nested blocks still to edit. When the block editor has opened
    ''' (EditorOpened), the block now open (the current space) leaves the list and "" is returned; after the editor has
    ''' closed, the next block to edit is returned ("" when none is left).
    ''' </summary>
    Public Function UpdateNestedBlockListXData(ByVal oDoc As Document, ByVal EditorOpened As Boolean) As String
        Dim aValues As TypedValue() = ReadEditRecord(oDoc)
        If aValues Is Nothing Then Return ""
        Dim oBlocks As List(Of String) = NestedBlocks(aValues)
        If Not EditorOpened Then Return If(oBlocks.Count > 0, oBlocks(0), "")
        Dim sOpen As String
        Using oTrans As OpenCloseTransaction = oDoc.Database.TransactionManager.StartOpenCloseTransaction()
            sOpen = CType(oTrans.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Name
        End Using
        If oBlocks.RemoveAll(Function(s) s.Equals(sOpen, StringComparison.OrdinalIgnoreCase)) > 0 Then
            aValues(NestedBlocksIndex) = New TypedValue(CInt(DxfCode.Text), String.Join("|", oBlocks))
            WriteEditRecord(oDoc, aValues)
        End If
        Return ""
    End Function

#End Region

#Region "Block editor"

    ''' <summary>The X scale of a symbol (block reference); 1 for anything else.</summary>
    Public Function GetSymbolScale(ByVal oDoc As Document, ByVal SymbolId As ObjectId) As Double
        Using oTrans As OpenCloseTransaction = oDoc.Database.TransactionManager.StartOpenCloseTransaction()
            Dim oRef As BlockReference = TryCast(oTrans.GetObject(SymbolId, OpenMode.ForRead), BlockReference)
            If oRef Is Nothing OrElse oRef.ScaleFactors.X = 0 Then Return 1
            Return Math.Abs(oRef.ScaleFactors.X)
        End Using
    End Function

    ''' <summary>
    ''' Scales every entity of the current space (in the block editor: the block being edited)
    ''' about the origin, the block's base point.
    ''' </summary>
    Public Sub ScaleAllEntites(ByVal oDoc As Document, ByVal ScaleFactor As Double, ByVal EditorOpening As Boolean)
        If ScaleFactor = 1 OrElse ScaleFactor <= 0 Then Exit Sub
        log("ScaleAllEntites " & ScaleFactor & If(EditorOpening, " (editor opening)", " (editor closing)"))
        Dim oMatrix As Matrix3d = Matrix3d.Scaling(ScaleFactor, Point3d.Origin)
        Using oDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
                Dim oSpace As BlockTableRecord = CType(oTrans.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
                For Each oId As ObjectId In oSpace
                    If oId.IsErased Then Continue For
                    Dim oEnt As Entity = TryCast(oTrans.GetObject(oId, OpenMode.ForWrite), Entity)
                    If oEnt IsNot Nothing Then oEnt.TransformBy(oMatrix)
                Next
                oTrans.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>Erases the insertion-point marker from the current space.</summary>
    Public Sub RemoveInsertionPoint(ByVal oDoc As Document)
        Using oDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
                Dim oSpace As BlockTableRecord = CType(oTrans.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
                For Each oId As ObjectId In oSpace
                    If oId.IsErased Then Continue For
                    Dim oObj As DBObject = oTrans.GetObject(oId, OpenMode.ForRead)
                    If oObj.GetXDataForApplication(InsertionPointerAppName) IsNot Nothing Then
                        oObj.UpgradeOpen()
                        oObj.Erase()
                    End If
                Next
                oTrans.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Sets the grid and snap spacing and the linetype scale for editing a symbol; the values in
    ''' force before are kept in the drawing's UserData for SetgridSpacingAndLTSToDefault.
    ''' </summary>
    Public Sub SetgridSpacingAndLTS(ByVal oDoc As Document, ByVal GridSpacing As Double, ByVal LinetypeScale As Double,
                                    ByVal SnapSpacing As Double, ByVal LibraryType As String, ByVal GridOn As Boolean)
        If Not oDoc.UserData.ContainsKey("HyDrawGridBeforeEdit") Then
            oDoc.UserData("HyDrawGridBeforeEdit") = New Object() {Application.GetSystemVariable("GRIDUNIT"),
                Application.GetSystemVariable("SNAPUNIT"), oDoc.Database.Ltscale, Application.GetSystemVariable("GRIDMODE")}
        End If
        log("SetgridSpacingAndLTS " & LibraryType)
        Application.SetSystemVariable("GRIDUNIT", New Point2d(GridSpacing, GridSpacing))
        Application.SetSystemVariable("SNAPUNIT", New Point2d(SnapSpacing, SnapSpacing))
        Application.SetSystemVariable("GRIDMODE", If(GridOn, 1, 0))
        oDoc.Database.Ltscale = LinetypeScale
    End Sub

    ''' <summary>Puts back the grid, snap and linetype scale that SetgridSpacingAndLTS replaced.</summary>
    Public Sub SetgridSpacingAndLTSToDefault(ByVal oDoc As Document)
        If Not oDoc.UserData.ContainsKey("HyDrawGridBeforeEdit") Then Exit Sub
        Dim aSaved As Object() = CType(oDoc.UserData("HyDrawGridBeforeEdit"), Object())
        oDoc.UserData.Remove("HyDrawGridBeforeEdit")
        Application.SetSystemVariable("GRIDUNIT", aSaved(0))
        Application.SetSystemVariable("SNAPUNIT", aSaved(1))
        oDoc.Database.Ltscale = CDbl(aSaved(2))
        Application.SetSystemVariable("GRIDMODE", aSaved(3))
    End Sub

    ''' <summary>Stores a value in the drawing's UserData under the key, replacing one there.</summary>
    Public Sub AddUserDataInDoc(ByVal oDoc As Document, ByVal Key As String, ByVal Value As Object)
        oDoc.UserData(Key) = Value
    End Sub

#End Region

#Region "Data in buffers"

    ''' <summary>The text of a buffer's binary chunks (group 1004, UTF-8) joined; "" without any.</summary>
    Public Function GetStrFromBuffer(ByVal oBuffer As ResultBuffer) As String
        If oBuffer Is Nothing Then Return ""
        Dim oBytes As New List(Of Byte)
        For Each oValue As TypedValue In oBuffer
            If oValue.TypeCode = CInt(DxfCode.ExtendedDataBinaryChunk) OrElse oValue.TypeCode = CInt(DxfCode.BinaryChunk) Then
                oBytes.AddRange(CType(oValue.Value, Byte()))
            End If
        Next
        Return ByteArrayToStr(oBytes.ToArray())
    End Function

    ''' <summary>UTF-8 bytes as text.</summary>
    Public Function ByteArrayToStr(ByVal Bytes As Byte()) As String
        Return System.Text.Encoding.UTF8.GetString(Bytes)
    End Function

#End Region

#Region "Ribbon images"

    ''' <summary>A bitmap drawn at the ribbon's button size (16 by 16); Nothing stays Nothing.</summary>
    Public Function ScaleImage(ByVal Picture As Bitmap) As Bitmap
        If Picture Is Nothing Then Return Nothing
        Dim oScaled As New Bitmap(16, 16)
        Using g As Graphics = Graphics.FromImage(oScaled)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.DrawImage(Picture, 0, 0, 16, 16)
        End Using
        Return oScaled
    End Function

    ''' <summary>
    ''' The OLE colour of a layer as the active drawing's layer settings record it (the layer's
    ''' HyDrawLayerSettings xdata, written by LayerSettings.GenerateLayerXData); the layer's own
    ''' colour when it has none; red without a drawing or such a layer.
    ''' </summary>
    Public Function GetColorByLayerFromLayersXData(ByVal LayerName As String) As Integer
        Dim iRed As Integer = ColorTranslator.ToOle(System.Drawing.Color.Red)
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        If oDoc Is Nothing Then Return iRed
        Using oTrans As OpenCloseTransaction = oDoc.Database.TransactionManager.StartOpenCloseTransaction()
            Dim oLayers As LayerTable = CType(oTrans.GetObject(oDoc.Database.LayerTableId, OpenMode.ForRead), LayerTable)
            If Not oLayers.Has(LayerName) Then Return iRed
            Dim oLayer As LayerTableRecord = CType(oTrans.GetObject(oLayers(LayerName), OpenMode.ForRead), LayerTableRecord)
            Dim oData As ResultBuffer = oLayer.GetXDataForApplication(LayerSettingsAppName)
            If oData IsNot Nothing Then
                For Each oValue As TypedValue In oData
                    If oValue.TypeCode = CInt(DxfCode.ExtendedDataInteger32) Then Return CInt(oValue.Value)
                Next
            End If
            Return ColorTranslator.ToOle(oLayer.Color.ColorValue)
        End Using
    End Function

#End Region

End Module
