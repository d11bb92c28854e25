''' <summary>
''' Enumerations shared by the program's data classes.
''' </summary>
Public Class Utilities

    ''' <summary>
    ''' Unit system; the value is what the data database keeps in UnitCategory.CurrentUnitType.
    ''' </summary>
    Public Enum EnumUnitType
        Metric = 0
        Imperial = 1
        ImperialUnit = 1
    End Enum

End Class
