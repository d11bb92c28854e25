Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows

''' <summary>
''' The ISO building blocks palette of the symbol editor. Part 007 loads it when a symbol is opened
''' for editing and the drawing settings ask for it, and hides it when the editing ends, for a
''' subsystem, and at start-up; the symbol editor's Building Blocks button runs the
''' ISOBuildingBlocks command, which loads it.
''' </summary>
Public Class VESTCommands

    ''' <summary>The palette set; Nothing until the palette is first loaded.</summary>
    Public Shared ISOBuilingBlocksPaletteSet As PaletteSet

    ''' <summary>The ISOBuildingBlocks command: loads and shows the palette.</summary>
    <CommandMethod("ISOBuildingBlocks")>
    Public Shared Sub ISOBuildingBlocks()
        LoadISOBuildingBlocks()
    End Sub

    ''' <summary>Creates the palette set once and shows it.</summary>
    Public Shared Sub LoadISOBuildingBlocks()
        If ISOBuilingBlocksPaletteSet Is Nothing Then
            ISOBuilingBlocksPaletteSet = New PaletteSet("ISO Building Blocks", "ISOBuildingBlocks", New Guid("0C7B5E21-4F3D-4A8E-B1D2-93E6A7F40B15"))
            ISOBuilingBlocksPaletteSet.Add("ISO Building Blocks", New ListView With {.Name = "lvwBuildingBlocks"})
        End If
        ISOBuilingBlocksPaletteSet.Visible = True
    End Sub

    ''' <summary>Hides the palette if it was loaded.</summary>
    Public Shared Sub HideISOBuildingBlocks()
        If ISOBuilingBlocksPaletteSet IsNot Nothing Then ISOBuilingBlocksPaletteSet.Visible = False
    End Sub

End Class
