''' <summary>
''' Kinds of a symbol property's value; oPropertyy keeps one as the data type code of a searched
''' property (EnText = 1, the data database's Text type).
''' </summary>
Public Enum enSymbolProp
    EnText = 1
End Enum

''' <summary>
''' Root of the search-criteria XML: the properties searched on, each written as a Property element,
''' and the chosen search mode.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class SearchCriteria
    ''' <summary>
    ''' Backs SearchUsing and starts as an empty string rather than Nothing.
    ''' </summary>
    Private SelectedRadioButton As String = String.Empty
    Private formatField() As oPropertyy

    <System.Xml.Serialization.XmlElementAttribute("Property", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property DisplayProperty() As oPropertyy()
        Get
            Return Me.formatField
        End Get
        Set(ByVal value As oPropertyy())
            Me.formatField = value
        End Set
    End Property
    ''' <summary>
    ''' Appends in the same way as AddFormats, creating the array on the first call.
    ''' </summary>
    Friend Sub AddProperty(ByVal Oprop As oPropertyy)
        If formatField Is Nothing Then
            ReDim Preserve formatField(0)
            formatField(0) = Oprop
        Else
            ReDim Preserve formatField(formatField.Length)

            formatField(formatField.Length - 1) = Oprop
        End If
    End Sub

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property SearchUsing() As String
        Get
            Return Me.SelectedRadioButton
        End Get
        Set(ByVal value As String)
            Me.SelectedRadioButton = value
        End Set
    End Property

    ''' <summary>
    ''' Compares internal names ignoring case; returns True on the first match and False when none
    ''' matches.
    ''' </summary>
    Public Function IsContains(ByVal Internalname As String) As Boolean
        For Each oProp As oPropertyy In DisplayProperty
            If oProp.InternalName.ToUpperInvariant = Internalname.ToUpperInvariant Then
                Return True
            End If
        Next
    End Function

    ''' <summary>
    ''' Same case-insensitive lookup as IsContains, but returns the matching property, or Nothing
    ''' when none matches.
    ''' </summary>
    Public Function GetPropertyy(ByVal ModelInternalName As String) As oPropertyy
        For Each oProp As oPropertyy In DisplayProperty
            If oProp.InternalName.ToUpperInvariant = ModelInternalName.ToUpperInvariant Then
                Return oProp
            End If
        Next
    End Function


End Class

''' <summary>
''' One searchable property: display and internal names, condition and range text, table name,
''' master flag and a data type code.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class oPropertyy

    Private mvrInternalName, mvarDispName, mvarCondition, mvarRange As String
    Private mvarUseMaster As Boolean
    Private mvarTableName As String
    Private MvarDataType As Integer

    ''' <summary>
    ''' All strings start empty rather than Nothing, and the data type starts at the EnText member
    ''' of enSymbolProp.
    ''' </summary>
    Public Sub New()
        mvrInternalName = String.Empty
        mvarDispName = String.Empty
        mvarCondition = String.Empty
        mvarRange = String.Empty
        mvarUseMaster = False
        mvarTableName = String.Empty
        MvarDataType = enSymbolProp.EnText
    End Sub


    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property DisplayName() As String
        Get
            Return Me.mvarDispName
        End Get
        Set(ByVal value As String)
            Me.mvarDispName = value
        End Set
    End Property
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property InternalName() As String
        Get
            Return Me.mvrInternalName
        End Get
        Set(ByVal value As String)
            Me.mvrInternalName = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Condition() As String
        Get
            Return Me.mvarCondition
        End Get
        Set(ByVal value As String)
            Me.mvarCondition = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Range() As String
        Get
            Return Me.mvarRange
        End Get
        Set(ByVal value As String)
            Me.mvarRange = value
        End Set
    End Property
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property UseMaster() As Boolean
        Get
            Return Me.mvarUseMaster
        End Get
        Set(ByVal value As Boolean)
            Me.mvarUseMaster = value
        End Set
    End Property
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property TableName() As String
        Get
            Return Me.mvarTableName
        End Get
        Set(ByVal value As String)
            Me.mvarTableName = value
        End Set
    End Property
    ''' <summary>
    ''' The code is stored as Integer but exposed as text for the XML attribute. The setter needs
    ''' numeric text, since CInt raises an error on anything else.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property DataType() As String
        Get
            Return CStr(Me.MvarDataType)
        End Get
        Set(ByVal value As String)
            Me.MvarDataType = CInt(value)
        End Set
    End Property
End Class
