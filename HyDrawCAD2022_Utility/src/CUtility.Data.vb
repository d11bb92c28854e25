Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' What the data interface asks of CUtility: the drawing's unit system, the active drawing,
''' where component data lives and the proxy for the online catalogue.
''' </summary>
Partial Public Class CUtility

    ''' <summary>
    ''' The active drawing, or Nothing when none is open.
    ''' </summary>
    Public Shared Function getCurrentDocument() As Document
        Return Core.Application.DocumentManager.MdiActiveDocument
    End Function

    ''' <summary>
    ''' True when component data is the user's local database, False for a corporate one.
    ''' Setting "IsLocalData"; default True.
    ''' </summary>
    Public ReadOnly Property IsLocalData As Boolean
        Get
            Return CBool(ReadSetting("IsLocalData", "True"))
        End Get
    End Property

    ''' <summary>
    ''' The stored proxy settings (settings "ProxyURL", "ProxyPort", "ProxyUserName",
    ''' "ProxyPassword", "IsNetworkProxy", "UseSharedCredentials"); an argument keeps its value
    ''' where nothing is stored.
    ''' </summary>
    Public Sub ReadProxySettings(ByRef NetURL As String, ByRef Port As String, ByRef UserName As String, ByRef Password As String, ByRef IsNetworkProxy As Boolean, ByRef UseSharedCredentials As Boolean)
        NetURL = ReadSetting("ProxyURL", NetURL)
        Port = ReadSetting("ProxyPort", Port)
        UserName = ReadSetting("ProxyUserName", UserName)
        Password = ReadSetting("ProxyPassword", Password)
        IsNetworkProxy = CBool(ReadSetting("IsNetworkProxy", IsNetworkProxy.ToString()))
        UseSharedCredentials = CBool(ReadSetting("UseSharedCredentials", UseSharedCredentials.ToString()))
    End Sub

End Class
