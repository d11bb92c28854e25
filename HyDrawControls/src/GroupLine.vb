''' <summary>
''' A caption followed by a horizontal line to the right edge, which heads a group of controls
''' without the frame of a GroupBox.
''' </summary>
Public Class GroupLine
    Inherits Control

    Private sCaption As String = String.Empty
    Private oLineColor As Color = SystemColors.ControlDark
    Private oTextColor As Color = SystemColors.ControlText

    Public Sub New()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
    End Sub

    ''' <summary>
    ''' The text shown at the start of the line.
    ''' </summary>
    Public Property Caption As String
        Get
            Return sCaption
        End Get
        Set(value As String)
            sCaption = If(value, String.Empty)
            Invalidate()
        End Set
    End Property

    Public Property LineColor As Color
        Get
            Return oLineColor
        End Get
        Set(value As Color)
            oLineColor = value
            Invalidate()
        End Set
    End Property

    Public Property TextColor As Color
        Get
            Return oTextColor
        End Get
        Set(value As Color)
            oTextColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Draws the caption at the left, vertically centred, and the line from just after it to the
    ''' right edge; with no caption the line runs the full width.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim textSize As Size = If(sCaption = "", Size.Empty, TextRenderer.MeasureText(e.Graphics, sCaption, Font))
        Dim y As Integer = Height \ 2
        If sCaption <> "" Then
            TextRenderer.DrawText(e.Graphics, sCaption, Font, New Point(0, y - textSize.Height \ 2), oTextColor)
        End If
        Dim lineStart As Integer = If(sCaption = "", 0, textSize.Width + 2)
        If lineStart < Width Then
            Using oPen As New Pen(oLineColor)
                e.Graphics.DrawLine(oPen, lineStart, y, Width - 1, y)
            End Using
        End If
    End Sub

End Class
