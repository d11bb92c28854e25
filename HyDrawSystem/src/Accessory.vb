''' <summary>
''' An accessory of a component: its model data and component type.
''' </summary>
Public Class Accessory
    Public Property ModelData As New ModelData
    Public Property ComponentType As String = String.Empty
End Class

''' <summary>
''' The accessories of a component.
''' </summary>
Public Class Accessories : Implements IEnumerable

    Private ReadOnly oList As New List(Of Accessory)

    Public Sub Add(ByVal oAccessory As Accessory)
        oList.Add(oAccessory)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return oList.GetEnumerator()
    End Function

End Class
