' Stand-in of the licence-server client library (namespace FlxDotNetClient) that the licence check
' (part 005) uses to hold licences in a trusted storage and to ask a licence server for them. The
' real client and its servers can't be had: this one keeps a trusted storage that no server ever
' fills, so it always refuses. No licence is ever acquired, activated, borrowed or returned, and
' every capability request fails. Only the members that part 005 calls are here.

Namespace FlxDotNetClient

    ''' <summary>
    ''' The kind of licence server that granted a feature held in trusted storage.
    ''' </summary>
    Public Enum LicenseServerInstance
        Local
        Cloud
    End Enum

    ''' <summary>
    ''' A failure of the client or an answer of refusal from a licence server.
    ''' </summary>
    Public Class FlxException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' A licence acquired from trusted storage.
    ''' </summary>
    Public Interface ILicense
        ReadOnly Property Expiration As Date?
        ReadOnly Property IsPerpetual As Boolean
        ReadOnly Property IsValid As Boolean
        ReadOnly Property VendorString As String
    End Interface

    ''' <summary>
    ''' The vendor's attributes of an acquired licence.
    ''' </summary>
    Public Interface IExtendedLicensingAttributes
        ReadOnly Property VendorString As String
        ReadOnly Property Expiration As Date?
    End Interface

    ''' <summary>
    ''' Takes a licence for a feature out of trusted storage.
    ''' </summary>
    Public Interface ILicenseAcquisition
        Function Acquire(ByVal featureName As String, ByVal featureVersion As String) As ILicense
    End Interface

    ''' <summary>
    ''' A feature that a licence server granted and trusted storage holds.
    ''' </summary>
    Public Interface IFeature
        ReadOnly Property Name As String
        ReadOnly Property Version As String
        ReadOnly Property Issued As Date?
        ReadOnly Property Expiration As Date?
    End Interface

    ''' <summary>
    ''' A licence server's answer to a capability request, for the feature asked for.
    ''' </summary>
    Public Interface ICapabilityResponse
        ReadOnly Property TotalCount As Integer
        ReadOnly Property AvailableCount As Integer
        ReadOnly Property MaxBorrowDays As Integer
        ReadOnly Property VendorString As String
        ''' <summary>A warning the server gave with its answer, or an empty string.</summary>
        ReadOnly Property Warning As String
    End Interface

    ''' <summary>
    ''' Keeps the trusted storage of one licensing object and exchanges capability requests with a
    ''' licence server.
    ''' </summary>
    Public Interface ILicenseManager
        Sub Reset()
        Function GetTrustedStorageFeatureCollection(ByVal server As LicenseServerInstance, ByVal validOnly As Boolean) As IList(Of IFeature)
        ''' <summary>
        ''' Asks the server at serverUri for seats of a feature (for borrowDays days when above 0);
        ''' 0 seats gives back what this client holds, and a preview only asks what the server has.
        ''' </summary>
        Function SendCapabilityRequest(ByVal serverUri As String, ByVal featureName As String, ByVal featureVersion As String, ByVal seats As Integer, ByVal borrowDays As Integer, ByVal preview As Boolean) As ICapabilityResponse
    End Interface

    Public Interface ILicensing
        ReadOnly Property LicenseManager As ILicenseManager
    End Interface

    ''' <summary>
    ''' A licensing object for one client identity and one trusted-storage folder.
    ''' </summary>
    Public Class Licensing
        Implements ILicensing

        Private ReadOnly oManager As LicenseManager

        ''' <summary>
        ''' Fails when no client identity is given, as a client without one can't be told apart.
        ''' </summary>
        Public Sub New(ByVal identityData As Byte(), ByVal trustedStoragePath As String)
            If identityData Is Nothing OrElse identityData.Length = 0 Then
                Throw New FlxException("The licensing object needs client identity data.")
            End If
            oManager = New LicenseManager(trustedStoragePath)
        End Sub

        Public ReadOnly Property LicenseManager As ILicenseManager Implements ILicensing.LicenseManager
            Get
                Return oManager
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The trusted storage of a licensing object. No server answers this stand-in, so the storage
    ''' stays empty: every acquisition and every capability request is refused.
    ''' </summary>
    Friend Class LicenseManager
        Implements ILicenseManager, ILicenseAcquisition

        Private ReadOnly sTrustedStoragePath As String
        Private ReadOnly oFeatures As New List(Of IFeature)

        Friend Sub New(ByVal trustedStoragePath As String)
            sTrustedStoragePath = trustedStoragePath
        End Sub

        ''' <summary>
        ''' Forgets what the trusted storage holds.
        ''' </summary>
        Public Sub Reset() Implements ILicenseManager.Reset
            oFeatures.Clear()
        End Sub

        ''' <summary>
        ''' The features held; validOnly leaves out the expired ones.
        ''' </summary>
        Public Function GetTrustedStorageFeatureCollection(ByVal server As LicenseServerInstance, ByVal validOnly As Boolean) As IList(Of IFeature) Implements ILicenseManager.GetTrustedStorageFeatureCollection
            Return oFeatures.Where(Function(f) Not validOnly OrElse Not f.Expiration.HasValue OrElse f.Expiration.Value > Date.Now).ToList()
        End Function

        Public Function Acquire(ByVal featureName As String, ByVal featureVersion As String) As ILicense Implements ILicenseAcquisition.Acquire
            Throw New FlxException(String.Format("No license for feature '{0}' version '{1}' is held in the trusted storage {2}.", featureName, featureVersion, sTrustedStoragePath))
        End Function

        Public Function SendCapabilityRequest(ByVal serverUri As String, ByVal featureName As String, ByVal featureVersion As String, ByVal seats As Integer, ByVal borrowDays As Integer, ByVal preview As Boolean) As ICapabilityResponse Implements ILicenseManager.SendCapabilityRequest
            If String.IsNullOrEmpty(serverUri) Then
                Throw New FlxException("No license server address was given for the capability request.")
            End If
            Throw New FlxException(String.Format("The license server {0} refused the capability request for feature '{1}' version '{2}'.", serverUri, featureName, featureVersion))
        End Function
    End Class

End Namespace
