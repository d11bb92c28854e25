Imports System.IO

''' <summary>The settings part 007 reads at start-up.</summary>
Partial Public Class CUtility

    ''' <summary>
    ''' Folder of the settings shared by all users (Config.xml: the data permissions). Setting
    ''' "GlobalSettingsPath"; default ProgramFolder\Global.
    ''' </summary>
    Public ReadOnly Property GlobalSettingsPath As String
        Get
            Return ReadSetting("GlobalSettingsPath", Path.Combine(ProgramFolder, "Global"))
        End Get
    End Property

    ''' <summary>
    ''' Set by the installer; the first start after an installation reads it and clears it. Setting
    ''' "IsNewlyInstalled"; default False.
    ''' </summary>
    Public Property IsNewlyInstalled As Boolean
        Get
            Return String.Equals(ReadSetting("IsNewlyInstalled", "False"), "True", StringComparison.OrdinalIgnoreCase)
        End Get
        Set(ByVal value As Boolean)
            WriteSetting("IsNewlyInstalled", value.ToString())
        End Set
    End Property

    ''' <summary>The drawing settings of the active drawing (see ReadData).</summary>
    Public Function ReadDataFromActiveDocument() As Settings
        Return ReadData(Nothing)
    End Function

End Class
