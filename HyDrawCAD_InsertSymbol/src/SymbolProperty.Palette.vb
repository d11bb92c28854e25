Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2022_Utility
Imports HyDrawSystem

''' <summary>
''' What the property palette reads and writes of a symbol besides its item IDs: single properties
''' of its sections, its display texts, balloons, accessories, linked files and design note, and the
''' system accessories of the drawing. Stored in the symbol's property XML (SymbolData) as the
''' sections DisplayProperties (&lt;Property InternalName DisplayName Visible="1|0"/&gt;) and
''' LinkedData (&lt;LinkedData ModelCode=".."&gt;&lt;Document|Geometry FileName Description
''' FolderPath/&gt;&lt;/LinkedData&gt;) and the element DesignNote. A display text is a DBText beside
''' the symbol marked HyDrawDispText with the symbol's decimal handle and the property's internal
''' name. A name "AccessoryID&lt;n&gt;" (an accessory's NameID) stands for that accessory's item ID
''' label: the symbol's attribute ACCESSORYID&lt;position + 1&gt;, or the envelope's display text of
''' that name.
''' </summary>
Partial Public Class SymbolProperty

    Private Const DispTextAppName As String = "HyDrawDispText"

#Region "Reading"

    ''' <summary>
    ''' The palette's part of ReadData: balloon type, line kind, application, display properties,
    ''' linked files and design note.
    ''' </summary>
    Private Sub ReadPaletteData(ByVal acTrans As Transaction, ByVal oEntity As DBObject, ByVal oXml As XElement, ByVal oItem As ComponentBase)
        oItem.Application = GetValue(oXml, "InternalProperties", "Application")
        oItem.Symbol.PhysicalConnection = oItem.InternalProperties.Item("ConnectionType")
        oItem.Symbol.SymbolType = oItem.InternalProperties.Item("Connection")
        If TypeOf oEntity Is BlockReference OrElse IsEnvelope(CType(oEntity, Entity)) Then
            Dim aNames As String() = [Enum].GetNames(GetType(Settings.EnumBalloonType))
            oItem.Symbol.BalloonType = New PropertySpec With {.InternalName = "BalloonType", .Name = "Balloon Type", .ShowList = True, .SelectionList = aNames,
                                                              .Value = GetBalloonType(oEntity.ObjectId, False, False).ToString()}
        End If
        oItem.Symbol.DisplayProperties.Clear()
        For Each oNode As XElement In If(oXml.Element("DisplayProperties")?.Elements("Property"), Enumerable.Empty(Of XElement)())
            oItem.Symbol.DisplayProperties.Add(New DisplayPropertySpec With {.InternalName = CStr(oNode.Attribute("InternalName")),
                .DispalyName = If(CStr(oNode.Attribute("DisplayName")), String.Empty), .Visible = If(CStr(oNode.Attribute("Visible")) = "1", 1, 0)})
        Next
        oItem.LinkedData = LinkedDataOf(oXml)
        oItem.DesignData.DesignNote = If(CStr(oXml.Element("DesignNote")), String.Empty)
    End Sub

    Public Function ReadAccessory(ByVal oEntity As Entity) As Accessories
        Dim oAccessories As New Accessories
        WithEntity(oEntity.ObjectId, Function(t, e) RunStep(Sub() ReadAccessories(ReadXml(t, e)?.Element("Accessories"), oAccessories)))
        Return oAccessories
    End Function

    ''' <summary>
    ''' One section of the symbol (ModelData, DesignData, InternalProperties); its properties that
    ''' have a display property are Displayable.
    ''' </summary>
    Public Function ReadSymbolProperties(ByVal oEntity As Entity, ByVal SectionName As String) As Properties
        Dim oProperties As Properties = If(SectionName = "DesignData", New DesignData, If(SectionName = "ModelData", CType(New ModelData, Properties), New InternalProperties))
        WithEntity(oEntity.ObjectId,
            Function(t, e)
                Dim oXml As XElement = ReadXml(t, e)
                If oXml Is Nothing Then Return False
                ReadSection(oXml.Element(SectionName), oProperties)
                Dim oShown As List(Of String) = If(oXml.Element("DisplayProperties")?.Elements("Property").Select(Function(p) CStr(p.Attribute("InternalName"))).ToList(), New List(Of String))
                For Each oSpec As PropertySpec In oProperties
                    oSpec.Displayable = oShown.Contains(oSpec.InternalName, StringComparer.OrdinalIgnoreCase)
                Next
                Return True
            End Function)
        Return oProperties
    End Function

    Public Function GetPropertyValueFromInternalName(ByVal oEntity As Entity, ByVal InternalName As String, ByVal SectionName As String) As String
        Return WithEntity(oEntity.ObjectId, Function(t, e) GetValue(ReadXml(t, e), SectionName, InternalName))
    End Function

    Public Function IsPropertyExistFromInternalName(ByVal oEntity As Entity, ByVal InternalName As String, ByVal SectionName As String) As Boolean
        Return WithEntity(oEntity.ObjectId, Function(t, e) If(ReadXml(t, e)?.Element(SectionName)?.Elements("Property").Any(Function(p) String.Equals(CStr(p.Attribute("InternalName")), InternalName, StringComparison.OrdinalIgnoreCase)), False))
    End Function

    ''' <summary>
    ''' The group of the symbol's component type (e.g. MotorPumpAdapter, Pump, Motor): its internal
    ''' property ComponentTypeGroup, else its ComponentType.
    ''' </summary>
    Public Function GetComponentTypeGroup(ByVal oEntity As Entity) As String
        Dim sGroup As String = GetInternal(oEntity.ObjectId, "ComponentTypeGroup")
        Return If(sGroup <> String.Empty, sGroup, GetInternal(oEntity.ObjectId, "ComponentType"))
    End Function

    ''' <summary>
    ''' The data database's ID of the symbol's application (internal property ApplicationID), or 0.
    ''' </summary>
    Public Function GetApplicationTypeID(ByVal oEntity As Entity) As Integer
        Dim iID As Integer
        Integer.TryParse(GetInternal(oEntity.ObjectId, "ApplicationID"), iID)
        Return iID
    End Function

    Public Function GetAssemblyID(ByVal oEntity As Entity) As String
        Return GetAssemblyID(oEntity.ObjectId)
    End Function

    ''' <summary>
    ''' True unless the symbol's internal property IncludedinPartsList says False.
    ''' </summary>
    Public Function IsIncludedinPartList(ByVal oEntity As Entity) As Boolean
        Dim sValue As String = GetInternal(oEntity.ObjectId, "IncludedinPartsList")
        Return Not (String.Equals(sValue, "False", StringComparison.OrdinalIgnoreCase) OrElse sValue = "0")
    End Function

    ''' <summary>
    ''' Whether the symbol shows its accessories' item IDs (its display property AccessoryID; shown
    ''' when it has none).
    ''' </summary>
    Public Function IsAccessoryIDVisible(ByVal SymbolID As ObjectId) As Boolean
        Return WithEntity(SymbolID,
            Function(t, e)
                Dim oNode As XElement = DisplayNode(ReadXml(t, e), "AccessoryID")
                Return oNode Is Nothing OrElse CStr(oNode.Attribute("Visible")) = "1"
            End Function)
    End Function

    ''' <summary>
    ''' In reference editing, the symbol itself is the one edited in place, so its data is read
    ''' from it.
    ''' </summary>
    Public Function ReadChildDataUsingParentOrigin(ByVal oEntity As Entity, ByVal oDocument As Document) As Entity
        Return oEntity
    End Function

#End Region
#Region "Writing properties"

    Public Sub UpadateModelPropertyValue(ByVal oEntity As Entity, ByVal oProperty As PropertySpec)
        SetProperty(oEntity.ObjectId, "ModelData", oProperty)
    End Sub

    Public Sub UpadateDesignPropertyValue(ByVal oEntity As Entity, ByVal oProperty As PropertySpec)
        SetProperty(oEntity.ObjectId, "DesignData", oProperty)
    End Sub

    Public Sub UpadateInternalPropertyValue(ByVal oEntity As Entity, ByVal oProperty As PropertySpec)
        SetProperty(oEntity.ObjectId, "InternalProperties", oProperty)
    End Sub

    Public Sub UpadateAssemblyID(ByVal oEntity As Entity, ByVal AssemblyID As String, ByVal oProperty As PropertySpec)
        WithEntity(oEntity.ObjectId, Function(t, e) RunStep(Sub() UpdateXml(t, e, Sub(x) SetValue(x, "InternalProperties", "AssemblyID", AssemblyID))))
    End Sub

    Public Sub UpadateEnvelopeAssemblyID(ByVal oEntity As Entity, ByVal AssemblyID As String, ByVal oProperty As PropertySpec)
        UpadateAssemblyID(oEntity, AssemblyID, oProperty)
    End Sub

    ''' <summary>
    ''' Replaces a whole section of the symbol.
    ''' </summary>
    Public Sub SaveSymbolProperties(ByVal oEntity As Entity, ByVal oProperties As Properties, ByVal SectionName As String)
        WithEntity(oEntity.ObjectId, Function(t, e) RunStep(Sub() UpdateXml(t, e,
            Sub(x)
                x.Element(SectionName)?.Remove()
                x.Add(WriteSection(SectionName, oProperties))
            End Sub)))
    End Sub

    Public Sub SaveDesignNote(ByVal SymbolID As ObjectId, ByVal Note As String)
        WithEntity(SymbolID, Function(t, e) RunStep(Sub() UpdateXml(t, e, Sub(x) x.SetElementValue("DesignNote", Note))))
    End Sub

    ''' <summary>
    ''' Sets a property of a section, adding it (with its name, order and type) when missing.
    ''' </summary>
    Private Sub SetProperty(ByVal SymbolID As ObjectId, ByVal SectionName As String, ByVal oProperty As PropertySpec)
        WithEntity(SymbolID, Function(t, e) RunStep(Sub() UpdateXml(t, e,
            Sub(x)
                SetValue(x, SectionName, oProperty.InternalName, oProperty.Value)
                Dim oNode As XElement = x.Element(SectionName).Elements("Property").First(Function(p) String.Equals(CStr(p.Attribute("InternalName")), oProperty.InternalName, StringComparison.OrdinalIgnoreCase))
                If oProperty.Name <> String.Empty Then oNode.SetAttributeValue("DisplayName", oProperty.Name)
                If oNode.Attribute("SortKey") Is Nothing Then oNode.SetAttributeValue("SortKey", oProperty.SortKey)
                If oNode.Attribute("DataType") Is Nothing Then oNode.SetAttributeValue("DataType", CInt(oProperty.Datatype))
            End Sub)))
    End Sub

#End Region
#Region "Accessories"

    Public Sub SaveAccessoryItemID(ByVal oEntity As Entity, ByVal NameID As String, ByVal ItemID As String)
        SetAccessoryItemID(oEntity.ObjectId, NameID, ItemID)
    End Sub

    Public Sub SaveEnvelopeAccessoryItemID(ByVal oEntity As Entity, ByVal NameID As String, ByVal ItemID As String)
        SetAccessoryItemID(oEntity.ObjectId, NameID, ItemID)
    End Sub

    ''' <summary>
    ''' Sets a model property of the symbol's accessory of that NameID.
    ''' </summary>
    Public Sub SaveAccessoryProperty(ByVal oEntity As Entity, ByVal NameID As String, ByVal oProperty As PropertySpec)
        WithEntity(oEntity.ObjectId, Function(t, e) RunStep(Sub() UpdateXml(t, e, Sub(x) SetAccessoryValue(x, NameID, oProperty))))
    End Sub

    Public Sub SaveEnvelopeAccessoryProperty(ByVal oEntity As Entity, ByVal NameID As String, ByVal oProperty As PropertySpec)
        SaveAccessoryProperty(oEntity, NameID, oProperty)
    End Sub

    ''' <summary>
    ''' Stores the drawing's system accessories (read by ReadSystemAccessory).
    ''' </summary>
    Public Sub SaveSystemAccessory(ByVal oAccessories As Accessories)
        WithEntity(acDocument.Database.NamedObjectsDictionaryId, Function(t, e) RunStep(Sub() UpdateXml(t, e,
            Sub(x)
                x.Element("Accessories")?.Remove()
                x.Add(WriteAccessories(oAccessories))
            End Sub)))
    End Sub

    ''' <summary>
    ''' Stores one edit of a system accessory: its item ID (ItemID) or a model property.
    ''' </summary>
    Public Sub SaveSystemAccessory(ByVal NameID As String, ByVal oProperty As PropertySpec)
        WithEntity(acDocument.Database.NamedObjectsDictionaryId, Function(t, e) RunStep(Sub() UpdateXml(t, e, Sub(x) SetAccessoryValue(x, NameID, oProperty))))
    End Sub

    Private Shared Sub SetAccessoryValue(ByVal oXml As XElement, ByVal NameID As String, ByVal oProperty As PropertySpec)
        Dim oNode As XElement = oXml.Element("Accessories")?.Elements("Accessory").FirstOrDefault(Function(a) String.Equals(CStr(a.Attribute("NameID")), NameID, StringComparison.OrdinalIgnoreCase))
        If oNode Is Nothing Then Return
        If oProperty.InternalName = "ItemID" Then
            oNode.SetAttributeValue("ItemID", oProperty.Value)
            Return
        End If
        Dim oProp As XElement = oNode.Elements("Property").FirstOrDefault(Function(p) String.Equals(CStr(p.Attribute("InternalName")), oProperty.InternalName, StringComparison.OrdinalIgnoreCase))
        If oProp Is Nothing Then
            Dim oOne As New ModelData
            oOne.AddProperty(oProperty)
            oNode.Add(WriteSection("S", oOne).Elements())
        Else
            oProp.SetAttributeValue("Value", oProperty.Value)
        End If
    End Sub

    ''' <summary>
    ''' Removes the labels and balloons of accessories the symbol no longer has (it has Count).
    ''' </summary>
    Public Sub DeleteUnusedAccessoryIDAndBalloon(ByVal SymbolID As ObjectId, ByVal Count As Integer)
        Dim oNames As New HashSet(Of String)(ReadAccessory(CType(SymbolID.GetObject(OpenMode.ForRead), Entity)).Cast(Of Accessory)().Select(Function(a) a.NameID))
        WithEntity(SymbolID,
            Function(t, e)
                Dim oBlock As BlockReference = TryCast(e, BlockReference)
                If oBlock IsNot Nothing Then
                    For Each oID As ObjectId In oBlock.AttributeCollection
                        Dim oLabel As AttributeReference = t.GetObject(oID, OpenMode.ForRead)
                        Dim oMatch As Match = Regex.Match(oLabel.Tag, "^ACCESSORYID(\d+)$", RegexOptions.IgnoreCase)
                        If oMatch.Success AndAlso CInt(oMatch.Groups(1).Value) > Count Then
                            oLabel.UpgradeOpen()
                            oLabel.Erase()
                        End If
                    Next
                Else
                    For i As Integer = Count + 1 To Count + 100
                        Dim oText As DBText = FindDisplayText(t, e, "ACCESSORYID" & i)
                        If oText Is Nothing Then Exit For
                        oText.UpgradeOpen()
                        oText.Erase()
                    Next
                End If
                Return True
            End Function)
        For Each oID As ObjectId In FindBalloons(SymbolID, Nothing)
            Dim sNameID As String = CStr(CType(oID.GetObject(OpenMode.ForRead), Entity).GetXDataForApplication(BalloonAppName).AsArray()(2).Value)
            If sNameID <> String.Empty AndAlso Not oNames.Contains(sNameID) Then EraseObject(oID)
        Next
    End Sub

    Public Sub DeleteUnusedEnvelopeAccessoryIDAndBalloon(ByVal SymbolID As ObjectId, ByVal Count As Integer, ByVal Prefix As String)
        DeleteUnusedAccessoryIDAndBalloon(SymbolID, Count)
    End Sub

#End Region
#Region "Linked files"

    ''' <summary>
    ''' Stores the documents and CAD files linked to the symbol.
    ''' </summary>
    Public Sub SavelinkedData(ByVal oEntity As Entity, ByVal oLinkedData As LinkedData)
        WithEntity(oEntity.ObjectId, Function(t, e) RunStep(Sub() UpdateXml(t, e,
            Sub(x)
                Dim sModelCode As String = CStr(x.Element("LinkedData")?.Attribute("ModelCode"))
                x.Element("LinkedData")?.Remove()
                Dim oNode As New XElement("LinkedData")
                If sModelCode IsNot Nothing Then oNode.SetAttributeValue("ModelCode", sModelCode)
                If oLinkedData IsNot Nothing Then
                    AddFiles(oNode, "Document", oLinkedData.LinkedDocuments)
                    AddFiles(oNode, "Geometry", oLinkedData.LinkedGeometries)
                End If
                x.Add(oNode)
            End Sub)))
    End Sub

    ''' <summary>
    ''' Links the symbol to a library model: its linked data becomes that model's (the model code,
    ''' no files yet).
    ''' </summary>
    Public Sub SavelinkedData(ByVal oEntity As Entity, ByVal ModelCode As String)
        WithEntity(oEntity.ObjectId, Function(t, e) RunStep(Sub() UpdateXml(t, e,
            Sub(x)
                x.Element("LinkedData")?.Remove()
                x.Add(New XElement("LinkedData", New XAttribute("ModelCode", If(ModelCode, String.Empty))))
            End Sub)))
    End Sub

    Public Function ReadLinkedData(ByVal oEntity As Entity) As LinkedData
        Return WithEntity(oEntity.ObjectId, Function(t, e) LinkedDataOf(ReadXml(t, e)))
    End Function

    Private Shared Sub AddFiles(ByVal oNode As XElement, ByVal sKind As String, ByVal oFiles As LinkedDocuments)
        If oFiles Is Nothing Then Return
        For Each oFile As LinkedDocument In oFiles
            oNode.Add(New XElement(sKind, New XAttribute("FileName", If(oFile.FileName, String.Empty)),
                New XAttribute("Description", If(oFile.Description, String.Empty)), New XAttribute("FolderPath", If(oFile.FolderPath, String.Empty))))
        Next
    End Sub

    Private Shared Function LinkedDataOf(ByVal oXml As XElement) As LinkedData
        Dim oLinkedData As New LinkedData
        Dim oNode As XElement = oXml?.Element("LinkedData")
        If oNode Is Nothing Then Return oLinkedData
        For Each oFile As XElement In oNode.Elements()
            Dim oDocument As New LinkedDocument With {.FileName = CStr(oFile.Attribute("FileName")), .Description = CStr(oFile.Attribute("Description")), .FolderPath = CStr(oFile.Attribute("FolderPath"))}
            If oFile.Name = "Geometry" Then oLinkedData.LinkedGeometries.Add(oDocument) Else oLinkedData.LinkedDocuments.Add(oDocument)
        Next
        Return oLinkedData
    End Function

#End Region
#Region "Display texts"

    ''' <summary>
    ''' Whether the symbol has the display text of that internal name (or the accessory label of
    ''' that NameID).
    ''' </summary>
    Public Function DisplayTextExist(ByVal SymbolID As ObjectId, ByVal InternalName As String) As Boolean
        Return WithEntity(SymbolID, Function(t, e) LabelOf(t, e, InternalName) IsNot Nothing)
    End Function

    Public Function EnvelopeDisplayTextExist(ByVal SymbolID As ObjectId, ByVal InternalName As String) As Boolean
        Return DisplayTextExist(SymbolID, InternalName)
    End Function

    ''' <summary>
    ''' Shows or hides the display text (or accessory label) and records it in the symbol's display
    ''' properties.
    ''' </summary>
    Public Sub ShowHideDisplayText(ByVal SymbolID As ObjectId, ByVal InternalName As String, ByVal Visible As Boolean)
        WithEntity(SymbolID,
            Function(t, e)
                Dim oLabel As DBText = LabelOf(t, e, InternalName)
                If oLabel IsNot Nothing Then
                    oLabel.UpgradeOpen()
                    If TypeOf oLabel Is AttributeReference Then CType(oLabel, AttributeReference).Invisible = Not Visible Else oLabel.Visible = Visible
                End If
                If AccessoryIndex(t, e, InternalName) < 0 Then UpdateXml(t, e, Sub(x) SetDisplayNode(x, InternalName, String.Empty, Visible))
                Return True
            End Function)
    End Sub

    Public Sub ShowHideEnvelopeDisplayText(ByVal SymbolID As ObjectId, ByVal InternalName As String, ByVal Visible As Boolean)
        ShowHideDisplayText(SymbolID, InternalName, Visible)
    End Sub

    ''' <summary>
    ''' Shows or hides the envelope's text of the property, making it (with the property's value)
    ''' when it is to be shown and has none.
    ''' </summary>
    Public Sub ShowHideEnvelopeDisplayText(ByVal oEntity As Entity, ByVal oProperty As PropertySpec, ByVal Visible As Boolean)
        If Visible AndAlso Not DisplayTextExist(oEntity.ObjectId, oProperty.InternalName) Then
            AddTextOf(oEntity.ObjectId, oProperty.InternalName, oProperty.Name, oProperty.Value, CUtility.ReadData(acDocument).DisplayTextSize, 0.25, True)
        End If
        ShowHideDisplayText(oEntity.ObjectId, oProperty.InternalName, Visible)
    End Sub

    Public Sub ShowHideEnvelopeDisplayText(ByVal oEntity As Entity, ByVal oProperty As DisplayPropertySpec, ByVal Visible As Boolean)
        ShowHideEnvelopeDisplayTextNew(oEntity, oProperty, Visible, oProperty.InternalName)
    End Sub

    Public Sub ShowHideEnvelopeDisplayTextNew(ByVal oEntity As Entity, ByVal oProperty As DisplayPropertySpec, ByVal Visible As Boolean, ByVal InternalName As String)
        If Visible AndAlso Not DisplayTextExist(oEntity.ObjectId, InternalName) Then
            AddTextOf(oEntity.ObjectId, InternalName, oProperty.DispalyName, PropertyValue(oEntity.ObjectId, InternalName), CUtility.ReadData(acDocument).DisplayTextSize, 0.25, True)
        End If
        ShowHideDisplayText(oEntity.ObjectId, InternalName, Visible)
    End Sub

    ''' <summary>
    ''' Shows an accessory's item ID in the label of that NameID (when the symbol has it).
    ''' </summary>
    Public Sub UpdateAccessoryItemID(ByVal SymbolID As ObjectId, ByVal NameID As String, ByVal ItemID As String)
        SetLabelText(SymbolID, NameID, ItemID)
    End Sub

    Public Sub UpdateEnvelopeDisplayTextNew(ByVal SymbolID As ObjectId, ByVal InternalName As String, ByVal Value As String)
        SetLabelText(SymbolID, InternalName, Value)
    End Sub

    ''' <summary>
    ''' Shows the item ID (with its assembly prefix) in the envelope's item ID text.
    ''' </summary>
    Public Sub ChangeEnvelopeItemID(ByVal SymbolID As ObjectId, ByVal ItemID As String)
        SetLabelText(SymbolID, "ItemID", ItemID)
    End Sub

    ''' <summary>
    ''' Adds the envelope's label of its accessory at that position (or writes an existing one).
    ''' </summary>
    Public Sub AddEnvelopeAcessoryItemID(ByVal SymbolID As ObjectId, ByVal Index As Integer, ByVal ItemID As String, ByVal TextSize As Double, ByVal Visible As Boolean)
        AddTextOf(SymbolID, "ACCESSORYID" & (Index + 1), String.Empty, ItemID, TextSize, 0.25, Visible)
    End Sub

    Public Function IsEnvelopePropertyVisible(ByVal oEntity As Entity, ByVal InternalName As String) As Boolean
        Return WithEntity(oEntity.ObjectId,
            Function(t, e)
                Dim oLabel As DBText = LabelOf(t, e, InternalName)
                Return oLabel IsNot Nothing AndAlso oLabel.Visible
            End Function)
    End Function

    ''' <summary>
    ''' Adds the text of a property beside the symbol (an accessory's NameID: its label), showing
    ''' Value, and records it as a display property.
    ''' </summary>
    Public Sub AddOtherDisplayPropertyText(ByVal SymbolID As ObjectId, ByVal DisplayName As String, ByVal InternalName As String, ByVal Value As String, ByVal TextSize As Double, ByVal Visible As Boolean, ByVal Offset As Double)
        AddTextOf(SymbolID, InternalName, DisplayName, Value, TextSize, Offset, Visible)
    End Sub

    ''' <summary>
    ''' Adds the text of a property of the symbol, showing its value (Text when the symbol has no
    ''' such property), Offset to the right of the symbol.
    ''' </summary>
    Public Sub AddDisplayProperties(ByVal SymbolID As ObjectId, ByVal InternalName As String, ByVal ApplicationID As Integer, ByVal ComponentType As String, ByVal TextSize As Double,
                                    ByVal Offset As Double, ByVal Visible As Boolean, ByVal Text As String, ByVal IsChild As Boolean, ByVal IsEnvelope As Boolean, ByVal IsSubSystem As Boolean)
        Dim sValue As String = PropertyValue(SymbolID, InternalName)
        AddTextOf(SymbolID, InternalName, String.Empty, If(sValue <> String.Empty, sValue, Text), TextSize, Offset / Math.Max(TextSize, 0.0001), Visible)
    End Sub

    Public Sub AddDisplayProperty(ByVal oEntity As Entity, ByVal Value As String, ByVal InternalName As String, ByVal Visible As Boolean)
        AddTextOf(oEntity.ObjectId, InternalName, String.Empty, Value, CUtility.ReadData(acDocument).DisplayTextSize, 0.25, Visible)
    End Sub

    ''' <summary>
    ''' Writes Value to the symbol's display text of that internal name; False when it has none.
    ''' </summary>
    Public Function UpdateEntityDisplayText(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal DisplayName As String, ByVal InternalName As String, ByVal Value As String) As Boolean
        If Not DisplayTextExist(oEntity.ObjectId, InternalName) Then Return False
        SetLabelText(oEntity.ObjectId, InternalName, Value)
        Return True
    End Function

    ''' <summary>
    ''' Shows the item's current value of that property in its display text.
    ''' </summary>
    Public Sub UpdateDisplayPropertyValue(ByVal oItem As ComponentBase, ByVal SymbolID As ObjectId, ByVal InternalName As String)
        SetLabelText(SymbolID, InternalName, ItemValue(oItem, InternalName))
    End Sub

    Public Sub UpdateAllDisplayPropertyValue(ByVal oItem As ComponentBase, ByVal SymbolID As ObjectId)
        Dim oNames As List(Of String) = WithEntity(SymbolID, Function(t, e) If(ReadXml(t, e)?.Element("DisplayProperties")?.Elements("Property").Select(Function(p) CStr(p.Attribute("InternalName"))).ToList(), New List(Of String)))
        For Each sName As String In oNames
            Dim sValue As String = ItemValue(oItem, sName)
            If sValue IsNot Nothing Then SetLabelText(SymbolID, sName, sValue)
        Next
    End Sub

    Public Sub UpdateEnvelopeDisplayPropertyValue(ByVal oItem As ComponentBase, ByVal SymbolID As ObjectId, ByVal oProperty As PropertySpec)
        SetLabelText(SymbolID, oProperty.InternalName, oProperty.Value)
    End Sub

    ''' <summary>
    ''' The item's value of a property (model, design or internal), or Nothing when it has none.
    ''' </summary>
    Private Shared Function ItemValue(ByVal oItem As ComponentBase, ByVal InternalName As String) As String
        For Each oSection As Properties In New Properties() {oItem.ModelData, oItem.DesignData, oItem.InternalProperties}
            Dim oSpec As PropertySpec = oSection.Item(InternalName)
            If oSpec IsNot Nothing Then Return oSpec.Value
        Next
        If String.Equals(InternalName, "ItemID", StringComparison.OrdinalIgnoreCase) Then Return oItem.Symbol.ItemID.Value
        Return Nothing
    End Function

    ''' <summary>
    ''' The symbol's stored value of a property (model, design or internal), or "".
    ''' </summary>
    Private Function PropertyValue(ByVal SymbolID As ObjectId, ByVal InternalName As String) As String
        Return WithEntity(SymbolID,
            Function(t, e)
                Dim oXml As XElement = ReadXml(t, e)
                For Each sSection As String In {"ModelData", "DesignData", "InternalProperties"}
                    Dim sValue As String = GetValue(oXml, sSection, InternalName)
                    If sValue <> String.Empty Then Return sValue
                Next
                Return String.Empty
            End Function)
    End Function

    ''' <summary>
    ''' Makes (or writes) the label of that name: an accessory's attribute on a symbol, else a
    ''' display text Offset text heights to the right of the symbol, one line below the last.
    ''' </summary>
    Private Sub AddTextOf(ByVal SymbolID As ObjectId, ByVal InternalName As String, ByVal DisplayName As String, ByVal Value As String, ByVal TextSize As Double, ByVal Offset As Double, ByVal Visible As Boolean)
        Dim iIndex As Integer = WithEntity(SymbolID, Function(t, e) If(TypeOf e Is BlockReference, AccessoryIndex(t, e, InternalName), -1))
        If iIndex >= 0 Then
            AddAccessoryItemIDText(SymbolID, iIndex, Value, TextSize, Visible)
            Return
        End If
        WithEntity(SymbolID,
            Function(t, e)
                Dim oText As DBText = LabelOf(t, e, InternalName)
                If oText Is Nothing Then
                    Dim oExtents As Extents3d = CType(e, Entity).GeometricExtents
                    Dim iLines As Integer = If(ReadXml(t, e)?.Element("DisplayProperties")?.Elements("Property").Count(), 0)
                    oText = New DBText With {.Position = New Point3d(oExtents.MaxPoint.X + Offset * TextSize, oExtents.MaxPoint.Y - (iLines + 1) * TextSize * 1.5, 0), .Height = TextSize}
                    Dim oSpace As BlockTableRecord = t.GetObject(CType(e, Entity).OwnerId, OpenMode.ForWrite)
                    oSpace.AppendEntity(oText)
                    t.AddNewlyCreatedDBObject(oText, True)
                    If IsEnvelope(CType(e, Entity)) Then
                        AddEnvXdataToDisplayText(acDocument, t, oText, e.Handle.Value.ToString())
                        AddEnvelopeDisplayTextHandle(CType(e, Entity), InternalName, oText.Handle.Value.ToString())
                    Else
                        RegisterApp(t, acDocument.Database, DispTextAppName)
                        oText.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, DispTextAppName),
                            New TypedValue(DxfCode.ExtendedDataAsciiString, e.Handle.Value.ToString()), New TypedValue(DxfCode.ExtendedDataAsciiString, InternalName))
                    End If
                Else
                    oText.UpgradeOpen()
                    oText.Height = TextSize
                End If
                oText.TextString = Value
                oText.Visible = Visible
                If Not Regex.IsMatch(InternalName, "^ACCESSORYID\d+$", RegexOptions.IgnoreCase) Then UpdateXml(t, e, Sub(x) SetDisplayNode(x, InternalName, DisplayName, Visible))
                Return True
            End Function)
    End Sub

    Private Sub SetLabelText(ByVal SymbolID As ObjectId, ByVal InternalName As String, ByVal Value As String)
        WithEntity(SymbolID,
            Function(t, e)
                Dim oLabel As DBText = LabelOf(t, e, InternalName)
                If oLabel IsNot Nothing Then
                    oLabel.UpgradeOpen()
                    oLabel.TextString = If(Value, String.Empty)
                End If
                Return True
            End Function)
    End Sub

    ''' <summary>
    ''' The symbol's label of that name: an accessory's (by NameID) attribute or envelope text, the
    ''' envelope's text of that internal name, or the symbol's display text; Nothing when missing.
    ''' </summary>
    Private Function LabelOf(ByVal acTrans As Transaction, ByVal oEntity As DBObject, ByVal InternalName As String) As DBText
        Dim iIndex As Integer = AccessoryIndex(acTrans, oEntity, InternalName)
        Dim sKey As String = If(iIndex >= 0, "ACCESSORYID" & (iIndex + 1), InternalName)
        If TypeOf oEntity Is BlockReference AndAlso iIndex >= 0 Then Return FindAttribute(acTrans, oEntity, sKey)
        If IsEnvelope(CType(oEntity, Entity)) Then Return FindDisplayText(acTrans, CType(oEntity, Entity), sKey)
        Dim sHandle As String = oEntity.Handle.Value.ToString()
        For Each oID As ObjectId In CType(acTrans.GetObject(CType(oEntity, Entity).OwnerId, OpenMode.ForRead), BlockTableRecord)
            If oID.IsErased Then Continue For
            Dim oText As DBText = TryCast(acTrans.GetObject(oID, OpenMode.ForRead), DBText)
            Dim oData As ResultBuffer = oText?.GetXDataForApplication(DispTextAppName)
            If oData Is Nothing Then Continue For
            Dim aValues As TypedValue() = oData.AsArray()
            If aValues.Length > 2 AndAlso CStr(aValues(1).Value) = sHandle AndAlso String.Equals(CStr(aValues(2).Value), InternalName, StringComparison.OrdinalIgnoreCase) Then Return oText
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The position (from 0) of the accessory a name "AccessoryID&lt;n&gt;" stands for: of the
    ''' accessory of that NameID, else n; -1 for any other name.
    ''' </summary>
    Private Function AccessoryIndex(ByVal acTrans As Transaction, ByVal oEntity As DBObject, ByVal InternalName As String) As Integer
        Dim oMatch As Match = Regex.Match(InternalName, "^AccessoryID(\d+)$")
        If Not oMatch.Success Then Return -1
        Dim oAccessories As New Accessories
        ReadAccessories(ReadXml(acTrans, oEntity)?.Element("Accessories"), oAccessories)
        Dim iIndex As Integer = oAccessories.Cast(Of Accessory)().ToList().FindIndex(Function(a) a.NameID = InternalName)
        Return If(iIndex >= 0, iIndex, CInt(oMatch.Groups(1).Value))
    End Function

    Private Shared Function DisplayNode(ByVal oXml As XElement, ByVal InternalName As String) As XElement
        Return oXml?.Element("DisplayProperties")?.Elements("Property").FirstOrDefault(Function(p) String.Equals(CStr(p.Attribute("InternalName")), InternalName, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Shared Sub SetDisplayNode(ByVal oXml As XElement, ByVal InternalName As String, ByVal DisplayName As String, ByVal Visible As Boolean)
        If oXml.Element("DisplayProperties") Is Nothing Then oXml.Add(New XElement("DisplayProperties"))
        Dim oNode As XElement = DisplayNode(oXml, InternalName)
        If oNode Is Nothing Then
            oNode = New XElement("Property", New XAttribute("InternalName", InternalName), New XAttribute("DisplayName", If(DisplayName <> String.Empty, DisplayName, InternalName)))
            oXml.Element("DisplayProperties").Add(oNode)
        End If
        oNode.SetAttributeValue("Visible", If(Visible, "1", "0"))
    End Sub

#End Region
#Region "Balloons"

    ''' <summary>
    ''' The type of the balloon drawn round the symbol's item ID; None when it has none.
    ''' </summary>
    Public Function GetBalloonType(ByVal SymbolID As ObjectId, ByVal IsEnvelope As Boolean, ByVal IsChild As Boolean) As Settings.EnumBalloonType
        Dim oBalloon As ObjectId = FindBalloons(SymbolID, String.Empty).FirstOrDefault()
        If oBalloon.IsNull Then Return Settings.EnumBalloonType.None
        Return CType(CInt(CType(oBalloon.GetObject(OpenMode.ForRead), Entity).GetXDataForApplication(BalloonAppName).AsArray()(3).Value), Settings.EnumBalloonType)
    End Function

    ''' <summary>
    ''' Draws the symbol's balloon again round its item ID: of the type it had, or the drawing's.
    ''' </summary>
    Public Sub DrawBalloon(ByVal SymbolID As ObjectId, ByVal IsChild As Boolean)
        Dim eType As Settings.EnumBalloonType = GetBalloonType(SymbolID, False, IsChild)
        If eType = Settings.EnumBalloonType.None Then eType = CUtility.ReadData(acDocument).BalloonType
        DrawBalloonOf(SymbolID, String.Empty, eType)
    End Sub

    Public Sub DrawBalloon(ByVal acTrans As Transaction, ByVal oSymbol As BlockReference, ByVal BalloonType As Settings.EnumBalloonType)
        DrawBalloonOf(oSymbol.ObjectId, String.Empty, BalloonType)
    End Sub

    ''' <summary>
    ''' Draws the accessory's balloon in the drawing's accessory balloon type.
    ''' </summary>
    Public Sub DrawAccssryBalloon(ByVal SymbolID As ObjectId, ByVal IsSymbol As Boolean, ByVal NameID As String, ByVal IsChild As Boolean)
        DrawBalloonOf(SymbolID, NameID, CUtility.ReadData(acDocument).AccessoryBalloonType)
    End Sub

    Public Sub DrawAccssryBalloon(ByVal SymbolID As ObjectId, ByVal NameID As String, ByVal BalloonType As Settings.EnumBalloonType)
        DrawBalloonOf(SymbolID, NameID, BalloonType)
    End Sub

    Public Sub DrawAccssryBalloon(ByVal SymbolID As ObjectId, ByVal NameID As String, ByVal IsChild As Boolean)
        DrawBalloonOf(SymbolID, NameID, CUtility.ReadData(acDocument).AccessoryBalloonType)
    End Sub

    Public Sub DrawAccssryBalloonForSubsystemChild(ByVal SymbolID As ObjectId, ByVal NameID As String)
        DrawBalloonOf(SymbolID, NameID, CUtility.ReadData(acDocument).AccessoryBalloonType)
    End Sub

    Public Sub DrawEnvelopeAccssryBalloon(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal NameID As String, ByVal BalloonType As Settings.EnumBalloonType)
        DrawBalloonOf(oEntity.ObjectId, NameID, BalloonType)
    End Sub

    Public Sub DeleteAccssryBalloon(ByVal SymbolID As ObjectId, ByVal NameID As String)
        For Each oID As ObjectId In FindBalloons(SymbolID, NameID)
            EraseObject(oID)
        Next
    End Sub

    Public Sub DeleteAllBalloons(ByVal acTrans As Transaction, ByVal oEntity As Entity)
        For Each oID As ObjectId In FindBalloons(oEntity.ObjectId, Nothing)
            EraseObject(oID)
        Next
    End Sub

    Private Sub EraseObject(ByVal oID As ObjectId)
        WithEntity(oID, Function(t, e) RunStep(Sub() e.UpgradeOpen()) AndAlso RunStep(Sub() e.Erase()))
    End Sub

#End Region

    ''' <summary>
    ''' Runs a step where WithEntity wants a result.
    ''' </summary>
    Private Shared Function RunStep(ByVal oStep As Action) As Boolean
        oStep()
        Return True
    End Function

End Class
