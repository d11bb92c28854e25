Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows

''' <summary>
''' The library explorer: a palette set listing the symbols (block definitions) of the active
''' drawing. Part 007 opens it at start-up or for a new drawing when the drawing settings ask for
''' it (LoadLibraryExplorer, or the LIBRARYEXPLORER command it queues), refreshes it with the
''' ribbon, updates its state after every command and on a document switch, and hides it when the
''' program ends.
''' </summary>
Public Class VESTCommands

    ''' <summary>The palette set; Nothing until the explorer is first loaded.</summary>
    Public Shared LibraryExplorerPaletteSet As PaletteSet
    Private Shared lstSymbols As ListBox

    ''' <summary>The LIBRARYEXPLORER command: loads and shows the explorer.</summary>
    <CommandMethod("LibraryExplorer")>
    Public Shared Sub LibraryExplorer()
        LoadLibraryExplorer()
    End Sub

    ''' <summary>Creates the palette set once, fills it from the active drawing and shows it.</summary>
    Public Shared Sub LoadLibraryExplorer()
        If LibraryExplorerPaletteSet Is Nothing Then
            lstSymbols = New ListBox With {.Name = "lstSymbols", .Sorted = True}
            LibraryExplorerPaletteSet = New PaletteSet("Library Explorer", "LibraryExplorer", New Guid("6A1F3C52-8E0B-4D4B-9F0A-2B7D61C4E3A9"))
            LibraryExplorerPaletteSet.Add("Symbols", lstSymbols)
        End If
        UpdateLibraryExplorer(True)
        LibraryExplorerPaletteSet.Visible = True
    End Sub

    ''' <summary>
    ''' Refreshes the explorer: with RefreshList True the symbol list is read again from the active
    ''' drawing; the button state is updated either way.
    ''' </summary>
    Public Shared Sub UpdateLibraryExplorer(ByVal RefreshList As Boolean)
        If LibraryExplorerPaletteSet Is Nothing Then Exit Sub
        If RefreshList Then
            lstSymbols.Items.Clear()
            Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
            If oDoc IsNot Nothing Then
                Using acTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
                    Dim oBlkTbl As BlockTable = acTrans.GetObject(oDoc.Database.BlockTableId, OpenMode.ForRead)
                    For Each oId As ObjectId In oBlkTbl
                        Dim oBlkRec As BlockTableRecord = acTrans.GetObject(oId, OpenMode.ForRead)
                        ' Layouts and anonymous blocks have names starting with *.
                        If Not oBlkRec.Name.StartsWith("*") Then lstSymbols.Items.Add(oBlkRec.Name)
                    Next
                    acTrans.Commit()
                End Using
            End If
        End If
        UpdateButtonState()
    End Sub

    ''' <summary>The explorer can be used only while a drawing is open.</summary>
    Public Shared Sub UpdateButtonState()
        If LibraryExplorerPaletteSet Is Nothing Then Exit Sub
        lstSymbols.Enabled = Application.DocumentManager.MdiActiveDocument IsNot Nothing
    End Sub

    ''' <summary>Hides the explorer if it was loaded.</summary>
    Public Shared Sub PalleteHide()
        If LibraryExplorerPaletteSet IsNot Nothing Then LibraryExplorerPaletteSet.Visible = False
    End Sub

End Class
