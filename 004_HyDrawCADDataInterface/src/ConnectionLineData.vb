Imports HyDrawSystem
Imports HyDrawSystem.Utilities
Imports System.Data.Odbc
Imports System.ServiceModel
Imports HyDrawCAD_DataInterface.HyDraw32BitDataService


''' <summary>
''' Handles line data related transactions
''' </summary>
''' <remarks></remarks>
Public Class ConnectionLineData
    Implements IDisposable
    ''' <summary>
    ''' Resource manager that supplies every localized message and caption shown here, and the
    ''' "Hydraulic" and "Pneumatic" names that the application-type branches compare against.
    ''' </summary>
    Private oResManager As VestLocalization.ResManager
    ''' <summary>
    ''' Local data manager. The constructor creates it only when UseWCFService returns False, so it
    ''' stays Nothing in service mode. Every method that calls it without checking the mode
    ''' therefore needs local mode.
    ''' </summary>
    Private oLineData As HyDrawDataManagerForApp.ConnectionLineData
    ''' <summary>
    ''' Set only after the service shutdown branch of Dispose has run, so that branch runs at most
    ''' once.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Service client. It is built in the constructor in service mode and may later be replaced by
    ''' returnClientHyDraw32BitDataService when it is faulted, closed or Nothing. Dispose closes it
    ''' and sets it to Nothing.
    ''' </summary>
    Private clientHyDraw32BitDataService As HyDrawCAD80032BitDataServiceClient
    Private oShowMessage As Boolean = False
    ''' <summary>
    ''' Created on first use by GetHyDrawGentData and released in Dispose. It stays Nothing until
    ''' then.
    ''' </summary>
    Private oHyDrawData As HyDrawGenData

    ' Dispose Method
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)

        ' The flag is set only inside the disposing branch. A call with disposing False leaves it
        ' False, so a later Dispose() can still shut the service down.
        If Not Me.disposed Then
            If disposing Then

                ' In local mode there is no client to close. Only the references and the local
                ' objects below are released.
                If MDataInterface.UseWCFService() = True Then

                    If Not clientHyDraw32BitDataService Is Nothing Then

                        ' The server-side connection is closed before the channel. Any error from
                        ' that call is swallowed so that the Finally block still runs.
                        Try
                            clientHyDraw32BitDataService.CloseConnection_ConnectionLineData()
                        Catch ex As Exception
                        Finally
                            ' Close is called only in the Created or Opened state. Calling Close
                            ' on a faulted WCF channel throws, so a client in any other state is
                            ' aborted before the reference is cleared below.
                            If clientHyDraw32BitDataService.State = CommunicationState.Created Or clientHyDraw32BitDataService.State = CommunicationState.Opened Then
                                clientHyDraw32BitDataService.Close()
                            Else
                                clientHyDraw32BitDataService.Abort()
                            End If
                        End Try

                    End If

                End If

                ' The reference is cleared in both modes, so nothing reuses the closed channel.
                clientHyDraw32BitDataService = Nothing

                Me.disposed = True

            End If
        End If
        ' These releases sit outside the disposed check and run on every call. Setting each field
        ' to Nothing after disposing it keeps a repeated Dispose from disposing the same object
        ' twice.
        If Not oLineData Is Nothing Then
            oLineData.Dispose()
            oLineData = Nothing
        End If
        If Not oHyDrawData Is Nothing Then
            ' Releases the cached object that GetHyDrawGentData created, if any. A later call to
            ' GetHyDrawGentData would create a new one.
            oHyDrawData.Dispose() : oHyDrawData = Nothing
        End If

    End Sub

    ' Implement IDisposable. 
    ' Do not make this method overridable. 
    ' A derived class should not be able to override this method. 
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Passing True releases both the service channel and the managed objects. SuppressFinalize
        ' then keeps the finalization queue from running cleanup again.
        Dispose(True)
        ' Take yourself off the Finalization queue 
        ' to prevent finalization code for this object
        ' from executing a second time.
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' initialisation module. sets default values
    ''' </summary>
    ''' <remarks></remarks>



    Public Sub New()
        ' Created first because both error handlers below need localized text from it.
        oResManager = New VestLocalization.ResManager
        ' Supplies DataPath, the data location that is sent to the service or passed to the local
        ' manager.
        Dim oCUtil As New HyDrawCAD2022_Utility.CUtility
        ' The mode is read once here to choose which backend to build, but the public methods
        ' check it again on every call. If it later returned False, those methods would use
        ' oLineData, which is Nothing in this branch.
        If MDataInterface.UseWCFService() = True Then

            ' Builds the client from the shared configurator. The client is opened immediately,
            ' not on first use.
            clientHyDraw32BitDataService = HyDrawDataServiceClientConfigurator.GetConfiguredClient32BitService()

            Try
                ' The channel is opened first, then the service is asked to open its
                ' connection-line data at this path. Dispose later pairs this with
                ' CloseConnection_ConnectionLineData.
                clientHyDraw32BitDataService.Open()
                clientHyDraw32BitDataService.OpenConnection_ConnectionLineData(oCUtil.DataPath.ToString)

            Catch ex As Exception
                If Not clientHyDraw32BitDataService Is Nothing Then
                    clientHyDraw32BitDataService.Abort()
                    clientHyDraw32BitDataService = Nothing
                End If
                ' Exception types are matched by simple name, as strings. A protocol or endpoint
                ' failure shows the restart-service message and any other error shows its text. In
                ' both cases the constructor still completes, and
                ' returnClientHyDraw32BitDataService retries later.
                If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then
                    MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, oResManager.GetString("HyDrawConnection"))
                Else
                    MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)

                End If

            End Try


        Else

            ' The only place oLineData is created. It gets the same data path and utility object
            ' as the service branch would use.
            oLineData = New HyDrawDataManagerForApp.ConnectionLineData(oCUtil.DataPath.ToString, oCUtil, 0)
        End If
        oCUtil = Nothing


    End Sub

    ''' <summary>
    ''' Returns a client ready for calls. An Opened client is reused as is. A Created client is
    ''' opened and connected to the data path. A Faulted client is aborted and a Closed or Nothing
    ''' client is dropped, and both are rebuilt below. Any other state, or an error in these
    ''' branches, also leads to a rebuild.
    ''' </summary>
    Function returnClientHyDraw32BitDataService() As HyDrawCAD80032BitDataServiceClient


        Try


            If Not clientHyDraw32BitDataService Is Nothing Then

                ' The common case: the open channel from the constructor or from an earlier call
                ' is returned without another round trip.
                If clientHyDraw32BitDataService.State = CommunicationState.Opened Then
                    Return clientHyDraw32BitDataService
                ElseIf clientHyDraw32BitDataService.State = CommunicationState.Created Then

                    ' A client that was built but never opened, for example when Open failed in
                    ' the constructor, gets the same open-then-connect sequence as the
                    ' constructor.
                    clientHyDraw32BitDataService.Open()
                    Dim oCUtil As New HyDrawCAD2022_Utility.CUtility
                    clientHyDraw32BitDataService.OpenConnection_ConnectionLineData(oCUtil.DataPath.ToString)

                    oCUtil = Nothing
                    Return clientHyDraw32BitDataService


                ElseIf clientHyDraw32BitDataService.State = CommunicationState.Faulted Then
                    ' Abort, not Close, because a faulted channel cannot close gracefully. Control
                    ' then leaves the If chain and a fresh client is built below.
                    clientHyDraw32BitDataService.Abort()
                ElseIf clientHyDraw32BitDataService.State = CommunicationState.Closed Then
                    ' A closed channel cannot be reopened in WCF, so it is dropped and replaced
                    ' below.
                    clientHyDraw32BitDataService = Nothing

                End If


            End If
        Catch ex As Exception
            ' The error is shown, but the method still goes on to build a fresh client below, so
            ' the caller still gets a client back.
            MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
            If Not clientHyDraw32BitDataService Is Nothing Then
                clientHyDraw32BitDataService.Abort()
            End If

        End Try

        ' Reached only when no usable client was returned above. The old reference is discarded
        ' before the configurator builds a new one.
        clientHyDraw32BitDataService = Nothing
        clientHyDraw32BitDataService = HyDrawDataServiceClientConfigurator.GetConfiguredClient32BitService()

        ' Same open-then-connect order as the constructor. If it fails, the message is shown but
        ' the client is still returned. The caller's service call then raises an error, and that
        ' caller's own handler reports it as well.
        Try
            clientHyDraw32BitDataService.Open()
            Dim oCUtil As New HyDrawCAD2022_Utility.CUtility
            clientHyDraw32BitDataService.OpenConnection_ConnectionLineData(oCUtil.DataPath.ToString)
            oCUtil = Nothing

        Catch ex As Exception
            If Not clientHyDraw32BitDataService Is Nothing Then clientHyDraw32BitDataService.Abort()

            ' Same name-based matching as the constructor, but this path uses "ConnectionData" as
            ' the caption key.
            If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then
                MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, oResManager.GetString("ConnectionData"))
            Else
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)

            End If

        End Try

        Return clientHyDraw32BitDataService

    End Function


    ''' <summary>
    ''' Gets connection type data from the connection types lookup table 
    ''' </summary>
    ''' <param name="internalName">internal name of the connection type </param>
    ''' <remarks></remarks>
    Public Function GetConnectionTypeData(ByVal internalName As String) As DataTable

        ' The pattern used by every dual-mode method: the mode is checked on each call. In service
        ' mode, any error shows a localized message and returns a neutral value. In local mode,
        ' oLineData is called with no handler, so its exceptions reach the caller.
        If MDataInterface.UseWCFService() = True Then
            Try
                ' On error this returns Nothing, so callers must check the table for Nothing
                ' before reading rows.
                Return returnClientHyDraw32BitDataService().GetConnectionTypeData(internalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return Nothing
            End Try
        Else
            Return oLineData.GetConnectionTypeData(internalName)
        End If

    End Function
    ''' <summary>
    ''' Gets all connection types
    ''' </summary>   
    ''' <remarks></remarks>
    Public Function GetConnectionTypes(ByVal UnitType As EnumUnitType) As DataTable
        ' UnitType is passed to the source unchanged. Unlike the Properties methods below, this
        ' table gets no unit conversion here.
        If MDataInterface.UseWCFService() = True Then
            Try
                ' Returns Nothing if either getting the client or the call itself fails.
                Return returnClientHyDraw32BitDataService().GetConnectionTypes(UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return Nothing
            End Try
        Else
            Return oLineData.GetConnectionTypes(UnitType)
        End If


    End Function
    ''' <summary>
    ''' Gets connection type internal name from display name 
    ''' </summary>
    ''' <param name="displayName">internal name of the connection type </param>
    ''' <remarks></remarks>
    Public Function GetConnectionInternalName(ByVal displayName As String) As String

        ' Maps a display name back to its internal name. It is the inverse of the internal-name
        ' lookups used elsewhere.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetConnectionInternalName(displayName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                ' The error value here is String.Empty, not Nothing, unlike the other string
                ' lookups in this class.
                Return String.Empty
            End Try
        Else
            Return oLineData.GetConnectionInternalName(displayName)
        End If

    End Function
    ''' <summary>
    ''' Updates line data with new values 
    ''' </summary>

    ''' <remarks></remarks>
    Public Function UpdateConnectionLine(ByVal internalName As String, ByVal ConnectionName As String, ByVal colorStr As String, ByVal lineType As String, ByVal lineWeight As Double, ByVal LineLayer As String) As Boolean
        ' The service operation takes five values, so LineLayer reaches the data only in local
        ' mode. The local call also passes a trailing 1.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().UpdateConnectionLine(internalName, ConnectionName, colorStr, lineType, lineWeight)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                ' False here covers service errors as well as updates the service reported as
                ' failed, so callers cannot tell the two apart.
                Return False
            End Try
        Else
            Return oLineData.UpdateConnectionLine(internalName, ConnectionName, colorStr, lineType, lineWeight, LineLayer, 1)
        End If


    End Function
    ''' <summary>
    ''' Gets connection type properties
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetConnectionProperties(ByVal connectionTypeIntName As String, ByVal UnitType As EnumUnitType) As Properties

        ' In service mode this stays Nothing if the call throws. That Nothing is then passed on to
        ' ChangePropValueToCurrentUnit.
        Dim oProperties As Properties = Nothing

        If MDataInterface.UseWCFService() = True Then
            Try
                ' The service returns a plain PropertySpec array, which is rebuilt into a
                ' Properties collection one spec at a time.
                Dim oPropSpecs() As PropertySpec = returnClientHyDraw32BitDataService().GetConnectionProperties(connectionTypeIntName, UnitType)
                ' Created before the Nothing and length checks, so a Nothing or empty array gives
                ' an empty collection, not Nothing.
                oProperties = New Properties

                If Not oPropSpecs Is Nothing Then
                    If oPropSpecs.Length > 0 Then
                        ' The counter is Int16 and the bound goes through CShort. For 3 specs, m
                        ' runs 0, 1, 2. An array longer than 32768 items would overflow CShort.
                        For m As Int16 = 0 To CShort(oPropSpecs.Length - 1)
                            oProperties.AddProperty(oPropSpecs(m))
                        Next
                    End If
                End If

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
            End Try
        Else


            oProperties = New Properties
            ' The empty collection from the line above is replaced at once by whatever the local
            ' manager returns.
            oProperties = oLineData.GetConnectionPropertiesForApps(connectionTypeIntName, UnitType)
        End If
        ' Both sources end here, so each mode's result goes through ChangePropValueToCurrentUnit
        ' with the same UnitType used for the query.
        Return ChangePropValueToCurrentUnit(oProperties, UnitType)

    End Function
    ''' <summary>
    ''' Gets connection type properties
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetConnectionDesignProperties(ByVal connectionTypeIntName As String, ByVal UnitType As EnumUnitType) As Properties

        ' Design-property counterpart of GetConnectionProperties, built the same way. It stays
        ' Nothing on a service error.
        Dim oProperties As Properties = Nothing

        If MDataInterface.UseWCFService() = True Then

            Try
                Dim oPropSpecs() As PropertySpec = returnClientHyDraw32BitDataService().GetConnectionDesignProperties(connectionTypeIntName, UnitType)

                ' An empty collection is built even when the service returns no specs.
                oProperties = New Properties
                If Not oPropSpecs Is Nothing Then
                    If oPropSpecs.Length > 0 Then
                        ' Same Int16 loop as the model-property version, with the same 32768-item
                        ' ceiling from CShort.
                        For m As Int16 = 0 To CShort(oPropSpecs.Length - 1)
                            oProperties.AddProperty(oPropSpecs(m))
                        Next
                    End If
                End If


            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
            End Try
        Else

            oProperties = New Properties

            ' Replaces the empty collection from the line above with the local manager's result.
            oProperties = oLineData.GetConnectionDesignPropertiesForApps(connectionTypeIntName, UnitType)

        End If
        ' Both modes go through ChangePropValueToCurrentUnit with the caller's UnitType.
        Return ChangePropValueToCurrentUnit(oProperties, UnitType)
    End Function
    ''' <summary>
    ''' Gets line types
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetLineTypes() As DataTable
        ' Line-type list. The service name and the local member name differ, so both must be kept
        ' in step when either side changes.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetLineTypes
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return Nothing
            End Try
        Else
            Return oLineData.GetLineTyes
        End If


    End Function
    ''' <summary>
    ''' Gets displayable properties 
    ''' </summary>
    ''' <remarks>gets the properties which can be displayed in property grid in Connection form </remarks>
    Public Function GetDisplayableModelProperties() As DataTable
        ' Rows list the model properties offered in the connection form's property grid. On a
        ' service error, Nothing is returned.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetDisplayableModelProperties_Connection
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDisplayableModelProperties
        End If


    End Function
    ''' <summary>
    ''' Gets displayable properties 
    ''' </summary>
    ''' <remarks>gets the properties which can be displayed in property grid in Connection form </remarks>
    Public Function GetDisplayableDesignProperties() As DataTable

        ' Design-property counterpart of GetDisplayableModelProperties, with the same Nothing on a
        ' service error.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetDisplayableDesignProperties_Connection
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDisplayableDesignProperties
        End If

    End Function
    ''' <summary>
    ''' Lazy accessor: the first call creates the object and later calls return the cached one until
    ''' Dispose releases it.
    ''' </summary>
    Private Function GetHyDrawGentData() As HyDrawGenData
        If oHyDrawData Is Nothing Then
            oHyDrawData = New HyDrawGenData

        End If

        Return oHyDrawData
    End Function
    ''' <summary>
    ''' Retrieve rowset based on size or pressure
    ''' </summary>
    ''' <param name="LineType">Line type </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SelectPipeOrTubeByPressureAndID(ByVal LineType As String, ByVal Material As String, ByVal ID As Double, ByVal pressure As Double,
                                                    ByVal UnitType As EnumUnitType) As System.Data.DataTable
        ' This empty table is replaced by the source's result in either branch.
        Dim oDt As New System.Data.DataTable
        If MDataInterface.UseWCFService() = True Then
            Try
                ' In service mode the service filters by line type, material, inside diameter and
                ' pressure, then returns the rows.
                oDt = returnClientHyDraw32BitDataService().SelectPipeOrTubeByPressureAndID(LineType, Material, ID, pressure, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                ' On a service error, Nothing is returned before the row check, so no conversion
                ' is attempted.
                Return Nothing
            End Try
        Else
            oDt = oLineData.SelectPipeOrTubeByPressureAndIDForApps(LineType, Material, ID, pressure, UnitType)
        End If
        ' Rows is read without a Nothing check, so the source must return a table. An empty table
        ' skips conversion and is returned as is.
        If oDt.Rows.Count > 0 Then
            ' The result of ChangeTableValuesToCurrentUnitForPipeNTube, if any, is not used. The
            ' same oDt reference is returned below.
            ChangeTableValuesToCurrentUnitForPipeNTube(oDt, UnitType)
        End If

        Return oDt
    End Function
    ''' <summary>
    ''' Retrieve line material types 
    ''' </summary>
    ''' <param name="LineType">Line type </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPipeOrTubeMaterials(ByVal LineType As String) As System.Data.DataTable

        ' Materials available for the given line type. They are used as the Material argument of
        ' the pipe and tube selections.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetPipeOrTubeMaterials(LineType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return Nothing
            End Try
        Else
            Return oLineData.GetPipeOrTubeMaterials(LineType)
        End If

    End Function

    ''' <summary>
    ''' Retrieve connection display properties 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetConnectionDisplayProperties() As System.Data.DataTable
        ' The service operation and the local GetDisplayProperties fill the same role. Nothing is
        ' returned on a service error.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetConnectionDisplayProperties()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDisplayProperties
        End If


    End Function
    ''' <summary>
    ''' Gets display property text 
    ''' </summary>
    ''' <param name="PropertyID">property id </param>
    ''' <remarks></remarks>
    Public Function GetPropertyDisplayName(ByVal PropertyID As Integer) As String
        ' Lookup by numeric ID. The service uses a separately named operation for each key type,
        ' while the local manager uses overloads of one name.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetPropertyDisplayName_Connection_PropertyID(PropertyID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return Nothing
            End Try
        Else
            Return oLineData.GetPropertyDisplayName(PropertyID)
        End If

    End Function
    'Gets the property display name based on the InternalName.
    Public Function GetPropertyDisplayName(ByVal InternalName As String) As String
        ' Lookup by internal name, going to a different service operation than the ID overload
        ' above.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetPropertyDisplayName_Connection_InternalName(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return Nothing
            End Try
        Else
            Return oLineData.GetPropertyDisplayName(InternalName)
        End If

    End Function
    ''' <summary>
    ''' Gets connection type id 
    ''' </summary>
    ''' <param name="InternalName">connection type internal name</param>
    ''' <remarks></remarks>
    Public Function GetConnectionTypeID(ByVal InternalName As String) As Integer

        ' 0 is returned on a service error, so callers cannot tell a failed lookup from a genuine
        ' 0 result.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetConnectionTypeID(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return 0
            End Try
        Else
            Return oLineData.GetConnectionTypeID(InternalName)
        End If


    End Function

    ''' <summary>
    ''' Resolves a property display name to its ID, with 0 as the service-error value.
    ''' </summary>
    Public Function GetPropertyID(ByVal displayName As String) As Integer
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetPropertyID(displayName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return 0
            End Try
        Else
            Return oLineData.GetPropertyID(displayName)
        End If
    End Function

    ''' <summary>
    ''' Gets Property InternalName from the provided name
    ''' </summary>
    ''' <param name="PropertyID">propert id </param>
    ''' <remarks></remarks>
    Public Function GetPropertyInternalName(ByVal PropertyID As Integer) As String
        ' Reverse of GetPropertyID by way of the internal name. It returns Nothing on a service
        ' error.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetPropertyInternalName_Connection(PropertyID)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return Nothing
            End Try
        Else
            Return oLineData.GetPropertyInternalName(PropertyID)
        End If

    End Function
    ''' <summary>
    ''' Gets ID for a display property based on it's InternalName.
    ''' </summary>
    ''' <param name="InternalName">Internal name of the property </param>
    ''' <remarks></remarks>
    Public Function GetDisplayPropertyIDByInternalName(ByVal InternalName As String) As Integer
        ' Display-property ID from an internal name, with 0 as the service-error value.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetDisplayPropertyIDByInternalName_Connection(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return 0
            End Try
        Else
            Return oLineData.GetDisplayPropertyIDByInternalName(InternalName)
        End If

    End Function
    'for design Property
    ''' <summary>
    ''' Gets property display name from the provided id
    ''' </summary>
    ''' <param name="PropertyID">Design propert id </param>
    ''' <remarks></remarks>
    Public Function GetDesignPropertyDisplayName(ByVal PropertyID As Integer) As String
        ' Design-property display name by ID. It returns Nothing on a service error.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetDesignPropertyDisplayName_Connection(PropertyID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDesignPropertyDisplayName(PropertyID)
        End If

    End Function

    'gets the designproperty display name based on InternalName
    Public Function GetDesignPropertyDisplayName(oInternalName As String) As String
        ' Internal-name overload of the lookup above, served by its own service operation.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetDesignPropertyDisplayName_Connection_ByInternalName(oInternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDesignPropertyDisplayName(oInternalName)
        End If


    End Function
    ''' <summary>
    ''' Gets Design Property InternalName from the provided name
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetDesignPropertyInternalName(ByVal DisplayName As String) As String


        ' Display name to internal name for design properties, the inverse of the overload above.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetDesignPropertyInternalName_Connection_DisplayName(DisplayName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDesignPropertyInternalName(DisplayName)
        End If


    End Function
    ''' <summary>
    ''' Gets property InternalName from the provided name
    ''' </summary>
    ''' <param name="PropertyID">Design propert id </param>
    ''' <remarks></remarks>
    Public Function GetDesignPropertyInternalName(ByVal PropertyID As Integer) As String
        ' ID to internal name for design properties. The two overloads are told apart only by
        ' parameter type.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetDesignPropertyInternalName_Connection_PropID(PropertyID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDesignPropertyInternalName(PropertyID)
        End If


    End Function


    ''' <summary>
    ''' Gets unitcategory id from the model property name
    ''' </summary>

    ''' <param name="InternalName">property name</param>
    ''' <remarks></remarks>
    Public Function GetPropertyUnitCategoryID(ByVal InternalName As String) As Integer
        ' Unit category for a model property, keyed by internal name, with 0 on a service error.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetPropertyUnitCategoryID_Connection_ByInternalName(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return 0
            End Try
        Else
            Return oLineData.GetPropertyUnitCategoryID(InternalName)
        End If

    End Function
    ''' <summary>
    ''' Gets Unit Categoery display name from the connection Property InternalName and UnitType
    ''' </summary>
    ''' <param name="UnitType"></param>
    ''' <param name="InternalName">the InternalName of the property </param>
    ''' <remarks></remarks>
    Public Function GetPropertyUnits(ByVal InternalName As String, ByVal UnitType As EnumUnitType) As String
        ' Unit text for a model property under the given unit system, so the same internal name
        ' can yield different units per UnitType.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetPropertyUnits_Connection(InternalName, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return Nothing
            End Try
        Else
            Return oLineData.GetPropertyUnits(InternalName, UnitType)
        End If

    End Function
    ''' <summary>
    ''' Gets unitcategory id from the design property name
    ''' </summary>

    ''' <param name="InternalName">property name</param>
    ''' <remarks></remarks>
    Public Function GetDesignPropertyUnitCategoryID(ByVal InternalName As String) As Integer

        ' Design-property version of GetPropertyUnitCategoryID, with 0 on a service error.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetDesignPropertyUnitCategoryID_Connection_ByInternalName(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return 0
            End Try
        Else
            Return oLineData.GetDesignPropertyUnitCategoryID(InternalName)
        End If

    End Function

    ''' <summary>
    ''' Gets Design Unit Categoery display name from the connection Property InternalName and UnitType
    ''' </summary>
    ''' <param name="UnitType"></param>
    ''' <param name="InternalName">the InternalName of the property </param>
    ''' <remarks></remarks>
    Public Function GetDesignPropertyUnits(ByVal InternalName As String, ByVal UnitType As EnumUnitType) As String

        ' Design-property version of GetPropertyUnits, also keyed by internal name and unit
        ' system.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetDesignPropertyUnits_Connection(InternalName, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDesignPropertyUnits(InternalName, UnitType)
        End If

    End Function

    ''' <summary>
    ''' Retrieves display properties for Connection Type Linked with both physical connection type and the specified connection type
    ''' and if physical connection type is not specified then the default properties are retreived
    ''' </summary>
    ''' <param name="ConnTypeID"></param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Function GetConnectionLinkedDisplayProperties(ByVal ConnTypeID As Integer) As DataTable
        ' Display properties linked to a connection type ID. Nothing is returned on a service
        ' error.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetConnectionLinkedDisplayProperties(ConnTypeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return Nothing
            End Try
        Else
            Return oLineData.GetConnectionLinkedDisplayProperties(ConnTypeID)
        End If

    End Function

    ''' <summary>
    ''' Details of a single display property by ID. Nothing is returned on a service error.
    ''' </summary>
    Public Function GetDisplayPropertyInfo(ByVal displayPropID As Integer) As DataTable
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetDisplayPropertyInfo_Connection(displayPropID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDisplayPropertyInfo(displayPropID)
        End If
    End Function

    ''' <summary>
    ''' Gets datatypeid of the model property name
    ''' </summary>
    ''' <param name="InternalName">property name</param>
    ''' <remarks></remarks>
    Public Function GetPropertyDataTypeID(ByVal InternalName As String) As Integer
        ' Data type ID for a model property, with 0 on a service error.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetPropertyDataTypeID_Connection_ByInternalName(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return 0
            End Try
        Else
            Return oLineData.GetPropertyDataTypeID(InternalName)
        End If

    End Function
    ''' <summary>
    ''' Gets datatypeid of the design property name
    ''' </summary>
    ''' <param name="InternalName">property name</param>
    ''' <remarks></remarks>
    Public Function GetDesignPropertyDataTypeID(ByVal InternalName As String) As Integer
        ' Data type ID for a design property, with 0 on a service error.
        If MDataInterface.UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetDesignPropertyDataTypeID_Connection_ByInternalName(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message, MsgBoxStyle.OkOnly)
                Return 0
            End Try
        Else
            Return oLineData.GetDesignPropertyDataTypeID(InternalName)
        End If

    End Function


    ''' <summary>
    ''' Gets properties to InternalName mapping. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetUnitCategorywithInternalName() As DataTable

        ' Local mode only: there is no mode check, and oLineData is Nothing when the service is in
        ' use.
        Return oLineData.GetUnitCategorywithInternalName

    End Function

    ''' <summary>
    ''' Gets properties to InternalName mapping for display format. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetUnitCategorywithInternalNameForDisplayFormat(prop1 As String, prop2 As String, prop3 As String) As DataTable

        ' Local mode only. The three names are passed to the local manager unchanged.
        Return oLineData.GetUnitCategorywithInternalNameForDisplayFormat(prop1, prop2, prop3)

    End Function


    ''' <summary>
    ''' Gets connection type properties
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetConnectionModelPropertiesTable(ByVal connectionTypeIntName As String, ByVal UnitType As EnumUnitType, ByVal ApplicationType As String, ByVal ConnectionType As String) As Properties

        ' Local mode only. The empty collection made below is always replaced by one of the three
        ' branch results.
        Dim oProperties As Properties = Nothing

        oProperties = New Properties

        ' The application type is trimmed and uppercased, then compared with the localized names.
        ' If GetString("Hydraulic") gave "Hydraulic", the input " hydraulic " would become
        ' "HYDRAULIC" and match. Any other value, including unknown ones, takes the electrical
        ' branch. Or evaluates both sides, and a Nothing ApplicationType throws.
        If (ApplicationType.Trim.ToUpperInvariant = oResManager.GetString("Hydraulic").ToUpperInvariant()) Or
                    (ApplicationType.Trim.ToUpperInvariant = oResManager.GetString("Pneumatic").ToUpperInvariant()) Then


            ' Unlike ApplicationType, ConnectionType is not trimmed. " External" or an empty
            ' string therefore selects the internal branch, and Nothing throws.
            If ConnectionType.ToUpperInvariant = "EXTERNAL" Then
                oProperties = oLineData.GetConnectionModelPropertiesForAppsExternal(connectionTypeIntName, UnitType)
            Else
                oProperties = oLineData.GetConnectionModelPropertiesForAppsInternal(connectionTypeIntName, UnitType)
            End If

        Else
            ' The electrical branch ignores ConnectionType.
            oProperties = oLineData.GetConnectionModelPropertiesForAppsElectrical(connectionTypeIntName, UnitType)
        End If

        ' Whichever branch ran, the result goes through ChangePropValueToCurrentUnit with the
        ' caller's UnitType.
        Return ChangePropValueToCurrentUnit(oProperties, UnitType)

    End Function
    ''' <summary>
    ''' Gets connection type properties
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetConnectionDesignPropertiesNew(ByVal connectionTypeIntName As String, ByVal UnitType As EnumUnitType, ByVal ApplicationType As String, ByVal ConnectionType As String) As Properties

        ' Local mode only. Design-property counterpart of GetConnectionModelPropertiesTable, with
        ' the same branch selection.
        Dim oProperties As Properties = Nothing


        oProperties = New Properties
        ' Same trimmed, case-insensitive match against the localized hydraulic and pneumatic names
        ' as the model-property version.
        If (ApplicationType.Trim.ToUpperInvariant = oResManager.GetString("Hydraulic").ToUpperInvariant()) Or
                    (ApplicationType.Trim.ToUpperInvariant = oResManager.GetString("Pneumatic").ToUpperInvariant()) Then


            ' External or internal is chosen only by an exact uppercased match on "EXTERNAL".
            If ConnectionType.ToUpperInvariant = "EXTERNAL" Then
                oProperties = oLineData.GetConnectionDesignPropertiesForAppsExternal(connectionTypeIntName, UnitType)
            Else
                oProperties = oLineData.GetConnectionDesignPropertiesForAppsInternal(connectionTypeIntName, UnitType)
            End If

        Else
            ' Any application type other than hydraulic or pneumatic reaches this electrical
            ' design-property query.
            oProperties = oLineData.GetConnectionDesignPropertiesForAppsNewElectrical(connectionTypeIntName, UnitType)
        End If

        ' Converted the same way as the model-property table.
        Return ChangePropValueToCurrentUnit(oProperties, UnitType)

    End Function
    ''' <summary>
    ''' Retrieves display properties for Connection Type Linked with both physical connection type and the specified connection type
    ''' and if physical connection type is not specified then the default properties are retreived
    ''' </summary>
    ''' <param name="ConnTypeID"></param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Function GetConnectionLinkedDisplayPropertiesNew(ByVal ConnTypeID As Integer, ByVal ApplicationType As String, ByVal ConnectionType As String) As DataTable

        ' Local mode only. It uses the same three-way branch as the property tables but returns
        ' the data manager's table with no unit conversion.
        If (ApplicationType.Trim.ToUpperInvariant = oResManager.GetString("Hydraulic").ToUpperInvariant()) Or
                    (ApplicationType.Trim.ToUpperInvariant = oResManager.GetString("Pneumatic").ToUpperInvariant()) Then


            ' The untrimmed ConnectionType chooses between the external and internal
            ' display-property tables.
            If ConnectionType.ToUpperInvariant = "EXTERNAL" Then
                Return oLineData.GetConnectionLinkedDisplayPropertiesExternal(ConnTypeID)
            Else
                Return oLineData.GetConnectionLinkedDisplayPropertiesInternal(ConnTypeID)
            End If

        Else
            Return oLineData.GetConnectionLinkedDisplayPropertiesNewElectrical(ConnTypeID)
        End If

    End Function
    ''' <summary>
    ''' Retrieves display properties for Connection Type Linked with both physical connection type and the specified connection type
    ''' and if physical connection type is not specified then the default properties are retreived
    ''' </summary>
    ''' <param name="ConnTypeID"></param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Function GetConnectionLinkedDisplayPropertiesPhysicalConnectionChanged(ByVal ConnTypeID As Integer, ByVal LineTypeID As Integer) As DataTable
        ' Local mode only. It returns the linked display properties for the given connection type
        ' ID together with a line type ID, with no conversion.
        Return oLineData.GetConnectionLinkedDisplayPropertiesPhysicalConnectionChanged(ConnTypeID, LineTypeID)
    End Function

    ''' <summary>
    ''' Retrieves model properties for physical connection type change - Update Property change
    ''' </summary>
    ''' <param name="UnitType"></param>
    ''' <returns>Properties</returns>
    ''' <remarks></remarks>
    Public Function GetModelPropertiesForPhysicalConnectionChanged(ByVal UnitType As EnumUnitType, ByVal LineType As String)
        ' No return type is declared, so callers receive Object. The Properties created below is
        ' replaced by the data manager's result.
        Dim oProperties As Properties = Nothing
        oProperties = New Properties

        ' The model properties come from the line type alone. No connection type is involved.
        oProperties = oLineData.GetConnectionModelPropertiesForPhysicalConnectionChanged(UnitType, LineType)
        Return ChangePropValueToCurrentUnit(oProperties, UnitType)

    End Function
    ''' <summary>
    ''' Retrieves design properties for physical connection type change - Update Property change
    ''' </summary>
    ''' <param name="UnitType"></param>
    ''' <returns>Properties</returns>
    ''' <remarks></remarks>
    Public Function GetDesignPropertiesForPhysicalConnectionChanged(ByVal UnitType As EnumUnitType, ByVal LineType As String)
        ' Also declared with no return type, so it returns Object. It is the design-property
        ' counterpart of the method above.
        Dim oProperties As Properties = Nothing
        oProperties = New Properties

        oProperties = oLineData.GetConnectionDesignPropertiesForPhysicalConnectionChanged(UnitType, LineType)
        Return ChangePropValueToCurrentUnit(oProperties, UnitType)

    End Function

    ''' <summary>
    ''' Retrieves display properties for physical connection type change - Update Property change
    ''' </summary>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Function GetDisplayPropertiesForPhysicalConnectionChanged(ByVal LineType As String) As DataTable
        ' Local mode only. The display properties for the line type are returned with no unit
        ' conversion.
        Return oLineData.GetConnectionDisplayPropertiesPhysicalConnectionChanged(LineType)
    End Function

    ''' <summary>
    ''' Retrieve rowset based on line material type and line Type without pressure rating
    ''' </summary>
    ''' <param name="LineType">Line type </param>
    ''' <param name="Material">Line material </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SelectPipeOrTube(ByVal LineType As String, ByVal Material As String, ByVal UnitType As EnumUnitType) As System.Data.DataTable
        ' The empty table made here is replaced by the data manager's result. Unlike
        ' SelectPipeOrTubeByPressureAndID, this path checks for Nothing before reading Rows.
        Dim oDt As New System.Data.DataTable
        oDt = oLineData.GetPipesOrTubes(LineType, Material)
        If Not oDt Is Nothing Then
            If oDt.Rows.Count > 0 Then
                ' Conversion is applied only when there are rows. A Nothing or empty result is
                ' returned as it came.
                ChangeTableValuesToCurrentUnitForPipeNTube(oDt, UnitType)
            End If
        End If
        Return oDt
    End Function

    ''' <summary>
    ''' Local mode only: it uses the local manager's ODBC connection directly.
    ''' </summary>
    Public Function CheckIfTableExists(ByVal TableName As String) As Boolean
        ' Dim sQuery(3) gives four restriction slots, matching the ODBC "Tables" schema
        ' restrictions of catalog, schema, table name and table type.
        Dim sQuery(3) As String
        ' Only the table-name slot is set. The other slots stay Nothing, which leaves them
        ' unfiltered, so a name like "PipeData" matches that table in any catalog or schema.
        sQuery(2) = TableName
        Dim dtTable As DataTable
        dtTable = oLineData.oConn.GetSchema("Tables", sQuery)
        ' Zero matching schema rows means the table does not exist. One or more rows means it
        ' does.
        If dtTable.Rows.Count = 0 Then
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' No return type is declared, so the data manager's result is returned as Object. Local mode
    ''' only.
    ''' </summary>
    Public Function GetValueOfOtherProperties(ByVal TableName As String, ByVal LineID As Integer)
        Return oLineData.GetValueOfOtherProperties(TableName, LineID)
    End Function
    ''' <summary>
    ''' Local mode only. This is the line type ID that other methods here take as LineTypeID.
    ''' </summary>
    Public Function GetLineTypeID(ByVal LineType As String) As Integer
        Return oLineData.GetLineTypeID(LineType)
    End Function
    ''' <summary>
    ''' No return type is declared, so the display name comes back as Object.
    ''' </summary>
    Public Function GetConnectionDisplayName(ByVal ConnInternalName As String)
        Return oLineData.GetConnectionDisplayName(ConnInternalName)
    End Function
    ''' <summary>
    ''' The ID is passed as a string, so 12 becomes "12". The line type ID stays an Integer, and the
    ''' result is returned as Object.
    ''' </summary>
    Public Function CheckConnTypeLinkWithPhysicalConnectionType(ByVal ConnTypeID As Integer, ByVal LineTypeID As Integer)
        Return oLineData.IsConnTypeLinkedToPhysicalConnectionType(CStr(ConnTypeID), LineTypeID)
    End Function

    ''' <summary>
    ''' Retrieves model properties for physical connection type change - Update Property change
    ''' </summary>
    ''' <param name="UnitType"></param>
    ''' <returns>Properties</returns>
    ''' <remarks></remarks>
    Public Function GetModelPropertiesForUpdateProperties(ByVal UnitType As EnumUnitType, ByVal LineType As String) As Properties
        ' Calls the same data-manager method as GetModelPropertiesForPhysicalConnectionChanged but
        ' declares Properties as the return type.
        Dim oProperties As Properties = Nothing
        oProperties = New Properties

        oProperties = oLineData.GetConnectionModelPropertiesForPhysicalConnectionChanged(UnitType, LineType)
        Return ChangePropValueToCurrentUnit(oProperties, UnitType)

    End Function
    ''' <summary>
    ''' Retrieves design properties for physical connection type change - Update Property change
    ''' </summary>
    ''' <param name="UnitType"></param>
    ''' <returns>Properties</returns>
    ''' <remarks></remarks>
    Public Function GetDesignPropertiesForUpdateProperties(ByVal UnitType As EnumUnitType, ByVal LineType As String) As Properties
        ' Same query as GetDesignPropertiesForPhysicalConnectionChanged, with Properties as the
        ' declared return type.
        Dim oProperties As Properties = Nothing
        oProperties = New Properties

        oProperties = oLineData.GetConnectionDesignPropertiesForPhysicalConnectionChanged(UnitType, LineType)
        Return ChangePropValueToCurrentUnit(oProperties, UnitType)

    End Function

    ''' <summary>
    ''' Retrieves display properties for physical connection type change - Update Property change
    ''' </summary>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Function GetDisplayPropertiesForUpdateProperties(ByVal LineType As String) As DataTable
        ' Same query as GetDisplayPropertiesForPhysicalConnectionChanged. Local mode only, with no
        ' conversion.
        Return oLineData.GetConnectionDisplayPropertiesPhysicalConnectionChanged(LineType)
    End Function

    ''' <summary>
    ''' Get line type internalname from line type 
    ''' </summary>
    ''' <param name="LineType">line type </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLineTypeInternalName(ByVal LineType As String) As String
        ' Local mode only. It maps a line type to its internal name.
        Return oLineData.GetLineTypeInternalName(LineType)
    End Function

    ''' <summary>
    ''' Get property unitcategory IDs from the InternalName
    ''' </summary>   
    ''' <param name="InternalName">propertyinternalname</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPropertyUnitCategoryIDFromInternalName(ByVal InternalName() As String) As DataTable
        ' Takes an array of internal names and returns their unit category IDs as one table,
        ' instead of making a call per name as GetPropertyUnitCategoryID does.
        Return oLineData.GetPropertyUnitCategoryIDFromInternalName(InternalName)
    End Function

    ''' <summary>
    ''' Retrieve rowset based on line material type and line Type without pressure rating
    ''' </summary>
    ''' <param name="LineType">Line type </param>
    ''' <param name="Material">Line material </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SelectPipeOrTube(ByVal LineType As String, ByVal Material As String, ByVal UnitType As EnumUnitType, ByVal oProperties() As String) As System.Data.DataTable
        ' Overload that passes a list of property names to the data manager with line type and
        ' material. Conversion and the Nothing check are the same as in the two-argument version.
        Dim oDt As New System.Data.DataTable
        oDt = oLineData.GetPipesOrTubes(LineType, Material, oProperties)
        If Not oDt Is Nothing Then
            If oDt.Rows.Count > 0 Then
                ChangeTableValuesToCurrentUnitForPipeNTube(oDt, UnitType)
            End If
        End If
        Return oDt
    End Function

    ''' <summary>
    ''' Retrieves display Property information for physical connection type change - Update Property change
    ''' </summary>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Function GetDisplayPropertyInfoWithPropDetails(ByVal displayPropID As DataTable) As DataTable
        ' Despite its name, the parameter is a table of display property rows. It is passed to the
        ' local manager as is.
        Return oLineData.GetDisplayPropertyInfoWithPropDetails(displayPropID)
    End Function

    ''' <summary>
    ''' Local mode only. It reports whether the internal name belongs to a design property rather
    ''' than a model property.
    ''' </summary>
    Public Function isDesignProperty(ByVal internalName As String) As Boolean
        Return oLineData.isDesignProperty(internalName)
    End Function

End Class
