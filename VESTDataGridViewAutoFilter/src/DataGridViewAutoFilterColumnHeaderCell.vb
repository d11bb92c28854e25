Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' A column header cell with a drop-down button that filters the grid's rows: the list offers
''' "(All)" and each distinct value of the column, and picking a value keeps only the rows that
''' hold it. The filters of all columns apply together, through the Filter of the grid's data
''' source (a BindingSource, DataView or DataTable). A click beside the button sorts the column.
''' </summary>
Public Class DataGridViewAutoFilterColumnHeaderCell
    Inherits DataGridViewColumnHeaderCell

    Private Const AllText As String = "(All)"
    Private Const ButtonWidth As Integer = 16

    ''' <summary>
    ''' The row filter expression of this column, empty when every row is shown.
    ''' </summary>
    Private sFilter As String = String.Empty

    ''' <summary>
    ''' Takes over the text, style and tooltip of the header cell it replaces.
    ''' </summary>
    Public Sub New(ByVal oHeaderCell As DataGridViewColumnHeaderCell)
        Me.New()
        Value = oHeaderCell.Value
        Style = oHeaderCell.Style
        ToolTipText = oHeaderCell.ToolTipText
        ContextMenuStrip = oHeaderCell.ContextMenuStrip
    End Sub

    Public Sub New()
    End Sub

    Public Overrides Function Clone() As Object
        Dim oClone As DataGridViewAutoFilterColumnHeaderCell = DirectCast(MyBase.Clone(), DataGridViewAutoFilterColumnHeaderCell)
        oClone.sFilter = sFilter
        Return oClone
    End Function

    Protected Overrides Sub OnDataGridViewChanged()
        If OwningColumn IsNot Nothing Then OwningColumn.SortMode = DataGridViewColumnSortMode.Programmatic
        MyBase.OnDataGridViewChanged()
    End Sub

    Protected Overrides Sub Paint(ByVal graphics As Drawing.Graphics, ByVal clipBounds As Drawing.Rectangle, ByVal cellBounds As Drawing.Rectangle, ByVal rowIndex As Integer, ByVal dataGridViewElementState As DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As DataGridViewCellStyle, ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, ByVal paintParts As DataGridViewPaintParts)
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, dataGridViewElementState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
        ControlPaint.DrawComboButton(graphics, ButtonBounds(cellBounds), If(sFilter = String.Empty, ButtonState.Flat, ButtonState.Checked))
    End Sub

    Private Shared Function ButtonBounds(ByVal cellBounds As Drawing.Rectangle) As Drawing.Rectangle
        Return New Drawing.Rectangle(cellBounds.Right - ButtonWidth - 2, cellBounds.Top + (cellBounds.Height - ButtonWidth) \ 2, ButtonWidth, ButtonWidth)
    End Function

    Protected Overrides Sub OnMouseDown(ByVal e As DataGridViewCellMouseEventArgs)
        Dim oCell As Drawing.Rectangle = DataGridView.GetCellDisplayRectangle(ColumnIndex, -1, False)
        If e.X >= oCell.Width - ButtonWidth - 2 Then
            ShowDropDownList()
        Else
            Dim eDirection As ListSortDirection = If(OwningColumn Is DataGridView.SortedColumn AndAlso DataGridView.SortOrder = SortOrder.Ascending, ListSortDirection.Descending, ListSortDirection.Ascending)
            DataGridView.Sort(OwningColumn, eDirection)
        End If
        MyBase.OnMouseDown(e)
    End Sub

    ''' <summary>
    ''' The filterable list behind the grid, or Nothing.
    ''' </summary>
    Private Shared Function FilterList(ByVal oGrid As DataGridView) As IBindingListView
        If oGrid Is Nothing Then Return Nothing
        If TypeOf oGrid.DataSource Is DataTable Then Return DirectCast(oGrid.DataSource, DataTable).DefaultView
        Return TryCast(oGrid.DataSource, IBindingListView)
    End Function

    ''' <summary>
    ''' Shows the list of the column's values below the header; picking one filters the rows.
    ''' </summary>
    Public Sub ShowDropDownList()
        Dim oList As IBindingListView = FilterList(DataGridView)
        If oList Is Nothing OrElse Not oList.SupportsFiltering Then Return
        Dim sColumn As String = OwningColumn.DataPropertyName
        ' The values are those of the rows that the other columns' filters leave.
        Dim sOwn As String = sFilter
        sFilter = String.Empty
        ApplyFilters(DataGridView)
        Dim oValues As New SortedSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
        For Each oItem As Object In oList
            Dim oValue As Object = TypeDescriptor.GetProperties(oItem).Find(sColumn, True)?.GetValue(oItem)
            If oValue IsNot Nothing AndAlso Not IsDBNull(oValue) Then oValues.Add(oValue.ToString())
        Next
        sFilter = sOwn
        ApplyFilters(DataGridView)

        Dim oBox As New ListBox With {.IntegralHeight = True}
        oBox.Items.Add(AllText)
        For Each sValue As String In oValues
            oBox.Items.Add(sValue)
        Next
        Dim oCell As Drawing.Rectangle = DataGridView.GetCellDisplayRectangle(ColumnIndex, -1, False)
        oBox.SetBounds(oCell.Left, oCell.Bottom, Math.Max(oCell.Width, 100), Math.Min(oBox.ItemHeight * (oBox.Items.Count + 1), DataGridView.ClientSize.Height - oCell.Bottom))
        Dim oGrid As DataGridView = DataGridView
        Dim Pick = Sub()
                       If oBox.SelectedIndex = 0 Then
                           sFilter = String.Empty
                       ElseIf oBox.SelectedIndex > 0 Then
                           sFilter = String.Format("Convert([{0}], 'System.String') = '{1}'", sColumn.Replace("]", "\]"), oBox.SelectedItem.ToString().Replace("'", "''"))
                       End If
                       oGrid.Controls.Remove(oBox)
                       ApplyFilters(oGrid)
                   End Sub
        AddHandler oBox.Click, Sub() Pick()
        AddHandler oBox.KeyDown, Sub(s, e)
                                     If e.KeyCode = Keys.Enter Then Pick()
                                     If e.KeyCode = Keys.Escape Then oGrid.Controls.Remove(oBox)
                                 End Sub
        AddHandler oBox.LostFocus, Sub() oGrid.Controls.Remove(oBox)
        oGrid.Controls.Add(oBox)
        oBox.Focus()
    End Sub

    ''' <summary>
    ''' Sets the data source's filter to the filters of all auto-filter columns together.
    ''' </summary>
    Private Shared Sub ApplyFilters(ByVal oGrid As DataGridView)
        Dim oList As IBindingListView = FilterList(oGrid)
        If oList Is Nothing Then Return
        Dim oFilters = oGrid.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) TryCast(c.HeaderCell, DataGridViewAutoFilterColumnHeaderCell)).
            Where(Function(h) h IsNot Nothing AndAlso h.sFilter <> String.Empty).Select(Function(h) "(" & h.sFilter & ")")
        Dim sFilter As String = String.Join(" AND ", oFilters)
        If sFilter = String.Empty Then oList.RemoveFilter() Else oList.Filter = sFilter
    End Sub

    ''' <summary>
    ''' "n of m records found" while a column filter is set, else an empty string.
    ''' </summary>
    Public Shared Function GetFilterStatus(ByVal oGrid As DataGridView) As String
        Dim oList As IBindingListView = FilterList(oGrid)
        If oList Is Nothing OrElse String.IsNullOrEmpty(oList.Filter) Then Return String.Empty
        Dim iAll As Integer
        If TypeOf oList Is DataView Then
            iAll = DirectCast(oList, DataView).Table.Rows.Count
        ElseIf TypeOf oList Is BindingSource AndAlso TypeOf DirectCast(oList, BindingSource).List Is DataView Then
            iAll = DirectCast(DirectCast(oList, BindingSource).List, DataView).Table.Rows.Count
        Else
            Return String.Empty
        End If
        Return String.Format("{0} of {1} records found", oList.Count, iAll)
    End Function

End Class
