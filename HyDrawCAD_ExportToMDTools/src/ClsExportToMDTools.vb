Imports Autodesk.AutoCAD.Windows

''' <summary>
''' The export to the MD tools. Part 007 only asks whether its palette set exists when it refreshes
''' the ribbon; nothing in the program opens it, so it stays Nothing.
''' </summary>
Public Class ClsExportToMDTools

    ''' <summary>The export palette set; Nothing while the export is not open.</summary>
    Public Shared ExportToMDToolsPaletteSet As PaletteSet

End Class
