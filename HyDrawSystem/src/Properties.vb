''' <summary>
''' An ordered collection of PropertySpec, found by position or by internal name.
''' </summary>
Public Class Properties : Implements IEnumerable

    Private ReadOnly oList As New List(Of PropertySpec)

    Public Sub AddProperty(ByVal oProperty As PropertySpec)
        oList.Add(oProperty)
    End Sub

    ''' <summary>
    ''' The property at a position (from 0).
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As PropertySpec
        Get
            Return oList(index)
        End Get
    End Property

    ''' <summary>
    ''' The property of that internal name, or Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal internalName As String) As PropertySpec
        Get
            Return oList.FirstOrDefault(Function(p) String.Equals(p.InternalName, internalName, StringComparison.OrdinalIgnoreCase))
        End Get
    End Property

    ''' <summary>
    ''' The number of properties (Count and PropertyCount are the same).
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get
            Return oList.Count
        End Get
    End Property

    Public ReadOnly Property PropertyCount As Integer
        Get
            Return oList.Count
        End Get
    End Property

    Public Function PropertyExists(ByVal internalName As String) As Boolean
        Return Item(internalName) IsNot Nothing
    End Function

    Public Function GetPropertyByInternalName(ByVal internalName As String) As PropertySpec
        Return Item(internalName)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return oList.GetEnumerator()
    End Function

End Class

''' <summary>
''' The model properties of a component or accessory.
''' </summary>
Public Class ModelData : Inherits Properties
End Class
