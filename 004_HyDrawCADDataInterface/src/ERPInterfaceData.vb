Imports VestLocalization
Imports HyDrawCAD_DataInterface.HyDraw32BitDataService

''' <summary>
''' Reads ERP workbook data either through a 32-bit data service client or through a local
''' ERPInterface. The constructor picks one by calling UseWCFService, and each later call checks
''' it again. The local path needs oERPInterface, which exists only if UseWCFService was false
''' at construction, so its answer should stay the same for the object's life.
''' </summary>
Public Class ERPInterfaceData
       Implements IDisposable

       Private oResManager As New ResManager
       ''' <summary>
       ''' Opened in the constructor, reused or replaced by returnClientHyDraw32BitDataService, and
       ''' closed in Dispose.
       ''' </summary>
       Private clientHyDraw32BitDataService As HyDrawCAD80032BitDataServiceClient
       Private oDataPath As String
       Private OERPExcelPath As String
       ''' <summary>
       ''' Set only when the service is not used, and disposed and cleared in Dispose.
       ''' </summary>
       Private oERPInterface As HyDrawDataManagerForApp.ERPInterface
       ''' <summary>
       ''' Only a Dispose(True) call sets this, so a repeated call skips the service cleanup.
       ''' </summary>
       Private disposed As Boolean = False

       Public Function ReadExcel(ByVal sqlReadExcel As String) As DataTable
           If UseWCFService() Then
               Try
                   ' Service failures are caught and shown to the user, and the caller gets
                   ' Nothing instead of a table.
                   Return returnClientHyDraw32BitDataService().ReadExcel(sqlReadExcel, OERPExcelPath)
               Catch ex As Exception
                   MsgBox(oResManager.GetString("Error") & ex.Message)
                   Return Nothing
               End Try
           Else
               ' There is no Try here, so errors from the local reader reach the caller.
               Return oERPInterface.ReadExcel(sqlReadExcel)
           End If
       End Function

       ''' <summary>
       ''' Returns a client ready for a call. An Opened client is reused, and a Created one is
       ''' opened and connected to the ERP workbook. Every other state falls through to building a
       ''' new client.
       ''' </summary>
       Public Function returnClientHyDraw32BitDataService() As HyDrawCAD80032BitDataServiceClient
           Try
               If Not clientHyDraw32BitDataService Is Nothing Then
                   If clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened Then
                       Return clientHyDraw32BitDataService
                   ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created Then
                       clientHyDraw32BitDataService.Open()
                       clientHyDraw32BitDataService.OpenConnection_ERPInterface(OERPExcelPath)
                       Return clientHyDraw32BitDataService
                   ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Faulted Then
                       ' After Abort, control leaves the If chain and reaches the rebuild below,
                       ' as it does for Closed and for any state not listed.
                       clientHyDraw32BitDataService.Abort()
                   ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Closed Then
                       clientHyDraw32BitDataService = Nothing
                   End If
               End If
           Catch ex As Exception
               ' An error while checking or opening the old client is only shown, and a new
               ' client is still built below.
               MsgBox(oResManager.GetString("Error") & ex.Message)
           End Try

           clientHyDraw32BitDataService = Nothing
           ' The previous client is replaced without being closed.
           clientHyDraw32BitDataService = HyDrawDataServiceClientConfigurator.GetConfiguredClient32BitService()

           Try
               clientHyDraw32BitDataService.Open()
               clientHyDraw32BitDataService.OpenConnection_ERPInterface(OERPExcelPath)
           Catch ex As Exception
               If Not clientHyDraw32BitDataService Is Nothing Then clientHyDraw32BitDataService.Abort()
               ' This compares the exact simple type name. These two types get the
               ' restart-service message, and every other type, including subclasses, gets the
               ' generic one.
               If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then
                   MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), , "ERP Interface")
               Else
                   MsgBox(oResManager.GetString("Error") & ex.Message)
               End If
           End Try

           ' The client is returned even when opening failed, so a later call on it relies on
           ' ReadExcel's Try.
           Return clientHyDraw32BitDataService
       End Function

       Public Sub New(ByVal oERPPath As String)
           OERPExcelPath = oERPPath
           If UseWCFService() Then
               clientHyDraw32BitDataService = HyDrawDataServiceClientConfigurator.GetConfiguredClient32BitService()

               Try
                   clientHyDraw32BitDataService.Open()
                   ' The constructor opens the ComponentData connection, while a client rebuilt
                   ' by returnClientHyDraw32BitDataService opens the ERPInterface connection.
                   ' Dispose closes the ComponentData one.
                   clientHyDraw32BitDataService.OpenConnection_ComponentData(OERPExcelPath)
               Catch ex As Exception
                   If Not clientHyDraw32BitDataService Is Nothing Then
                       clientHyDraw32BitDataService.Abort()
                       clientHyDraw32BitDataService = Nothing
                   End If
                   ' Connection errors are shown rather than thrown, so the object is still built
                   ' and the next read goes through returnClientHyDraw32BitDataService.
                   If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then
                       MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), , "ERP Interface")
                   Else
                       MsgBox(oResManager.GetString("ErrorComponentData") & ex.Message)
                   End If
               End Try
           Else
               oERPInterface = New HyDrawDataManagerForApp.ERPInterface(OERPExcelPath)
           End If
       End Sub

       ' Implement IDisposable.
       ' Do not make this method Overridable.
       ' A derived class should not be able to override this method.
       Public Overloads Sub Dispose() Implements IDisposable.Dispose
           Dispose(True)
           ' This object will be cleaned up by the Dispose method.
           ' Therefore, you should call GC.SupressFinalize to
           ' take this object off the finalization queue
           ' and prevent finalization code for this object
           ' from executing a second time.
           GC.SuppressFinalize(Me)
       End Sub

       ' Dispose(ByVal disposing As Boolean) executes in two distinct scenarios.
       ' If disposing equals true, the method has been called directly
       ' or indirectly by a user's code. Managed and unmanaged resources
       ' can be disposed.
       ' If disposing equals false, the method has been called by the
       ' runtime from inside the finalizer and you should not reference
       ' other objects. Only unmanaged resources can be disposed.
       Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
           ' Check to see if Dispose has already been called.
           If Not Me.disposed Then
               ' If disposing equals true, dispose all managed
               ' and unmanaged resources.
               If disposing Then
                   ' Dispose managed resources.
                   If UseWCFService() Then
                       If Not clientHyDraw32BitDataService Is Nothing Then
                           Try
                               ' Errors are swallowed so that Close below is still tried.
                               clientHyDraw32BitDataService.CloseConnection_ComponentData()
                           Catch ex As Exception
                           Finally
                               ' A Faulted or Closed client is not closed, only dropped.
                               If clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created Or clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened Then
                                   clientHyDraw32BitDataService.Close()
                               End If
                           End Try
                       End If
                   End If
                   clientHyDraw32BitDataService = Nothing

                   Me.disposed = True
               End If
           End If

           ' This runs outside the disposed check and whatever the value of disposing. Clearing
           ' the field is what stops a second call from disposing it again.
           If Not oERPInterface Is Nothing Then
               oERPInterface.Dispose()
               oERPInterface = Nothing
           End If
       End Sub
   End Class
