''' <summary>
''' What the property palette reads and edits of the model besides the item sections: the balloon
''' type, line kind, display texts and links of an item, a port's operating data, the design note,
''' and the system an item belongs to (whose events tell of the palette's edits).
''' </summary>
Partial Public Class Symbol
    ''' <summary>
    ''' The balloon drawn round the item ID (a balloon type name); Nothing where the item has none.
    ''' </summary>
    Public Property BalloonType As PropertySpec
    ''' <summary>
    ''' A connection's line kind (pipe, tube, hose, drill hole, wire ...): its internal property
    ''' ConnectionType; Nothing for other items.
    ''' </summary>
    Public Property PhysicalConnection As PropertySpec
    ''' <summary>
    ''' A connection's use (pressure, return, control ...): its internal property Connection.
    ''' </summary>
    Public Property SymbolType As PropertySpec
    ''' <summary>
    ''' A connection's net: the items its ends meet.
    ''' </summary>
    Public Property ConnectionNet As String = String.Empty
    ''' <summary>
    ''' A wire's ferrule number; Nothing where the item has none.
    ''' </summary>
    Public Property FerruleID As PropertySpec
    ''' <summary>
    ''' The properties that can be shown as texts beside the item, each shown or not.
    ''' </summary>
    Public Property DisplayProperties As New DisplayProperties
End Class

Partial Public Class ComponentBase
    ''' <summary>
    ''' The documents and CAD files linked to the item.
    ''' </summary>
    Public Property LinkedData As New LinkedData

    ''' <summary>
    ''' The system that holds the item (set when it is added to one); its events tell of edits.
    ''' </summary>
    Friend Property OwnerSystem As HyDSystem

    ''' <summary>
    ''' The application (Hydraulic, Pneumatic, ...) the item is for; the catalogue dialogs read it of
    ''' any item (a port or envelope gets accessories too).
    ''' </summary>
    Public Property Application As String = String.Empty
End Class

Partial Public Class Port
    Public Sub New()
    End Sub

    ''' <summary>
    ''' A port of a symbol as the port-data dialog lists it: its name, the nested port block that
    ''' carries it (PortNameShape, a drawing entity) and its operating data.
    ''' </summary>
    Public Sub New(ByVal PortName As String)
        Me.PortName = PortName
    End Sub

    Public Property PortName As String = String.Empty
    Public Property PortNameShape As Object
    Public Property MaxFlow As String = String.Empty
    Public Property MaxPressure As String = String.Empty
    Public Property ConnectionSize As String = String.Empty
    Public Property IsConnectionSizeVisible As Boolean

    Public Overrides Function ToString() As String
        Return If(PortName <> String.Empty, PortName, MyBase.ToString())
    End Function
End Class

Partial Public Class DesignData
    ''' <summary>
    ''' The designer's note on the item.
    ''' </summary>
    Public Property DesignNote As String = String.Empty
End Class

Partial Public Class LinkedDocuments
    Default Public ReadOnly Property Item(ByVal index As Integer) As LinkedDocument
        Get
            Return oList(index)
        End Get
    End Property

    Public Sub RemoveAt(ByVal index As Integer)
        oList.RemoveAt(index)
    End Sub
End Class

''' <summary>
''' One property that can be shown as a text beside its item: Visible is 1 when shown, 0 when not.
''' </summary>
Public Class DisplayPropertySpec
    Public Property InternalName As String = String.Empty
    Public Property DispalyName As String = String.Empty
    Public Property Visible As Integer
End Class

''' <summary>
''' The display properties of an item, in their order.
''' </summary>
Public Class DisplayProperties : Implements IEnumerable

    Private ReadOnly oList As New List(Of DisplayPropertySpec)

    Public Sub Add(ByVal oProperty As DisplayPropertySpec)
        oList.Add(oProperty)
    End Sub

    Public Sub Clear()
        oList.Clear()
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return oList.Count
        End Get
    End Property

    ''' <summary>
    ''' True when the property of that internal name is shown.
    ''' </summary>
    Public Function PropertyVisible(ByVal InternalName As String) As Boolean
        Dim oProp As DisplayPropertySpec = oList.FirstOrDefault(Function(p) String.Equals(p.InternalName, InternalName, StringComparison.OrdinalIgnoreCase))
        Return oProp IsNot Nothing AndAlso oProp.Visible = 1
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return oList.GetEnumerator()
    End Function

End Class

Partial Public Class ObjectDiaplayStateChangedEventArgs
    ''' <summary>
    ''' The display property shown or hidden.
    ''' </summary>
    Public Property PropertyChanged As DisplayPropertySpec
End Class

Partial Public Class Accessory
    ''' <summary>
    ''' Whether the accessory's item ID is shown on its symbol.
    ''' </summary>
    Public Property ShowItemID As Boolean = True
End Class

Partial Public Class Accessories
    ''' <summary>
    ''' Removes the accessory; with bSort the rest are sorted (ascending) after it.
    ''' </summary>
    Public Sub RemoveItem(ByVal oAccessory As Accessory, ByVal bSort As Boolean)
        oList.Remove(oAccessory)
        If bSort Then Sort(False)
    End Sub
End Class
