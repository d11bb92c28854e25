''' <summary>
''' An ordered collection of PropertySpec, found by position or by internal name (a CollectionBase,
''' as part 008 reads it).
''' </summary>
Public Class Properties : Inherits CollectionBase

    Public Sub AddProperty(ByVal oProperty As PropertySpec)
        List.Add(oProperty)
        If Added IsNot Nothing Then Added.Invoke(oProperty)
    End Sub

    ''' <summary>
    ''' The property at a position (from 0).
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As PropertySpec
        Get
            Return CType(List(index), PropertySpec)
        End Get
    End Property

    ''' <summary>
    ''' The property of that internal name, or Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal internalName As String) As PropertySpec
        Get
            Return InnerList.Cast(Of PropertySpec)().FirstOrDefault(Function(p) String.Equals(p.InternalName, internalName, StringComparison.OrdinalIgnoreCase))
        End Get
    End Property

    ''' <summary>
    ''' The number of properties (CollectionBase.Count is the same).
    ''' </summary>
    Public ReadOnly Property PropertyCount As Integer
        Get
            Return Count
        End Get
    End Property

    Public Function PropertyExists(ByVal internalName As String) As Boolean
        Return Item(internalName) IsNot Nothing
    End Function

    Public Function GetPropertyByInternalName(ByVal internalName As String) As PropertySpec
        Return Item(internalName)
    End Function

    ''' <summary>
    ''' Told of each property added (set by the HyDSystem that holds the collection's object).
    ''' </summary>
    Friend Property Added As Action(Of PropertySpec)

End Class

''' <summary>
''' The model properties of a component or accessory.
''' </summary>
Public Class ModelData : Inherits Properties
End Class
