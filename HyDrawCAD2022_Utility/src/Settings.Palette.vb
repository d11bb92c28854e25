''' <summary>
''' The drawing settings the property palette reads besides the numbering ones: the display texts'
''' size, the application the drawing is for, the line velocities of the line-size dialog and
''' whether its dialogs are shown.
''' </summary>
Partial Public Class Settings

    ''' <summary>
    ''' The height of the property texts shown beside the symbols.
    ''' </summary>
    Public Property DisplayTextSize As Double = 2.5
    ' The application (Hydraulic, Pneumatic, ...) the drawing's symbols and lines are for:
    ' Settings.Application, see SettingsExtensions (Settings.Startup.vb).
    ''' <summary>
    ''' The velocities (in the drawing's unit system) a pressure line and a return line are sized
    ''' for.
    ''' </summary>
    Public Property PressureLineVelocity As String = "4.5"
    Public Property ReturnLineVelocity As String = "3"
    Public Property ShowPortConfigDialouge As Boolean = True
    Public Property ShowExcludeAccDialog As Boolean = True

    ''' <summary>
    ''' The display text height with the drawing's length unit ("2.5 mm", "0.1 in").
    ''' </summary>
    Public ReadOnly Property DisplayTextSizeWithUnitString As String
        Get
            Return DisplayTextSize.ToString(Globalization.CultureInfo.InvariantCulture) & If(DrawingUnit = EnumUnitType.Imperial, " in", " mm")
        End Get
    End Property

End Class
