''' <summary>
''' A window known only by its handle, to own a dialog: ShowDialog(New GetWindow(hWnd)).
''' </summary>
Friend Class GetWindow
    Implements IWin32Window

    Private ReadOnly hWnd As IntPtr

    Public Sub New(ByVal Handle As Long)
        hWnd = New IntPtr(Handle)
    End Sub

    Public ReadOnly Property Handle As IntPtr Implements IWin32Window.Handle
        Get
            Return hWnd
        End Get
    End Property

End Class
