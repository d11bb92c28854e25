Imports System.IO
Imports System.Text
Imports System.Xml.Linq
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2022_Utility

''' <summary>
''' Inserts a library symbol into the active drawing: the symbol's drawing file becomes a block of
''' the drawing (named after the file; a block of that name already there is used), and a block
''' reference of it is placed with its attributes and the program's data (SymbolData). The data
''' start from those the library drawing keeps for its symbol (the Xrecord VESTHyDraw of its
''' named objects dictionary's extension dictionary, when it has one); the internal properties
''' ComponentType, SymbolType, DataLibrary, DrawingName and ItemID and the model data ModelCode and
''' PartNumber are set from what the caller gives. The item ID is shown in the ITEM# attribute.
''' </summary>
Public Class CInsertSymbol

    Private Const ComponentHandleAppName As String = "ComponentHandleStr"
    Private Const BalloonAppName As String = "HyDrawBalloon"
    Private Const EnvTextAppName As String = "HyDrawEnvText"
    Private Const ConTextAppName As String = "HyDrawConText"

    ''' <summary>The folder of the symbol's drawing file.</summary>
    Public Property DrawingFolderPath As String = String.Empty
    ''' <summary>The symbol's drawing file name (with its extension).</summary>
    Public Property DrawingName As String = String.Empty
    ''' <summary>The application the symbol belongs to (Hydraulics, Pneumatics, ...).</summary>
    Public Property SymbolType As String = String.Empty
    Public Property ComponentType As String = String.Empty
    ''' <summary>The symbol library the symbol comes from.</summary>
    Public Property DataLibrary As String = String.Empty
    Public Property ModelCode As String = String.Empty
    Public Property PartNumber As String = String.Empty
    ''' <summary>The item ID to give the symbol; empty: a new one by the drawing's settings.</summary>
    Public Property ItemID As String = String.Empty
    ''' <summary>True: the insertion point is asked; False: InsertPointX, Y and Z.</summary>
    Public Property AskInsertionPoint As Boolean
    Public Property InsertPointX As Double
    Public Property InsertPointY As Double
    Public Property InsertPointZ As Double

    ''' <summary>
    ''' Inserts the symbol into the active drawing's current space and gives its id. ReplaceSymbol:
    ''' the symbol takes the place of another and keeps ItemID as given (even empty), drawing no new
    ''' item ID. False with ErrorInfo set when the drawing file is missing, the insertion point is
    ''' cancelled or the insert fails.
    ''' </summary>
    Public Function InsertSymbol(ByRef SymbolID As ObjectId, ByRef ErrorInfo As String, ByVal ReplaceSymbol As Boolean) As Boolean
        Dim oDocument As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        If oDocument Is Nothing Then
            ErrorInfo = "There is no active drawing."
            Return False
        End If
        Dim sFile As String = Path.Combine(DrawingFolderPath, DrawingName)
        If Not File.Exists(sFile) Then
            ErrorInfo = "The symbol drawing """ & sFile & """ doesn't exist."
            Return False
        End If
        Dim oPosition As New Point3d(InsertPointX, InsertPointY, InsertPointZ)
        If AskInsertionPoint Then
            Dim oPoint As PromptPointResult = oDocument.Editor.GetPoint(New PromptPointOptions(vbLf & "Specify insertion point: "))
            If oPoint.Status <> PromptStatus.OK Then
                ErrorInfo = "No insertion point was given."
                Return False
            End If
            oPosition = oPoint.Value
        End If
        Dim sItemID As String = ItemID
        Dim bNewItemID As Boolean = False
        If Not ReplaceSymbol AndAlso sItemID = String.Empty AndAlso CUtility.ReadData(oDocument).AutomaticNumbering Then
            sItemID = CUtility.GetNewItemID(oDocument)
            bNewItemID = True
        End If
        Try
            Using oDocument.LockDocument()
                Using acTrans As Transaction = oDocument.Database.TransactionManager.StartTransaction()
                    Dim oXml As XElement = Nothing
                    Dim oBlockID As ObjectId = SymbolBlock(acTrans, oDocument.Database, sFile, oXml)
                    Dim oSymbol As New BlockReference(oPosition, oBlockID)
                    Dim oSpace As BlockTableRecord = acTrans.GetObject(oDocument.Database.CurrentSpaceId, OpenMode.ForWrite)
                    oSpace.AppendEntity(oSymbol)
                    acTrans.AddNewlyCreatedDBObject(oSymbol, True)
                    For Each oID As ObjectId In CType(acTrans.GetObject(oBlockID, OpenMode.ForRead), BlockTableRecord)
                        Dim oDefinition As AttributeDefinition = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), AttributeDefinition)
                        If oDefinition Is Nothing OrElse oDefinition.Constant Then Continue For
                        Dim oAttribute As New AttributeReference With {
                            .Tag = oDefinition.Tag, .TextString = oDefinition.TextString, .Height = oDefinition.Height,
                            .Rotation = oDefinition.Rotation, .Invisible = oDefinition.Invisible, .Layer = oDefinition.Layer,
                            .Position = oDefinition.Position.TransformBy(oSymbol.BlockTransform),
                            .AlignmentPoint = oDefinition.AlignmentPoint.TransformBy(oSymbol.BlockTransform),
                            .HorizontalMode = oDefinition.HorizontalMode, .VerticalMode = oDefinition.VerticalMode}
                        If oAttribute.Tag.ToUpperInvariant() = "ITEM#" Then oAttribute.TextString = sItemID
                        oSymbol.AttributeCollection.AppendAttribute(oAttribute)
                        acTrans.AddNewlyCreatedDBObject(oAttribute, True)
                    Next
                    If oXml Is Nothing Then oXml = New XElement("HyDraw")
                    SetValue(oXml, "InternalProperties", "ComponentType", ComponentType)
                    SetValue(oXml, "InternalProperties", "SymbolType", SymbolType)
                    SetValue(oXml, "InternalProperties", "DataLibrary", DataLibrary)
                    SetValue(oXml, "InternalProperties", "DrawingName", Path.GetFileNameWithoutExtension(DrawingName))
                    SetValue(oXml, "InternalProperties", "ItemID", sItemID)
                    If ModelCode <> String.Empty Then SetValue(oXml, "ModelData", "ModelCode", ModelCode)
                    If PartNumber <> String.Empty Then SetValue(oXml, "ModelData", "PartNumber", PartNumber)
                    WriteXml(acTrans, oSymbol, oXml)
                    WriteXDataXml(acTrans, oSymbol, AppName, New XElement("Symbol"))
                    acTrans.Commit()
                    SymbolID = oSymbol.ObjectId
                End Using
                If bNewItemID Then CUtility.SaveLastItemIDUsed(sItemID, oDocument)
            End Using
            Return True
        Catch ex As Exception
            ErrorInfo = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The drawing's block of the symbol file (read in when the drawing has none of that name),
    ''' and the program's data the file keeps for its symbol (Nothing when none).
    ''' </summary>
    Private Shared Function SymbolBlock(ByVal acTrans As Transaction, ByVal oDatabase As Database, ByVal sFile As String, ByRef oXml As XElement) As ObjectId
        Dim sName As String = Path.GetFileNameWithoutExtension(sFile)
        Using oLibrary As New Database(False, True)
            oLibrary.ReadDwgFile(sFile, FileShare.Read, True, String.Empty)
            Using oLibraryTrans As Transaction = oLibrary.TransactionManager.StartTransaction()
                oXml = ReadXml(oLibraryTrans, oLibraryTrans.GetObject(oLibrary.NamedObjectsDictionaryId, OpenMode.ForRead))
                oLibraryTrans.Commit()
            End Using
            Dim oTable As BlockTable = acTrans.GetObject(oDatabase.BlockTableId, OpenMode.ForRead)
            If oTable.Has(sName) Then Return oTable(sName)
            Return oDatabase.Insert(sName, oLibrary, True)
        End Using
    End Function

    ''' <summary>
    ''' After an EXPLODE of a sub-system (or a block edit): the symbols that came out of the block
    ''' carry in ComponentHandleStr the handle they had inside it. Their balloons, envelope display
    ''' texts and connection labels among the new objects are pointed at the symbols' new handles,
    ''' and each symbol's ComponentHandleStr then holds its own new handle.
    ''' </summary>
    Public Sub UpdateExplodedChildEntitiesNewHAndleUpdated(ByVal NewSymbols As ObjectIdCollection)
        If NewSymbols Is Nothing OrElse NewSymbols.Count = 0 Then Exit Sub
        Dim oDatabase As Database = NewSymbols(0).Database
        Using acTrans As Transaction = oDatabase.TransactionManager.StartTransaction()
            Dim oNewHandles As New Dictionary(Of String, String)
            Dim oObjects As New List(Of Entity)
            For Each oID As ObjectId In NewSymbols
                If oID.IsNull OrElse oID.IsErased Then Continue For
                Dim oEntity As Entity = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), Entity)
                If oEntity Is Nothing Then Continue For
                oObjects.Add(oEntity)
                Dim oHandleXml As XElement = ComponentHandleXml(oEntity)
                Dim sOld As String = oHandleXml?.Element("SymbolID")?.Value
                If String.IsNullOrEmpty(sOld) Then Continue For
                oNewHandles(sOld) = oEntity.Handle.Value.ToString()
                oHandleXml.SetElementValue("SymbolID", oEntity.Handle.Value.ToString())
                oEntity.UpgradeOpen()
                oEntity.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, ComponentHandleAppName),
                                                 New TypedValue(DxfCode.ExtendedDataBinaryChunk, Encoding.UTF8.GetBytes(oHandleXml.ToString())))
            Next
            For Each oEntity As Entity In oObjects
                For Each sApp As String In {BalloonAppName, ConTextAppName}
                    Dim oData As ResultBuffer = oEntity.GetXDataForApplication(sApp)
                    If oData Is Nothing Then Continue For
                    Dim aValues As TypedValue() = oData.AsArray()
                    If aValues.Length < 2 OrElse Not oNewHandles.ContainsKey(CStr(aValues(1).Value)) Then Continue For
                    aValues(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, oNewHandles(CStr(aValues(1).Value)))
                    If Not oEntity.IsWriteEnabled Then oEntity.UpgradeOpen()
                    oEntity.XData = New ResultBuffer(aValues)
                Next
                Dim oTextXml As XElement = ReadXDataXml(oEntity, EnvTextAppName)
                Dim oEnvHandle As XElement = oTextXml?.Element("EnvHandle")
                If oEnvHandle IsNot Nothing AndAlso oNewHandles.ContainsKey(oEnvHandle.Value) Then
                    oEnvHandle.Value = oNewHandles(oEnvHandle.Value)
                    WriteXDataXml(acTrans, oEntity, EnvTextAppName, oTextXml)
                End If
            Next
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' The XML of the entity's ComponentHandleStr (&lt;CompHandle&gt;ITEM#&lt;SymbolID&gt;handle&lt;/SymbolID&gt;&lt;/CompHandle&gt;
    ''' in binary chunks), or Nothing.
    ''' </summary>
    Private Shared Function ComponentHandleXml(ByVal oEntity As Entity) As XElement
        Dim sXml As String = GetStrFromBuffer(oEntity.GetXDataForApplication(ComponentHandleAppName))
        If sXml = String.Empty Then Return Nothing
        Try
            Return XElement.Parse(sXml)
        Catch ex As Xml.XmlException
            Return Nothing
        End Try
    End Function

End Class
