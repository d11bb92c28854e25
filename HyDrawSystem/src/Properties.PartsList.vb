''' <summary>
''' The parts list (part 001) looks an accessory's property up by name.
''' </summary>
Partial Public Class Properties

    ''' <summary>
    ''' The property of that internal name, else the first of that display name; Nothing when none.
    ''' </summary>
    Public Function GetPropertyByName(ByVal sName As String) As PropertySpec
        If Item(sName) IsNot Nothing Then Return Item(sName)
        For Each oProperty As PropertySpec In Me
            If String.Equals(oProperty.Name, sName, StringComparison.OrdinalIgnoreCase) Then Return oProperty
        Next
        Return Nothing
    End Function

End Class
