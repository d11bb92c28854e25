Imports HyDrawCAD2022_Utility
Imports VestLocalization
Imports HyDrawCAD_DataInterface.HyDraw32BitDataService
Imports HyDrawSystem.Utilities
Imports HyDrawSystem
Imports System.ServiceModel
Imports Autodesk.AutoCAD.ApplicationServices
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application



''' <summary>
''' Each public member picks one of two back ends by calling MDataInterface.UseWCFService: the
''' 32-bit service client, reached through returnClientHyDraw32BitDataService, or the local
''' HyDrawDataManagerForApp.ExternalPortData held in oPortData. The constructor creates only one of
''' them, so the code relies on UseWCFService giving the same answer for the life of an instance.
''' Service failures are shown with MsgBox and turned into a Nothing, empty, zero or False result
''' rather than rethrown, so callers check results instead of catching exceptions.
''' </summary>
Public Class ExternalPortData : Implements IDisposable
    ''' <summary>
    ''' Supplies localized message text and the caption used by every message box in this class.
    ''' </summary>
    Private oResManager As ResManager
    Private msgCaption As String
    ''' <summary>
    ''' Local data manager, created by the constructor only when the service is not used; Dispose
    ''' releases it whenever it is set.
    ''' </summary>
    Private oPortData As HyDrawDataManagerForApp.ExternalPortData
    ''' <summary>
    ''' Set only when Dispose runs with disposing True, so a second Dispose call skips the service
    ''' shutdown.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Service client, created by the constructor in service mode and replaced by
    ''' returnClientHyDraw32BitDataService whenever it is faulted, closed or not yet open; Dispose
    ''' closes it.
    ''' </summary>
    Private clientHyDraw32BitDataService As HyDrawCAD80032BitDataServiceClient
    Private oShowMessage As Boolean = False

    ''' <summary>
    ''' Shuts the service session down in two steps: it first tells the service to close the
    ''' external-port connection opened by the constructor, then closes the WCF channel. A failure
    ''' in the first step only shows a message, so the Finally block still runs the channel close.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                ' The client is shut down only in service mode; in local mode the constructor
                ' never sets it.
                If MDataInterface.UseWCFService() Then
                    If Not clientHyDraw32BitDataService Is Nothing Then
                        Try
                            Try
                                clientHyDraw32BitDataService.CloseConnection_ExternalPortData()
                            Catch ex As Exception
                                MsgBox("Error Dispose Port")
                            End Try
                        Finally
                            ' Close is tried only in the Created or Opened state, because closing
                            ' a faulted WCF channel throws; a client in any other state is
                            ' aborted before the field is cleared below.
                            If clientHyDraw32BitDataService.State = CommunicationState.Created Or clientHyDraw32BitDataService.State = CommunicationState.Opened Then
                                clientHyDraw32BitDataService.Close()
                            Else
                                clientHyDraw32BitDataService.Abort()
                            End If
                        End Try
                    End If
                End If
                clientHyDraw32BitDataService = Nothing
                Me.disposed = True
            End If
        End If
        ' This is outside the disposing check, so the local manager is released even when called
        ' with disposing False.
        If Not oPortData Is Nothing Then
            oPortData.Dispose()
            oPortData = Nothing
        End If
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Use SupressFinalize in case a subclass
        ' of this type implements a finalizer.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Loads the message caption, then sets up the back end chosen by UseWCFService. In service
    ''' mode the client is opened and sent the CAD data path, so the service opens its external-port
    ''' store. In local mode the manager is built from the same data path and the CUtility instance.
    ''' </summary>
    Public Sub New()
        Me.oResManager = New ResManager
        msgCaption = Me.oResManager.GetString("HyDrawExternalPorts")
        Dim oCAdUtil As New CUtility
        If MDataInterface.UseWCFService() Then
            clientHyDraw32BitDataService = HyDrawDataServiceClientConfigurator.GetConfiguredClient32BitService()
            ' Connection errors are not rethrown: the user sees a message, the client is
            ' aborted and dropped, and returnClientHyDraw32BitDataService rebuilds it on the
            ' next call.
            Try
                clientHyDraw32BitDataService.Open()
                clientHyDraw32BitDataService.OpenConnection_ExternalPortData(oCAdUtil.DataPath.ToString())
            Catch ex As Exception
                If Not clientHyDraw32BitDataService Is Nothing Then
                    clientHyDraw32BitDataService.Abort()
                    clientHyDraw32BitDataService = Nothing
                End If

                ' Matches on the type name alone, so ProtocolException and
                ' EndpointNotFoundException get the restart-the-service message; any other error
                ' shows the generic text followed by the exception message.
                If ex.GetType.Name = "ProtocolException" Or ex.GetType.Name = "EndpointNotFoundException" Then
                    MsgBox(Me.oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), 0, Me.msgCaption)
                Else
                    MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                End If
            End Try
        Else
            oPortData = New HyDrawDataManagerForApp.ExternalPortData(oCAdUtil.DataPath.ToString(), oCAdUtil)
        End If
        oCAdUtil = Nothing
    End Sub
    ''' <summary>
    ''' Returns a usable service client, repairing it first when needed. An Opened client is
    ''' returned as is, and a Created one is opened and given the data path. A Faulted one is
    ''' aborted and replaced, while a Closed one, Nothing or any other state such as Opening is
    ''' replaced. For example, after a timeout faults the channel, the next call aborts it, builds a
    ''' new configured client, opens it, sends OpenConnection_ExternalPortData with the data path
    ''' and returns the new client.
    ''' </summary>
    Public Function returnClientHyDraw32BitDataService() As HyDrawCAD80032BitDataServiceClient
        Try
            If Not clientHyDraw32BitDataService Is Nothing Then


                If clientHyDraw32BitDataService.State = CommunicationState.Opened Then
                    Return clientHyDraw32BitDataService
                ElseIf clientHyDraw32BitDataService.State = CommunicationState.Created Then
                    ' A Created client has not been used yet, so both the channel open and the
                    ' service-side connection to the data path are needed before it is returned.
                    clientHyDraw32BitDataService.Open()
                    Dim oCAdUtil As New CUtility
                    clientHyDraw32BitDataService.OpenConnection_ExternalPortData(oCAdUtil.DataPath.ToString())
                    oCAdUtil = Nothing
                    Return clientHyDraw32BitDataService
                ElseIf clientHyDraw32BitDataService.State = CommunicationState.Faulted Then
                    ' Abort is used because a faulted channel cannot be closed cleanly; control
                    ' then falls through to the replacement below.
                    clientHyDraw32BitDataService.Abort()
                ElseIf clientHyDraw32BitDataService.State = CommunicationState.Closed Then
                    ' A closed WCF client cannot be reopened, so it is dropped and rebuilt below.
                    clientHyDraw32BitDataService = Nothing
                End If
            End If
        Catch ex As Exception
            ' An error while inspecting or opening the current client shows a message and aborts
            ' the client; control falls through to build a fresh client below.
            MsgBox(Me.oResManager.GetString("Error") & ex.Message)
            If Not clientHyDraw32BitDataService Is Nothing Then clientHyDraw32BitDataService.Abort()
        End Try
        ' Reached by every path that did not return above, so whatever client was held is
        ' discarded here.
        clientHyDraw32BitDataService = Nothing
        clientHyDraw32BitDataService = HyDrawDataServiceClientConfigurator.GetConfiguredClient32BitService()

        ' If opening the new client fails, it is still returned after the message; the caller's
        ' service call then fails and is handled by the caller's own Try block.
        Try
            clientHyDraw32BitDataService.Open()
            Dim oCAdUtil As New CUtility
            clientHyDraw32BitDataService.OpenConnection_ExternalPortData(oCAdUtil.DataPath.ToString())
            oCAdUtil = Nothing
        Catch ex As Exception
            If Not clientHyDraw32BitDataService Is Nothing Then clientHyDraw32BitDataService.Abort()

            If ex.GetType.Name = "ProtocolException" Or ex.GetType.Name = "EndpointNotFoundException" Then
                MsgBox(Me.oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), 0, Me.msgCaption)
            Else
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
            End If
        End Try

        Return clientHyDraw32BitDataService
    End Function

    ''' <summary>
    ''' In service mode any error is shown and Nothing is returned. The local branches here and in
    ''' the other methods have no Try, so exceptions from the local manager reach the caller.
    ''' </summary>
    Public Function GetProperties() As DataTable
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetProperties_ExternalPort()

            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetProperties
        End If
    End Function
    Public Function GetPortType() As DataTable
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetPortType()

            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetPortType
        End If
    End Function


    ''' <summary>
    ''' Fetches the port sizes that match the line kind, the port type and the pressure and flow
    ''' limits passed as strings. It then converts the table values into the requested unit system
    ''' through MDataInterface.ChangeTableValuesToCurrentUnitForPort. Both back ends also receive
    ''' unitType, and the conversion step runs after either one.
    ''' </summary>
    Public Function GetPortSizeData(ByVal pressureLine As Boolean, ByVal PortType As String, ByVal maxPressure As String, ByVal maxFlow As String, ByVal unitType As EnumUnitType) As DataTable
        Dim oDataTable As New DataTable
        If MDataInterface.UseWCFService() Then
            Try
                oDataTable = Me.returnClientHyDraw32BitDataService.GetPortSizeData(pressureLine, PortType, maxPressure, maxFlow, unitType)
            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                ' Returning here skips the unit conversion; a Nothing result from either back end
                ' skips it too, through the guard below.
                Return Nothing
            End Try
        Else
            oDataTable = oPortData.GetPortSizeData(pressureLine, PortType, maxPressure, maxFlow, unitType)
        End If
        If Not oDataTable Is Nothing Then
            MDataInterface.ChangeTableValuesToCurrentUnitForPort(oDataTable, unitType)
        End If

        Return oDataTable
    End Function

    ''' <summary>
    ''' Looks up the rows for one port type and size. Unlike the other overload, unitType is not
    ''' sent to either back end; it is used only to convert the returned values to the current unit
    ''' system.
    ''' </summary>
    Public Function GetPortSizeData(ByVal PortType As String, ByVal PortSize As String, ByVal unitType As EnumUnitType) As DataTable
        Dim oDataTable As New DataTable
        If MDataInterface.UseWCFService() Then
            Try
                oDataTable = Me.returnClientHyDraw32BitDataService.GetPortSizeDataByPortType(PortType, PortSize)
            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            oDataTable = oPortData.GetPortSizeData(PortType, PortSize)
        End If
        If Not oDataTable Is Nothing Then
            MDataInterface.ChangeTableValuesToCurrentUnitForPort(oDataTable, unitType)
        End If

        Return oDataTable
    End Function

    ''' <summary>
    ''' A service error returns 0; the local result is passed through CInt to coerce it to Integer.
    ''' </summary>
    Public Function GetPropertyID(ByVal displayName As String) As Integer
        If MDataInterface.UseWCFService() Then

            Try
                Return Me.returnClientHyDraw32BitDataService.GetPropertyID_ExternalPort_ByDisplayName(displayName)

            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try
        Else
            Return CInt(oPortData.GetPropertyID(displayName))

        End If
    End Function


    ''' <summary>
    ''' Maps an internal property name to its display name; a service error yields String.Empty
    ''' rather than Nothing.
    ''' </summary>
    Public Function GetPortPropertyDisplayName(ByVal internalName As String) As String
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetPortPropertyDisplayName(internalName)

            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oPortData.GetPortPropertyDisplayName(internalName)
        End If
    End Function

    ''' <summary>
    ''' Saves one port definition. The values are first copied and converted to database units, and
    ''' the existence check is keyed on the PortSize value of the caller's data. If that port
    ''' already exists, the user is asked whether to overwrite it: Yes updates the record, and No
    ''' saves nothing. Only the converted copy is sent, so the caller's ModelData is not modified
    ''' here.
    ''' </summary>
    Public Function SavePortDataToLibrary(ByVal portData As ModelData, ByVal unitType As EnumUnitType) As Boolean
        Dim oMortData As ModelData = ChangePropValueToDataBaseUnit(portData, unitType)
        ' This PortSize value is the key passed to IsPortExists and isPortExists below.
        Dim portType As String = portData.Item("PortSize").Value
        If MDataInterface.UseWCFService() Then
            Try
                ' The service takes a PropertySpec array rather than ModelData, so the converted
                ' properties are copied into one, indexed from 0 to PropertyCount - 1. With no
                ' properties, nothing is sent and the result is False.
                Dim propCount As Integer = oMortData.PropertyCount
                If propCount > 0 Then
                    Dim oProps(propCount - 1) As PropertySpec
                    For i As Short = 0 To propCount - 1S
                        oProps(i) = oMortData.Item(i)
                    Next
                    ' Answering No here leaves the Try block without a Return, so the function
                    ' ends with the Boolean default, False.
                    If Me.returnClientHyDraw32BitDataService.IsPortExists(portType) Then
                        If MsgBox(Me.oResManager.GetString("PortSizeAlreadyExistsWantToOverwrite"), MsgBoxStyle.YesNo, Me.msgCaption) = MsgBoxResult.Yes Then
                            ' The write goes through returnClientHyDraw32BitDataService, which
                            ' opens or replaces the client if it is no longer open.
                            Return Me.returnClientHyDraw32BitDataService.UpdatePortData(oProps, unitType)
                        End If
                    Else
                        Return Me.returnClientHyDraw32BitDataService.SavePortDataToLibrary(oProps, unitType)

                    End If
                Else
                    Return False
                End If
            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            ' The local branch builds no array; the converted ModelData is passed to the manager
            ' directly.
            If oPortData.isPortExists(portType) Then

                If MsgBox(Me.oResManager.GetString("PortSizeAlreadyExistsWantToOverwrite"), MsgBoxStyle.YesNo, Me.msgCaption) = MsgBoxResult.Yes Then
                    Return oPortData.UpdatePortData(oMortData, unitType)
                Else
                    Return False
                End If


            Else
                Return oPortData.SavePortDataToLibrary(oMortData, unitType)

            End If
        End If

    End Function

    ''' <summary>
    ''' Returns a new ModelData with the same properties as oProp, where each Real value with a
    ''' known unit category is passed to GetConvertedValueToDBUnit together with the chosen system's
    ''' primary unit for that category. It needs an active AutoCAD document, because the unit
    ''' categories are read through HyDrawUnits for MdiActiveDocument.
    ''' </summary>
    Private Function ChangePropValueToDataBaseUnit(ByVal oProp As ModelData, ByVal UnitType As EnumUnitType) As ModelData
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim oUtil As New HyDrawUnits(oDoc, False)
        Dim oHyDrawUnits As HyDrawUnits.Units = oUtil.Categories
        Dim primUnit As String
        Dim IntUnitCategID As Integer
        Dim oGenData As New HyDrawGenData
        ' The category settings and unit precision tables are read once here and filtered per
        ' property in the loop below.
        Dim oCatTable As DataTable = oGenData.GetUnitCategoryWithUnitSetting()
        Dim unitDataTable As DataTable = oGenData.GetUnitWithUnitPrecision()
        Dim oNewProp As New ModelData

        ' Copies each property into a new PropertySpec, so the conversion loop below writes to the
        ' copies and leaves the caller's data untouched; names are trimmed on the way.
        For Each oProps As PropertySpec In oProp
            Dim oNewSpec As New PropertySpec
            oNewSpec.InternalName = oProps.InternalName

            oNewSpec.Name = Trim(oProps.Name)

            oNewSpec.SortKey = oProps.SortKey

            oNewSpec.Value = oProps.Value

            oNewSpec.Visible = oProps.Visible
            oNewSpec.Datatype = oProps.Datatype
            oNewSpec.Displayable = oProps.Displayable
            oNewSpec.DesignProperty = oProps.DesignProperty
            oNewSpec.UnitCategory = oProps.UnitCategory
            oNewProp.AddProperty(oNewSpec)

        Next

        ' Only Real properties with a UnitCategory above 0 and a matching UnitCategoryID row are
        ' converted; any other property keeps its value. For example, UnitCategory 3 gives the
        ' filter "UnitCategoryID =3", and with ImperialUnit the category's PrimaryUnitImperial
        ' becomes primUnit.
        For Each oProp2 As PropertySpec In oNewProp
            If oProp2.Datatype = PropertySpec.EnumDataType.Real Then

                If oProp2.UnitCategory > 0 Then

                    Dim oCatSelectedRow() As DataRow = oCatTable.Select("UnitCategoryID =" & oProp2.UnitCategory)

                    If oCatSelectedRow.Length > 0 Then
                        If UnitType = EnumUnitType.ImperialUnit Then
                            primUnit = oHyDrawUnits.UnitCategory(oProp2.UnitCategory).PrimaryUnitImperial

                        Else
                            primUnit = oHyDrawUnits.UnitCategory(oProp2.UnitCategory).PrimaryUnitMetric

                        End If


                        ' The ID of the category object is passed to the converter together with
                        ' the matching category row.
                        IntUnitCategID = oHyDrawUnits.UnitCategory(oProp2.UnitCategory).ID

                        Dim primUnitrow As DataRow()
                        ' When the primary unit has a row in the precision table, that row is
                        ' passed to the converter as well; otherwise the overload without it is
                        ' used.
                        primUnitrow = unitDataTable.Select("InternalName='" & primUnit & "'")
                        If primUnitrow.Length > 0 Then

                            oProp2.Value = oGenData.GetConvertedValueToDBUnit(oProp2.Value, primUnit, IntUnitCategID, oCatSelectedRow(0), primUnitrow(0))

                        Else
                            oProp2.Value = oGenData.GetConvertedValueToDBUnit(oProp2.Value, primUnit, IntUnitCategID, oCatSelectedRow(0))

                        End If
                    Else

                        oProp2.Value = oProp2.Value
                    End If

                Else
                    oProp2.Value = oProp2.Value

                End If
            Else
                oProp2.Value = oProp2.Value
            End If

        Next

        ' Releases the HyDrawGenData instance that supplied the tables and the conversions.
        oGenData.Dispose()
        oGenData = Nothing
        Return oNewProp
    End Function


    ''' <summary>
    ''' Returns the design properties without unit conversion, unlike
    ''' GetPortDesignPropertiesInsertSymbol. In service mode the returned array is copied into a
    ''' Properties collection, and a Nothing or empty array yields an empty collection rather than
    ''' Nothing.
    ''' </summary>
    Public Function GetPortDesignProperties(ByVal UnitType As EnumUnitType) As Properties

        If MDataInterface.UseWCFService() Then
            Try

                Dim oPorts As PropertySpec() = Me.returnClientHyDraw32BitDataService.GetPortDesignProperties(UnitType)
                Dim oPorts2 As New Properties
                If Not oPorts Is Nothing Then
                    If oPorts.Length > 0 Then
                        For i As Short = 0 To oPorts.Length - 1S

                            oPorts2.AddProperty(oPorts(i))
                        Next
                    End If
                End If

                Return oPorts2
            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else

            Return oPortData.GetPortDesignProperties(UnitType)
        End If
    End Function

    ''' <summary>
    ''' Makes the same service call as GetPortDesignProperties, but the local branch uses the
    ''' manager's insert-symbol variant. Both results are converted to the current unit system with
    ''' MDataInterface.ChangePropValueToCurrentUnit before being returned.
    ''' </summary>
    Public Function GetPortDesignPropertiesInsertSymbol(ByVal UnitType As EnumUnitType) As Properties

        If MDataInterface.UseWCFService() Then
            Try

                Dim oPorts As PropertySpec() = Me.returnClientHyDraw32BitDataService.GetPortDesignProperties(UnitType)
                Dim oPorts2 As New Properties
                If Not oPorts Is Nothing Then
                    If oPorts.Length > 0 Then
                        For i As Short = 0 To oPorts.Length - 1S
                            oPorts2.AddProperty(oPorts(i))
                        Next
                    End If
                End If

                ' The conversion runs inside the Try, so an error while converting is also shown
                ' and turns into Nothing.
                Return MDataInterface.ChangePropValueToCurrentUnit(oPorts2, UnitType)
            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Dim oPorts2 As Properties = oPortData.GetPortDesignPropertiesInsertSymbol(UnitType)
            Return MDataInterface.ChangePropValueToCurrentUnit(oPorts2, UnitType)

        End If
    End Function

    ''' <summary>
    ''' Returns the port properties as the back end supplies them, with no unit conversion; a
    ''' Nothing or empty service array becomes an empty Properties collection.
    ''' </summary>
    Public Function GetPortProperties(ByVal UnitType As EnumUnitType) As Properties
        If MDataInterface.UseWCFService() Then
            Try
                ' GetPortProperties
                Dim oPorts As PropertySpec() = Me.returnClientHyDraw32BitDataService.GetPortProperties(UnitType)
                Dim oPorts2 As New Properties
                If Not oPorts Is Nothing Then
                    If oPorts.Length > 0 Then
                        For i As Short = 0 To oPorts.Length - 1S
                            oPorts2.AddProperty(oPorts(i))
                        Next
                    End If
                End If

                Return oPorts2
            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)

                Return Nothing
            End Try
        Else

            Return oPortData.GetPortProperties(UnitType)
        End If
    End Function

    ''' <summary>
    ''' oPorts2 is declared before the branch, so both back ends feed the single conversion call at
    ''' the end. A service error returns Nothing before that conversion is reached.
    ''' </summary>
    Public Function GetPortPropertiesInsertSymbol(ByVal UnitType As EnumUnitType) As Properties
        Dim oPorts2 As New Properties
        If MDataInterface.UseWCFService() Then
            Try
                ' GetPortProperties
                Dim oPorts As PropertySpec() = Me.returnClientHyDraw32BitDataService.GetPortPropertiesInsertSymbol(UnitType)

                If Not oPorts Is Nothing Then
                    If oPorts.Length > 0 Then
                        For i As Short = 0 To oPorts.Length - 1S
                            oPorts2.AddProperty(oPorts(i))
                        Next
                    End If
                End If


            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)

                Return Nothing
            End Try
        Else
            oPorts2 = oPortData.GetPortPropertiesInsertSymbol(UnitType)

        End If
        ' In local mode this conversion is outside any Try, so its errors reach the caller.
        Return MDataInterface.ChangePropValueToCurrentUnit(oPorts2, UnitType)
    End Function

    ''' <summary>
    ''' Returns the display property table for external ports from whichever back end is active.
    ''' </summary>
    Public Function GetDisplayProperties() As DataTable


        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetDisplayProperties_ExternalPort()

            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetDisplayProperties
        End If
    End Function

    ''' <summary>
    ''' Maps a display name to an internal name; the overload below does the same lookup by display
    ''' ID.
    ''' </summary>
    Public Function GetPropertyInternalName(ByVal DisplayName As String) As String
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetPropertyInternalName_ExternalPort_DisplayName(DisplayName)

            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetPropertyInternalName(DisplayName)
        End If

    End Function

    Public Function GetPropertyInternalName(ByVal DispID As Integer) As String
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetPropertyInternalName_ExternalPort_DispID(DispID)

            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetPropertyInternalName(DispID)
        End If

    End Function

    ''' <summary>
    ''' Nothing converts to 0 for an Integer result, so a service error returns 0 here, as it does
    ''' in GetPropertyUnitCategoryID, GetDesignPropertyUnitCategoryID and GetPropertyDataTypeID
    ''' below.
    ''' </summary>
    Public Function GetDisplayPropertyIDByInternalName(ByVal InternalName As String) As Integer
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetDisplayPropertyIDByInternalName(InternalName)

            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetDisplayPropertyIDByInternalName(InternalName)
        End If

    End Function

    ''' <summary>
    ''' Returns the details of one display property, selected by its ID.
    ''' </summary>
    Public Function GetDisplayPropertyInfo(ByVal displayPropID As Integer) As DataTable
        If MDataInterface.UseWCFService() Then
            Try

                Return Me.returnClientHyDraw32BitDataService.GetDisplayPropertyInfo_ExternalPort(displayPropID)

            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else

            Return oPortData.GetDisplayPropertyInfo(displayPropID)
        End If
    End Function

    ''' <summary>
    ''' These two overloads look up a display name by numeric property ID or by internal name; on a
    ''' service error, the by-name overload returns String.Empty and the by-ID overload returns
    ''' Nothing.
    ''' </summary>
    Public Function GetPropertyDisplayName(ByVal PropertyID As Integer) As String

        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetPropertyDisplayName(PropertyID)

            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetPropertyDisplayName(PropertyID)
        End If

    End Function

    Public Function GetPropertyDisplayName(ByVal internalName As String) As String

        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetPropertyDisplayName_ExternalPort_ByInternalName(internalName)

            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oPortData.GetPropertyDisplayName(internalName)
        End If

    End Function
    ''' <summary>
    ''' These are the design-property counterparts of the display-name lookups, by ID or by internal
    ''' name; both return Nothing on a service error.
    ''' </summary>
    Public Function GetDesignPropertyDisplayName(ByVal PropertyID As Integer) As String
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetDesignPropertyDisplayName_ExternalPort(PropertyID)

            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetDesignPropertyDisplayName(PropertyID)
        End If

    End Function

    Public Function GetDesignPropertyDisplayName(ByVal oInternalName As String) As String

        If MDataInterface.UseWCFService() Then
            Try

                Return Me.returnClientHyDraw32BitDataService.GetDesignPropertyDisplayName_ExternalPort_ByInternalName(oInternalName)


            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetDesignPropertyDisplayName(oInternalName)
        End If

    End Function

    ''' <summary>
    ''' Maps a design property's display name to its internal name; the overload below does the same
    ''' from the property ID.
    ''' </summary>
    Public Function GetDesignPropertyInternalName(ByVal DisplayName As String) As String
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetDesignPropertyInternalName_displayName_ExternalPort(DisplayName)

            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetDesignPropertyInternalName(DisplayName)
        End If
    End Function
    Public Function GetDesignPropertyInternalName(ByVal PropID As Integer) As String
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetDesignPropertyInternalName_PropID_ExternalPort(PropID)

            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetDesignPropertyInternalName(PropID)
        End If
    End Function

    ''' <summary>
    ''' Returns the unit category ID of a port property, looked up by internal name.
    ''' </summary>
    Public Function GetPropertyUnitCategoryID(ByVal InternalName As String) As Integer
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetPropertyUnitCategoryID_ExternalPort_ByInternalName(InternalName)

            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetPropertyUnitCategoryID(InternalName)
        End If
    End Function

    ''' <summary>
    ''' Returns the units string for a port property in the given unit system, as the back end
    ''' supplies it.
    ''' </summary>
    Public Function GetPropertyUnits(ByVal InternalName As String, ByVal UnitType As EnumUnitType) As String
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetPropertyUnits_ExternalPort(InternalName, UnitType)

            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetPropertyUnits(InternalName, UnitType)
        End If
    End Function

    ''' <summary>
    ''' Returns the units string for a design property in the given unit system.
    ''' </summary>
    Public Function GetDesignPropertyUnits(ByVal InternalName As String, ByVal UnitType As EnumUnitType) As String
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetDesignPropertyUnits_ExternalPort(InternalName, UnitType)

            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetDesignPropertyUnits(InternalName, UnitType)
        End If
    End Function

    Public Function GetDesignPropertyUnitCategoryID(ByVal InternalName As String) As Integer
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetDesignPropertyUnitCategoryID_ExternalPort_ByInternalName(InternalName)

            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetDesignPropertyUnitCategoryID(InternalName)
        End If
    End Function


    ''' <summary>
    ''' Returns the data type ID of a port property, looked up by internal name.
    ''' </summary>
    Public Function GetPropertyDataTypeID(ByVal InternalName As String) As Integer
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetPropertyDataTypeID_ExternalPort_ByInternalName(InternalName)

            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetPropertyDataTypeID(InternalName)
        End If
    End Function

    ''' <summary>
    ''' Unlike GetPortSizeData, this returns the table as the back end supplies it; there is no
    ''' ChangeTableValuesToCurrentUnitForPort step here, and unitType is only passed through.
    ''' </summary>
    Public Function GetPortSizeForPortType(ByVal PortType As String, unitType As EnumUnitType) As DataTable
        Dim oDataTable As New DataTable
        If MDataInterface.UseWCFService() Then
            Try
                oDataTable = Me.returnClientHyDraw32BitDataService.GetPortSizeforPortType(PortType, unitType)
            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            oDataTable = oPortData.GetPortSizeForPortType(PortType, unitType)
        End If

        Return oDataTable
    End Function

    ''' <summary>
    ''' This parameterless overload returns the design properties as a DataTable; in service mode it
    ''' comes from GetPortDesignProperties_InternalName.
    ''' </summary>
    Public Function GetPortDesignProperties() As DataTable
        Dim oDataTable As New DataTable
        If MDataInterface.UseWCFService() Then
            Try
                oDataTable = Me.returnClientHyDraw32BitDataService.GetPortDesignProperties_InternalName
            Catch ex As Exception
                MsgBox(Me.oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            oDataTable = oPortData.GetPortDesignProperties()
        End If
        Return oDataTable
    End Function

    ''' <summary>
    ''' This and the following three methods call the local manager directly, with no UseWCFService
    ''' check and no error handling, so they depend on the constructor having created oPortData.
    ''' </summary>
    Public Function GetDisplayPropertyInfoWithPropDetails(ByVal displayPropID As DataTable) As DataTable

        Return Me.oPortData.GetDisplayPropertyInfoWithPropDetails(displayPropID)
    End Function

    Public Function GetPropertyUnitCategoryIDFromInternalName(ByVal InternalName() As String) As DataTable
        Return Me.oPortData.GetPropertyUnitCategoryIDFromInternalName(InternalName)
    End Function

    Public Function GetPortDisplayPropertyWithUnitCategory() As DataTable
        Return Me.oPortData.GetPortDisplayPropertyWithUnitCategory()
    End Function

    Public Function GetUnitCategorywithInternalNameForDisplayFormat(ByVal prop1 As String, ByVal prop2 As String, ByVal prop3 As String) As DataTable
        Return Me.oPortData.GetUnitCategorywithInternalNameForDisplayFormat(prop1, prop2, prop3)
    End Function
End Class
