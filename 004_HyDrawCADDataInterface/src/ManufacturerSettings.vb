Imports System.Xml.Serialization

''' <summary>
''' Defines the XML shape of the saved settings: a root element holding a Manufacturers element,
''' which holds one Manufacturer element per entry with Name and IsChecked attributes. XmlSerializer
''' builds these objects through their parameterless constructors and public properties when
''' reading, and writes the same properties back. The dialog reads and replaces ManufacturerNames as
''' a whole array and uses Count to size its list.
''' </summary>
<System.SerializableAttribute(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
System.Diagnostics.DebuggerStepThroughAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class ManufacturersSettings


    Private itemsField As ManufacturerFormats


    Public Sub New()
        MyBase.New()
        ' Created here so Manufacturers is not Nothing for a new object or for a file without a
        ' Manufacturers element.
        Me.itemsField = New ManufacturerFormats
    End Sub


    <System.Xml.Serialization.XmlElementAttribute("Manufacturers", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Manufacturers() As ManufacturerFormats
        Get
            Return Me.itemsField
        End Get
        Set(ByVal value As ManufacturerFormats)
            Me.itemsField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
System.Diagnostics.DebuggerStepThroughAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class ManufacturerFormats

    ''' <summary>
    ''' Stays Nothing until a Manufacturer element is read or an array is assigned; Count reports
    ''' that as 0.
    ''' </summary>
    Private formatField() As Manufacturer

    Public Sub New()
        MyBase.New()
    End Sub

    <System.Xml.Serialization.XmlElementAttribute("Manufacturer", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ManufacturerNames() As Manufacturer()
        Get
            Return Me.formatField
        End Get
        Set(ByVal value As Manufacturer())
            Me.formatField = value
        End Set
    End Property

    Friend Sub AddFormat(ByVal Manufacturer As Manufacturer)

        If formatField Is Nothing Then
            ReDim Preserve formatField(0)
            formatField(0) = Manufacturer
        Else

            ' Grows by one on each call, copying the array. Example: with 2 entries, ReDim to
            ' upper bound 2 gives length 3 and the new item goes at index 2.
            ReDim Preserve formatField(formatField.Length)
            formatField(formatField.Length - 1) = Manufacturer
        End If
    End Sub

    Public ReadOnly Property Count() As Integer
        Get

            If formatField Is Nothing Then
                Return 0
            Else
                Return formatField.Length
            End If
        End Get
    End Property
   
End Class

Public Class Manufacturer

    Private nameField As String
    Private oIsChecked As Boolean

    Public Sub New()
        MyBase.New()
    End Sub

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property
    ''' <summary>
    ''' Written as an attribute; when it is absent from a file the value stays False, so the dialog
    ''' checks separately whether the file holds IsChecked at all.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property IsChecked() As Boolean
        Get
            Return Me.oIsChecked
        End Get
        Set(ByVal value As Boolean)
            Me.oIsChecked = value
        End Set
    End Property

End Class
