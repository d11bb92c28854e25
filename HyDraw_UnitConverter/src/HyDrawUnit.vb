''' <summary>
''' The program's unit converter. The line-size dialog of part 003 makes one beside its unit look-up
''' (HyDrawCAD2022_Utility.HyDrawUnits, which gives the unit names) and calls nothing on it, so it
''' holds no members.
''' </summary>
Public Class HyDrawUnit
End Class
