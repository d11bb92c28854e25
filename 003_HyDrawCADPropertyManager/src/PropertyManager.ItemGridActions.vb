Imports System.Data.OleDb
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawControls
Imports HyDrawCAD2022_Utility
Imports HyDrawSystem
Imports HyDrawCAD_DataInterface
Imports HyDrawCAD_ObjectsManager

Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Does nothing unless the grid reports an Accessory. Otherwise it reloads the settings, checks
    ''' write permission, asks for confirmation and only then saves the accessory to the library.
    ''' </summary>
    Private Sub HyDrawPropertyGrid_AccessorySaveButtonClick(sender As Object, e As EventArgs, SelectedItem As Object) Handles HyDrawPropertyGrid.AccessorySaveButtonClick
        If TypeOf SelectedItem Is Accessory Then

            ' Re-read on every click so the drawing unit passed to SaveAccessory matches the
            ' current document.
            DrgSetting = CUtility.ReadData(oDocument)

            Dim lobjwrite As New CUtility
            '''' Check Data Read and Write Permission

            If lobjwrite.CheckDataWritePermission(False) = False Then
                ' Without write permission the handler returns before the confirmation prompt, so
                ' nothing is saved.
                Exit Sub
            End If

            ' Only OK continues; Cancel leaves the library untouched.
            If MsgBox(resManager.GetString("DataWillBeSavedToTheHyDrawLibraryClickOKToContinue"), MsgBoxStyle.OkCancel + MsgBoxStyle.DefaultButton1, Caption) = MsgBoxResult.Ok Then
                Dim lobjComp As New ComponentData
                ' SelectedItem is typed Object, so its Application member is resolved late-bound
                ' at run time.
                lobjComp.SaveAccessory(SelectedItem, SelectedItem.Application, DrgSetting.DrawingUnit)
                If lobjComp IsNot Nothing Then
                    lobjComp.Dispose()
                    lobjComp = Nothing

                End If
            End If

        End If

    End Sub

    Private Sub HyDrawPropertyGrid_ConnectionLineSize(sender As Object, e As System.EventArgs) Handles HyDrawPropertyGrid.ConnectionLineSize
        Call ConnectionLineSizeForm()
    End Sub
    ''' <summary>
    ''' The event handler passes no argument, so the grid's current selection is used. A caller can
    ''' pass a specific object instead.
    ''' </summary>
    Private Sub ConnectionLineSizeForm(Optional SelectedItem As Object = Nothing)
        DrgSetting = CUtility.ReadData(oDocument)

        Dim lobjCn As Object
        If SelectedItem Is Nothing Then
            lobjCn = HyDrawPropertyGrid.SelectedObject
        Else
            lobjCn = SelectedItem
        End If
        If lobjCn IsNot Nothing Then

            If TypeOf lobjCn Is Connection Then
                With CType(lobjCn, Connection)

                    ConnectionLineSize.SetResourceManager(resManager)
                    ' The physical-connection value is read late-bound through the connection's
                    ' Symbol and passed to the dialog with the drawing unit and application from
                    ' the settings.
                    Dim lfrmconnectionlinesize As New ConnectionLineSize(lobjCn, DrgSetting.DrawingUnit, DrgSetting.Application, lobjCn.Symbol.PhysicalConnection.Value)
                    ' ShowModalDialog blocks until the sizing dialog closes, so the reassignment
                    ' below sees any changes it made.
                    Call Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(lfrmconnectionlinesize)
                    lfrmconnectionlinesize.Dispose()
                    lfrmconnectionlinesize = Nothing
                End With

            End If

        End If
        ' Runs even when no dialog was shown or lobjCn is Nothing, which leaves the grid pointing
        ' at the same object again.
        HyDrawPropertyGrid.SelectedObject = lobjCn

        ' These calls pump queued Windows messages so the grid can process the reassignment before
        ' the handler returns.
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub HyDrawPropertyGrid_EditPortConnectionData(sender As Object, e As System.EventArgs) Handles HyDrawPropertyGrid.EditPortConnectionData
        DrgSetting = CUtility.ReadData(oDocument)
        Dim lobjCn As Object = HyDrawPropertyGrid.SelectedObject
        If lobjCn IsNot Nothing Then
            ' The shape ID is read before the type test, so any non-null selection must expose
            ' Symbol.ShapeID, not just Components and Ports.
            Dim lidShape As String = lobjCn.Symbol.ShapeID
            Dim lentity As Entity = GetEntityFromHandle(lidShape)


            If TypeOf lobjCn Is Component Or TypeOf lobjCn Is Port Then
                EditPortConnData.SetResourceManager(resManager)
                Dim lfrmEditPortConnData As New EditPortConnData(lobjCn, lentity, DrgSetting.DrawingUnit)
                Call Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(lfrmEditPortConnData)
                lfrmEditPortConnData.Dispose()
                lfrmEditPortConnData = Nothing
            End If
            ' Runs for every non-null selection, whether or not the port dialog was shown.
            Call HyDrawObjectsManager.UpdateActiveHyDrawSystem(lentity.ObjectId)
        End If
        HyDrawPropertyGrid.SelectedObject = lobjCn
    End Sub
    Private Sub HyDrawPropertyGrid_IncludeInPartListClick(checkedstatus As Boolean) Handles HyDrawPropertyGrid.IncludeInPartListClick

        Dim lobjCn As Object = HyDrawPropertyGrid.SelectedObject
        Dim lboolIncludeAccessoriesToPartList As Boolean = False
        If lobjCn IsNot Nothing Then
            ' The document is locked for writing because the part-list updates change drawing
            ' data. Using releases the lock before the screen update below.
            Using oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
                If HyDrawPropertyGrid.SelectedObjects IsNot Nothing Then
                    DrgSetting = CUtility.ReadData(oDocument)


                    If HyDrawPropertyGrid.SelectedObjects IsNot Nothing Then
                        ' With several objects selected, the accessory question is asked at most
                        ' once, for the first checked object that has accessories. Earlier objects
                        ' in the list are updated with False, and later ones reuse the answer.
                        If HyDrawPropertyGrid.SelectedObjects.Count > 1 Then

                            Dim lboolshowmessage As Boolean = False
                            For lcount As Integer = 0 To HyDrawPropertyGrid.SelectedObjects.Count - 1
                                lobjCn = HyDrawPropertyGrid.SelectedObjects(lcount)
                                If checkedstatus = True AndAlso (lboolshowmessage = False And lobjCn.accessories.count > 0) Then
                                    lboolIncludeAccessoriesToPartList = ExcludeAccessories()
                                    lboolshowmessage = True
                                End If

                                UpdateIncludeInParrtList(lobjCn, checkedstatus, lboolIncludeAccessoriesToPartList)
                            Next

                        Else
                            ' When exactly one object is in SelectedObjects, the grid is
                            ' re-pointed to it and its item is removed from oHydrwSystem by shape
                            ' ID. UpdateIncludeInParrtList is not called on this path.
                            HyDrawPropertyGrid.SelectedObject = lobjCn
                            oHydrwSystem.RemoveItembyID(lobjCn.Symbol.ShapeID)

                        End If
                    Else
                        If checkedstatus = True Then
                            If lobjCn.accessories.count > 0 Then
                                lboolIncludeAccessoriesToPartList = ExcludeAccessories()

                            End If
                        End If
                        lobjCn = HyDrawPropertyGrid.SelectedObject
                        UpdateIncludeInParrtList(lobjCn, checkedstatus, lboolIncludeAccessoriesToPartList)
                    End If

                Else
                    ' DrgSetting is not reloaded on this path, so ExcludeAccessories sees whatever
                    ' settings were last read.
                    If checkedstatus = True Then
                        If lobjCn.accessories.count > 0 Then
                            lboolIncludeAccessoriesToPartList = ExcludeAccessories()

                        End If
                    End If
                    lobjCn = HyDrawPropertyGrid.SelectedObject
                    UpdateIncludeInParrtList(lobjCn, checkedstatus, lboolIncludeAccessoriesToPartList)
                End If
            End Using

            ' Called after the Using block ends, so the redraw happens once the document lock is
            ' released.
            oDocument.Editor.UpdateScreen()
        End If
    End Sub


    ''' <summary>
    ''' Returns the flag passed on as "include accessories". When the settings suppress the dialog,
    ''' the stored ExcludeAccessories value is returned directly. Otherwise the dialog's Yes gives
    ''' True and any other result gives False.
    ''' </summary>
    Private Function ExcludeAccessories() As Boolean
        Try
            If DrgSetting.ShowExcludeAccDialog = False Then
                Return DrgSetting.ExcludeAccessories

            Else
                FExcludeAccessories.SetResourceManager(resManager)
                Using lfrm As New FExcludeAccessories(DrgSetting)

                ' The settings are saved on both outcomes, so whatever the dialog changed in
                ' DrgSetting is kept.
                If lfrm.ShowDialog = DialogResult.Yes Then
                    CUtility.SaveData(DrgSetting, oDocument)

                    Return True
                Else
                    CUtility.SaveData(DrgSetting, oDocument)
                    Return False
                End If
                End Using


            End If



        Catch ex As System.Exception
            ' Any exception, including from the dialog or the save, is treated as a No answer.
            Return False
        End Try
    End Function
End Class
