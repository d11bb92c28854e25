' Stand-in of the AutoCAD host's .NET API, namespace Autodesk.AutoCAD.Colors: a colour by index,
' by layer/block or by RGB value. Plain behaviour; it is not the host.

Namespace Autodesk.AutoCAD.Colors

    ''' <summary>
    ''' Imitates the host's colour type. A colour is built in one of two ways: from a method and an
    ''' index through FromColorIndex, or from an RGB value through FromColor, which drops alpha and
    ''' stores the nearest of indexes 1 to 9. Two colours are equal when their method, index and
    ''' ARGB value all match. A colour survives the "method:index:argb" text that ToString writes
    ''' and Parse reads.
    ''' </summary>
    Public Enum ColorMethod As Short
        ByLayer = 192
        ByBlock = 193
        ByColor = 194
        ByAci = 195
        None = 200
    End Enum

    ''' <summary>A colour: its method, its index (ACI) and its RGB value.</summary>
    Public NotInheritable Class Color

        ' The RGB values of the first ten colour indexes (0 = by block, 7 = white/black).
        Private Shared ReadOnly maAci As Drawing.Color() = {
            Drawing.Color.Black, Drawing.Color.FromArgb(255, 0, 0), Drawing.Color.FromArgb(255, 255, 0),
            Drawing.Color.FromArgb(0, 255, 0), Drawing.Color.FromArgb(0, 255, 255), Drawing.Color.FromArgb(0, 0, 255),
            Drawing.Color.FromArgb(255, 0, 255), Drawing.Color.FromArgb(255, 255, 255), Drawing.Color.FromArgb(128, 128, 128),
            Drawing.Color.FromArgb(192, 192, 192)}

        Public ReadOnly Property ColorMethod As ColorMethod
        Private ReadOnly miIndex As Short
        Private ReadOnly moValue As Drawing.Color

        Private Sub New(ByVal eMethod As ColorMethod, ByVal iIndex As Short, ByVal oValue As Drawing.Color)
            ColorMethod = eMethod
            miIndex = iIndex
            moValue = oValue
        End Sub

        Public Shared Function FromColorIndex(ByVal colorMethod As ColorMethod, ByVal colorIndex As Short) As Color
            Select Case colorMethod
                Case ColorMethod.ByLayer : Return New Color(colorMethod, 256, Drawing.Color.White)
                Case ColorMethod.ByBlock : Return New Color(colorMethod, 0, Drawing.Color.White)
                Case ColorMethod.None : Return New Color(colorMethod, 257, Drawing.Color.Empty)
            End Select
            If colorIndex < 0 OrElse colorIndex > 257 Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "colour index")
            Return New Color(colorMethod, colorIndex, AciToRgb(colorIndex))
        End Function

        Public Shared Function FromColor(ByVal value As Drawing.Color) As Color
            Dim c = Drawing.Color.FromArgb(value.R, value.G, value.B)
            Return New Color(ColorMethod.ByColor, NearestAci(c), c)
        End Function

        ''' <summary>The colour index; for an RGB colour the nearest index.</summary>
        Public ReadOnly Property ColorIndex As Short
            Get
                Return miIndex
            End Get
        End Property

        Public ReadOnly Property ColorValue As Drawing.Color
            Get
                Return moValue
            End Get
        End Property

        ''' <summary>
        ''' Only indexes 0 to 9 and the greys 250 to 255 get their own RGB value in this stub, and
        ''' every other index gives white, unlike AutoCAD, where each index from 1 to 255 has its
        ''' own colour.
        ''' </summary>
        Private Shared Function AciToRgb(ByVal i As Short) As Drawing.Color
            If i < maAci.Length Then Return maAci(i)
            If i >= 250 AndAlso i <= 255 Then
                Dim g = CInt(51 + (i - 250) * 40.8)
                Return Drawing.Color.FromArgb(Math.Min(g, 255), Math.Min(g, 255), Math.Min(g, 255))
            End If
            Return Drawing.Color.White
        End Function

        Private Shared Function NearestAci(ByVal c As Drawing.Color) As Short
            Dim iBest As Short = 7, dBest = Double.MaxValue
            For i As Short = 1 To CShort(maAci.Length - 1)
                Dim a = maAci(i)
                Dim d = (CDbl(a.R) - c.R) ^ 2 + (CDbl(a.G) - c.G) ^ 2 + (CDbl(a.B) - c.B) ^ 2
                If d < dBest Then dBest = d : iBest = i
            Next
            Return iBest
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim o = TryCast(obj, Color)
            Return o IsNot Nothing AndAlso o.ColorMethod = ColorMethod AndAlso o.miIndex = miIndex AndAlso
                o.moValue.ToArgb() = moValue.ToArgb()
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return moValue.ToArgb() Xor miIndex
        End Function

        Public Shared Operator =(ByVal a As Color, ByVal b As Color) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            Return a.Equals(b)
        End Operator

        Public Shared Operator <>(ByVal a As Color, ByVal b As Color) As Boolean
            Return Not a = b
        End Operator

        ''' <summary>Text form used by drawing files: "method:index:argb".</summary>
        Public Overrides Function ToString() As String
            Return CInt(ColorMethod) & ":" & miIndex & ":" & moValue.ToArgb()
        End Function

        ''' <summary>The colour a drawing file holds, as written: its method, its index (any of 0-257) and its RGB value.</summary>
        Friend Shared Function Parse(ByVal s As String) As Color
            Dim a = s.Split(":"c)
            Return New Color(CType(CShort(a(0)), ColorMethod), CShort(a(1)), Drawing.Color.FromArgb(CInt(a(2))))
        End Function
    End Class

End Namespace
