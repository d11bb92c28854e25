' The start program of the AutoCAD host stand-in (to be written): loads the plug-in assemblies and
' reads typed commands.
Module Program
    Sub Main(ByVal args As String())
    End Sub
End Module
