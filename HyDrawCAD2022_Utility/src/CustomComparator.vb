''' <summary>
''' Compares strings naturally: each is cut into runs of digits and non-digits, and runs are
''' compared pair by pair. Digit runs compare as integers and other runs as strings. So "P2" sorts
''' before "P10", where plain string comparison would put it after.
''' </summary>
Public Class CustomComparator
    Implements IComparer
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim xval As String = x
        ' A Nothing on either side counts as equal to the other value.
        If xval = Nothing Then
            Return 0
        End If
        Dim yval As String = y
        If yval = Nothing Then
            Return 0
        End If
        Dim xlen As Integer = xval.Length
        Dim ylen As Integer = yval.Length
        Dim xindex As Integer = 0
        Dim yindex As Integer = 0

        While (xindex < xlen And yindex < ylen)
            ' Get the first character (or digit) in the strings
            Dim xchar As Char = xval(xindex)
            Dim ychar As Char = yval(yindex)
            ' Each buffer has room for the whole string, since a single run can span it.
            Dim xsb As Char() = New Char(xlen) {}
            Dim xsbindex As Integer = 0
            Dim ysb As Char() = New Char(ylen) {}
            Dim ysbindex As Integer = 0
            ' Fetch till the end of string or till the text changes to digit
            Do
                xsb(xsbindex) = xchar
                xsbindex = xsbindex + 1
                xindex = xindex + 1
                If (xindex >= xlen) Then
                    Exit Do
                End If
                xchar = xval(xindex)
            Loop While Char.IsDigit(xchar) = Char.IsDigit(xsb(0))
            ' Fetch till the end of string or till the text changes to digit
            Do
                ysb(ysbindex) = ychar
                ysbindex = ysbindex + 1
                yindex = yindex + 1
                If (yindex >= ylen) Then
                    Exit Do
                End If
                ychar = yval(yindex)
            Loop While Char.IsDigit(ychar) = Char.IsDigit(ysb(0))
            'Convert the char array to string and compare
            Dim xstr As String = New String(xsb)
            Dim ystr As String = New String(ysb)
            Dim returValue As Integer
            ' Two digit runs compare by value, so "010" equals "10" and 9 sorts before 10. A digit
            ' run against text, or two text runs, compare as strings.
            If (Char.IsDigit(xsb(0)) And Char.IsDigit(ysb(0))) Then
                Dim xnum As Integer = Integer.Parse(xstr)
                Dim ynum As Integer = Integer.Parse(ystr)
                returValue = xnum.CompareTo(ynum)
            Else
                returValue = xstr.CompareTo(ystr)
            End If
            ' The first pair of runs that differs decides the result.
            If (returValue <> 0) Then
                Return returValue
            End If
        End While
        ' When all compared runs match, the shorter string sorts first: "A1" comes before "A1B"
        ' because 2 - 3 = -1.
        Return xlen - ylen
    End Function
End Class
