' Stand-in of Excel's worksheet, range and font (assembly Microsoft.Office.Interop.Excel) as part
' 001 uses them: cells written and read by row and column, number formats and fonts kept per cell,
' the used range, whole rows and columns of a range, and the sheet's workbook saved to a file of
' the stand-in's own (see Application.vb). Only the members that part 001 calls are here.

Imports System.Globalization

Namespace Microsoft.Office.Interop.Excel

    Public Class Worksheet

        Friend Const RowLimit As Integer = 1048576
        Friend Const ColumnLimit As Integer = 16384

        Private ReadOnly m_Workbook As Workbook
        Private m_Name As String
        ' The used cells by CellKey(row, column).
        Private ReadOnly m_Cells As New Dictionary(Of Long, Cell)

        Friend Sub New(ByVal oWorkbook As Workbook, ByVal sName As String)
            m_Workbook = oWorkbook
            m_Name = sName
        End Sub

        ''' <summary>Every cell of the sheet.</summary>
        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, RowLimit, ColumnLimit, RangeKind.Cells)
            End Get
        End Property

        ''' <summary>The cells of an A1-style address, one cell ("D3") or a block ("D3:D8").</summary>
        Public ReadOnly Property Range(ByVal Cell1 As String) As Range
            Get
                Dim sCorners() As String = Cell1.Split(":"c)
                Dim iRow1, iColumn1, iRow2, iColumn2 As Integer
                ParseAddress(sCorners(0), iRow1, iColumn1)
                ParseAddress(sCorners(sCorners.Length - 1), iRow2, iColumn2)
                Return New Range(Me, Math.Min(iRow1, iRow2), Math.Min(iColumn1, iColumn2),
                                 Math.Max(iRow1, iRow2), Math.Max(iColumn1, iColumn2), RangeKind.Cells)
            End Get
        End Property

        ''' <summary>
        ''' The smallest block holding every cell that has a value, a format or a font set; A1
        ''' when the sheet is empty.
        ''' </summary>
        Public ReadOnly Property UsedRange As Range
            Get
                If m_Cells.Count = 0 Then Return New Range(Me, 1, 1, 1, 1, RangeKind.Cells)
                Return New Range(Me, m_Cells.Values.Min(Function(c) c.Row), m_Cells.Values.Min(Function(c) c.Column),
                                 m_Cells.Values.Max(Function(c) c.Row), m_Cells.Values.Max(Function(c) c.Column), RangeKind.Cells)
            End Get
        End Property

        ''' <summary>
        ''' Saves the sheet's workbook under the file name, in the stand-in's own format whatever
        ''' the extension or FileFormat.
        ''' </summary>
        Public Sub SaveAs(ByVal Filename As String, Optional ByVal FileFormat As Object = Nothing)
            m_Workbook.Save(Filename)
        End Sub

        Private Shared Sub ParseAddress(ByVal sAddress As String, ByRef iRow As Integer, ByRef iColumn As Integer)
            Dim i As Integer = 0
            iColumn = 0
            Do While i < sAddress.Length AndAlso Char.IsLetter(sAddress(i))
                iColumn = iColumn * 26 + AscW(Char.ToUpperInvariant(sAddress(i))) - 64
                i += 1
            Loop
            iRow = Integer.Parse(sAddress.Substring(i), CultureInfo.InvariantCulture)
        End Sub

        Private Shared Function CellKey(ByVal iRow As Integer, ByVal iColumn As Integer) As Long
            Return CLng(iRow) * (ColumnLimit + 1) + iColumn
        End Function

        ''' <summary>The cell if it is used, else Nothing, or a new used cell when bCreate.</summary>
        Friend Function GetCell(ByVal iRow As Integer, ByVal iColumn As Integer, ByVal bCreate As Boolean) As Cell
            Dim oCell As Cell = Nothing
            If Not m_Cells.TryGetValue(CellKey(iRow, iColumn), oCell) AndAlso bCreate Then
                oCell = New Cell With {.Row = iRow, .Column = iColumn}
                m_Cells.Add(CellKey(iRow, iColumn), oCell)
            End If
            Return oCell
        End Function

        Friend Function ToXml() As XElement
            Dim oElement As New XElement("Worksheet", New XAttribute("Name", m_Name))
            For Each oCell As Cell In m_Cells.Values.OrderBy(Function(c) c.Row).ThenBy(Function(c) c.Column)
                Dim oCellElement As New XElement("Cell", New XAttribute("Row", oCell.Row), New XAttribute("Column", oCell.Column))
                If oCell.Value IsNot Nothing Then oCellElement.Add(New XAttribute("Value", oCell.Value))
                If oCell.NumberFormat IsNot Nothing Then oCellElement.Add(New XAttribute("NumberFormat", oCell.NumberFormat))
                If oCell.FontStyle IsNot Nothing Then oCellElement.Add(New XAttribute("FontStyle", oCell.FontStyle))
                If oCell.FontSize IsNot Nothing Then oCellElement.Add(New XAttribute("FontSize", oCell.FontSize))
                oElement.Add(oCellElement)
            Next
            Return oElement
        End Function

        Friend Sub FromXml(ByVal oElement As XElement)
            m_Name = CStr(oElement.Attribute("Name"))
            For Each oCellElement As XElement In oElement.Elements("Cell")
                Dim oCell As Cell = GetCell(CInt(oCellElement.Attribute("Row")), CInt(oCellElement.Attribute("Column")), True)
                oCell.Value = CStr(oCellElement.Attribute("Value"))
                oCell.NumberFormat = CStr(oCellElement.Attribute("NumberFormat"))
                oCell.FontStyle = CStr(oCellElement.Attribute("FontStyle"))
                oCell.FontSize = CStr(oCellElement.Attribute("FontSize"))
            Next
        End Sub
    End Class

    ''' <summary>What one used cell holds; values as text.</summary>
    Friend Class Cell
        Friend Row As Integer
        Friend Column As Integer
        Friend Value As String
        Friend NumberFormat As String
        Friend FontStyle As String
        Friend FontSize As String
    End Class

    ''' <summary>How a range counts and indexes: by cell, by row or by column.</summary>
    Friend Enum RangeKind
        Cells
        Rows
        Columns
    End Enum

    ''' <summary>A block of a sheet's cells, from (Row1, Column1) to (Row2, Column2).</summary>
    Public Class Range

        Private ReadOnly m_Sheet As Worksheet
        Private ReadOnly m_Row1, m_Column1, m_Row2, m_Column2 As Integer
        Private ReadOnly m_Kind As RangeKind

        Friend Sub New(ByVal oSheet As Worksheet, ByVal iRow1 As Integer, ByVal iColumn1 As Integer,
                       ByVal iRow2 As Integer, ByVal iColumn2 As Integer, ByVal eKind As RangeKind)
            m_Sheet = oSheet
            m_Row1 = iRow1
            m_Column1 = iColumn1
            m_Row2 = iRow2
            m_Column2 = iColumn2
            m_Kind = eKind
        End Sub

        ''' <summary>
        ''' With a row and a column: that cell, counted from the range's first cell. With one index:
        ''' the range's row or column of that number, or for a block of cells its cell of that
        ''' number counted across then down. Setting it writes the value (as text) into the cell.
        ''' </summary>
        Default Public Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Object
            Get
                Dim iIndex As Integer = CInt(RowIndex)
                If ColumnIndex IsNot Nothing Then
                    Return CellAt(iIndex, CInt(ColumnIndex))
                End If
                Select Case m_Kind
                    Case RangeKind.Rows
                        Return New Range(m_Sheet, m_Row1 + iIndex - 1, m_Column1, m_Row1 + iIndex - 1, m_Column2, RangeKind.Cells)
                    Case RangeKind.Columns
                        Return New Range(m_Sheet, m_Row1, m_Column1 + iIndex - 1, m_Row2, m_Column1 + iIndex - 1, RangeKind.Cells)
                    Case Else
                        Dim iWidth As Integer = m_Column2 - m_Column1 + 1
                        Return CellAt((iIndex - 1) \ iWidth + 1, (iIndex - 1) Mod iWidth + 1)
                End Select
            End Get
            Set(ByVal value As Object)
                Dim oRange As Range = Item(RowIndex, ColumnIndex)
                For Each oCell As Cell In oRange.UsedCells(True)
                    oCell.Value = If(value Is Nothing, Nothing, Convert.ToString(value, CultureInfo.InvariantCulture))
                Next
            End Set
        End Property

        Private Function CellAt(ByVal iRow As Integer, ByVal iColumn As Integer) As Range
            Return New Range(m_Sheet, m_Row1 + iRow - 1, m_Column1 + iColumn - 1, m_Row1 + iRow - 1, m_Column1 + iColumn - 1, RangeKind.Cells)
        End Function

        ''' <summary>The same cells, counted and indexed by cell.</summary>
        Public ReadOnly Property Cells As Range
            Get
                Return New Range(m_Sheet, m_Row1, m_Column1, m_Row2, m_Column2, RangeKind.Cells)
            End Get
        End Property

        ''' <summary>The same cells, counted and indexed by row.</summary>
        Public ReadOnly Property Rows As Range
            Get
                Return New Range(m_Sheet, m_Row1, m_Column1, m_Row2, m_Column2, RangeKind.Rows)
            End Get
        End Property

        ''' <summary>The same cells, counted and indexed by column.</summary>
        Public ReadOnly Property Columns As Range
            Get
                Return New Range(m_Sheet, m_Row1, m_Column1, m_Row2, m_Column2, RangeKind.Columns)
            End Get
        End Property

        ''' <summary>The whole sheet rows that the range's rows are, indexed by row.</summary>
        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(m_Sheet, m_Row1, 1, m_Row2, Worksheet.ColumnLimit, RangeKind.Rows)
            End Get
        End Property

        ''' <summary>The number of cells, rows or columns, as the range counts.</summary>
        Public ReadOnly Property Count As Integer
            Get
                Select Case m_Kind
                    Case RangeKind.Rows
                        Return m_Row2 - m_Row1 + 1
                    Case RangeKind.Columns
                        Return m_Column2 - m_Column1 + 1
                    Case Else
                        Return (m_Row2 - m_Row1 + 1) * (m_Column2 - m_Column1 + 1)
                End Select
            End Get
        End Property

        ''' <summary>
        ''' One cell: its value (Nothing when empty). Several: a 1-based two-dimensional array
        ''' (rows, columns) of their values.
        ''' </summary>
        Public ReadOnly Property Value As Object
            Get
                If m_Row1 = m_Row2 AndAlso m_Column1 = m_Column2 Then
                    Dim oCell As Cell = m_Sheet.GetCell(m_Row1, m_Column1, False)
                    Return If(oCell Is Nothing, Nothing, oCell.Value)
                End If
                Dim oValues As Array = Array.CreateInstance(GetType(Object), {m_Row2 - m_Row1 + 1, m_Column2 - m_Column1 + 1}, {1, 1})
                For Each oCell As Cell In UsedCells(False)
                    oValues.SetValue(oCell.Value, oCell.Row - m_Row1 + 1, oCell.Column - m_Column1 + 1)
                Next
                Return oValues
            End Get
        End Property

        Public Property NumberFormat As Object
            Get
                Return FirstCellSetting(Function(c) c.NumberFormat)
            End Get
            Set(ByVal value As Object)
                For Each oCell As Cell In UsedCells(True)
                    oCell.NumberFormat = CStr(value)
                Next
            End Set
        End Property

        ''' <summary>The number format as written in the user's language; kept as NumberFormat.</summary>
        Public Property NumberFormatLocal As Object
            Get
                Return NumberFormat
            End Get
            Set(ByVal value As Object)
                NumberFormat = value
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        ''' <summary>The stand-in keeps no column widths (nothing reads them): nothing to fit.</summary>
        Public Sub AutoFit()
        End Sub

        ''' <summary>
        ''' The range's cells that are used, or with bCreate every cell of the range made used.
        ''' </summary>
        Friend Function UsedCells(ByVal bCreate As Boolean) As List(Of Cell)
            Dim oCells As New List(Of Cell)
            For iRow As Integer = m_Row1 To m_Row2
                For iColumn As Integer = m_Column1 To m_Column2
                    Dim oCell As Cell = m_Sheet.GetCell(iRow, iColumn, bCreate)
                    If oCell IsNot Nothing Then oCells.Add(oCell)
                Next
            Next
            Return oCells
        End Function

        Friend Function FirstCellSetting(ByVal getSetting As Func(Of Cell, String)) As String
            Dim oCell As Cell = m_Sheet.GetCell(m_Row1, m_Column1, False)
            Return If(oCell Is Nothing, Nothing, getSetting(oCell))
        End Function
    End Class

    ''' <summary>The font of a range's cells.</summary>
    Public Class Font

        Private ReadOnly m_Range As Range

        Friend Sub New(ByVal oRange As Range)
            m_Range = oRange
        End Sub

        Public Property FontStyle As Object
            Get
                Return m_Range.FirstCellSetting(Function(c) c.FontStyle)
            End Get
            Set(ByVal value As Object)
                For Each oCell As Cell In m_Range.UsedCells(True)
                    oCell.FontStyle = CStr(value)
                Next
            End Set
        End Property

        Public Property Size As Object
            Get
                Return m_Range.FirstCellSetting(Function(c) c.FontSize)
            End Get
            Set(ByVal value As Object)
                For Each oCell As Cell In m_Range.UsedCells(True)
                    oCell.FontSize = Convert.ToString(value, CultureInfo.InvariantCulture)
                Next
            End Set
        End Property
    End Class

End Namespace
