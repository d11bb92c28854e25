Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Web.Script.Serialization
Imports HyDrawLicenseManagerSettings
Imports VestLocalization


''' <summary>
''' Wraps the sync-status calls to one license server instance. The host/instance ID and port
''' passed in here are stored once and then reused by every request, URL builder and token check
''' below.
''' </summary>
Public Class cSynchronization

    ''' <summary>
    ''' The InstanceName contains the Host name followed by the Instance Name, ex myhost.example/LLSINSTANCE.
    ''' The ServerPort is the port that the MicrodesikLM server is listening on.
    ''' </summary>
    Public Sub New(ByVal _ServerIntanceID As String, ByVal _ServerPort As String)
        ServerHostID = _ServerIntanceID
        ServerPort = _ServerPort
    End Sub

    ''' <summary>
    ''' The ServerInstanceID contains the Host name followed by the Instance Name, ex myhost.example/LLSINSTANCE.
    ''' </summary>
    Private ServerHostID As String

    ''' <summary>
    ''' The ServerPort is the port that the MicrodesikLM server is listening on.
    ''' </summary>
    Private ServerPort As String

    '''<Summary> 
    ''' The SyncUri is the URI for getting the Sync status
    '''</Summary>
    Private Function GetSyncURL(ByVal ServerHostID As String, ByVal ServerPort As String) As String
        ' The sync URL can only be built once the server reports its instance ID. If that
        ' lookup yields Nothing, an empty string is returned, and New Uri on that string
        ' throws UriFormatException in the caller.
        Dim serverID As String = GetServerInstanceID()
        If serverID IsNot Nothing Then
            Return Common.GetSync_URI(ServerHostID, ServerPort, serverID)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns the server's last sync time.
    ''' </summary>
    Public Function GetServerLastSyncTime(Optional ByRef strErrormsg As String = Nothing) As DateTime
        Dim SyncURI As Uri
        ' Two requests are made in sequence: the instance lookup inside GetSyncURL, then the
        ' sync query itself.
        SyncURI = New Uri(GetSyncURL(ServerHostID, ServerPort))
        Dim ResponseMessage As Object = GETResponse(SyncURI, ServerHostID, ServerPort)
        If ResponseMessage IsNot Nothing Then
            Dim objShreader As System.IO.StreamReader
            ' ReadAsStreamAsync().Result blocks the calling thread until the body is
            ' available. The body is decoded as ASCII before it is deserialized.
            objShreader = New System.IO.StreamReader(CType(ResponseMessage, HttpContent).ReadAsStreamAsync().Result, System.Text.Encoding.ASCII)
            Dim responseFromServer As String = objShreader.ReadToEnd()

            Dim serial As New JavaScriptSerializer()
            Try
                Dim SyncResponse As SyncResponse = serial.Deserialize(Of SyncResponse)(responseFromServer)
                ' JavaScriptSerializer has already turned the JSON timestamps into DateTime.
                ' Here they are converted to text and parsed back, so the result depends on
                ' the current culture's date format.
                Dim LastSyncTime As DateTime = DateTime.Parse(SyncResponse.lastSyncTime)
                Dim LastUpdateTime As DateTime = DateTime.Parse(SyncResponse.lastUpdateTime)
                ' The later of the two timestamps is reported as the effective sync time. For
                ' example, if the last sync was on the 3rd and the last update on the 5th, the
                ' 5th is returned.
                If LastUpdateTime > LastSyncTime Then
                    Return LastUpdateTime
                Else
                    Return LastSyncTime
                End If
            Catch ex As Exception
                ' Returning Nothing from a DateTime function yields DateTime.MinValue. Callers
                ' therefore get a date rather than a null when deserialization or parsing
                ' fails.
                Return Nothing
            End Try
        Else
            strErrormsg = ResponseMessage.status
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns the server's last sync time along with the number of records pending sync.
    ''' </summary>
    Public Function GetServerLastSyncTimeAndCount(ByRef PendingSyncCount As Integer, Optional ByRef strErrormsg As String = Nothing) As DateTime
        ' Same request and parsing as GetServerLastSyncTime, except this one also hands back
        ' recordsPendingSync through the ByRef argument.
        Dim SyncURI As Uri
        SyncURI = New Uri(GetSyncURL(ServerHostID, ServerPort))
        Dim ResponseMessage As Object = GETResponse(SyncURI, ServerHostID, ServerPort)
        If ResponseMessage IsNot Nothing Then
            Dim objShreader As System.IO.StreamReader
            objShreader = New System.IO.StreamReader(CType(ResponseMessage, HttpContent).ReadAsStreamAsync().Result, System.Text.Encoding.ASCII)
            Dim responseFromServer As String = objShreader.ReadToEnd()

            Dim serial As New JavaScriptSerializer()
            Try
                Dim SyncResponse As SyncResponse = serial.Deserialize(Of SyncResponse)(responseFromServer)
                Dim LastSyncTime As DateTime = DateTime.Parse(SyncResponse.lastSyncTime)
                Dim LastUpdateTime As DateTime = DateTime.Parse(SyncResponse.lastUpdateTime)
                ' PendingSyncCount is only assigned when deserialization gets this far, so on
                ' any earlier failure it keeps the caller's value.
                PendingSyncCount = SyncResponse.recordsPendingSync
                If LastUpdateTime > LastSyncTime Then
                    Return LastUpdateTime
                Else
                    Return LastSyncTime
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        Else
            strErrormsg = ResponseMessage.status
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns True when the elapsed time since the last sync is still inside MaxSycnInterval,
    ''' or when nothing is pending sync. Every other path leaves the implicit default of False.
    ''' </summary>
    Public Function IsSyncDoneInValidInterval(Optional ByRef strErrormsg As String = Nothing) As Boolean
        Dim LastSyncTime As DateTime, PendingSyncCount As Integer 'Get the last sync time from the Local License server.
        Try
            ' Any exception from building the URI, making the request or parsing the date ends
            ' the check here with False. The error text is returned through strErrormsg.
            LastSyncTime = DateTime.Parse(GetServerLastSyncTimeAndCount(PendingSyncCount, strErrormsg))
        Catch ex As Exception
            If strErrormsg IsNot Nothing Then
                ' Keeps any message already set by the fetch and appends the handled
                ' exception's text on a new line after it.
                strErrormsg = strErrormsg & vbNewLine & cCloudLicensingFuntions.HandleException(ex, MsgBoxCaption, False)
            Else
                strErrormsg = cCloudLicensingFuntions.HandleException(ex, MsgBoxCaption, False)
            End If

            Exit Function
        End Try
        Try 'Get the time difference between LastSyncTime and Now().
            ' LastValidationFailureTime is just the current local time. The elapsed time is
            ' measured from the last sync up to this moment.
            Dim LastValidationFailureTime As DateTime = DateAndTime.Now
            Dim ValidationDifference As TimeSpan = LastValidationFailureTime.Subtract(LastSyncTime)
            Dim DaysPending As Integer
            Dim mStrings = New VestLocalization.ResManager
            ' TimeSpan.Days truncates toward zero. For example, if MaxSycnInterval were 30
            ' days and the last sync was 20 days 3 hours ago, 30d minus 20d3h is 9d21h, so
            ' DaysPending is 9.
            DaysPending = MaxSycnInterval.Subtract(ValidationDifference).Days
            ' Warnings fire only when DaysPending exactly equals one of the configured
            ' thresholds, so a given message appears on that one day and not on the days in
            ' between.
            If DaysPending = HyDrawLicenseManagerSettings.Common.CloudSecondLicenseValidationTimeInDays Then
                MsgBox(mStrings.GetString("TheVESTNetworkLicenseManagerOnTheServerHasNotRecentlySyncedToFlexNetPleaseConnectToTheInternetToSyncToFlexNetYourHyDrawCADLicensesWillStopWorkingIn") & DaysPending & mStrings.GetString("DaysIfTheServerDoesNotSyncToFlexNet"), vbCritical + vbOKOnly, MsgBoxCaption)
            ElseIf DaysPending = HyDrawLicenseManagerSettings.Common.CloudThirdLicenseValidationTimeInDays Then
                MsgBox(mStrings.GetString("TheVESTNetworkLicenseManagerOnTheServerHasNotRecentlySyncedToFlexNetPleaseConnectToTheInternetToSyncToFlexNetYourHyDrawCADLicensesWillStopWorkingIn") & DaysPending & mStrings.GetString("DaysIfTheServerDoesNotSyncToFlexNet"), vbCritical + vbOKOnly, MsgBoxCaption)
            ElseIf DaysPending = HyDrawLicenseManagerSettings.Common.CloudFourthLicenseValidationTimeInDays Then
                ' The fourth threshold uses a message with no day count, telling the user
                ' licences stop working today.
                MsgBox(mStrings.GetString("TheVESTNetworkLicenseManagerOnTheServerHasNotRecentlySyncedToFlexNetPleaseConnectToTheInternetToSyncToFlexNetYourHyDrawCADLicensesWillStopWorkingTodayIfTheServerDoesNotSyncToFlexNet"), vbCritical + vbOKOnly, MsgBoxCaption)
            End If
            mStrings = Nothing
            ' CompareTo returns a positive value when the allowed interval is longer than the
            ' elapsed time. A zero pending count passes regardless of how long ago the sync
            ' was.
            If MaxSycnInterval.CompareTo(ValidationDifference) > 0 OrElse PendingSyncCount = 0 Then
                IsSyncDoneInValidInterval = True
                Exit Function
            End If
        Catch ex As Exception
        End Try
    End Function


    ''' <summary>
    ''' Authenticated GET used for the sync endpoint. Unlike the overload below, it does not
    ''' catch exceptions, so network failures propagate to the caller.
    ''' </summary>
    Private Function GETResponse(ByVal uri As Uri, ByVal ServerHostID As String, ByVal ServerPort As String) As Object
        Using httpClient = New HttpClient()
            httpClient.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            ' The Bearer header is added only when the token check passes. Otherwise the
            ' request goes out without authorization.
            If cGenerateToken.IsValidToken(ServerHostID, ServerPort, Auth_Token) Then
                httpClient.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", Auth_Token.Token)
            End If

            ' HttpClient.GetAsync does not throw on non-success status codes. The content of
            ' an error response is returned just like a successful one.
            Dim httpResponse As HttpResponseMessage = httpClient.GetAsync(uri).Result
            Return httpResponse.Content
        End Using
    End Function

    ''' <summary>
    ''' Unauthenticated GET used for the health endpoint. Any exception is swallowed and
    ''' reported as Nothing, which lets the caller fall back to another URL.
    ''' </summary>
    Private Function GETResponse(ByVal uri As Uri) As Object
        Try
            Using httpClient = New HttpClient()
                httpClient.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

                Dim httpResponse As HttpResponseMessage = httpClient.GetAsync(uri).Result
                Return httpResponse.Content
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function GetServerInstanceID() As String
        ' The normalized URL is tried first. The raw URL from ServerInstance_URI is tried only
        ' when the first request throws.
        Dim ResponseMessage As Object = GETResponse(getInstanceURIv1())
        If ResponseMessage Is Nothing Then
            ResponseMessage = GETResponse(getInstanceURI())
        End If
        If ResponseMessage IsNot Nothing Then
            Dim objShreader As New System.IO.StreamReader(CType(ResponseMessage, HttpContent).ReadAsStreamAsync().Result, System.Text.Encoding.ASCII)
            Dim responseFromServer As String = objShreader.ReadToEnd()

            Dim serial As New JavaScriptSerializer()
            Try
                Dim LLSInfo = serial.Deserialize(Of LLSInfo)(responseFromServer)
                ' An empty serverInstanceID is treated the same as a failed lookup.
                If LLSInfo.LLS.serverInstanceID <> "" Then
                    Return LLSInfo.LLS.serverInstanceID
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        Else

        End If
    End Function

    Private Function getInstanceURI() As Uri
        Dim Url As String = Common.ServerInstance_URI(ServerHostID, ServerPort)

        Return New Uri(Url)
    End Function

    Private Function getInstanceURIv1() As Uri
        ' The URL is built the same way as in getInstanceURI. The only difference is that a
        ' doubled slash before health is collapsed to a single slash.
        Dim Url As String = Common.ServerInstance_URI(ServerHostID, ServerPort)

        If Url.Contains("//health") Then
            Url = Url.Replace("//health", "/health")
        End If

        Return New Uri(Url)
    End Function

    ''' <summary>
    ''' Shape of the JSON returned by the sync endpoint. The serializer matches properties by
    ''' name, and only lastSyncTime, lastUpdateTime and recordsPendingSync are read by this
    ''' class.
    ''' </summary>
    Private Class SyncResponse
        Public Property id As Integer
        Public Property ready As Boolean
        Public Property suspended As Boolean
        Public Property requestId As String
        Public Property hostUUID As String
        Public Property maintenanceEndTime As DateTime
        Public Property tenantId As String
        Public Property serverInstanceId As String
        Public Property pendingDeletion As Boolean
        Public Property enterpriseId As String
        Public Property publisherName As String
        Public Property lastSyncTime As DateTime
        Public Property lastUpdateTime As DateTime
        Public Property lastUpdateHostid As Lastupdatehostid
        Public Property failOverRole As String
        Public Property identityName As String
        Public Property recordsPendingSync As Integer

    End Class


    ''' <summary>
    ''' Nested object for the lastUpdateHostid field of the sync response.
    ''' </summary>
    Private Class Lastupdatehostid
        Public Property hostidValue As String
        Public Property hostidType As String
    End Class

    Public Class LLSInfo 'Class used to deserialize the data read from the microdesign license server health endpoint.
        Public Property LLS As LLS
    End Class

    ''' <summary>
    ''' Payload under the LLS key of the health response. GetServerInstanceID reads only
    ''' serverInstanceID from it.
    ''' </summary>
    Public Class LLS
        Public Property version As String
        Public Property buildDate As DateTime
        Public Property buildVersion As String
        Public Property branch As String
        Public Property gitHash As String
        Public Property patch As String
        Public Property fneBuildVersion As String
        Public Property serverInstanceID As String
        Public Property trustStatus As Boolean
        Public Property database As Database
        Public Property security As String
        Public Property httpAuth As String
        Public Property licensingSecurityJSON As String
        Public Property diskspace As String
    End Class

    ''' <summary>
    ''' Holds the connectionCheck field from the health response's database object.
    ''' </summary>
    Public Class Database
        Public Property connectionCheck As String
    End Class

End Class
