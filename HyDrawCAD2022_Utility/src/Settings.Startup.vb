Imports System.IO

''' <summary>
''' The drawing settings that part 007 reads: how connections are made, which palettes open with
''' the drawing, the application, symbol colours and the title-block templates.
''' </summary>
Partial Public Class Settings

    ''' <summary>0: connection lines join the ports they end on (Auto Connect); 1: manual.</summary>
    Public Property IsManualConnection As Integer = 0
    Public Property PropertyManagerLoadAtStartup As Boolean
    Public Property ExplorerLoadAtStartup As Boolean
    ''' <summary>The ISO building blocks palette opens with the symbol editor.</summary>
    Public Property ISOElementLoadAtStartup As Boolean
    ''' <summary>
    ''' The application (Hydraulic, Pneumatic, Electrical) the drawing's symbols and lines are for,
    ''' kept as Application and read as Settings.Application (see SettingsExtensions).
    ''' </summary>
    <System.Xml.Serialization.XmlElement("Application")>
    Public Property SchematicApplication As String = "Hydraulic"
    ''' <summary>Symbols follow the colours of their layers (the layer settings are taken anew after -LAYER).</summary>
    Public Property ChangeSymbolColor As Boolean = True
    ''' <summary>The folder of the title-block templates (HyDraw Imperial.dwt, HyDraw Metric.dwt).</summary>
    Public Property TitleBlockPath As String = Path.Combine(CUtility.ProgramFolder, "enu", "Template")

End Class

Namespace Extensions

    ''' <summary>
    ''' Settings.Application as parts 003 and 007 read it (they import this namespace in their
    ''' projects). It is an extension in a namespace of its own, because a member named Application
    ''' of Settings, or of a module of the library's namespace, makes the host's Application
    ''' ambiguous where files import those (part 007 imports Settings).
    ''' </summary>
    Public Module SettingsExtensions

        <System.Runtime.CompilerServices.Extension>
        Public Function Application(ByVal oSettings As Settings) As String
            Return oSettings.SchematicApplication
        End Function

    End Module

End Namespace
