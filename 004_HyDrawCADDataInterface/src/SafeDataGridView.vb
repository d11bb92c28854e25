Imports System.Windows.Forms

''' <summary>
''' DataGridView whose painting never lets an exception escape to the caller.
''' </summary>
Public Class SafeDataGridView
    Inherits DataGridView

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        ' Any exception from base painting is discarded, and Invalidate queues a fresh paint of
        ' the whole control.
        Try
            ' 正常執行 Paint
            MyBase.OnPaint(e)
        Catch ex As Exception
            ' 若發生例外，則強制重新繪製
            Me.Invalidate()
        End Try
    End Sub
End Class
