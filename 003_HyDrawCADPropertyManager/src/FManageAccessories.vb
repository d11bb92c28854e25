Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports HyDrawSystem
Imports VestLocalization
Imports HyDrawCAD2022_Utility
Imports HyDrawCAD_InsertSymbol
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_DataInterface
''' <summary>
''' Edits a working copy of the selected component's accessories and writes the result to the
''' drawing only when OK is pressed. At load the component's accessories go into oAccessories, and
''' each grid row keeps its accessory in its Tag; the selected row drives the item-ID box and the
''' model, document and CAD-file panels. The handlers change only in-memory objects and set the
''' Is…Edited/Added/Deleted flags. BtnOk_Click reads those flags and saves through SymbolProperty to
''' the symbol entity found from the component's ShapeID. Cancel or closing without OK resets
''' properties from their InitalValue and reloads linked data from the entity, so these flags must
''' be set whenever something changes.
''' </summary>
Public Class FManageAccessories
    Private resManager As ResManager
    Private oDocument As Document
    ''' <summary>
    ''' The component whose Symbol.ShapeID names the drawing entity. Its Accessories collection is
    ''' what gets saved and, on cancel, reverted; the grid works on oAccessories instead.
    ''' </summary>
    Private SelectedComponent As ComponentBase
    ''' <summary>
    ''' Working collection that the grid mirrors. Add, delete and fetch change it first, and
    ''' UpdatedDeletedAccessory later matches the component's accessories against it by reference
    ''' identity.
    ''' </summary>
    Private oAccessories As Accessories
    Private DrgSetting As HyDrawCAD2022_Utility.Settings
    Private oSymbolProperty As HyDrawCAD_InsertSymbol.SymbolProperty
    ''' <summary>
    ''' Change flags. Each flag selects one save step in BtnOk_Click and one revert step on cancel.
    ''' A change made without setting its flag is neither saved nor reverted.
    ''' </summary>
    Private IsAccessoryAdded As Boolean = False
    Private IsAccessoryDeleted As Boolean = False
    Private IsAccessoryEdited As Boolean = False
    Private IsLinkedFilesEdited As Boolean = False
    Private IsItemIDEdited As Boolean = False
    ''' <summary>
    ''' Set only after every OK step has run without throwing, so that FormClosing skips the
    ''' reverts.
    ''' </summary>
    Private OkClicked As Boolean = False
    Private SearchCriteriaSettings As HyDrawCAD_Settings.SearchCriteria
    ''' <summary>
    ''' Chooses which ModelData key fills grid column 1: "ModelCode" when True and "PartNumber" when
    ''' False. PropertyGrid_PropertyValueChanged uses the same choice to know which edits to mirror
    ''' into the grid.
    ''' </summary>
    Private SearchByModelCode As Boolean = True

    ''' <summary>
    ''' Expects an object that is a ComponentBase. Because CType throws on any other type, the form
    ''' cannot be built for anything else. It also takes the active document and reads the drawing
    ''' settings once; BtnFetch_Click reads the settings again later.
    ''' </summary>
    Public Sub New(ByVal SelectedComp As Object)
        InitializeComponent()
        oDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        resManager = New ResManager
        DrgSetting = CUtility.ReadData(oDocument)
        oSymbolProperty = New SymbolProperty(oDocument)
        oAccessories = New Accessories()
        SelectedComponent = CType(SelectedComp, ComponentBase)
        ' Replaces control texts with localized strings before the search criteria are read, so
        ' the grid header can still be changed to the localized PartNumber text in
        ' PopulateModelCodes.
        resManager.UpdateFromResourceFile(Controls, Me.Text)
        ReadSearchCriteria()
        ' The comparison ignores case. For example, "PartNumber" becomes "PARTNUMBER", so part
        ' numbers are shown. When the criteria file is missing, ReadSearchCriteriaXmlFile sets the
        ' settings to Nothing and model codes stay in use.
        If SearchCriteriaSettings IsNot Nothing AndAlso SearchCriteriaSettings.SearchUsing.ToUpperInvariant.Equals("PARTNUMBER") Then
            SearchByModelCode = False
        End If
    End Sub

    ''' <summary>
    ''' Runs for every close, including OK, the Cancel button and the window's close box. Reverts
    ''' happen only when OK did not finish. After a Cancel click this handler repeats the reverts
    ''' BtnCancel_Click already ran, because OkClicked is still False.
    ''' </summary>
    Private Sub FManageAccessories_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not OkClicked Then
            If IsAccessoryEdited Or IsItemIDEdited Then RevertEditedPropertyChanges()
            If IsLinkedFilesEdited Then RevertLinkedFilesChanges()
        End If

        ' The window position is saved on every close, whatever the result. Load restores it and
        ' Shown may then adjust it for the current screen.
        My.Settings.EditAccessoriesLocation = Me.Location
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' The handler is attached to the inner propgrid because model-data edits are made there and
    ''' not through a form-level event. The fetch and delete buttons on the linked-file panels start
    ''' disabled, and PopulateAccessoriesData turns fetch back on once an accessory is selected.
    ''' </summary>
    Private Sub FManageAccessories_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler EditModelproperties.propgrid.PropertyValueChanged, AddressOf PropertyGrid_PropertyValueChanged

        EditDocuments.FetchButtonEnabled = False
        EditCADFiles.FetchButtonEnabled = False
        EditDocuments.DeleteButtonEnabled = False
        EditCADFiles.DeleteButtonEnabled = False

        ' oAccessories must be filled before PopulateModelCodes, which builds the grid rows from
        ' it.
        For Each oAccessory As Accessory In SelectedComponent.Accessories
            oAccessories.Add(oAccessory)
        Next
        Me.Location = My.Settings.EditAccessoriesLocation

        SetToolTip()
        PopulateModelCodes()
    End Sub

    Private Sub SetToolTip()
        ToolTip1.SetToolTip(BtnAddNew, resManager.GetString("AddNew"))
        ToolTip1.SetToolTip(BtnDelete, resManager.GetString("DeleteSelectedItem"))
        ToolTip1.SetToolTip(BtnFetch, resManager.GetString("SelectFromLibrary"))

    End Sub
    Private Sub PopulateModelCodes()

        ' Column 1 is the ModelCode column from the designer. In part-number mode only its header
        ' text changes, so the column still exists at index 1 and keeps its name.
        If SearchByModelCode = False Then
            DGVItem.Columns(1).HeaderText = resManager.GetString("PartNumber")
        End If

        ' Builds one row per accessory in collection order. Grid row i and oAccessories(i)
        ' therefore refer to the same accessory, which the ID loops in the add and fetch handlers
        ' rely on when they index by row number.
        For Each oAccessory As Accessory In oAccessories
            Dim iRw As Integer = DGVItem.Rows.Add()
            DGVItem.Rows(iRw).Cells(0).Value = oAccessory.ItemID.Value
            If SearchByModelCode = True Then
                DGVItem.Rows(iRw).Cells(1).Value = oAccessory.ModelData("ModelCode").Value
            Else
                ' Part-number mode shows "N/A" when the property exists but holds Nothing, and
                ' leaves the cell empty when the property is missing.
                If oAccessory.ModelData.PropertyExists("PartNumber") Then
                    If Not oAccessory.ModelData("PartNumber").Value Is Nothing Then
                        DGVItem.Rows(iRw).Cells(1).Value = oAccessory.ModelData("PartNumber").Value
                    Else
                        DGVItem.Rows(iRw).Cells(1).Value = "N/A"
                    End If
                End If
            End If

            DGVItem.Rows(iRw).Tag = oAccessory
        Next
        PopulateAccessoriesData()
    End Sub

    ''' <summary>
    ''' Every model-data change sets IsAccessoryEdited, including changes that do not touch the
    ''' grid. The changed label is compared with the localized resource text because the property
    ''' grid shows localized labels; only the column that is on display gets copied into the
    ''' selected row.
    ''' </summary>
    Private Sub PropertyGrid_PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)
        IsAccessoryEdited = True
        If SearchByModelCode = True Then
            If e.ChangedItem.Label = resManager.GetString("ModelCode") Then
                DGVItem.SelectedRows(0).Cells(1).Value = e.ChangedItem.Value
            End If
        Else
            If e.ChangedItem.Label = resManager.GetString("PartNumber") Then
                DGVItem.SelectedRows(0).Cells(1).Value = e.ChangedItem.Value
            End If
        End If

    End Sub

    ''' <summary>
    ''' Converts a handle string into an ObjectId of the active database. The first argument is
    ''' False, so no id is created for an unknown handle.
    ''' </summary>
    Private Function GetObjectIDFromHandle(ByVal EntityHandleValue As String) As Autodesk.AutoCAD.DatabaseServices.ObjectId
        Dim iIdentifier As New Integer
        GetObjectIDFromHandle = oDocument.Database.GetObjectId(False, New Handle(EntityHandleValue), iIdentifier)
    End Function

    ''' <summary>
    ''' Opens the entity for read inside its own short transaction and returns it after the commit.
    ''' If the lookup or the open throws, the transaction is aborted and Nothing is returned.
    ''' </summary>
    Private Function GetEntityFromHandle(ByVal EntityHandleValue As String) As Entity
        Dim oObjectID As ObjectId = GetObjectIDFromHandle(EntityHandleValue)
        Using oTrans As Transaction = oDocument.TransactionManager.StartTransaction
            Try
                GetEntityFromHandle = CType(oTrans.GetObject(oObjectID, OpenMode.ForRead), Entity)
                oTrans.Commit()
                Return GetEntityFromHandle

            Catch ex As Exception
                oTrans.Abort()
            End Try
        End Using
        Return Nothing
    End Function

    Private Sub DGVItem_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DGVItem.SelectionChanged
        PopulateAccessoriesData()
    End Sub

    ''' <summary>
    ''' Shows the accessory of the first selected row. It is found again in oAccessories by
    ''' reference, so an accessory that is no longer in the working collection shows nothing.
    ''' TxtItemID.Tag keeps the ID as it was when selected, and TxtItemID_LostFocus uses it to tell
    ''' whether the user changed it.
    ''' </summary>
    Private Sub PopulateAccessoriesData()
        Try

            If DGVItem.SelectedRows.Count > 0 Then
                BtnDelete.Enabled = True
                Dim oAccessory As Accessory = CType(DGVItem.SelectedRows(0).Tag, Accessory)
                For Each oAcc As Accessory In oAccessories
                    If oAcc Is oAccessory Then
                        TxtItemID.Text = oAcc.ItemID.Value
                        TxtItemID.Tag = oAcc.ItemID.Value
                        EditModelproperties.SelectedObject = oAcc.ModelData
                        EditModelproperties.SetPropertyGridColumnWidth(150)
                        ' An empty or missing document list gives an empty panel of 30 pixels,
                        ' leaving more room for the model data above it.
                        If Not oAcc.LinkedData.LinkedDocuments Is Nothing AndAlso oAcc.LinkedData.LinkedDocuments.Count > 0 Then
                            EditDocuments.SelectedObject = oAcc.LinkedData.LinkedDocuments

                            EditDocuments.SetPropertyGridColumnWidth(120)
                        Else
                            EditDocuments.SelectedObject = Nothing
                            EditDocuments.Height = 30
                        End If

                        If Not oAcc.LinkedData.LinkedGeometries Is Nothing AndAlso oAcc.LinkedData.LinkedGeometries.Count > 0 Then
                            EditCADFiles.SelectedObject = oAcc.LinkedData.LinkedGeometries
                            EditCADFiles.SetPropertyGridColumnWidth(120)

                        Else
                            EditCADFiles.SelectedObject = Nothing
                            EditCADFiles.Height = 30
                        End If

                        ' Linked-file fetching is enabled only after an accessory has been shown,
                        ' because the fetch handlers read the accessory from the selected row's
                        ' Tag.
                        EditDocuments.FetchButtonEnabled = True
                        EditCADFiles.FetchButtonEnabled = True
                        Exit For
                    End If
                Next

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Removes the accessory from the working collection and the grid only. The drawing is changed
    ''' at OK, when UpdatedDeletedAccessory removes every component accessory that is no longer in
    ''' oAccessories.
    ''' </summary>
    Private Sub BtnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDelete.Click
        Try
            If DGVItem.SelectedRows.Count > 0 Then
                Dim Index As Integer = DGVItem.SelectedRows(0).Index
                Dim oAccessory As Accessory = CType(DGVItem.SelectedRows(0).Tag, Accessory)
                oAccessories.RemoveItem(oAccessory)
                DGVItem.Rows.RemoveAt(Index)
                IsAccessoryDeleted = True
                If DGVItem.Rows.Count <> 0 Then
                    ' Keeps the selection near the removed row. For example, with 3 rows, deleting
                    ' index 2 leaves 2 rows, so the index is set to 1 and the new last row is
                    ' selected.
                    If Index > DGVItem.Rows.Count - 1 Then
                        Index = DGVItem.Rows.Count - 1
                    End If
                    DGVItem.Rows(Index).Selected = True
                    PopulateAccessoriesData()
                Else
                    ' With no rows left, every panel is cleared and Delete is disabled, so a later
                    ' click cannot reach an empty SelectedRows.
                    EditModelproperties.SelectedObject = Nothing
                    EditDocuments.SelectedObject = Nothing
                    EditCADFiles.SelectedObject = Nothing
                    EditDocuments.Height = 30
                    EditCADFiles.Height = 30
                    BtnDelete.Enabled = False
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The entity is looked up once and shared by every save step. Order: item IDs, then deletions
    ''' (which reload the component's accessories from the entity), then additions, then linked
    ''' files. If any step throws, the catch keeps the form open with OkClicked False, so a later
    ''' close still reverts.
    ''' </summary>
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOk.Click
        Try
            'Update Component Accessories in ComponentProperty Table 
            Me.Tag = "Closing"

            Dim oEntity As Entity = GetEntityFromHandle(SelectedComponent.Symbol.ShapeID)
            If IsItemIDEdited Then
                UpdateItemID(oEntity)
            End If

            If IsAccessoryDeleted Then
                UpdatedDeletedAccessory(oEntity)

            End If

            If IsAccessoryAdded Then
                UpdatedAddedAccessory(oEntity)
            End If
            ' Linked-file and model-data edits exist only in memory until this point. Envelope symbols and
            ' ordinary symbols are stored through different SymbolProperty methods.
            If IsLinkedFilesEdited Or IsAccessoryEdited Then
                If oSymbolProperty.IsEnvelope(oEntity) Then
                    oSymbolProperty.SaveEnvelopeAccessories(oEntity, SelectedComponent.Accessories)
                Else
                    oSymbolProperty.SaveAccessories(oEntity, SelectedComponent.Accessories)
                End If

            End If
            OkClicked = True
            Me.Tag = Nothing
            Me.Close()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Only rows whose first cell has the Tag "New" are appended to the component. The add and
    ''' fetch handlers set that tag, and rows from load never have it. The whole list is then saved
    ''' to the entity and the active system is refreshed from the entity's ObjectId.
    ''' </summary>
    Private Sub UpdatedAddedAccessory(ByVal oEntity As Entity)
        Try
            For Each row As DataGridViewRow In DGVItem.Rows
                Dim stgTest As String = row.Cells(0).Tag
                If stgTest = "New" Then
                    Dim objAccessory As Accessory = CType(row.Tag, Accessory)
                    SelectedComponent.Accessories.Add(objAccessory)
                    objAccessory.ItemID.Value = objAccessory.ItemID.Value
                End If
            Next

            If oSymbolProperty.IsEnvelope(oEntity) Then
                oSymbolProperty.SaveEnvelopeAccessories(oEntity, SelectedComponent.Accessories)
            Else
                oSymbolProperty.SaveAccessories(oEntity, SelectedComponent.Accessories)
            End If
            HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(oEntity.ObjectId)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Saves the component's full accessory list with the current item IDs and then refreshes the
    ''' active system for the entity. Whether an ID changed is judged against InitalValue.
    ''' </summary>
    Private Sub UpdateItemID(ByVal oEntity As Entity)
        Try
            For Each oAccessory As Accessory In oAccessories
                If oAccessory.ItemID.InitalValue <> oAccessory.ItemID.Value Then
                    oAccessory.ItemID.Value = oAccessory.ItemID.Value
                End If
            Next
            If oSymbolProperty.IsEnvelope(oEntity) Then
                oSymbolProperty.SaveEnvelopeAccessories(oEntity, SelectedComponent.Accessories)
            Else
                oSymbolProperty.SaveAccessories(oEntity, SelectedComponent.Accessories)
            End If
            HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(oEntity.ObjectId)
        Catch ex As Exception
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Brings the component in line with the working collection and rebuilds the stored accessories
    ''' and their labels. The loop runs backward, so a removal never shifts an index not yet
    ''' visited. For example, with count 4, removing index 2 leaves indexes 1 and 0 valid.
    ''' </summary>
    Private Sub UpdatedDeletedAccessory(ByVal oEntity As Entity)
        Try
            Dim AccessoryDeleted As Boolean = False

            Dim Upper As Integer = SelectedComponent.Accessories.Count - 1
            For i As Integer = Upper To 0 Step -1

                Dim oAccessory As Accessory = SelectedComponent.Accessories(i)
                If Not CheckAccessoryExistsInTempCol(oAccessory) Then
                    SelectedComponent.Accessories.RemoveItem(oAccessory, False)
                    AccessoryDeleted = True
                End If

            Next
            If AccessoryDeleted Then

                If oSymbolProperty.IsEnvelope(oEntity) Then
                    oSymbolProperty.SaveEnvelopeAccessories(oEntity, SelectedComponent.Accessories)
                    ' After saving, the remaining count is passed so that IDs and balloons beyond
                    ' the accessories that are left can be deleted.
                    oSymbolProperty.DeleteUnusedEnvelopeAccessoryIDAndBalloon(oEntity.Id, SelectedComponent.Accessories.Count, "")
                Else
                    oSymbolProperty.SaveAccessories(oEntity, SelectedComponent.Accessories)
                    oSymbolProperty.DeleteUnusedAccessoryIDAndBalloon(oEntity.Id, SelectedComponent.Accessories.Count)
                End If
                ' The in-memory list is cleared and refilled from what the entity now stores, so
                ' later OK steps work on the saved accessories and their order.
                SelectedComponent.Accessories.RemoveAll()

                Dim oAccs As Accessories = oSymbolProperty.ReadAccessory(oEntity)

                Dim AssemblyID As String = ""
                Dim itemSeparator As String = "."
                ' The assembly prefix is used only when the drawing settings enable it. The
                ' separator stays "." unless the hyphen setting is chosen.
                If DrgSetting.DisplayAssemblyID = True Then
                    AssemblyID = oSymbolProperty.GetAssemblyID(oEntity)
                    If DrgSetting.ItemIDSeparator = HyDrawCAD2022_Utility.Settings.EnumItemIDSeparator.Hyphen Then
                        itemSeparator = "-"
                    End If
                End If

                For i As Integer = 0 To oAccs.Count - 1

                    SelectedComponent.Accessories.Add(oAccs(i))

                    If oSymbolProperty.IsEnvelope(oEntity) Then
                        oSymbolProperty.UpdateEnvelopeAccessoryID(oEntity.ObjectId, oAccs(i).NameID, oAccs(i).ItemID.Value, DrgSetting.DisplayTextSize, True, i)

                    Else

                        ' Builds the shown label. For example, assembly ID "A1", separator "-" and
                        ' item ID "3" give "A1-3". If either part is empty, the plain item ID is
                        ' written. Envelope symbols instead get the item ID with the text size and
                        ' the position index i.
                        If AssemblyID <> "" And oAccs(i).ItemID.Value <> "" Then
                            'Create new ID
                            oSymbolProperty.UpdateAccessoryItemID(oEntity.Id, oAccs(i).NameID, AssemblyID & itemSeparator & oAccs(i).ItemID.Value)
                        Else
                            oSymbolProperty.UpdateAccessoryItemID(oEntity.Id, oAccs(i).NameID, oAccs(i).ItemID.Value)
                        End If

                    End If
                Next
            End If
            HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(oEntity.ObjectId)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Matches by object identity only. Another accessory with the same NameID or values does not
    ''' count.
    ''' </summary>
    Private Function CheckAccessoryExistsInComponent(ByVal oAcc As Accessory) As Boolean
        For Each oAcce As Accessory In SelectedComponent.Accessories
            If oAcc Is oAcce Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Identity check against the working collection. It decides which component accessories are
    ''' dropped at OK.
    ''' </summary>
    Private Function CheckAccessoryExistsInTempCol(ByVal oAcc As Accessory) As Boolean
        For Each oAcce As Accessory In oAccessories
            If oAcc Is oAcce Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' The document is locked because item-ID assignment may write to the drawing. tempAccessories
    ''' keeps the list as it was before the dialog, and the assignment call compares it with the
    ''' updated oAccessories.
    ''' </summary>
    Private Sub BtnAddNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAddNew.Click
        Try

            Dim oBalloonType As Settings.EnumBalloonType = DrgSetting.AccessoryBalloonType
            Dim ExistingAccessoriesCount As Integer = SelectedComponent.Accessories.Count

            If Not SelectedComponent Is Nothing Then

                Using oDocument.LockDocument()

                    SelectNewAccessory.SetResourceManager(resManager)
                    Dim fAddAccessories As New SelectNewAccessory
                    Dim tempAccessories As New Accessories()
                    For Each oAccessory In oAccessories
                        tempAccessories.Add(oAccessory)
                    Next

                    If fAddAccessories.SelectAccessory(oAccessories, SelectedComponent.Application) Then
                        IsAccessoryAdded = True
                        Dim addedAccessory As Accessory = fAddAccessories.GetAddedAccessory
                        'Update Symbol Accessories
                        Dim ShapeID As String = SelectedComponent.Symbol.ShapeID
                        Dim oEntity As Entity = GetEntityFromHandle(ShapeID)

                        'Assign item
                        HyDrawCAD_ObjectsManager.HyDrawObjectsManager.AssignItemIDToCompAccessoryForManageAcc(oEntity.ObjectId, SelectedComponent, oAccessories, tempAccessories, True, False)
                        ' Item-ID assignment may renumber existing accessories. For each row whose
                        ' shown ID no longer matches the collection (looked up by NameID), an ID
                        ' the user typed and kept in Cells(1).Tag is put back into both the grid
                        ' and oAccessories(i). Manual IDs therefore win over reassigned ones.
                        For i As Integer = 0 To DGVItem.Rows.Count - 1
                            Dim oAcc As Accessory = DGVItem.Rows(i).Tag
                            If DGVItem.Rows(i).Cells(0).Value <> oAccessories(oAcc.NameID).ItemID.Value Then
                                If Not DGVItem.Rows(i).Cells(1).Tag Is Nothing Then
                                    DGVItem.Rows(i).Cells(0).Value = DGVItem.Rows(i).Cells(1).Tag.ToString
                                    oAccessories.Item(i).ItemID.Value = DGVItem.Rows(i).Cells(1).Tag.ToString
                                End If

                            End If
                        Next

                        Dim exAcc As New Accessory
                        ' The new accessory is taken as the last element of oAccessories, so this
                        ' relies on SelectAccessory appending the chosen accessory at the end of
                        ' the collection it receives.
                        exAcc = oAccessories(oAccessories.Count - 1)
                        Dim rdx As Integer = DGVItem.Rows.Add()
                        DGVItem.Rows(rdx).Cells(0).Value = exAcc.ItemID.Value
                        If SearchByModelCode = True Then
                            DGVItem.Rows(rdx).Cells(1).Value = exAcc.ModelData("ModelCode").Value
                        Else
                            If exAcc.ModelData.PropertyExists("PartNumber") Then
                                If Not exAcc.ModelData("PartNumber").Value Is Nothing Then
                                    DGVItem.Rows(rdx).Cells(1).Value = exAcc.ModelData("PartNumber").Value
                                Else
                                    DGVItem.Rows(rdx).Cells(1).Value = "N/A"
                                End If
                            End If
                        End If

                        DGVItem.Rows(rdx).Tag = exAcc
                        ' Marks the row so that UpdatedAddedAccessory adds it to the component at
                        ' OK. Selecting the row and calling PopulateAccessoriesData show it in the
                        ' panels right away.
                        DGVItem.Rows(rdx).Cells(0).Tag = "New"
                        DGVItem.Rows(rdx).Selected = True
                        PopulateAccessoriesData()

                    End If

                End Using
            End If
        Catch ex As Exception
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Lets the user add or remove accessories in the library dialog. Settings are read again so
    ''' the dialog gets the current drawing unit. CopyOAccessories keeps the list from before the
    ''' dialog, both for item-ID assignment and for finding removed accessories.
    ''' </summary>
    Private Sub BtnFetch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFetch.Click
        Try


            Using oDocument.LockDocument()
                Try
                    If Not SelectedComponent Is Nothing Then

                        Dim ShapeID As String = SelectedComponent.Symbol.ShapeID
                        Dim oEntity As Entity = GetEntityFromHandle(ShapeID)

                        Dim CopyOAccessories As Accessories = New Accessories()
                        DrgSetting = CUtility.ReadData(oDocument)
                        For Each oAccessory As Accessory In oAccessories
                            CopyOAccessories.Add(oAccessory)
                        Next
                        FAccessory.SetResourceManager(resManager)
                        Dim oFAccessory As New FAccessory
                        Dim IsAdded As Boolean = False
                        Dim compModelCode As String = ""
                        Dim tempNewAccessories As Accessories = Nothing 'New Accessory added
                        ' Port components send an empty model code to the library dialog. Every
                        ' other type reads its own ModelCode.
                        If SelectedComponent.ComponentType <> "Port" Then
                            compModelCode = SelectedComponent.ModelData("ModelCode").Value
                        End If

                        IsAdded = oFAccessory.SelectComponent(oAccessories, compModelCode, SelectedComponent.Application, DrgSetting.DrawingUnit, tempNewAccessories)

                        Dim oBalloonType As Settings.EnumBalloonType = DrgSetting.AccessoryBalloonType
                        Dim DeletedAccessories As New Collection
                        DeletedAccessories = oFAccessory.GetDeletedAccessories()


                        If IsAdded Then

                            HyDrawCAD_ObjectsManager.HyDrawObjectsManager.AssignItemIDToCompAccessoryForManageAcc(oEntity.ObjectId, SelectedComponent, oAccessories, CopyOAccessories, True, True)
                            If Not DeletedAccessories Is Nothing Then
                                ' Removed accessories come back as model-code strings. Walking the
                                ' old list backward, each match removes the grid row whose Tag is
                                ' that accessory. IsAccessoryDeleted is set so that OK drops from
                                ' the component whatever is no longer in oAccessories.
                                For i As Integer = CopyOAccessories.Count - 1 To 0 Step -1
                                    If DeletedAccessories.Contains(CStr(CopyOAccessories(i).ModelData("ModelCode").Value)) Then
                                        For j As Integer = DGVItem.Rows.Count - 1 To 0 Step -1
                                            If DGVItem.Rows(j).Tag.Equals(CopyOAccessories(i)) Then
                                                DGVItem.Rows.RemoveAt(j)
                                                IsAccessoryDeleted = True
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Next

                            End If

                            'assign item id to the newly added accessories 
                            'before that assign item id to previously opened accessories
                            For i As Integer = 0 To DGVItem.Rows.Count - 1
                                Dim oAcc As Accessory = DGVItem.Rows(i).Tag
                                ' Same ID check as in the add handler. A row that has a typed ID
                                ' keeps it. Otherwise the grid shows the collection's new ID at
                                ' the same row index, so rows and oAccessories must still be in
                                ' the same order.
                                If DGVItem.Rows(i).Cells(0).Value <> oAccessories(oAcc.NameID).ItemID.Value Then
                                    If Not DGVItem.Rows(i).Cells(1).Tag Is Nothing Then
                                        DGVItem.Rows(i).Cells(0).Value = DGVItem.Rows(i).Cells(1).Tag.ToString
                                        oAccessories.Item(i).ItemID.Value = DGVItem.Rows(i).Cells(1).Tag.ToString
                                    Else
                                        DGVItem.Rows(i).Cells(0).Value = oAccessories.Item(i).ItemID.Value
                                    End If
                                End If
                            Next


                            If Not tempNewAccessories Is Nothing Then
                                If tempNewAccessories.Count > 0 Then
                                    'After updating all the access id the newly added accessory
                                    IsAccessoryAdded = True
                                    ' Holds the index of the first new row. For example, with 3
                                    ' existing rows and two new accessories, rdx is 3 and then 4,
                                    ' i becomes 3, and row 3 is selected.
                                    Dim i As Integer = -1


                                    For Each exAcc In tempNewAccessories

                                        Dim rdx As Integer = DGVItem.Rows.Add()
                                        If i = -1 Then
                                            i = rdx
                                        End If
                                        DGVItem.Rows(rdx).Cells(0).Value = exAcc.ItemID.Value
                                        DGVItem.Rows(rdx).Cells(0).Tag = "New"
                                        If SearchByModelCode = True Then
                                            DGVItem.Rows(rdx).Cells(1).Value = exAcc.ModelData("ModelCode").Value
                                        Else
                                            If exAcc.ModelData.PropertyExists("PartNumber") Then
                                                If Not exAcc.ModelData("PartNumber").Value Is Nothing Then
                                                    DGVItem.Rows(rdx).Cells(1).Value = exAcc.ModelData("PartNumber").Value
                                                Else
                                                    DGVItem.Rows(rdx).Cells(1).Value = "N/A"
                                                End If
                                            End If
                                        End If

                                        DGVItem.Rows(rdx).Tag = exAcc

                                    Next
                                    DGVItem.Rows(i).Selected = True
                                    PopulateAccessoriesData()
                                End If
                            End If
                        End If

                    End If
                Catch ex As Exception

                End Try
            End Using
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Reverts the in-memory edits before closing, so closing then leaves the component as it was
    ''' when loaded for the parts this dialog changes.
    ''' </summary>
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Try
            If IsAccessoryEdited Or IsItemIDEdited Then
                RevertEditedPropertyChanges()
            End If

            If IsLinkedFilesEdited Then
                RevertLinkedFilesChanges()
            End If
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Resets every model-data property whose Value differs from its InitalValue. Item IDs are
    ''' reset only when the item ID was edited. Only the component's accessories are walked, and
    ''' accessories added in this session were never put there before OK.
    ''' </summary>
    Private Sub RevertEditedPropertyChanges()

        Try

            For Each oAccessory As Accessory In SelectedComponent.Accessories
                For Each oPorperty As PropertySpec In oAccessory.ModelData
                    If oPorperty.InitalValue <> oPorperty.Value Then
                        oPorperty.Value = oPorperty.InitalValue
                    End If
                Next

                If IsItemIDEdited Then
                    If oAccessory.ItemID.InitalValue <> oAccessory.ItemID.Value Then
                        oAccessory.ItemID.Value = oAccessory.ItemID.InitalValue

                    End If
                End If

            Next


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Linked-file edits are undone by reading the stored accessories from the entity again and
    ''' putting back each accessory's LinkedData, matched by NameID.
    ''' </summary>
    Private Sub RevertLinkedFilesChanges()
        Try
            Dim oEntity As Entity = GetEntityFromHandle(SelectedComponent.Symbol.ShapeID)
            Dim orgAccessories As Accessories = oSymbolProperty.ReadAccessory(oEntity)

            For Each oAccessory As Accessory In SelectedComponent.Accessories
                Dim newLinkeddata As LinkedData = orgAccessories(oAccessory.NameID).LinkedData
                If Not oAccessory.LinkedData.Equals(newLinkeddata) Then
                    oAccessory.LinkedData = newLinkeddata
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Removes the first CAD file whose FileName matches the selected item. SelectedItem.FileName
    ''' is resolved late under Option Strict Off. When the list becomes empty the delete button is
    ''' disabled; the drawing is written only at OK.
    ''' </summary>
    Private Sub PropLinkedCADFiles_DeleteButtonClick(ByVal sender As Object, ByVal e As System.EventArgs, ByVal SelectedItem As Object) Handles EditCADFiles.DeleteButtonClick
        Try
            Using oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "DeleteCAD", "DeleteCAD", False)
                Dim oAccessory As Accessory = CType(DGVItem.SelectedRows(0).Tag, Accessory)
                If TypeOf SelectedItem Is LinkedDocument Then 'linkfile

                    If Not oAccessory.LinkedData.LinkedGeometries Is Nothing Then
                        If oAccessory.LinkedData.LinkedGeometries.Count > 0 Then
                            For i As Integer = 0 To oAccessory.LinkedData.LinkedGeometries.Count - 1
                                If oAccessory.LinkedData.LinkedGeometries(i).FileName = SelectedItem.FileName Then
                                    oAccessory.LinkedData.LinkedGeometries.RemoveAt(i)
                                    IsLinkedFilesEdited = True
                                    EditCADFiles.SelectedObject = oAccessory.LinkedData.LinkedGeometries
                                    If oAccessory.LinkedData.LinkedGeometries.Count = 0 Then
                                        EditCADFiles.DeleteButtonEnabled = False

                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                End If
            End Using
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Same as the CAD-file delete, but for the linked documents list. The first match by FileName
    ''' is removed and the flag is set so that OK saves and Cancel reloads.
    ''' </summary>
    Private Sub EditDocuments_DeleteButtonClick(ByVal sender As Object, ByVal e As System.EventArgs, ByVal SelectedItem As Object) Handles EditDocuments.DeleteButtonClick
        Try
            Using oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "DeleteDocument", "DeleteDocument", False)
                Dim oAccessory As Accessory = CType(DGVItem.SelectedRows(0).Tag, Accessory)
                If TypeOf SelectedItem Is LinkedDocument Then
                    If Not oAccessory.LinkedData.LinkedDocuments Is Nothing Then
                        If oAccessory.LinkedData.LinkedDocuments.Count > 0 Then
                            For i As Integer = 0 To oAccessory.LinkedData.LinkedDocuments.Count - 1
                                If oAccessory.LinkedData.LinkedDocuments(i).FileName = SelectedItem.FileName Then
                                    oAccessory.LinkedData.LinkedDocuments.RemoveAt(i)
                                    IsLinkedFilesEdited = True
                                    EditDocuments.SelectedObject = oAccessory.LinkedData.LinkedDocuments
                                    If oAccessory.LinkedData.LinkedDocuments.Count = 0 Then
                                        EditDocuments.DeleteButtonEnabled = False

                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            End Using

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Appends the CAD file picked in the dialog and creates the list when the accessory has none.
    ''' The list is assigned back so that an accessory that had Nothing now owns it.
    ''' </summary>
    Private Sub HyDrawPropertyGrid_CADFilesFetchButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditCADFiles.FetchButtonClick
        Try
            Using oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "FetchLinkedData", "FetchLinkedData", False)
                Dim oAccessory As Accessory = CType(DGVItem.SelectedRows(0).Tag, Accessory)
                fLinkCADFile.SetResourceManager(resManager)
                Dim fLinkCADForm As New fLinkCADFile
                Dim dlgResult As DialogResult = fLinkCADForm.ShowDialog()
                If dlgResult = Windows.Forms.DialogResult.OK Then
                    Dim SelCADFile As LinkedDocument = fLinkCADForm.SelectedCADFile
                    Dim newGeometries As LinkedDocuments = oAccessory.LinkedData.LinkedGeometries
                    If newGeometries Is Nothing Then
                        newGeometries = New LinkedDocuments()
                    End If
                    If Not SelCADFile Is Nothing Then
                        newGeometries.Add(SelCADFile)
                        oAccessory.LinkedData.LinkedGeometries = newGeometries
                        EditCADFiles.SelectedObject = oAccessory.LinkedData.LinkedGeometries
                        EditCADFiles.SetPropertyGridColumnWidth(120)
                        IsLinkedFilesEdited = True
                    End If
                End If

            End Using
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The chosen name is looked up with ComponentData.GetDocuments using an empty first argument.
    ''' Only the first matching row is linked. A blank name or no match changes nothing and leaves
    ''' the flag unset.
    ''' </summary>
    Private Sub EditDocuments_FetchButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditDocuments.FetchButtonClick
        Try
            Using oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "FetchLinkedData", "FetchLinkedData", False)
                Dim oAccessory As Accessory = CType(DGVItem.SelectedRows(0).Tag, Accessory)
                'appending new document to current component instead of replacing existing
                FLinkDocument.SetResourceManager(resManager)
                Dim InsertSampleForm As New FLinkDocument
                Dim dlgResult As DialogResult = InsertSampleForm.ShowDialog()

                If dlgResult = Windows.Forms.DialogResult.OK Then
                    Dim selectedFileName As String = InsertSampleForm.SelectedFileName
                    If selectedFileName.Trim <> String.Empty Then
                        Dim newlstDocs As LinkedDocuments = oAccessory.LinkedData.LinkedDocuments
                        If newlstDocs Is Nothing Then
                            newlstDocs = New LinkedDocuments()
                        End If
                        Dim oComponent As New ComponentData() 'this class is used because it has doc file search fn.
                        Dim dtFiles As DataTable = oComponent.GetDocuments(String.Empty, selectedFileName)
                        If Not oComponent Is Nothing Then oComponent.Dispose()
                        oComponent = Nothing
                        If Not dtFiles Is Nothing Then
                            If dtFiles.Rows.Count > 0 Then
                                newlstDocs.Add(PopulateLinkedDoc(dtFiles.Rows(0)))
                                oAccessory.LinkedData.LinkedDocuments = newlstDocs
                                EditDocuments.SelectedObject = oAccessory.LinkedData.LinkedDocuments
                                EditDocuments.SetPropertyGridColumnWidth(120)
                                IsLinkedFilesEdited = True
                            End If
                        End If
                    End If
                End If
            End Using
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Runs when the item-ID box loses focus. The text is compared with the ID stored in Tag at
    ''' selection. A change is written to the accessory and the grid, and is also kept in
    ''' Cells(1).Tag so that the add and fetch handlers can put it back after IDs are reassigned.
    ''' </summary>
    Private Sub TxtItemID_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtItemID.LostFocus
        Try

            If TxtItemID.Tag.ToString <> TxtItemID.Text Then

                If DGVItem.SelectedRows.Count > 0 Then
                    Dim oAccessory As Accessory = CType(DGVItem.SelectedRows(0).Tag, Accessory)
                    For Each oAcc As Accessory In oAccessories
                        If oAcc Is oAccessory Then
                            oAcc.ItemID.Value = TxtItemID.Text
                            DGVItem.SelectedRows(0).Cells(0).Value = TxtItemID.Text
                            DGVItem.SelectedRows(0).Cells(1).Tag = TxtItemID.Text
                            IsItemIDEdited = True
                            Exit For
                        End If
                    Next

                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs after Load has restored the saved position, so the screen-fit adjustment acts on that
    ''' position.
    ''' </summary>
    Private Sub FManageAccessories_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        HyDrawCAD2022_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
    ''' <summary>
    ''' The file is read only while no settings object is held.
    ''' </summary>
    Private Sub ReadSearchCriteria()
        If SearchCriteriaSettings Is Nothing Then
            SearchCriteriaSettings = New HyDrawCAD_Settings.SearchCriteria

            ReadSearchCriteriaXmlFile(SearchCriteriaSettings)

        End If
    End Sub

    ''' <summary>
    ''' Deserializes the XML search criteria. A missing file sets the reference to Nothing, which
    ''' keeps model-code mode. On a read or parse error the catch leaves the default instance that
    ''' ReadSearchCriteria created.
    ''' </summary>
    Private Sub ReadSearchCriteriaXmlFile(ByRef SearchCriteriaSettings As HyDrawCAD_Settings.SearchCriteria)
        Dim clsUtility As New CUtility
        Try
            Dim xmlSerializer As New System.Xml.Serialization.XmlSerializer(GetType(HyDrawCAD_Settings.SearchCriteria))
            Dim path As String = clsUtility.SearchCriteriaSettingsFile
            If IO.File.Exists(path) Then
                Dim objStreamReader As IO.StreamReader = Nothing
                objStreamReader = New IO.StreamReader(path)
                Try
                    SearchCriteriaSettings = DirectCast(xmlSerializer.Deserialize(objStreamReader), HyDrawCAD_Settings.SearchCriteria)
                Finally
                    objStreamReader.Close()
                End Try
            Else
                SearchCriteriaSettings = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
