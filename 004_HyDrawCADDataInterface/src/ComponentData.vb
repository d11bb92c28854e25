Imports System.Data.OleDb
Imports HyDrawSystem
Imports HyDrawSystem.Utilities
Imports HyDrawDataManagerForApp
Imports System.Windows.Forms
Imports VestLocalization
Imports HyDrawCAD_DataInterface.HyDraw32BitDataService
Imports System.ServiceModel


''' <summary>
''' ComponentData is a routing layer. Each public method checks UseWCFService() and sends the
''' request to one of two back ends: the local HyDrawDataManagerForApp.ComponentData held in
''' oDataComponent, or the service client. Many methods then convert numeric values between database
''' units and the unit system the caller passes. The constructor creates only one of the two back
''' ends, so the class relies on UseWCFService() giving the same answer for the object's whole life.
''' Service-side failures are shown in a message box and come back as Nothing, False, 0 or an empty
''' string; failures in local branches mostly reach the caller. Dispose ends the service session or
''' releases the local manager.
''' </summary>
Public Class ComponentData : Implements IDisposable

    ''' <summary>
    ''' Caption for the message boxes. The constructor replaces this literal with the localized
    ''' "HyDrawComponentData" text before any box can be shown.
    ''' </summary>
    Private msgCaption As String = "HyDraw Component Data"
    ''' <summary>
    ''' The local data manager. Only the constructor's local branch assigns it, so it stays Nothing
    ''' when the service is used. Any method that reads it without checking UseWCFService()
    ''' therefore needs an instance built in local mode.
    ''' </summary>
    Private oDataComponent As HyDrawDataManagerForApp.ComponentData
    ''' <summary>
    ''' The service channel. returnClientHyDraw32BitDataService replaces it whenever it is not
    ''' usable, so code should reach it through that method and not keep its own copy of the
    ''' reference.
    ''' </summary>
    Private clientHyDraw32BitDataService As HyDrawCAD80032BitDataServiceClient
    ''' <summary>
    ''' Supplies every localized message text and caption used in this class, including the texts
    ''' handed to the SelectComponentType dialog.
    ''' </summary>
    Private oResManager As ResManager = New ResManager()
    Private oShowMessage As Boolean = False

    ''' <summary>
    ''' Reports the local manager's connection-error flag. It reads oDataComponent, so it only has
    ''' meaning for an instance created in local mode.
    ''' </summary>
    Public Function ErrorInConnection() As Boolean

        Return oDataComponent.ErrorInDataConnection
    End Function

    ''' <summary>
    ''' General-data helper shared by the unit code. GetCompCustProperty and
    ''' ChangePropValueToDataBaseUnit overwrite it from GetHyDrawGentData() on every call.
    ''' GetUnitNCategoryDetails fills it only while it is still Nothing.
    ''' </summary>
    Private oHyDrawData As HyDrawGenData
    Private oUnitCategory As DataTable
    Private oUnitsDetails As DataTable

    ''' <summary>
    ''' Chooses the back end once, for the object's lifetime. In service mode it opens the channel
    ''' and then the component-data connection on the service for the project's data path; otherwise
    ''' it builds the local manager for the same path. Connection failures are shown to the user,
    ''' not thrown, so the object is always created. Later calls must cope with a client that never
    ''' opened.
    ''' </summary>
    Sub New()
        If oResManager Is Nothing Then
            oResManager = New ResManager
        End If

        msgCaption = oResManager.GetString("HyDrawComponentData")

        ' The CUtility instance supplies DataPath to both branches, and the local branch also
        ' hands the instance itself to the manager.
        Dim ProjectPath As New HyDrawCAD2022_Utility.CUtility

        If UseWCFService() = True Then

            clientHyDraw32BitDataService = HyDrawDataServiceClientConfigurator.GetConfiguredClient32BitService
            Try
                ' Open must succeed before OpenConnection_ComponentData, because that call is the
                ' first operation sent over the channel and it binds the service session to this
                ' project's data path.
                clientHyDraw32BitDataService.Open()
                clientHyDraw32BitDataService.OpenConnection_ComponentData(ProjectPath.DataPath.ToString)
            Catch ex As Exception
                If clientHyDraw32BitDataService IsNot Nothing Then
                    clientHyDraw32BitDataService.Abort()
                    clientHyDraw32BitDataService = Nothing
                End If
                ' Exceptions are matched by type name, so a ProtocolException or
                ' EndpointNotFoundException gets the restart-service message. Any other exception
                ' shows the generic component-data text followed by the exception message.
                If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then
                    MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, msgCaption)
                Else
                    MsgBox(oResManager.GetString("ErrorComponentData") & ex.Message)
                End If
            End Try

        Else
            oDataComponent = New HyDrawDataManagerForApp.ComponentData(ProjectPath.DataPath.ToString, ProjectPath, 0)
        End If
        ProjectPath = Nothing

    End Sub
    ''' <summary>
    ''' Every service call goes through here to get a channel that is ready to use. An Opened
    ''' channel is returned as it is. A Created one is opened and its component-data connection set
    ''' up first. A Faulted channel is aborted and a Closed one dropped. Those states, any other
    ''' state and any exception all fall through to building a new configured client, opening it and
    ''' opening the connection again. If that rebuild fails, the message is shown and the unopened
    ''' client is still returned, so the caller's service call fails into its own catch.
    ''' </summary>
    Public Function returnClientHyDraw32BitDataService() As HyDrawCAD80032BitDataServiceClient

        Try
            If Me.clientHyDraw32BitDataService IsNot Nothing Then
                If Me.clientHyDraw32BitDataService.State = CommunicationState.Opened Then
                    Return Me.clientHyDraw32BitDataService
                ElseIf Me.clientHyDraw32BitDataService.State = CommunicationState.Created Then
                    ' A Created channel has not sent anything yet, so the component-data
                    ' connection must be opened on it here, exactly as the constructor does,
                    ' before any operation can use the session.
                    clientHyDraw32BitDataService.Open()
                    Dim oPath As New HyDrawCAD2022_Utility.CUtility
                    clientHyDraw32BitDataService.OpenConnection_ComponentData(oPath.DataPath.ToString)
                    oPath = Nothing
                    Return Me.clientHyDraw32BitDataService
                ElseIf Me.clientHyDraw32BitDataService.State = CommunicationState.Faulted Then
                    ' Abort is used rather than Close because WCF's Close throws on a Faulted
                    ' channel, while Abort tears it down at once. Control then moves on to build a
                    ' replacement below.
                    Me.clientHyDraw32BitDataService.Abort()
                ElseIf Me.clientHyDraw32BitDataService.State = CommunicationState.Closed Then
                    Me.clientHyDraw32BitDataService = Nothing
                End If
            End If

        Catch ex As Exception
            MsgBox(oResManager.GetString("Error") & ex.Message)
            If Me.clientHyDraw32BitDataService IsNot Nothing Then Me.clientHyDraw32BitDataService.Abort()
        End Try
        ' Reached for every case except an Opened channel or a successful open from Created. The
        ' old reference is dropped, and a freshly configured client takes its place in the field.
        clientHyDraw32BitDataService = Nothing
        clientHyDraw32BitDataService = HyDrawDataServiceClientConfigurator.GetConfiguredClient32BitService
        Try
            clientHyDraw32BitDataService.Open()
            Dim oPath As New HyDrawCAD2022_Utility.CUtility
            clientHyDraw32BitDataService.OpenConnection_ComponentData(oPath.DataPath.ToString)
            oPath = Nothing
        Catch ex As Exception
            If clientHyDraw32BitDataService IsNot Nothing Then clientHyDraw32BitDataService.Abort()
            If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then
                MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, msgCaption)
            Else
                MsgBox(oResManager.GetString("Error") & ex.Message)
            End If
        End Try
        ' The returned object is the one now stored in the field, so a later Dispose closes this
        ' newest channel and not an earlier one.
        Return Me.clientHyDraw32BitDataService
    End Function

    ''' <summary>
    ''' Guards the managed clean-up so that a second Dispose(True) does not try to end the service
    ''' session or close the channel again.
    ''' </summary>
    Private disposed As Boolean = False

    ''' <summary>
    ''' Standard dispose pattern. With disposing True in service mode, it ends the session with
    ''' CloseConnection_ComponentData and ignores any error from that call. It then closes the
    ''' channel when it is Created or Opened and aborts it otherwise, as Close on Faulted throws.
    ''' Finally it clears the field and marks the object disposed. The local manager is released
    ''' outside the disposed check; repeat calls do nothing because the field is set to Nothing
    ''' after the first release.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                If UseWCFService() Then
                    ' End the session when the object is disposed.
                    If (Not (Me.clientHyDraw32BitDataService) Is Nothing) Then
                        Try
                            ' Ends the component-data session on the service before the channel
                            ' goes away. A failure here is ignored so that the Finally block still
                            ' closes the channel.
                            Me.clientHyDraw32BitDataService.CloseConnection_ComponentData()
                        Catch ex As Exception
                        Finally
                            ' Close the channel.
                            If ((Me.clientHyDraw32BitDataService.State = CommunicationState.Created) _
                                        Or (Me.clientHyDraw32BitDataService.State = CommunicationState.Opened)) Then
                                Me.clientHyDraw32BitDataService.Close()
                            Else
                                Me.clientHyDraw32BitDataService.Abort()
                            End If
                        End Try
                    End If
                End If
                Me.clientHyDraw32BitDataService = Nothing
                ' Indicate that the instance has been disposed.
                Me.disposed = True
            End If
        End If

        ' Runs whatever value disposing has, and on every call. After the first call the field is
        ' Nothing, so nothing happens on later ones.
        If Not (oDataComponent Is Nothing) Then
            oDataComponent.Dispose()
            oDataComponent = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Public entry point for callers and Using blocks. SuppressFinalize tells the runtime that no
    ''' finalizer needs to run for this object once managed clean-up has happened.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Accessory search. In service mode both arrays are split into positional arguments, so
    ''' SearchCriteria needs at least 15 entries and SearchCondition at least 3. A shorter array
    ''' throws IndexOutOfRangeException, which the catch turns into a message and a Nothing result.
    ''' In local mode the arrays are passed whole, and the manager decides how to read them.
    ''' </summary>
    Public Function GetAcessoryList(ByVal ApplicationID As Integer, ByVal compTypeId As Integer, ByVal modelCode As String, ByVal manufacurer As String, ByVal ModelsWithSymbols As Boolean, ByVal SearchCriteria As String(), ByVal UnitType As EnumUnitType, ByVal SearchCondition As String()) As DataTable
        If UseWCFService() = True Then

            Try
                ' Positions 0 to 3 identify the property searched on: its internal name, ID, data
                ' category and name, all held as text.
                Dim oPropInternalAcce As String = SearchCriteria(0)
                Dim oPropIDAcce As String = SearchCriteria(1)
                Dim oPropDataCategoryAcce As String = SearchCriteria(2)
                Dim oPropNameAcce As String = SearchCriteria(3)

                ' Position 4 holds the comparison operator; positions 5 and 6 hold the lower and
                ' upper search values, still as strings.
                Dim oPropertyOperatorAcce As String = SearchCriteria(4)

                Dim SearchValueFromAcce As String = SearchCriteria(5)
                Dim SearchValueToAcce As String = SearchCriteria(6)


                ' Positions 7 to 10 describe the searched property: the design flag, numeric flag,
                ' deviation and combo flag, all held as text.
                Dim isDesignPropertyAcce As String = SearchCriteria(7)
                Dim IsNumericPropertyAcce As String = SearchCriteria(8)
                Dim DeviationAcce As String = SearchCriteria(9)
                Dim IsComboTypeAcce As String = SearchCriteria(10)

                ' Positions 11 to 14 hold a second operator, its lower and upper values, and
                ' additional criteria text.
                Dim ROperator As String = SearchCriteria(11)
                Dim ValueFrom As String = SearchCriteria(12)
                Dim ValueTo As String = SearchCriteria(13)
                Dim oAdditionalCriteriaAcce As String = SearchCriteria(14)

                ' SearchCondition holds the mode at position 0 and the two ID lists, one for
                ' models and one for accessories, at positions 1 and 2.
                Dim RMode As String = SearchCondition(0)
                Dim oCSIDsValue As String = SearchCondition(1)
                Dim oCSIDsAcce As String = SearchCondition(2)

                ' The service contract takes the criteria as separate string arguments rather than
                ' arrays. The unit type sits between the property flags and the mode and ID lists.
                Return returnClientHyDraw32BitDataService.GetAcessoryList(ApplicationID, compTypeId, modelCode, manufacurer, ModelsWithSymbols, oPropInternalAcce, oPropIDAcce, oPropDataCategoryAcce, oPropNameAcce, oPropertyOperatorAcce, SearchValueFromAcce, SearchValueToAcce, isDesignPropertyAcce, IsNumericPropertyAcce, UnitType, RMode, oCSIDsValue, oCSIDsAcce)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetAcessoryList(ApplicationID, compTypeId, modelCode, manufacurer, SearchCriteria, UnitType, SearchCondition)
        End If
    End Function

    ''' <summary>
    ''' Lists the models for a component type and manufacturer. In local mode the manager's call
    ''' receives two extra empty strings as its last arguments.
    ''' </summary>
    Public Function GetModelList(ByVal ApplicationID As Integer, ByVal compTypeId As Integer, ByVal manufacturer As String, ByVal modelCode As String, ByVal ModelsWithSymbols As Boolean, ByVal IsSubsystem As Boolean) As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetModelList(ApplicationID, compTypeId, manufacturer, modelCode, ModelsWithSymbols)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetModelList(ApplicationID, compTypeId, manufacturer, modelCode, ModelsWithSymbols, IsSubsystem, "", "")
        End If
    End Function
    ''' <summary>
    ''' Component rows for a type, manufacturer and model code. Both back ends receive the unit
    ''' type, and no conversion is applied here afterwards.
    ''' </summary>
    Public Function GetComponentData(ByVal ApplicationID As Integer, ByVal compTypeId As String, ByVal manufacturer As String, ByVal modelCode As String, ByVal UnitType As EnumUnitType) As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetComponentData(ApplicationID, compTypeId, manufacturer, modelCode, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetComponentData(ApplicationID, compTypeId, manufacturer, modelCode, UnitType, True)
        End If
    End Function

    ''' <summary>
    ''' Model data for one model code. Only the local result is passed to
    ''' ChangeTableValuesToCurrentUnit with UnitType before it is returned; the service result comes
    ''' back as the service sent it. IsAccessory is only given to the local manager.
    ''' </summary>
    Public Function GetModelData(ByVal compTypeId As Integer, ByVal modelCode As String, ByVal UnitType As EnumUnitType, Optional ByVal IsAccessory As Boolean = False) As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetModelData(compTypeId, modelCode, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Dim oCompTable As DataTable = oDataComponent.GetModelDataForApp(compTypeId, modelCode, UnitType, IsAccessory)
            ChangeTableValuesToCurrentUnit(oCompTable, UnitType)

            Return oCompTable
        End If
    End Function

    ''' <summary>
    ''' Component types that have symbols, for one application. Only the local manager receives the
    ''' subsystem flag.
    ''' </summary>
    Public Function GetComponentTypesWithSymbol(ByVal applicationID As Integer, ByVal IssubSystem As Boolean) As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetComponentTypesWithSymbol(applicationID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetComponentTypesWithSymbol(applicationID, IssubSystem)
        End If
    End Function

    ''' <summary>
    ''' In service mode this calls the same operation as GetComponentTypesWithSymbol, so both
    ''' methods return the same table there. Locally it calls GetComponentType with an empty filter
    ''' string.
    ''' </summary>
    Public Function GetComponentTypes(ByVal applicationID As Integer, ByVal IsSubSystem As Boolean) As DataTable
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetComponentTypesWithSymbol(applicationID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetComponentType(applicationID, IsSubSystem, "")
        End If

    End Function
    ''' <summary>
    ''' Accessory component types for one application. Returns Nothing after a message on a service
    ''' error.
    ''' </summary>
    Public Function GetComponentTypeAcce(appID As Integer) As DataTable
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetComponentTypeAcce(appID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetComponentTypeAcce(appID)
        End If

    End Function
    ''' <summary>
    ''' Manufacturers that have component data. Same pattern as GetManufacturers, but it calls the
    ''' with-component-data query on whichever back end is active.
    ''' </summary>
    Public Function GetManufacturersWithComponentData() As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetManufacturersWithComponentData()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetManufacturersWithComponentData()
        End If

    End Function

    ''' <summary>
    ''' All manufacturers. Returns Nothing after a message on a service error.
    ''' </summary>
    Public Function GetManufacturers() As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetManufacturers()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetManufacturers()
        End If


    End Function

    ''' <summary>
    ''' Values recorded for one model property, by internal name. In local mode the manager receives
    ''' Nothing as its second argument.
    ''' </summary>
    Public Function GetModelPropertyValues(ByVal PropInternalName As String) As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetModelPropertyValues(PropInternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetModelPropertyValues(PropInternalName, Nothing)
        End If


    End Function

    ''' <summary>
    ''' Custom properties for a component type, with unit labels added. Once the table is loaded, a
    ''' row gets " {unit}" appended to DisplayName if its PropertyDataType is Real and its
    ''' UnitCategory is positive and known to the active drawing's units. The unit is the category's
    ''' primary imperial or metric unit. For example, a Real row "Length" whose category's primary
    ''' metric unit displays as "mm" becomes "Length {mm}" when UnitType is metric. Rows of other
    ''' types, or rows whose unit lookup fails, keep their name.
    ''' </summary>
    Public Function GetCompCustProperty(ByVal comTypeId As String, ByVal UnitType As EnumUnitType) As DataTable
        Dim propData As New DataTable
        If UseWCFService() = True Then

            Try
                propData = returnClientHyDraw32BitDataService.GetCompCustProperty(comTypeId)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            propData = oDataComponent.GetCompCustProperty(comTypeId)
        End If


        ' Unit categories are read from the active AutoCAD document, so an open drawing is needed.
        ' No Try covers this part, so a failure here reaches the caller.
        Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document
        oDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        Dim oUnit As New HyDrawCAD2022_Utility.HyDrawUnits(oDoc, False)
        Dim oUnitCat As HyDrawCAD2022_Utility.HyDrawUnits.Units = oUnit.Categories
        Dim PrimaryUnit As String
        Dim UnitCatID As Integer
        ' Refreshes the shared general-data field, which ChangePropValueToDataBaseUnit and
        ' GetUnitNCategoryDetails also use.
        oHyDrawData = GetHyDrawGentData()

        For cnt As Integer = 0 To propData.Rows.Count - 1
            ' CStr throws on a DBNull cell, so every row must have InternalName and
            ' PropertyDataType filled in.
            Dim internalName As String = CStr(propData.Rows(cnt)("InternalName"))
            Dim propType As String = CStr(propData.Rows(cnt)("PropertyDataType"))

            ' Only the Real data type counts as numeric here; see IsNumericPropertyByDataType.
            If IsNumericPropertyByDataType(propType) Then
                ' The cell is converted implicitly, so a DBNull UnitCategory throws. A category of
                ' 0 or less means the property has no units and its name is left alone.
                UnitCatID = propData.Rows(cnt)("UnitCategory")
                If UnitCatID > 0 Then
                    If oUnitCat.UnitCategoryExistByID(UnitCatID) Then
                        If UnitType = EnumUnitType.Imperial Then
                            PrimaryUnit = oUnitCat.UnitCategory(UnitCatID).PrimaryUnitImperial
                        Else
                            PrimaryUnit = oUnitCat.UnitCategory(UnitCatID).PrimaryUnitMetric
                        End If
                        Try
                            ' UnitByInternalName can fail for an unknown primary unit. The empty
                            ' Catch then leaves that row's display name unchanged, and the loop
                            ' continues.
                            Dim UnitDisplayName As String = oUnitCat.UnitCategory(UnitCatID).UnitByInternalName(PrimaryUnit).DisplayName
                            ' A blank unit display name adds nothing, so no empty "{}" suffix ever
                            ' appears from this loop.
                            If UnitDisplayName.Trim() <> String.Empty Then
                                propData.Rows(cnt)("DisplayName") = propData.Rows(cnt)("DisplayName") & " {" & UnitDisplayName & "}"
                            End If
                        Catch
                        End Try
                    End If
                End If
            End If
        Next

        ' Assigning to the function name sets the return value. The table returned is the same
        ' object that the loop modified in place.
        GetCompCustProperty = propData

    End Function

    ''' <summary>
    ''' Common accessory properties for an application. The table from either back end is passed to
    ''' ChangeTableValuesToCurrentUnit with UnitType. The service also receives UnitType with the
    ''' request; the local manager does not.
    ''' </summary>
    Public Function GetCompAccesCommonProperty(ByVal AppID As Integer, ByVal UnitType As EnumUnitType) As DataTable
        Dim propData As New DataTable
        If UseWCFService() = True Then

            Try
                propData = returnClientHyDraw32BitDataService.GetCompAccesCommonProperty(AppID, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            propData = oDataComponent.GetAccesCommonProperties(AppID)
        End If
        ChangeTableValuesToCurrentUnit(propData, UnitType)
        Return propData
    End Function

    ''' <summary>
    ''' Common component properties for an application, returned without any unit conversion.
    ''' </summary>
    Public Function GetCompCommonProperty(ByVal AppID As Integer) As DataTable
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetCompCommonProperty(AppID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetCommonProperties(AppID)
        End If
    End Function

    ''' <summary>
    ''' Return Nothing in a Boolean function yields False, so a service error looks the same as "not
    ''' linked".
    ''' </summary>
    Public Function IsPropertyLinkedToComponentType(ByVal ComponentType As String, ByVal PropertyID As Integer, ByVal ApplicationID As Integer) As Boolean
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.IsPropertyLinkedToComponentType(ComponentType, PropertyID, ApplicationID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.IsPropertyLinkedToComponentType(ComponentType, PropertyID, ApplicationID)
        End If

    End Function

    ''' <summary>
    ''' All properties from the active back end, with no unit conversion. Nothing on a service
    ''' error.
    ''' </summary>
    Public Function GetProperties() As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetProperties()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetProperties
        End If
    End Function
    ''' <summary>
    ''' All design properties. Nothing on a service error.
    ''' </summary>
    Public Function GetDesignProperties() As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetDesignProperties()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetDesignProperties()
        End If
    End Function

    ''' <summary>
    ''' Accessories linked to a model, by model-code ID. Nothing on a service error.
    ''' </summary>
    Public Function GetLinkAccessoryData(ByVal modelCodeID As Integer) As DataTable
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetLinkAccessoryData(modelCodeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetLinkAccessoryData(modelCodeID)
        End If
    End Function

    ''' <summary>
    ''' Documents linked to a model. GetDataSheet runs the same query and then picks one path from
    ''' its rows.
    ''' </summary>
    Public Function GetLinkDocs(ByVal modelCodeID As Integer) As DataTable
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetLinkDocs(modelCodeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetLinkDocs(modelCodeID)
        End If
    End Function
    ''' <summary>
    ''' Component categories. Nothing on a service error.
    ''' </summary>
    Public Function GetComponentCategories() As DataTable
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetComponentCategories()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetComponentCategories()
        End If
    End Function

    ''' <summary>
    ''' Symbols found through a model family (base model). Nothing on a service error.
    ''' </summary>
    Public Function GetSymbolNamesFromBaseModel(ByVal baseModel As String) As DataTable
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetSymbolNamesFromBaseModel(baseModel)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetSymbolNamesFromBaseModel(baseModel)
        End If

    End Function

    ''' <summary>
    ''' Symbols linked to an exact model code. Nothing on a service error.
    ''' </summary>
    Public Function GetSymbolNamesFromModelCode(ByVal ModelCode As String) As DataTable
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetSymbolNamesFromModelCode(ModelCode)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetSymbolNamesFromModelCode(ModelCode)
        End If

    End Function

    ''' <summary>
    ''' Only the local manager offers a partial model-code match, so this method needs an instance
    ''' built in local mode.
    ''' </summary>
    Public Function GetSymbolNamesFromPartialModelCode(ByVal ModelCode As String) As DataTable

        Return oDataComponent.GetSymbolNamesFromPartialModelCode(ModelCode)

    End Function


    ''' <summary>
    ''' The service exposes the two GetPermanentProperty overloads under separate operation names,
    ''' so each overload calls its own suffixed operation. This one looks up by model-code ID.
    ''' </summary>
    Public Function GetPermanentProperty(ByVal modelCodeID As Integer) As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetPermanentProperty_modelCodeID(modelCodeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetPermanentProperty(modelCodeID)
        End If
    End Function

    ''' <summary>
    ''' Permanent properties for a component type within one application, through the service's
    ''' CompType_ApplicationID operation.
    ''' </summary>
    Public Function GetPermanentProperty(ByVal CompType As String, ByVal ApplicationID As Integer) As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetPermanentProperty_CompType_ApplicationID(CompType, ApplicationID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetPermanentProperty(CompType, ApplicationID)
        End If

    End Function

    ''' <summary>
    ''' Linked component data for one manufacturer, with no search criteria. Both back ends receive
    ''' the unit type. A result that is not Nothing is also passed to
    ''' ChangeTableValuesToCurrentUnit. A service error returns Nothing before that step is reached.
    ''' </summary>
    Public Function GetLinkedCompData(ByVal compTypeId As String, ByVal manufacturer As String, ByVal modelCode As String, ByVal symbolName As String, ByVal libraryID As Integer, ByVal UnitType As EnumUnitType) As DataTable
        Dim oTable As New DataTable

        If UseWCFService() = True Then

            Try
                oTable = returnClientHyDraw32BitDataService.GetLinkedCompData_CompTypeID_Manufacturer(compTypeId, manufacturer, modelCode, symbolName, libraryID, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            oTable = oDataComponent.GetLinkedCompData(compTypeId, manufacturer, modelCode, symbolName, libraryID, UnitType)

        End If
        If oTable IsNot Nothing Then
            ChangeTableValuesToCurrentUnit(oTable, UnitType)
        End If
        Return oTable

    End Function
    ''' <summary>
    ''' Overload for several manufacturers plus search criteria. In service mode the arrays need at
    ''' least 15 and 3 entries, as in GetAcessoryList, and go to the ManufacturerS operation. The
    ''' result is converted to UnitType when not Nothing.
    ''' </summary>
    Public Function GetLinkedCompData(ByVal compTypeId As String, ByVal manufacturers As String(), ByVal modelCode As String, ByVal symbolName As String, ByVal libraryID As Integer, ByVal SearchCriteria As String(), ByVal SearchCondition As String(), ByVal UnitType As EnumUnitType) As DataTable
        Dim oTable As New DataTable

        If UseWCFService() = True Then

            Try

                Dim oPropInternal As String = SearchCriteria(0)
                Dim oPropID As String = SearchCriteria(1)
                Dim oPropDataCategory As String = SearchCriteria(2)
                Dim oPropName As String = SearchCriteria(3)

                Dim oPropertyOperator As String = SearchCriteria(4)

                Dim SearchValueFrom As String = SearchCriteria(5)
                Dim SearchValueTo As String = SearchCriteria(6)


                Dim oIsDesignProperty As String = SearchCriteria(7)
                Dim oIsNumericProperty As String = SearchCriteria(8)
                Dim Deviation As String = SearchCriteria(9)
                Dim IsComboType As String = SearchCriteria(10)

                Dim rOperator As String = SearchCriteria(11)
                Dim valueFrom As String = SearchCriteria(12)
                Dim valueTo As String = SearchCriteria(13)
                Dim oAdditionalCriteria As String = SearchCriteria(14)

                Dim rMode As String = SearchCondition(0)
                Dim oCSIDsModel As String = SearchCondition(1)
                Dim oCSIDsAcce As String = SearchCondition(2)

                oTable = returnClientHyDraw32BitDataService.GetLinkedCompData_CompTypeID_ManufacturerS(compTypeId, manufacturers, modelCode, symbolName, libraryID, oPropInternal, oPropID, oPropDataCategory, oPropName, oPropertyOperator, SearchValueFrom, SearchValueTo, oIsDesignProperty, oIsNumericProperty, rMode, oCSIDsModel, oCSIDsAcce, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            oTable = oDataComponent.GetLinkedCompData(compTypeId, manufacturers, modelCode, symbolName, libraryID, SearchCriteria, SearchCondition, UnitType)

        End If
        If oTable IsNot Nothing Then
            ChangeTableValuesToCurrentUnit(oTable, UnitType)
        End If

        Return oTable

    End Function

    ''' <summary>
    ''' Single-manufacturer overload with search criteria. Locally it calls the manager's
    ''' GetLinkedCompDataForApplicatoion; the service uses GetLinkedCompData_Params. Array lengths
    ''' and the final conversion follow the overload above.
    ''' </summary>
    Public Function GetLinkedCompData(ByVal compTypeId As String, ByVal manufacturer As String, ByVal modelCode As String, ByVal symbolName As String, ByVal libraryID As Integer, ByVal SearchCriteria As String(), ByVal SearchCondition As String(), ByVal UnitType As EnumUnitType) As DataTable
        Dim oTable As New DataTable

        If UseWCFService() = True Then

            Try

                Dim oPropInternal As String = SearchCriteria(0)
                Dim oPropID As String = SearchCriteria(1)
                Dim oPropDataCategory As String = SearchCriteria(2)
                Dim oPropName As String = SearchCriteria(3)

                Dim oPropertyOperator As String = SearchCriteria(4)

                Dim SearchValueFrom As String = SearchCriteria(5)
                Dim SearchValueTo As String = SearchCriteria(6)


                Dim oIsDesignProperty As String = SearchCriteria(7)
                Dim oIsNumericProperty As String = SearchCriteria(8)
                Dim Deviation As String = SearchCriteria(9)
                Dim IsComboType As String = SearchCriteria(10)

                Dim rOperator As String = SearchCriteria(11)
                Dim valueFrom As String = SearchCriteria(12)
                Dim valueTo As String = SearchCriteria(13)
                Dim oAdditionalCriteria As String = SearchCriteria(14)

                Dim rMode As String = SearchCondition(0)
                Dim oCSIDsModel As String = SearchCondition(1)
                Dim oCSIDsAcce As String = SearchCondition(2)

                oTable = returnClientHyDraw32BitDataService.GetLinkedCompData_Params(compTypeId, manufacturer, modelCode, symbolName, libraryID, oPropInternal, oPropID, oPropDataCategory, oPropName, oPropertyOperator, SearchValueFrom, SearchValueTo, oIsDesignProperty, oIsNumericProperty, rMode, oCSIDsModel, oCSIDsAcce, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            oTable = oDataComponent.GetLinkedCompDataForApplicatoion(compTypeId, manufacturer, modelCode, symbolName, libraryID, SearchCriteria, SearchCondition, UnitType)

        End If
        If oTable IsNot Nothing Then
            ChangeTableValuesToCurrentUnit(oTable, UnitType)
        End If

        Return oTable

    End Function

    ''' <summary>
    ''' Removes the symbol link for a model-code ID. Return Nothing gives False on a service error.
    ''' </summary>
    Public Function DeleteModelCodeSymbolLink(ByVal modelCodeID As Integer) As Boolean

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.DeleteModelCodeSymbolLink_modelCodeID(modelCodeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.DeleteModelCodeSymbolLink(modelCodeID)
        End If

    End Function

    ''' <summary>
    ''' Removes the links of one symbol name within one library. Returns False on a service error.
    ''' </summary>
    Public Function DeleteModelCodeSymbolLink(ByVal SymbolName As String, ByVal LibraryID As Integer) As Boolean
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.DeleteModelCodeSymbolLink_SymbolName(SymbolName, LibraryID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.DeleteModelCodeSymbolLink(SymbolName, LibraryID)
        End If
    End Function
    ''' <summary>
    ''' Design properties for a component type. The service returns a PropertySpec array, which is
    ''' rebuilt into a Properties collection in the same order. A Nothing or empty array gives an
    ''' empty collection, not Nothing. Neither mode applies any unit conversion here.
    ''' </summary>
    Public Function GetComponentDesignProperties(ByVal componentType As String, ByVal applicationType As String, ByVal UnitType As EnumUnitType) As Properties
        If UseWCFService() = True Then

            Try
                Dim designPropsForDataManager() As HyDrawSystem.PropertySpec = returnClientHyDraw32BitDataService.GetComponentDesignProperties(componentType, applicationType, UnitType)
                Dim oPropForDataManager As New Properties
                If designPropsForDataManager IsNot Nothing Then
                    If designPropsForDataManager.Length > 0 Then
                        ' The Int16 counter caps the loop at 32,767 items. A longer array would
                        ' overflow it and land in the catch, returning Nothing.
                        For cnt As Int16 = 0 To designPropsForDataManager.Length - 1
                            oPropForDataManager.AddProperty(designPropsForDataManager(cnt))
                        Next
                    End If
                End If
                Return oPropForDataManager

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetComponentDesignProperties(componentType, applicationType, UnitType)

        End If

    End Function
    ''' <summary>
    ''' Same rebuild as GetComponentDesignProperties, but in both modes the collection is then
    ''' passed through ChangePropValueToCurrentUnit with UnitType before it is returned.
    ''' </summary>
    Public Function GetComponentDesignPropertiesInsertSymbol(ByVal componentType As String, ByVal applicationType As String, ByVal UnitType As EnumUnitType) As Properties
        Dim oPropForDataManager As New Properties
        If UseWCFService() = True Then

            Try
                Dim designPropsForDataManager() As HyDrawSystem.PropertySpec = returnClientHyDraw32BitDataService.GetComponentDesignPropertiesInsertSymbol(componentType, applicationType, UnitType)
                If designPropsForDataManager IsNot Nothing Then
                    If designPropsForDataManager.Length > 0 Then
                        For cnt As Int16 = 0 To designPropsForDataManager.Length - 1
                            oPropForDataManager.AddProperty(designPropsForDataManager(cnt))
                        Next
                    End If
                End If
                Return ChangePropValueToCurrentUnit(oPropForDataManager, UnitType)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            oPropForDataManager = oDataComponent.GetComponentDesignPropertiesInsertSymbol(componentType, applicationType, UnitType)
            Return ChangePropValueToCurrentUnit(oPropForDataManager, UnitType)
        End If

    End Function
    ''' <summary>
    ''' Model properties for a full model code. The service result is rebuilt from its array and
    ''' converted with ChangePropValueToCurrentUnit. The local result comes from
    ''' GetModelPropertiesForApplicationNew and is converted with ChangePropValueToCurrentUnitNew.
    ''' Each mode has its own conversion routine, so changing one does not affect the other.
    ''' </summary>
    Public Function GetModelProperties(ByVal CompleteModelcode As String, ByVal UnitType As EnumUnitType) As Properties
        If UseWCFService() = True Then

            Try
                Dim PropsForDataManager() As HyDrawSystem.PropertySpec = returnClientHyDraw32BitDataService.GetModelProperties(CompleteModelcode, UnitType)
                Dim oPropForDataManager As New Properties
                If PropsForDataManager IsNot Nothing Then
                    If PropsForDataManager.Length > 0 Then
                        For cnt As Int16 = 0 To PropsForDataManager.Length - 1
                            oPropForDataManager.AddProperty(PropsForDataManager(cnt))
                        Next
                    End If
                End If
                Return ChangePropValueToCurrentUnit(oPropForDataManager, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Dim oProp As Properties = oDataComponent.GetModelPropertiesForApplicationNew(CompleteModelcode, UnitType)
            Return ChangePropValueToCurrentUnitNew(oProp, UnitType)
        End If

    End Function
    ''' <summary>
    ''' Properties offered when a symbol is inserted. modelcode defaults to empty and reaches either
    ''' back end unchanged. Both results are converted with ChangePropValueToCurrentUnit.
    ''' </summary>
    Public Function GetPropertiesInsertSymbol(ByVal componentType As String, ByVal applicationType As String, ByVal UnitType As EnumUnitType, Optional modelcode As String = "") As Properties
        If UseWCFService() = True Then

            Try
                Dim PropsForDataManager() As HyDrawSystem.PropertySpec = returnClientHyDraw32BitDataService.GetPropertiesInsertSymbol(componentType, applicationType, UnitType, modelcode)
                Dim oPropForDataManager As New Properties
                If PropsForDataManager IsNot Nothing Then
                    If PropsForDataManager.Length > 0 Then
                        For cnt As Int16 = 0 To PropsForDataManager.Length - 1
                            oPropForDataManager.AddProperty(PropsForDataManager(cnt))
                        Next
                    End If
                End If
                Return ChangePropValueToCurrentUnit(oPropForDataManager, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Dim oProp As Properties = oDataComponent.GetPropertiesInsertSymbol(componentType, applicationType, UnitType, modelcode)

            Return ChangePropValueToCurrentUnit(oProp, UnitType)
        End If

    End Function

    ''' <summary>
    ''' Unit text for a property in the given system. String.Empty on a service error.
    ''' </summary>
    Public Function GetPropertyUnits(ByVal InternalName As String, ByVal UnitType As EnumUnitType) As String
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetPropertyUnits(InternalName, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try

        Else
            Return oDataComponent.GetPropertyUnits(InternalName, UnitType)
        End If
    End Function
    ''' <summary>
    ''' Unit label for a unit category, worked out only from the active drawing's unit settings,
    ''' with no database call. It looks up the category's primary imperial or metric unit and
    ''' returns that unit's display name. If the category is unknown or the unit lookup fails, the
    ''' function reaches End Function without a Return, so the caller gets Nothing. Callers that
    ''' wrap the result as " {" &amp; units &amp; "}" then produce " {}".
    ''' </summary>
    Public Function GetPropertyUnitsByCategoryID(ByVal CategoryID As Integer, ByVal UnitType As EnumUnitType) As String
        Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document
        oDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        Dim oUnit As New HyDrawCAD2022_Utility.HyDrawUnits(oDoc, False)
        ' UnitCategory gives Nothing for an ID it does not know, and the check below relies on
        ' that.
        Dim oUnitCat As HyDrawCAD2022_Utility.HyDrawUnits.UnitCategory = oUnit.Categories.UnitCategory(CategoryID)

        If Not oUnitCat Is Nothing Then
            Dim PrimaryUnit As String
            If UnitType = EnumUnitType.Imperial Then
                PrimaryUnit = oUnitCat.PrimaryUnitImperial
            Else
                PrimaryUnit = oUnitCat.PrimaryUnitMetric
            End If
            Dim UnitDisplayName As String

            Try
                UnitDisplayName = oUnitCat.UnitByInternalName(PrimaryUnit).DisplayName
            Catch
            End Try

            If Not (UnitDisplayName Is Nothing) Then
                Return UnitDisplayName
            End If
        End If


    End Function

    ''' <summary>
    ''' Unit category ID of a design property. Returns 0 on a service error, which callers also read
    ''' as "no units".
    ''' </summary>
    Public Function GetDesignPropertyUnitCategoryID(ByVal InternalName As String) As Integer
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropertyUnitCategoryID(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try

        Else
            Return oDataComponent.GetDesignPropertyUnitCategoryID(InternalName)
        End If
    End Function
    ''' <summary>
    ''' Unit text for a design property in the given system. String.Empty on a service error.
    ''' </summary>
    Public Function GetDesignPropertyUnits(ByVal InternalName As String, ByVal UnitType As EnumUnitType) As String
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropertyUnits(InternalName, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try

        Else
            Return oDataComponent.GetDesignPropertyUnits(InternalName, UnitType)
        End If
    End Function
    ''' <summary>
    ''' Return Nothing from a Boolean function gives False, so a service error looks the same as
    ''' "not yet migrated".
    ''' </summary>
    Public Function isDataAlreadyMigrated() As Boolean

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.isDataAlreadyMigrated()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.isDataAlreadyMigrated
        End If


    End Function

    ''' <summary>
    ''' Same pattern as isDataAlreadyMigrated, but locally it reads the manager's
    ''' isDataAlreadyMigratedIn700 property.
    ''' </summary>
    Public Function isDataAlreadyMigratedFor700() As Boolean

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.isDataAlreadyMigratedFor700()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.isDataAlreadyMigratedIn700
        End If


    End Function

    ''' <summary>
    ''' Whether an internal name belongs to a design property. False on a service error.
    ''' </summary>
    Public Function IsDesignProperty(ByVal internalName As String) As Boolean

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.IsDesignProperty(internalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.isDesignProperty(internalName)
        End If

    End Function

    ''' <summary>
    ''' Whether a property holds a currency value. False on a service error.
    ''' </summary>
    Public Function IsPropertyCurencyType(ByVal InternalName As String) As Boolean

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.IsPropertyCurencyType(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.IsPropertyCurencyType(InternalName)
        End If

    End Function


    ''' <summary>
    ''' Pure mapping on the data-type code, with no database call. Only YesNo returns True.
    ''' </summary>
    Public Function IsYesNoProperty(ByVal DataType As Integer) As Boolean

        Select Case DataType
            Case Utilities.EnumCustomPropertyDataType.YesNo
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Pure mapping with no database call. Only Real returns True; every other code returns False.
    ''' GetCompCustProperty uses this to decide which rows get a unit label.
    ''' </summary>
    Public Function IsNumericPropertyByDataType(ByVal DataType As Integer) As Boolean

        Select Case DataType
            Case Utilities.EnumCustomPropertyDataType.Real
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Numeric check by internal name. The service names this overload
    ''' IsNumericProperty_InternalName. False on a service error.
    ''' </summary>
    Public Function IsNumericProperty(ByVal InternalName As String) As Boolean

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.IsNumericProperty_InternalName(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else

            Return oDataComponent.IsNumericProperty(InternalName)
        End If

    End Function

    ''' <summary>
    ''' Numeric check by property ID, through the service's IsNumericProperty_PropID operation.
    ''' False on a service error.
    ''' </summary>
    Public Function IsNumericProperty(ByVal PropID As Integer) As Boolean

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.IsNumericProperty_PropID(PropID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.IsNumericProperty(PropID)

        End If
    End Function


    ''' <summary>
    ''' Saves changed values for an existing model. ChangePropValueToDataBaseUnit first converts the
    ''' values from UnitType to database units; it works on copies, so oCompData keeps its values.
    ''' In service mode the copies are placed in an array for the contract, and an empty collection
    ''' returns False without calling the service. The back end fills strMsg with the reason a save
    ''' failed, and SaveCompData shows it.
    ''' </summary>
    Public Function UpdateComponentData(ByVal oCompData As Properties, ByVal IDModelCode As Integer, ByRef strMsg As String, ByVal UnitType As EnumUnitType) As Boolean
        If UseWCFService() = True Then

            Try
                ' CType is needed because ChangePropValueToDataBaseUnit is declared As Object,
                ' even though it always returns a Properties.
                Dim oPropList As Properties = CType(ChangePropValueToDataBaseUnit(oCompData, UnitType), Properties)
                Dim ProperyCount As Integer = oPropList.PropertyCount
                If ProperyCount > 0 Then
                    ' VB array bounds give the upper index, hence the minus one: ProperyCount
                    ' elements, numbered 0 to ProperyCount - 1.
                    Dim oPropForDataManager(ProperyCount - 1) As HyDrawSystem.PropertySpec
                    For cnt As Int16 = 0 To ProperyCount - 1
                        oPropForDataManager(cnt) = oPropList.Item(cnt)
                    Next
                    Return returnClientHyDraw32BitDataService.UpdateComponentData(oPropForDataManager, IDModelCode, strMsg, UnitType)
                Else
                    Return False
                End If
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                ' Return Nothing gives False here, so a service exception reads as a failed
                ' update.
                Return Nothing
            End Try

        Else
            Dim oPropList As Properties = CType(ChangePropValueToDataBaseUnit(oCompData, UnitType), Properties)
            Return oDataComponent.UpdateComponentData(oPropList, IDModelCode, strMsg, UnitType)
        End If

    End Function
    ''' <summary>
    ''' Links a symbol in a library to a model-code ID. Service errors are shown but not rethrown,
    ''' so the caller cannot tell whether the link was made.
    ''' </summary>
    Public Sub LinkComponentToSymbol(ByVal symbolname As String, ByVal modelCodeID As Integer, ByVal LibraryID As Integer)

        If UseWCFService() = True Then

            Try
                returnClientHyDraw32BitDataService.LinkComponentToSymbol(symbolname, modelCodeID, LibraryID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
            End Try

        Else
            oDataComponent.LinkComponentToSymbol(symbolname, modelCodeID, LibraryID)
        End If

    End Sub

    ''' <summary>
    ''' This will insert component in components table.
    ''' </summary>
    ''' <param name="oCompData">Properties class object containing model data to insert.</param>
    ''' <param name="compTypeID">Componet Type ID</param>
    ''' <param name="ApplicationID">Aplication ID</param>
    ''' <returns>if successful it will return TRUE, otherwise False.</returns>
    Public Function InsertCompData(ByVal oCompData As Properties, ByVal compTypeID As Integer, ByVal ApplicationID As Integer, ByVal UnitType As EnumUnitType) As Boolean
        ' Same conversion and array steps as UpdateComponentData. An empty property collection
        ' returns False without calling the service, and a service error also returns False.
        If UseWCFService() = True Then
            Try
                Dim oPropList As Properties = CType(ChangePropValueToDataBaseUnit(oCompData, UnitType), Properties)
                Dim ProperyCount As Integer = oPropList.PropertyCount
                If ProperyCount > 0 Then
                    Dim oPropForDataManager(ProperyCount - 1) As HyDrawSystem.PropertySpec
                    For cnt As Int16 = 0 To ProperyCount - 1
                        oPropForDataManager(cnt) = oPropList.Item(cnt)
                    Next
                    Return returnClientHyDraw32BitDataService.InsertCompData(oPropForDataManager, compTypeID, ApplicationID, UnitType)
                Else
                    Return False
                End If
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Dim oPropList As Properties = CType(ChangePropValueToDataBaseUnit(oCompData, UnitType), Properties)
            Return oDataComponent.InsertCompData(oPropList, compTypeID, ApplicationID, UnitType)
        End If

    End Function
    ''' <summary>
    ''' Saves a set of accessories. In service mode each accessory goes to SaveAccessory one at a
    ''' time. An exception that reaches this loop stops it, shows a message and returns False, and
    ''' any accessories already saved stay saved. In local mode each accessory goes to SaveAccessory
    ''' too (it converts a copy of its values to database units).
    ''' </summary>
    Public Function SaveAccessories(ByVal oAccesris As Accessories, ByVal Application As String, ByVal UnitType As EnumUnitType) As Boolean
        If UseWCFService() = True Then
            Try
                If oAccesris IsNot Nothing Then
                    oAccesris = CType(ChangePropValueToDataBaseUnit(oAccesris, UnitType), Accessories)
                    ' A Nothing or empty collection saves nothing.
                    If oAccesris.Count > 0 Then
                        For Each OneAccesory As Accessory In oAccesris
                            SaveAccessory(OneAccesory, Application, UnitType)
                        Next
                    End If
                End If
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try

        Else
            For Each OneAccesory As Accessory In oAccesris
                SaveAccessory(OneAccesory, Application, UnitType)
            Next
            Return True
        End If

    End Function

    ''' <summary>
    ''' Saves one accessory. Its model properties are copied, and real-number values with a known
    ''' unit category are converted from UnitType to database units. A new Accessory is then built
    ''' around the copies, so the caller's accessory is not changed. The service path continues in
    ''' SaveAccessoryWCF. The local path checks the component type first and may ask the user to
    ''' choose an equivalent one before calling the manager's SaveAccessory. Declining any prompt
    ''' ends the method without saving.
    ''' </summary>
    Public Sub SaveAccessory(ByVal oAccesry As Accessory, ByVal Application As String, ByVal UnitType As EnumUnitType)

        ' Unit categories come from the active AutoCAD document, so a drawing must be open for any
        ' accessory to be saved.
        Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document
        oDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oHyDrawUnits As New HyDrawCAD2022_Utility.HyDrawUnits(oDoc, False)
        Dim oUnitCat As HyDrawCAD2022_Utility.HyDrawUnits.Units = oHyDrawUnits.Categories
        Dim PrimaryUnit As String
        Dim UnitCatID As Integer

        ' A separate HyDrawGenData handles the unit conversion and is disposed right after it. The
        ' component-type lookups further down use GetHyDrawGentData() instead.
        Dim oHyDrawGentData As New HyDrawGenData
        Dim oProps As New ModelData
        ' Only the fields assigned below carry over. Any other PropertySpec field in the copy
        ' keeps its default.
        For Each oProp As PropertySpec In oAccesry.ModelData
            Dim oPropc As New PropertySpec
            oPropc.InternalName = oProp.InternalName
            oPropc.Name = oProp.Name
            oPropc.SortKey = oProp.SortKey
            oPropc.Value = oProp.Value
            oPropc.Visible = oProp.Visible
            oPropc.Datatype = oProp.Datatype
            oPropc.Displayable = oProp.Displayable
            oPropc.DesignProperty = oProp.DesignProperty
            oPropc.UnitCategory = oProp.UnitCategory
            oProps.AddProperty(oPropc)
        Next

        For Each oProperty As PropertySpec In oProps
            If oProperty.Datatype = PropertySpec.EnumDataType.RealNumber Then
                ' A category of 0 or less marks a unitless value. Categories unknown to
                ' HyDrawGenData are also left unconverted.
                If oProperty.UnitCategory > 0 Then
                    If oHyDrawGentData.IsUnitCategoryExist(oProperty.UnitCategory) Then

                        ' The value is taken to be in the primary unit of the chosen system, for
                        ' example the category's primary metric unit when UnitType is metric.
                        ' GetConvertedValueToDBUnit converts it from there.
                        If UnitType = EnumUnitType.Imperial Then
                            PrimaryUnit = oUnitCat.UnitCategory(oProperty.UnitCategory).PrimaryUnitImperial
                        Else
                            PrimaryUnit = oUnitCat.UnitCategory(oProperty.UnitCategory).PrimaryUnitMetric
                        End If
                        ' The category ID passed to the conversion is read from the drawing's unit
                        ' category object, not copied from the property.
                        UnitCatID = oUnitCat.UnitCategory(oProperty.UnitCategory).ID
                        oProperty.Value = oHyDrawGentData.GetConvertedValueToDBUnit(oProperty.Value, PrimaryUnit, UnitCatID)
                    Else
                        oProperty.Value = oProperty.Value
                    End If
                Else
                    oProperty.Value = oProperty.Value
                End If
            Else
                oProperty.Value = oProperty.Value
            End If
        Next
        oHyDrawGentData.Dispose()
        oHyDrawGentData = Nothing


        'When creating new access then this change is required in model property, if we save accessory without anychange.
        Dim oAccessory As New Accessory

        ' If any assignment fails, the catch falls back to the original accessory, whose values
        ' were not converted.
        Try

            oAccessory.ModelData = oProps
            oAccessory.LinkedData = oAccesry.LinkedData
            oAccessory.ItemID = oAccesry.ItemID
            oAccessory.ComponentType = oAccesry.ComponentType
            oAccessory.Application = oAccesry.Application
            oAccessory.NameID = oAccesry.NameID
            oAccessory.Quantity = oAccesry.Quantity

        Catch ex As Exception
            oAccessory = oAccesry
        End Try

        ' UseWCFService() is checked only here, after the copy and conversion, so both paths save
        ' the converted values.
        If UseWCFService() = True Then
            SaveAccessoryWCF(oAccessory, Application, UnitType)
        Else
            Dim oCompType As String = String.Empty
            Dim oApplicationID As Integer = GetHyDrawGentData().GetApplicationID(Application)
            ' A component-type ID of 0 means the type name is not in the library for this
            ' application. A lookup error also returns 0 and leads to the same prompt.
            Dim oCompTypeID As Integer = GetCompTypeIDFromCompType(oAccessory.ComponentType, oApplicationID)
            If oCompTypeID = 0 Then
                If MsgBox(oResManager.GetString("ComponentType") & " '" & oAccessory.ComponentType & "' " & oResManager.GetString("IsNotAvailableInLibraryDoYouWantToAssignAnEquivalentComponentType") & "?", Microsoft.VisualBasic.MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then
                    ' The dialog takes its texts from the same resource manager, which must be set
                    ' before the form is created.
                    SelectComponentType.SetResourceManager(oResManager)
                    Using oForm As New SelectComponentType(oApplicationID, True)
                    If oForm.ShowDialog() = DialogResult.OK Then
                        oCompTypeID = GetCompTypeIDFromCompType(oForm.SelectedItem, oApplicationID)
                        ' Custom properties of the type the user chose. They are used only to find
                        ' which of the accessory's properties the new type lacks.
                        Dim odtOldAccProp As DataTable = GetCompCustProperty(CStr(oCompTypeID), UnitType)
                        Dim oNewCompProp As New Properties
                        ' If the chosen type has no custom properties, the Else branch further
                        ' down ends the save.
                        If odtOldAccProp.Rows.Count > 0 Then
                            For cnt As Integer = 0 To odtOldAccProp.Rows.Count - 1
                                Dim oPropertySpec As New PropertySpec
                                oPropertySpec.Displayable = False
                                oPropertySpec.InitalValue = String.Empty
                                oPropertySpec.ShowList = False
                                ' Columns 1 and 2 are read by position, so this code depends on
                                ' the column order of GetCompCustProperty's table.
                                oPropertySpec.InternalName = CStr(odtOldAccProp.Rows(cnt).Item(1))
                                oPropertySpec.Name = CStr(odtOldAccProp.Rows(cnt).Item(2))
                                oPropertySpec.Value = String.Empty
                                oPropertySpec.SortKey = odtOldAccProp.Rows(cnt).Item("SortKey")
                                oPropertySpec.Datatype = CInt(odtOldAccProp.Rows(cnt).Item("PropertyDataType"))
                                oPropertySpec.UnitCategory = CInt(odtOldAccProp.Rows(cnt).Item("UnitCategory"))
                                ' Yes/no properties are marked to show a list; every other
                                ' property starts with ShowList False.
                                If oPropertySpec.Datatype = PropertySpec.EnumDataType.YesNo Then
                                    oPropertySpec.ShowList = True
                                End If
                                oNewCompProp.AddProperty(oPropertySpec)
                            Next
                            Dim oNotAvaiableProp As String = String.Empty
                            Dim oPropPresent As Boolean = False
                            Dim iCountAvaibleProp As Integer
                            ' Properties are matched by InternalName, but the message lists their
                            ' display Name. If the accessory has A, B and C and the chosen type
                            ' has A and C, the list is "B" and the count is 1. With B and D
                            ' missing, the list becomes "B; D" and the count 2.
                            For Each oAccesryProp As PropertySpec In oAccessory.ModelData
                                oPropPresent = False
                                For Each oPropEx As PropertySpec In oNewCompProp
                                    If oAccesryProp.InternalName = oPropEx.InternalName Then
                                        oPropPresent = True
                                    End If
                                Next
                                If oPropPresent = False Then
                                    If oNotAvaiableProp = String.Empty Then
                                        iCountAvaibleProp = iCountAvaibleProp + 1
                                        oNotAvaiableProp = oAccesryProp.Name
                                    Else
                                        iCountAvaibleProp = iCountAvaibleProp + 1
                                        oNotAvaiableProp = oNotAvaiableProp & "; " & oAccesryProp.Name
                                    End If
                                End If
                            Next
                            If oNotAvaiableProp <> String.Empty Then
                                ' One missing property gets the singular "ModelProperty" text,
                                ' more than one the plural. Either way, only a Yes lets the save
                                ' continue.
                                If iCountAvaibleProp = 1 Then
                                    If MsgBox(oResManager.GetString("ModelProperty") & " '" & oNotAvaiableProp & "' " & oResManager.GetString("IsNotAvailableForComponentType") & " " & oForm.SelectedItem & "." & System.Environment.NewLine & oResManager.GetString("DoYouWantToContinue"), Microsoft.VisualBasic.MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then

                                    Else
                                        Exit Sub
                                    End If
                                Else
                                    If MsgBox(oResManager.GetString("ModelProperties") & " '" & oNotAvaiableProp & "' " & oResManager.GetString("IsNotAvailableForComponentType") & " " & oForm.SelectedItem & "." & System.Environment.NewLine & oResManager.GetString("DoYouWantToContinue"), Microsoft.VisualBasic.MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then
                                    Else
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Else
                            ' Reached when the chosen type has no custom properties; nothing is
                            ' saved.
                            Exit Sub
                        End If
                        ' The chosen type's name replaces the accessory's component type just
                        ' before the save.
                        oCompType = oForm.SelectedItem
                    Else
                        Exit Sub
                    End If
                    End Using
                Else
                    Exit Sub
                End If
            End If

            If oCompType <> String.Empty Then
                oAccessory.ComponentType = oCompType
            End If

            ' The local manager saves the converted accessory, with its new component type if one
            ' was chosen.
            oDataComponent.SaveAccessory(oAccessory, Application, UnitType)
        End If

    End Sub
    ''' <summary>
    ''' Service-side save of one accessory whose values are already in database units. It requires
    ''' non-empty Manufacturer, Description, ModelCode and BaseModel values, resolves the component
    ''' type as SaveAccessory does, and asks before overwriting an existing model code. It then
    ''' sends the properties as an array. Every exception, service faults included, is shown in a
    ''' message box, and the method returns without saving.
    ''' </summary>
    Private Sub SaveAccessoryWCF(ByVal oNewAccessory As Accessory, ByVal Application As String, ByVal UnitType As HyDrawCAD2022_Utility.Settings.EnumUnitType)
        Try
            ' Or evaluates all four lookups. If any of these keys is missing from ModelData, Item
            ' throws before the emptiness test can end the method, and the catch shows that as an
            ' error.
            If oNewAccessory.ModelData.Item("Manufacturer").Value = String.Empty Or oNewAccessory.ModelData.Item("Description").Value = String.Empty Or oNewAccessory.ModelData.Item("ModelCode").Value = String.Empty Or oNewAccessory.ModelData.Item("BaseModel").Value = String.Empty Then
                MsgBox(oResManager.GetString("ModelCodeModelFamilyManufacturerAndDescriptioNotBeBlank."), , oResManager.GetString("SaveToLibrary"))
                Exit Sub
            End If
            Dim oCompType As String = String.Empty
            ' The model-code ID is looked up before any prompt. A non-zero ID triggers the
            ' overwrite question further down.
            Dim oModelCodeID As Integer = getModelCodeIDbyModelCode(oNewAccessory.ModelData.Item("ModelCode").Value)
            Dim oApplicationID As Integer = GetHyDrawGentData().GetApplicationID(Application)
            Dim oCompTypeID As Integer = GetCompTypeIDFromCompType(oNewAccessory.ComponentType, oApplicationID)
            ' 0 means the type is not in this application's library, or the lookup failed, just as
            ' in SaveAccessory.
            If oCompTypeID = 0 Then
                If MsgBox(oResManager.GetString("ComponentType") & " '" & oNewAccessory.ComponentType & "' " & oResManager.GetString("IsNotAvailableInLibraryDoYouWantToAssignAnEquivalentComponentType") & "?", Microsoft.VisualBasic.MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then
                    SelectComponentType.SetResourceManager(oResManager)

                    Using oForm As New SelectComponentType(oApplicationID, True)
                    If oForm.ShowDialog() = DialogResult.OK Then
                        oCompTypeID = GetCompTypeIDFromCompType(oForm.SelectedItem, oApplicationID)

                        ' Custom properties of the chosen type, used only to list which accessory
                        ' properties that type lacks.
                        Dim odtOldAccProp As DataTable = GetCompCustProperty(CStr(oCompTypeID), UnitType)
                        Dim oNewCompProp As New Properties
                        If odtOldAccProp.Rows.Count > 0 Then
                            For cnt As Integer = 0 To odtOldAccProp.Rows.Count - 1
                                Dim oPropertySpec As New PropertySpec
                                oPropertySpec.Displayable = False
                                oPropertySpec.InitalValue = String.Empty
                                oPropertySpec.ShowList = False
                                oPropertySpec.InternalName = CStr(odtOldAccProp.Rows(cnt).Item(1))
                                oPropertySpec.Name = CStr(odtOldAccProp.Rows(cnt).Item(2))
                                oPropertySpec.Value = String.Empty
                                oPropertySpec.SortKey = odtOldAccProp.Rows(cnt).Item("SortKey")
                                oPropertySpec.Datatype = CInt(odtOldAccProp.Rows(cnt).Item("PropertyDataType"))
                                oPropertySpec.UnitCategory = CInt(odtOldAccProp.Rows(cnt).Item("UnitCategory"))
                                If oPropertySpec.Datatype = PropertySpec.EnumDataType.YesNo Then
                                    oPropertySpec.ShowList = True
                                End If

                                oNewCompProp.AddProperty(oPropertySpec)

                            Next
                            Dim oNotAvaiableProp As String = String.Empty
                            Dim oPropPresent As Boolean = False
                            Dim iCountAvaibleProp As Integer
                            ' Matched by InternalName and reported by Name, with the count
                            ' choosing between the singular and plural message, as in
                            ' SaveAccessory.
                            For Each oAccesryProp As PropertySpec In oNewAccessory.ModelData
                                oPropPresent = False
                                For Each oPropEx As PropertySpec In oNewCompProp
                                    If oAccesryProp.InternalName = oPropEx.InternalName Then
                                        oPropPresent = True
                                    End If
                                Next
                                If oPropPresent = False Then
                                    If oNotAvaiableProp = String.Empty Then
                                        iCountAvaibleProp = iCountAvaibleProp + 1
                                        oNotAvaiableProp = oAccesryProp.Name
                                    Else
                                        iCountAvaibleProp = iCountAvaibleProp + 1
                                        oNotAvaiableProp = oNotAvaiableProp & "; " & oAccesryProp.Name
                                    End If
                                End If
                            Next
                            If oNotAvaiableProp <> String.Empty Then
                                If iCountAvaibleProp = 1 Then
                                    If MsgBox(oResManager.GetString("ModelProperty") & " '" & oNotAvaiableProp & "' " & oResManager.GetString("IsNotAvailableForComponentType") & " " & oForm.SelectedItem & "." & System.Environment.NewLine & oResManager.GetString("DoYouWantToContinue"), Microsoft.VisualBasic.MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then

                                    Else
                                        Exit Sub
                                    End If
                                Else
                                    If MsgBox(oResManager.GetString("ModelProperties") & " '" & oNotAvaiableProp & "' " & oResManager.GetString("IsNotAvailableForComponentType") & " " & oForm.SelectedItem & "." & System.Environment.NewLine & oResManager.GetString("DoYouWantToContinue"), Microsoft.VisualBasic.MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then
                                    Else
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Else
                            Exit Sub
                        End If
                        oCompType = oForm.SelectedItem
                    Else
                        Exit Sub
                    End If
                    End Using

                Else
                    Exit Sub
                End If
            End If


            ' Only an explicit No stops the save; Yes goes on to overwrite the existing model.
            If oModelCodeID <> 0 Then
                If MsgBox(oNewAccessory.ModelData.Item("ModelCode").Value & " " & oResManager.GetString("AlreadyExistsYouWantToOverwrite"), Microsoft.VisualBasic.MsgBoxStyle.YesNo, oResManager.GetString("SaveToLibrary")) = MsgBoxResult.No Then
                    Exit Sub
                End If

            End If

            ' An empty ModelData sends nothing and shows no message.
            Dim ProperyCount As Integer = oNewAccessory.ModelData.PropertyCount
            If ProperyCount > 0 Then
                Dim oPropForDataManager(ProperyCount - 1) As HyDrawSystem.PropertySpec
                For cnt As Int16 = 0 To ProperyCount - 1
                    oPropForDataManager(cnt) = oNewAccessory.ModelData.Item(cnt)
                Next
                ' The chosen type replaces the accessory's type only at this point, after every
                ' prompt has been passed.
                If oCompType <> String.Empty Then
                    oNewAccessory.ComponentType = oCompType
                End If
                ' The service receives the properties as an array, together with the component
                ' type name, the application and the unit type.
                returnClientHyDraw32BitDataService.SaveAccessory(oPropForDataManager, oNewAccessory.ComponentType, Application, UnitType)
            End If
        Catch ex As Exception
            MsgBox(oResManager.GetString("Error") & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Models of one model family, filtered by several component types and manufacturers plus
    ''' search criteria. In local mode the manager runs the search. A table that is not Nothing is
    ''' passed to ChangeTableValuesToCurrentUnit with UnitType before it is returned.
    ''' </summary>
    Public Function GetModelsLinkedByModelFamily(ByVal ComponentTypeIds As Integer(), ByVal manufacturer As String(), ByVal BaseModel As String, ByVal SearchCriteria As String(), ByVal ApplicationID As Integer, ByVal UnitType As EnumUnitType, ByVal SearchCondition As String()) As DataTable

        Dim _objModels As New DataTable
        If UseWCFService() = True Then

            Try

                ' As in the other search methods, in service mode the arrays need at least 15 and
                ' 3 entries, otherwise the catch returns Nothing.
                Dim oPropInternal As String = SearchCriteria(0)
                Dim oPropID As String = SearchCriteria(1)
                Dim oPropDataCategory As String = SearchCriteria(2)
                Dim oPropName As String = SearchCriteria(3)

                Dim oPropertyOperator As String = SearchCriteria(4)

                Dim SearchValueFrom As String = SearchCriteria(5)
                Dim SearchValueTo As String = SearchCriteria(6)


                Dim oIsDesignProperty As String = SearchCriteria(7)
                Dim oIsNumericProperty As String = SearchCriteria(8)
                Dim Deviation As String = SearchCriteria(9)
                Dim IsComboType As String = SearchCriteria(10)

                Dim rOperator As String = SearchCriteria(11)
                Dim valueFrom As String = SearchCriteria(12)
                Dim valueTo As String = SearchCriteria(13)
                Dim oAdditionalCriteria As String = SearchCriteria(14)

                Dim rMode As String = SearchCondition(0)
                Dim oCSIDsModel As String = SearchCondition(1)
                Dim oCSIDsAcce As String = SearchCondition(2)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            _objModels = oDataComponent.GetModelsLinkedByModelFamily(ComponentTypeIds, manufacturer, BaseModel, SearchCriteria, ApplicationID, UnitType, SearchCondition)
        End If
        If _objModels IsNot Nothing Then
            ChangeTableValuesToCurrentUnit(_objModels, UnitType)
        End If

        Return _objModels

    End Function
    ''' <summary>
    ''' Single-manufacturer overload. The service takes one component-type ID, so only
    ''' ComponentTypeIds(0) is sent, and an empty array fails into the catch and returns Nothing.
    ''' The local manager receives the whole array. Either result is converted to UnitType when not
    ''' Nothing.
    ''' </summary>
    Public Function GetModelsLinkedByModelFamily(ByVal ComponentTypeIds As Integer(), ByVal manufacturer As String, ByVal BaseModel As String, ByVal SearchCriteria As String(), ByVal ApplicationID As Integer, ByVal UnitType As EnumUnitType, ByVal SearchCondition As String()) As DataTable

        Dim oTable As New DataTable

        If UseWCFService() = True Then

            Try

                Dim oPropInternal As String = SearchCriteria(0)
                Dim oPropID As String = SearchCriteria(1)
                Dim oPropDataCategory As String = SearchCriteria(2)
                Dim oPropName As String = SearchCriteria(3)

                Dim oPropertyOperator As String = SearchCriteria(4)

                Dim SearchValueFrom As String = SearchCriteria(5)
                Dim SearchValueTo As String = SearchCriteria(6)


                Dim oIsDesignProperty As String = SearchCriteria(7)
                Dim oIsNumericProperty As String = SearchCriteria(8)
                Dim Deviation As String = SearchCriteria(9)
                Dim IsComboType As String = SearchCriteria(10)

                Dim rOperator As String = SearchCriteria(11)
                Dim valueFrom As String = SearchCriteria(12)
                Dim valueTo As String = SearchCriteria(13)
                Dim oAdditionalCriteria As String = SearchCriteria(14)

                Dim rMode As String = SearchCondition(0)
                Dim oCSIDsModel As String = SearchCondition(1)
                Dim oCSIDsAcce As String = SearchCondition(2)

                oTable = returnClientHyDraw32BitDataService.GetModelsLinkedByModelFamily(ComponentTypeIds(0), manufacturer, BaseModel, oPropInternal, oPropID, oPropDataCategory, oPropName, oPropertyOperator, SearchValueFrom, SearchValueTo, oIsDesignProperty, oIsNumericProperty, ApplicationID, UnitType, rMode, oCSIDsModel, oCSIDsAcce)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            oTable = oDataComponent.GetModelsLinkedByModelFamily(ComponentTypeIds, manufacturer, BaseModel, SearchCriteria, ApplicationID, UnitType, SearchCondition)
        End If

        If oTable IsNot Nothing Then
            ChangeTableValuesToCurrentUnit(oTable, UnitType)
        End If

        Return oTable

    End Function
    ''' <summary>
    ''' Model search for one manufacturer. SearchBy is passed ByRef to both back ends;
    ''' IsMultipleModelFamily is passed ByRef to the local manager. The service receives only
    ''' ComponentTypeIds(0), as in GetModelsLinkedByModelFamily. A result that is not Nothing is
    ''' converted to UnitType.
    ''' </summary>
    Public Function GetSearchDataBaseModel(ByVal ComponentTypeIds As Integer(), ByVal manufacturer As String, ByVal modelCode As String, ByVal SearchCriteria As String(), ByRef SearchBy As String, ByVal ApplicationID As Integer, ByVal UnitType As EnumUnitType, ByVal SearchCondition As String(), ByRef IsMultipleModelFamily As Boolean) As DataTable
        Dim _objComp As New DataTable
        If UseWCFService() = True Then

            Try

                Dim oPropInternal As String = SearchCriteria(0)
                Dim oPropID As String = SearchCriteria(1)
                Dim oPropDataCategory As String = SearchCriteria(2)
                Dim oPropName As String = SearchCriteria(3)

                Dim oPropertyOperator As String = SearchCriteria(4)

                Dim SearchValueFrom As String = SearchCriteria(5)
                Dim SearchValueTo As String = SearchCriteria(6)


                Dim oIsDesignProperty As String = SearchCriteria(7)
                Dim oIsNumericProperty As String = SearchCriteria(8)
                Dim Deviation As String = SearchCriteria(9)
                Dim IsComboType As String = SearchCriteria(10)

                Dim rOperator As String = SearchCriteria(11)
                Dim valueFrom As String = SearchCriteria(12)
                Dim valueTo As String = SearchCriteria(13)
                Dim oAdditionalCriteria As String = SearchCriteria(14)

                Dim rMode As String = SearchCondition(0)
                Dim oCSIDsModel As String = SearchCondition(1)
                Dim oCSIDsAcce As String = SearchCondition(2)

                _objComp = returnClientHyDraw32BitDataService.GetSearchDataBaseModel(ComponentTypeIds(0), manufacturer, modelCode, oPropInternal, oPropID, oPropDataCategory, oPropName, oPropertyOperator, SearchValueFrom, SearchValueTo, oIsDesignProperty, oIsNumericProperty, SearchBy, ApplicationID, UnitType, rMode, oCSIDsModel, oCSIDsAcce)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            _objComp = oDataComponent.GetSearchDataBaseModel(ComponentTypeIds, manufacturer, modelCode, SearchCriteria, SearchBy, ApplicationID, UnitType, SearchCondition, IsMultipleModelFamily)
        End If
        If _objComp IsNot Nothing Then
            ChangeTableValuesToCurrentUnit(_objComp, UnitType)
        End If

        Return _objComp

    End Function

    ''' <summary>
    ''' Overload for several manufacturers. Its local call orders the arguments differently from the
    ''' single-manufacturer overload: SearchBy, ApplicationID and UnitType come before
    ''' SearchCriteria. Keep that order in mind when editing either method. The result is converted
    ''' to UnitType when not Nothing.
    ''' </summary>
    Public Function GetSearchDataBaseModel(ByVal ComponentTypeIds As Integer(), ByVal manufacturer As String(), ByVal modelCode As String, ByVal SearchCriteria As String(), ByRef SearchBy As String, ByVal ApplicationID As Integer, ByVal UnitType As EnumUnitType, ByVal SearchCondition As String(), ByRef IsMultipleModelFamily As Boolean) As DataTable
        Dim _objComp As New DataTable
        If UseWCFService() = True Then

            Try

                Dim oPropInternal As String = SearchCriteria(0)
                Dim oPropID As String = SearchCriteria(1)
                Dim oPropDataCategory As String = SearchCriteria(2)
                Dim oPropName As String = SearchCriteria(3)

                Dim oPropertyOperator As String = SearchCriteria(4)

                Dim SearchValueFrom As String = SearchCriteria(5)
                Dim SearchValueTo As String = SearchCriteria(6)


                Dim oIsDesignProperty As String = SearchCriteria(7)
                Dim oIsNumericProperty As String = SearchCriteria(8)
                Dim Deviation As String = SearchCriteria(9)
                Dim IsComboType As String = SearchCriteria(10)

                Dim rOperator As String = SearchCriteria(11)
                Dim valueFrom As String = SearchCriteria(12)
                Dim valueTo As String = SearchCriteria(13)
                Dim oAdditionalCriteria As String = SearchCriteria(14)

                Dim rMode As String = SearchCondition(0)
                Dim oCSIDsModel As String = SearchCondition(1)
                Dim oCSIDsAcce As String = SearchCondition(2)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            _objComp = oDataComponent.GetSearchDataBaseModel(ComponentTypeIds, manufacturer, modelCode, SearchBy, ApplicationID, UnitType, SearchCriteria, SearchCondition, IsMultipleModelFamily)
        End If
        If _objComp IsNot Nothing Then
            ChangeTableValuesToCurrentUnit(_objComp, UnitType)
        End If

        Return _objComp

    End Function
    ''' <summary>
    ''' Converts a collection of PropertySpec values from the unit system in UnitType to database
    ''' units. oProp is typed Object and enumerated late-bound, so any collection of PropertySpec
    ''' works. The items are first copied into a new Properties, leaving the caller's objects
    ''' unchanged, and the copy is what gets returned. Only real-number properties with a positive
    ''' unit category found in the unit-setting table are converted; their value is taken to be in
    ''' that category's primary unit for the chosen system.
    ''' </summary>
    Private Function ChangePropValueToDataBaseUnit(ByVal oProp As Object, ByVal UnitType As EnumUnitType) As Object

        Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document
        oDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        Dim oUnit As New HyDrawCAD2022_Utility.HyDrawUnits(oDoc, False)
        Dim oUnitCat As HyDrawCAD2022_Utility.HyDrawUnits.Units = oUnit.Categories
        Dim PrimaryUnit As String
        Dim UnitCatID As Integer

        ' Overwrites the shared general-data field, which GetCompCustProperty and
        ' GetUnitNCategoryDetails also use.
        oHyDrawData = GetHyDrawGentData()

        Dim oProps As New Properties

        For Each oProperty As PropertySpec In oProp
            Dim oPropc As New PropertySpec
            oPropc.InternalName = oProperty.InternalName
            oPropc.Name = oProperty.Name
            oPropc.SortKey = oProperty.SortKey
            oPropc.Value = oProperty.Value
            oPropc.Visible = oProperty.Visible
            oPropc.Datatype = oProperty.Datatype
            oPropc.Displayable = oProperty.Displayable
            oPropc.DesignProperty = oProperty.DesignProperty
            oPropc.UnitCategory = oProperty.UnitCategory
            oProps.AddProperty(oPropc)
        Next

        ' Both lookup tables are read once per call rather than once per property.
        Dim tblUnitCat, tblUnitSetting As DataTable
        tblUnitCat = oHyDrawData.GetUnitCategoryWithUnitSetting()
        tblUnitSetting = oHyDrawData.GetUnitWithUnitPrecision()

        For Each oProperty As PropertySpec In oProps
            If oProperty.Datatype = PropertySpec.EnumDataType.RealNumber Then
                If oProperty.UnitCategory > 0 Then
                    ' Filters by category ID: a property with UnitCategory 3 uses the filter
                    ' "UnitCategoryID =3". No match leaves the value unconverted.
                    Dim oRow() As DataRow = tblUnitCat.Select("UnitCategoryID =" & oProperty.UnitCategory)
                    If oRow.Length > 0 Then

                        If UnitType = EnumUnitType.Imperial Then
                            PrimaryUnit = oUnitCat.UnitCategory(oProperty.UnitCategory).PrimaryUnitImperial
                        Else
                            PrimaryUnit = oUnitCat.UnitCategory(oProperty.UnitCategory).PrimaryUnitMetric
                        End If
                        ' The ID passed to the conversion is read from the drawing's unit category
                        ' object.
                        UnitCatID = oUnitCat.UnitCategory(oProperty.UnitCategory).ID

                        'Get Precision From Category
                        Dim oRowSetting() As DataRow = tblUnitSetting.Select("InternalName='" & PrimaryUnit & "'")
                        ' If the primary unit has a precision row, it goes to the conversion as
                        ' well; otherwise the overload without a precision row is used.
                        If oRowSetting.Length > 0 Then
                            oProperty.Value = oHyDrawData.GetConvertedValueToDBUnit(oProperty.Value, PrimaryUnit, UnitCatID, oRow(0), oRowSetting(0))
                        Else
                            oProperty.Value = oHyDrawData.GetConvertedValueToDBUnit(oProperty.Value, PrimaryUnit, UnitCatID, oRow(0))
                        End If

                    Else
                        oProperty.Value = oProperty.Value
                    End If
                Else
                    oProperty.Value = oProperty.Value
                End If
            Else
                oProperty.Value = oProperty.Value
            End If
        Next
        ' Always returns a Properties, whatever collection type came in, which is why callers cast
        ' the result.
        Return oProps

    End Function

    ''' <summary>
    ''' File path data for a document ID, as a string array. Nothing on a service error.
    ''' </summary>
    Public Function GetDocPath(ByVal documentID As Integer) As String()

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetDocPath(documentID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetDocPath(documentID)
        End If

    End Function

    ''' <summary>
    ''' Component code for a type ID. String.Empty on a service error.
    ''' </summary>
    Public Function GetComponentCode(ByVal ComponentTypeID As Integer) As String

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetComponentCode(ComponentTypeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try

        Else
            Return oDataComponent.GetComponentCode(ComponentTypeID)
        End If

    End Function

    ''' <summary>
    ''' Model properties marked displayable for a component type. Nothing on a service error.
    ''' </summary>
    Public Function GetDisplayableModelProperties(ByVal ComponentTypeID As Integer) As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetDisplayableModelProperties(ComponentTypeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetDisplayableModelProperties(ComponentTypeID)
        End If

    End Function


    ''' <summary>
    ''' Design properties marked displayable for a component type. Nothing on a service error.
    ''' </summary>
    Public Function GetDisplayableDesignProperties(ByVal ComponentTypeID As Integer) As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetDisplayableDesignProperties(ComponentTypeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetDisplayableDesignProperties(ComponentTypeID)
        End If

    End Function

    ''' <summary>
    ''' Component type name for an ID. String.Empty on a service error.
    ''' </summary>
    Public Function GetCompTypeFromCompTypeID(ByVal compID As Integer) As String
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetCompTypeFromCompTypeID(compID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try

        Else
            Return oDataComponent.GetCompTypeFromCompTypeID(compID)
        End If
    End Function

    ''' <summary>
    ''' The model-code ID is taken as text here. Returns 0 on a service error.
    ''' </summary>
    Public Function GetCompTypeIdByModelCodeID(ByVal modelCodeID As String) As Integer
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetCompTypeIdByModelCodeID(modelCodeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try

        Else
            Return oDataComponent.GetCompTypeIdByModelCodeID(modelCodeID)
        End If
    End Function


    ''' <summary>
    ''' Local manager only, so it needs an instance built in local mode.
    ''' </summary>
    Public Function GetComponentModelProperties(ByVal comTypeId As Integer()) As DataTable

        Return oDataComponent.GetComponentModelProperties(comTypeId)
    End Function

    ''' <summary>
    ''' Display name with its unit appended. Either back end supplies the name.
    ''' GetPropertyUnitCategoryID finds the unit category, and if it is non-zero the label from
    ''' GetPropertyUnitsByCategoryID is added in braces. A name "Flow" whose category's primary unit
    ''' for UnitType displays as "l/min" becomes "Flow {l/min}"; a unitless property keeps its plain
    ''' name.
    ''' </summary>
    Public Function GetPropertyDisplayname(ByVal internalName As String, ByVal UnitType As EnumUnitType) As String

        Dim oPropertyDisplayName As String
        If UseWCFService() = True Then
            Try
                oPropertyDisplayName = returnClientHyDraw32BitDataService.GetPropertyDisplayname_InternalNameUnitType_CompData(internalName, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            oPropertyDisplayName = oDataComponent.GetPropertyDisplayname(internalName, UnitType)
        End If
        ' 0 means unitless. It is also what the lookup returns on a service error, so an error
        ' drops the braces instead of failing.
        Dim CatID As Integer = GetPropertyUnitCategoryID(internalName)
        If CatID = 0 Then
            Return oPropertyDisplayName
        Else
            Dim oUnits As String = GetPropertyUnitsByCategoryID(CatID, UnitType)
            Return oPropertyDisplayName & " {" & oUnits & "}"
        End If

    End Function

    ''' <summary>
    ''' Variant for callers that already know the category and the name. In local mode
    ''' tempDisplayName is used as given, with no database query. In service mode the name comes
    ''' from the service and tempDisplayName is not used. The unit suffix follows the same rule as
    ''' the other overloads, with the CatID passed in.
    ''' </summary>
    Public Function GetPropertyDisplayname(ByVal CatID As Integer, ByVal tempDisplayName As String, ByVal internalName As String, ByVal UnitType As EnumUnitType) As String

        Dim oPropertyDisplayName As String
        If UseWCFService() = True Then
            Try
                oPropertyDisplayName = returnClientHyDraw32BitDataService.GetPropertyDisplayname_InternalNameUnitType_CompData(internalName, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            oPropertyDisplayName = tempDisplayName
        End If
        If CatID = 0 Then
            Return oPropertyDisplayName
        Else
            Dim oUnits As String = GetPropertyUnitsByCategoryID(CatID, UnitType)
            Return oPropertyDisplayName & " {" & oUnits & "}"
        End If

    End Function
    ''' <summary>
    ''' Plain display name with no unit suffix. String.Empty on a service error.
    ''' </summary>
    Public Function GetPropertyDisplayname(ByVal internalName As String) As String

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetPropertyDisplayname_InternalName_CompData(internalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try

        Else
            Return oDataComponent.GetPropertyDisplayname(internalName)
        End If

    End Function

    ''' <summary>
    ''' Same as the internal-name overload, but keyed by property ID. The unit category comes from
    ''' the Integer overload of GetPropertyUnitCategoryID, which reads oDataComponent directly; in
    ''' service mode, which has no local manager, from the service by the property's internal name.
    ''' </summary>
    Public Function GetPropertyDisplayname(ByVal propertyID As Integer, ByVal UnitType As EnumUnitType) As String

        Dim oPropertyDisplayName As String

        If UseWCFService() = True Then

            Try
                oPropertyDisplayName = returnClientHyDraw32BitDataService.GetPropertyDisplayname_propertyID_CompData(propertyID, UnitType)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try

        Else
            oPropertyDisplayName = oDataComponent.GetPropertyDisplayname(propertyID, UnitType)
        End If


        Dim CatID As Integer = If(UseWCFService(), GetPropertyUnitCategoryID(GetPropertyInternalName(propertyID)), GetPropertyUnitCategoryID(propertyID))
        If CatID = 0 Then
            Return oPropertyDisplayName
        Else
            Dim oUnits As String = GetPropertyUnitsByCategoryID(CatID, UnitType)
            Return oPropertyDisplayName & " {" & oUnits & "}"
        End If
    End Function

    ''' <summary>
    ''' Internal name for a property ID. String.Empty on a service error.
    ''' </summary>
    Public Function GetPropertyInternalName(ByVal PropertyID As Integer) As String

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetPropertyInternalName(PropertyID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try

        Else
            Return oDataComponent.GetPropertyInternalName(PropertyID)
        End If
    End Function

    ''' <summary>
    ''' Search operator configured for a design property. String.Empty on a service error.
    ''' </summary>
    Public Function GetDesignPropSearchOperator(ByVal DesignPropInternalName As String) As String
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropSearchOperator(DesignPropInternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try

        Else
            Return oDataComponent.GetDesignPropSearchOperator(DesignPropInternalName)
        End If
    End Function

    ''' <summary>
    ''' Search deviation configured for a design property. Returns 0.0 on a service error.
    ''' </summary>
    Public Function GetDesignPropSearchDeviation(ByVal DesignPropInternalName As String) As Double
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropSearchDeviation(DesignPropInternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0.0
            End Try

        Else
            Return oDataComponent.GetDesignPropSearchDeviation(DesignPropInternalName)
        End If
    End Function


    ''' <summary>
    ''' ID of the model property that a design property is linked to. Returns 0 on a service error.
    ''' </summary>
    Public Function GetDesignPropLinkedModelPropertyID(ByVal DesignPropInternalName As String) As Integer
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropLinkedModelPropertyID(DesignPropInternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try

        Else
            Return oDataComponent.GetDesignPropLinkedModelPropertyID(DesignPropInternalName)
        End If
    End Function
    ''' <summary>
    ''' Property ID by display name. Return Nothing gives 0 here.
    ''' </summary>
    Public Function GetPropertyID(ByVal displayName As String) As Integer
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetPropertyID(displayName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetPropertyID(displayName)
        End If
    End Function

    ''' <summary>
    ''' Component-type ID by name within an application. The save methods read 0 as "not found" and
    ''' offer to choose an equivalent type. Return Nothing also gives 0, so a service error leads to
    ''' the same prompt.
    ''' </summary>
    Public Function GetCompTypeIDFromCompType(ByVal compType As String, ByVal ApplicationID As Integer) As Integer
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetCompTypeIDFromCompType(compType, ApplicationID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetCompTypeIDFromCompType(compType, ApplicationID)
        End If

    End Function

    ''' <summary>
    ''' Model-code ID by model code. 0 means no such model, which the save methods treat as a new
    ''' model to insert. A service error also returns 0.
    ''' </summary>
    Public Function getModelCodeIDbyModelCode(ByVal modelCode As String) As Integer
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.getModelCodeIDbyModelCode(modelCode)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try

        Else
            Return oDataComponent.getModelCodeIDbyModelCode(modelCode)
        End If

    End Function

    ''' <summary>
    ''' Data-type code of a property. Returns 0 on a service error.
    ''' </summary>
    Public Function GetPropertyDataTypeID(ByVal InternalName As String) As Integer
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetPropertyDataTypeID(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try

        Else
            Return oDataComponent.GetPropertyDataTypeID(InternalName)
        End If
    End Function

    ''' <summary>
    ''' Data-type code of a design property. Returns 0 on a service error.
    ''' </summary>
    Public Function GetDesignPropertyDataTypeID(ByVal InternalName As String) As Integer
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropertyDataTypeID(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try

        Else
            Return oDataComponent.GetDesignPropertyDataTypeID(InternalName)
        End If
    End Function

    ''' <summary>
    ''' Unit category of a property, by internal name. 0 means unitless or a service error; either
    ''' way callers show no unit.
    ''' </summary>
    Public Function GetPropertyUnitCategoryID(ByVal InternalName As String) As Integer
        If UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService.GetPropertyUnitCategoryID_Component(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try
        Else
            Return oDataComponent.GetPropertyUnitCategoryID(InternalName)
        End If
    End Function
    ''' <summary>
    ''' Saves a model's properties and links the model to a symbol. In service mode SaveCompDataWCF
    ''' does the work. Locally the application ID and any existing model-code ID are looked up
    ''' first. An unknown component type lets the user choose an equivalent one and confirm any
    ''' properties it lacks. An existing model is overwritten only on Yes; a new model is inserted.
    ''' Finally the model-code ID is read again and the symbol linked to it. No Try covers the local
    ''' path, so exceptions reach the caller.
    ''' </summary>
    Public Sub SaveCompData(ByVal SymbolName As String, ByVal compData As Properties, ByVal componentType As String, ByVal LibraryName As String, ByVal ApplicationType As String, ByVal UnitType As EnumUnitType)


        If UseWCFService() = True Then
            SaveCompDataWCF(SymbolName, compData, componentType, LibraryName, ApplicationType, UnitType)
            Return
        End If


        ' A fresh HyDrawGenData supplies the application ID here and the parent library ID at the
        ' end.
        Dim oData As New HyDrawGenData

        Dim ApplicationID As Integer = oData.GetApplicationID(ApplicationType)

        Dim modelCode As String = String.Empty
        Dim IsSaveCompleted As Boolean = False
        Dim msg As String = String.Empty

        ' compData must contain a "ModelCode" item. There is no handler here, so a missing key
        ' throws to the caller.
        modelCode = compData.Item("ModelCode").Value
        ' Looked up before the type check. A non-zero ID decides later between overwrite and
        ' insert.
        Dim oModelCodeID As Integer = getModelCodeIDbyModelCode(modelCode)

        ' 0 means the type is not in this application's library, or the lookup failed.
        Dim oCompTypeID As Integer = GetCompTypeIDFromCompType(componentType, ApplicationID)
        If oCompTypeID = 0 Then 'If Component type does not exists in Comptype table
            If MsgBox(oResManager.GetString("ComponentType") & " " & componentType & " " & oResManager.GetString("IsNotAvailableInLibraryDoYouWantToAssignAnEquivalentComponentType") & "?", Microsoft.VisualBasic.MsgBoxStyle.YesNo, msgCaption) = vbYes Then
                SelectComponentType.SetResourceManager(oResManager)
                Using oForm As New SelectComponentType(ApplicationID, False)
                If oForm.ShowDialog() = DialogResult.OK Then
                    oCompTypeID = GetCompTypeIDFromCompType(oForm.SelectedItem, ApplicationID)

                    ' The properties offered when inserting a symbol of the chosen type serve as
                    ' the reference for the missing-property check. Unlike the accessory path, a
                    ' chosen type with no properties does not stop the save.
                    Dim odtOldAccProp As Properties = GetPropertiesInsertSymbol(oForm.SelectedItem, ApplicationType, UnitType)
                    Dim oNotAvaiableProp As String = String.Empty
                    Dim oPropPresent As Boolean = False
                    Dim iCountAvaibleProp As Integer

                    ' Matched by InternalName, reported by Name, with the count choosing between
                    ' the singular and plural message.
                    For Each oAccesryProp As PropertySpec In compData
                        oPropPresent = False
                        For Each oPropEx As PropertySpec In odtOldAccProp
                            If oAccesryProp.InternalName = oPropEx.InternalName Then
                                oPropPresent = True
                            End If
                        Next
                        If oPropPresent = False Then
                            If oNotAvaiableProp = String.Empty Then
                                iCountAvaibleProp = iCountAvaibleProp + 1
                                oNotAvaiableProp = oAccesryProp.Name
                            Else
                                iCountAvaibleProp = iCountAvaibleProp + 1
                                oNotAvaiableProp = oNotAvaiableProp & "; " & oAccesryProp.Name
                            End If
                        End If
                    Next
                    If oNotAvaiableProp <> String.Empty Then
                        If iCountAvaibleProp = 1 Then
                            If MsgBox(oResManager.GetString("ModelProperty") & " " & oNotAvaiableProp & " " & oResManager.GetString("IsNotAvailableForComponentType") & " " & oForm.SelectedItem & "." & System.Environment.NewLine & oResManager.GetString("DoYouWantToContinue"), Microsoft.VisualBasic.MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then

                            Else
                                Exit Sub
                            End If
                        Else
                            If MsgBox(oResManager.GetString("ModelProperties") & " " & oNotAvaiableProp & " " & oResManager.GetString("IsNotAvailableForComponentType") & " " & oForm.SelectedItem & "." & System.Environment.NewLine & oResManager.GetString("DoYouWantToContinue"), Microsoft.VisualBasic.MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then
                            Else
                                Exit Sub
                            End If
                        End If
                    End If
                Else
                    Exit Sub
                End If
                End Using
            Else
                Exit Sub
            End If
        End If
        ' If the model exists and the user answers No, nothing is written, but the code still goes
        ' on below to link the symbol to the existing model.
        If oModelCodeID <> 0 Then
            If MsgBox(oResManager.GetString("ModelCodeRlreadyExistsYouWantToOverwrite"), Microsoft.VisualBasic.MsgBoxStyle.YesNo, msgCaption) = vbYes Then
                ' UpdateComponentData fills msg with the reason for a failed update, and it is
                ' shown as it is.
                If UpdateComponentData(compData, oModelCodeID, msg, UnitType) = False Then
                    MsgBox(msg, , msgCaption)
                End If
            End If
        Else
            ' Uses the ID of the original or chosen type. The componentType string itself is not
            ' changed.
            InsertCompData(compData, oCompTypeID, ApplicationID, UnitType)
        End If

        ' Read again because an insert has just created the ID; after an update it returns the
        ' same ID as before.
        oModelCodeID = getModelCodeIDbyModelCode(modelCode)
        ' The library ID is resolved from the library name through HyDrawGenData before the link
        ' is made.
        LinkComponentToSymbol(SymbolName, oModelCodeID, oData.GetParentLibraryID(LibraryName))

        oData.Dispose()
        oData = Nothing

    End Sub
    ''' <summary>
    ''' Service-mode version of SaveCompData, with the same prompts and the same order of steps. It
    ''' opens the general-data connection on the service so that the application and library lookups
    ''' can run there, and closes it at the end. Any exception is shown to the user as an error.
    ''' </summary>
    Public Sub SaveCompDataWCF(ByVal SymbolName As String, ByVal compData As Properties, ByVal componentType As String, ByVal LibraryName As String, ByVal ApplicationType As String, ByVal UnitType As EnumUnitType)

        Try
            Dim oData As New HyDrawCAD2022_Utility.CUtility
            ' This first call uses the client field directly; the calls that follow go through
            ' returnClientHyDraw32BitDataService.
            clientHyDraw32BitDataService.OpenConnection_HyDrawGenData(oData.DataPath.ToString)

            oData = Nothing


            ' The service resolves the application ID through the general-data connection opened
            ' just above.
            Dim ApplicationID As Integer = returnClientHyDraw32BitDataService.GetApplicationID(ApplicationType)
            Dim modelCode As String = String.Empty
            Dim IsSaveCompleted As Boolean = False
            Dim msg As String = String.Empty

            modelCode = compData.Item("ModelCode").Value
            ' This lookup and the component-type lookup below go straight to the service, not
            ' through the public wrappers.
            Dim oModelCodeID As Integer = returnClientHyDraw32BitDataService.getModelCodeIDbyModelCode(modelCode)

            Dim oCompTypeID As Integer = returnClientHyDraw32BitDataService.GetCompTypeIDFromCompType(componentType, ApplicationID)
            If oCompTypeID = 0 Then 'If Component type does not exists in Comptype table
                If MsgBox(oResManager.GetString("ComponentType") & " " & componentType & " " & oResManager.GetString("IsNotAvailableInLibraryDoYouWantToAssignAnEquivalentComponentType") & "?", Microsoft.VisualBasic.MsgBoxStyle.YesNo, msgCaption) = vbYes Then
                    SelectComponentType.SetResourceManager(oResManager)
                    Using oForm As New SelectComponentType(ApplicationID, False)
                    If oForm.ShowDialog() = DialogResult.OK Then
                        ' Once the user has chosen a type, the lookup uses the public wrapper,
                        ' which also routes to the service.
                        oCompTypeID = GetCompTypeIDFromCompType(oForm.SelectedItem, ApplicationID)

                        Dim odtOldAccProp As Properties = GetPropertiesInsertSymbol(oForm.SelectedItem, ApplicationType, UnitType)
                        Dim oNotAvaiableProp As String = String.Empty
                        Dim oPropPresent As Boolean = False
                        Dim iCountAvaibleProp As Integer

                        For Each oAccesryProp As PropertySpec In compData
                            oPropPresent = False
                            For Each oPropEx As PropertySpec In odtOldAccProp
                                If oAccesryProp.InternalName = oPropEx.InternalName Then
                                    oPropPresent = True
                                End If
                            Next
                            If oPropPresent = False Then
                                If oNotAvaiableProp = String.Empty Then
                                    iCountAvaibleProp = iCountAvaibleProp + 1
                                    oNotAvaiableProp = oAccesryProp.Name
                                Else
                                    iCountAvaibleProp = iCountAvaibleProp + 1
                                    oNotAvaiableProp = oNotAvaiableProp & "; " & oAccesryProp.Name
                                End If
                            End If
                        Next
                        If oNotAvaiableProp <> String.Empty Then
                            If iCountAvaibleProp = 1 Then
                                If MsgBox(oResManager.GetString("ModelProperty") & " " & oNotAvaiableProp & " " & oResManager.GetString("IsNotAvailableForComponentType") & " " & oForm.SelectedItem & "." & System.Environment.NewLine & oResManager.GetString("DoYouWantToContinue"), Microsoft.VisualBasic.MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then

                                Else
                                    Exit Sub
                                End If
                            Else
                                If MsgBox(oResManager.GetString("ModelProperties") & " " & oNotAvaiableProp & " " & oResManager.GetString("IsNotAvailableForComponentType") & " " & oForm.SelectedItem & "." & System.Environment.NewLine & oResManager.GetString("DoYouWantToContinue"), Microsoft.VisualBasic.MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then
                                Else
                                    Exit Sub
                                End If
                            End If
                        End If
                    Else
                        Exit Sub
                    End If
                    End Using
                Else
                    Exit Sub
                End If
            End If
            If oModelCodeID <> 0 Then
                If MsgBox(oResManager.GetString("ModelCodeRlreadyExistsYouWantToOverwrite"), Microsoft.VisualBasic.MsgBoxStyle.YesNo, msgCaption) = vbYes Then
                    ' UpdateComponentData, InsertCompData and LinkComponentToSymbol are the public
                    ' wrappers, so they convert units and route to the service themselves.
                    If UpdateComponentData(compData, oModelCodeID, msg, UnitType) = False Then
                        MsgBox(msg, , msgCaption)
                    End If
                End If
            Else
                InsertCompData(compData, oCompTypeID, ApplicationID, UnitType)
            End If

            oModelCodeID = returnClientHyDraw32BitDataService.getModelCodeIDbyModelCode(modelCode)
            ' The service returns the library ID as text. CInt throws if it is not numeric, and
            ' the catch shows that, as any service error.
            Dim oLibraryID As String = returnClientHyDraw32BitDataService.GetParentLibraryID(LibraryName)
            LinkComponentToSymbol(SymbolName, oModelCodeID, CInt(oLibraryID))
            ' Closes the general-data connection opened at the start of the method.
            returnClientHyDraw32BitDataService.CloseConnection_HyDrawGenData()
        Catch ex As Exception
            MsgBox(oResManager.GetString("Error") & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Local manager only. CInt throws InvalidCastException if ComponentTypeID is not a number.
    ''' </summary>
    Public Function GetSymbolsLinkedToModelCodeAndCompType(ByVal ModelCode As String, ByVal ComponentTypeID As String) As DataTable

        Return oDataComponent.GetSymbolsLinkedToModelCodeAndCompType(ModelCode, CInt(ComponentTypeID))
    End Function

    ''' <summary>
    ''' Returns "0" in local mode and on any service error, with no message, unlike the other
    ''' wrappers.
    ''' </summary>
    Public Function GetInstanceInfo() As String

        If UseWCFService() = True Then
            Try

                Return returnClientHyDraw32BitDataService.GetInstanceInfo()

            Catch ex As Exception
                Return "0"
            End Try

        End If

        Return "0"


    End Function

    ''' <summary>
    ''' Path of a model's data sheet. The model code is turned into an ID, its linked documents are
    ''' fetched from the active back end, and the shared overload picks the path. An unknown model
    ''' code gives ID 0; a service error while fetching the documents returns Nothing.
    ''' </summary>
    Public Function GetDataSheet(ByVal modelCode As String) As String
        Dim modelCodeID As Integer = getModelCodeIDbyModelCode(modelCode)
        Dim linkedData As DataTable
        If UseWCFService() = True Then
            Try

                linkedData = returnClientHyDraw32BitDataService.GetLinkDocs(modelCodeID)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            linkedData = oDataComponent.GetLinkDocs(modelCodeID)
        End If

        Return GetDataSheet(linkedData)

    End Function

    ''' <summary>
    ''' Builds the path of each linked document and chooses one. Columns are read by position: 1
    ''' file name, 2 description, 3 link data, 4 base path, 5 OS-link flag. The first row described
    ''' as "DATA SHEET", in any letter case, is returned at once. If there is none, the path built
    ''' from the first row is returned. An empty or Nothing table gives String.Empty. The method is
    ''' Shared, so it can be called without an instance.
    ''' </summary>
    Friend Shared Function GetDataSheet(ByVal propLinkedData As DataTable) As String

        Dim DataSheetPath As String = String.Empty
        Dim DefaultPath As String = String.Empty
        Dim oFileName, oDocDescription, oLinkData, oPath As String
        Dim oIsOSLink As Boolean

        If Not propLinkedData Is Nothing Then
            If propLinkedData.Rows.Count > 0 Then
                For cnt As Integer = 0 To propLinkedData.Rows.Count - 1

                    ' CStr and CBool throw on DBNull, so these five cells must be filled in every
                    ' row.
                    oFileName = CStr(propLinkedData.Rows(cnt).Item(1))
                    oDocDescription = CStr(propLinkedData.Rows(cnt).Item(2))
                    oLinkData = CStr(propLinkedData.Rows(cnt).Item(3))
                    oPath = CStr(propLinkedData.Rows(cnt).Item(4))
                    oIsOSLink = CBool(propLinkedData.Rows(cnt).Item(5))
                    ' Rows whose flag is False are joined with backslashes; the others with
                    ' forward slashes.
                    If oIsOSLink = False Then
                        ' A separator is added only when the link data lacks one. Path "Lib", link
                        ' data "Pumps" and file "P1.pdf" give "Lib\Pumps\P1.pdf". Link data
                        ' "\Pumps" gives the same result, and empty link data gives "Lib\P1.pdf".
                        If oLinkData.StartsWith("\") = False Then
                            DataSheetPath = oPath & "\" & oLinkData
                        Else
                            DataSheetPath = oPath & oLinkData
                        End If
                        ' Makes sure exactly one trailing separator is in place before the file
                        ' name is appended.
                        If DataSheetPath.EndsWith("\") = False Then
                            DataSheetPath = DataSheetPath & "\"
                        End If
                    Else
                        ' The same rule with forward slashes: path "Docs", link data "pumps" and
                        ' file "p1.pdf" give "Docs/pumps/p1.pdf".
                        If oLinkData.StartsWith("/") = False Then
                            DataSheetPath = oPath & "/" & oLinkData
                        Else
                            DataSheetPath = oPath & oLinkData
                        End If
                        If DataSheetPath.EndsWith("/") = False Then
                            DataSheetPath = DataSheetPath & "/"
                        End If
                    End If

                    DataSheetPath = DataSheetPath & oFileName
                    ' ToUpperInvariant makes "Data Sheet" and "data sheet" match as well,
                    ' independent of the current culture.
                    If oDocDescription.ToUpperInvariant() = "DATA SHEET" Then
                        Return DataSheetPath
                    Else
                        ' Only row 0 sets the fallback. Later rows that are not data sheets never
                        ' replace it.
                        If cnt = 0 Then
                            DefaultPath = DataSheetPath
                        End If
                    End If

                Next
            End If
        End If

        Return DefaultPath

    End Function

    ''' <summary>
    ''' All display properties. Nothing on a service error.
    ''' </summary>
    Public Function GetDisplayProperties() As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetDisplayProperties()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetDisplayProperties()
        End If

    End Function

    ''' <summary>
    ''' Removes the link between a display property and a component type. False on a service error.
    ''' </summary>
    Public Function DeleteDisplayPropertyCompTypelink(ByVal compTypeID As Integer, ByVal propertyID As Integer) As Boolean
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.DeleteDisplayPropertyCompTypelink(compTypeID, propertyID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try

        Else
            Return oDataComponent.DeleteDisplayPropertyCompTypelink(compTypeID, propertyID)
        End If

    End Function

    ''' <summary>
    ''' Links a display property to a component type. In local mode DisplayName is converted with
    ''' CInt, so it must hold a numeric ID, and the manager's result is converted with CBool. In
    ''' service mode oTrans is not used, so the service call is not part of the caller's OleDb
    ''' transaction.
    ''' </summary>
    Public Function LinkDisplayPropertyToComponent(ByVal comTypeId As Integer, ByVal DisplayName As String, ByVal isVisible As Boolean, ByVal oTrans As OleDbTransaction) As Boolean

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.LinkDisplayPropertyToComponent_comTypeId(comTypeId, DisplayName, isVisible)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return CBool(oDataComponent.LinkDisplayPropertyToComponent(comTypeId, CInt(DisplayName), isVisible, oTrans))
        End If

    End Function

    ''' <summary>
    ''' Display properties of a component type, by ID. Nothing on a service error.
    ''' </summary>
    Public Function GetComponentDisplayProperties(ByVal comTypeId As Integer) As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetComponentDisplayProperties(comTypeId)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetComponentDisplayProperties(comTypeId)
        End If

    End Function

    ''' <summary>
    ''' Display property ID by display name. Returns 0 on a service error.
    ''' </summary>
    Public Function GetDisplayPropertyID(ByVal displayName As String) As Integer

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetDisplayPropertyID(displayName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try

        Else
            Return oDataComponent.GetDisplayPropertyID(displayName)
        End If

    End Function

    ''' <summary>
    ''' Display property internal name by display name. Nothing on a service error.
    ''' </summary>
    Public Function GetDisplayPropertyInternalName(ByVal displayName As String) As String

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetDisplayPropertyInternalName(displayName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetDisplayPropertyInternalName(displayName)
        End If
    End Function

    ''' <summary>
    ''' Display property display name by internal name. Nothing on a service error.
    ''' </summary>
    Public Function GetDisplayPropertyDisplayName(ByVal InternalName As String) As String

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetDisplayPropertyDisplayName(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetDisplayPropertyDisplayName(InternalName)
        End If
    End Function
    ''' <summary>
    ''' Design property display name by property ID. Nothing on a service error.
    ''' </summary>
    Public Function GetDesignPropertyDisplayName(ByVal PropID As Integer) As String

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropertyDisplayName(PropID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetDesignPropertyDisplayName(PropID)
        End If
    End Function
    ''' <summary>
    ''' Overload by internal name. Its service operation carries the _Component suffix.
    ''' </summary>
    Public Function GetDesignPropertyDisplayName(ByVal OInternalName As String) As String
        If UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropertyDisplayName_Component(OInternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetDesignPropertyDisplayName(OInternalName)
        End If
    End Function
    ''' <summary>
    ''' Design property internal name by display name. Nothing on a service error.
    ''' </summary>
    Public Function GetDesignPropertyInternalName(ByVal displayName As String) As String

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropertyInternalName_displayName(displayName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetDesignPropertyInternalName(displayName)
        End If
    End Function


    ''' <summary>
    ''' In service mode the ID's display name is read from the service and sent to the same
    ''' operation the display-name overload uses. Locally the manager's Integer overload is called.
    ''' </summary>
    Public Function GetDesignPropertyInternalName(ByVal PropID As Integer) As String

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropertyInternalName_displayName(returnClientHyDraw32BitDataService.GetDesignPropertyDisplayName(PropID))
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetDesignPropertyInternalName(PropID)
        End If
    End Function
    ''' <summary>
    ''' Overload keyed by display-property ID. The manager's result is returned as Object, and in
    ''' service mode oTrans is not used.
    ''' </summary>
    Public Function LinkDisplayPropertyToComponent(ByVal displayPropID As Integer, ByVal ComponentTypeID As Integer, ByVal isVisible As Boolean, ByVal oTrans As OleDbTransaction) As Object

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.LinkDisplayPropertyToComponent_displayPropID(displayPropID, ComponentTypeID, isVisible)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.LinkDisplayPropertyToComponent(displayPropID, ComponentTypeID, isVisible, oTrans)
        End If
    End Function

    ''' <summary>
    ''' Adds a display property to a component type with a visibility flag. Nothing on a service
    ''' error.
    ''' </summary>
    Public Function AddComponentDisplayProperty(ByVal displayPropID As Integer, ByVal ComponentTypeID As Integer, ByVal isVisible As Boolean) As Object

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.AddComponentDisplayProperty(displayPropID, ComponentTypeID, isVisible)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.AddComponentDisplayProperty(displayPropID, ComponentTypeID, isVisible)
        End If
    End Function

    ''' <summary>
    ''' Stores one entry of a display property's format: the property shown, whether it is a design
    ''' property, prefix, suffix, whether the unit is shown, and PropIndex. Only the local manager
    ''' takes oTrans; the service call runs outside that transaction.
    ''' </summary>
    Public Function AddDisplayPropertyInfo(ByVal displayPropID As Integer, ByVal PropertyID As Integer, ByVal isDesignProp As Boolean, ByVal Prefix As String, ByVal Suffix As String, ByVal ShowUnit As Boolean, ByVal PropIndex As Integer, ByVal oTrans As OleDbTransaction) As Object

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.AddDisplayPropertyInfo(displayPropID, PropertyID, isDesignProp, Prefix, Suffix, ShowUnit, PropIndex)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.AddDisplayPropertyInfo(displayPropID, PropertyID, isDesignProp, Prefix, Suffix, ShowUnit, PropIndex, oTrans)
        End If
    End Function

    ''' <summary>
    ''' Same as the overload above without a transaction. The service path is identical to the
    ''' transactional one.
    ''' </summary>
    Public Function AddDisplayPropertyInfo(ByVal displayPropID As Integer, ByVal PropertyID As Integer, ByVal isDesignProp As Boolean, ByVal Prefix As String, ByVal Suffix As String, ByVal ShowUnit As Boolean, ByVal PropIndex As Integer) As Object

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.AddDisplayPropertyInfo(displayPropID, PropertyID, isDesignProp, Prefix, Suffix, ShowUnit, PropIndex)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.AddDisplayPropertyInfo(displayPropID, PropertyID, isDesignProp, Prefix, Suffix, ShowUnit, PropIndex)
        End If
    End Function
    ''' <summary>
    ''' Creates a display property from a name and an internal name. oTrans applies only in local
    ''' mode.
    ''' </summary>
    Public Function AddDisplayProperty(ByVal Name As String, ByVal IntName As String, ByVal oTrans As OleDbTransaction) As Object

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.AddDisplayProperty(Name, IntName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.AddDisplayProperty(Name, IntName, oTrans)
        End If
    End Function

    ''' <summary>
    ''' Creates a display property without a transaction. Nothing on a service error.
    ''' </summary>
    Public Function AddDisplayProperty(ByVal Name As String, ByVal IntName As String) As Object

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.AddDisplayProperty(Name, IntName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.AddDisplayProperty(Name, IntName)
        End If
    End Function

    ''' <summary>
    ''' Renames a display property by ID. Nothing on a service error.
    ''' </summary>
    Public Function UpdateDisplayProperty(ByVal Name As String, ByVal PropertyID As Integer) As Object

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.UpdateDisplayProperty(Name, PropertyID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.UpdateDisplayProperty(Name, PropertyID)
        End If
    End Function

    ''' <summary>
    ''' Whether a display property is linked to a component type. False on a service error.
    ''' </summary>
    Public Function IsDisplayPropertyLinkedToComponentType(ByVal comptypeID As Integer, ByVal PropertyID As Integer) As Boolean
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.IsDisplayPropertyLinkedToComponentType(comptypeID, PropertyID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try

        Else
            Return oDataComponent.IsDisplayPropertyLinkedToComponentType(comptypeID, PropertyID)
        End If
    End Function

    ''' <summary>
    ''' Changes one format entry of a display property, with the same fields as
    ''' AddDisplayPropertyInfo. Nothing on a service error.
    ''' </summary>
    Public Function UpdateDisplayPropertyInfo(ByVal displayPropID As Integer, ByVal PropertyID As Integer, ByVal isDesignProp As Boolean, ByVal Prefix As String, ByVal Suffix As String, ByVal ShowUnit As Boolean, ByVal PropIndex As Integer) As Object

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.UpdateDisplayPropertyInfo(displayPropID, PropertyID, isDesignProp, Prefix, Suffix, ShowUnit, PropIndex)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.UpdateDisplayPropertyInfo(displayPropID, PropertyID, isDesignProp, Prefix, Suffix, ShowUnit, PropIndex)
        End If
    End Function

    ''' <summary>
    ''' Deletes one format entry by display property ID and index. Return Nothing gives False on a
    ''' service error.
    ''' </summary>
    Public Function DeleteDisplayPropertyInfo(ByVal DisplayPropID As Integer, ByVal PropertyIndex As Integer) As Boolean

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.DeleteDisplayPropertyInfo(DisplayPropID, PropertyIndex)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.DeleteDisplayPropertyInfo(DisplayPropID, PropertyIndex)
        End If

    End Function

    ''' <summary>
    ''' Return Nothing gives False, so a service error looks the same as "no such entry".
    ''' </summary>
    Public Function DisplayPropertyInfoExist(ByVal DisplayPropID As Integer, ByVal PropertyIndex As Integer) As Boolean

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.DisplayPropertyInfoExist(DisplayPropID, PropertyIndex)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.DisplayPropertyInfoExist(DisplayPropID, PropertyIndex)
        End If

    End Function

    ''' <summary>
    ''' Format entries of a display property. Nothing on a service error.
    ''' </summary>
    Public Function GetDisplayPropertyInfo(ByVal displayPropID As Integer) As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetDisplayPropertyInfo(displayPropID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetDisplayPropertyInfo(displayPropID)
        End If

    End Function
    ''' <summary>
    ''' Document descriptions. Nothing on a service error.
    ''' </summary>
    Public Function GetDocumentDescriptions() As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetDocumentDescriptions()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetDocumentDescriptions()
        End If

    End Function
    ''' <summary>
    ''' Documents by category and file name. The service operation carries the _ComponentData
    ''' suffix.
    ''' </summary>
    Public Function GetDocuments(ByVal DocCategory As String, ByVal FileName As String) As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetDocuments_ComponentData(DocCategory, FileName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetDocuments(DocCategory, FileName)
        End If

    End Function
    ''' <summary>
    ''' All component type groups. Nothing on a service error.
    ''' </summary>
    Public Function GetComponentTypeGroup() As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetComponentTypeGroup()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetComponentTypeGroup()
        End If
    End Function
    ''' <summary>
    ''' Local mode filters by application, accessory flag and subsystem flag. In service mode the
    ''' parameterless operation is called, so the filters have no effect there.
    ''' </summary>
    Public Function GetComponentTypeGroup(ByVal ApplicationId As Integer, ByVal IsAccessory As Boolean, ByVal IsSubSystem As Boolean) As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetComponentTypeGroup()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetComponentTypeGroup(ApplicationId, IsAccessory, IsSubSystem)
        End If
    End Function
    ''' <summary>
    ''' Group name of a component type. Nothing on a service error.
    ''' </summary>
    Public Function GetComponentTypeGroupName(ByVal CompType As String) As String

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetComponentTypeGroupName(CompType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetComponentTypeGroupName(CompType)
        End If

    End Function
    ''' <summary>
    ''' Group internal name of a component type. Nothing on a service error.
    ''' </summary>
    Public Function GetComponentTypeGroupInternalName(ByVal CompType As String) As String

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetComponentTypeGroupInternalName(CompType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetComponentTypeGroupInternalName(CompType)
        End If

    End Function

    ''' <summary>
    ''' Component types of a group, by the group's internal name.
    ''' </summary>
    Public Function GetComponentTypeFromComponentGroup(ByVal ComponentGroupInternalName As String) As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetComponentTypeFromComponentGroup(ComponentGroupInternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetComponentTypeFromComponentGroup(ComponentGroupInternalName)
        End If
    End Function
    ''' <summary>
    ''' Local mode narrows the list to one application through GetCompTypeFromCompGroupAndAppID. The
    ''' service call is the same as in the one-argument overload.
    ''' </summary>
    Public Function GetComponentTypeFromComponentGroup(ByVal ComponentGroupInternalName As String, ByVal ApplicationID As Integer) As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetComponentTypeFromComponentGroup(ComponentGroupInternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetCompTypeFromCompGroupAndAppID(ComponentGroupInternalName, ApplicationID)
        End If
    End Function

    ''' <summary>
    ''' Pump mount values. Nothing on a service error.
    ''' </summary>
    Public Function GetPumpMount() As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetPumpMount()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetPumpMount()
        End If

    End Function
    ''' <summary>
    ''' Motor frame sizes. Nothing on a service error.
    ''' </summary>
    Public Function GetMotorFrameSize() As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetMotorFrameSize()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetMotorFrameSize()
        End If


    End Function
    ''' <summary>
    ''' Adaptors matching FTFLength, frame size and pump mount for one application. A table that is
    ''' not Nothing is passed to ChangeTableValuesToCurrentUnit with oUnit.
    ''' </summary>
    Public Function SelectPumpMotorAdaptor(ByVal FTFLength As Double, ByVal Framesize As String, ByVal pumpmount As String, ByVal appid As Integer, ByVal oUnit As HyDrawCAD2022_Utility.Settings.EnumUnitType) As DataTable
        Dim oTable As DataTable = Nothing
        If UseWCFService() = True Then

            Try
                oTable = returnClientHyDraw32BitDataService.SelectPumpMotorAdaptor(FTFLength, Framesize, pumpmount, appid)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            oTable = oDataComponent.SelectPumpMotorAdaptor(FTFLength, Framesize, pumpmount, appid)
        End If
        If oTable IsNot Nothing Then
            ChangeTableValuesToCurrentUnit(oTable, oUnit)
        End If
        Return oTable

    End Function
    ''' <summary>
    ''' Search overload. Locally the manager receives the manufacturers, the model code or part
    ''' number, both search arrays and the flags. In service mode only FTFLength, frame size, pump
    ''' mount and application are sent, exactly as in the short overload. The result is converted to
    ''' oUnit when not Nothing.
    ''' </summary>
    Public Function SelectPumpMotorAdaptor(ByVal manufacturers As String(), ByVal modelCodeorpartnumber As String, ByVal FTFLength As Double, ByVal Framesize As String, ByVal pumpmount As String, ByVal SearchCriteria As String(), ByVal SearchCondition As String(), ByVal IsModelCodeSearch As Boolean, ByVal appid As Integer, ByVal oUnit As HyDrawCAD2022_Utility.Settings.EnumUnitType, ByVal isItalian As Boolean) As DataTable
        Dim oTable As DataTable = Nothing

        If UseWCFService() = True Then

            Try
                oTable = returnClientHyDraw32BitDataService.SelectPumpMotorAdaptor(FTFLength, Framesize, pumpmount, appid)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            oTable = oDataComponent.SelectPumpMotorAdaptor(manufacturers, modelCodeorpartnumber, FTFLength, Framesize, pumpmount, SearchCriteria, SearchCondition, IsModelCodeSearch, appid, isItalian)
        End If
        If oTable IsNot Nothing Then
            ChangeTableValuesToCurrentUnit(oTable, oUnit)
        End If
        Return oTable

    End Function
    ''' <summary>
    ''' Symbols linked to a part number. Nothing on a service error.
    ''' </summary>
    Public Function GetSymbolNamesFromPartNumber(ByVal PartNumber As String) As DataTable

        If UseWCFService() = True Then

            Try

                Return returnClientHyDraw32BitDataService.GetSymbolNamesFromPartNumber(PartNumber)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetSymbolNamesFromPartNumber(PartNumber)
        End If
    End Function
    ''' <summary>
    ''' Models for a part number, with search criteria. In service mode the arrays need at least 15
    ''' and 3 entries. The resulting table is passed to ChangeTableValuesToCurrentUnit with
    ''' UnitType.
    ''' </summary>
    Public Function GetModelsLinkedByPartNumber(ByVal ComponentTypeId As Integer, ByVal manufacturer As String, ByVal PartNumber As String, ByVal SearchCriteria As String(), ByVal ApplicationID As Integer, ByVal UnitType As EnumUnitType, ByVal SearchCondition As String()) As DataTable
        Dim oTable As New DataTable

        If UseWCFService() = True Then

            Try

                Dim oPropInternal As String = SearchCriteria(0)
                Dim oPropID As String = SearchCriteria(1)
                Dim oPropDataCategory As String = SearchCriteria(2)
                Dim oPropName As String = SearchCriteria(3)

                Dim oPropertyOperator As String = SearchCriteria(4)

                Dim SearchValueFrom As String = SearchCriteria(5)
                Dim SearchValueTo As String = SearchCriteria(6)


                Dim oIsDesignProperty As String = SearchCriteria(7)
                Dim oIsNumericProperty As String = SearchCriteria(8)
                Dim Deviation As String = SearchCriteria(9)
                Dim IsComboType As String = SearchCriteria(10)

                Dim rOperator As String = SearchCriteria(11)
                Dim valueFrom As String = SearchCriteria(12)
                Dim valueTo As String = SearchCriteria(13)
                Dim oAdditionalCriteria As String = SearchCriteria(14)

                Dim rMode As String = SearchCondition(0)
                Dim oCSIDsModel As String = SearchCondition(1)
                Dim oCSIDsAcce As String = SearchCondition(2)


                oTable = returnClientHyDraw32BitDataService.GetModelsLinkedByPartNumber(ComponentTypeId, manufacturer, PartNumber, oPropInternal, oPropID, oPropDataCategory, oPropName, oPropertyOperator, SearchValueFrom, SearchValueTo, oIsDesignProperty, oIsNumericProperty, ApplicationID, UnitType, rMode, oCSIDsModel, oCSIDsAcce)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            oTable = oDataComponent.GetModelsLinkedByPartNumber(ComponentTypeId, manufacturer, PartNumber, SearchCriteria, ApplicationID, UnitType, SearchCondition)
        End If
        ChangeTableValuesToCurrentUnit(oTable, UnitType)

        Return oTable

    End Function
    ''' <summary>
    ''' Part-number variant for several manufacturers. Locally the manager's ByPartNumber query
    ''' runs, and the table is passed to ChangeTableValuesToCurrentUnit with UnitType.
    ''' </summary>
    Public Function GetLinkedCompDataByPartNumber(ByVal compTypeId As String, ByVal manufacturer As String(), ByVal PartNumber As String, ByVal symbolName As String, ByVal libraryID As Integer, ByVal SearchCriteria As String(), ByVal SearchCondition As String(), ByVal UnitType As EnumUnitType) As DataTable
        Dim oTable As New DataTable

        If UseWCFService() = True Then

            Try

                Dim oPropInternal As String = SearchCriteria(0)
                Dim oPropID As String = SearchCriteria(1)
                Dim oPropDataCategory As String = SearchCriteria(2)
                Dim oPropName As String = SearchCriteria(3)

                Dim oPropertyOperator As String = SearchCriteria(4)

                Dim SearchValueFrom As String = SearchCriteria(5)
                Dim SearchValueTo As String = SearchCriteria(6)


                Dim oIsDesignProperty As String = SearchCriteria(7)
                Dim oIsNumericProperty As String = SearchCriteria(8)
                Dim Deviation As String = SearchCriteria(9)
                Dim IsComboType As String = SearchCriteria(10)

                Dim rOperator As String = SearchCriteria(11)
                Dim valueFrom As String = SearchCriteria(12)
                Dim valueTo As String = SearchCriteria(13)
                Dim oAdditionalCriteria As String = SearchCriteria(14)

                Dim rMode As String = SearchCondition(0)
                Dim oCSIDsModel As String = SearchCondition(1)
                Dim oCSIDsAcce As String = SearchCondition(2)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            oTable = oDataComponent.GetLinkedCompDataForApplicatoionByPartNumber(compTypeId, manufacturer, PartNumber, symbolName, libraryID, SearchCriteria, SearchCondition, UnitType)
        End If
        ChangeTableValuesToCurrentUnit(oTable, UnitType)

        Return oTable

    End Function
    ''' <summary>
    ''' Single-manufacturer part-number variant. Both back ends receive the unit type, and the table
    ''' is then passed to ChangeTableValuesToCurrentUnit. Array lengths follow the other search
    ''' methods.
    ''' </summary>
    Public Function GetLinkedCompDataByPartNumber(ByVal compTypeId As String, ByVal manufacturer As String, ByVal PartNumber As String, ByVal symbolName As String, ByVal libraryID As Integer, ByVal SearchCriteria As String(), ByVal SearchCondition As String(), ByVal UnitType As EnumUnitType) As DataTable
        Dim oTable As New DataTable

        If UseWCFService() = True Then

            Try

                Dim oPropInternal As String = SearchCriteria(0)
                Dim oPropID As String = SearchCriteria(1)
                Dim oPropDataCategory As String = SearchCriteria(2)
                Dim oPropName As String = SearchCriteria(3)

                Dim oPropertyOperator As String = SearchCriteria(4)

                Dim SearchValueFrom As String = SearchCriteria(5)
                Dim SearchValueTo As String = SearchCriteria(6)


                Dim oIsDesignProperty As String = SearchCriteria(7)
                Dim oIsNumericProperty As String = SearchCriteria(8)
                Dim Deviation As String = SearchCriteria(9)
                Dim IsComboType As String = SearchCriteria(10)

                Dim rOperator As String = SearchCriteria(11)
                Dim valueFrom As String = SearchCriteria(12)
                Dim valueTo As String = SearchCriteria(13)
                Dim oAdditionalCriteria As String = SearchCriteria(14)

                Dim rMode As String = SearchCondition(0)
                Dim oCSIDsModel As String = SearchCondition(1)
                Dim oCSIDsAcce As String = SearchCondition(2)


                oTable = returnClientHyDraw32BitDataService.GetLinkedCompDataByPartNumber(compTypeId, manufacturer, PartNumber, symbolName, libraryID, oPropInternal, oPropID, oPropDataCategory, oPropName, oPropertyOperator, SearchValueFrom, SearchValueTo, oIsDesignProperty, oIsNumericProperty, rMode, oCSIDsModel, oCSIDsAcce, UnitType)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            oTable = oDataComponent.GetLinkedCompDataForApplicatoionByPartNumber(compTypeId, manufacturer, PartNumber, symbolName, libraryID, SearchCriteria, SearchCondition, UnitType)
        End If
        ChangeTableValuesToCurrentUnit(oTable, UnitType)

        Return oTable

    End Function
    ''' <summary>
    ''' Components offered as accessories. Unlike the other search methods, neither branch converts
    ''' the table to UnitType. In service mode the arrays need at least 15 and 3 entries.
    ''' </summary>
    Public Function GetComponentListAsAccessory(ByVal ComponentTypeId As Integer, ByVal manufacturer As String, ByVal modelCode As String, ByVal SearchCriteria As String(), ByVal ApplicationID As Integer, ByVal UnitType As EnumUnitType, ByVal SearchCondition As String()) As DataTable

        If UseWCFService() = True Then

            Try

                Dim oPropInternal As String = SearchCriteria(0)
                Dim oPropID As String = SearchCriteria(1)
                Dim oPropDataCategory As String = SearchCriteria(2)
                Dim oPropName As String = SearchCriteria(3)

                Dim oPropertyOperator As String = SearchCriteria(4)

                Dim SearchValueFrom As String = SearchCriteria(5)
                Dim SearchValueTo As String = SearchCriteria(6)


                Dim oIsDesignProperty As String = SearchCriteria(7)
                Dim oIsNumericProperty As String = SearchCriteria(8)
                Dim Deviation As String = SearchCriteria(9)
                Dim IsComboType As String = SearchCriteria(10)

                Dim rOperator As String = SearchCriteria(11)
                Dim valueFrom As String = SearchCriteria(12)
                Dim valueTo As String = SearchCriteria(13)
                Dim oAdditionalCriteria As String = SearchCriteria(14)

                Dim rMode As String = SearchCondition(0)
                Dim oCSIDsModel As String = SearchCondition(1)
                Dim oCSIDsAcce As String = SearchCondition(2)


                Return returnClientHyDraw32BitDataService.GetComponentListAsAccessory(ComponentTypeId, manufacturer, modelCode, oPropInternal, oPropID, oPropDataCategory, oPropName, oPropertyOperator, SearchValueFrom, SearchValueTo, oIsDesignProperty, oIsNumericProperty, ApplicationID, UnitType, rMode, oCSIDsModel, oCSIDsAcce)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetComponentListAsAccessory(ComponentTypeId, manufacturer, modelCode, SearchCriteria, ApplicationID, UnitType, SearchCondition)

        End If

    End Function
    ''' <summary>
    ''' Local manager only. AsComponent and ByModelCode are passed through unchanged.
    ''' </summary>
    Public Function GetAccessories(ByVal ComponentTypeId As Integer, ByVal manufacturer As String(), ByVal ModelCode As String, ByVal SearchCriteria As String(), ByVal ApplicationID As Integer, ByVal UnitType As EnumUnitType, ByVal SearchCondition As String(), ByVal AsComponent As Boolean, ByVal ByModelCode As Boolean) As DataTable
        Return oDataComponent.GetAccessories(ComponentTypeId, manufacturer, ModelCode, SearchCriteria, ApplicationID, UnitType, SearchCondition, AsComponent, ByModelCode)


    End Function
    ''' <summary>
    ''' Accessories linked to a model that share its component type. Nothing on a service error.
    ''' </summary>
    Public Function GetLinkedAccessoryofSameComponentType(ByVal modelCodeID As Integer) As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetLinkedAccessoryofSameComponentType(modelCodeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetLinkedAccessoryofSameComponentType(modelCodeID)
        End If


    End Function
    ''' <summary>
    ''' Locally this calls the manager's GetLinkedAccessory. In service mode it calls the
    ''' same-component-type operation used by the method above.
    ''' </summary>
    Public Function GetLinkedAccessory(ByVal modelCodeID As Integer) As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetLinkedAccessoryofSameComponentType(modelCodeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetLinkedAccessory(modelCodeID)
        End If


    End Function

    ''' <summary>
    ''' The table of component IDs is sent to the service as a DataTable argument.
    ''' </summary>
    Public Function GetAccesCommonProperties(ByVal CompIDTable As DataTable) As DataTable

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetAccesCommonProperties(CompIDTable)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetAccesCommonProperties(CompIDTable)
        End If

    End Function
    ''' <summary>
    ''' Local manager only: common accessory properties by component type name.
    ''' </summary>
    Public Function GetAccesCommonProperties(ByVal ComponentType As String) As DataTable
        Return oDataComponent.GetAccesCommonProperties(ComponentType)
    End Function
    ''' <summary>
    ''' Local manager only: common properties of all accessories.
    ''' </summary>
    Public Function GetAllAccesCommonProperties() As DataTable

        Return oDataComponent.GetAllAccesCommonProperties

    End Function
    ''' <summary>
    ''' Changes a column's definition size in a database table. False on a service error.
    ''' </summary>
    Public Function UpdateTableSize(ByVal TableName As String, ByVal ColumnName As String, ByVal datatype As String, ByVal Size As Double) As Boolean

        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.UpdateTableSize(TableName, ColumnName, datatype, Size)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try

        Else
            Return oDataComponent.UpdateTableSize(TableName, ColumnName, datatype, Size)
        End If

    End Function
    ''' <summary>
    ''' Local manager only. Empty strings for either filter are passed to the manager as they are.
    ''' </summary>
    Public Function GetCavities(Optional ByVal Definedby As String = "", Optional ByVal Name As String = "") As DataTable

        Return oDataComponent.GetCavities(Definedby, Name)

    End Function
    Public Function GetCavitiesDefinedBy() As DataTable

        Return oDataComponent.GetCavitiesDefinedBy

    End Function

    ''' <summary>
    ''' Local manager only. The unit type is passed along and no conversion happens here.
    ''' </summary>
    Public Function SelectOrificeData(ByVal ApplicationID As Integer, ByVal oCompID As Integer, ByVal UnitType As EnumUnitType) As DataTable

        Return oDataComponent.SelectOrificeData(ApplicationID, oCompID, UnitType)

    End Function

    ''' <summary>
    ''' Local manager only: group internal name looked up from a group name.
    ''' </summary>
    Public Function GetComponentGroupInternalName(ByVal CompGroupName As String) As String

        Return oDataComponent.GetComponentTypeGroupFromCompGroupInternalName(CompGroupName)

    End Function

    ''' <summary>
    ''' This method and the wrappers that follow call the local manager without checking
    ''' UseWCFService(), so they need an instance built in local mode.
    ''' </summary>
    Public Function GetComponentTypeWithPartialName(ByVal ApplicationId As Integer, ByVal IsSubSystem As Boolean, ByVal PartialCompType As String) As DataTable
        Return oDataComponent.GetComponentTypeWithPartialName(ApplicationId, IsSubSystem, PartialCompType)
    End Function

    Public Function GetComponentTypeWithPartialName(ByVal IsSubSystem As Boolean, ByVal PartialCompType As String) As DataTable
        Return oDataComponent.GetComponentTypeWithPartialName(IsSubSystem, PartialCompType)
    End Function
    Public Function GetIdByComponentTypeGroupInternalName(ByVal CompType As String) As String
        Return oDataComponent.GetIdByComponentTypeGroupInternalName(CompType)
    End Function
    Public Function GetCompTypeIdByCompTypeGroupId(ByVal CompGrpId As Integer) As DataTable
        Return oDataComponent.GetCompTypeIdByCompTypeGroupId(CompGrpId)
    End Function
    Public Function GetModelDataLinkedToSymbol(ByVal symbolName As String, ByVal LibraryID As Integer) As DataTable

        Return oDataComponent.GetModelDataLinkedToSymbol(symbolName, LibraryID)
    End Function
    ''' <summary>
    ''' IsmultFamily is passed ByRef, so the manager's answer reaches the caller's variable.
    ''' </summary>
    Public Function GetModelDataLinkedToSymbolMultModelFamily(ByVal symbolName As String, ByVal LibraryID As Integer, ByRef IsmultFamily As Boolean) As DataTable

        Return oDataComponent.GetModelDataLinkedToSymbolMultModelFamily(symbolName, LibraryID, IsmultFamily)
    End Function
    Public Function UpdatetoCAD2018(Optional ByVal oPath As String = "") As Boolean
        Return oDataComponent.UpdatetoCAD2018(oPath)
    End Function
    Public Function UpdatetoCAD2020(Optional ByVal oPath As String = "") As Boolean
        Return oDataComponent.UpdatetoCAD2019(oPath)
    End Function
    ''' <summary>
    ''' Medium code for a component group, returned as Object from the local manager.
    ''' </summary>
    Public Function GetMediumCode(ByVal componentGroup As String) As Object

        Return oDataComponent.GetMediumCode(componentGroup)

    End Function
    Public Function GetComponentCodeFromComponentType(ByVal componentType As String) As Object

        Return oDataComponent.GetComponentCodeFromComponentType(componentType)

    End Function
    ''' <summary>
    ''' Unit categories for a set of property internal names, as a table. GetUnitNCategoryDetails
    ''' feeds it a table's column names.
    ''' </summary>
    Public Function GetPropertyUnitCategoryIDFromInternalName(ByVal InternalName() As String) As DataTable

        Return oDataComponent.GetPropertyUnitCategoryIDFromInternalName(InternalName)

    End Function
    ''' <summary>
    ''' Insert-symbol properties by component ID, from the local manager and converted with
    ''' ChangePropValueToCurrentUnit.
    ''' </summary>
    Public Function GetPropertiesInsertSymbolByID(ByVal ComonentID As Integer, ByVal ApplicationID As Integer, ByVal UnitType As EnumUnitType, Optional modelcode As String = "") As Properties
        Dim oProp As Properties = oDataComponent.GetPropertiesInsertSymbolByID(ComonentID, ApplicationID, UnitType, modelcode)
        Return ChangePropValueToCurrentUnit(oProp, UnitType)
    End Function

    ''' <summary>
    ''' Design properties by component type and application IDs, from the local manager and
    ''' converted to UnitType.
    ''' </summary>
    Public Function GetComponentDesignPropertiesInsertSymbolByID(ByVal componentTypeID As Integer, ByVal applicationTypeID As Integer, ByVal UnitType As EnumUnitType) As Properties
        Dim oProp As New Properties
        oProp = oDataComponent.GetComponentDesignPropertiesInsertSymbolByID(componentTypeID, applicationTypeID, UnitType)
        Return ChangePropValueToCurrentUnit(oProp, UnitType)
    End Function
    ''' <summary>
    ''' Collects unit information for the columns of a table. Each column name is treated as a
    ''' property internal name; the names' unit categories are looked up, then the unit details for
    ''' those categories. The ByRef parameters share their names with the class fields and hide
    ''' them, so results go to the caller's variables and the fields are left untouched.
    ''' </summary>
    Public Sub GetUnitNCategoryDetails(ByVal oTempTable As DataTable, ByRef oUnitCategory As DataTable, ByRef oUnitsDetails As DataTable)
        ' A table with no rows leaves both outputs as they were, even if it has columns.
        If oTempTable.Rows.Count = 0 Then Exit Sub
        ' The array is declared with upper bound Count - 1, so zero columns gives an empty array,
        ' which the Length check below catches.
        Dim PropNames(oTempTable.Columns.Count - 1) As String
        For iColCnt As Integer = 0 To oTempTable.Columns.Count - 1
            ' For example, columns "ModelCode" and "Pressure" give the names {"ModelCode",
            ' "Pressure"}.
            Dim oColName As String = oTempTable.Columns(iColCnt).ColumnName
            PropNames(iColCnt) = oColName
        Next
        If PropNames.Length = 0 Then Exit Sub
        oUnitCategory = GetPropertyUnitCategoryIDFromInternalName(PropNames)
        ' Created only if no earlier call has set it. GetCompCustProperty and
        ' ChangePropValueToDataBaseUnit refresh it on each of their calls.
        If oHyDrawData Is Nothing Then
            oHyDrawData = GetHyDrawGentData()
        End If
        oUnitsDetails = oHyDrawData.GetUnitDetailsForProperties(oUnitCategory)
    End Sub
    ''' <summary>
    ''' Overload by IDs. It makes the same manager call and conversion as
    ''' GetComponentDesignPropertiesInsertSymbolByID.
    ''' </summary>
    Public Function GetComponentDesignPropertiesInsertSymbol(ByVal componentTypeID As Integer, ByVal applicationTypeID As Integer, ByVal UnitType As EnumUnitType) As Properties
        Dim oProp As New Properties
        oProp = oDataComponent.GetComponentDesignPropertiesInsertSymbolByID(componentTypeID, applicationTypeID, UnitType)
        Return ChangePropValueToCurrentUnit(oProp, UnitType)
    End Function

    ''' <summary>
    ''' Takes the type by name and the application by ID, and converts the result to UnitType.
    ''' </summary>
    Public Function GetComponentDesignPropertiesByID(ByVal ComponentType As String, ByVal applicationTypeID As Integer, ByVal UnitType As EnumUnitType) As Properties
        Dim oProp As New Properties
        oProp = oDataComponent.GetComponentDesignProperties(ComponentType, applicationTypeID, UnitType)
        Return ChangePropValueToCurrentUnit(oProp, UnitType)
    End Function

    ''' <summary>
    ''' Local manager only. GetPropertyDisplayname by property ID relies on it even in service mode.
    ''' </summary>
    Public Function GetPropertyUnitCategoryID(ByVal PropertyID As Integer) As Integer
        Return oDataComponent.GetPropertyUnitCategoryID(PropertyID)
    End Function
    ''' <summary>
    ''' Local-only version that takes several type names at once.
    ''' </summary>
    Public Function GetCompTypeIDFromCompType(ByVal CompType() As String, ByVal ApplicationID As Integer) As Integer
        Return oDataComponent.GetCompTypeIDFromCompType(CompType, ApplicationID)
    End Function
    Public Function GetDisplayPropertyInfoWithPropDetails(ByVal displayPropID As DataTable) As DataTable
        Return oDataComponent.GetDisplayPropertyInfoWithPropDetails(displayPropID)
    End Function

    Public Function GetDisplayPropertyIDByInternalName(ByVal InternalName As String) As Integer
        Return oDataComponent.GetDisplayPropertyIDByInternalName(InternalName)
    End Function

    ''' <summary>
    ''' Local-only overload keyed by type name and application ID.
    ''' </summary>
    Public Function GetComponentDisplayProperties(ByVal ComponentType As String, ByVal ApplicationId As Integer) As DataTable
        Return oDataComponent.GetComponentDisplayProperties(ComponentType, ApplicationId)
    End Function
    ''' <summary>
    ''' Local-only overload with the application as an ID, converted with
    ''' ChangePropValueToCurrentUnit.
    ''' </summary>
    Public Function GetPropertiesInsertSymbol(ByVal componentType As String, ByVal ApplicationId As Integer, ByVal unitType As EnumUnitType, Optional modelcode As String = "") As Properties
        Dim oProp As Properties = oDataComponent.GetPropertiesInsertSymbol(componentType, ApplicationId, unitType, modelcode)
        Return ChangePropValueToCurrentUnit(oProp, unitType)
    End Function
    ''' <summary>
    ''' Local-only overload with the application as an ID, converted to unitType.
    ''' </summary>
    Public Function GetComponentDesignPropertiesInsertSymbol(ByVal componentType As String, ByVal ApplicationID As Integer, ByVal unitType As EnumUnitType) As Properties
        Dim oProp As Properties = oDataComponent.GetComponentDesignPropertiesInsertSymbol(componentType, ApplicationID, unitType)
        Return ChangePropValueToCurrentUnit(oProp, unitType)
    End Function

    Public Function GetPropertyDetailsByID(ByVal PropertyID As Integer) As DataTable
        Return oDataComponent.GetPropertyDetailsByID(PropertyID)
    End Function

    ''' <summary>
    ''' Formats a name with a unit suffix, with no database call. ("Length", 0) returns "Length".
    ''' ("Length", 4) gives "Length {mm}" when category 4's primary unit for UnitType displays as
    ''' "mm", and "Length {}" when that label cannot be resolved.
    ''' </summary>
    Public Function GetPropertyDisplayname(ByVal DisplayName As String, ByVal UnitCatID As Integer, ByVal UnitType As EnumUnitType) As String

        If UnitCatID = 0 Then
            Return DisplayName
        Else
            Dim oUnits As String = GetPropertyUnitsByCategoryID(UnitCatID, UnitType)
            Return DisplayName & " {" & oUnits & "}"
        End If

    End Function

    ''' <summary>
    ''' Local manager only: design properties filtered by internal name.
    ''' </summary>
    Public Function GetDesignProperties(ByVal InternalName As String) As DataTable

        Return oDataComponent.GetDesignProperties(InternalName)

    End Function

    ''' <summary>
    ''' Local manager only: every row of the named table.
    ''' </summary>
    Public Function GetTableData(ByVal TableName As String) As DataTable
        Return oDataComponent.GetTableData(TableName)
    End Function

    ''' <summary>
    ''' Local manager only: rows of a master table for one model family.
    ''' </summary>
    Public Function GetMasterTableByModelFamily(ByVal ModelFamily As String, ByVal TableName As String) As DataTable
        Return oDataComponent.GetMasterTableByModelFamily(ModelFamily, TableName)
    End Function

    ''' <summary>
    ''' Local manager only: rows of a master table for one component type.
    ''' </summary>
    Public Function GetMasterTableByComponentType(ByVal CompType As String, ByVal TableName As String) As DataTable
        Return oDataComponent.GetMasterTableByComponentType(CompType, TableName)
    End Function

    Public Function GetComponentTypeNames(ByVal ComponentTypeID As DataTable) As DataTable
        Return oDataComponent.GetComponentTypeNames(ComponentTypeID)
    End Function
    Public Function GetSymbolsLinkedToModelCodeAndCompType(ByVal ModelCode As String, ByVal ComponentTypeID As String, ByVal LibraryID As Integer) As DataTable

        Return oDataComponent.GetSymbolsLinkedToModelCodeAndCompType(ModelCode, CInt(ComponentTypeID), LibraryID)

    End Function

    Public Function GetSymbolsLinkedToBaseModelManufacturerNCompTypeID(ByVal Manfacturer As String, ByVal CompTypeID As Integer(), ByVal baseModel As String) As DataTable

        Return oDataComponent.GetSymbolsLinkedToBaseModelManufacturerNCompTypeID(Manfacturer, CompTypeID, baseModel)

    End Function


    'This getComponentData function with extra paramerter of ModelFamily and PartNumber is made for checkmodelcode in Vessel
    Public Function GetComponentData(ByVal ApplicationID As Integer, ByVal compTypeId As String, ByVal manufacturer As String, ByVal modelCode As String, ByVal UnitType As EnumUnitType, ByVal ModelFamily As String, ByVal PartNumber As String) As DataTable

        ' In service mode ModelFamily and PartNumber are not sent, so the call matches the
        ' five-argument overload. Locally ModelFamily comes before UnitType in the manager's
        ' argument list, with PartNumber last.
        If UseWCFService() = True Then

            Try
                Return returnClientHyDraw32BitDataService.GetComponentData(ApplicationID, compTypeId, manufacturer, modelCode, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetComponentData(ApplicationID, compTypeId, manufacturer, modelCode, ModelFamily, UnitType, True, PartNumber)
        End If
    End Function

    ''' <summary>
    ''' CInt(applicationType) requires the application as a numeric ID string. Local manager only,
    ''' with the result converted to UnitType.
    ''' </summary>
    Public Function GetPropertiesInsertSymbolByPartNumber(ByVal componentType As String, ByVal applicationType As String, ByVal UnitType As EnumUnitType, ByVal PartNumber As String) As Properties
        Dim oProp As Properties = oDataComponent.GetPropertiesInsertSymbolByPartNumber(componentType, CInt(applicationType), UnitType, PartNumber)
        Return ChangePropValueToCurrentUnit(oProp, UnitType)

    End Function

    ''' <summary>
    ''' This lookup and the ones that follow are local-manager-only wrappers that return the
    ''' manager's tables unchanged.
    ''' </summary>
    Public Function GetPropertiesDisplayNameAndInternalName() As DataTable
        Return oDataComponent.GetPropertiesDisplayNameAndInternalName()
    End Function
    Public Function GetPropertyTypeAndInternalName() As DataTable
        Return oDataComponent.GetPropertyTypeAndInternalName()
    End Function

    Public Function GetPropertyUnitTypeAndDisplayName() As DataTable
        Return oDataComponent.GetPropertyUnitTypeAndDisplayName()
    End Function


    Public Function GetDisplayPropertyWithUnitCategory() As DataTable
        Return oDataComponent.GetDisplayPropertyWithUnitCategory()
    End Function
    ''' <summary>
    ''' The three names are passed to the local manager as given.
    ''' </summary>
    Public Function GetUnitCategorywithInternalNameForDisplayFormat(ByVal prop1 As String, ByVal prop2 As String, ByVal prop3 As String) As DataTable
        Return oDataComponent.GetUnitCategorywithInternalNameForDisplayFormat(prop1, prop2, prop3)
    End Function

End Class
