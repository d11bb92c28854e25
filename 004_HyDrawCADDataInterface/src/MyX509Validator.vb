Imports System.IdentityModel.Tokens
Imports System.Security.Cryptography.X509Certificates
Imports VestLocalization

Public Class MyX509Validator
    Inherits System.IdentityModel.Selectors.X509CertificateValidator
    Private oResManager As New ResManager

    Public Overrides Sub Validate(ByVal certificate As X509Certificate2)
        ' check that there is a certificate.
        If certificate Is Nothing Then
            Throw New ArgumentNullException(oResManager.GetString("Certificate"))
        End If

        ' check that the certificate was issued by the Thrust Issuer.
        If certificate.SubjectName.Name <> "CN=HyDrawDataServiceCertificate" Then
            Throw New SecurityTokenValidationException(oResManager.GetString("CertificateWasNotIssuedByThrustedIssuer"))
        End If
    End Sub
End Class
