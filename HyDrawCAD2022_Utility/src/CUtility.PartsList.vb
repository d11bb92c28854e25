Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' What the parts list (part 001) asks of CUtility: its list formats file, screen scaling of
''' window sizes and a blank for a database NULL.
''' </summary>
Partial Public Class CUtility

    ''' <summary>
    ''' The file of the list formats (the parts list's columns, heading, text sizes, Excel
    ''' template and start cell), ListsSettings.xml in LocalSettingsPath.
    ''' </summary>
    Public ReadOnly Property ListsSettingsFile As String
        Get
            Return UserSettingsFile("ListsSettings.xml")
        End Get
    End Property

    ''' <summary>
    ''' A pixel size given for 96 DPI, scaled to the DPI of the control's screen (144 DPI: 29
    ''' becomes 43.5); the size itself without a control.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal oControl As Control) As Double
        If oControl Is Nothing Then Return Value
        Using g As Graphics = oControl.CreateGraphics()
            Return Value * g.DpiX / 96
        End Using
    End Function

    ''' <summary>
    ''' "" for Nothing or a database NULL, otherwise the value itself.
    ''' </summary>
    Public Function isNullThenBlank(ByVal oValue As Object) As Object
        If oValue Is Nothing OrElse IsDBNull(oValue) Then Return String.Empty
        Return oValue
    End Function

    ''' <summary>
    ''' A settings file of that name in LocalSettingsPath. Where the user has none yet, the one
    ''' shipped in the Settings folder beside this assembly is copied there first.
    ''' </summary>
    Private Function UserSettingsFile(ByVal sName As String) As String
        Dim sFile As String = Path.Combine(LocalSettingsPath, sName)
        Dim sShipped As String = Path.Combine(Path.GetDirectoryName(GetType(CUtility).Assembly.Location), "Settings", sName)
        If Not File.Exists(sFile) AndAlso File.Exists(sShipped) Then
            Directory.CreateDirectory(Path.GetDirectoryName(sFile))
            File.Copy(sShipped, sFile)
        End If
        Return sFile
    End Function

End Class
