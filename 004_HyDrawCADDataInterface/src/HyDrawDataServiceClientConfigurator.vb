Imports System.ServiceModel
Imports System.Configuration
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description
Imports VestLocalization

''' <summary>
''' Builds the data service clients from the system.serviceModel section of the executing
''' assembly's own .config file instead of letting the generated proxies read it. The section
''' group is read once and cached in shared fields, and every Get method triggers that read
''' first. Bindings, endpoints and the behavior are picked by their position in the file, so the
''' order of entries there decides which service each method reaches.
''' </summary>
Public Class HyDrawDataServiceClientConfigurator
    ''' <summary>
    ''' Stays Nothing until ReadConfigurationFile finds the config file; all binding, endpoint
    ''' and behavior lookups read it.
    ''' </summary>
    Private Shared serviceModelGroup As System.ServiceModel.Configuration.ServiceModelSectionGroup
    Private Const MsgCaption As String = "CydeVik.com Data Service"
    ''' <summary>
    ''' Set only after a successful read. When the file is missing it stays False, so each later
    ''' Get call tries the read again and shows the message again.
    ''' </summary>
    Private Shared configurationFileRead As Boolean = False

    ''' <summary>
    ''' OpenExeConfiguration is given the assembly path and maps it to that path plus .config,
    ''' which is the same name the existence check builds. An assembly Foo.dll is therefore read
    ''' from Foo.dll.config in the same folder.
    ''' </summary>
    Private Shared Sub ReadConfigurationFile()
        Dim oResManager As New ResManager
        Dim configPath As String = ""
        Dim oConfig As Configuration = ConfigurationManager.OpenExeConfiguration(System.Reflection.Assembly.GetExecutingAssembly.Location)
        configPath = System.Reflection.Assembly.GetExecutingAssembly.Location + ".config"

        If Not System.IO.File.Exists(configPath) Then
            ' The message is shown and both shared fields are left unchanged, so the calling
            ' Get method returns Nothing.
            MsgBox(oResManager.GetString("ConfigurationFileNotFound"), MsgBoxStyle.OkOnly, MsgCaption)
            Exit Sub
        End If
        serviceModelGroup = CType(oConfig.GetSectionGroup("system.serviceModel"), System.ServiceModel.Configuration.ServiceModelSectionGroup)
        configurationFileRead = True
    End Sub

    ''' <summary>
    ''' Returns Nothing when no config file was found, and callers then fail on Open. Uses the
    ''' second wsHttpBinding entry and the second client endpoint (index 1), so the file needs
    ''' at least two of each in this order. Unlike the other two clients, no certificate
    ''' behavior is added.
    ''' </summary>
    Public Shared Function GetConfiguredClient32BitService() As HyDraw32BitDataService.HyDrawCAD80032BitDataServiceClient
        If Not configurationFileRead Then
            ReadConfigurationFile()
        End If
        If Not configurationFileRead Then
            Return Nothing
        End If


        Dim serviceClient As HyDraw32BitDataService.HyDrawCAD80032BitDataServiceClient

        'WSHttpBinding: I may need to update the clientCredentialType once someone verifies the security.
        Dim oBinding As WSHttpBinding = GetConfiguredBinding1(1)

        'EndpointAddress
        Dim oEndpointAddress As New EndpointAddress(serviceModelGroup.Client.Endpoints(1).Address, New AddressHeader(-1) {})
        ' Because a binding and an address are passed in, the proxy does not look up an
        ' endpoint by name in the config.
        serviceClient = New HyDraw32BitDataService.HyDrawCAD80032BitDataServiceClient(oBinding, oEndpointAddress)
        Return serviceClient
    End Function

    ''' <summary>
    ''' Copies the settings of the wsHttpBinding entry at BindingIndex onto a new binding. For
    ''' index 1 it starts with no security and reliable sessions on, but Security.Mode and
    ''' ReliableSession.Enabled are both overwritten from the entry below, so the file still
    ''' decides them. ReliableSession.Ordered is not copied and keeps the binding's default,
    ''' unlike in GetConfiguredBinding.
    ''' </summary>
    Private Shared Function GetConfiguredBinding1(ByVal BindingIndex As Integer) As WSHttpBinding
        Dim bindingConfig As System.ServiceModel.Configuration.WSHttpBindingElement = serviceModelGroup.Bindings.WSHttpBinding.Bindings(BindingIndex)
        Dim oBinding As New WSHttpBinding
        If BindingIndex = 1 Then
            oBinding = New WSHttpBinding(SecurityMode.None, True)
        Else
            oBinding = New WSHttpBinding
        End If

        ' Settings are copied one by one, so any setting not listed in this method keeps the
        ' WSHttpBinding default whatever the file says.
        oBinding.CloseTimeout = bindingConfig.CloseTimeout
        oBinding.OpenTimeout = bindingConfig.OpenTimeout
        oBinding.ReceiveTimeout = bindingConfig.ReceiveTimeout
        oBinding.SendTimeout = bindingConfig.SendTimeout
        oBinding.BypassProxyOnLocal = bindingConfig.BypassProxyOnLocal
        oBinding.TransactionFlow = bindingConfig.TransactionFlow
        oBinding.HostNameComparisonMode = bindingConfig.HostNameComparisonMode
        oBinding.MaxBufferPoolSize = bindingConfig.MaxBufferPoolSize
        oBinding.MaxReceivedMessageSize = bindingConfig.MaxReceivedMessageSize
        oBinding.MessageEncoding = bindingConfig.MessageEncoding
        oBinding.TextEncoding = bindingConfig.TextEncoding
        oBinding.UseDefaultWebProxy = bindingConfig.UseDefaultWebProxy
        oBinding.AllowCookies = bindingConfig.AllowCookies

        ' Readerquotas
        oBinding.ReaderQuotas.MaxDepth = bindingConfig.ReaderQuotas.MaxDepth
        ' Reader quotas bound how deep and how large each received XML message may be; a reply
        ' with a string longer than MaxStringContentLength fails to read.
        oBinding.ReaderQuotas.MaxStringContentLength = bindingConfig.ReaderQuotas.MaxStringContentLength
        oBinding.ReaderQuotas.MaxArrayLength = bindingConfig.ReaderQuotas.MaxArrayLength
        oBinding.ReaderQuotas.MaxBytesPerRead = bindingConfig.ReaderQuotas.MaxBytesPerRead
        oBinding.ReaderQuotas.MaxNameTableCharCount = bindingConfig.ReaderQuotas.MaxNameTableCharCount

        ' Set other given binding values.
        oBinding.ReliableSession.InactivityTimeout = bindingConfig.ReliableSession.InactivityTimeout
        ' This overrides the True given to the constructor for index 1.
        oBinding.ReliableSession.Enabled = bindingConfig.ReliableSession.Enabled

        ' Get security params
        oBinding.Security.Mode = bindingConfig.Security.Mode
        ' Transport and message settings are copied whatever security mode was copied above.
        oBinding.Security.Transport.ClientCredentialType = bindingConfig.Security.Transport.ClientCredentialType
        oBinding.Security.Transport.ProxyCredentialType = bindingConfig.Security.Transport.ProxyCredentialType
        oBinding.Security.Transport.Realm = bindingConfig.Security.Transport.Realm
        oBinding.Security.Message.ClientCredentialType = bindingConfig.Security.Message.ClientCredentialType
        oBinding.Security.Message.NegotiateServiceCredential = bindingConfig.Security.Message.NegotiateServiceCredential
        oBinding.Security.Message.AlgorithmSuite = bindingConfig.Security.Message.AlgorithmSuite
        oBinding.Security.Message.EstablishSecurityContext = bindingConfig.Security.Message.EstablishSecurityContext

        Return oBinding

    End Function

    ''' <summary>
    ''' Builds the main service client on binding 0 and endpoint 0, then swaps any
    ''' ClientCredentials behavior for one that validates the service certificate as set in the
    ''' config file. Returns Nothing when the config file was not found.
    ''' </summary>
    Public Shared Function GetConfiguredClient() As HyDrawDataService.HyDrawDataServiceClient
        If Not configurationFileRead Then
            ReadConfigurationFile()
        End If
        If Not configurationFileRead Then
            Return Nothing
        End If

        Dim serviceClient As HyDrawDataService.HyDrawDataServiceClient

        'WSHttpBinding: I may need to update the clientCredentialType once someone verifies the security.
        Dim oBinding As WSHttpBinding = GetConfiguredBinding()

        'EndpointAddress
        Dim oEndpointAddress As New EndpointAddress(serviceModelGroup.Client.Endpoints(0).Address, New AddressHeader(-1) {})
        serviceClient = New HyDrawDataService.HyDrawDataServiceClient(oBinding, oEndpointAddress)

        ' Get the bindings assigned to the client endpoint and assign one selected client credential behavior
        Dim credentialBehavior As ClientCredentials = New ClientCredentials
        ' Reads the serviceCertificate property of the first element in the first endpoint
        ' behavior, so that behavior must list its clientCredentials element first. A
        ' different element there makes the lookup or the cast fail.
        Dim configElement As System.ServiceModel.Configuration.X509RecipientCertificateClientElement = serviceModelGroup.Behaviors.EndpointBehaviors(0).Item(0).ElementInformation.Properties.Item("serviceCertificate").Value
        credentialBehavior.ServiceCertificate.Authentication.CertificateValidationMode = configElement.Authentication.CertificateValidationMode
        ' Type.GetType needs a name it can resolve from here, normally assembly-qualified. If
        ' it returns Nothing, Activator.CreateInstance throws ArgumentNullException, and a
        ' type that is not an X509CertificateValidator fails the DirectCast; either way no
        ' client is returned.
        Dim type As System.Type = System.Type.[GetType](configElement.Authentication.CustomCertificateValidatorType)
        credentialBehavior.ServiceCertificate.Authentication.CustomCertificateValidator = DirectCast(Activator.CreateInstance(type), System.IdentityModel.Selectors.X509CertificateValidator)

        ' Remove the client credential behaviors that are defined in the endpoint element
        For index As Integer = serviceClient.ChannelFactory.Endpoint.Behaviors.Count - 1 To 0 Step -1
            ' The loop runs backward so RemoveAt, which shifts later items down, never skips
            ' one. Endpoint behaviors are keyed by type and adding a second ClientCredentials
            ' would throw, so the existing ones are removed first.
            If TypeOf serviceClient.ChannelFactory.Endpoint.Behaviors(index) Is ClientCredentials Then
                serviceClient.ChannelFactory.Endpoint.Behaviors.RemoveAt(index)
            End If
        Next

        ' Add the selected client credential behavior to the client endpoint
        serviceClient.ChannelFactory.Endpoint.Behaviors.Add(credentialBehavior)
        Return serviceClient
    End Function

    ''' <summary>
    ''' Same copy as GetConfiguredBinding1, but for entry 0, starting from a default binding and
    ''' also copying ReliableSession.Ordered. Both certificate-checked clients use it.
    ''' </summary>
    Private Shared Function GetConfiguredBinding() As WSHttpBinding
        Dim bindingConfig As System.ServiceModel.Configuration.WSHttpBindingElement = serviceModelGroup.Bindings.WSHttpBinding.Bindings(0)
        Dim oBinding As New WSHttpBinding

        ' Get the ws binding properties from the config file 
        oBinding.CloseTimeout = bindingConfig.CloseTimeout
        oBinding.OpenTimeout = bindingConfig.OpenTimeout
        oBinding.ReceiveTimeout = bindingConfig.ReceiveTimeout
        oBinding.SendTimeout = bindingConfig.SendTimeout
        oBinding.BypassProxyOnLocal = bindingConfig.BypassProxyOnLocal
        oBinding.TransactionFlow = bindingConfig.TransactionFlow
        oBinding.HostNameComparisonMode = bindingConfig.HostNameComparisonMode
        oBinding.MaxBufferPoolSize = bindingConfig.MaxBufferPoolSize
        oBinding.MaxReceivedMessageSize = bindingConfig.MaxReceivedMessageSize
        oBinding.MessageEncoding = bindingConfig.MessageEncoding
        oBinding.TextEncoding = bindingConfig.TextEncoding
        oBinding.UseDefaultWebProxy = bindingConfig.UseDefaultWebProxy
        oBinding.AllowCookies = bindingConfig.AllowCookies

        ' Readerquotas
        oBinding.ReaderQuotas.MaxDepth = bindingConfig.ReaderQuotas.MaxDepth
        oBinding.ReaderQuotas.MaxStringContentLength = bindingConfig.ReaderQuotas.MaxStringContentLength
        oBinding.ReaderQuotas.MaxArrayLength = bindingConfig.ReaderQuotas.MaxArrayLength
        oBinding.ReaderQuotas.MaxBytesPerRead = bindingConfig.ReaderQuotas.MaxBytesPerRead
        oBinding.ReaderQuotas.MaxNameTableCharCount = bindingConfig.ReaderQuotas.MaxNameTableCharCount

        'ReliableSession
        oBinding.ReliableSession.Ordered = bindingConfig.ReliableSession.Ordered
        oBinding.ReliableSession.InactivityTimeout = bindingConfig.ReliableSession.InactivityTimeout
        oBinding.ReliableSession.Enabled = bindingConfig.ReliableSession.Enabled

        ' Get security params
        oBinding.Security.Mode = bindingConfig.Security.Mode
        oBinding.Security.Transport.ClientCredentialType = bindingConfig.Security.Transport.ClientCredentialType
        oBinding.Security.Transport.ProxyCredentialType = bindingConfig.Security.Transport.ProxyCredentialType
        oBinding.Security.Transport.Realm = bindingConfig.Security.Transport.Realm
        oBinding.Security.Message.ClientCredentialType = bindingConfig.Security.Message.ClientCredentialType
        oBinding.Security.Message.NegotiateServiceCredential = bindingConfig.Security.Message.NegotiateServiceCredential
        oBinding.Security.Message.AlgorithmSuite = bindingConfig.Security.Message.AlgorithmSuite
        oBinding.Security.Message.EstablishSecurityContext = bindingConfig.Security.Message.EstablishSecurityContext

        Return oBinding 'Return binding with security
    End Function

    ''' <summary>
    ''' Same steps as GetConfiguredClient, but for the test service proxy at endpoint 2, so the
    ''' file needs three client endpoints. It shares binding 0 and the same certificate
    ''' behavior.
    ''' </summary>
    Public Shared Function GetConfigureTestClient() As HyDrawDataTestService.HyDrawDataServiceClient
        If Not configurationFileRead Then
            ReadConfigurationFile()
        End If
        If Not configurationFileRead Then
            Return Nothing
        End If

        Dim serviceClient As HyDrawDataTestService.HyDrawDataServiceClient

        'WSHttpBinding: I may need to update the clientCredentialType once someone verifies the security.
        Dim oBinding As WSHttpBinding = GetConfiguredBinding()

        'EndpointAddress
        Dim oEndpointAddress As New EndpointAddress(serviceModelGroup.Client.Endpoints(2).Address, New AddressHeader(-1) {})
        serviceClient = New HyDrawDataTestService.HyDrawDataServiceClient(oBinding, oEndpointAddress)

        ' Get the bindings assigned to the client endpoint and assign one selected client credential behavior
        Dim credentialBehavior As ClientCredentials = New ClientCredentials
        Dim configElement As System.ServiceModel.Configuration.X509RecipientCertificateClientElement = serviceModelGroup.Behaviors.EndpointBehaviors(0).Item(0).ElementInformation.Properties.Item("serviceCertificate").Value
        credentialBehavior.ServiceCertificate.Authentication.CertificateValidationMode = configElement.Authentication.CertificateValidationMode
        Dim type As System.Type = System.Type.[GetType](configElement.Authentication.CustomCertificateValidatorType)
        credentialBehavior.ServiceCertificate.Authentication.CustomCertificateValidator = DirectCast(Activator.CreateInstance(type), System.IdentityModel.Selectors.X509CertificateValidator)

        ' Remove the client credential behaviors that are defined in the endpoint element
        For index As Integer = serviceClient.ChannelFactory.Endpoint.Behaviors.Count - 1 To 0 Step -1
            ' Walked backward and cleared before the Add for the same reasons as in
            ' GetConfiguredClient.
            If TypeOf serviceClient.ChannelFactory.Endpoint.Behaviors(index) Is ClientCredentials Then
                serviceClient.ChannelFactory.Endpoint.Behaviors.RemoveAt(index)
            End If
        Next

        ' Add the selected client credential behavior to the client endpoint
        serviceClient.ChannelFactory.Endpoint.Behaviors.Add(credentialBehavior)
        Return serviceClient
    End Function
End Class
