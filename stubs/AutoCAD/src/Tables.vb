' Stand-in of the AutoCAD host's .NET API, namespace Autodesk.AutoCAD.DatabaseServices (tables): the
' table entity with rows, columns, cells (value, colour, alignment, custom data) and table styles.
' Plain in-memory behaviour that lets the plug-in's code run; it is not the host.

Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports RtException = Autodesk.AutoCAD.Runtime.Exception

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum CellAlignment
        TopLeft = 1
        MiddleLeft = 4
        MiddleCenter = 5
        MiddleRight = 6
    End Enum

    Public Enum CellMargins
        Top = 1
        Left = 2
        Bottom = 4
        Right = 8
    End Enum

    <Flags>
    Public Enum RowType
        DataRow = 1
        TitleRow = 2
        HeaderRow = 4
    End Enum

    ''' <summary>What one cell, row or column of a table holds.</summary>
    Friend Class CellData
        Public Value As Object
        Public Color As Color
        Public Alignment As CellAlignment?
        Public TextHeight As Double?
        Public Style As String
        Public ReadOnly Custom As New Dictionary(Of String, Object)(StringComparer.Ordinal)
    End Class

    ''' <summary>A block of cells (rows top..bottom, columns left..right; -1 for all of a row or column).</summary>
    Public Class CellRange
        Friend ReadOnly Table As Table
        Public ReadOnly Property TopRow As Integer
        Public ReadOnly Property LeftColumn As Integer
        Public ReadOnly Property BottomRow As Integer
        Public ReadOnly Property RightColumn As Integer

        Friend Sub New(ByVal oTable As Table, ByVal iTop As Integer, ByVal iLeft As Integer, ByVal iBottom As Integer, ByVal iRight As Integer)
            Table = oTable
            TopRow = iTop : LeftColumn = iLeft : BottomRow = iBottom : RightColumn = iRight
        End Sub

        Public Shared Function Create(ByVal table As Table, ByVal topRow As Integer, ByVal leftColumn As Integer, ByVal bottomRow As Integer, ByVal rightColumn As Integer) As CellRange
            Return New CellRange(table, topRow, leftColumn, bottomRow, rightColumn)
        End Function

        ''' <summary>The cell at row and column (-1 for the whole row or column).</summary>
        Default Public ReadOnly Property Item(ByVal row As Integer, ByVal column As Integer) As Cell
            Get
                If row >= Table.RowCount OrElse column >= Table.ColumnCount OrElse row < -1 OrElse column < -1 Then Throw New RtException(ErrorStatus.InvalidIndex, row & "," & column)
                Return New Cell(Table, row, column)
            End Get
        End Property

        ''' <summary>The data holder of each addressed cell (a row or column range addresses its own holder).</summary>
        Friend Function Targets() As IEnumerable(Of CellData)
            If TopRow = BottomRow AndAlso LeftColumn = RightColumn Then Return {Table.Data(TopRow, LeftColumn)}
            Dim o As New List(Of CellData)
            For r = TopRow To BottomRow
                For c = LeftColumn To RightColumn
                    o.Add(Table.Data(r, c))
                Next
            Next
            Return o
        End Function

        Private ReadOnly Property First As CellData
            Get
                Return Targets().First()
            End Get
        End Property

        Public Property Alignment As CellAlignment
            Get
                Return Table.Effective(TopRow, LeftColumn, Function(d) If(d.Alignment.HasValue, CObj(d.Alignment.Value), Nothing), CellAlignment.TopLeft)
            End Get
            Set(ByVal value As CellAlignment)
                Table.AssertWrite()
                For Each d In Targets()
                    d.Alignment = value
                Next
            End Set
        End Property

        Public Property ContentColor As Color
            Get
                Return Table.Effective(TopRow, LeftColumn, Function(d) d.Color, Color.FromColorIndex(ColorMethod.ByBlock, 0))
            End Get
            Set(ByVal value As Color)
                Table.AssertWrite()
                For Each d In Targets()
                    d.Color = value
                Next
            End Set
        End Property

        Public Property TextHeight As Double
            Get
                Return Table.Effective(TopRow, LeftColumn, Function(d) If(d.TextHeight.HasValue, CObj(d.TextHeight.Value), Nothing), Table.StyleTextHeight())
            End Get
            Set(ByVal value As Double)
                Table.AssertWrite()
                For Each d In Targets()
                    d.TextHeight = value
                Next
            End Set
        End Property

        Public Property Style As String
            Get
                Return Table.Effective(TopRow, LeftColumn, Function(d) d.Style, "_DATA")
            End Get
            Set(ByVal value As String)
                Table.AssertWrite()
                For Each d In Targets()
                    d.Style = value
                Next
            End Set
        End Property

        Public Sub SetCustomData(ByVal key As String, ByVal data As Object)
            Table.AssertWrite()
            For Each d In Targets()
                d.Custom(key) = data
            Next
        End Sub

        ''' <summary>The custom data of the first cell; as the host, a key it does not hold is an error.</summary>
        Public Function GetCustomData(ByVal key As String) As Object
            Dim o As Object = Nothing
            If Not First.Custom.TryGetValue(key, o) Then Throw New RtException(ErrorStatus.KeyNotFound, key)
            Return o
        End Function
    End Class

    ''' <summary>One cell; with row or column -1 the whole column or row.</summary>
    Public Class Cell
        Inherits CellRange

        Friend Sub New(ByVal oTable As Table, ByVal iRow As Integer, ByVal iColumn As Integer)
            MyBase.New(oTable, iRow, iColumn, iRow, iColumn)
        End Sub

        Public Property Value As Object
            Get
                Return Table.Data(TopRow, LeftColumn).Value
            End Get
            Set(ByVal value As Object)
                Table.AssertWrite()
                Table.Data(TopRow, LeftColumn).Value = value
            End Set
        End Property

        Public Property TextString As String
            Get
                Return If(Value Is Nothing, "", Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture))
            End Get
            Set(ByVal value As String)
                Me.Value = value
            End Set
        End Property

        Public ReadOnly Property Contents As CellContentsCollection
            Get
                Return New CellContentsCollection(Me)
            End Get
        End Property
    End Class

    ''' <summary>The content of a cell (the stand-in holds one per cell).</summary>
    Public Class CellContent
        Private ReadOnly moCell As Cell

        Friend Sub New(ByVal oCell As Cell)
            moCell = oCell
        End Sub

        Public Property ContentColor As Color
            Get
                Return moCell.ContentColor
            End Get
            Set(ByVal value As Color)
                moCell.ContentColor = value
            End Set
        End Property
    End Class

    Public Class CellContentsCollection
        Private ReadOnly moCell As Cell

        Friend Sub New(ByVal oCell As Cell)
            moCell = oCell
        End Sub

        ''' <summary>
        ''' Only index 0 exists here, and the collection has no Add and no Count. AutoCAD's cell
        ''' contents collection can hold several contents in one cell and grows through Add.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As CellContent
            Get
                If index <> 0 Then Throw New RtException(ErrorStatus.InvalidIndex)
                Return New CellContent(moCell)
            End Get
        End Property
    End Class

    Public Class Row
        Inherits CellRange

        Friend Sub New(ByVal oTable As Table, ByVal iRow As Integer)
            MyBase.New(oTable, iRow, -1, iRow, -1)
        End Sub
    End Class

    Public Class Column
        Inherits CellRange

        Friend Sub New(ByVal oTable As Table, ByVal iColumn As Integer)
            MyBase.New(oTable, -1, iColumn, -1, iColumn)
        End Sub

        Public Property Width As Double
            Get
                Return Table.ColumnWidths(LeftColumn)
            End Get
            Set(ByVal value As Double)
                Table.AssertWrite()
                Table.ColumnWidths(LeftColumn) = value
            End Set
        End Property
    End Class

    ''' <summary>The rows or the columns of a table, made when asked for: the one body of both collections.</summary>
    Public MustInherit Class TableLineCollection(Of T)
        Private ReadOnly mfCount As Func(Of Integer)
        Private ReadOnly mfItem As Func(Of Integer, T)

        Friend Sub New(ByVal fCount As Func(Of Integer), ByVal fItem As Func(Of Integer, T))
            mfCount = fCount
            mfItem = fItem
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mfCount()
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                If index < 0 OrElse index >= Count Then Throw New RtException(ErrorStatus.InvalidIndex)
                Return mfItem(index)
            End Get
        End Property
    End Class

    Public Class RowsCollection
        Inherits TableLineCollection(Of Row)

        Friend Sub New(ByVal oTable As Table)
            MyBase.New(Function() oTable.RowCount, Function(i) New Row(oTable, i))
        End Sub
    End Class

    Public Class ColumnsCollection
        Inherits TableLineCollection(Of Column)

        Friend Sub New(ByVal oTable As Table)
            MyBase.New(Function() oTable.ColumnCount, Function(i) New Column(oTable, i))
        End Sub
    End Class

    ''' <summary>
    ''' A table placed at its top-left corner: rows downwards, columns to the right. A new table has one
    ''' row and one column. Cells hold a value, colour, alignment, text height, style and custom data.
    ''' </summary>
    Public Class Table
        Inherits BlockReference

        Friend ReadOnly RowHeights As New List(Of Double) From {0.3}
        Friend ReadOnly ColumnWidths As New List(Of Double) From {2.5}
        Private ReadOnly moCells As New Dictionary(Of Long, CellData)

        ''' <summary>
        ''' Setting TableStyle makes no write check here, where AutoCAD throws eNotOpenForWrite on a
        ''' table opened for read.
        ''' </summary>
        Public Property TableStyle As ObjectId

        Public Sub New()
        End Sub

        ''' <summary>As in the host, a table in a drawing has an anonymous block of its own (*T), made when first asked for.</summary>
        Public Overrides Property BlockTableRecord As ObjectId
            Get
                If mBlockId.IsNull AndAlso Database IsNot Nothing Then
                    Dim oBlock As New BlockTableRecord With {.Name = Database.AnonymousName("*T")}
                    Database.AddObject(oBlock, Database.BlockTableId, False)
                    Database.BlockTable.Records.Add(oBlock.ObjectId)
                    oBlock.CloseOpen()
                    mBlockId = oBlock.ObjectId
                End If
                Return mBlockId
            End Get
            Set(ByVal value As ObjectId)
                mBlockId = value
            End Set
        End Property

        Friend ReadOnly Property RowCount As Integer
            Get
                Return RowHeights.Count
            End Get
        End Property

        Friend ReadOnly Property ColumnCount As Integer
            Get
                Return ColumnWidths.Count
            End Get
        End Property

        ''' <summary>The holder of a cell, of a whole row (column -1), a whole column (row -1) or the table (-1,-1).</summary>
        Friend Function Data(ByVal r As Integer, ByVal c As Integer) As CellData
            Dim k = CLng(r) * 100000L + c
            Dim d As CellData = Nothing
            If Not moCells.TryGetValue(k, d) Then
                d = New CellData
                moCells(k) = d
            End If
            Return d
        End Function

        ''' <summary>A cell's setting, else its row's, its column's, the table's, else the default.</summary>
        Friend Function Effective(Of T)(ByVal r As Integer, ByVal c As Integer, ByVal oPick As Func(Of CellData, Object), ByVal oDefault As T) As T
            For Each k In New Integer()() {New Integer() {r, c}, New Integer() {r, -1}, New Integer() {-1, c}, New Integer() {-1, -1}}
                Dim o = oPick(Data(k(0), k(1)))
                If o IsNot Nothing Then Return CType(o, T)
            Next
            Return oDefault
        End Function

        Friend Function StyleTextHeight() As Double
            Dim o = TryCast(TableStyle.Target, TableStyle)
            Return If(o Is Nothing, 0.18, o.TextHeight(RowType.DataRow))
        End Function

        Public ReadOnly Property Cells As CellRange
            Get
                Return New CellRange(Me, 0, 0, RowCount - 1, ColumnCount - 1)
            End Get
        End Property

        Public ReadOnly Property Rows As RowsCollection
            Get
                Return New RowsCollection(Me)
            End Get
        End Property

        Public ReadOnly Property Columns As ColumnsCollection
            Get
                Return New ColumnsCollection(Me)
            End Get
        End Property

        Public ReadOnly Property Height As Double
            Get
                Return RowHeights.Sum()
            End Get
        End Property

        ''' <summary>Shifts the cell data of rows (or columns) at or after index by delta.</summary>
        Private Sub Shift(ByVal bRows As Boolean, ByVal index As Integer, ByVal delta As Integer)
            Dim oOld = moCells.ToList()
            moCells.Clear()
            For Each kv In oOld
                Dim r = CInt(Math.Floor((kv.Key + 50000L) / 100000.0)), c = CInt(kv.Key - r * 100000L)
                If bRows AndAlso r >= index Then
                    If delta < 0 AndAlso r < index - delta Then Continue For
                    r += delta
                ElseIf Not bRows AndAlso c >= index Then
                    If delta < 0 AndAlso c < index - delta Then Continue For
                    c += delta
                End If
                moCells(CLng(r) * 100000L + c) = kv.Value
            Next
        End Sub

        Public Sub InsertRows(ByVal row As Integer, ByVal height As Double, ByVal rows As Integer)
            AssertWrite()
            If row < 0 OrElse row > RowCount Then Throw New RtException(ErrorStatus.InvalidIndex)
            Shift(True, row, rows)
            For i = 1 To rows
                RowHeights.Insert(row, height)
            Next
        End Sub

        Public Sub InsertColumns(ByVal column As Integer, ByVal width As Double, ByVal columns As Integer)
            AssertWrite()
            If column < 0 OrElse column > ColumnCount Then Throw New RtException(ErrorStatus.InvalidIndex)
            Shift(False, column, columns)
            For i = 1 To columns
                ColumnWidths.Insert(column, width)
            Next
        End Sub

        ''' <summary>Grows each row to fit its text (height plus the style's margins).</summary>
        Public Sub GenerateLayout()
            Dim oStyle = TryCast(TableStyle.Target, TableStyle)
            Dim dMargin = If(oStyle Is Nothing, 0.06, oStyle.Margin(CellMargins.Top) + oStyle.Margin(CellMargins.Bottom)) / 2
            ' Each row here grows only to one line of its tallest cell's text height plus margins,
            ' and column widths and text length play no part. AutoCAD's layout wraps text that is
            ' wider than its column onto more lines and raises the row to fit them.
            For r = 0 To RowCount - 1
                Dim dNeed = 0.0
                For c = 0 To ColumnCount - 1
                    Dim h = New Cell(Me, r, c).TextHeight
                    dNeed = Math.Max(dNeed, h + 2 * dMargin)
                Next
                If RowHeights(r) < dNeed Then RowHeights(r) = dNeed
            Next
        End Sub

        Friend Overrides Function Outline() As List(Of Point3d())
            Dim ux = New Vector3d(Math.Cos(mRotation), Math.Sin(mRotation), 0), uy = New Vector3d(-Math.Sin(mRotation), Math.Cos(mRotation), 0)
            Dim p = mPosition, w = ColumnWidths.Sum(), h = Height
            Return New List(Of Point3d()) From {New Point3d() {p, p + ux * w, p + ux * w - uy * h, p - uy * h, p}}
        End Function

        Friend Overrides Sub Transform(ByVal m As Matrix3d)
            ' Only the insertion point and the rotation follow the matrix here, and row heights,
            ' column widths and text heights keep their values under a scaling matrix. AutoCAD
            ' scales the table's sizes with it.
            Dim x = m.ApplyVector(New Vector3d(Math.Cos(mRotation), Math.Sin(mRotation), 0))
            mPosition = mPosition.TransformBy(m)
            mRotation = Math.Atan2(x.Y, x.X)
        End Sub

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            MyBase.WriteXml(x)
            x.SetAttributeValue("style", DwgXml.IdText(TableStyle))
            x.Add(New XElement("Rows", String.Join(" ", RowHeights.Select(Function(d) DwgXml.Num(d)))))
            x.Add(New XElement("Columns", String.Join(" ", ColumnWidths.Select(Function(d) DwgXml.Num(d)))))
            For Each kv In moCells.OrderBy(Function(k) k.Key)
                Dim d = kv.Value
                If d.Value Is Nothing AndAlso d.Color Is Nothing AndAlso Not d.Alignment.HasValue AndAlso Not d.TextHeight.HasValue AndAlso d.Style Is Nothing AndAlso d.Custom.Count = 0 Then Continue For
                Dim r = CInt(Math.Floor((kv.Key + 50000L) / 100000.0)), c = CInt(kv.Key - r * 100000L)
                Dim e = New XElement("Cell", New XAttribute("row", r), New XAttribute("column", c))
                If d.Value IsNot Nothing Then e.Add(DwgXml.WriteObject("Value", d.Value))
                If d.Color IsNot Nothing Then e.SetAttributeValue("color", d.Color.ToString())
                If d.Alignment.HasValue Then e.SetAttributeValue("alignment", CInt(d.Alignment.Value))
                If d.TextHeight.HasValue Then e.SetAttributeValue("textheight", d.TextHeight.Value)
                If d.Style IsNot Nothing Then e.SetAttributeValue("cellstyle", d.Style)
                For Each c2 In d.Custom
                    Dim oData = DwgXml.WriteObject("Custom", c2.Value)
                    oData.SetAttributeValue("key", c2.Key)
                    e.Add(oData)
                Next
                x.Add(e)
            Next
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            MyBase.ReadXml(x, oMap)
            TableStyle = DwgXml.ReadId(CStr(x.Attribute("style")), oMap)
            RowHeights.Clear()
            RowHeights.AddRange(x.Element("Rows").Value.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) DwgXml.ParseNum(s)))
            ColumnWidths.Clear()
            ColumnWidths.AddRange(x.Element("Columns").Value.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) DwgXml.ParseNum(s)))
            moCells.Clear()
            For Each e In x.Elements("Cell")
                Dim d = Data(CInt(e.Attribute("row")), CInt(e.Attribute("column")))
                If e.Element("Value") IsNot Nothing Then d.Value = DwgXml.ReadObject(e.Element("Value"))
                If e.Attribute("color") IsNot Nothing Then d.Color = Color.Parse(CStr(e.Attribute("color")))
                If e.Attribute("alignment") IsNot Nothing Then d.Alignment = CType(CInt(e.Attribute("alignment")), CellAlignment)
                If e.Attribute("textheight") IsNot Nothing Then d.TextHeight = CDbl(e.Attribute("textheight"))
                d.Style = CStr(e.Attribute("cellstyle"))
                For Each c In e.Elements("Custom")
                    d.Custom(CStr(c.Attribute("key"))) = DwgXml.ReadObject(c)
                Next
            Next
        End Sub
    End Class

    ''' <summary>A table style: text style, text height and margins of each cell style.</summary>
    Public Class TableStyle
        Inherits DBObject

        Private ReadOnly moTextStyles As New Dictionary(Of String, ObjectId)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly moHeights As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly moMargins As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)

        Public Property Description As String = ""
        Public Property IsTitleSuppressed As Boolean

        Public ReadOnly Property Name As String
            Get
                ' The name here comes from the key of the owning dictionary and has no setter, so
                ' a style with no owning dictionary gives an empty string. AutoCAD's TableStyle
                ' holds a name of its own that can be set.
                Dim oDict = TryCast(mOwnerId.Target, DBDictionary)
                If oDict Is Nothing Then Return ""
                Return oDict.Entries.FirstOrDefault(Function(e) e.Value.Target Is Me).Key
            End Get
        End Property

        Private Shared Function StyleName(ByVal eRow As RowType) As String
            Return If(eRow = RowType.TitleRow, "_TITLE", If(eRow = RowType.HeaderRow, "_HEADER", "_DATA"))
        End Function

        Public ReadOnly Property TextStyle(ByVal cellStyle As String) As ObjectId
            Get
                Dim id As ObjectId = ObjectId.Null
                moTextStyles.TryGetValue(cellStyle, id)
                Return id
            End Get
        End Property

        ''' <summary>
        ''' SetTextStyle, SetTextHeight and SetMargin, like Description and IsTitleSuppressed, make
        ''' no write check here. They therefore change a style opened for read, where AutoCAD throws
        ''' eNotOpenForWrite.
        ''' </summary>
        Public Sub SetTextStyle(ByVal id As ObjectId, ByVal cellStyle As String)
            moTextStyles(cellStyle) = id
        End Sub

        Public Function TextHeight(ByVal rowType As RowType) As Double
            Dim d As Double
            Return If(moHeights.TryGetValue(StyleName(rowType), d), d, 0.18)
        End Function

        Public Sub SetTextHeight(ByVal height As Double, ByVal rowTypes As Integer)
            For Each e In {RowType.DataRow, RowType.TitleRow, RowType.HeaderRow}
                If (rowTypes And e) <> 0 Then moHeights(StyleName(e)) = height
            Next
        End Sub

        Public Function Margin(ByVal nMargin As CellMargins, Optional ByVal cellStyle As String = "_DATA") As Double
            Dim d As Double
            Return If(moMargins.TryGetValue(cellStyle & ":" & nMargin.ToString(), d), d, 0.06)
        End Function

        Public Sub SetMargin(ByVal nMargin As CellMargins, ByVal fMargin As Double, ByVal cellStyle As String)
            moMargins(cellStyle & ":" & nMargin.ToString()) = fMargin
        End Sub

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            x.SetAttributeValue("description", Description)
            x.SetAttributeValue("flags", If(IsTitleSuppressed, 1, 0))
            For Each kv In moTextStyles
                x.Add(New XElement("TextStyle", New XAttribute("cellstyle", kv.Key), New XAttribute("id", DwgXml.IdText(kv.Value))))
            Next
            For Each kv In moHeights
                x.Add(New XElement("TextHeight", New XAttribute("cellstyle", kv.Key), New XAttribute("value", kv.Value)))
            Next
            For Each kv In moMargins
                x.Add(New XElement("Margin", New XAttribute("key", kv.Key), New XAttribute("value", kv.Value)))
            Next
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            Description = CStr(x.Attribute("description"))
            Dim f = CInt(x.Attribute("flags"))
            IsTitleSuppressed = (f And 1) <> 0
            moTextStyles.Clear() : moHeights.Clear() : moMargins.Clear()
            For Each e In x.Elements("TextStyle")
                moTextStyles(CStr(e.Attribute("cellstyle"))) = DwgXml.ReadId(CStr(e.Attribute("id")), oMap)
            Next
            For Each e In x.Elements("TextHeight")
                moHeights(CStr(e.Attribute("cellstyle"))) = CDbl(e.Attribute("value"))
            Next
            For Each e In x.Elements("Margin")
                moMargins(CStr(e.Attribute("key"))) = CDbl(e.Attribute("value"))
            Next
        End Sub
    End Class

End Namespace
