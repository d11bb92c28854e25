Imports HyDrawSystem
Imports System.Data.OleDb
Imports VestLocalization

''' <summary>
''' Each public query picks its back end by calling UseWCFService on every call, but the
''' constructor prepares only one of them: the service client or the local oGeoData.
''' UseWCFService must therefore give the same answer for the life of the object. If it changes
''' from True to False, oGeoData is Nothing and the local branch throws. Failures on the service
''' side are shown in a message box and turned into a default return value instead of an
''' exception.
''' </summary>
Public Class GeometryData
    Implements IDisposable

    ''' <summary>
    ''' Connection used by the private OleDb helpers. OleDbDataAdapter.Fill opens and closes it
    ''' itself when it is closed, but ExecuteScalar needs it already open, and the helpers turn
    ''' that failure into Nothing.
    ''' </summary>
    Dim oConn As OleDbConnection
    Private disposedValue As Boolean = False        ' To detect redundant calls
    Const msgCaption As String = "HyDraw Geometry"

    ''' <summary>
    ''' Filled only on the service path. returnClientHyDraw32BitDataService may replace it with
    ''' a new client whenever the current one is faulted, closed, missing or could not be
    ''' opened.
    ''' </summary>
    Private clientHyDraw32BitDataService As HyDraw32BitDataService.HyDrawCAD80032BitDataServiceClient
    Dim oResManager As New ResManager
    ''' <summary>
    ''' Filled only on the local path in the constructor, and disposed in Dispose.
    ''' </summary>
    Private oGeoData As HyDrawDataManagerForApp.GeometryData

    ''' <summary>
    ''' Both paths use the data path from a short-lived CUtility. On the service path the client
    ''' is opened and then asked to open the geometry connection. Any failure there, including a
    ''' Nothing client from the configurator, is caught and shown, so construction still
    ''' completes and the next call reconnects through returnClientHyDraw32BitDataService. The
    ''' local path has no Try, so its errors reach the caller.
    ''' </summary>
    Public Sub New()
        Dim oUtility As New HyDrawCAD2022_Utility.CUtility
        If UseWCFService() Then
            clientHyDraw32BitDataService = HyDrawDataServiceClientConfigurator.GetConfiguredClient32BitService()
            Try
                clientHyDraw32BitDataService.Open()
                clientHyDraw32BitDataService.OpenConnection_GeometryData(oUtility.DataPath.ToString)
            Catch ex As System.Exception
                If Not clientHyDraw32BitDataService Is Nothing Then
                    clientHyDraw32BitDataService.Abort()
                    clientHyDraw32BitDataService = Nothing
                End If
                ' Matching by type name sends both a WCF protocol failure and an unreachable
                ' endpoint to the restart-service message; every other exception shows its own
                ' text after the localized error prefix.
                If ex.GetType.Name = "ProtocolException" Or ex.GetType.Name = "EndpointNotFoundException" Then
                    MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, msgCaption)
                Else
                    MsgBox(oResManager.GetString("Error") + ex.Message)
                End If
            End Try
        Else
            oGeoData = New HyDrawDataManagerForApp.GeometryData(oUtility.DataPath.ToString, oUtility, 0)
        End If
        oUtility = Nothing
    End Sub

    ''' <summary>
    ''' Cleanup runs at most once. On the service path the service is first told to close the
    ''' geometry connection, and the channel is then closed in Finally so it is released even if
    ''' that call fails. The disposing flag only guards the managed cleanup; disposedValue is
    ''' set either way.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Free other state (managed objects).
                If UseWCFService() Then
                    If Not clientHyDraw32BitDataService Is Nothing Then
                        Try
                            clientHyDraw32BitDataService.CloseConnection_GeometryData()
                        Catch ex As System.Exception
                            MsgBox("Error Dispose Geometry")
                        Finally
                            ' Close is called only in Created or Opened, because closing a
                            ' faulted channel throws; any other client is aborted before
                            ' the field is cleared below.
                            If clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created Or clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened Then
                                clientHyDraw32BitDataService.Close()
                            Else
                                clientHyDraw32BitDataService.Abort()
                            End If
                        End Try
                    End If
                Else
                    oGeoData.Dispose()
                End If
                clientHyDraw32BitDataService = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Gives the data methods a usable client. An Opened client is returned as is, and a
    ''' Created one is opened and connected to the geometry data first. A Faulted client is
    ''' aborted and a Closed one dropped, and both fall through to build, open and connect a new
    ''' one from the configurator. Errors are only shown, and the client is still returned, or
    ''' Nothing if the configurator found no config file, so the caller's own Try reports the
    ''' failed call.
    ''' </summary>
    Public Function returnClientHyDraw32BitDataService() As HyDraw32BitDataService.HyDrawCAD80032BitDataServiceClient
        'Check the client connection state
        Try
            If Not clientHyDraw32BitDataService Is Nothing Then
                If clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened Then
                    Return clientHyDraw32BitDataService
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created Then
                    clientHyDraw32BitDataService.Open()
                    Dim oUtility As New HyDrawCAD2022_Utility.CUtility
                    clientHyDraw32BitDataService.OpenConnection_GeometryData(oUtility.DataPath.ToString)
                    oUtility = Nothing
                    Return clientHyDraw32BitDataService
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Faulted Then
                    ' A faulted channel cannot be reopened, so Abort releases it without the
                    ' exception Close would raise.
                    clientHyDraw32BitDataService.Abort()
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Closed Then
                    clientHyDraw32BitDataService = Nothing
                End If
            End If
        Catch ex As System.Exception
            MsgBox(oResManager.GetString("Error") + ex.Message)
            If Not clientHyDraw32BitDataService Is Nothing Then clientHyDraw32BitDataService.Abort()
        End Try

        ' Reached for every case other than a working Opened or Created client, including
        ' after an exception above, so the old client is always discarded here.
        clientHyDraw32BitDataService = Nothing

        'Create a new client connection
        clientHyDraw32BitDataService = HyDrawDataServiceClientConfigurator.GetConfiguredClient32BitService()
        Try
            clientHyDraw32BitDataService.Open()
            Dim oUtility As New HyDrawCAD2022_Utility.CUtility
            clientHyDraw32BitDataService.OpenConnection_GeometryData(oUtility.DataPath.ToString)
            oUtility = Nothing
        Catch ex As System.Exception
            If Not clientHyDraw32BitDataService Is Nothing Then
                clientHyDraw32BitDataService.Abort()
            End If
            If ex.GetType.Name = "ProtocolException" Or ex.GetType.Name = "EndpointNotFoundException" Then
                MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, msgCaption)
            Else
                MsgBox(oResManager.GetString("Error") + ex.Message)
            End If
        End Try

        Return clientHyDraw32BitDataService
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' CShort narrows the ID only for the service call. For 40000, which is above 32767, CShort
    ''' throws an OverflowException that the Catch shows and turns into Nothing, while the local
    ''' path takes the full Integer.
    ''' </summary>
    Public Function GetLinkDataByModelCodeID(ByVal modelCodeID As Integer) As DataTable
        If UseWCFService() Then
            Try
                GetLinkDataByModelCodeID = returnClientHyDraw32BitDataService.GetLinkDataByModelCodeID_CAD(CShort(modelCodeID))
            Catch ex As System.Exception
                MsgBox(oResManager.GetString("Error") + ex.Message)
                Return Nothing
            End Try
        Else
            Return oGeoData.GetLinkDataByModelCodeID(modelCodeID)
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing when the service call fails, so callers must test for it; the local path
    ''' goes to GetFileDataByID.
    ''' </summary>
    Public Function GetFileDetailByID(ByVal ID As Short) As Data.DataTable
        If UseWCFService() Then
            Try
                GetFileDetailByID = returnClientHyDraw32BitDataService.GetFileDetailByID(ID)
            Catch ex As System.Exception
                MsgBox(oResManager.GetString("Error") + ex.Message)
                Return Nothing
            End Try
        Else
            Return oGeoData.GetFileDataByID(ID)
        End If
    End Function


    ''' <summary>
    ''' Fills a new table named TableName from the query on oConn. Only OleDbException is caught
    ''' and becomes Nothing; other exceptions reach the caller.
    ''' </summary>
    Private Function FillUsingAdapterAndReturnDataTable(ByVal sqlselectCommand As String, ByVal TableName As String) As DataTable
        Dim oTable As New DataTable(TableName)
        Try
            Using oAdapter As New OleDbDataAdapter(sqlselectCommand, oConn)
                oAdapter.Fill(oTable)
            End Using
            Return oTable
        Catch ex As OleDbException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Both arguments are passed ByRef to either back end so the found path can come back in
    ''' FolderPath. The Boolean reports success and is also False when the service call throws.
    ''' </summary>
    Public Function GetFolderPathByFolderID(ByRef PathID As Integer, ByRef FolderPath As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetFolderPathByFolderID(PathID, FolderPath)
            Catch ex As System.Exception
                MsgBox(oResManager.GetString("Error") + ex.Message)
                Return False
            End Try
        Else
            Return oGeoData.GetFolderPathByFolderID(PathID, FolderPath)
        End If
    End Function

    ''' <summary>
    ''' A failed service call gives Nothing, not an empty string.
    ''' </summary>
    Public Function GetFileNameByID(ByVal ID As Short) As String
        If UseWCFService() Then
            Try
                GetFileNameByID = returnClientHyDraw32BitDataService.GetFileNameByID(ID)
            Catch ex As System.Exception
                MsgBox(oResManager.GetString("Error") + ex.Message)
                Return Nothing
            End Try
        Else
            Return oGeoData.GetFileNameByID(ID)
        End If
    End Function

#Region "Money values"
    ''' <summary>
    ''' No row, a failed command and a DBNull value all end as an empty string, because Nothing
    ''' is tested first and DBNull.ToString is empty; the result is never Nothing.
    ''' </summary>
    Private Function GetStringValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As String
        Dim oResult As Object = GetValueUsingCommandExecuteScalar(sqlCommandText)

        If oResult Is Nothing Then
            Return String.Empty
        Else
            Return oResult.ToString
        End If

    End Function

    ''' <summary>
    ''' Convert.ToBoolean turns Nothing into False and a stored 1 into True. A DBNull, or text
    ''' other than True or False, throws and is caught, which also gives False.
    ''' </summary>
    Private Function GetBooleanValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As Boolean
        Dim oResult As Object = GetValueUsingCommandExecuteScalar(sqlCommandText)
        Try
            Return Convert.ToBoolean(oResult)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Any exception from building or running the command, such as a closed oConn, gives
    ''' Nothing, so callers cannot tell a failure from an empty result.
    ''' </summary>
    Private Function GetValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As Object
        Dim oCmd As OleDbCommand
        Try
            oCmd = New OleDbCommand(sqlCommandText, oConn)
            Return oCmd.ExecuteScalar()
        Catch ex As Exception
            Return Nothing
        Finally
            oCmd = Nothing
        End Try

    End Function
#End Region

    ''' <summary>
    ''' False is returned both for a folder that is not a web folder and for a failed service
    ''' call.
    ''' </summary>
    Public Function isWebFolder(ByVal folderPath As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.isWebFolder_GeometryData(folderPath)
            Catch ex As System.Exception
                MsgBox(oResManager.GetString("Error") + ex.Message)
                Return False
            End Try
        Else
            Return oGeoData.isWebFolder(folderPath)
        End If
    End Function

    Public Function GetCategories() As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetCategories_GeometryData()
            Catch ex As System.Exception
                MsgBox(oResManager.GetString("Error") + ex.Message)
                Return Nothing
            End Try
        Else
            Return oGeoData.GetCategories()
        End If
    End Function

    Public Function GetGeometry(ByVal Category As String, FileName As String) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetGeometry_GeometryData(Category, FileName)
            Catch ex As System.Exception
                MsgBox(oResManager.GetString("Error") + ex.Message)
                Return Nothing
            End Try
        Else
            Return oGeoData.GetGeometry(Category, FileName)
        End If
    End Function

    ''' <summary>
    ''' 0 is returned when the service call fails, so a failure cannot be told apart from a
    ''' category ID of 0 returned by the back end.
    ''' </summary>
    Public Function GetCategoryID(ByVal Category As String) As Integer
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetCategoryID_GeometryData(Category)
            Catch ex As System.Exception
                MsgBox(oResManager.GetString("Error") + ex.Message)
                Return 0
            End Try
        Else
            Return oGeoData.GetCategoryID(Category)
        End If
    End Function

    ''' <summary>
    ''' Convert.ToInt32 maps Nothing to 0 and rounds a Double to the nearest even whole number
    ''' on ties, so 2.5 gives 2 and 3.5 gives 4. A DBNull or non-numeric text throws and is
    ''' caught as 0.
    ''' </summary>
    Private Function GetIntegerValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As Integer
        Dim oResult As Object = GetValueUsingCommandExecuteScalar(sqlCommandText)
        Try
            Return Convert.ToInt32(oResult)
        Catch ex As Exception
            Return 0
        End Try
    End Function


    ''' <summary>
    ''' Wraps the text in single quotes, so abc becomes 'abc'.
    ''' </summary>
    Public Function AddQuotes(ByVal oStr As String) As String
        Return "'" & oStr & "'"
    End Function

End Class
