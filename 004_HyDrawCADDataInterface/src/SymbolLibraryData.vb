Imports System.ServiceModel
Imports HyDrawCAD_DataInterface.HyDraw32BitDataService
Imports HyDrawDataManagerForApp

''' <summary>
''' Wraps symbol-library operations so that callers need not know the backend. The operations
''' from EditMenuItem to AddMenuItem send each call through UseWCFService() to either the 32-bit
''' data service client or the local LibrariesData object. The operations from SearchSymbols
''' onward always call the local object.
''' </summary>
Public Class SymbolLibraryData
    Implements IDisposable

    ''' <summary>
    ''' Local library object, created only in the constructor's non-service branch; in service
    ''' mode it stays Nothing until Dispose clears it.
    ''' </summary>
    Dim oLibraryData As LibrariesData

    ''' <summary>
    ''' Title for the connection-failure message box; the other error boxes are shown without a
    ''' caption.
    ''' </summary>
    Const msgCaption As String = "HyDraw Data Manager"

    ''' <summary>
    ''' Service client, created in the constructor and replaced by
    ''' returnClientHyDraw32BitDataService whenever its channel is not usable; callers should
    ''' always reach it through that method rather than this field.
    ''' </summary>
    Dim clientHyDraw32BitDataService As HyDrawCAD80032BitDataServiceClient
    ''' <summary>
    ''' Kept so that a rebuilt or newly opened client can call OpenConnection_LibrariesData
    ''' again with the same library path the constructor received.
    ''' </summary>
    Dim providedLibraryPath As String

    ''' <summary>
    ''' Shared across all instances, so the reset done by checkDisplayOrderFunction happens only
    ''' for the first instance created in the process.
    ''' </summary>
    Public Shared CheckDisplayOrder As Boolean = False
    Private oResManager As VestLocalization.ResManager

    ''' <summary>
    ''' The first instance resets the display-order check, then the constructor binds to one
    ''' backend. In service mode a failed open is reported in a message box but not rethrown, so
    ''' construction still succeeds and the client is retried on first use.
    ''' </summary>
    Public Sub New(ByVal libraryDataPath As String)
        checkDisplayOrderFunction()
        oResManager = New VestLocalization.ResManager
        ' The utility object supplies DataPath, which both backends need as a second path next
        ' to the library path.
        Dim d As New HyDrawCAD2022_Utility.CUtility
        If UseWCFService() Then
            clientHyDraw32BitDataService = HyDrawDataServiceClientConfigurator.GetConfiguredClient32BitService()
            Try
                ' The channel must be opened before OpenConnection_LibrariesData, which tells
                ' the service which library database to work on for this client.
                clientHyDraw32BitDataService.Open()
                clientHyDraw32BitDataService.OpenConnection_LibrariesData(libraryDataPath, d.DataPath.ToString())
            Catch ex As Exception
                If clientHyDraw32BitDataService IsNot Nothing Then clientHyDraw32BitDataService.Abort()

                ' Matching is done on the exact type name, so derived exception types fall
                ' into the generic branch and get the raw message.
                If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then
                    MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, msgCaption)
                Else
                    MsgBox(oResManager.GetString("Error") & ex.Message)
                End If
            End Try
        Else
            ' Local mode: the database object is created immediately, so any failure here
            ' propagates out of the constructor.
            oLibraryData = New LibrariesData(libraryDataPath, d.DataPath.ToString(), d, 0)
        End If
        ' Stored after either branch, even when the service connection failed, so that later
        ' reconnects have a path to use.
        Me.providedLibraryPath = libraryDataPath
        d = Nothing
    End Sub

    ''' <summary>
    ''' Runs only while the shared flag is False. It clears LibrariesData.IsDisplayOrderChecked
    ''' once and then sets the flag, so later instances leave that check state alone.
    ''' </summary>
    Public Sub checkDisplayOrderFunction()
        If CheckDisplayOrder = False Then
            LibrariesData.IsDisplayOrderChecked = False
            CheckDisplayOrder = True
        End If
    End Sub

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Cleanup runs once; the flag is set at the end regardless of which branch ran.
        If Not Me.disposedValue Then
            If disposing Then
                ' Service mode tells the service to release its library connection first, then
                ' closes the channel; errors from CloseConnection_LibrariesData are swallowed
                ' so the channel close still happens.
                If UseWCFService() Then
                    If clientHyDraw32BitDataService IsNot Nothing Then
                        Try
                            clientHyDraw32BitDataService.CloseConnection_LibrariesData()
                        Catch ex As Exception
                        Finally
                            ' Close is attempted only in Created or Opened state, because
                            ' closing a channel in another state such as Faulted raises an
                            ' exception.
                            If (clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created Or clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened) Then
                                clientHyDraw32BitDataService.Close()
                            Else
                                clientHyDraw32BitDataService.Abort()
                            End If
                        End Try
                    End If
                Else
                    oLibraryData.Dispose()
                End If

                ' Both fields are cleared in either mode so no reference to the service client
                ' or library object remains after disposal.
                clientHyDraw32BitDataService = Nothing
                oLibraryData = Nothing
            Else
                ' With disposing False only the local library object is released; the service
                ' client is not touched.
                oLibraryData.Dispose()
                oLibraryData = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Full cleanup has already run, so the runtime is told not to finalize this object.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Returns a client ready for a call. An Opened client is reused as is. A Created client is
    ''' opened and bound to the library. A Faulted client is aborted, and a Closed or otherwise
    ''' unusable client is dropped; in both cases control falls through to build a fresh
    ''' configured client. If opening that fresh client fails, the user sees a message but the
    ''' client is still returned, so the caller's own Try catches the resulting call failure.
    ''' </summary>
    Public Function returnClientHyDraw32BitDataService() As HyDrawCAD80032BitDataServiceClient
        Try
            If clientHyDraw32BitDataService IsNot Nothing Then
                If clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened Then
                    Return clientHyDraw32BitDataService
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created Then
                    ' A Created client has never sent anything, so it needs both the channel
                    ' open and the library connection before its first operation.
                    clientHyDraw32BitDataService.Open()

                    Dim d As New HyDrawCAD2022_Utility.CUtility
                    clientHyDraw32BitDataService.OpenConnection_LibrariesData(Me.providedLibraryPath, d.DataPath.ToString())
                    d = Nothing

                    Return clientHyDraw32BitDataService
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Faulted Then
                    ' Abort is the only way out of Faulted; execution then continues below to
                    ' replace the client.
                    clientHyDraw32BitDataService.Abort()
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Closed Then
                    clientHyDraw32BitDataService = Nothing
                End If
            End If
        Catch ex As Exception
            ' An error while reusing the existing client is shown to the user and then handled
            ' like an unusable client, by building a new one.
            MsgBox(oResManager.GetString("Error") & ex.Message)
            If clientHyDraw32BitDataService IsNot Nothing Then
                clientHyDraw32BitDataService.Abort()
            End If
        End Try
        ' Every path that did not return above ends here, e.g. Faulted → Abort → new client →
        ' Open → OpenConnection_LibrariesData.
        clientHyDraw32BitDataService = Nothing
        clientHyDraw32BitDataService = HyDrawDataServiceClientConfigurator.GetConfiguredClient32BitService()
        Try
            clientHyDraw32BitDataService.Open()
            Dim d As New HyDrawCAD2022_Utility.CUtility
            clientHyDraw32BitDataService.OpenConnection_LibrariesData(Me.providedLibraryPath, d.DataPath.ToString())
            d = Nothing
        Catch ex As Exception
            If clientHyDraw32BitDataService IsNot Nothing Then clientHyDraw32BitDataService.Abort()
            ' Same error handling as the constructor: a protocol or missing-endpoint failure
            ' asks the user to restart the service, and anything else shows the raw message.
            If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then
                MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, msgCaption)
            Else
                MsgBox(oResManager.GetString("Error") & ex.Message)
            End If
        End Try
        Return clientHyDraw32BitDataService
    End Function

    ''' <summary>
    ''' This method and the ones through AddMenuItem share one pattern. A service failure is
    ''' caught, shown in a message box, and turned into a neutral result: False, Nothing or 0.
    ''' Local-mode exceptions are not caught here.
    ''' </summary>
    Public Function EditMenuItem(ByVal NodeID As Integer, ByVal NodeName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().EditMenuItem(NodeID, NodeName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oLibraryData.EditMenuItem(NodeID, NodeName)
        End If
    End Function

    ''' <summary>
    ''' IsSubSystem is passed only to the local library; the service operation receives just the
    ''' symbol name.
    ''' </summary>
    Public Function UpdateDateModified(ByVal SymbolName As String, Optional ByVal IsSubSystem As Boolean = False) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().UpdateDateModified(SymbolName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oLibraryData.UpdateDateModified(SymbolName, IsSubSystem)
        End If
    End Function


    ''' <summary>
    ''' Returns Nothing when the service call fails, so callers must check for Nothing before
    ''' reading rows.
    ''' </summary>
    Public Function GetMenuData() As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().GetMenuData()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLibraryData.GetMenuData
        End If
    End Function

    ''' <summary>
    ''' The two backends use different operations: GetPageData on the service and GetPageDataNew
    ''' locally.
    ''' </summary>
    Public Function GetPageData(ByVal NodeID As Integer) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().GetPageData(NodeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLibraryData.GetPageDataNew(NodeID)
        End If
    End Function

    Public Function GetSymbolDetailsByDrawingName(ByVal oDrawingName As String) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().GetSymbolDetailsByDrawingName(oDrawingName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLibraryData.GetSymbolDetailsByDrawingName(oDrawingName)
        End If
    End Function

    ''' <summary>
    ''' Returns False on a service failure, which callers cannot tell apart from the service
    ''' itself returning False.
    ''' </summary>
    Public Function AddNewSymbolData(ByVal DrawingName As String, ByVal NodeID As Integer, ByVal path As String, ByVal compType As String, ByVal symbolType As String, ByVal IsStackable As Boolean) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().AddNewSymbolData(DrawingName, NodeID, path, compType, symbolType, IsStackable)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oLibraryData.AddNewSymbolData(DrawingName, NodeID, path, compType, symbolType, IsStackable)
        End If
    End Function

    ''' <summary>
    ''' The overload with NodeID maps to a separate service operation,
    ''' IsMenuItemExist_withNodeID.
    ''' </summary>
    Public Function IsMenuItemExist(ByVal ParentNodeID As Integer, ByVal NodeID As Integer, ByVal NodeName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().IsMenuItemExist_withNodeID(ParentNodeID, NodeID, NodeName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oLibraryData.IsMenuItemExist(ParentNodeID, NodeID, NodeName)
        End If
    End Function

    Public Function IsMenuItemExist(ByVal ParentNodeID As Integer, ByVal NodeName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().IsMenuItemExist(ParentNodeID, NodeName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oLibraryData.IsMenuItemExist(ParentNodeID, NodeName)
        End If
    End Function

    Public Sub DeleteFolderAndSymbol(ByVal FolderID As Integer, ByVal SymbolLibraryPath As String)
        If UseWCFService() Then
            Try
                returnClientHyDraw32BitDataService().DeleteFolderAndSymbol(FolderID, SymbolLibraryPath)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
            End Try
        Else
            oLibraryData.DeleteFolderAndSymbol(FolderID, SymbolLibraryPath)
        End If
    End Sub

    ''' <summary>
    ''' The SymbolLibrary argument reaches only the local library; the service gets the same two
    ''' arguments as the shorter overload.
    ''' </summary>
    Public Sub DeleteFolderAndSymbol(ByVal FolderID As Integer, ByVal SymbolLibraryPath As String, ByVal SymbolLibrary As String)
        If UseWCFService() Then
            Try
                returnClientHyDraw32BitDataService().DeleteFolderAndSymbol(FolderID, SymbolLibraryPath)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
            End Try
        Else
            oLibraryData.DeleteFolderAndSymbol(FolderID, SymbolLibraryPath, SymbolLibrary)
        End If
    End Sub

    Public Function DeleteSymbolDrawingName(ByVal strDrawingName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().DeleteSymbolDrawingName(strDrawingName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oLibraryData.DeleteSymbolDrawingName(strDrawingName)
        End If
    End Function

    ''' <summary>
    ''' On service failure this returns 0, so callers need to treat 0 as "no ID" rather than a
    ''' real node.
    ''' </summary>
    Public Function GetMenuItemID(ByVal ParentNodeID As Integer, ByVal NodeName As String) As Integer
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().GetMenuItemID(ParentNodeID, NodeName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try
        Else
            Return oLibraryData.GetMenuItemID(ParentNodeID, NodeName)
        End If
    End Function

    Public Function AddMenuItem(ByVal ParentNodeID As Integer, ByVal NodeName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().AddMenuItem(ParentNodeID, NodeName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oLibraryData.AddMenuItem(ParentNodeID, NodeName)
        End If
    End Function

    ''' <summary>
    ''' From here on, every member calls the local library object directly, with no backend
    ''' choice and no error handling, so exceptions reach the caller.
    ''' </summary>
    Public Function SearchSymbols(ByVal ComponentTypeID() As Integer) As DataTable
        Return oLibraryData.SearchSymbols(ComponentTypeID)
    End Function

    Public Function GetManuDataWithComponentType(ByVal ComponentTypeID() As Integer) As DataTable
        Return oLibraryData.GetCompleteManuDataWithComponentType(ComponentTypeID)
    End Function

    Public Function GetDwgNameandPathbyCompID(ByVal ComponentTypeIDs As Collection) As DataTable
        Return oLibraryData.GetDwgNameAndPathbyCompID(ComponentTypeIDs)
    End Function

    Public Function GetDwgNameandPathbyCompID(ByVal ComponentTypeID As Integer) As DataTable
        Return oLibraryData.GetDwgNameAndPathbyCompID(ComponentTypeID)
    End Function

    Public Function GetComponentTypeIDsUsed() As DataTable
        Return oLibraryData.GetComponentTypeIDsUsed()
    End Function

    Public Function GetComponentTypeIDFromNode(ByVal NodeID As Integer) As DataTable
        Return oLibraryData.GetComponentTypeIDFromNode(NodeID)
    End Function

    ''' <summary>
    ''' The Integer result is the local library's return value, passed through unchanged.
    ''' </summary>
    Public Function UpdateDisplayOrder(ByVal DrawingOrder As Integer, ByVal oDrawingName As String) As Integer
        Return oLibraryData.UpdateDisplayOrder(DrawingOrder, oDrawingName)
    End Function

    Public Function UpdateSymbolFolder(ByVal SymbolName As String, ByVal Node As String) As Boolean
        Return oLibraryData.UpdateSymbolFolder(SymbolName, Node)
    End Function

    Public Sub ChangeParentFolder(ByVal NewParentID As String, ByVal NodeID As String)
        oLibraryData.ChangeParentFolder(NewParentID, NodeID)
    End Sub

    ''' <summary>
    ''' The order change is done entirely by the local library given the two node IDs; nothing
    ''' is checked here.
    ''' </summary>
    Public Sub ChangeNodeOrder(ByVal FirstNodeID As Integer, ByVal SecondNodeID As Integer)
        oLibraryData.ChangeNodeOrder(FirstNodeID, SecondNodeID)
    End Sub

    Public Function GetSymbolNodeID(ByVal oDrawingName As String) As Integer
        Return oLibraryData.GetSymbolNodeID(oDrawingName)
    End Function

    Public Function UpdateSymbolPropery(ByVal SymbolName As String, ByVal ComponentType As String, ByVal Application As String, ByVal IsStackable As Boolean) As Boolean
        Return oLibraryData.UpdateSymbolPropery(SymbolName, ComponentType, Application, IsStackable)
    End Function

    Public Function FetchDataTablebyDrawingNames(ByVal dwgsList As Collection) As DataTable
        Return oLibraryData.FetchDataTablebyDrawingNames(dwgsList)
    End Function

    Public Function GetCountByDrawingName(ByVal newDwgName As String) As Integer
        Return oLibraryData.GetCountByDrawingName(newDwgName)
    End Function

    Public Function GetSymbolListForNodeID(ByVal NodeID As Integer) As DataTable
        Return oLibraryData.GetSymbolListForNodeID(NodeID)
    End Function

    ''' <summary>
    ''' All values, including the dates, sort order and modifier name, are forwarded unchanged
    ''' to the local library.
    ''' </summary>
    Public Function AddNewSymbolDataNew(ByVal DrawingName As String, ByVal NodeID As Integer, ByVal path As String, ByVal ApplicationID As Integer, ByVal ComponentTypeId As Integer, ByVal IsStackable As Boolean, ByVal dateCreated As Date, ByVal dateModified As Date, ByVal SortOrder As Integer, ByVal VESTModified As Date, ByVal ModifiedBy As String) As Boolean
        Return oLibraryData.AddNewSymbolDataNew(DrawingName, NodeID, path, ApplicationID, ComponentTypeId, IsStackable, dateCreated, dateModified, SortOrder, VESTModified, ModifiedBy)
    End Function

    Public Function UpdateNodeID(ByVal NewNodeID As Integer, ByVal OldNodeID As Integer) As Boolean
        Return oLibraryData.UpdateNodeId(NewNodeID, OldNodeID)
    End Function

    ''' <summary>
    ''' Schema check and column insertion are done entirely by the local library object.
    ''' </summary>
    Public Sub CheckMissingColumnAndInsertNew()
        oLibraryData.CheckMissingColumnAndInsertNew()
    End Sub
End Class
