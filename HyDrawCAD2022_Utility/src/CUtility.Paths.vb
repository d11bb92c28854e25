Imports System.IO

''' <summary>
''' The folders and files where the program keeps its data. Each path is a stored setting
''' (see ReadSetting) and defaults to a folder under ProgramFolder.
''' </summary>
Partial Public Class CUtility

    ''' <summary>
    ''' Folder of the data database (HyDrawData.db): units, component catalogue, connection and
    ''' port data. Setting "DataPath"; default ProgramFolder\Data.
    ''' </summary>
    Public ReadOnly Property DataPath As String
        Get
            Return ReadSetting("DataPath", Path.Combine(ProgramFolder, "Data"))
        End Get
    End Property

    ''' <summary>
    ''' Folder of the sub-systems database (SubSystems.db) and of the subsystem library (its MenuData
    ''' and Symbols folders). Setting "SubSystemDataPath"; default ProgramFolder\SubSystems.
    ''' </summary>
    Public ReadOnly Property SubSystemDataPath As String
        Get
            Return ReadSetting("SubSystemDataPath", Path.Combine(ProgramFolder, "SubSystems"))
        End Get
    End Property

    ''' <summary>
    ''' Folder that holds one folder per symbol library (each with MenuData and Symbols). Setting
    ''' "SymbolLibraryPath"; default ProgramFolder\Symbol Libraries.
    ''' </summary>
    Public ReadOnly Property SymbolLibraryPath As String
        Get
            Return ReadSetting("SymbolLibraryPath", Path.Combine(ProgramFolder, "Symbol Libraries"))
        End Get
    End Property

    ''' <summary>
    ''' Folder of the user's local settings files (e.g. OnlineDataAccessSettings.xml). Setting
    ''' "LocalSettingsPath"; default ProgramFolder\Settings.
    ''' </summary>
    Public ReadOnly Property LocalSettingsPath As String
        Get
            Return ReadSetting("LocalSettingsPath", Path.Combine(ProgramFolder, "Settings"))
        End Get
    End Property

    ''' <summary>
    ''' The file of the saved catalogue search criteria, SearchCriteria.xml in LocalSettingsPath
    ''' (the shipped one where the user has none yet).
    ''' </summary>
    Public ReadOnly Property SearchCriteriaSettingsFile As String
        Get
            Return UserSettingsFile("SearchCriteria.xml")
        End Get
    End Property

End Class
