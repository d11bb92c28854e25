Imports System.ComponentModel

''' <summary>
''' How the palette's grids (HyDrawPropertyGrid, Editproperties) show the model: a view gives a
''' PropertyGrid the rows of an object, each row a property of the model; a row of a nested object
''' (an item of the system, an accessory, a linked file) holds the object itself as its value and
''' opens to its own rows. An edit sets the property's value and then tells the item's system
''' (HyDSystem), whose event the palette writes to the drawing.
''' </summary>
Friend MustInherit Class GridView : Implements ICustomTypeDescriptor

    Friend MustOverride Function Rows() As List(Of PropertyDescriptor)

    Public Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return New PropertyDescriptorCollection(Rows().ToArray())
    End Function

    Public Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return GetProperties()
    End Function

    Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function

    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        Return AttributeCollection.Empty
    End Function

    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        Return Nothing
    End Function

    Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return Nothing
    End Function

    Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
        Return New TypeConverter()
    End Function

    Public Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
        Return Nothing
    End Function

    Public Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
        Return Nothing
    End Function

    Public Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
        Return Nothing
    End Function

    Public Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return EventDescriptorCollection.Empty
    End Function

    Public Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return EventDescriptorCollection.Empty
    End Function

    ''' <summary>
    ''' The rows of a property collection (a section of an item or an accessory's model data);
    ''' without oChanged they are read-only.
    ''' </summary>
    Friend Shared Function SectionRows(ByVal sKey As String, ByVal sCategory As String, ByVal oProperties As Properties, ByVal oChanged As Action(Of PropertySpec, String)) As List(Of PropertyDescriptor)
        Dim oRows As New List(Of PropertyDescriptor)
        If oProperties Is Nothing Then Return oRows
        For Each oSpec As PropertySpec In oProperties.Cast(Of PropertySpec)().OrderBy(Function(p) p.SortKey)
            If oSpec.Visible Then oRows.Add(New SpecDescriptor(sKey & "." & oSpec.InternalName, sCategory, oSpec, oChanged))
        Next
        Return oRows
    End Function

    ''' <summary>
    ''' The rows of an item: its identity, its model and design data and its display texts.
    ''' </summary>
    Friend Shared Function ItemRows(ByVal oItem As ComponentBase) As List(Of PropertyDescriptor)
        Dim oRows As New List(Of PropertyDescriptor)
        Dim oSymbol As Symbol = oItem.Symbol
        Dim Raise = Function(eKind As PropertyKind) New Action(Of PropertySpec, String)(Sub(p, sOld) If p.ValueChanged Is Nothing Then oItem.OwnerSystem?.OnObjectPropertyChanged(eKind, oItem, p, sOld))
        oRows.Add(New SpecDescriptor("General.ItemID", "General", oSymbol.ItemID, Raise(PropertyKind.ItemID)))
        oRows.Add(New SpecDescriptor("General.AssemblyID", "General", oSymbol.AssemblyID, Raise(PropertyKind.AssemblyID)))
        If oSymbol.BalloonType IsNot Nothing Then oRows.Add(New SpecDescriptor("General.BalloonType", "General", oSymbol.BalloonType, Raise(PropertyKind.BalloonType)))
        If oSymbol.PhysicalConnection IsNot Nothing Then oRows.Add(New SpecDescriptor("General.PhysicalConnection", "General", oSymbol.PhysicalConnection, Raise(PropertyKind.PhysicalConnection)))
        If oSymbol.SymbolType IsNot Nothing Then oRows.Add(New SpecDescriptor("General.SymbolType", "General", oSymbol.SymbolType, Raise(PropertyKind.SymbolType)))
        Dim oType As PropertySpec = oItem.InternalProperties.Item("ComponentType")
        If oType IsNot Nothing Then oRows.Add(New SpecDescriptor("General.ComponentType", "General", oType, Nothing))
        oRows.AddRange(SectionRows("ModelData", "Model Data", oItem.ModelData, Raise(PropertyKind.ModelData)))
        oRows.AddRange(SectionRows("DesignData", "Design Data", oItem.DesignData, Raise(PropertyKind.DesignData)))
        For Each oDisplay As DisplayPropertySpec In oSymbol.DisplayProperties
            Dim oSpec As DisplayPropertySpec = oDisplay
            oRows.Add(New DisplayDescriptor(oSpec, Sub() oItem.OwnerSystem?.OnObjectDisplayStateChanged(oItem, oSpec)))
        Next
        Return oRows
    End Function

    ''' <summary>
    ''' The rows of an accessory: its item ID and its model data; oItem is the item that owns it,
    ''' or Nothing for an accessory of the system itself.
    ''' </summary>
    Friend Shared Function AccessoryRows(ByVal oAccessory As Accessory, ByVal oItem As ComponentBase, ByVal oSystem As HyDSystem) As List(Of PropertyDescriptor)
        Dim oRows As New List(Of PropertyDescriptor)
        oRows.Add(New SpecDescriptor("ItemID", "Accessory", oAccessory.ItemID, Sub(p, sOld) oSystem?.OnAccessoryChanged(True, oItem, oAccessory, p, sOld)))
        oRows.AddRange(SectionRows("ModelData", "Model Data", oAccessory.ModelData, Sub(p, sOld) oSystem?.OnAccessoryChanged(False, oItem, oAccessory, p, sOld)))
        Return oRows
    End Function

    ''' <summary>
    ''' One row per linked file, each opening to its name, description and place.
    ''' </summary>
    Friend Shared Function DocumentRows(ByVal sCategory As String, ByVal oDocuments As LinkedDocuments) As List(Of PropertyDescriptor)
        Dim oRows As New List(Of PropertyDescriptor)
        If oDocuments Is Nothing Then Return oRows
        Dim i As Integer = 0
        For Each oDocument As LinkedDocument In oDocuments
            Dim oDoc As LinkedDocument = oDocument
            oRows.Add(New ObjectDescriptor(sCategory & "." & i, sCategory, oDoc.FileName, oDoc, oDoc.Description,
                Function() New List(Of PropertyDescriptor) From {
                    New SpecDescriptor("FileName", sCategory, New PropertySpec With {.Name = "File Name", .Value = oDoc.FileName}, Nothing),
                    New SpecDescriptor("Description", sCategory, New PropertySpec With {.Name = "Description", .Value = oDoc.Description}, Nothing),
                    New SpecDescriptor("FolderPath", sCategory, New PropertySpec With {.Name = "Path", .Value = oDoc.FolderPath}, Nothing)}))
            i += 1
        Next
        Return oRows
    End Function

    ''' <summary>
    ''' One row per accessory (labelled by its item ID and model code).
    ''' </summary>
    Friend Shared Function AccessoryListRows(ByVal oAccessories As Accessories, ByVal oItem As ComponentBase, ByVal oSystem As HyDSystem) As List(Of PropertyDescriptor)
        Dim oRows As New List(Of PropertyDescriptor)
        If oAccessories Is Nothing Then Return oRows
        For Each oAcc As Accessory In oAccessories
            Dim oAccessory As Accessory = oAcc
            Dim oCode As PropertySpec = oAccessory.ModelData.Item("ModelCode")
            Dim sLabel As String = If(oCode Is Nothing, oAccessory.ComponentType, oCode.Value)
            oRows.Add(New ObjectDescriptor("Accessories." & oAccessory.NameID, "Accessories", If(oAccessory.ItemID.Value <> String.Empty, oAccessory.ItemID.Value, oAccessory.NameID),
                                           oAccessory, sLabel, Function() AccessoryRows(oAccessory, oItem, oSystem)))
        Next
        Return oRows
    End Function

End Class

''' <summary>
''' An item of the system: its own rows.
''' </summary>
Friend Class ItemView : Inherits GridView
    Friend ReadOnly Item As ComponentBase
    Public Sub New(ByVal oItem As ComponentBase)
        Item = oItem
    End Sub
    Friend Overrides Function Rows() As List(Of PropertyDescriptor)
        Return ItemRows(Item)
    End Function
End Class

''' <summary>
''' Several items at once: the rows they all have (same section and internal name); an edit is
''' made on each of them.
''' </summary>
Friend Class ItemsView : Inherits GridView
    Private ReadOnly oItems As List(Of ComponentBase)
    Public Sub New(ByVal oItems As IEnumerable(Of ComponentBase))
        Me.oItems = oItems.ToList()
    End Sub
    Friend Overrides Function Rows() As List(Of PropertyDescriptor)
        Dim oAll As List(Of List(Of PropertyDescriptor)) = oItems.Select(Function(i) ItemRows(i)).ToList()
        Dim oRows As New List(Of PropertyDescriptor)
        For Each oFirst As PropertyDescriptor In oAll(0)
            Dim sName As String = oFirst.Name
            Dim oSame As List(Of PropertyDescriptor) = oAll.Select(Function(r) r.FirstOrDefault(Function(d) d.Name = sName)).ToList()
            If oSame.All(Function(d) d IsNot Nothing) Then oRows.Add(New CommonDescriptor(oSame))
        Next
        Return oRows
    End Function
End Class

''' <summary>
''' The lower grid of an item: its accessories, documents and CAD files.
''' </summary>
Friend Class ItemLinksView : Inherits GridView
    Private ReadOnly oItem As ComponentBase
    Public Sub New(ByVal oItem As ComponentBase)
        Me.oItem = oItem
    End Sub
    Friend Overrides Function Rows() As List(Of PropertyDescriptor)
        Dim oRows As List(Of PropertyDescriptor) = AccessoryListRows(oItem.Accessories, oItem, oItem.OwnerSystem)
        If oItem.LinkedData IsNot Nothing Then
            oRows.AddRange(DocumentRows("Documents", oItem.LinkedData.LinkedDocuments))
            oRows.AddRange(DocumentRows("CAD Files", oItem.LinkedData.LinkedGeometries))
        End If
        Return oRows
    End Function
End Class

''' <summary>
''' The whole system: its components, envelopes (when shown), ports and connections, each row an
''' item that opens to its own rows, and its accessories when the lower grid is hidden.
''' </summary>
Friend Class SystemView : Inherits GridView
    Private ReadOnly oSystem As HyDSystem
    Private ReadOnly bEnvelopes As Boolean
    Private ReadOnly bAccessories As Boolean
    Public Sub New(ByVal oSystem As HyDSystem, ByVal bEnvelopes As Boolean, ByVal bAccessories As Boolean)
        Me.oSystem = oSystem
        Me.bEnvelopes = bEnvelopes
        Me.bAccessories = bAccessories
    End Sub
    Friend Overrides Function Rows() As List(Of PropertyDescriptor)
        Dim oRows As New List(Of PropertyDescriptor)
        AddItems(oRows, "Components", oSystem.Components)
        If bEnvelopes Then AddItems(oRows, "Envelopes", oSystem.Envelopes)
        AddItems(oRows, "Ports", oSystem.Ports)
        AddItems(oRows, "Connections", oSystem.Connections)
        If bAccessories Then oRows.AddRange(AccessoryListRows(oSystem.Accessories, Nothing, oSystem))
        Return oRows
    End Function
    Private Shared Sub AddItems(ByVal oRows As List(Of PropertyDescriptor), ByVal sCategory As String, ByVal oItems As IEnumerable)
        For Each oEntry As ComponentBase In oItems
            Dim oItem As ComponentBase = oEntry
            Dim sLabel As String = If(oItem.Symbol.ItemID.Value <> String.Empty, oItem.Symbol.ItemID.Value, oItem.ComponentType & " " & oItem.NameID)
            Dim oCode As PropertySpec = oItem.ModelData.Item("ModelCode")
            oRows.Add(New ObjectDescriptor(sCategory & "." & oItem.NameID, sCategory, sLabel, oItem, If(oCode Is Nothing OrElse oCode.Value = String.Empty, oItem.ComponentType, oCode.Value),
                                           Function() ItemRows(oItem)))
        Next
    End Sub
End Class

''' <summary>
''' The lower grid of the system: the system's own accessories.
''' </summary>
Friend Class SystemAccessoriesView : Inherits GridView
    Private ReadOnly oSystem As HyDSystem
    Public Sub New(ByVal oSystem As HyDSystem)
        Me.oSystem = oSystem
    End Sub
    Friend Overrides Function Rows() As List(Of PropertyDescriptor)
        Return AccessoryListRows(oSystem.Accessories, Nothing, oSystem)
    End Function
End Class

''' <summary>
''' A property collection on its own (Editproperties: an accessory's model data), editable.
''' </summary>
Friend Class PropertiesView : Inherits GridView
    Private ReadOnly oProperties As Properties
    Public Sub New(ByVal oProperties As Properties)
        Me.oProperties = oProperties
    End Sub
    Friend Overrides Function Rows() As List(Of PropertyDescriptor)
        Return SectionRows("Properties", "Properties", oProperties, Sub(p, sOld)
                                                                      End Sub)
    End Function
End Class

''' <summary>
''' A list of linked files on its own (Editproperties: documents, CAD files).
''' </summary>
Friend Class DocumentsView : Inherits GridView
    Private ReadOnly oDocuments As LinkedDocuments
    Public Sub New(ByVal oDocuments As LinkedDocuments)
        Me.oDocuments = oDocuments
    End Sub
    Friend Overrides Function Rows() As List(Of PropertyDescriptor)
        Return DocumentRows("Files", oDocuments)
    End Function
End Class

''' <summary>
''' A row of the grids: belongs to a GridView, is never reset and never serialized.
''' </summary>
Friend MustInherit Class GridRow : Inherits PropertyDescriptor

    Protected Sub New(ByVal sName As String, ByVal oAttributes As Attribute())
        MyBase.New(sName, oAttributes)
    End Sub

    Protected Sub New(ByVal oDescriptor As MemberDescriptor)
        MyBase.New(oDescriptor)
    End Sub

    Public Overrides ReadOnly Property ComponentType As Type
        Get
            Return GetType(GridView)
        End Get
    End Property

    Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
        Return False
    End Function

    Public Overrides Sub ResetValue(ByVal component As Object)
    End Sub

    Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
        Return False
    End Function
End Class

''' <summary>
''' A row of one PropertySpec: shows its value as text (or from its list), sets it on an edit and
''' then calls oChanged with the property and its value before.
''' </summary>
Friend Class SpecDescriptor : Inherits GridRow
    Friend ReadOnly Spec As PropertySpec
    Private ReadOnly oChanged As Action(Of PropertySpec, String)

    Public Sub New(ByVal sKey As String, ByVal sCategory As String, ByVal oSpec As PropertySpec, ByVal oChanged As Action(Of PropertySpec, String))
        MyBase.New(sKey, New Attribute() {New CategoryAttribute(sCategory), New DescriptionAttribute(If(oSpec.Name <> String.Empty, oSpec.Name, oSpec.InternalName))})
        Spec = oSpec
        Me.oChanged = oChanged
    End Sub

    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return If(Spec.Name <> String.Empty, Spec.Name, Spec.InternalName)
        End Get
    End Property

    Public Overrides ReadOnly Property Converter As TypeConverter
        Get
            If Spec.ShowList AndAlso Spec.SelectionList IsNot Nothing AndAlso Spec.SelectionList.Length > 0 Then Return New ListConverter(Spec.SelectionList)
            Return MyBase.Converter
        End Get
    End Property

    Public Overrides Function GetValue(ByVal component As Object) As Object
        Return If(Spec.Value, String.Empty)
    End Function

    Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
        Dim sNew As String = If(value Is Nothing, String.Empty, CStr(value))
        Dim sOld As String = Spec.Value
        If sNew = sOld Then Return
        Spec.Value = sNew
        oChanged?.Invoke(Spec, sOld)
    End Sub

    Public Overrides ReadOnly Property IsReadOnly As Boolean
        Get
            Return oChanged Is Nothing OrElse Spec.IsReadonly
        End Get
    End Property

    Public Overrides ReadOnly Property PropertyType As Type
        Get
            Return GetType(String)
        End Get
    End Property
End Class

''' <summary>
''' A row of a display property: Yes/No, whether its text is shown beside the item.
''' </summary>
Friend Class DisplayDescriptor : Inherits GridRow
    Private ReadOnly oSpec As DisplayPropertySpec
    Private ReadOnly oChanged As Action

    Public Sub New(ByVal oSpec As DisplayPropertySpec, ByVal oChanged As Action)
        MyBase.New("Display." & oSpec.InternalName, New Attribute() {New CategoryAttribute("Display"), New DescriptionAttribute(If(oSpec.DispalyName <> String.Empty, oSpec.DispalyName, oSpec.InternalName))})
        Me.oSpec = oSpec
        Me.oChanged = oChanged
    End Sub

    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return If(oSpec.DispalyName <> String.Empty, oSpec.DispalyName, oSpec.InternalName)
        End Get
    End Property

    Public Overrides Function GetValue(ByVal component As Object) As Object
        Return oSpec.Visible = 1
    End Function

    Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
        Dim iNew As Integer = If(CBool(value), 1, 0)
        If iNew = oSpec.Visible Then Return
        oSpec.Visible = iNew
        oChanged()
    End Sub

    Public Overrides ReadOnly Property IsReadOnly As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property PropertyType As Type
        Get
            Return GetType(Boolean)
        End Get
    End Property
End Class

''' <summary>
''' The same row of several items: the value they share (empty where they differ); an edit sets
''' each of them.
''' </summary>
Friend Class CommonDescriptor : Inherits GridRow
    Private ReadOnly oRows As List(Of PropertyDescriptor)

    Public Sub New(ByVal oRows As List(Of PropertyDescriptor))
        MyBase.New(oRows(0))
        Me.oRows = oRows
    End Sub

    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return oRows(0).DisplayName
        End Get
    End Property

    Public Overrides ReadOnly Property Converter As TypeConverter
        Get
            Return oRows(0).Converter
        End Get
    End Property

    Public Overrides Function GetValue(ByVal component As Object) As Object
        Dim oValues As List(Of Object) = oRows.Select(Function(r) r.GetValue(Nothing)).ToList()
        If oValues.All(Function(v) Object.Equals(v, oValues(0))) Then Return oValues(0)
        Return If(PropertyType Is GetType(Boolean), CObj(False), String.Empty)
    End Function

    Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
        For Each oRow As PropertyDescriptor In oRows
            oRow.SetValue(Nothing, value)
        Next
    End Sub

    Public Overrides ReadOnly Property IsReadOnly As Boolean
        Get
            Return oRows.Any(Function(r) r.IsReadOnly)
        End Get
    End Property

    Public Overrides ReadOnly Property PropertyType As Type
        Get
            Return oRows(0).PropertyType
        End Get
    End Property
End Class

''' <summary>
''' A row holding a model object (an item, an accessory, a linked file) as its value: shows a
''' label and opens to the object's rows. Section says which list it is in.
''' </summary>
Friend Class ObjectDescriptor : Inherits GridRow
    Friend ReadOnly Section As String
    Private ReadOnly sDisplay As String
    Private ReadOnly oValue As Object
    Private ReadOnly oConverter As TypeConverter

    Public Sub New(ByVal sKey As String, ByVal sCategory As String, ByVal sDisplay As String, ByVal oValue As Object, ByVal sLabel As String, ByVal oRows As Func(Of List(Of PropertyDescriptor)))
        MyBase.New(sKey, New Attribute() {New CategoryAttribute(sCategory), New DescriptionAttribute(sLabel)})
        Section = sCategory
        Me.sDisplay = sDisplay
        Me.oValue = oValue
        oConverter = New NestedConverter(sLabel, oRows)
    End Sub

    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return sDisplay
        End Get
    End Property

    Public Overrides ReadOnly Property Converter As TypeConverter
        Get
            Return oConverter
        End Get
    End Property

    Public Overrides Function GetValue(ByVal component As Object) As Object
        Return oValue
    End Function

    Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
    End Sub

    Public Overrides ReadOnly Property IsReadOnly As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property PropertyType As Type
        Get
            Return oValue.GetType()
        End Get
    End Property
End Class

''' <summary>
''' Shows a nested object as its label and opens it to its rows.
''' </summary>
Friend Class NestedConverter : Inherits ExpandableObjectConverter
    Private ReadOnly sLabel As String
    Private ReadOnly oRows As Func(Of List(Of PropertyDescriptor))

    Public Sub New(ByVal sLabel As String, ByVal oRows As Func(Of List(Of PropertyDescriptor)))
        Me.sLabel = sLabel
        Me.oRows = oRows
    End Sub

    Public Overrides Function GetPropertiesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal attributes() As Attribute) As PropertyDescriptorCollection
        Return New PropertyDescriptorCollection(oRows().ToArray())
    End Function

    Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
        Return False
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        If destinationType Is GetType(String) Then Return sLabel
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function
End Class

''' <summary>
''' A text value picked from a fixed list.
''' </summary>
Friend Class ListConverter : Inherits StringConverter
    Private ReadOnly aValues As String()

    Public Sub New(ByVal aValues As String())
        Me.aValues = aValues
    End Sub

    Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
        Return New StandardValuesCollection(aValues)
    End Function
End Class
