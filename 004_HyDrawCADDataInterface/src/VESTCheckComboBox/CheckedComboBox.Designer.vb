Namespace VESTCheckComboBox
    Partial Class CheckedComboBox
        Inherits ComboBox

        ''' <summary>
        ''' Event dispose for the control removing all controls.
        ''' </summary>
        ''' <param name="disposing">Determines of the control is being
        ''' disposed by the user.</param>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

#Region " Windows Form Designer generated code "
        ' ***************************************************
        ' You can leave or delete the following code related 
        ' to components, which can be generated with 
        ' mouse control in Visual Studio IDE.
        ' ***************************************************

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer = Nothing

        ''' <summary>
        ''' Required method for Designer support - do not modify
        ''' the contents of this method with the code editor.
        ''' </summary>
        Private Sub InitializeComponent()
            Me.SuspendLayout()
            '
            'CheckedComboBox
            '
            Me.ResumeLayout(False)
        End Sub
#End Region

    End Class
End Namespace
