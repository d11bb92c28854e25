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

    ''' <summary>
    ''' Data type of a custom property (the data database's PropertyDataType IDs).
    ''' </summary>
    Public Enum EnumCustomPropertyDataType
        Text = 1
        Real = 2
        YesNo = 3
        [Integer] = 4
        Currency = 5
    End Enum

End Class
