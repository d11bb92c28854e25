''' <summary>
''' The unit system of a drawing (see CUtility.ReadData).
''' </summary>
Partial Public Class Settings

    ''' <summary>
    ''' Unit system, with the values of HyDrawSystem.Utilities.EnumUnitType (the callers pass one
    ''' for the other). The files spell the imperial system several ways.
    ''' </summary>
    Public Enum EnumUnitType
        Metric = 0
        Imperial = 1
        ImperialUnit = 1
        UnitImperial = 1
        English = 1
        Inch = 1
        Inches = 1
        enInch = 1
        InchPound = 1
        standard = 1
    End Enum

    ''' <summary>
    ''' The unit system the drawing is drawn in.
    ''' </summary>
    Public Property DrawingUnit As EnumUnitType = EnumUnitType.Metric

    ''' <summary>
    ''' The length unit of a drawing as the parts list names it, with the values of EnumUnitType.
    ''' </summary>
    Public Enum EnumDrawingLengthUnit
        Millimeter = 0
        Metric = 0
        Imperial = 1
        Inch = 1
        Inches = 1
    End Enum

End Class
