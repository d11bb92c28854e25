' Checks that ResManager looks up strings for the thread's UI culture, falling back to English
' text, and that it relabels a form's caption and nested controls. InCulture switches the culture
' for a single call only, so no test leaks its culture into another.
Imports System.Globalization
Imports System.Threading
Imports VestLocalization
Imports Xunit

Public Class ResManagerTests

    Private Shared Function InCulture(Of T)(ByVal name As String, ByVal work As Func(Of T)) As T
        Dim saved As CultureInfo = Thread.CurrentThread.CurrentUICulture
        Thread.CurrentThread.CurrentUICulture = New CultureInfo(name)
        Try
            Return work()
        Finally
            ' Restoring in Finally puts the saved culture back even when the work throws.
            Thread.CurrentThread.CurrentUICulture = saved
        End Try
    End Function

    <Fact>
    Public Sub GetStringFallsBackToEnglishForACultureWithoutItsOwnResource()
        Dim oRes As New ResManager
        Assert.Equal("Enter port number", InCulture("it-IT", Function() oRes.GetString("EnterPortNumber")))
        Assert.Equal("it-IT", InCulture("it-IT", Function() oRes.GetCurrentCulture().ToString()))
        ' This runs in the runner's own culture; an unknown key yields Nothing, not the key
        ' itself.
        Assert.Null(oRes.GetString("NoSuchKey"))
    End Sub

    <Fact>
    Public Sub UpdateFromResourceFileRelabelsCaptionAndNestedControlsByTheirKeys()
        Dim oRes As New ResManager
        Dim form As New Form With {.Text = "  Server Name/IP Address"}
        Dim group As New GroupBox With {.Text = "Let's draw a hexagon"}
        Dim label As New Label With {.Text = "cloud license server instance id"}
        group.Controls.Add(label)
        form.Controls.Add(group)
        Dim caption As String = form.Text
        ' The test expects the caption variable to come back changed, so it must be passed by
        ' reference. The label's text shows the lookup reaches controls inside the group.
        oRes.UpdateFromResourceFile(form.Controls, caption)
        Assert.Equal("Server Name/IP Address", caption)
        Assert.Equal("Let's draw a hexagon", group.Text)
        Assert.Equal("Cloud license server instance id", label.Text)
        form.Dispose()
    End Sub

End Class
