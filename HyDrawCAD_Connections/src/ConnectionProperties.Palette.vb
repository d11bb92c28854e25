Imports System.Xml
Imports System.Xml.Linq
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_InsertSymbol
Imports HyDrawSystem

''' <summary>
''' What the property palette and its line-size dialog read and write of a connection line: its
''' properties as XML, its display properties (section DisplayProperties, as for symbols) and their
''' texts, its line kind and use, its net and the line it is paired with. A display text of a line
''' is an MText marked HyDrawConText with the line's decimal handle and the property's internal
''' name; the line's paired line is named by the decimal handle MatchingHandle in its xdata.
''' </summary>
Partial Public Class ConnectionProperties

#Region "Properties"

    ''' <summary>
    ''' The property XML of a line (as SymbolData keeps it): its internal properties (those of the
    ''' connection given, with its use, line kind, application, item ID, connector type and unit
    ''' system set), its model data and its design data.
    ''' </summary>
    Public Function GetXmlString(ByVal ConnectionType As String, ByVal ConnectionInternalName As String, ByVal Application As String, ByVal oModelData As Properties, ByVal oDesignData As Properties,
                                 ByVal UnitType As Utilities.EnumUnitType, ByVal oConnection As HyDrawSystem.Connection, ByVal LineType As String, ByVal ItemID As String, ByVal ConnectorType As String) As String
        Dim oXml As New XElement("HyDraw", WriteSection("InternalProperties", oConnection.InternalProperties))
        SetValue(oXml, "InternalProperties", "Connection", ConnectionType)
        SetValue(oXml, "InternalProperties", "ConnectionInternalName", ConnectionInternalName)
        SetValue(oXml, "InternalProperties", "ConnectionType", LineType)
        SetValue(oXml, "InternalProperties", "Application", Application)
        SetValue(oXml, "InternalProperties", "ItemID", ItemID)
        SetValue(oXml, "InternalProperties", "ConnectorType", ConnectorType)
        SetValue(oXml, "InternalProperties", "UnitType", CInt(UnitType).ToString())
        oXml.Add(WriteSection("ModelData", oModelData), WriteSection("DesignData", oDesignData))
        Return oXml.ToString(SaveOptions.DisableFormatting)
    End Function

    ''' <summary>
    ''' The internal properties of an InternalProperties node of that XML; DisplayLegendString gets
    ''' the line's use and kind ("Pressure Pipe").
    ''' </summary>
    Public Function GetInternalPropertyDataFromXMLNode(ByVal oNode As XmlNode, ByVal Application As String, ByRef DisplayLegendString As String) As InternalProperties
        Dim oProperties As New InternalProperties
        ReadSection(XElement.Parse(oNode.OuterXml), oProperties)
        DisplayLegendString = (If(oProperties.Item("Connection")?.Value, String.Empty) & " " & If(oProperties.Item("ConnectionType")?.Value, String.Empty)).Trim()
        Return oProperties
    End Function

    Public Sub UpadateInternalPropertyValue(ByVal oEntity As Entity, ByVal oProperty As PropertySpec)
        ChangeXml(oEntity.ObjectId, Sub(x) SetValue(x, "InternalProperties", oProperty.InternalName, oProperty.Value))
    End Sub

    ''' <summary>
    ''' Sets the line's use (Connection) and kind (ConnectionType).
    ''' </summary>
    Public Sub ChangePhysicalConnectionProperties(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal oSettings As HyDrawCAD2022_Utility.Settings, ByVal SymbolType As String, ByVal PhysicalConnection As String, ByVal PortName As String)
        ChangeXml(oEntity.ObjectId,
            Sub(x)
                SetValue(x, "InternalProperties", "Connection", SymbolType)
                SetValue(x, "InternalProperties", "ConnectionType", PhysicalConnection)
            End Sub)
    End Sub

    Public Sub ChangeConnectionType(ByVal LineID As ObjectId, ByVal oProperty As PropertySpec)
        ChangeXml(LineID, Sub(x) SetValue(x, "InternalProperties", "Connection", oProperty.Value))
    End Sub

    ''' <summary>
    ''' The line's net: the decimal handles of the symbols its ends lie on, start first ("" for a
    ''' free end).
    ''' </summary>
    Public Function ReadNetInfoData(ByVal oEntity As Entity) As String
        Dim oLine As Polyline = TryCast(oEntity, Polyline)
        If oLine Is Nothing OrElse oLine.NumberOfVertices = 0 Then Return String.Empty
        Dim aEnds As Point3d() = {oLine.GetPoint3dAt(0), oLine.GetPoint3dAt(oLine.NumberOfVertices - 1)}
        Dim aFound As String() = {String.Empty, String.Empty}
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            For Each oID As ObjectId In CType(acTrans.GetObject(oLine.OwnerId, OpenMode.ForRead), BlockTableRecord)
                If oID.IsErased Then Continue For
                Dim oSymbol As BlockReference = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), BlockReference)
                If oSymbol Is Nothing Then Continue For
                Dim oBox As Extents3d = oSymbol.GeometricExtents
                For i As Integer = 0 To 1
                    If aFound(i) = String.Empty AndAlso aEnds(i).X >= oBox.MinPoint.X AndAlso aEnds(i).X <= oBox.MaxPoint.X AndAlso aEnds(i).Y >= oBox.MinPoint.Y AndAlso aEnds(i).Y <= oBox.MaxPoint.Y Then aFound(i) = oSymbol.Handle.Value.ToString()
                Next
            Next
            acTrans.Commit()
        End Using
        Return String.Join(",", aFound)
    End Function

    ''' <summary>
    ''' The line paired with this one (its MatchingHandle), or a new, unsaved polyline (a null
    ''' ObjectId) when it has none.
    ''' </summary>
    Public Shared Function FindMatchingHandle(ByVal LineID As ObjectId) As Polyline
        Using acTrans As Transaction = LineID.Database.TransactionManager.StartTransaction()
            Dim sHandle As String = CStr(ReadXDataXml(acTrans.GetObject(LineID, OpenMode.ForRead), AppName)?.Attribute("MatchingHandle"))
            Dim oMatch As Polyline = Nothing
            If Not String.IsNullOrEmpty(sHandle) Then
                Dim oID As ObjectId = LineID.Database.GetObjectId(False, New Handle(CLng(sHandle)), 0)
                If Not oID.IsNull AndAlso Not oID.IsErased Then oMatch = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), Polyline)
            End If
            acTrans.Commit()
            Return If(oMatch, New Polyline)
        End Using
    End Function

    Private Sub ChangeXml(ByVal LineID As ObjectId, ByVal oChange As Action(Of XElement))
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Dim oLine As DBObject = acTrans.GetObject(LineID, OpenMode.ForRead)
            Dim oXml As XElement = If(ReadXml(acTrans, oLine), New XElement("HyDraw"))
            oChange(oXml)
            WriteXml(acTrans, oLine, oXml)
            acTrans.Commit()
        End Using
    End Sub

#End Region
#Region "Display texts"

    ''' <summary>
    ''' Records the display properties of the line kind (the catalogue's display properties of that
    ''' line type, oLineData a ConnectionLineData: internal name, display name, shown or not).
    ''' </summary>
    Public Sub SaveDisplayProperties(ByVal oEntity As Entity, ByVal LineType As String, ByVal oLineData As Object)
        Dim oRows As DataTable = oLineData.GetDisplayPropertiesForPhysicalConnectionChanged(LineType)
        ChangeXml(oEntity.ObjectId,
            Sub(x)
                x.Element("DisplayProperties")?.Remove()
                Dim oSection As New XElement("DisplayProperties")
                If oRows IsNot Nothing Then
                    For Each oRow As DataRow In oRows.Rows
                        oSection.Add(New XElement("Property", New XAttribute("InternalName", CStr(oRow(1))), New XAttribute("DisplayName", CStr(oRow(2))),
                                                  New XAttribute("Visible", If(CBool(oRow(3)), "1", "0"))))
                    Next
                End If
                x.Add(oSection)
            End Sub)
    End Sub

    Public Function ReadDisplayProperties(ByVal oEntity As Entity) As DisplayProperties
        Dim oDisplay As New DisplayProperties
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            For Each oNode As XElement In If(ReadXml(acTrans, acTrans.GetObject(oEntity.ObjectId, OpenMode.ForRead))?.Element("DisplayProperties")?.Elements("Property"), Enumerable.Empty(Of XElement)())
                oDisplay.Add(New DisplayPropertySpec With {.InternalName = CStr(oNode.Attribute("InternalName")), .DispalyName = CStr(oNode.Attribute("DisplayName")),
                                                           .Visible = If(CStr(oNode.Attribute("Visible")) = "1", 1, 0)})
            Next
            acTrans.Commit()
        End Using
        Return oDisplay
    End Function

    Public Function IsPropertyVisible(ByVal oEntity As Entity, ByVal InternalName As String) As Boolean
        Return ReadDisplayProperties(oEntity).PropertyVisible(InternalName)
    End Function

    ''' <summary>
    ''' Shows or hides the line's text of the property (made, with the line's value of it, when it
    ''' is to be shown and has none) and records it in the line's display properties.
    ''' </summary>
    Public Sub ShowHideDisplayText(ByVal oEntity As Entity, ByVal InternalName As String, ByVal Visible As Boolean)
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Dim oLine As Entity = acTrans.GetObject(oEntity.ObjectId, OpenMode.ForRead)
            Dim oXml As XElement = If(ReadXml(acTrans, oLine), New XElement("HyDraw"))
            Dim oText As MText = DisplayTextOf(acTrans, oLine, InternalName)
            If oText Is Nothing AndAlso Visible Then
                Dim sValue As String = {"ModelData", "DesignData", "InternalProperties"}.Select(Function(s) GetValue(oXml, s, InternalName)).FirstOrDefault(Function(v) v <> String.Empty)
                Dim iLines As Integer = If(oXml.Element("DisplayProperties")?.Elements("Property").Count(Function(p) CStr(p.Attribute("Visible")) = "1"), 0)
                Dim oSettings As HyDrawCAD2022_Utility.Settings = HyDrawCAD2022_Utility.CUtility.ReadData(acDocument)
                Dim oAt As Point3d = If(TypeOf oLine Is Polyline, CType(oLine, Polyline).GetPoint3dAt(0), oLine.GeometricExtents.MinPoint)
                oText = New MText With {.Location = New Point3d(oAt.X, oAt.Y - (iLines + 1) * oSettings.DisplayTextSize * 1.5, 0), .TextHeight = oSettings.DisplayTextSize, .Contents = If(sValue, String.Empty)}
                Dim oSpace As BlockTableRecord = acTrans.GetObject(oLine.OwnerId, OpenMode.ForWrite)
                oSpace.AppendEntity(oText)
                acTrans.AddNewlyCreatedDBObject(oText, True)
                RegisterApp(acTrans, acDocument.Database, ConTextAppName)
                oText.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, ConTextAppName), New TypedValue(DxfCode.ExtendedDataAsciiString, oLine.Handle.Value.ToString()),
                                               New TypedValue(DxfCode.ExtendedDataAsciiString, InternalName))
            ElseIf oText IsNot Nothing Then
                oText.UpgradeOpen()
            End If
            If oText IsNot Nothing Then oText.Visible = Visible
            If oXml.Element("DisplayProperties") Is Nothing Then oXml.Add(New XElement("DisplayProperties"))
            Dim oNode As XElement = oXml.Element("DisplayProperties").Elements("Property").FirstOrDefault(Function(p) String.Equals(CStr(p.Attribute("InternalName")), InternalName, StringComparison.OrdinalIgnoreCase))
            If oNode Is Nothing Then
                oNode = New XElement("Property", New XAttribute("InternalName", InternalName), New XAttribute("DisplayName", InternalName))
                oXml.Element("DisplayProperties").Add(oNode)
            End If
            oNode.SetAttributeValue("Visible", If(Visible, "1", "0"))
            WriteXml(acTrans, oLine, oXml)
            acTrans.Commit()
        End Using
    End Sub

    Public Sub ShowHideDisplayText(ByVal oEntity As Entity, ByVal oProperty As PropertySpec, ByVal Visible As Boolean)
        ShowHideDisplayText(oEntity, oProperty.InternalName, Visible)
    End Sub

    Public Sub ShowHideDisplayText(ByVal oEntity As Entity, ByVal oProperty As DisplayPropertySpec, ByVal Visible As Boolean)
        ShowHideDisplayText(oEntity, oProperty.InternalName, Visible)
    End Sub

    ''' <summary>
    ''' Writes the value to the line's text of the property, when it has one.
    ''' </summary>
    Public Sub UpdateDisplayText(ByVal oEntity As Entity, ByVal InternalName As String, ByVal Value As String)
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Dim oText As MText = DisplayTextOf(acTrans, acTrans.GetObject(oEntity.ObjectId, OpenMode.ForRead), InternalName)
            If oText IsNot Nothing Then
                oText.UpgradeOpen()
                oText.Contents = If(Value, String.Empty)
            End If
            acTrans.Commit()
        End Using
    End Sub

    Public Sub UpdateDisplayPropertyValue(ByVal oConnection As HyDrawSystem.Connection, ByVal LineID As ObjectId, ByVal oProperty As PropertySpec)
        UpdateDisplayText(LineID.GetObject(OpenMode.ForRead), oProperty.InternalName, oProperty.Value)
    End Sub

    Private Function DisplayTextOf(ByVal acTrans As Transaction, ByVal oLine As Entity, ByVal InternalName As String) As MText
        Dim sHandle As String = oLine.Handle.Value.ToString()
        For Each oID As ObjectId In CType(acTrans.GetObject(oLine.OwnerId, OpenMode.ForRead), BlockTableRecord)
            If oID.IsErased Then Continue For
            Dim oText As MText = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), MText)
            Dim oData As ResultBuffer = oText?.GetXDataForApplication(ConTextAppName)
            If oData Is Nothing Then Continue For
            Dim aValues As TypedValue() = oData.AsArray()
            If aValues.Length > 2 AndAlso CStr(aValues(1).Value) = sHandle AndAlso String.Equals(CStr(aValues(2).Value), InternalName, StringComparison.OrdinalIgnoreCase) Then Return oText
        Next
        Return Nothing
    End Function

#End Region

End Class
