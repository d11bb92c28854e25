Imports System.IO
Imports System.Xml.Linq

''' <summary>
''' The program's shared utility: product facts, settings and paths that the parts read.
''' Its settings are kept as name/value pairs in Settings.xml under the program's folder in the
''' user's local application data, so a new CUtility reads back what an earlier one wrote.
''' </summary>
Public Class CUtility

    ''' <summary>
    ''' The release of the product, shown in window captions.
    ''' </summary>
    Public ReadOnly Property ReleaseYear As String
        Get
            Return "2022"
        End Get
    End Property

    ''' <summary>
    ''' The program's folder in the user's local application data (the start-up writes its
    ''' templates below it too).
    ''' </summary>
    Friend Shared ReadOnly Property ProgramFolder As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Fabrikam", "HyDraw CAD 2022", "R2022")
        End Get
    End Property

    Private Shared ReadOnly Property SettingsFile As String
        Get
            Return Path.Combine(ProgramFolder, "Settings.xml")
        End Get
    End Property

    ''' <summary>
    ''' The stored value of a setting, or defaultValue when none is stored.
    ''' </summary>
    Friend Shared Function ReadSetting(ByVal name As String, ByVal defaultValue As String) As String
        If Not File.Exists(SettingsFile) Then Return defaultValue
        Dim oSetting As XElement = XDocument.Load(SettingsFile).Root.Elements("Setting").FirstOrDefault(Function(e) CStr(e.Attribute("Name")) = name)
        If oSetting Is Nothing Then Return defaultValue
        Return oSetting.Value
    End Function

    ''' <summary>
    ''' Stores a setting, replacing its earlier value.
    ''' </summary>
    Friend Shared Sub WriteSetting(ByVal name As String, ByVal value As String)
        Directory.CreateDirectory(ProgramFolder)
        Dim oDoc As XDocument = If(File.Exists(SettingsFile), XDocument.Load(SettingsFile), New XDocument(New XElement("Settings")))
        Dim oSetting As XElement = oDoc.Root.Elements("Setting").FirstOrDefault(Function(e) CStr(e.Attribute("Name")) = name)
        If oSetting Is Nothing Then
            oSetting = New XElement("Setting", New XAttribute("Name", name))
            oDoc.Root.Add(oSetting)
        End If
        oSetting.Value = If(value, String.Empty)
        oDoc.Save(SettingsFile)
    End Sub

End Class
