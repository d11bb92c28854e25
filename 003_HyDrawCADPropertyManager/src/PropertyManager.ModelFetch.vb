Imports System.Collections.ObjectModel
Imports HyDrawCAD2022_Utility.CUtility
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawSystem
Imports HyDrawCAD_CommonFunctions.CCommonFunction
Imports HyDrawCAD_ObjectsManager.HyDrawObjectsManager
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application

Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

#Region "Model Fucntion"

    ''' <summary>
    ''' Refreshes the selected item's model data from the component library and writes the result
    ''' back to its drawing entity, all inside one ProtectedAutoWrite document lock. For a
    ''' component, the component type group picks the source: a motor-pump adapter gets its data
    ''' from PumpMotorAdaptor, and any other component from the FComponentSelect dialog. Both paths
    ''' merge the returned properties into SelectedComp.modeldata, blank the ones the source did not
    ''' return, and may add or replace linked accessories. They then save linked data, re-read it
    ''' from the entity and rebind HyDrawPropertyGrid. Ports go to the FetchPortFromLibrary dialog
    ''' and connections to ConnectionLineSizeForm. While an item is being edited, oDocument.UserData
    ''' can hold a -1 marker under its symbol shape ID, and the shared fields oInitialAccessories
    ''' and oAccessoriesItem are filled only for the length of an accessory update.
    ''' </summary>
    Public Sub ModelDataFetch(ByVal SelectedComp)
        If SelectedComp Is Nothing Then Exit Sub
        ' Drawing settings are re-read on every call, so the DrawingUnit and Application values
        ' passed to the dialogs and data calls match the current document.
        DrgSetting = ReadData(oDocument)


        ' The Using block releases the lock on every exit path, including exceptions thrown by the
        ' dialogs or the data layer.
        Using HyDrawDocLock As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
            If TypeOf SelectedComp Is Component Then
                ' The entity is found through the symbol's ShapeID handle; both component branches
                ' read and write this entity.
                Dim EntityHandle As String = SelectedComp.Symbol.ShapeID
                Dim oHyDrawEnt As Entity = GetEntityFromHandle(EntityHandle)
                ' The group name is trimmed and upper-cased before the comparison, so "
                ' MotorPumpAdapter " also takes the adapter branch.
                If oSymbolProperty.GetComponentTypeGroup(oHyDrawEnt).Trim.ToUpperInvariant = "MOTORPUMPADAPTER" Then
                    ' Pump and motor models and ratings go to CheckPumpANDMotor and then on to
                    ' getpumpmotordata. IsLinkedModelCode and PMmodelcode are read after that call
                    ' to choose which kind of linked data is saved.
                    Dim Pmodel = "", Mmodel = "", PMmodelcode As LinkedDocument = Nothing,
                        Pkw As Double = 0, Mkw As Double = 0, IsLinkedModelCode As Boolean = False
                    If Not CheckPumpANDMotor(oHyDrawEnt, Pmodel, Mmodel, Pkw, Mkw) Then
                    End If

                    ' The resource manager is set on the type before the adapter instance is
                    ' created.
                    HyDrawCAD_DataInterface.PumpMotorAdaptor.SetResourceManager(resManager)
                    Dim oPumpMotorAdaptor As New HyDrawCAD_DataInterface.PumpMotorAdaptor
                    Dim modeldata As ModelData = DirectCast(SelectedComp.ModelData, ModelData)
                    oPumpMotorAdaptor.getpumpmotordata(CStr(SelectedComp.InternalProperties.Item("ComponentType").Value),
                                                       HyDrawLicenceSerialNo, modeldata, DrgSetting.DrawingUnit, _
                                               DrgSetting.Application, Pmodel, Mmodel, Pkw, Mkw, IsEvalVersion, IsLinkedModelCode, PMmodelcode)
                    Dim Fields As New List(Of String)
                    ' Each returned property either overwrites the existing value or, if missing,
                    ' is appended with SortKey equal to the current count, so it sorts last. With
                    ' 5 properties, a new one gets SortKey 5. A missing ModelCodeID is never
                    ' appended. The inner loop only wraps this check and stops through Exit For,
                    ' so when modeldata is empty nothing is merged.
                    For Each oModelispec As PropertySpec In modeldata
                        For i As Integer = 0 To SelectedComp.modeldata.count - 1
                            If SelectedComp.modeldata.PropertyExists(oModelispec.InternalName) = False Then
                                If oModelispec.InternalName.ToUpperInvariant <> "MODELCODEID" Then
                                    oModelispec.SortKey = SelectedComp.modeldata.count
                                    SelectedComp.modeldata.AddProperty(oModelispec)
                                    Fields.Add(oModelispec.InternalName)
                                    Exit For
                                End If
                            Else
                                SelectedComp.modeldata.Item(oModelispec.InternalName).value = oModelispec.value
                                Fields.Add(oModelispec.InternalName)
                                Exit For
                            End If
                        Next
                    Next
                    ' Any property that the library did not return is kept but its value is
                    ' emptied, so no values from the previous model remain. If the old data had
                    ' Pressure and the new data lacks it, Pressure stays in the grid with an empty
                    ' value.
                    For i As Integer = 0 To SelectedComp.modeldata.count - 1
                        If Not Fields.Contains(SelectedComp.modeldata.Item(i).InternalName) Then
                            If SelectedComp.modeldata.Item(i).Value <> "" Then
                                SelectedComp.modeldata.Item(i).Value = ""
                            End If

                        End If
                    Next
                    ' Clears any edit marker for this shape ID that is left in the document user
                    ' data.
                    If oDocument.UserData.ContainsKey(SelectedComp.symbol.shapeid) Then
                        oDocument.UserData.Remove(SelectedComp.symbol.shapeid)
                    End If


                    ' Without a linked model code, the accessories linked in the library to the
                    ' current ModelCode are appended to the component.
                    If Not IsLinkedModelCode Then

                        Dim isinaccessoryerasedorunerased = False

                        Dim objhelper As New HyDrawCAD_DataInterface.ComponentData
                        ' ModelCode is first turned into its ID, and that ID selects the linked
                        ' accessory rows.
                        Dim accessorytable As DataTable = objhelper.GetLinkAccessoryData(objhelper.getModelCodeIDbyModelCode(modeldata.Item("ModelCode").Value))
                        If objhelper IsNot Nothing Then
                            objhelper.Dispose()
                            objhelper = Nothing
                        End If
                        Dim accessories As New Accessories
                        accessories = AddAccessory(accessorytable)
                        ' The linked-accessories dialog is shown only when the library returned at
                        ' least one accessory.
                        If accessories.Count > 0 Then
                            Dim accessoriesform As New HyDrawCAD_DataInterface.FLinkedAccessories
                            accessoriesform.SelectLinkedAccessories(accessories, modeldata.Item("ModelCode").Value, SelectedComp.Application, _
                                                                    DrgSetting.DrawingUnit, False)
                            accessoriesform = Nothing
                        End If
                        ' Existing accessories are captured by NameID before anything is added. A
                        ' Visual Basic Collection throws on a duplicate key, so NameIDs must be
                        ' unique.
                        oInitialAccessories = New Collection
                        oAccessoriesItem = New Collection
                        For Each accessory As Accessory In SelectedComp.Accessories
                            oInitialAccessories.Add(accessory, accessory.NameID)
                        Next

                        ' New accessories are numbered after the existing ones: with 2 existing,
                        ' they become AccessoryID2, AccessoryID3 and so on.
                        Dim accessorycount As Integer = SelectedComp.Accessories.count
                        For i As Integer = 0 To accessories.Count - 1
                            accessories.Item(i).NameID = "AccessoryID" & CStr(accessorycount + i)
                            SelectedComp.Accessories.add(accessories(i))
                        Next
                        ' The combined list is stored on the entity. Item IDs are then assigned
                        ' while the shared collections are still filled, and the collections are
                        ' released right after.
                        oSymbolProperty.SaveAccessories(oHyDrawEnt, SelectedComp.Accessories)
                        AssignItemIDToCompAccessory(oHyDrawEnt.ObjectId, SelectedComp, True, True, isinaccessoryerasedorunerased)
                        oAccessoriesItem = Nothing
                        oInitialAccessories = Nothing
                        ' The model code itself is saved as the entity's linked data.
                        oSymbolProperty.SavelinkedData(oHyDrawEnt, modeldata.Item("ModelCode").Value)

                    Else
                        ' If the adapter returned a linked document, it is wrapped in a
                        ' LinkedDocuments list and saved. If it returned none, the linked data is
                        ' left unchanged.
                        If PMmodelcode IsNot Nothing Then
                            Dim linkeddate As New LinkedData
                            Dim lineddocs As New LinkedDocuments
                            lineddocs.Add(PMmodelcode)
                            linkeddate.LinkedDocuments = lineddocs
                            oSymbolProperty.SavelinkedData(oHyDrawEnt, linkeddate)
                        End If

                    End If


                    ' Linked data is read back from the entity, so the grid shows what was
                    ' actually stored.
                    SelectedComp.LinkedData = oSymbolProperty.ReadLinkedData(oHyDrawEnt)
                    HyDrawPropertyGrid.SelectedObject = SelectedComp
                    ' The final accessory count tells this call which accessory IDs and balloons
                    ' are no longer in use.
                    oSymbolProperty.DeleteUnusedAccessoryIDAndBalloon(oHyDrawEnt.Id, SelectedComp.Accessories.count)


                Else
                    Dim SComp As Component = SelectedComp
                    HyDrawCAD_DataInterface.FComponentSelect.SetResourceManager(resManager)
                    Dim componentselect As New HyDrawCAD_DataInterface.FComponentSelect
                    Dim LinkAccessories As Boolean, KeepAccessories As Boolean
                    Dim com As Boolean = False
                    Dim LinkedDocument As LinkedDocument = Nothing
                    Dim isadvanceport As Boolean = False
                    ' Subsystem entities are passed to the selection dialog as advanced ports.
                    If oSymbolProperty.IsValidSubSystem(oHyDrawEnt) Then
                        isadvanceport = True
                    End If

                    ' LinkAccessories, KeepAccessories, com and LinkedDocument come back from the
                    ' dialog and steer the steps below. A Nothing result skips every change to
                    ' this component.
                    Dim mk As ModelData = componentselect.SelectComponent(SComp, DrgSetting.DrawingUnit, LinkAccessories, KeepAccessories,
                                                                          com, LinkedDocument, HyDrawLicenceSerialNo, HyDrawVersionNo, _
                                                                          isadvanceport, IsEvalVersion)
                    If Not mk Is Nothing Then
                        Dim Fields As New List(Of String)
                        ' A -1 marker is set under the shape ID while the selected data is merged,
                        ' and it is removed once the merge is done.
                        If oDocument.UserData.Item(SelectedComp.symbol.shapeid) Is Nothing Then
                            oDocument.UserData.Add(SelectedComp.symbol.shapeid, -1)
                        End If

                        ' Uses the same merge rules as the adapter branch: overwrite or append,
                        ' skip ModelCodeID. Selected data is still merged when modeldata is empty.
                        For Each oModelispec As PropertySpec In mk
                            For i As Integer = 0 To Math.Max(SelectedComp.modeldata.count - 1, 0)
                                If SelectedComp.modeldata.PropertyExists(oModelispec.InternalName) = False Then
                                    If oModelispec.InternalName.ToUpperInvariant <> "MODELCODEID" Then
                                        oModelispec.SortKey = SelectedComp.modeldata.count
                                        SelectedComp.modeldata.AddProperty(oModelispec)
                                        Fields.Add(oModelispec.InternalName)
                                        Exit For
                                    End If
                                Else
                                    SelectedComp.modeldata.Item(oModelispec.InternalName).value = oModelispec.value
                                    Fields.Add(oModelispec.InternalName)
                                    Exit For
                                End If
                            Next
                        Next
                        For i As Integer = 0 To SelectedComp.modeldata.count - 1
                            If Not Fields.Contains(SelectedComp.modeldata.Item(i).InternalName) Then
                                If SelectedComp.modeldata.Item(i).Value <> "" Then
                                    SelectedComp.modeldata.Item(i).Value = ""
                                End If

                            End If
                        Next

                        If oDocument.UserData.ContainsKey(SelectedComp.symbol.shapeid) Then
                            oDocument.UserData.Remove(SelectedComp.symbol.shapeid)
                        End If

                        ' Accessory linking runs only if the dialog asked for it. Otherwise the
                        ' component's accessories stay untouched.
                        If LinkAccessories Then
                            Dim isinaccessoryerasedorunerased = False
                            Dim objhelper As New HyDrawCAD_DataInterface.ComponentData
                            Dim accessorytable As DataTable = objhelper.GetLinkAccessoryData(objhelper.getModelCodeIDbyModelCode(mk.Item("ModelCode").Value))
                            If objhelper IsNot Nothing Then
                                objhelper.Dispose()
                                objhelper = Nothing
                            End If
                            Dim accessories As New Accessories
                            accessories = AddAccessory(accessorytable)
                            If accessories.Count > 0 Then
                                Dim accessoriesform As New HyDrawCAD_DataInterface.FLinkedAccessories
                                accessoriesform.SelectLinkedAccessories(accessories, mk.Item("ModelCode").Value, SelectedComp.Application, DrgSetting.DrawingUnit, False)
                                accessoriesform = Nothing
                            End If
                            oInitialAccessories = New Collection
                            oAccessoriesItem = New Collection
                            For Each accessory As Accessory In SelectedComp.Accessories
                                oInitialAccessories.Add(accessory, accessory.NameID)
                            Next

                            ' Keep mode appends the library accessories after the existing ones,
                            ' continuing the AccessoryID numbering.
                            If LinkAccessories And KeepAccessories Then
                                Dim accessorycount As Integer = SelectedComp.Accessories.count
                                For i As Integer = 0 To accessories.Count - 1
                                    accessories.Item(i).NameID = "AccessoryID" & CStr(accessorycount + i)

                                    SelectedComp.Accessories.add(accessories(i))


                                Next

                            ElseIf LinkAccessories And Not KeepAccessories Then
                                ' Replace mode first updates the part-list table for each old
                                ' accessory, using the entity handle and the accessory NameID. It
                                ' then numbers the new set from AccessoryID0.
                                isinaccessoryerasedorunerased = True
                                For Each accessory As Accessory In SelectedComp.Accessories
                                    UpdatePartListTableForErased(CStr(oHyDrawEnt.ObjectId.Handle.Value), accessory.NameID)

                                Next
                                SelectedComp.Accessories.RemoveAll()
                                For i As Integer = 0 To accessories.Count - 1

                                    accessories.Item(i).NameID = "AccessoryID" & CStr(i)

                                    SelectedComp.Accessories.add(accessories(i))


                                Next
                                ' The initial snapshot is emptied, so the item-ID assignment sees
                                ' no old accessories once they have been replaced.
                                oInitialAccessories = New Collection

                            End If
                            oSymbolProperty.SaveAccessories(oHyDrawEnt, SelectedComp.Accessories)

                            AssignItemIDToCompAccessory(oHyDrawEnt.ObjectId, SelectedComp, True, True, isinaccessoryerasedorunerased)
                            oAccessoriesItem = Nothing
                            oInitialAccessories = Nothing
                        End If

                        ' Without com, the model code is saved as linked data. With com, the
                        ' returned linked document is saved instead, if the dialog returned one.
                        If Not com Then
                            oSymbolProperty.SavelinkedData(oHyDrawEnt, mk.Item("ModelCode").Value)
                        Else
                            If LinkedDocument IsNot Nothing Then
                                Dim linkeddate As New LinkedData
                                Dim lineddocs As New LinkedDocuments
                                lineddocs.Add(LinkedDocument)
                                linkeddate.LinkedDocuments = lineddocs
                                oSymbolProperty.SavelinkedData(oHyDrawEnt, linkeddate)
                            End If

                        End If

                        ' Linked data is re-read from the entity, and the grid is then rebound and
                        ' stale accessory IDs are pruned, as in the adapter branch.
                        SelectedComp.LinkedData = oSymbolProperty.ReadLinkedData(oHyDrawEnt)
                        HyDrawPropertyGrid.SelectedObject = SelectedComp
                        oSymbolProperty.DeleteUnusedAccessoryIDAndBalloon(oHyDrawEnt.Id, SelectedComp.Accessories.count)

                    End If
                End If
                ' Runs for both component branches, even when the selection dialog was cancelled.
                UpdateActiveHyDrawSystem(oHyDrawEnt.ObjectId)
            ElseIf TypeOf SelectedComp Is Port Then
                FetchPortFromLibrary.SetResourceManager(resManager)
                Dim portlibrary As FetchPortFromLibrary = New FetchPortFromLibrary(SelectedComp, HyDrawPropertyGrid, _
                                                                                   DrgSetting.DrawingUnit)
                ' The dialog is modal and gets the property grid along with the port, so any grid
                ' refresh for ports happens inside it.
                AcadApp.ShowModalDialog(portlibrary)
                portlibrary.Dispose()
                portlibrary = Nothing


            ElseIf TypeOf SelectedComp Is Connection Then
                ' The -1 marker is set only if it is absent, so one already present is kept and
                ' reused.
                If oDocument.UserData.Item(SelectedComp.symbol.shapeid) Is Nothing Then
                    oDocument.UserData.Add(SelectedComp.symbol.shapeid, -1)
                End If
                ConnectionLineSizeForm(SelectedComp)

                ' The marker is removed without checking, after the connection form returns.
                oDocument.UserData.Remove(SelectedComp.symbol.shapeid)

            End If


        End Using

    End Sub
#End Region

End Class
