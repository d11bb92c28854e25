Imports System.Xml.Linq
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2022_Utility
Imports HyDrawCAD_InsertSymbol
Imports HyDrawSystem

''' <summary>
''' Reads the program's connection lines (polylines marked VESTHyDraw, with their properties in the
''' same format as symbols: SymbolData) and keeps their labels. A label is an MText (a DBText in
''' drawings of the older format) marked HyDrawConText with the decimal handle of its line; the line
''' records the label's handle in its xdata as &lt;DisplayText Text="handle"/&gt;.
''' </summary>
Public Class ConnectionProperties

    Private Const ConTextAppName As String = "HyDrawConText"

    Private ReadOnly acDocument As Document

    Public Sub New(ByVal oDocument As Document)
        acDocument = oDocument
    End Sub

    Public Function IsValidConnectionLine(ByVal oEntity As Entity) As Boolean
        Return TypeOf oEntity Is Polyline AndAlso oEntity.GetXDataForApplication(AppName) IsNot Nothing
    End Function

    ''' <summary>
    ''' Fills a model connection from the line or connector symbol; a line whose data names no
    ''' ComponentGroup is of the group Connector (the objects manager reads every object's group).
    ''' </summary>
    Public Sub ReadData(ByVal oEntity As Entity, ByVal oConnection As HyDrawSystem.Connection)
        Call New SymbolProperty(acDocument).ReadData(oEntity, oConnection)
        If Not oConnection.InternalProperties.PropertyExists("ComponentGroup") Then oConnection.InternalProperties.AddProperty(New PropertySpec("ComponentGroup", "ComponentGroup") With {.Value = "Connector"})
    End Sub

    ''' <summary>
    ''' Reads the line's model and design data into the model connection.
    ''' </summary>
    Public Sub ReadConnectionModelProperties(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal oConnection As HyDrawSystem.Connection)
        Dim oXml As XElement = ReadXml(acTrans, oEntity)
        If oXml Is Nothing Then Return
        ReadSection(oXml.Element("ModelData"), oConnection.ModelData)
        ReadSection(oXml.Element("DesignData"), oConnection.DesignData)
    End Sub

    ''' <summary>
    ''' Brings a line of the older format (no Version) to the current one: its line type
    ''' (ModelData LineType) becomes its ConnectionType, its old connection type its Connection
    ''' (Tank as Reservoir, Pilot as Control), with the connector type and application given and
    ''' Version 2021. The settings are those of the drawing; a line without model data needs none.
    ''' </summary>
    Public Sub ChangePhysicalConnectionPropertiesForUpdateDrawing(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal oSettings As Settings,
                                                                  ByVal ConnectionType As String, ByVal LineType As String, ByVal Application As String, ByVal ConnectorType As String)
        Dim oXml As XElement = If(ReadXml(acTrans, oEntity), New XElement("HyDraw"))
        oXml.Elements("ModelData").Elements("Property").Where(Function(p) CStr(p.Attribute("InternalName")) = "LineType").Remove()
        oXml.Elements("InternalProperties").Elements("Property").Where(Function(p) CStr(p.Attribute("InternalName")) = "ConnectionType").Remove()
        SetValue(oXml, "InternalProperties", "ConnectionType", LineType)
        Select Case ConnectionType.ToUpperInvariant()
            Case "TANK" : ConnectionType = "Reservoir"
            Case "PILOT" : ConnectionType = "Control"
        End Select
        SetValue(oXml, "InternalProperties", "Connection", ConnectionType)
        SetValue(oXml, "InternalProperties", "ConnectorType", ConnectorType)
        SetValue(oXml, "InternalProperties", "Application", Application)
        SetValue(oXml, "InternalProperties", "Version", "2021")
        WriteXml(acTrans, oEntity, oXml)
    End Sub

    ''' <summary>
    ''' The value of a property of a section (InternalProperties, ModelData, DesignData), or "".
    ''' </summary>
    Public Function GetPropValue(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal InternalName As String, ByVal SectionName As String) As String
        Return GetValue(ReadXml(acTrans, oEntity), SectionName, InternalName)
    End Function

    ''' <summary>
    ''' The decimal handles of the line's labels.
    ''' </summary>
    Public Function GetConnectionDisplayTextHandles(ByVal oEntity As Entity) As Collection
        Dim oHandles As New Collection
        Dim sHandle As String = GetHandleOfDisplayText(oEntity)
        If sHandle <> String.Empty Then oHandles.Add(sHandle)
        Return oHandles
    End Function

    ''' <summary>
    ''' The decimal handle of the line's label, or "".
    ''' </summary>
    Public Function GetHandleOfDisplayText(ByVal oEntity As Entity) As String
        Dim oDisplayText As XElement = ReadXDataXml(oEntity, AppName)?.DescendantsAndSelf("DisplayText").FirstOrDefault()
        If oDisplayText Is Nothing Then Return String.Empty
        Return If(CStr(oDisplayText.Attribute("Text")), String.Empty)
    End Function

    ''' <summary>
    ''' The decimal handle of the line a label belongs to, or "".
    ''' </summary>
    Public Function GetLineHandleOfDispText(ByVal oText As MText) As String
        Return LineHandleOf(oText)
    End Function

    Public Function GetLineHandleOfDispText(ByVal TextID As ObjectId, ByVal acTrans As Transaction) As String
        Return LineHandleOf(acTrans.GetObject(TextID, OpenMode.ForRead))
    End Function

    Public Function GetLineHandleOfDispTextOLD(ByVal oText As DBText) As String
        Return LineHandleOf(oText)
    End Function

    ''' <summary>
    ''' The decimal handles of the line's labels of the older format (DBText).
    ''' </summary>
    Public Function GetDisplayTextHandlesOld(ByVal oLine As Entity) As Collection
        Dim oHandles As New Collection
        Dim sLine As String = oLine.Handle.Value.ToString()
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Dim oSpace As BlockTableRecord = acTrans.GetObject(oLine.OwnerId, OpenMode.ForRead)
            For Each oID As ObjectId In oSpace
                If oID.IsErased Then Continue For
                Dim oText As DBText = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), DBText)
                If oText IsNot Nothing AndAlso Not TypeOf oText Is AttributeReference AndAlso LineHandleOf(oText) = sLine Then oHandles.Add(oText.Handle.Value.ToString())
            Next
            acTrans.Commit()
        End Using
        Return oHandles
    End Function

    ''' <summary>
    ''' Forgets the line's label (the copy of a line must not share its source's label).
    ''' </summary>
    Public Sub RemoveAllDisplayTextHandlesFromLine(ByVal oLine As Entity)
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Dim oEntity As Entity = acTrans.GetObject(oLine.ObjectId, OpenMode.ForRead)
            Dim oXml As XElement = If(ReadXDataXml(oEntity, AppName), New XElement("Connection"))
            oXml.DescendantsAndSelf("DisplayText").Remove()
            WriteXDataXml(acTrans, oEntity, AppName, oXml)
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Shows the value in the line's label, making the label (at the line's start) when it has none.
    ''' </summary>
    Public Sub ShowLabelValue(ByVal LineID As ObjectId, ByVal Value As String)
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Dim oLine As Polyline = acTrans.GetObject(LineID, OpenMode.ForRead)
            Dim oLabel As MText = Label(acTrans, oLine)
            If oLabel Is Nothing Then
                oLabel = New MText With {.Location = oLine.GetPoint3dAt(0)}
                Dim oSpace As BlockTableRecord = acTrans.GetObject(oLine.OwnerId, OpenMode.ForWrite)
                oSpace.AppendEntity(oLabel)
                acTrans.AddNewlyCreatedDBObject(oLabel, True)
                RegisterApp(acTrans, acDocument.Database, ConTextAppName)
                oLabel.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, ConTextAppName), New TypedValue(DxfCode.ExtendedDataAsciiString, oLine.Handle.Value.ToString()))
                Dim oXml As XElement = If(ReadXDataXml(oLine, AppName), New XElement("Connection"))
                oXml.DescendantsAndSelf("DisplayText").Remove()
                oXml.Add(New XElement("DisplayText", New XAttribute("Text", oLabel.Handle.Value.ToString())))
                WriteXDataXml(acTrans, oLine, AppName, oXml)
            Else
                oLabel.UpgradeOpen()
            End If
            oLabel.Contents = Value
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Shows the line's item ID in its label again.
    ''' </summary>
    Public Sub RefreshDisplayText(ByVal LineID As ObjectId)
        Dim sItemID As String
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            sItemID = GetPropValue(acTrans, acTrans.GetObject(LineID, OpenMode.ForRead), "ItemID", "InternalProperties")
            acTrans.Commit()
        End Using
        ShowLabelValue(LineID, sItemID)
    End Sub

    Private Function Label(ByVal acTrans As Transaction, ByVal oLine As Entity) As MText
        Dim sHandle As String = GetHandleOfDisplayText(oLine)
        If sHandle = String.Empty Then Return Nothing
        Dim oID As ObjectId = acDocument.Database.GetObjectId(False, New Handle(CLng(sHandle)), 0)
        If oID.IsNull OrElse oID.IsErased Then Return Nothing
        Return TryCast(acTrans.GetObject(oID, OpenMode.ForRead), MText)
    End Function

    Private Shared Function LineHandleOf(ByVal oText As Entity) As String
        Dim oData As ResultBuffer = oText.GetXDataForApplication(ConTextAppName)
        If oData Is Nothing Then Return String.Empty
        Dim aValues As TypedValue() = oData.AsArray()
        Return If(aValues.Length > 1, CStr(aValues(1).Value), String.Empty)
    End Function

End Class
