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
    ''' <summary>The application of the schematic: Hydraulic, Pneumatic or Electrical (read as Application, see SettingsExtensions).</summary>
    Public Property SchematicApplication As String = "Hydraulic"
    ''' <summary>Symbols follow the colours of their layers (the layer settings are taken anew after -LAYER).</summary>
    Public Property ChangeSymbolColor As Boolean = True
    ''' <summary>The folder of the title-block templates (HyDraw Imperial.dwt, HyDraw Metric.dwt).</summary>
    Public Property TitleBlockPath As String = Path.Combine(CUtility.ProgramFolder, "enu", "Template")

End Class

Namespace Extensions

    ''' <summary>
    ''' Settings.Application as part 007 reads it (007 imports this namespace in its project). It is
    ''' an extension in a namespace of its own, because a member named Application of Settings, or of
    ''' a module of the library's namespace, would make the host's Application ambiguous where files
    ''' import those.
    ''' </summary>
    Public Module SettingsExtensions

        <System.Runtime.CompilerServices.Extension>
        Public Function Application(ByVal oSettings As Settings) As String
            Return oSettings.SchematicApplication
        End Function

    End Module

End Namespace
