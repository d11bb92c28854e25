Imports HyDrawCAD2022_Utility
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.PlottingServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports System.Globalization
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawSystem
Imports HyDrawSystem.Utilities
Imports VestLocalization
Imports HyDrawCAD_DataInterface.HyDraw64BitDataService
Imports HyDrawCAD_DataInterface.HyDraw32BitDataService
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Colors

''' <summary>
''' Catalog access for subsystems, with two back ends. Each public member checks UseWCFService and
''' either calls the 32-bit service client, obtained through returnClientHyDraw32BitDataService, or
''' calls the in-process SubSystemsData object. The constructor sets up only the back end that
''' UseWCFService selects at construction time. Several read methods also convert numeric property
''' values from the database unit to the primary unit of the requested unit type, and AddSubSystem
''' converts them back before storing.
''' </summary>
Public Class Subsystems
    Implements IDisposable

    ''' <summary>
    ''' Caption for the connection-error boxes, loaded once in the constructor from the
    ''' "HyDrawSubSystems" resource. Generic error boxes elsewhere in the class do not pass it.
    ''' </summary>
    Dim msgCaption As String
    ''' <summary>
    ''' In-process back end. It is created only when UseWCFService is False at construction, so it
    ''' stays Nothing in service mode. Dispose disposes it and clears it.
    ''' </summary>
    Dim oSubsystemsData As HyDrawDataManagerForApp.SubSystemsData
    ''' <summary>
    ''' Shared service client for every call in service mode. returnClientHyDraw32BitDataService
    ''' replaces it with a freshly configured client whenever it is not in a usable state.
    ''' </summary>
    Private clientHyDraw32BitDataService As HyDraw32BitDataService.HyDrawCAD80032BitDataServiceClient


    ''' <summary>
    ''' Set only when Dispose runs with disposing True. A call with disposing False never sets it.
    ''' </summary>
    Dim disposed As Boolean = False

    ''' <summary>
    ''' Source of every localized string in this class: captions, error prefixes, Yes/No labels and
    ''' field names used in validation messages.
    ''' </summary>
    Dim oResManager As New ResManager


    ''' <summary>
    ''' Connects to the selected back end once, so that later calls can reuse the open connection. A
    ''' CUtility instance is used only to read the subsystem data path and the general data path,
    ''' and is then released.
    ''' </summary>
    Public Sub New()
        msgCaption = oResManager.GetString("HyDrawSubSystems")
        Dim otempUtility As New HyDrawCAD2022_Utility.CUtility
        If UseWCFService() Then
            clientHyDraw32BitDataService = HyDrawDataServiceClientConfigurator.GetConfiguredClient32BitService
            Try
                ' The channel is opened before OpenConnection_SubSystemsData because that call
                ' tells the service which subsystem data and data folder to serve. Every other
                ' service operation in this class relies on that session being set up first.
                clientHyDraw32BitDataService.Open()
                clientHyDraw32BitDataService.OpenConnection_SubSystemsData(otempUtility.SubSystemDataPath, otempUtility.DataPath.ToString)
            Catch ex As Exception
                If clientHyDraw32BitDataService IsNot Nothing Then
                    clientHyDraw32BitDataService.Abort()
                    clientHyDraw32BitDataService = Nothing
                End If
                ' Matching on the type name keeps these two failures apart without catching their
                ' types directly. The constructor never rethrows, so the object is still created
                ' when the service is unreachable, and the next call goes through
                ' returnClientHyDraw32BitDataService, which tries to connect again.
                If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then
                    MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, msgCaption)
                Else
                    MsgBox(oResManager.GetString("Error") & ex.Message)
                End If
            End Try
        Else
            ' The local back end receives the same two paths as the service, plus the CUtility
            ' instance and the value 0, passed as is.
            oSubsystemsData = New HyDrawDataManagerForApp.SubSystemsData(otempUtility.SubSystemDataPath, otempUtility.DataPath.ToString, otempUtility, 0)
        End If
        otempUtility = Nothing

    End Sub
    ''' <summary>
    ''' Standard dispose pattern. The service session and channel are released only when disposing
    ''' is True and this is the first such call, while the local data object is released on every
    ''' call that still holds one.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                ' Dispose of managed resources.
                If UseWCFService() Then
                    If clientHyDraw32BitDataService IsNot Nothing Then
                        Try
                            Try
                                ' The service-side subsystem session is closed while the channel
                                ' is still open, because it cannot be reached after Close. A
                                ' failure here only shows a message, and the Finally block still
                                ' closes the channel.
                                clientHyDraw32BitDataService.CloseConnection_SubSystemsData()
                            Catch ex As Exception
                                MsgBox("Error Dispose SubSystem")
                            End Try
                            
                        Finally
                            ' Close is attempted only from Created or Opened. In WCF, Close on a
                            ' Faulted channel throws, so a client in any other state is aborted
                            ' before the field is cleared below.
                            If clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created Or clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened Then
                                clientHyDraw32BitDataService.Close()
                            Else
                                clientHyDraw32BitDataService.Abort()
                            End If
                        End Try

                    End If
                End If
                ' The field is cleared even when UseWCFService is now False, so
                ' returnClientHyDraw32BitDataService would build a new client if it were called
                ' after Dispose.
                clientHyDraw32BitDataService = Nothing
                Me.disposed = True
            End If
        End If
        'Dispose the managed objects
        If oSubsystemsData IsNot Nothing Then
            oSubsystemsData.Dispose()
            oSubsystemsData = Nothing
        End If
    End Sub
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        ' SuppressFinalize tells the runtime not to finalize this instance, because Dispose(True)
        ' has already released what it holds.
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Returns a client that is ready for calls, reusing the current one when possible. An Opened
    ''' client is returned at once. A Created client is opened and its subsystem session is set up.
    ''' Faulted clients are aborted and Closed clients are dropped, and in both cases control falls
    ''' through to build a replacement. Any other state (Opening, Closing), a missing client, or an
    ''' exception while reopening also falls through to the rebuild below.
    ''' </summary>
    Public Function returnClientHyDraw32BitDataService() As HyDraw32BitDataService.HyDrawCAD80032BitDataServiceClient
        Try
            If clientHyDraw32BitDataService IsNot Nothing Then
                If clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened Then
                    Return clientHyDraw32BitDataService
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created Then
                    ' A Created client has never been opened, so it needs both the channel Open
                    ' and the OpenConnection_SubSystemsData session call, in the same order as the
                    ' constructor, before it can serve requests.
                    clientHyDraw32BitDataService.Open()
                    Dim otempUtility As New HyDrawCAD2022_Utility.CUtility
                    clientHyDraw32BitDataService.OpenConnection_SubSystemsData(otempUtility.SubSystemDataPath, otempUtility.DataPath.ToString)
                    otempUtility = Nothing
                    Return clientHyDraw32BitDataService
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Faulted Then
                    ' Abort is the only way to release a faulted WCF channel without throwing.
                    ' Execution continues past the If block, so a new client is built below.
                    clientHyDraw32BitDataService.Abort()
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Closed Then
                    clientHyDraw32BitDataService = Nothing
                End If
            End If

        Catch ex As Exception
            ' An exception while checking or reopening the existing client is shown, the client
            ' is aborted, and the method goes on to build a new client.
            MsgBox(oResManager.GetString("Error") & ex.Message)
            If clientHyDraw32BitDataService IsNot Nothing Then clientHyDraw32BitDataService.Abort()
        End Try
        ' Reached only when the existing client could not be returned. The old reference is
        ' dropped and a newly configured client replaces it in the field, so later calls reuse it.
        clientHyDraw32BitDataService = Nothing
        clientHyDraw32BitDataService = HyDrawDataServiceClientConfigurator.GetConfiguredClient32BitService
        Try
            ' The same Open then OpenConnection_SubSystemsData sequence as the constructor, with
            ' the same two-way split of error messages by exception type name.
            clientHyDraw32BitDataService.Open()
            Dim otempUtility As New HyDrawCAD2022_Utility.CUtility
            clientHyDraw32BitDataService.OpenConnection_SubSystemsData(otempUtility.SubSystemDataPath, otempUtility.DataPath.ToString)
            otempUtility = Nothing
        Catch ex As Exception
            If clientHyDraw32BitDataService IsNot Nothing Then clientHyDraw32BitDataService.Abort()
            If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then
                MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, msgCaption)
            Else
                MsgBox(oResManager.GetString("Error") & ex.Message)
            End If
        End Try
        ' The new client is returned whatever the outcome of Open. If Open failed, the caller's
        ' next service call throws, and the caller's own Catch block shows the error and returns
        ' its default value. The following call tries to reconnect again.
        Return clientHyDraw32BitDataService

    End Function
    ''' <summary>
    '''this function is used to get CategoryID based on category Name
    ''' </summary>
    ''' <param name="CategoryName"></param>
    ''' <returns>integer</returns>
    ''' <remarks></remarks>
    Public Function GetCategoryID(ByVal CategoryName As String) As Integer
        ' Pattern shared by the wrappers below. In service mode, any exception is shown in a
        ' message box and a default value is returned: here, Return Nothing yields 0 for Integer.
        ' In local mode, exceptions from SubSystemsData are not caught and reach the caller.
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetCategoryID(CategoryName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.GetCategoryID(CategoryName)
        End If
    End Function
    ''' <summary>
    ''' Resolves the model code to a subsystem ID and then the ID to a drawing name.
    ''' </summary>
    Public Function GetDrawingName(ByVal ModelCode As String) As String
        If UseWCFService() Then
            Try
                ' Two separate service round trips, each going through
                ' returnClientHyDraw32BitDataService. If the first one fails, the drawing-name
                ' call is skipped and an empty string is returned.
                Dim SubsystemID As Integer = returnClientHyDraw32BitDataService.GetSubsystemID(ModelCode)
                Return returnClientHyDraw32BitDataService.GetDrawingName_SubSystemID(SubsystemID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            ' The local lookup result is converted with CInt before being used as the ID for
            ' GetDrawingName.
            Dim SubsystemID As Integer = CInt(oSubsystemsData.GetSubsystemID(ModelCode))
            Return oSubsystemsData.GetDrawingName(SubsystemID)
        End If
    End Function
    ''' <summary>
    ''' this function is used to get all the mater categories.
    ''' </summary>
    ''' <returns>datatable</returns>
    ''' <remarks></remarks>
    Public Function GetCategory() As DataTable
        ' Returns Nothing on a service error, so callers must check before reading rows.
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetCategory()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.GetCategory()
        End If
    End Function
    ''' <summary>
    ''' this function is to extract all components based on category/manufacture/modelcode/application.
    ''' </summary>
    ''' <param name="CategoryName"></param>
    ''' <param name="manufacturer"></param>
    ''' <param name="modelCode"></param>
    ''' <param name="ApplicationID"></param>
    ''' <param name="UnitType"></param>
    ''' <returns>datatable</returns>
    ''' <remarks></remarks>
    Public Function SearchSubSystems(ByVal CategoryName As String, ByVal manufacturer As String, ByVal modelCode As String, ByVal ApplicationID As Integer, ByVal UnitType As EnumUnitType, _
                               ByVal param1 As String, ByVal param1value1 As String, ByVal param1value2 As String, ByVal param2 As String, ByVal param2value1 As String, ByVal param2value2 As String, _
                               ByVal param3 As String, ByVal param3value1 As String, ByVal param3value2 As String) As DataTable
        ' Runs the catalog search on the active back end and then rewrites every numeric column
        ' for display. Each such column is renamed to "name {unit}", and each parseable cell is
        ' converted from the database unit to the primary unit of UnitType. All filter arguments
        ' are passed through unchanged, and this method does no filtering of its own.
        Dim SearchDataTable As DataTable
        If UseWCFService() Then
            Try
                ' A service error returns Nothing right away, before any unit handling.
                SearchDataTable = returnClientHyDraw32BitDataService.SearchSubSystemsForCAD(CategoryName, manufacturer, modelCode, ApplicationID, UnitType, _
                                                                    param1, param1value1, param1value2, param2, param2value1, param2value2, param3, param3value1, param3value2)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            SearchDataTable = oSubsystemsData.SearchSubSystemsForCAD(CategoryName, manufacturer, modelCode, ApplicationID, UnitType, _
                                                                    param1, param1value1, param1value2, param2, param2value1, param2value2, param3, param3value1, param3value2)

        End If
        'changes for changing the unit for DB unit to the AutoCAD unit

        Dim objdocs As Document = Application.DocumentManager.MdiActiveDocument
        ' The unit definitions come from the active document through HyDrawUnits, so this method
        ' needs an open drawing.
        Dim objUOM As New HyDrawCAD2022_Utility.HyDrawUnits(objdocs, False)
        Dim objCategory As HyDrawCAD2022_Utility.HyDrawUnits.Units = objUOM.Categories
        ' Converter for the stored values. It is disposed in the Finally block, including when the
        ' loop fails.
        Dim ohyDrawData As New HyDrawGenData


        Dim StoredUnit As String
        Dim StoredUnitId, UnitCategory As Integer
        Dim sUnitName As String
        Dim cValue As Double
        Try
            ' Works column by column. In service mode, IsNumericProperty and
            ' GetPropertyUnitCategoryID are each a round trip, so the cost grows with the number
            ' of columns.
            For i As Integer = 0 To SearchDataTable.Columns.Count - 1
                Dim InternalName As String = SearchDataTable.Columns(i).ColumnName
                ' The column name is used as the property's internal name. Columns that are not
                ' numeric properties, such as plain text fields, keep their name and values.
                If IsNumericProperty(InternalName) Then
                    UnitCategory = GetPropertyUnitCategoryID(InternalName)

                    ' A unit category of 0 or less means the property has no unit, so the column
                    ' is left unchanged.
                    If UnitCategory > 0 Then
                        ' Unit categories that HyDrawGenData does not recognize are skipped
                        ' entirely, with neither a rename nor a conversion.
                        If ohyDrawData.IsUnitCategoryExist(UnitCategory) Then
                            ' Imperial selects the category's imperial primary unit. Every other
                            ' unit type value selects the metric one.
                            If UnitType = EnumUnitType.Imperial Then
                                StoredUnit = objCategory.UnitCategory(UnitCategory).PrimaryUnitImperial
                            Else
                                StoredUnit = objCategory.UnitCategory(UnitCategory).PrimaryUnitMetric
                            End If
                            Try
                                ' Failing to find the unit or its display name is ignored. The
                                ' column then keeps its plain name, but its values are still
                                ' converted below.
                                sUnitName = objCategory.UnitCategory(UnitCategory).UnitByInternalName(StoredUnit).DisplayName
                                If Not sUnitName.Trim = String.Empty Then
                                    ' For example, if the column "Flow" has a primary unit whose
                                    ' display name is "l/min", the header becomes "Flow {l/min}".
                                    ' Rows are read by index i, so the rename does not affect the
                                    ' conversion loop.
                                    SearchDataTable.Columns(i).ColumnName = InternalName & " {" & sUnitName & "}"
                                End If
                            Catch ex As Exception

                            End Try


                            Dim intRowCount As Integer = 0
                            For intRowCount = 0 To SearchDataTable.Rows.Count - 1
                                ' Empty cells and text that Double.TryParse rejects (with the
                                ' current culture) are left untouched. Only parseable numbers are
                                ' rewritten.
                                If SearchDataTable.Rows(intRowCount).Item(i).ToString <> String.Empty Then
                                    If Double.TryParse(SearchDataTable.Rows(intRowCount).Item(i).ToString, cValue) Then
                                        ' The parsed number is turned back into text with CStr and
                                        ' converted from the database unit to StoredUnit. The
                                        ' result replaces the cell value. The third argument here
                                        ' is the unit category number itself.
                                        SearchDataTable.Rows(intRowCount).Item(i) = ohyDrawData.GetConvertedValueFromDBUnit(CStr(cValue), StoredUnit, UnitCategory)
                                    End If
                                End If

                            Next

                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any exception in the loop, including one from a Nothing search result, makes the
            ' whole method return Nothing. The partly converted table is discarded.
            Return Nothing
        Finally
            ohyDrawData.Dispose()
            ohyDrawData = Nothing
        End Try

        ' At this point, every recognized numeric column has been renamed and converted.
        Return SearchDataTable
    End Function
    ''' <summary>
    ''' Looks up a property's internal name from its numeric ID. Returns an empty string on a
    ''' service error.
    ''' </summary>
    Public Function GetInternalName(ByVal PropertyID As Integer) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetInternalName_PropertyID(PropertyID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetInternalName(PropertyID)
        End If
    End Function
    ''' <summary>
    ''' Returns the property table for the given application text. Returns Nothing on a service
    ''' error.
    ''' </summary>
    Public Function GetProperties(ByVal Apllication As String) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetProperties_SubSystemsData_Apllication(Apllication)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.GetProperties(Apllication)
        End If
    End Function
    ''' <summary>
    ''' Loads the property table of one subsystem and applies the same header renaming and value
    ''' conversion as SearchSubSystems. Unlike that method, there is no IsUnitCategoryExist check
    ''' and no surrounding Try, so an exception during conversion reaches the caller.
    ''' </summary>
    Public Function GetSubSystemPropertiesByID(ByVal subsystemId As String, ByVal UnitType As EnumUnitType) As DataTable
        Dim tempDatatable As DataTable
        If UseWCFService() Then
            Try
                ' subsystemId is passed as text to both back ends.
                tempDatatable = returnClientHyDraw32BitDataService.GetSubSystemsProperties(subsystemId)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            tempDatatable = oSubsystemsData.GetSubSystemProperties(subsystemId)
        End If
        'changes for changing the unit for DB unit to the AutoCAD unit

        Dim objdocs As Document = Application.DocumentManager.MdiActiveDocument
        Dim objUOM As New HyDrawCAD2022_Utility.HyDrawUnits(objdocs, False)
        Dim objCategory As HyDrawCAD2022_Utility.HyDrawUnits.Units = objUOM.Categories
        Dim ohyDrawData As New HyDrawGenData
       

        Dim StoredUnit As String
        Dim StoredUnitId, UnitCategory As Integer
        Dim sUnitName As String
        Dim cValue As Double
        ' Column names are treated as property internal names, as in SearchSubSystems.
        For i As Integer = 0 To tempDatatable.Columns.Count - 1
            Dim InternalName As String = tempDatatable.Columns(i).ColumnName
            If IsNumericProperty(InternalName) Then
                UnitCategory = GetPropertyUnitCategoryID(InternalName)
                If UnitCategory > 0 Then
                    ' Imperial selects the imperial primary unit. Any other unit type selects the
                    ' metric one.
                    If UnitType = EnumUnitType.Imperial Then
                        StoredUnit = objCategory.UnitCategory(UnitCategory).PrimaryUnitImperial
                    Else
                        StoredUnit = objCategory.UnitCategory(UnitCategory).PrimaryUnitMetric
                    End If
                    Try
                        ' A failed unit lookup leaves the column name unchanged, but conversion
                        ' still runs.
                        sUnitName = objCategory.UnitCategory(UnitCategory).UnitByInternalName(StoredUnit).DisplayName
                        If Not sUnitName.Trim = String.Empty Then
                            tempDatatable.Columns(i).ColumnName = InternalName & " {" & sUnitName & "}"
                        End If
                    Catch ex As Exception

                    End Try

                    Dim intRowCount As Integer = 0
                    For intRowCount = 0 To tempDatatable.Rows.Count - 1
                        ' Only non-empty cells that parse as Double are converted. The converted
                        ' text is written back into the same cell.
                        If tempDatatable.Rows(intRowCount).Item(i).ToString <> String.Empty Then
                            If Double.TryParse(tempDatatable.Rows(intRowCount).Item(i).ToString, cValue) Then
                                tempDatatable.Rows(intRowCount).Item(i) = ohyDrawData.GetConvertedValueFromDBUnit(CStr(cValue), StoredUnit, UnitCategory)
                            End If
                        End If

                    Next
                End If

            End If
        Next
        ' The converter is released only on the normal path, because this method has no Finally
        ' block.
        ohyDrawData.Dispose()
        ohyDrawData = Nothing

        Return (tempDatatable)


    End Function
    ''' <summary>
    ''' this function is to get all the Manufacturers from the subsystems
    ''' </summary>
    ''' <returns>datatable</returns>
    ''' <remarks></remarks>
    Public Function GetManufacturers() As DataTable
        ' Returns Nothing on a service error.
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetManufacturers_SubSystemsData()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.GetManufacturers()
        End If
    End Function
    ''' <summary>
    ''' In both modes, the unit type is sent with the internal name to get the display text.
    ''' </summary>
    Public Function GetPropertyDisplayName(ByVal InternalName As String, ByVal unitType As EnumUnitType) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPropertyDisplayName_SubSystemsData_InternalNameUnit(InternalName, unitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetPropertyDisplayName(InternalName, unitType)

        End If
    End Function
    ''' <summary>
    ''' Builds a display label for a property ID. It resolves the internal name, looks up the
    ''' display name, and appends the unit of the property's unit category in braces.
    ''' </summary>
    Public Function GetPropertyDisplayName(ByVal PropertyID As Integer, ByVal unitType As EnumUnitType) As String
        ' A separate lookup, so in service mode this method makes at least three round trips.
        Dim InternalName As String = GetInternalName(PropertyID)
        Dim sDisplayName As String
        If UseWCFService() Then
            Try
                ' The service path uses the name-only operation. In this mode, unitType affects
                ' only the unit suffix added below.
                sDisplayName = returnClientHyDraw32BitDataService.GetPropertyDisplayName_SubSystemsData_InternalName(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            sDisplayName = oSubsystemsData.GetPropertyDisplayName(InternalName, unitType)

        End If
        ' A unit category of 0 means the property has no unit, so the display name is returned
        ' without braces.
        Dim UnitCategortID As Integer = GetPropertyUnitCategoryID(InternalName)
        If UnitCategortID = 0 Then
            Return sDisplayName
        Else
            Dim sUnit As String = GetPropertyUnitsByCategoryID(UnitCategortID, unitType)
            ' There is no space before the brace here, unlike the column and property renames
            ' elsewhere. For example, display name "Flow" and unit "l/min" give "Flow{l/min}".
            Return sDisplayName & "{" & sUnit & "}"
        End If
    End Function
    ''' <summary>
    ''' this function is to get PropertyUnitname based on unittype I,M
    ''' </summary>
    ''' <param name="CategoryID"></param>
    ''' <param name="UnitType"></param>
    ''' <returns>string</returns>
    ''' <remarks></remarks>
    Public Function GetPropertyUnitsByCategoryID(ByVal CategoryID As Integer, ByVal UnitType As EnumUnitType) As String
        ' Gives the display name of the primary unit for a unit category, using the active
        ' document's unit definitions. The result is a resource string for unknown categories, or
        ' an empty string when the unit itself cannot be resolved.
        Dim objdocs As Document = Application.DocumentManager.MdiActiveDocument
        Dim objUOM As New HyDrawCAD2022_Utility.HyDrawUnits(objdocs, False)
        ' UnitCategory(CategoryID) is tested for Nothing just below, and that case is handled as
        ' an unknown category.
        Dim objCategory As HyDrawCAD2022_Utility.HyDrawUnits.UnitCategory = objUOM.Categories.UnitCategory(CategoryID)
        If Not objCategory Is Nothing Then
            Dim PrimaryUnit As String
            ' Imperial selects the imperial primary unit. Every other unit type selects the metric
            ' one.
            If UnitType = EnumUnitType.Imperial Then
                PrimaryUnit = objCategory.PrimaryUnitImperial
            Else
                PrimaryUnit = objCategory.PrimaryUnitMetric
            End If
            Dim ohyDrawData As New HyDrawGenData
            Dim Unit As String = String.Empty
            Try
                ' A missing unit or display name is ignored, so the method returns the empty
                ' string that Unit was initialized with.
                Unit = objCategory.UnitByInternalName(PrimaryUnit).DisplayName
            Catch ex As Exception

            End Try
            ohyDrawData.Dispose()
            objUOM = Nothing
            Return Unit

        Else
            ' Categories not present in the active document's definitions yield the localized "NA"
            ' text instead of a unit.
            Return (New ResManager).GetString("NA")
        End If
    End Function

    ''' <summary>
    ''' this function is used to get drawing name based on subsystemID
    ''' </summary>
    ''' <param name="SubSystemID"></param>
    ''' <returns>string</returns>
    ''' <remarks></remarks>
    Public Function GetDrawingName(ByVal SubSystemID As Integer) As String
        ' Direct lookup by subsystem ID. Returns an empty string on a service error.
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDrawingName_SubSystemID(SubSystemID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetDrawingName(SubSystemID)
        End If
    End Function

    ''' <summary>
    ''' this function is to insert new master property like category,manufacturer etc.
    ''' </summary>
    ''' <param name="internalName"></param>
    ''' <param name="PropertyValue"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Function InsertMasterPropertyValue(ByVal internalName As String, ByVal PropertyValue As String) As Boolean
        ' Adds a value to the master list named by internalName in the active back end.
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.InsertMasterPropertyValue(internalName, PropertyValue)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.InsertMasterPropertyValue(internalName, PropertyValue)
        End If
    End Function
    ''' <summary>
    ''' this function is to delete master property ,we will pass the propertyname,value.
    ''' </summary>
    ''' <param name="internalName"></param>
    ''' <param name="valueData"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Function DeletePropertyValueFromMaster(ByVal internalName As String, ByVal valueData As String) As Boolean
        ' Removes one value from the named master list. The result comes from the back end.
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.DeletePropertyValueFromMaster(internalName, valueData)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.DeletePropertyValueFromMaster(internalName, valueData)
        End If
    End Function
    ''' <summary>
    ''' this function is to update master property ,first parameter is propertyname,2nd is old value,3rd one is new value
    ''' </summary>
    ''' <param name="internalName"></param>
    ''' <param name="oldPropertyValue"></param>
    ''' <param name="newPropertyValue"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Function UpdateMasterPropertyValue(ByVal internalName As String, ByVal oldPropertyValue As String, ByVal newPropertyValue As String) As Boolean
        ' Renames one master-list value from oldPropertyValue to newPropertyValue.
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.UpdateMasterPropertyValue(internalName, oldPropertyValue, newPropertyValue)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.UpdateMasterPropertyValue(internalName, oldPropertyValue, newPropertyValue)
        End If
    End Function
    ''' <summary>
    ''' Adds a category by name in the active back end.
    ''' </summary>
    Public Function AddCategory(ByVal CategoryName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.AddCategory(CategoryName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.AddCategory(CategoryName)
        End If
    End Function
    ''' <summary>
    ''' The service operation takes two strings, so the ID is sent as text. This overload and the
    ''' name-based one below reach the same service operation.
    ''' </summary>
    Public Function UpdateCategory(ByVal CategoryID As Integer, ByVal CategoryName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.UpdateCategory(CStr(CategoryID), CategoryName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try

        Else
            Return oSubsystemsData.UpdateCategory(CategoryID, CategoryName)
        End If
    End Function
    ''' <summary>
    ''' Renames a category, identified by its current name.
    ''' </summary>
    Public Function UpdateCategory(ByVal OldName As String, ByVal NewName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.UpdateCategory(OldName, NewName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.UpdateCategory(OldName, NewName)
        End If
    End Function
    ''' <summary>
    ''' Updates a property's definition, including which applications it applies to (hydraulic,
    ''' pneumatic, electrical).
    ''' </summary>
    Public Function UpdateProperty(ByVal InternalName As String, ByVal DisplayName As String, ByVal dataType As Integer, ByVal UnitCategoryId As Integer, ByVal UsedWithHydraulic As Boolean, ByVal UsedWithPneumatic As Boolean, ByVal UsedWithElectrical As Boolean) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.UpdateProperty(InternalName, DisplayName, dataType, UnitCategoryId, UsedWithHydraulic, UsedWithPneumatic, UsedWithElectrical)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.UpdateProperty(InternalName, DisplayName, dataType, UnitCategoryId, UsedWithHydraulic, UsedWithPneumatic, UsedWithElectrical)
        End If
    End Function
    ''' <summary>
    ''' Sets the sort order value of the named property.
    ''' </summary>
    Public Function UpdateSortKey(ByVal InternalName As String, ByVal sortKey As Integer) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.UpdateSortKey(InternalName, sortKey)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.UpdateSortKey(InternalName, sortKey)
        End If
    End Function
    ''' <summary>
    ''' Deletes a category by ID.
    ''' </summary>
    Public Function DeleteCategory(ByVal CategoryID As Integer) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.DeleteCategory(CategoryID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.DeleteCategory(CategoryID)
        End If
    End Function
    ''' <summary>
    ''' Deletes a subsystem by ID in the active back end.
    ''' </summary>
    Public Function DeleteSubSystem(ByVal subsystemID As Integer) As Boolean

        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.DeleteSubSystem(subsystemID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.DeleteSubSystem(subsystemID)
        End If
    End Function
    ''' <summary>
    ''' SymbolLibrary is replaced with "Subsystems" before use, so the caller's value is never used.
    ''' In service mode, this calls the same DeleteSubSystem operation as DeleteSubSystem and the
    ''' path arguments are not sent. Only the local back end receives them, through
    ''' DeleteSubSystemFolder.
    ''' </summary>
    Public Function DeleteSubSystemNEW(ByVal subsystemID As Integer, ByVal SymbolLibraryPath As String, ByVal SymbolLibrary As String) As Boolean
        SymbolLibrary = "Subsystems"
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.DeleteSubSystem(subsystemID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.DeleteSubSystemFolder(subsystemID, SymbolLibraryPath, SymbolLibrary)
        End If
    End Function
    ''' <summary>
    ''' Creates a subsystem from plain text fields. No unit conversion is involved, unlike the
    ''' Properties-based overload further down.
    ''' </summary>
    Public Function AddSubSystem(ByVal DrawingName As String, ByVal Category As String, ByVal ModelCode As String, ByVal Description As String, ByVal Manufacturer As String, ByVal Application As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.AddSubSystem_DrawingName(DrawingName, Category, ModelCode, Description, Manufacturer, Application)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.AddSubSystem(DrawingName, Category, ModelCode, Description, Manufacturer, Application)
        End If
    End Function
    ''' <summary>
    ''' this function is to get masterProperty  based on columnname and propertyname
    ''' </summary>
    ''' <param name="PropertyTableName"></param>
    ''' <param name="columnName"></param>
    ''' <param name="propertyData"></param>
    ''' <returns>integer</returns>
    ''' <remarks></remarks>
    Private Function GetMasterPropertyID(ByVal PropertyTableName As String, ByVal columnName As String, ByVal propertyData As String) As Integer
        ' Looks up the ID of a value in a master table by table name, column name and value.
        ' GetManufacturerID is its caller in this class.
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetMasterPropertyID(PropertyTableName, columnName, propertyData)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try
        Else
            Return oSubsystemsData.GetMasterPropertyID(PropertyTableName, columnName, propertyData)
        End If
    End Function
    ''' <summary>
    ''' this function is to Update mandatory property for that subsystem
    ''' </summary>
    ''' <param name="PropertyInternalName"></param>
    ''' <param name="subsystemID"></param>
    ''' <param name="Value"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Function UpdateMandatoryProperty(ByVal PropertyInternalName As String, ByVal subsystemID As String, ByVal Value As String) As Boolean
        ' Writes one mandatory property value for a subsystem, with the subsystem ID passed as
        ' text.
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.UpdateMandatoryProperty(PropertyInternalName, subsystemID, Value)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.UpdateMandatoryProperty(PropertyInternalName, subsystemID, Value)
        End If
    End Function
    ''' <summary>
    ''' Writes one optional property value for a subsystem.
    ''' </summary>
    Public Function UpdateOptionalProperty(ByVal InternalName As String, ByVal SubSystemID As String, ByVal Value As String) As Boolean

        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.UpdateOptionalProperty(InternalName, SubSystemID, Value)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.UpdateOptionalProperty(InternalName, SubSystemID, Value)
        End If
    End Function
    ''' <summary>
    ''' Removes one optional property value from a subsystem.
    ''' </summary>
    Public Function DeleteOptionalProperty(ByVal InternalName As String, ByVal SubSystemID As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.DeleteOptionalProperty(InternalName, SubSystemID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.DeleteOptionalProperty(InternalName, SubSystemID)
        End If
    End Function
    ''' <summary>
    '''this function is to check whether the property is exist or not based on columnname .
    ''' </summary>
    ''' <param name="DisplayName"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Function IsPropertyExist(ByVal DisplayName As String) As Boolean
        ' Checks whether a property exists, using the display name as the key.
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsPropertyExist(DisplayName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.IsPropertyExist(DisplayName)
        End If
    End Function

    ''' <summary>
    ''' Checks whether a property exists, using the internal name as the key.
    ''' </summary>
    Public Function IsSubSysPropertyExist(ByVal InternalName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsSubSysPropertyExist(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.IsSubSysPropertyExist(InternalName)
        End If
    End Function

    ''' <summary>
    ''' this function is to check whether category name is already present in list or not
    ''' </summary>
    ''' <param name="CategoryName"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Function IsCategoryExist(ByVal CategoryName As String) As Boolean
        ' Checks whether the category name is already present.
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsCategoryExist(CategoryName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.IsCategoryExist(CategoryName)
        End If
    End Function
    ''' <summary>
    ''' Checks whether the model code already exists.
    ''' </summary>
    Public Function IsModelCodeExist(ByVal modelcode As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsModelCodeExist(modelcode)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.IsModelCodeExist(modelcode)
        End If
    End Function
    ''' <summary>
    ''' Asks the back end whether a master-list value is referenced.
    ''' </summary>
    Public Function IsMasterPropValueUsed(ByVal PropertyName As String, ByVal Value As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsMasterPropValueUsed(PropertyName, Value)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.IsMasterPropValueUsed(PropertyName, Value)
        End If
    End Function
    ''' <summary>
    ''' Asks the back end whether a category is used.
    ''' </summary>
    Public Function IsCategoryUsed(ByVal CategoryName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsMasterPropValueUsed("Category", CategoryName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.IsCategoryUsed(CategoryName)
        End If

    End Function
    ''' <summary>
    ''' Gives the unit category of a property. The methods in this class treat 0 as "no unit" and
    ''' skip renaming and conversion for it.
    ''' </summary>
    Public Function GetPropertyUnitCategoryID(ByVal InternalName As String) As Integer
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPropertyUnitCategoryID(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try
        Else
            Return oSubsystemsData.GetPropertyUnitCategoryID(InternalName)
        End If
    End Function
    ''' <summary>
    ''' Gives the data type ID of a property. GetPropertySelectionList passes it to IsYesNoDataType.
    ''' </summary>
    Public Function GetPropertyDataTypeID(ByVal InternalName As String) As Integer
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPropertyDataTypeID(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try
        Else
            Return oSubsystemsData.GetPropertyDataTypeID(InternalName)
        End If
    End Function
    ''' <summary>
    ''' this function is to get the current data unit type. i-Imperial unit m-Metric unit
    ''' </summary>
    ''' <returns>EnumUnitType</returns>
    ''' <remarks></remarks>
    Public Function GetCurrentDataUnitType() As EnumUnitType

        ' Gives the unit type currently stored in the active back end.
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetCurrentDataUnitType
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.GetCurrentDataUnitType
        End If
    End Function

    ''' <summary>
    ''' this function is to set the current unit type
    ''' </summary>
    ''' <param name="unitType"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Function SetCurrentUnit(ByVal unitType As EnumUnitType) As Boolean
        ' Sets the current unit type in the active back end.
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.SetCurrentUnit_SubSystem(unitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.SetCurrentUnit(unitType)
        End If
    End Function
    ''' <summary>
    ''' this function is to check the MasterPropertyValue exists
    ''' </summary>
    ''' <param name="TableName"></param>
    ''' <param name="FiledName"></param>
    ''' <param name="Value"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Function IsMasterPropertyValueExists(ByVal TableName As String, ByVal FiledName As String, ByVal Value As String) As Boolean
        ' Checks whether a value exists in a master table, given the table name, field name and
        ' value.
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsMasterPropertyValueExists(TableName, FiledName, Value)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.IsMasterPropertyValueExists(TableName, FiledName, Value)
        End If
    End Function
    ''' <summary>
    ''' Manufacturer IDs come from the master table "Manufacturer", searched in its "Manufacturer"
    ''' column.
    ''' </summary>
    Public Function GetManufacturerID(ByVal Manufacturer As String) As Integer
        Return GetMasterPropertyID("Manufacturer", "Manufacturer", Manufacturer)
    End Function

    ''' <summary>
    ''' Reverse lookup of a property's internal name from its display name. Returns an empty string
    ''' on a service error.
    ''' </summary>
    Public Function GetInternalName(ByVal DisplayName As String) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetInternalName_DisplayName(DisplayName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetInternalName(DisplayName)
        End If
    End Function
    ''' <summary>
    ''' Single-argument overload that sends the internal name alone, in both modes.
    ''' </summary>
    Public Function GetPropertyDisplayName(ByVal internalname As String) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPropertyDisplayName_SubSystemsData_InternalName(internalname)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetPropertyDisplayName(internalname)
        End If
    End Function
    ''' <summary>
    '''  this function is to retrieve the subsystemID based on modelcode
    ''' </summary>
    ''' <param name="ModelCode"></param>
    ''' <returns>string</returns>
    ''' <remarks></remarks>
    Public Function GetSubsystemID(ByVal ModelCode As String) As String
        ' The service returns a number, which is converted to text so that both modes return a
        ' String.
        If UseWCFService() Then
            Try
                Return CStr(returnClientHyDraw32BitDataService.GetSubsystemID(ModelCode))
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetSubsystemID(ModelCode)
        End If
    End Function
    ''' <summary>
    ''' this function is to get ApplicationID based on SubsystemID
    ''' </summary>
    ''' <param name="SubsystemID"></param>
    ''' <returns>string</returns>
    ''' <remarks></remarks>
    Public Function GetApplicationID(ByVal SubsystemID As Integer) As String
        ' Gives the application ID of a subsystem.
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetApplicationID_SubSystem(SubsystemID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetApplicationID(SubsystemID)
        End If
    End Function
    ''' <summary>
    ''' Reads one custom property value of a subsystem by property name.
    ''' </summary>
    Public Function GetCustPropDataBySubSystemID(ByVal subsystemID As String, ByVal PropName As String) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetCustPropDataBySubSystemID(subsystemID, PropName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetCustPropDataBySubSystemID(subsystemID, PropName)
        End If
    End Function

    ''' <summary>
    ''' Returns the table of values recorded for a property. GetPropertySelectionList reads its
    ''' first column.
    ''' </summary>
    Public Function GetModelPropertyValues(ByVal PropInternalName As String) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetModelPropertyValues(PropInternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.GetModelPropertyValues(PropInternalName)
        End If
    End Function

    ''' <summary>
    ''' Returns the full property table, with no application filter.
    ''' </summary>
    Public Function GetProperties() As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetProperties()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.GetProperties()
        End If
    End Function

    ''' <summary>
    ''' Checks whether a property is in use for the given application ID. Returns False on a service
    ''' error.
    ''' </summary>
    Public Function IsPropertyUsed(ByVal PropInternalName As String, ByVal AppID As Integer) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsPropertyUsed(PropInternalName, AppID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.IsPropertyUsed(PropInternalName, AppID)
        End If
    End Function

    ''' <summary>
    ''' Checks whether a property is mandatory. Returns False on a service error.
    ''' </summary>
    Public Function IsMandatoryProperty(ByVal PropInternalName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsMandatoryProperty(PropInternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.IsMandatoryProperty(PropInternalName)
        End If
    End Function


    ''' <summary>
    ''' this function is to retrieve the subsystems based on category/manufacture/modelcode/Appicationid.
    ''' </summary>
    ''' <param name="Category"></param>
    ''' <param name="manufacturer"></param>
    ''' <param name="modelCode"></param>
    ''' <param name="ApplicationID"></param>
    ''' <param name="UnitType"></param>
    ''' <returns>datatable</returns>
    ''' <remarks></remarks>
    Public Function GetSubSystems(ByVal Category As String, ByVal manufacturer As String, ByVal modelCode As String, ByVal ApplicationID As Integer, _
                                  ByVal UnitType As HyDrawCAD2022_Utility.Settings.EnumUnitType) As DataTable
        ' Values are returned exactly as the back end produces them. This method does no column
        ' renaming and no unit conversion, unlike SearchSubSystems.
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetSubSystems(Category, manufacturer, modelCode, ApplicationID, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.GetSubSystems(Category, manufacturer, modelCode, ApplicationID, UnitType)

        End If
    End Function

    ''' <summary>
    ''' Gives the application name for an application ID. Returns Nothing on a service error.
    ''' </summary>
    Public Function GetApplicationName(ByVal ApplicationID As Integer) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetApplicationName(ApplicationID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.GetApplicationName(ApplicationID)

        End If
    End Function
    ''' <summary>
    '''this field for that each property data is stored in different tables.we will call optional properties function for each property
    '''for populating the property values.
    ''' </summary>
    ''' <param name="tempTable"></param>
    ''' <remarks></remarks>
    Private Sub PopulateOptionalProperties(ByRef tempTable As DataTable)
        ' Fills the optional property columns of the given table through the active back end. A
        ' service error is shown and not rethrown.
        If UseWCFService() Then
            Try
                returnClientHyDraw32BitDataService.PopulateOptionalProperties(tempTable)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
            End Try
        Else
            oSubsystemsData.PopulateOptionalProperties(tempTable)
        End If
    End Sub

    ''' <summary>
    ''' Forwards one property filter (a name and two values) to the active back end. A service error
    ''' is shown and not rethrown.
    ''' </summary>
    Private Sub FilterDataByPropertyValue(ByRef DataToFilter As DataTable, ByVal param1 As String, ByVal param1value1 As String, ByVal param1value2 As String)
        If UseWCFService() Then
            Try
                returnClientHyDraw32BitDataService.FilterDataByPropertyValue(DataToFilter, param1, param1value1, param1value2)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
            End Try
        Else
            oSubsystemsData.FilterDataByPropertyValue(DataToFilter, param1, param1value1, param1value2)
        End If
    End Sub

    ''' <summary>
    ''' Loads the property set of a model code, seeded with the given type properties. Numeric
    ''' properties that have a known unit category then get a unit suffix on their name and a value
    ''' converted from the database unit.
    ''' </summary>
    Public Function GetSubSystemProperties(ByVal CompleteModelcode As String, ByVal unitType As EnumUnitType, Optional ByRef SubsystemTypeProp As Properties = Nothing) As Properties
        Dim osubsystemOptionalProperties As Properties
        If UseWCFService() Then
            Try
                ' In service mode, SubsystemTypeProp must be supplied. If it is Nothing, the
                ' resulting exception is caught below and the method returns Nothing.
                Dim i As Integer = SubsystemTypeProp.PropertyCount
                If i > 0 Then
                    ' The service works on a PropertySpec array, so the Properties collection is
                    ' copied into one and the returned array is rebuilt into a new Properties
                    ' object.
                    Dim ohyDrawProperties(i - 1) As PropertySpec
                    For j As Short = 0 To i - 1
                        ohyDrawProperties(j) = SubsystemTypeProp.Item(j)
                    Next
                    osubsystemOptionalProperties = New Properties
                    Dim Temp() As PropertySpec
                    Temp = returnClientHyDraw32BitDataService.GetSubSystemProperties(CompleteModelcode, unitType, ohyDrawProperties)
                    For l As Integer = 0 To Temp.Length - 1
                        osubsystemOptionalProperties.AddProperty(Temp(l))
                    Next
                Else
                    ' An empty type-property set returns Nothing without calling the service.
                    Return Nothing
                End If

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            osubsystemOptionalProperties = New Properties
            ' The New Properties from the line above is replaced at once by the back end's result.
            osubsystemOptionalProperties = oSubsystemsData.GetSubSystemProperties(CompleteModelcode, unitType, SubsystemTypeProp)
        End If

        'changes for changing the unit for DB unit to the AutoCAD unit
        Dim objdocs As Document = Application.DocumentManager.MdiActiveDocument
        Dim objUOM As New HyDrawCAD2022_Utility.HyDrawUnits(objdocs, False)
        Dim objCategory As HyDrawCAD2022_Utility.HyDrawUnits.Units = objUOM.Categories
        Dim StoredUnit As String
        Dim StoredAltUnit As String
        Dim StoredUnitId As Integer
        Dim DisplayUnit As String = String.Empty
        Dim Displayaltunit As String = String.Empty
        Dim ohyDrawData As New HyDrawGenData
        ' The PropertySpec objects are changed in place, so the returned collection carries the
        ' renamed and converted entries.
        For Each oHyDrawPropertySpec As HyDrawSystem.PropertySpec In osubsystemOptionalProperties
            If oHyDrawPropertySpec.Datatype = PropertySpec.EnumDataType.eNumber Then
                If oHyDrawPropertySpec.UnitCategory > 0 Then
                    If ohyDrawData.IsUnitCategoryExist(oHyDrawPropertySpec.UnitCategory) Then
                        ' Imperial selects the imperial primary and alternate units. Every other
                        ' unit type selects the metric pair.
                        If unitType = EnumUnitType.Imperial Then
                            StoredUnit = objCategory.UnitCategory(oHyDrawPropertySpec.UnitCategory).PrimaryUnitImperial
                            StoredAltUnit = objCategory.UnitCategory(oHyDrawPropertySpec.UnitCategory).AlternateUnitImperial
                        Else
                            StoredUnit = objCategory.UnitCategory(oHyDrawPropertySpec.UnitCategory).PrimaryUnitMetric
                            StoredAltUnit = objCategory.UnitCategory(oHyDrawPropertySpec.UnitCategory).AlternateUnitMetric
                        End If
                        DisplayUnit = String.Empty
                        Try
                            ' DisplayUnit is cleared first, so if this lookup throws, the
                            ' property keeps its plain name.
                            DisplayUnit = objCategory.UnitCategory(oHyDrawPropertySpec.UnitCategory).UnitByInternalName(StoredUnit).DisplayName
                            Displayaltunit = objCategory.UnitCategory(oHyDrawPropertySpec.UnitCategory).UnitByInternalName(StoredAltUnit).DisplayName
                        Catch ex As Exception

                        End Try
                        If Not DisplayUnit.Trim = String.Empty Then
                            ' For example, a property named "Pressure" whose unit displays as
                            ' "bar" becomes "Pressure {bar}".
                            oHyDrawPropertySpec.Name = oHyDrawPropertySpec.Name & " {" & DisplayUnit & "}"
                        End If
                        ' The category's own ID, not the spec's category number, is passed to the
                        ' converter.
                        StoredUnitId = objCategory.UnitCategory(oHyDrawPropertySpec.UnitCategory).ID
                        ' The value is converted from the database unit to StoredUnit, the primary
                        ' unit of the chosen unit type.
                        oHyDrawPropertySpec.Value = ohyDrawData.GetConvertedValueFromDBUnit(oHyDrawPropertySpec.Value, StoredUnit, StoredUnitId)
                        Continue For
                    End If
                    oHyDrawPropertySpec.Value = oHyDrawPropertySpec.Value
                    Continue For
                End If
                oHyDrawPropertySpec.Value = oHyDrawPropertySpec.Value
                Continue For
            End If
            oHyDrawPropertySpec.Value = oHyDrawPropertySpec.Value


        Next
        ' The converter is released after the loop, on the normal path only.
        ohyDrawData.Dispose()
        ohyDrawData = Nothing
        Return osubsystemOptionalProperties
    End Function
    ''' <summary>
    ''' Builds the two seed properties, Application and Category, that GetHyDrawSubSystemProperties
    ''' sends to the service. InitalValue is set equal to Value on both, so each starts with no
    ''' pending change.
    ''' </summary>
    Private Function PopulateTypeProps(ByVal Application As String, ByVal Category As String) As Properties
        Dim subsystemProperties As New Properties
        'Application
        Dim categoryProperty As PropertySpec = New PropertySpec
        categoryProperty.InternalName = "Application"
        categoryProperty.Name = oResManager.GetString("Application")
        categoryProperty.Value = Application
        categoryProperty.InitalValue = categoryProperty.Value
        ' Application is read-only, and its selection list comes from
        ' HyDrawGenData.GetApplicationList.
        categoryProperty.IsReadonly = True

        Dim ohyDrawData As New HyDrawGenData
        categoryProperty.SelectionList = ohyDrawData.GetApplicationList()
        subsystemProperties.AddProperty(categoryProperty)
        categoryProperty = Nothing

        'category of the property
        categoryProperty = New PropertySpec
        categoryProperty.InternalName = "Category"
        categoryProperty.Name = oResManager.GetString("Category")

        categoryProperty.Value = Category
        categoryProperty.InitalValue = categoryProperty.Value
        ' Category values are limited to its master list.
        categoryProperty.ValueFromMasterList = True

        subsystemProperties.AddProperty(categoryProperty)
        categoryProperty = Nothing

        Return subsystemProperties

    End Function

    ''' <summary>
    ''' Loads the property set for an application and applies the same renaming and conversion as
    ''' GetSubSystemProperties.
    ''' </summary>
    Public Function GetHyDrawSubSystemProperties(ByVal Application As String, ByRef SubsystemTypeProp As Properties, ByVal unitType As EnumUnitType) As Properties
        Dim osubsystemOptionalProperties As Properties
        If UseWCFService() Then
            Try
                ' In service mode, the caller's SubsystemTypeProp is overwritten with a new
                ' Application/Category pair, and the caller receives that pair through ByRef.
                ' Since the pair always holds two items, the zero-count branch below is not
                ' reached on this path.
                SubsystemTypeProp = PopulateTypeProps(Application, String.Empty)
                Dim i As Integer = SubsystemTypeProp.PropertyCount
                If i > 0 Then
                    Dim ohyDrawProperties(i - 1) As PropertySpec
                    For j As Short = 0 To i - 1
                        ohyDrawProperties(j) = SubsystemTypeProp.Item(j)
                    Next
                    osubsystemOptionalProperties = New Properties
                    Dim Temp() As PropertySpec
                    Temp = returnClientHyDraw32BitDataService.GetHyDrawSubSystemProperties(Application, ohyDrawProperties, unitType)
                    For l As Integer = 0 To Temp.Length - 1
                        osubsystemOptionalProperties.AddProperty(Temp(l))
                    Next
                Else
                    Return Nothing
                End If

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            osubsystemOptionalProperties = New Properties
            ' In local mode, the caller's SubsystemTypeProp is passed through as is.
            osubsystemOptionalProperties = oSubsystemsData.GetHyDrawSubSystemProperties(Application, SubsystemTypeProp, unitType)
        End If

        'changes for changing the unit for DB unit to the AutoCAD unit
        Dim objdocs As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim objUOM As New HyDrawCAD2022_Utility.HyDrawUnits(objdocs, False)
        Dim objCategory As HyDrawCAD2022_Utility.HyDrawUnits.Units = objUOM.Categories
        Dim StoredUnit As String
        Dim StoredAltUnit As String
        Dim StoredUnitId As Integer
        Dim DisplayUnit As String = String.Empty
        Dim Displayaltunit As String = String.Empty
        Dim ohyDrawData As New HyDrawGenData
        ' Only numeric properties whose unit category is positive and recognized by HyDrawGenData
        ' are renamed and converted. All others keep their name and value.
        For Each oHyDrawPropertySpec As HyDrawSystem.PropertySpec In osubsystemOptionalProperties
            If oHyDrawPropertySpec.Datatype = PropertySpec.EnumDataType.eNumber Then
                If oHyDrawPropertySpec.UnitCategory > 0 Then
                    If ohyDrawData.IsUnitCategoryExist(oHyDrawPropertySpec.UnitCategory) Then
                        If unitType = EnumUnitType.Imperial Then
                            StoredUnit = objCategory.UnitCategory(oHyDrawPropertySpec.UnitCategory).PrimaryUnitImperial
                            StoredAltUnit = objCategory.UnitCategory(oHyDrawPropertySpec.UnitCategory).AlternateUnitImperial
                        Else
                            StoredUnit = objCategory.UnitCategory(oHyDrawPropertySpec.UnitCategory).PrimaryUnitMetric
                            StoredAltUnit = objCategory.UnitCategory(oHyDrawPropertySpec.UnitCategory).AlternateUnitMetric
                        End If
                        DisplayUnit = String.Empty
                        Try
                            DisplayUnit = objCategory.UnitCategory(oHyDrawPropertySpec.UnitCategory).UnitByInternalName(StoredUnit).DisplayName
                            Displayaltunit = objCategory.UnitCategory(oHyDrawPropertySpec.UnitCategory).UnitByInternalName(StoredAltUnit).DisplayName
                        Catch ex As Exception

                        End Try
                        If Not DisplayUnit.Trim = String.Empty Then
                            oHyDrawPropertySpec.Name = oHyDrawPropertySpec.Name & " {" & DisplayUnit & "}"
                        End If
                        StoredUnitId = objCategory.UnitCategory(oHyDrawPropertySpec.UnitCategory).ID
                        oHyDrawPropertySpec.Value = ohyDrawData.GetConvertedValueFromDBUnit(oHyDrawPropertySpec.Value, StoredUnit, StoredUnitId)
                        Continue For
                    End If
                    oHyDrawPropertySpec.Value = oHyDrawPropertySpec.Value
                    Continue For
                End If
                oHyDrawPropertySpec.Value = oHyDrawPropertySpec.Value
                Continue For
            End If
            oHyDrawPropertySpec.Value = oHyDrawPropertySpec.Value


        Next
        ohyDrawData.Dispose()
        ohyDrawData = Nothing
        Return osubsystemOptionalProperties
    End Function

    ''' <summary>
    ''' Returns Nothing on a service error, which becomes False for Boolean, so the column or
    ''' property is then treated as non-numeric.
    ''' </summary>
    Public Function IsNumericProperty(ByVal InternalName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsNumericProperty_SubSystem(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.IsNumericProperty(InternalName)
        End If
    End Function
    ''' <summary>
    ''' The local path uses the integer overload of IsNumericProperty with the data type ID.
    ''' </summary>
    Public Function IsNumericDataType(ByVal PropertyDataTypeID As Integer) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsNumericDataType_SubSystem(PropertyDataTypeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.IsNumericProperty(PropertyDataTypeID)
        End If
    End Function
    ''' <summary>
    ''' The local path uses IsYesNoProperty with the data type ID.
    ''' </summary>
    Public Function IsYesNoDataType(ByVal PropertyDataTypeID As Integer) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsYesNoDataType_SubSystem(PropertyDataTypeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.IsYesNoProperty(PropertyDataTypeID)
        End If
    End Function

    ''' <summary>
    ''' Saves edited properties for a subsystem. Values are sent as given, without the conversion to
    ''' database units that AddSubSystem applies.
    ''' </summary>
    Public Function UpdatesubSystem(ByVal subsystemData As Properties, ByVal IDModelCode As Integer, ByVal Category As String, ByVal UnitType As EnumUnitType) As Boolean
        If UseWCFService() Then
            Try
                Dim i As Integer = subsystemData.PropertyCount
                If i > 0 Then
                    Dim ohyDrawProperties(i - 1) As PropertySpec
                    For j As Short = 0 To i - 1
                        ohyDrawProperties(j) = subsystemData.Item(j)
                    Next
                    Return returnClientHyDraw32BitDataService.UpdatesubSystem(ohyDrawProperties, IDModelCode, Category, UnitType)
                End If
                ' An empty property set returns False without calling the service.
                Return False
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.UpdatesubSystem(subsystemData, IDModelCode, Category, UnitType)
        End If

    End Function

    ''' <summary>
    ''' Converts the properties to database units and then adds the subsystem through the active
    ''' back end.
    ''' </summary>
    Public Function AddSubSystem(ByVal subsystemData As Properties, ByVal DrawingName As String, ByVal Application As String, ByVal Category As String, ByVal UnitType As EnumUnitType) As Boolean
        Dim MergedProperties As Properties
        ' The conversion works on copies, so the caller's Properties object keeps its displayed
        ' values. Only the copies are stored.
        MergedProperties = ChangePropValueToDataBaseUnit(subsystemData, UnitType)
        If UseWCFService() Then
            Try
                Dim i As Integer = MergedProperties.PropertyCount
                If i > 0 Then
                    Dim ohyDrawProperties(i - 1) As PropertySpec
                    For j As Short = 0 To i - 1
                        ohyDrawProperties(j) = MergedProperties.Item(j)
                    Next
                    ' The converted copies are sent as an array, because the service operation
                    ' takes PropertySpec elements.
                    Return returnClientHyDraw32BitDataService.AddSubSystem_subsystemData(ohyDrawProperties, DrawingName, Application, Category, UnitType)
                End If
                Return False
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.AddSubSystem(MergedProperties, DrawingName, Application, Category, UnitType)
        End If


    End Function

    ''' <summary>
    ''' Builds the choice list for a property. Yes/No properties get the two localized labels. Other
    ''' properties get the values from GetModelPropertyValues, limited to the last five rows unless
    ''' the property has a master list.
    ''' </summary>
    Public Function GetPropertySelectionList(ByVal PropInternalName As String) As String()
        ' Two lookups run here: first the property's data type ID, then whether that type is
        ' Yes/No.
        If IsYesNoDataType(GetPropertyDataTypeID(PropInternalName)) Then
            Dim SelectArray(1) As String
            SelectArray(0) = oResManager.GetString("Yes")
            SelectArray(1) = oResManager.GetString("No")
            Return SelectArray
        End If
        Dim tempDataTable As DataTable = GetModelPropertyValues(PropInternalName)
        If Not tempDataTable Is Nothing Then
            Dim initvalue As Integer = 0
            Dim RowCount As Integer = tempDataTable.Rows.Count
            ' With 8 rows and no master list, initvalue is 8 - 5 = 3 and rows 3 to 7 are kept.
            ' With 5 or fewer rows, or for Manufacturer and Category, every row is kept.
            If Not RowCount <= 5 Then
                If IsPRopertyHasMasterList(PropInternalName) = False Then
                    initvalue = RowCount - 5
                End If
            End If
            If tempDataTable.Rows.Count > 0 Then
                ' The upper bound RowCount - (initvalue + 1) gives exactly RowCount - initvalue
                ' elements. For 8 rows and initvalue 3, the bound is 4, which means five slots.
                Dim SelectArray(RowCount - (initvalue + 1)) As String
                Dim count As Integer = 0
                For j As Integer = initvalue To RowCount - 1
                    ' Each choice is the text of the first column of its row.
                    SelectArray(count) = CStr(tempDataTable.Rows(j).Item(0))
                    count = count + 1
                Next
                Return SelectArray
            Else
                ' An empty table gives Nothing rather than an empty array. A Nothing table gives
                ' Nothing as well.
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Only Manufacturer and Category count as having a master list. The result is a boxed Boolean.
    ''' </summary>
    Private Function IsPRopertyHasMasterList(ByVal PropInternalName As String) As Object
        If PropInternalName = "Manufacturer" Then
            Return True
        ElseIf PropInternalName = "Category" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Checks that ModelCode, Description and Manufacturer have values. It returns False when any
    ''' is empty and reports the missing fields through MissingDataNames as a readable phrase. The
    ''' field names come from lower-cased resource strings.
    ''' </summary>
    Public Function ValidateForRequiredData(ByVal oCompData As Properties, ByRef MissingDataNames As String) As Boolean
        MissingDataNames = String.Empty
        Dim ValidateMessage As String = String.Empty
        ' Each field is fetched by internal name from oCompData, so the set must contain these
        ' three entries.
        If oCompData.Item("ModelCode").Value = String.Empty Then
            MissingDataNames = oResManager.GetString("ModelCode").ToLowerInvariant()
            ValidateMessage = MissingDataNames
        End If
        If oCompData.Item("Description").Value = String.Empty Then
            If MissingDataNames = String.Empty Then
                MissingDataNames = oResManager.GetString("Description").ToLowerInvariant()
                ValidateMessage = MissingDataNames
            Else
                ' A second missing field is joined with "and". For example, a missing model code
                ' and description give "model code and description", while the comma form is kept
                ' in MissingDataNames for the next step.
                ValidateMessage = MissingDataNames & " " & oResManager.GetString("And").ToLowerInvariant() & " " & oResManager.GetString("Description").ToLowerInvariant()
                MissingDataNames = MissingDataNames & ", " & oResManager.GetString("Description").ToLowerInvariant()
            End If
        End If
        If oCompData.Item("Manufacturer").Value = String.Empty Then
            If MissingDataNames = String.Empty Then
                MissingDataNames = oResManager.GetString("Manufacturer").ToLowerInvariant()
                ValidateMessage = MissingDataNames
            Else
                ' A third missing field reuses the comma list. With all three missing, the message
                ' becomes "model code, description and manufacturer".
                ValidateMessage = MissingDataNames & " " & oResManager.GetString("And").ToLowerInvariant() & " " & oResManager.GetString("Manufacturer").ToLowerInvariant()
                MissingDataNames = MissingDataNames & ", " & oResManager.GetString("Manufacturer").ToLowerInvariant()
            End If
        End If
        ' The comma list was only an intermediate step. Callers receive the phrase joined with
        ' "and".
        MissingDataNames = ValidateMessage
        If MissingDataNames = String.Empty Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns converted copies of the given properties. Numeric properties with a known unit
    ''' category have their value converted from the primary unit of UnitType to the database unit,
    ''' which is the reverse of the conversion in the read methods. Names are not suffixed here.
    ''' </summary>
    Private Function ChangePropValueToDataBaseUnit(ByVal oProp As Properties, ByVal UnitType As EnumUnitType) As Properties
        Dim objdocs As Document = Application.DocumentManager.MdiActiveDocument
        Dim objUOM As New HyDrawCAD2022_Utility.HyDrawUnits(objdocs, False)
        Dim objCategory As HyDrawCAD2022_Utility.HyDrawUnits.Units = objUOM.Categories
        Dim StoredUnit As String
        Dim ohyDrawData As New HyDrawGenData
        Dim StoredUnitId As Integer
        Dim osubproperty As New Properties
        ' Only the fields listed below are copied. Others, such as IsReadonly or SelectionList,
        ' are not carried over. Working on copies keeps the caller's values unchanged.
        For Each subsystemProperty As PropertySpec In oProp
            Dim osub As New PropertySpec
            osub.InternalName = subsystemProperty.InternalName
            osub.Name = subsystemProperty.Name
            osub.SortKey = subsystemProperty.SortKey
            osub.Value = subsystemProperty.Value
            osub.Visible = subsystemProperty.Visible
            osub.Datatype = subsystemProperty.Datatype
            osub.Displayable = subsystemProperty.Displayable
            osub.DesignProperty = subsystemProperty.DesignProperty
            osub.UnitCategory = subsystemProperty.UnitCategory
            osubproperty.AddProperty(osub)

        Next

        ' The same selection rule as the read methods: eNumber data type, unit category above 0,
        ' and a category recognized by HyDrawGenData.
        For Each oHyDrawPropertySpec As HyDrawSystem.PropertySpec In osubproperty
            If oHyDrawPropertySpec.Datatype = PropertySpec.EnumDataType.eNumber Then
                If oHyDrawPropertySpec.UnitCategory > 0 Then
                    If ohyDrawData.IsUnitCategoryExist(oHyDrawPropertySpec.UnitCategory) Then
                        If UnitType = EnumUnitType.Imperial Then
                            StoredUnit = objCategory.UnitCategory(oHyDrawPropertySpec.UnitCategory).PrimaryUnitImperial
                        Else
                            StoredUnit = objCategory.UnitCategory(oHyDrawPropertySpec.UnitCategory).PrimaryUnitMetric
                        End If
                        StoredUnitId = objCategory.UnitCategory(oHyDrawPropertySpec.UnitCategory).ID
                        ' Converted with the category's ID, from StoredUnit into the database
                        ' unit.
                        oHyDrawPropertySpec.Value = ohyDrawData.GetConvertedValueToDBUnit(oHyDrawPropertySpec.Value, StoredUnit, StoredUnitId)

                        Continue For
                    End If
                    oHyDrawPropertySpec.Value = oHyDrawPropertySpec.Value

                    Continue For
                End If
                oHyDrawPropertySpec.Value = oHyDrawPropertySpec.Value

                Continue For
            End If
            oHyDrawPropertySpec.Value = oHyDrawPropertySpec.Value


        Next
        ' The converter is released, and the copied, converted set is returned.
        ohyDrawData.Dispose()
        ohyDrawData = Nothing
        Return osubproperty
    End Function

    ''' <summary>
    ''' Gives the unit text of a property for the given unit type from the active back end. Returns
    ''' an empty string on a service error.
    ''' </summary>
    Public Function GetPropertyUnits(ByVal InternalName As String, ByVal UnitType As EnumUnitType) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPropertyUnits_SubSystem(InternalName, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetPropertyUnits(InternalName, UnitType)
        End If
    End Function
End Class
