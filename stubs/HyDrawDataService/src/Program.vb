' Stand-in of the online catalogue web service HyDrawDataService (the server; part 004's
' HyDrawDataServiceClient is its client). It hosts OnlineCatalogueService at the address of its
' .config (localhost) with the binding and message security that part 004's
' HyDrawDataServiceClientConfigurator builds from its own .config (endpoint 0, wsHttpBinding 0):
' user name and password checked by ServiceUser, the service certificate CN=HyDrawDataServiceCertificate.
'
' Usage: HyDrawDataService.exe [catalogue folder] [--rows file.sql]
' The catalogue folder (default: Catalogue in the current folder) holds the catalogue database
' HyDrawData.db, made by part 002's data classes from part 002's scripts when missing, and the
' certificate. --rows runs the statements of a SQL file on the database first (each ends with ";"
' at a line end). The service then answers until the program is stopped (Ctrl+C).

Imports System.Data.Odbc
Imports System.IdentityModel.Selectors
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.ServiceModel
Imports System.Threading

Module Program

    Function Main(ByVal args As String()) As Integer
        Dim sFolder As String = Path.GetFullPath("Catalogue")
        Dim sRows As String = Nothing
        For i As Integer = 0 To args.Length - 1
            If args(i) = "--rows" AndAlso i < args.Length - 1 Then
                i += 1
                sRows = args(i)
            Else
                sFolder = Path.GetFullPath(args(i))
            End If
        Next
        Directory.CreateDirectory(sFolder)
        Using oData As New HyDrawDataManagerForApp.ComponentData(sFolder, Nothing, 0)
            If sRows IsNot Nothing Then RunStatements(oData.oConn, File.ReadAllText(sRows))
        End Using

        Dim oHost As New ServiceHost(New OnlineCatalogueService(sFolder))
        oHost.AddServiceEndpoint(GetType(HyDrawCAD_DataInterface.HyDrawDataService.IHyDrawDataService), ServiceBinding(), System.Configuration.ConfigurationManager.AppSettings("Address"))
        oHost.Credentials.ServiceCertificate.Certificate = ServiceCertificate(sFolder)
        oHost.Credentials.UserNameAuthentication.UserNamePasswordValidationMode = Security.UserNamePasswordValidationMode.Custom
        oHost.Credentials.UserNameAuthentication.CustomUserNamePasswordValidator = New ServiceUser
        oHost.Open()
        Console.WriteLine("HyDrawDataService: catalogue " & Path.Combine(sFolder, "HyDrawData.db") & ", listening on " & oHost.Description.Endpoints(0).Address.ToString())
        Thread.Sleep(Timeout.Infinite)
        Return 0
    End Function

    ''' <summary>
    ''' The binding of wsHttpBinding 0 in part 004's "HyDrawCAD DataInterface.dll.config": message
    ''' security with user name credentials (the service's certificate negotiated, a security
    ''' context established), messages of any size; the rest as WSHttpBinding's defaults.
    ''' </summary>
    Private Function ServiceBinding() As WSHttpBinding
        Dim oBinding As New WSHttpBinding(SecurityMode.Message) With {.MaxBufferPoolSize = Integer.MaxValue, .MaxReceivedMessageSize = Integer.MaxValue}
        oBinding.ReaderQuotas.MaxStringContentLength = Integer.MaxValue
        oBinding.ReaderQuotas.MaxArrayLength = Integer.MaxValue
        oBinding.Security.Message.ClientCredentialType = MessageCredentialType.UserName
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

    ''' <summary>
    ''' The service certificate (subject CN=HyDrawDataServiceCertificate, the one part 004's
    ''' MyX509Validator accepts) from HyDrawDataServiceCertificate.pfx in the catalogue folder, made
    ''' there with openssl when missing (a self-signed certificate of this stand-in).
    ''' </summary>
    Private Function ServiceCertificate(ByVal sFolder As String) As X509Certificate2
        Dim sFile As String = Path.Combine(sFolder, "HyDrawDataServiceCertificate.pfx")
        If Not File.Exists(sFile) Then
            Dim sKey As String = Path.Combine(sFolder, "HyDrawDataServiceCertificate.key.pem")
            Dim sCertificate As String = Path.Combine(sFolder, "HyDrawDataServiceCertificate.pem")
            OpenSsl("req -x509 -newkey rsa:2048 -nodes -days 3650 -subj /CN=HyDrawDataServiceCertificate -keyout """ & sKey & """ -out """ & sCertificate & """")
            ' Mono reads PKCS#12 files protected with the older algorithms only.
            OpenSsl("pkcs12 -export -in """ & sCertificate & """ -inkey """ & sKey & """ -out """ & sFile & """ -passout pass: -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1")
        End If
        Return New X509Certificate2(sFile, "")
    End Function

    Private Sub OpenSsl(ByVal sArguments As String)
        Using oProcess As Process = Process.Start(New ProcessStartInfo("openssl", sArguments) With {.UseShellExecute = False, .RedirectStandardError = True})
            Dim sError As String = oProcess.StandardError.ReadToEnd()
            oProcess.WaitForExit()
            If oProcess.ExitCode <> 0 Then Throw New InvalidOperationException("openssl " & sArguments & ": " & sError)
        End Using
    End Sub

End Module

''' <summary>
''' Checks the user name and password that the clients send (part 004's HyDrawComponentDataService
''' sends one account) against the settings ServiceUserName and ServicePassword of the .config.
''' </summary>
Public Class ServiceUser
    Inherits UserNamePasswordValidator

    Public Overrides Sub Validate(ByVal userName As String, ByVal password As String)
        Dim oSettings = System.Configuration.ConfigurationManager.AppSettings
        If userName <> oSettings("ServiceUserName") OrElse password <> oSettings("ServicePassword") Then
            Throw New IdentityModel.Tokens.SecurityTokenValidationException("Unknown user name or password.")
        End If
    End Sub

End Class
