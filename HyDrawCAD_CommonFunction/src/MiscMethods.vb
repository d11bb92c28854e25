Imports Autodesk.AutoCAD.ApplicationServices

''' <summary>
''' Small helpers around the host's command line.
''' </summary>
Public Module MiscMethods

    ''' <summary>
    ''' Shows the command prompt again on the active document's command line (after a window of
    ''' the program placed things in the drawing outside a command).
    ''' </summary>
    Public Sub acedPostCommandPrompt()
        Dim oDocument As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        If oDocument Is Nothing Then Exit Sub
        oDocument.Editor.WriteMessage(vbLf & "Command: ")
    End Sub

End Module
