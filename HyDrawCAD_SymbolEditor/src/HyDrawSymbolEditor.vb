Imports Autodesk.AutoCAD.Windows

''' <summary>
''' The symbol editor palette. Part 007 loads it on every ribbon layout update while a symbol is
''' open in the block editor for a symbol-editing session, with that session's values from the
''' drawing's AddEditType record, and hides it in any other block-editor session and outside the
''' block editor.
''' </summary>
Public Class HyDrawSymbolEditor

    ''' <summary>The palette set; Nothing until the editor is first loaded.</summary>
    Public Shared SymbolEditorPaletteSet As PaletteSet
    Private Shared lvwSession As ListView

    ''' <summary>
    ''' Shows the palette with the editing session: the parent symbol's id, the edit type (1 edit
    ''' master, 2 add master, 3 edit symbol, 4 build symbol, as 007 numbers them), the library type
    ''' and the number of nested blocks still to edit. Called again for the same session, it only
    ''' rewrites the values.
    ''' </summary>
    Public Shared Sub LoadSymbolEditor(ByVal ParentSymbolId As String, ByVal EditType As String, ByVal LibraryType As String, ByVal NestedBlockCount As Integer)
        If SymbolEditorPaletteSet Is Nothing Then
            lvwSession = New ListView With {.Name = "lvwSession", .View = View.Details, .FullRowSelect = True}
            lvwSession.Columns.Add("Property", 120)
            lvwSession.Columns.Add("Value", 150)
            SymbolEditorPaletteSet = New PaletteSet("Symbol Editor", New Guid("3E9D0A47-6C21-4B8F-A5E3-7D14C2B9F086"))
            SymbolEditorPaletteSet.Add("Symbol", lvwSession)
        End If
        Dim sEditType As String = EditType
        Select Case EditType
            Case "1" : sEditType = "Edit master"
            Case "2" : sEditType = "Add master"
            Case "3" : sEditType = "Edit symbol"
            Case "4" : sEditType = "Build symbol"
        End Select
        Dim aValues As String(,) = {{"Parent symbol", ParentSymbolId}, {"Edit type", sEditType},
                                    {"Library type", LibraryType}, {"Nested blocks", CStr(NestedBlockCount)}}
        lvwSession.Items.Clear()
        For i As Integer = 0 To aValues.GetUpperBound(0)
            lvwSession.Items.Add(New ListViewItem(New String() {aValues(i, 0), aValues(i, 1)}))
        Next
        SymbolEditorPaletteSet.Visible = True
    End Sub

    ''' <summary>Hides the palette if it was loaded.</summary>
    Public Shared Sub PalleteHide()
        If SymbolEditorPaletteSet IsNot Nothing Then SymbolEditorPaletteSet.Visible = False
    End Sub

End Class
