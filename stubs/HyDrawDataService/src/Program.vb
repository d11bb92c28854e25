' Stand-in of the online catalogue web service HyDrawDataService (the server; part 004's
' HyDrawDataServiceClient is its client). It hosts OnlineCatalogueService at the address of its
' .config (localhost) with the binding that part 004's HyDrawDataServiceClientConfigurator builds
' from its own .config (endpoint 0, wsHttpBinding 0): no security (Mono's WCF can't carry the
' real service's message security), so no account or certificate is checked.
'
' Usage: HyDrawDataService.exe [catalogue folder] [--rows file.sql] [--address url]
' The catalogue folder (default: Catalogue in the current folder) holds the catalogue database
' HyDrawData.db, made by part 002's data classes from part 002's scripts when missing. --rows runs
' the statements of a SQL file on the database first (each ends with ";" at a line end). --address
' listens at that address instead of the .config's. The service then answers until the program is
' stopped (Ctrl+C).

Imports System.Data.Odbc
Imports System.IO
Imports System.ServiceModel
Imports System.Threading

Module Program

    Function Main(ByVal args As String()) As Integer
        Dim sFolder As String = Path.GetFullPath("Catalogue")
        Dim sRows As String = Nothing
        Dim sAddress As String = System.Configuration.ConfigurationManager.AppSettings("Address")
        For i As Integer = 0 To args.Length - 1
            If args(i) = "--rows" AndAlso i < args.Length - 1 Then
                i += 1
                sRows = args(i)
            ElseIf args(i) = "--address" AndAlso i < args.Length - 1 Then
                i += 1
                sAddress = args(i)
            Else
                sFolder = Path.GetFullPath(args(i))
            End If
        Next
        Directory.CreateDirectory(sFolder)
        Using oData As New HyDrawDataManagerForApp.ComponentData(sFolder, Nothing, 0)
            If sRows IsNot Nothing Then RunStatements(oData.oConn, File.ReadAllText(sRows))
        End Using

        Dim oHost As New ServiceHost(New OnlineCatalogueService(sFolder))
        oHost.AddServiceEndpoint(GetType(HyDrawCAD_DataInterface.HyDrawDataService.IHyDrawDataService), ServiceBinding(), sAddress)
        oHost.Open()
        Console.WriteLine("HyDrawDataService: catalogue " & Path.Combine(sFolder, "HyDrawData.db") & ", listening on " & oHost.Description.Endpoints(0).Address.ToString())
        Thread.Sleep(Timeout.Infinite)
        Return 0
    End Function

    ''' <summary>
    ''' The binding of wsHttpBinding 0 in part 004's "HyDrawCAD DataInterface.dll.config": no
    ''' security, no reliable session, messages of any size; the rest as WSHttpBinding's defaults.
    ''' </summary>
    Private Function ServiceBinding() As WSHttpBinding
        Dim oBinding As New WSHttpBinding(SecurityMode.None, False) With {.MaxBufferPoolSize = Integer.MaxValue, .MaxReceivedMessageSize = Integer.MaxValue}
        oBinding.ReaderQuotas.MaxStringContentLength = Integer.MaxValue
        oBinding.ReaderQuotas.MaxArrayLength = Integer.MaxValue
        Return oBinding
    End Function

    ''' <summary>
    ''' Runs each statement of the SQL text (statements end with ";" at a line end; lines starting
    ''' with "--" are left out).
    ''' </summary>
    Private Sub RunStatements(ByVal oConn As OdbcConnection, ByVal sText As String)
        Dim oStatement As New Text.StringBuilder
        For Each sLine As String In sText.Split({vbLf}, StringSplitOptions.None)
            If sLine.Trim().StartsWith("--") Then Continue For
            oStatement.AppendLine(sLine)
            If sLine.TrimEnd().EndsWith(";") Then
                Using oCommand As New OdbcCommand(oStatement.ToString(), oConn)
                    oCommand.ExecuteNonQuery()
                End Using
                oStatement.Clear()
            End If
        Next
    End Sub

End Module
