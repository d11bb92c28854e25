Imports VestLocalization
Imports HyDrawCAD2022_Utility
Imports HyDrawDataManagerForApp
Imports System.Data.SqlClient
Imports System.ServiceModel
Imports HyDrawCAD_Exception
Imports System.Xml.Serialization
Imports System.IO
Imports HyDrawSystem
Imports HyDrawSystem.Utilities
Imports HyDrawCAD_DataInterface.HyDrawDataService
''' <summary>
''' Client wrapper for the online catalogue service in which every public call is self-contained: it
''' runs ProxyChecking, builds a fresh configured client, attaches the fixed credentials, opens it,
''' makes one service call and then closes it. No connection survives between calls. Failures are
''' reported through ProcessServiceException and come back to the caller as Nothing, False or 0
''' rather than as exceptions.
''' </summary>
Public Class HyDrawComponentDataService
    ''' <summary>
    ''' Resource manager created once per instance; its current culture supplies the language string
    ''' sent by the _UNI service calls below.
    ''' </summary>
    Private oResManager As ResManager = New ResManager()
    Private MsgCaption As String = oResManager.GetString("FluidpowertoolsComDataService")
    ''' <summary>
    ''' userName and passWord are copied onto ClientCredentials.UserName of every client before
    ''' Open, including the probe client inside ProxyChecking, so all service traffic authenticates
    ''' as the same account.
    ''' </summary>
    Const userName As String = "HyDrawUser"
    Const passWord As String = "<service-password>"
    Public Shared Sub Log(ByVal str As String)
    End Sub
    ''' <summary>
    ''' Central failure handler for every service method: each caught exception goes to
    ''' HyDrawException.ProcessServiceException with False as the second argument, and the caller
    ''' then returns a neutral value instead of rethrowing.
    ''' </summary>
    Private Sub ProcessServiceException(ByVal Ex As Exception)
        Dim oException As New HyDrawException
        oException.ProcessServiceException(Ex, False)
        oException = Nothing
    End Sub
    ''' <summary>
    ''' Returns the component types that have component data for this serial number, or Nothing when
    ''' the client cannot be opened or the call fails.
    ''' </summary>
    Public Function GetComponentTypesWithComponentData(ByVal HyDrawSerialNo As String, ByVal IsUserOnlineData As Boolean) As DataTable
        ' ProxyChecking must run before the client is built, because it can replace
        ' WebRequest.DefaultWebProxy and changes ServicePointManager.Expect100Continue for the
        ' whole process.
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try

            ' A new client is configured for every call, so no channel state carries over from an
            ' earlier call that faulted.
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()

            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord


            ' An explicit Open makes connection and authentication failures surface here, in the
            ' first Try, separately from failures of the operation itself.
            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ' When setup fails the method returns Nothing at once, so the second Try and its
            ' Finally never see an unopened client.
            ProcessServiceException(ex)
            Return Nothing
        End Try
        Try
            Dim dt As New DataTable
            ' The returned table replaces the empty one made on the line above; if the call
            ' throws, the Catch returns Nothing instead.
            dt = oHyDrawDataServiceClient.GetComponentTypesWithComponentDataNew(HyDrawSerialNo, IsUserOnlineData)
            Return dt
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        Finally
            ' Close is attempted only in the Created or Opened states, so a Faulted channel is
            ' never closed here. Any exception from Close is swallowed so that it cannot replace
            ' the value already being returned.
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function
    ''' <summary>
    ''' Fetches the manufacturers that have component data for the serial number, using the same
    ''' open, call and close sequence as the other lookups. The result is Nothing on any failure.
    ''' </summary>
    Public Function GetManufacturersService(ByVal HyDrawSerialNo As String, ByVal IsUserOnlinedata As Boolean) As DataTable
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()

            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord

            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ProcessServiceException(ex)

            Return Nothing
        End Try
        Try
            Dim dt As New DataTable
            dt = oHyDrawDataServiceClient.GetManufacturersWithComponentDataNew(HyDrawSerialNo, IsUserOnlinedata)
            Return dt
        Catch ex As Exception

            ProcessServiceException(ex)

            Return Nothing
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function
    ''' <summary>
    ''' Searches component data linked to a component type, manufacturers, model code and symbol.
    ''' The numeric bounds in SearchCiteria are normalised to "." decimals before they are sent.
    ''' </summary>
    Public Function GetLinkedCompDataService(ByVal SerialNo As String, ByVal compTypeId As String, ByVal manufacturer() As String, _
                                ByVal modelCode As String, ByVal symbolName As String, ByVal libraryID As Integer, _
                                ByVal SearchCiteria() As String, ByVal SearchCondition() As String, _
                                ByVal UnitType As EnumUnitType, ByRef MaxData As Integer, ByVal IsUserOnlineData As Boolean, ByVal DiskID As String) As DataTable
        ' SearchCiteria is read as triples, where index i is left as it is and i+1 and i+2 are
        ' converted. The length must be a multiple of three, otherwise the loop indexes past the
        ' end before any service call is made.
        If SearchCiteria IsNot Nothing Then
            ' The conversion writes into the caller's own array. For example, under a culture that
            ' uses a comma for decimals, {"Pressure", "1,5", "3,0"} becomes {"Pressure", "1.5",
            ' "3"} and stays changed after the call.
            For i As Integer = 0 To SearchCiteria.Length - 1 Step 3
                SearchCiteria(i + 1) = ConvertToDoubleFromLocalToEnglish(SearchCiteria(i + 1))
                SearchCiteria(i + 2) = ConvertToDoubleFromLocalToEnglish(SearchCiteria(i + 2))
            Next
        End If
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()

            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord

            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        End Try
        Try
            Dim dt As New DataTable
            ' MaxData is ByRef and is passed straight into the service call, so any value the
            ' proxy writes back reaches the caller of this method.
            dt = oHyDrawDataServiceClient.GetLinkedCompDataNew2020(SerialNo, compTypeId, manufacturer, modelCode, symbolName, _
                                                                   libraryID, SearchCiteria, SearchCondition, _
                                                                   UnitType, MaxData, IsUserOnlineData, DiskID)
            Return dt
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same triple conversion and call pattern as GetLinkedCompDataService, but it queries symbol
    ''' data by base model and model code and takes no component type.
    ''' </summary>
    Public Function GetLinkedSymbolData(ByVal SerialNo As String, ByVal manufacturer() As String, _
                             ByVal modelCode As String, ByVal BaseModel As String, ByVal symbolName As String, ByVal libraryID As Integer, _
                             ByVal SearchCiteria() As String, ByVal SearchCondition() As String, _
                             ByVal UnitType As EnumUnitType, ByRef MaxData As Integer, ByVal IsUserOnlineData As Boolean, ByVal DiskID As String) As DataTable
        ' Converts positions i+1 and i+2 of each triple in place. An array whose length is not a
        ' multiple of three throws before the proxy is touched.
        If SearchCiteria IsNot Nothing Then
            For i As Integer = 0 To SearchCiteria.Length - 1 Step 3
                SearchCiteria(i + 1) = ConvertToDoubleFromLocalToEnglish(SearchCiteria(i + 1))
                SearchCiteria(i + 2) = ConvertToDoubleFromLocalToEnglish(SearchCiteria(i + 2))
            Next
        End If
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()

            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord

            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        End Try
        Try
            Dim dt As New DataTable
            dt = oHyDrawDataServiceClient.GetLinkedSymbolData2022(SerialNo, manufacturer, modelCode, BaseModel, symbolName, _
                                                              libraryID, SearchCiteria, SearchCondition, _
                                                              UnitType, MaxData, IsUserOnlineData, DiskID)
            Return dt
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the symbol names linked to a base model for the given serial number and disk ID, or
    ''' Nothing on any setup or call failure.
    ''' </summary>
    Public Function GetSymbolNamesFromBaseModelServices(ByVal baseModel As String, ByVal HyDrawSerialNo As String, ByVal IsUserOnlineData As Boolean, ByVal DiskID As String) As System.Data.DataTable
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()

            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord

            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        End Try
        Try
            Dim dt As New DataTable
            dt = oHyDrawDataServiceClient.GetSymbolNamesFromBaseModelNew(baseModel, HyDrawSerialNo, IsUserOnlineData, DiskID)
            Return dt
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function
    ''' <summary>
    ''' Counterpart of GetSymbolNamesFromBaseModelServices that looks up the symbol names by model
    ''' code instead of base model.
    ''' </summary>
    Public Function GetSymbolNamesFromModelCodeServices(ByVal modelCode As String, ByVal HyDrawSerialNo As String, ByVal IsUserOnlineData As Boolean, ByVal DiskID As String) As System.Data.DataTable
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()

            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord

            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        End Try
        Try
            Dim dt As New DataTable
            dt = oHyDrawDataServiceClient.GetSymbolNamesFromModelCodeNew(modelCode, HyDrawSerialNo, IsUserOnlineData, DiskID)
            Return dt
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Searches base models by component type ID, manufacturers and model code. SearchBy and
    ''' MaxData are ByRef and are handed to the service unchanged, so both can come back altered.
    ''' </summary>
    Public Function GetSearchDataBaseModelServices(ByVal SerialNo As String, ByVal ComponentTypeId As Integer, ByVal manufacturer() As String, _
                                                 ByVal modelCode As String, ByVal SearchCriteria() As String, _
                                                 ByRef SearchBy As String, ByVal ApplicationID As Integer, _
                                                 ByVal UnitType As EnumUnitType, ByVal SearchCondition() As String, ByRef MaxData As Integer, ByVal IsUserOnlineData As Boolean, ByVal DiskID As String) As DataTable
        ' Numeric bounds in the criteria triples are normalised in place before they are sent,
        ' exactly as in the other search methods.
        If SearchCriteria IsNot Nothing Then
            For i As Integer = 0 To SearchCriteria.Length - 1 Step 3
                SearchCriteria(i + 1) = ConvertToDoubleFromLocalToEnglish(SearchCriteria(i + 1))
                SearchCriteria(i + 2) = ConvertToDoubleFromLocalToEnglish(SearchCriteria(i + 2))
            Next
        End If
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()

            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord

            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        End Try
        Try
            Dim dt As New DataTable
            ' Every argument is forwarded in the order the service operation expects; the UnitType
            ' enum and ApplicationID are passed through without conversion.
            dt = oHyDrawDataServiceClient.GetSearchDataBaseModelNew2021(SerialNo, ComponentTypeId, manufacturer, modelCode, SearchCriteria, _
                SearchBy, ApplicationID, UnitType, SearchCondition, MaxData, IsUserOnlineData, DiskID)
            Return dt
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function
    ''' <summary>
    ''' Fetches a named master table filtered by model family; both strings are passed as received
    ''' and the result is Nothing on failure.
    ''' </summary>
    Public Function GetMasterTableByModelFamily(ByVal oModelFamily As String, ByVal oTableName As String) As DataTable
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()

            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord


            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        End Try
        Try
            Dim dt As New DataTable
            dt = oHyDrawDataServiceClient.GetMasterTableByModelFamily(oModelFamily, oTableName)
            Return dt
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same as GetMasterTableByModelFamily except that the filter is a component type string.
    ''' </summary>
    Public Function GetMasterTableByComponentType(ByVal CompType As String, ByVal oTableName As String) As DataTable
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()

            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord


            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        End Try
        Try
            Dim dt As New DataTable
            dt = oHyDrawDataServiceClient.GetMasterTableByComponentType(CompType, oTableName)
            Return dt
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists the models linked to a base model within a component type. The criteria triples are
    ''' converted to "." decimals first, and MaxData is passed ByRef through to the service.
    ''' </summary>
    Public Function GetModelsLinkedByModelFamilyServices(ByVal SerialNo As String, ByVal ComponentTypeId As Integer, ByVal manufacturer() As String, _
                                               ByVal BaseModel As String, ByVal SearchCriteria() As String, _
                                               ByVal ApplicationID As Integer, ByVal UnitType As EnumUnitType, _
                                               ByVal SearchCondition As String(), ByRef MaxData As Integer, ByVal IsUserOnlineData As Boolean, ByVal DiskID As String) As DataTable
        ' Converts the second and third entry of each triple. The caller's array keeps the
        ' converted strings after the method returns.
        If SearchCriteria IsNot Nothing Then
            For i As Integer = 0 To SearchCriteria.Length - 1 Step 3
                SearchCriteria(i + 1) = ConvertToDoubleFromLocalToEnglish(SearchCriteria(i + 1))
                SearchCriteria(i + 2) = ConvertToDoubleFromLocalToEnglish(SearchCriteria(i + 2))
            Next
        End If
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()

            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord

            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        End Try
        Try
            Dim dt As New DataTable
            dt = oHyDrawDataServiceClient.GetModelsLinkedByModelFamilyNew2020(SerialNo, ComponentTypeId, manufacturer, BaseModel, SearchCriteria, _
                                                                     ApplicationID, UnitType, SearchCondition, MaxData, IsUserOnlineData, DiskID)
            Return dt
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function
    
    ''' <summary>
    ''' Looks up pump-motor adaptors by manufacturer, model code or part number, face-to-flange
    ''' length, frame size and pump mount. Only the string criteria are culture-normalised.
    ''' </summary>
    Public Function SelectPumpMotorAdaptor2022(ByVal manufacturers As String(), _
                                 ByVal modelCodeorpartnumber As String, _
                                   ByVal FTFLength As Double, _
                                   ByVal Framesize As String, _
                                   ByVal pumpmount As String, _
                                   ByVal SearchCriteria() As String, _
                                   ByVal SearchCondition() As String, _
                                   ByVal IsModelCodeSearch As Boolean, _
                                   ByVal appid As Integer) As System.Data.DataTable
        If SearchCriteria IsNot Nothing Then
            For i As Integer = 0 To SearchCriteria.Length - 1 Step 3
                SearchCriteria(i + 1) = ConvertToDoubleFromLocalToEnglish(SearchCriteria(i + 1))
                SearchCriteria(i + 2) = ConvertToDoubleFromLocalToEnglish(SearchCriteria(i + 2))
            Next
        End If
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()
            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord

            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        End Try
        Try
            ' FTFLength travels as a Double, so the service serialisation carries it independent
            ' of culture and it needs no ConvertToDoubleFromLocalToEnglish step.
            Dim dt As DataTable = oHyDrawDataServiceClient.SelectPumpMotorAdaptor(manufacturers, modelCodeorpartnumber, FTFLength, Framesize, pumpmount, SearchCriteria, SearchCondition, IsModelCodeSearch, appid)
            Return dt
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function
    ''' <summary>
    ''' Identical to SelectPumpMotorAdaptor2022 in preparation and cleanup; it differs only in
    ''' calling the service's SelectPumpMotorAdaptorIT operation.
    ''' </summary>
    Public Function SelectPumpMotorAdaptor2022IT(ByVal manufacturers As String(), _
                                      ByVal modelCodeorpartnumber As String, _
                                        ByVal FTFLength As Double, _
                                        ByVal Framesize As String, _
                                        ByVal pumpmount As String, _
                                        ByVal SearchCriteria() As String, _
                                        ByVal SearchCondition() As String, _
                                        ByVal IsModelCodeSearch As Boolean, _
                                        ByVal appid As Integer) As System.Data.DataTable
        ' The same in-place triple conversion; the array length must be a multiple of three.
        If SearchCriteria IsNot Nothing Then
            For i As Integer = 0 To SearchCriteria.Length - 1 Step 3
                SearchCriteria(i + 1) = ConvertToDoubleFromLocalToEnglish(SearchCriteria(i + 1))
                SearchCriteria(i + 2) = ConvertToDoubleFromLocalToEnglish(SearchCriteria(i + 2))
            Next
        End If
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()
            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord

            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        End Try
        Try
            ' The result is returned before Finally runs, and that later Close cannot change the
            ' value returned.
            Dim dt As DataTable = oHyDrawDataServiceClient.SelectPumpMotorAdaptorIT(manufacturers, modelCodeorpartnumber, FTFLength, Framesize, pumpmount, SearchCriteria, SearchCondition, IsModelCodeSearch, appid)
            Return dt
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function
    ''' <summary>
    ''' Fetches the linked documents for a model and reduces them to a single data-sheet string
    ''' through ComponentData.GetDataSheet.
    ''' </summary>
    Public Function GetDataSheet(ByVal SerialNo As String, ByVal modelCode As String, ByVal IsUserOnlineData As Boolean) As String
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()

            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord

            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        End Try
        Dim dt As DataTable
        Try
            ' dt is assigned only when the call succeeds; a failure returns Nothing from the
            ' Catch, so the reduction below is skipped.
            dt = oHyDrawDataServiceClient.GetLinkDocsNew(SerialNo, modelCode, IsUserOnlineData)
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
        ' This runs after the client has been closed, so ComponentData.GetDataSheet works on the
        ' already-received table without holding a connection open.
        Return ComponentData.GetDataSheet(dt)
    End Function
    ''' <summary>
    ''' Fetches the linked-document rows for a model and builds LinkedDocument objects whose
    ''' FolderPath joins the data path and the folder path with the separator that suits local or
    ''' online data.
    ''' </summary>
    Public Function GetLnkedDocs(ByVal SerialNo As String, ByVal modelCode As String, ByVal IsUserOnlineData As Boolean) As LinkedData
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()

            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord

            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        End Try
        Dim dt As DataTable
        Try
            dt = oHyDrawDataServiceClient.GetLinkDocsNew(SerialNo, modelCode, IsUserOnlineData)
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
        ' Stays Nothing when the table is Nothing or empty. The LinkedData built below is still
        ' returned in that case, with a Nothing LinkedDocuments, while service failures return
        ' Nothing for the whole result.
        Dim objLinkedDocs As LinkedDocuments = Nothing
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                objLinkedDocs = New LinkedDocuments()
                ' Columns are read by position: 1 is the file name, 2 the description, 3 the
                ' folder path, 4 the data path and 5 the online flag. Column 0 is never read.
                For count As Integer = 0 To dt.Rows.Count - 1
                    Dim doc As LinkedDocument = New LinkedDocument
                    doc.FileName = CStr(dt.Rows(count)(1))
                    doc.Description = CStr(dt.Rows(count)(2))
                    Dim strFPath As String = CStr(dt.Rows(count)(3))
                    Dim strDataPath As String = CStr(dt.Rows(count)(4))
                    Dim isDocOnlineData As Boolean = CBool(dt.Rows(count)(5))
                    ' Local documents are joined with a backslash and online documents with a
                    ' forward slash, and a separator is inserted only when the folder path lacks a
                    ' leading one. For example, "C:\Data" and "Docs" give "C:\Data\Docs", while
                    ' "srv/data" and "/docs" give "srv/data/docs".
                    If isDocOnlineData = False Then
                        If strFPath.StartsWith("\") = False Then
                            doc.FolderPath = strDataPath + "\" + strFPath
                        Else
                            doc.FolderPath = strDataPath + strFPath
                        End If
                    Else
                        If strFPath.StartsWith("/") = False Then
                            doc.FolderPath = strDataPath + "/" + strFPath
                        Else
                            doc.FolderPath = strDataPath + strFPath
                        End If
                    End If
                    objLinkedDocs.Add(doc)
                Next
            End If
        End If
        ' The wrapper is returned even when no documents were found, so callers must check
        ' LinkedDocuments for Nothing rather than the result.
        Dim objLinkedData As New LinkedData
        objLinkedData.LinkedDocuments = objLinkedDocs
        Return objLinkedData
    End Function
    ''' <summary>
    ''' Validates a subscription serial number. The return value says whether it is valid, and the
    ''' ByRef parameters carry the expiry flag, start date, expiry date and whether a communication
    ''' failure occurred.
    ''' </summary>
    Public Function ValidateSerialNo(ByVal serialNumber As String, ByRef SubscriptionExpired As Boolean, ByRef ExceptionOccured As Boolean, ByRef SubscriptionStartDate As DateTime, ByRef SubscriptionExpiryDate As DateTime) As Boolean
        ProxyChecking()
        ' Cleared first so that a False result can be told apart: ExceptionOccured stays False
        ' when the service rejected the serial number, and becomes True when the call never
        ' completed.
        ExceptionOccured = False

        Dim result As Boolean
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()

            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord

            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ExceptionOccured = True
            ProcessServiceException(ex)
            ' Returning Nothing from a Boolean function yields False, so an open failure reads as
            ' "not valid" with ExceptionOccured set to True.
            Return Nothing
        End Try
        Try
            ' SubscriptionExpired and both dates are passed ByRef into the service call, which is
            ' how they reach the caller.
            result = oHyDrawDataServiceClient.ValidateUserBySerialNumber(serialNumber, SubscriptionExpired, SubscriptionStartDate, SubscriptionExpiryDate)
            Return result
        Catch ex As Exception
            ExceptionOccured = True
            ProcessServiceException(ex)
            Return False
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try


    End Function
    ''' <summary>
    ''' Asks the service which licences are in use for a serial number and returns them as a string
    ''' array, or Nothing, with ExceptionOccured reporting any failure.
    ''' </summary>
    Public Function UserLicenseUsed(ByVal serialNumber As String, ByRef ExceptionOccured As Boolean) As String()
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient = Nothing
        ' ExceptionOccured is reset so that each call reports only its own failures, and arr
        ' starts as Nothing, which is the value returned when no result is received.
        ExceptionOccured = False
        Dim arr As String() = Nothing

        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()
            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord

            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ExceptionOccured = True
            ' Unlike the other methods, this Catch does not return, so execution goes on to the
            ' service call below even after an open failure.
            ProcessServiceException(ex)
        End Try
        Try
            ' arr is assigned only when the call succeeds, so any failure leaves it Nothing for
            ' the final Return.
            arr = oHyDrawDataServiceClient.UserLicenseUsed(serialNumber)
        Catch ex As Exception
            ExceptionOccured = True
            ProcessServiceException(ex)
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
        Return arr

    End Function
    ''' <summary>
    ''' Reports whether user-specific online data exists for the serial number; any failure gives
    ''' False.
    ''' </summary>
    Public Function ISUserDataAvailable(ByVal serialNumber As String) As Boolean
        If serialNumber Is String.Empty Then Return False
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()

            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord

            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ProcessServiceException(ex)

            ' Nothing converts to False for this Boolean result, which matches the False returned
            ' when the call itself fails.
            Return Nothing
        End Try
        Dim result As Boolean
        Try
            ' The result is held in a local and returned after Finally, so the service answer
            ' survives closing the client.
            result = oHyDrawDataServiceClient.IsUserOnlineDataAvailable(serialNumber)
        Catch ex As Exception
            ProcessServiceException(ex)
            Return False
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Fetches the property values of a single model and turns each column of the result into a
    ''' PropertySpec inside a ModelData, or returns Nothing on failure.
    ''' </summary>
    Public Function GetModelProperties(ByVal SerialNo As String, ByVal modelCode As String, ByVal UnitType As EnumUnitType, ByVal ISUserOnlineData As Boolean) As ModelData
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()
            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord

            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ProcessServiceException(ex)

            Return Nothing
        End Try
        Dim dt As DataTable
        Try
            dt = oHyDrawDataServiceClient.GetModelDataNew(SerialNo, modelCode, UnitType, ISUserOnlineData)
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
        ' A Nothing table, whether from a failed call or returned by the service, gives Nothing
        ' rather than an empty ModelData.
        If dt IsNot Nothing Then
            Dim mData As New ModelData
            ' The loop starts at column 1, so column 0 never becomes a property. For example,
            ' columns {ModelCode, Pressure, Flow} produce two properties, Pressure and Flow.
            For i As Integer = 1 To dt.Columns.Count - 1
                Dim oPropertySpec As New PropertySpec
                oPropertySpec.InternalName = dt.Columns(i).ColumnName
                oPropertySpec.Name = dt.Columns(i).Caption
                ' Only row 0 is read. The column name becomes InternalName, the caption becomes
                ' the display Name, and the cell text becomes Value.
                oPropertySpec.Value = dt.Rows(0)(i).ToString
                mData.AddProperty(oPropertySpec)
            Next
            Return mData
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Prepares process-wide networking before each service call. It reads the stored proxy
    ''' settings and either gives the existing default proxy credentials or probes the service and,
    ''' on proxy-type failures, installs an explicit WebProxy. It then turns off Expect100Continue.
    ''' </summary>
    Public Sub ProxyChecking()
        Dim NetURL As String = ""
        Dim port As String = ""
        Dim proxyUserName As String = ""
        Dim proxyPassword As String = ""
        Dim Domain As String = ""
        Dim Server As String = ""
        Dim IsNetworkProxy As Boolean = False
        Dim UseSharedCredentials As Boolean = True
        Dim proxyAddress As String = ""
        Dim isServiceAvailable As Boolean = False
        Dim isproblmwithproxy As Boolean = False

        ' ReadProxySettings fills the locals through ByRef parameters. Their initial values are
        ' empty strings, IsNetworkProxy False and UseSharedCredentials True, and these stand
        ' wherever the read does not overwrite them.
        Try
            Dim utility As New CUtility()
            utility.ReadProxySettings(NetURL, port, proxyUserName, proxyPassword, IsNetworkProxy, UseSharedCredentials)
            utility = Nothing
        Catch ex As Exception
            ' A failed read forces the branch that uses no explicit proxy. Because
            ' UseSharedCredentials starts True, the default proxy then receives credentials built
            ' from whatever user name and password were read, which are empty strings if none
            ' were.
            IsNetworkProxy = False
        End Try


        ' Without a configured network proxy the system default proxy is kept, and only its
        ' credentials are replaced when shared credentials are enabled.
        If Not IsNetworkProxy Then
            If UseSharedCredentials = True Then
                Dim credentailCache As New System.Net.NetworkCredential(proxyUserName, proxyPassword)
                System.Net.WebRequest.DefaultWebProxy.Credentials = credentailCache
            End If
        Else
            ' With a network proxy configured, a throw-away client is opened as a probe to test
            ' whether the service can be reached through the current default proxy.
            Dim oClient As HyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()
            Try
                ' If no client can be configured the whole Windows Forms application is told to
                ' exit, and the remaining steps, including the Expect100Continue change, are
                ' skipped.
                If oClient Is Nothing Then
                    System.Windows.Forms.Application.Exit()
                    Exit Sub
                End If
            Catch ex As NullReferenceException
                System.Windows.Forms.Application.Exit()
                Exit Sub
            End Try

            ' A successful Open means the current proxy setup works, so isproblmwithproxy stays
            ' False and the default proxy is left as it is.
            Try

                oClient.ClientCredentials.UserName.UserName = userName
                oClient.ClientCredentials.UserName.Password = passWord
                oClient.Open()
                isServiceAvailable = True
            Catch ex As Exception

                ' Only these two exception types, matched by their exact type name strings, count
                ' as proxy problems; any other open failure leaves the default proxy unchanged.
                If (ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException") Then
                    isproblmwithproxy = True
                End If

            Finally
                If oClient.State = CommunicationState.Created Or oClient.State = CommunicationState.Opened Then
                    oClient.Close()
                End If
            End Try
            ' On a proxy problem an explicit WebProxy is built from the stored address and port
            ' and made the process default for all later web requests.
            If isproblmwithproxy Then
                ' Comparing the Boolean with 0 is True only when shared credentials are off. In
                ' that case the proxy is given blank credentials instead of the stored ones.
                If UseSharedCredentials = 0 Then
                    proxyUserName = ""
                    proxyPassword = ""
                Else
                End If
                If NetURL.Contains("http://") Then
                    proxyAddress = NetURL + ":" + port + "/"
                Else

                    proxyAddress = "http://" + NetURL + ":" + port + "/"
                End If
                Dim proxyURI As New Uri(proxyAddress)
                ' The True argument makes the proxy bypass local addresses, so only non-local
                ' requests go through it.
                Dim myProxy As New System.Net.WebProxy(proxyURI, True)
                Dim credentailCache As New System.Net.NetworkCredential(proxyUserName, proxyPassword)
                myProxy.Credentials = credentailCache
                System.Net.WebRequest.DefaultWebProxy = myProxy

            End If

        End If
        ' Expect100Continue is turned off process-wide, so POST requests send their body without
        ' first waiting for a 100-Continue reply from the server or proxy.
        If System.Net.ServicePointManager.Expect100Continue = True Then
            System.Net.ServicePointManager.Expect100Continue = False
        End If
    End Sub
    ''' <summary>
    ''' Reads the manufacturer names from the local online-data settings XML. Any failure, such as a
    ''' missing file, bad XML or missing sections, falls back to a fixed two-name list.
    ''' </summary>
    Public Function FetchManufacturersFromXml() As String()
        Dim oUtility As New CUtility()
        Dim strPath As String = ""
        ' The file name is appended to CUtility.LocalSettingsPath with a backslash.
        strPath = oUtility.LocalSettingsPath + "\OnlineDataAccessSettings.xml"

        Dim xmlManuSetting As New ManufacturersSettings
        Try
            Dim xRead As New XmlSerializer(GetType(ManufacturersSettings))
            Using readSim As New StreamReader(strPath)
                xmlManuSetting = CType(xRead.Deserialize(readSim), ManufacturersSettings)
            End Using

            ' The array is sized from the deserialised name list, so three ManufacturerName
            ' entries give a three-element array in file order.
            Dim sManufacturers() As String = New String(xmlManuSetting.Manufacturers.ManufacturerNames.Length - 1) {}
            For i As Integer = 0 To xmlManuSetting.Manufacturers.ManufacturerNames.Length - 1
                sManufacturers(i) = xmlManuSetting.Manufacturers.ManufacturerNames(i).Name.ToString

            Next
            Return sManufacturers

        Catch ex As Exception


            ' Fixed fallback that is returned for every exception type, so callers always receive
            ' a non-empty array.
            Dim sManufacturers() As String = {"Parker", "Sun Hydraulics"}
            Return sManufacturers
        End Try

    End Function
    ''' <summary>
    ''' Validates a serial number through a new HyDrawComponentDataService and returns its Boolean
    ''' result; the ByRef values are filled by ValidateSerialNo.
    ''' </summary>
    Public Function ValidateVESTOnlineDataUser(ByVal ProductSerialNo As String, ByRef ExceptionOccured As Boolean, _
                                               ByRef SubscriptionStartDate As DateTime, _
                                               ByRef SubscriptionExpiryDate As DateTime, ByRef SubscriptionExpired As Boolean) As Boolean
        Dim oDataService As New HyDrawComponentDataService()
        ' The argument order differs from this method's own signature: SubscriptionExpired is the
        ' second argument of ValidateSerialNo but the last parameter here.
        If oDataService.ValidateSerialNo(ProductSerialNo, SubscriptionExpired, ExceptionOccured, SubscriptionStartDate, SubscriptionExpiryDate) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Rewrites a number written in the current culture into "." decimal form for the service.
    ''' Nothing and blank input give an empty string, and non-numeric text is returned trimmed but
    ''' otherwise unchanged.
    ''' </summary>
    Public Function ConvertToDoubleFromLocalToEnglish(ByVal StringValue As String) As String
        Dim dNonLocalDecimalValue As Double
        If StringValue IsNot Nothing Then
            StringValue = StringValue.Trim()
            If StringValue = String.Empty Then
                Return String.Empty
            End If
            ' IsNumeric and CDbl both parse using the current culture, so under a culture that
            ' uses a comma for decimals, "1.234,5" is read as 1234.5.
            If IsNumeric(StringValue) Then
                dNonLocalDecimalValue = CDbl(StringValue)
            Else
                Return StringValue
            End If
            Dim strNonLocalDecimal As String = String.Empty

            ' The provider fixes "." as the decimal separator. The default format applies no
            ' grouping, so 1234.5 is written as "1234.5".
            Dim provider As New System.Globalization.NumberFormatInfo()
            provider.NumberDecimalSeparator = "."
            provider.NumberGroupSeparator = ","
            Try
                ' If formatting throws, the trimmed original string is returned instead.
                strNonLocalDecimal = Convert.ToString(dNonLocalDecimalValue, provider)
                Return strNonLocalDecimal
            Catch ex As Exception
                Return StringValue
            End Try
        Else
            Return String.Empty
        End If
    End Function
    ''' <summary>
    ''' Turns a "." decimal string from the service into the current culture's form. Blank input
    ''' gives "0", and text that IsNumeric rejects under the current culture is returned unchanged.
    ''' </summary>
    Public Function ConvertToDoubleFromEnglishToLocal(ByVal StringValue As String) As String
        ' Trim is called before any check, so StringValue must not be Nothing.
        StringValue = StringValue.Trim()
        If StringValue = String.Empty Then
            ' The integer 0 is implicitly converted to the string "0".
            Return 0
        End If
        If IsNumeric(StringValue) Then
        Else
            Return StringValue
        End If
        Dim strLocalDecimal As String = String.Empty

        Dim provider As New System.Globalization.NumberFormatInfo()
        provider.NumberDecimalSeparator = "."
        provider.NumberGroupSeparator = ","
        Try
            ' Parsing uses "." as the decimal separator. Assigning the Double to a String then
            ' formats it in the current culture, so 1.5 comes out with the local decimal mark, for
            ' example "1,5".
            strLocalDecimal = Convert.ToDouble(StringValue, provider)
            Return strLocalDecimal
        Catch ex As Exception
            Return StringValue
        End Try

    End Function
    ''' <summary>
    ''' Returns the model data linked to a symbol in a given library, or Nothing when the client
    ''' cannot be opened or the call fails.
    ''' </summary>
    Public Function GetModelDataLinkedToSymbol(ByVal SymbolName As String, ByVal LibraryID As Integer) As System.Data.DataTable
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()

            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord


            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        End Try
        Try
            Dim dt As New DataTable
            dt = oHyDrawDataServiceClient.GetModelDataLinkedToSymbol(SymbolName, LibraryID)
            Return dt
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function


    ''' <summary>
    ''' Resolves a component type name to its ID for an application, sending the current culture so
    ''' the name is matched in the user's language.
    ''' </summary>
    Public Function GetCompTypeIDFromCompType(ByVal compType As String, ByVal AppID As Integer) As Integer
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()
            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord


            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ProcessServiceException(ex)
            ' Nothing converts to 0 for an Integer result, so 0 is what callers see when the
            ' connection or the lookup fails.
            Return Nothing
        End Try
        Try
            Dim CompTypeID As Integer = 0
            ' The culture object's string form is passed as the language argument of the _UNI
            ' operation.
            Dim sCurrentLanguage As String = oResManager.GetCurrentCulture().ToString
            CompTypeID = oHyDrawDataServiceClient.GetCompTypeIDFromCompType_UNI(compType, AppID, sCurrentLanguage)
            Return CompTypeID
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns the component types that have symbols for the serial number and application,
    ''' localised by the current culture.
    ''' </summary>
    Public Function GetComponentTypesWithSymbol(ByVal SerialNo As String, ByVal AppID As Integer, ByVal IsOnlineData As Boolean) As System.Data.DataTable
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()
            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord

            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        End Try
        Try
            Dim sCurrentLanguage As String = oResManager.GetCurrentCulture().ToString
            Return oHyDrawDataServiceClient.GetComponentTypesWithSymbol_UNI(SerialNo, AppID, IsOnlineData, sCurrentLanguage)
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Fetches component type groups filtered by the accessory and subsystem flags. IsFirstTime
    ''' silences the report of an open failure only.
    ''' </summary>
    Public Function GetCompTypeGroup(ByVal AppID As Integer, ByVal isAccessory As Boolean, ByVal isSubSystem As Boolean, Optional ByVal IsFirstTime As Boolean = False) As System.Data.DataTable
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()
            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord

            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ' During a first-time call an open failure returns Nothing without calling
            ' ProcessServiceException; a failure of the call itself is still reported below.
            If IsFirstTime = False Then ProcessServiceException(ex)
            Return Nothing
        End Try
        Try
            Dim sCurrentLanguage As String = oResManager.GetCurrentCulture().ToString
            Return oHyDrawDataServiceClient.GetCompTypeGroup(AppID, isAccessory, isSubSystem)
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns the symbols linked to a base model for one manufacturer, one library and a set of
    ''' component type IDs, passing the ID array to the service as given.
    ''' </summary>
    Public Function GetSymbolsLinkedToBaseModelManufacturerNCompTypeID(ByVal HyDrawSerialNo As String, _
                           ByVal Manfacturer As String, _
                           ByVal LibraryID As Integer, ByVal CompTypeID() As Integer, _
                           ByVal baseModel As String, _
                           ByVal IsUserOnlineData As Boolean) As System.Data.DataTable
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()
            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord


            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        End Try
        Try
            Dim dt As New DataTable
            dt = oHyDrawDataServiceClient.GetSymbolsLinkedToBaseModelManufacturerNCompTypeID( _
                                                                                       HyDrawSerialNo, _
                                                                                       Manfacturer, _
                                                                                       LibraryID, CompTypeID, _
                                                                                        baseModel, _
                                                                                       IsUserOnlineData _
                                                                                       )
            Return dt
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function
    ''' <summary>
    ''' Fetches an entire table by name from the service; TableName is forwarded unchanged and the
    ''' result is Nothing on failure.
    ''' </summary>
    Public Function GetTableData(ByVal TableName As String) As System.Data.DataTable
        ProxyChecking()
        Dim oHyDrawDataServiceClient As HyDrawDataServiceClient
        Try
            oHyDrawDataServiceClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()
            oHyDrawDataServiceClient.ClientCredentials.UserName.UserName = userName
            oHyDrawDataServiceClient.ClientCredentials.UserName.Password = passWord


            oHyDrawDataServiceClient.Open()
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        End Try
        Try
            Dim dt As DataTable = oHyDrawDataServiceClient.GetTableData(TableName)
            Return dt
        Catch ex As Exception
            ProcessServiceException(ex)
            Return Nothing
        Finally
            If oHyDrawDataServiceClient.State = CommunicationState.Created Or oHyDrawDataServiceClient.State = CommunicationState.Opened Then
                Try
                    oHyDrawDataServiceClient.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function
End Class
