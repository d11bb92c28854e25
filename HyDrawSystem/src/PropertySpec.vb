''' <summary>
''' One property of a schematic object (a component's model or design data, an accessory's model
''' data): its internal name, the name shown, its value and how it is shown and edited.
''' </summary>
Public Class PropertySpec

    ''' <summary>
    ''' Data type of a property; the values are the data database's PropertyDataType IDs. The
    ''' files spell the numeric type three ways (Real, RealNumber, eNumber).
    ''' </summary>
    Public Enum EnumDataType
        Text = 1
        Real = 2
        RealNumber = 2
        eNumber = 2
        YesNo = 4
        [Integer] = 3
        Currency = 5
        eFeet_Inch_Fraction_Length = 6
        ' The objects manager's spellings of the numeric types.
        Float = 2
        fltNumber = 2
        [Double] = 2
        Numeric = 2
        dtDoubleNumber = 2
        dtPassThruNumber = 2
        DblWithQty = 2
        OnCounting = 2
        dtInteger = 3
        ' Not kept in the database: a value picked from a list (spelled two ways), and a unit.
        PICKLIST_TYPE = 7
        DotNetList = 7
        UnitType = 8
        ' The property palette's spellings: a number, a Yes/No shown as a check box.
        NUMBER = 2
        YesNoCheckBox = 4
    End Enum

    Public Property InternalName As String = String.Empty
    Public Property Name As String = String.Empty
    Public Property Value As String
        Get
            Return msValue
        End Get
        Set(ByVal value As String)
            SetValue(value)
        End Set
    End Property
    Public Property InitalValue As String = String.Empty
    Public Property SortKey As Integer
    Public Property Datatype As EnumDataType = EnumDataType.Text
    Public Property UnitCategory As Integer
    Public Property DesignProperty As Boolean
    Public Property Displayable As Boolean = True
    Public Property Visible As Boolean = True
    Public Property IsReadonly As Boolean
    ''' <summary>
    ''' True when the value is picked from SelectionList (a master list of the catalogue).
    ''' </summary>
    Public Property ShowList As Boolean
    Public Property SelectionList As String() = {}
    Public Property ValueFromMasterList As Boolean

    Public Sub New()
    End Sub

    ''' <summary>A property of that internal name and display name.</summary>
    Public Sub New(ByVal InternalName As String, ByVal Name As String)
        Me.InternalName = InternalName
        Me.Name = Name
    End Sub

End Class
