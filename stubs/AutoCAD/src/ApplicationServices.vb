' Stand-in of the AutoCAD host's .NET API: the application object, its dialogs and main window.
' Plain behaviour that lets the plug-in's code run; it is not the host.

Namespace Autodesk.AutoCAD.ApplicationServices

    Public NotInheritable Class Application

        Private Sub New()
        End Sub

        Public Shared Function ShowModalDialog(ByVal formToShow As Form) As DialogResult
            Return formToShow.ShowDialog()
        End Function

        Public Shared Function ShowModalDialog(ByVal owner As IntPtr, ByVal formToShow As Form) As DialogResult
            Return formToShow.ShowDialog(If(owner = IntPtr.Zero, Nothing, Control.FromHandle(owner)))
        End Function

        Public Shared Function ShowModalDialog(ByVal owner As IWin32Window, ByVal formToShow As Form) As DialogResult
            Return formToShow.ShowDialog(owner)
        End Function

    End Class

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices.Core

    Public NotInheritable Class Application

        Private Sub New()
        End Sub

        Private Shared ReadOnly oMainWindow As New Autodesk.AutoCAD.Windows.Window

        Public Shared ReadOnly Property MainWindow As Autodesk.AutoCAD.Windows.Window
            Get
                Return oMainWindow
            End Get
        End Property

    End Class

End Namespace

Namespace Autodesk.AutoCAD.Windows

    ''' <summary>
    ''' The host's main window; the stand-in has none on screen, so its handle is zero and dialogs
    ''' shown over it have no owner.
    ''' </summary>
    Public Class Window

        Public ReadOnly Property Handle As IntPtr
            Get
                Return IntPtr.Zero
            End Get
        End Property

    End Class

End Namespace
