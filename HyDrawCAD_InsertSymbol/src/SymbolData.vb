Imports System.Text
Imports System.Xml.Linq
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawSystem

''' <summary>
''' How the program keeps its data on a drawing entity. The properties are XML kept as UTF-8
''' bytes in binary chunks (group code 1004, at most 127 bytes each) of the Xrecord "VESTHyDraw"
''' in the entity's extension dictionary:
''' &lt;HyDraw&gt;&lt;InternalProperties&gt;&lt;Property InternalName=".." DisplayName=".." Value=".."
''' SortKey=".." DataType=".."/&gt;...&lt;/InternalProperties&gt;&lt;ModelData&gt;..&lt;/ModelData&gt;
''' &lt;DesignData&gt;..&lt;/DesignData&gt;&lt;Accessories&gt;&lt;Accessory NameID=".." ItemID=".."
''' ComponentType=".." ComponentCode=".."&gt;(its model data)&lt;/Accessory&gt;&lt;/Accessories&gt;&lt;/HyDraw&gt;.
''' The entity's xdata of the registered application (VESTHyDraw for symbols and connections,
''' VESTHyDrawEnv for envelopes) marks it as the program's and holds, in the same chunks, the XML of
''' its display texts: &lt;DisplayText InternalName="decimal handle of the text" .../&gt;.
''' </summary>
Friend Module SymbolData

    Friend Const AppName As String = "VESTHyDraw"
    Friend Const EnvAppName As String = "VESTHyDrawEnv"

    ''' <summary>
    ''' The text of the binary chunks of a buffer, or "" when there are none.
    ''' </summary>
    Friend Function GetStrFromBuffer(ByVal oBuffer As ResultBuffer) As String
        If oBuffer Is Nothing Then Return String.Empty
        Dim oBytes As New List(Of Byte)
        For Each oValue As TypedValue In oBuffer
            If oValue.TypeCode = DxfCode.ExtendedDataBinaryChunk Then oBytes.AddRange(CType(oValue.Value, Byte()))
        Next
        Return Encoding.UTF8.GetString(oBytes.ToArray())
    End Function

    ''' <summary>
    ''' A buffer of the application name and the text in binary chunks.
    ''' </summary>
    Friend Function GetBufferFromString(ByVal sText As String, ByVal sAppName As String) As ResultBuffer
        Dim oBuffer As New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, sAppName))
        Dim oBytes As Byte() = Encoding.UTF8.GetBytes(sText)
        For iStart As Integer = 0 To oBytes.Length - 1 Step 127
            Dim oChunk(Math.Min(127, oBytes.Length - iStart) - 1) As Byte
            Array.Copy(oBytes, iStart, oChunk, 0, oChunk.Length)
            oBuffer.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, oChunk))
        Next
        Return oBuffer
    End Function

    ''' <summary>
    ''' The property XML of the entity, or Nothing when it has none.
    ''' </summary>
    Friend Function ReadXml(ByVal acTrans As Transaction, ByVal oObject As DBObject) As XElement
        If oObject.ExtensionDictionary.IsNull Then Return Nothing
        Dim oDict As DBDictionary = acTrans.GetObject(oObject.ExtensionDictionary, OpenMode.ForRead)
        If Not oDict.Contains(AppName) Then Return Nothing
        Dim oRecord As Xrecord = acTrans.GetObject(oDict.GetAt(AppName), OpenMode.ForRead)
        Dim sXml As String = GetStrFromBuffer(oRecord.Data)
        If sXml = String.Empty Then Return Nothing
        Return XElement.Parse(sXml)
    End Function

    ''' <summary>
    ''' Stores the property XML of the entity, making its dictionary and Xrecord when missing.
    ''' </summary>
    Friend Sub WriteXml(ByVal acTrans As Transaction, ByVal oObject As DBObject, ByVal oXml As XElement)
        Dim oBuffer As ResultBuffer = GetBufferFromString(oXml.ToString(SaveOptions.DisableFormatting), AppName)
        If oObject.ExtensionDictionary.IsNull Then
            If Not oObject.IsWriteEnabled Then oObject.UpgradeOpen()
            oObject.CreateExtensionDictionary()
        End If
        Dim oDict As DBDictionary = acTrans.GetObject(oObject.ExtensionDictionary, OpenMode.ForWrite)
        If oDict.Contains(AppName) Then
            Dim oRecord As Xrecord = acTrans.GetObject(oDict.GetAt(AppName), OpenMode.ForWrite)
            oRecord.Data = oBuffer
        Else
            Dim oRecord As New Xrecord With {.Data = oBuffer}
            oDict.SetAt(AppName, oRecord)
            acTrans.AddNewlyCreatedDBObject(oRecord, True)
        End If
    End Sub

    ''' <summary>
    ''' The Property elements of a section (InternalProperties, ModelData, DesignData) read into a
    ''' property collection.
    ''' </summary>
    Friend Sub ReadSection(ByVal oSection As XElement, ByVal oProperties As Properties)
        If oSection Is Nothing Then Return
        For Each oNode As XElement In oSection.Elements("Property")
            Dim oProp As New PropertySpec With {
                .InternalName = CStr(oNode.Attribute("InternalName")),
                .Name = If(CStr(oNode.Attribute("DisplayName")), String.Empty),
                .Value = If(CStr(oNode.Attribute("Value")), String.Empty)}
            oProp.InitalValue = oProp.Value
            Dim iNumber As Integer
            If Integer.TryParse(CStr(oNode.Attribute("SortKey")), iNumber) Then oProp.SortKey = iNumber
            If Integer.TryParse(CStr(oNode.Attribute("DataType")), iNumber) Then oProp.Datatype = CType(iNumber, PropertySpec.EnumDataType)
            oProperties.AddProperty(oProp)
        Next
    End Sub

    ''' <summary>
    ''' A section element holding the properties.
    ''' </summary>
    Friend Function WriteSection(ByVal sName As String, ByVal oProperties As Properties) As XElement
        Dim oSection As New XElement(sName)
        For Each oProp As PropertySpec In oProperties
            oSection.Add(New XElement("Property",
                New XAttribute("InternalName", oProp.InternalName), New XAttribute("DisplayName", oProp.Name),
                New XAttribute("Value", If(oProp.Value, String.Empty)), New XAttribute("SortKey", oProp.SortKey),
                New XAttribute("DataType", CInt(oProp.Datatype))))
        Next
        Return oSection
    End Function

    ''' <summary>
    ''' The value of a property of a section, or "" when there is none.
    ''' </summary>
    Friend Function GetValue(ByVal oXml As XElement, ByVal sSection As String, ByVal sInternalName As String) As String
        If oXml Is Nothing OrElse oXml.Element(sSection) Is Nothing Then Return String.Empty
        Dim oNode As XElement = oXml.Element(sSection).Elements("Property").FirstOrDefault(Function(p) String.Equals(CStr(p.Attribute("InternalName")), sInternalName, StringComparison.OrdinalIgnoreCase))
        Return If(oNode Is Nothing, String.Empty, CStr(oNode.Attribute("Value")))
    End Function

    ''' <summary>
    ''' Sets the value of a property of a section, adding the section and the property when missing.
    ''' </summary>
    Friend Sub SetValue(ByVal oXml As XElement, ByVal sSection As String, ByVal sInternalName As String, ByVal sValue As String)
        If oXml.Element(sSection) Is Nothing Then oXml.Add(New XElement(sSection))
        Dim oNode As XElement = oXml.Element(sSection).Elements("Property").FirstOrDefault(Function(p) String.Equals(CStr(p.Attribute("InternalName")), sInternalName, StringComparison.OrdinalIgnoreCase))
        If oNode Is Nothing Then
            oNode = New XElement("Property", New XAttribute("InternalName", sInternalName), New XAttribute("DisplayName", sInternalName))
            oXml.Element(sSection).Add(oNode)
        End If
        oNode.SetAttributeValue("Value", sValue)
    End Sub

    ''' <summary>
    ''' The accessories of an Accessories element.
    ''' </summary>
    Friend Sub ReadAccessories(ByVal oSection As XElement, ByVal oAccessories As Accessories)
        If oSection Is Nothing Then Return
        For Each oNode As XElement In oSection.Elements("Accessory")
            Dim oAccessory As New Accessory With {
                .NameID = CStr(oNode.Attribute("NameID")),
                .ComponentType = If(CStr(oNode.Attribute("ComponentType")), String.Empty),
                .ComponentCode = If(CStr(oNode.Attribute("ComponentCode")), String.Empty),
                .Application = If(CStr(oNode.Attribute("Application")), String.Empty)}
            oAccessory.ItemID.Value = If(CStr(oNode.Attribute("ItemID")), String.Empty)
            ReadSection(oNode, oAccessory.ModelData)
            oAccessories.Add(oAccessory)
        Next
    End Sub

    ''' <summary>
    ''' An Accessories element holding the accessories.
    ''' </summary>
    Friend Function WriteAccessories(ByVal oAccessories As Accessories) As XElement
        Dim oSection As New XElement("Accessories")
        For Each oAccessory As Accessory In oAccessories
            Dim oNode As XElement = WriteSection("Accessory", oAccessory.ModelData)
            oNode.Add(New XAttribute("NameID", oAccessory.NameID), New XAttribute("ItemID", If(oAccessory.ItemID.Value, String.Empty)),
                      New XAttribute("ComponentType", oAccessory.ComponentType), New XAttribute("ComponentCode", oAccessory.ComponentCode),
                      New XAttribute("Application", If(oAccessory.Application, String.Empty)))
            oSection.Add(oNode)
        Next
        Return oSection
    End Function

    ''' <summary>
    ''' The XML of the entity's xdata of that application, or Nothing.
    ''' </summary>
    Friend Function ReadXDataXml(ByVal oEntity As DBObject, ByVal sAppName As String) As XElement
        Dim sXml As String = GetStrFromBuffer(oEntity.GetXDataForApplication(sAppName))
        If sXml = String.Empty Then Return Nothing
        Return XElement.Parse(sXml)
    End Function

    ''' <summary>
    ''' Registers the application in the drawing when it is not yet.
    ''' </summary>
    Friend Sub RegisterApp(ByVal acTrans As Transaction, ByVal oDatabase As Database, ByVal sAppName As String)
        Dim oTable As RegAppTable = acTrans.GetObject(oDatabase.RegAppTableId, OpenMode.ForRead)
        If oTable.Has(sAppName) Then Return
        oTable.UpgradeOpen()
        Dim oRecord As New RegAppTableRecord With {.Name = sAppName}
        oTable.Add(oRecord)
        acTrans.AddNewlyCreatedDBObject(oRecord, True)
    End Sub

    ''' <summary>
    ''' Stores XML in the entity's xdata of that application.
    ''' </summary>
    Friend Sub WriteXDataXml(ByVal acTrans As Transaction, ByVal oEntity As DBObject, ByVal sAppName As String, ByVal oXml As XElement)
        RegisterApp(acTrans, oEntity.ObjectId.Database, sAppName)
        If Not oEntity.IsWriteEnabled Then oEntity.UpgradeOpen()
        oEntity.XData = GetBufferFromString(oXml.ToString(SaveOptions.DisableFormatting), sAppName)
    End Sub

End Module
