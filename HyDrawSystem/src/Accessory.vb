''' <summary>
''' An accessory of a component: its model data, component type and code, the application it is
''' for, its name in the component's list (NameID, "AccessoryID<n>"), its item number, its
''' quantity and the files linked to its model.
''' </summary>
Public Class Accessory
    Public Property ModelData As New ModelData
    Public Property ComponentType As String = String.Empty
    Public Property ComponentCode As String = String.Empty
    Public Property Application As String = String.Empty
    Public Property NameID As String = String.Empty
    Public Property Quantity As New PropertySpec
    Public Property LinkedData As New LinkedData
End Class

''' <summary>
''' The accessories of a component, in their order.
''' </summary>
Public Class Accessories : Implements IEnumerable

    Private ReadOnly oList As New List(Of Accessory)

    Public Sub Add(ByVal oAccessory As Accessory)
        oList.Add(oAccessory)
    End Sub

    ''' <summary>
    ''' Appends the accessory; with bSort the list is sorted (ascending) after it.
    ''' </summary>
    Public Sub Add(ByVal oAccessory As Accessory, ByVal bSort As Boolean)
        oList.Add(oAccessory)
        If bSort Then Sort(False)
    End Sub

    Public Sub RemoveItem(ByVal oAccessory As Accessory)
        oList.Remove(oAccessory)
    End Sub

    ''' <summary>
    ''' Orders the accessories by NameID ("AccessoryID2" before "AccessoryID10"), descending with
    ''' bDescending.
    ''' </summary>
    Public Sub Sort(ByVal bDescending As Boolean)
        Dim oSorted As List(Of Accessory) = oList.OrderBy(Function(a) a.NameID.Length).ThenBy(Function(a) a.NameID, StringComparer.OrdinalIgnoreCase).ToList()
        If bDescending Then oSorted.Reverse()
        oList.Clear()
        oList.AddRange(oSorted)
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return oList.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As Accessory
        Get
            Return oList(index)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return oList.GetEnumerator()
    End Function

End Class
