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
        UnitImperial = 1
    End Enum

    ''' <summary>
    ''' Data type of a custom property; the values are those of PropertySpec.EnumDataType.
    ''' </summary>
    Public Enum EnumCustomPropertyDataType
        Real = 2
        YesNo = 4
    End Enum

End Class
