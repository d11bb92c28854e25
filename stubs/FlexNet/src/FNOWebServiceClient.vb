' Stand-in of the entitlement web-service client (namespace FNOWebServiceClient) through which the
' licence check (part 005) asks the licensing service about activation IDs and cloud licences. The
' service can't be had: every request is answered with the service's error. Only the members that
' part 005 calls are here.

Namespace FNOWebServiceClient

    ''' <summary>
    ''' A feature of a cloud licence, as the service lists them.
    ''' </summary>
    Public Class Feature
    End Class

    Public Class FNOWebService

        ''' <summary>
        ''' The service's answer to every request, put in errorMessage; throwOnError raises it too.
        ''' </summary>
        Private Shared Sub Refuse(ByVal activationId As String, ByRef errorMessage As String, ByVal throwOnError As Boolean)
            errorMessage = String.Format("The entitlement service refused the request for activation ID '{0}'.", activationId)
            If throwOnError Then Throw New System.Net.WebException(errorMessage)
        End Sub

        ''' <summary>
        ''' The expiry of an activation ID; Nothing with the service's error.
        ''' </summary>
        Public Function GetExpiryDate(ByVal activationId As String, ByRef errorMessage As String, ByVal throwOnError As Boolean) As String
            Refuse(activationId, errorMessage, throwOnError)
            Return Nothing
        End Function

        ''' <summary>
        ''' The licence type of an activation ID ("Stand-Alone", "Network - Local", ...); Nothing with
        ''' the service's error.
        ''' </summary>
        Public Function GetLicenseType(ByVal activationId As String, ByRef errorMessage As String, ByVal throwOnError As Boolean) As String
            Refuse(activationId, errorMessage, throwOnError)
            Return Nothing
        End Function

        ''' <summary>
        ''' How many activations of an activation ID are still free; 0 with the service's error.
        ''' </summary>
        Public Function GetAvailableActivationCount(ByVal activationId As String, ByRef errorMessage As String, ByVal throwOnError As Boolean) As Integer
            Refuse(activationId, errorMessage, throwOnError)
            Return 0
        End Function

        ''' <summary>
        ''' The features of a cloud licence instance; raises the service's error.
        ''' </summary>
        Public Function GetFeatureListForCloudLicense(ByVal instanceId As String) As List(Of Feature)
            Refuse(instanceId, Nothing, True)
            Return Nothing
        End Function

    End Class

End Namespace
