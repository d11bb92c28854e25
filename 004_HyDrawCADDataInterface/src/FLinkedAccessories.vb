Imports HyDrawSystem.Utilities
Imports VestLocalization
Imports HyDrawSystem
Public Class FLinkedAccessories

#Region "Variable Declarations"
    ''' <summary>
    ''' Shared ComponentData; SelectLinkedAccessories gives the dialog instance the same object it
    ''' uses for its own lookups.
    ''' </summary>
    Dim dataComponent As ComponentData
    Dim appID As Integer
    Dim strApplication As String
    ''' <summary>
    ''' Accessories built by SaveSymbolAccessoryXML for checked rows that were not checked when the
    ''' grid was filled. It is read back by the caller after the dialog closes.
    ''' </summary>
    Dim accessoriesData As Accessories
    ''' <summary>
    ''' Model codes of rows that started checked and were unchecked. It is created only when the
    ''' first such row is found, so Nothing means no removals.
    ''' </summary>
    Dim oDeletedAccessory As Collection
    Public drawingCalled As Boolean = False
    ''' <summary>
    ''' The caller's current accessory list. PopulateCompList matches it by model code to decide
    ''' initial check states and to copy property values.
    ''' </summary>
    Dim oldAccessories As Accessories
    Dim SymbolModelCode As String = String.Empty
    Dim acceHash As Hashtable
    Dim oAccessoryTable As DataTable
    Dim CurntUnitType As EnumUnitType

    ''' <summary>
    ''' Set on the instance that called SelectLinkedAccessories, not on the dialog instance, and
    ''' returned by GetAddedAccessory.
    ''' </summary>
    Dim oNewAccessory As Accessories
    Dim resManager As New VestLocalization.ResManager

    ''' <summary>
    ''' True when the dialog fetches accessories linked to a symbol's linked accessory. This changes
    ''' how rows are filled and checked, the More button's visibility and what closing does.
    ''' </summary>
    Private oFetchAccessory As Boolean = False
    ''' <summary>
    ''' Keys are row indexes as strings and values are model codes, for rows checked on load.
    ''' SaveSymbolAccessoryXML compares against it to tell additions from removals.
    ''' </summary>
    Private CheckedRowIndex As Collection
#End Region

#Region "Private methods"
    ''' <summary>
    ''' Rebuilds the grid from scratch. Included becomes column 0 and Quantity column 1, followed by
    ''' one read-only column per common property; then one row is added per linked accessory. Other
    ''' handlers rely on the checkbox being at index 0.
    ''' </summary>
    Private Sub PopulateCompList(ByVal tempTable As DataTable)
        ' Removes the designer's columns so only the columns built here exist.
        LVComp.Columns.Clear()
        Dim colIndex As Integer
        Dim strModelCode As String = String.Empty
        'Populate grid with references
        'Remove Common Properties that are not to be displayed on grid
        Dim dtCommonProperities As DataTable = dataComponent.GetAccesCommonProperties(tempTable)

        'Add Include check box column
        LVComp.ColumnHeadersVisible = True
        Dim IsAddedCol As New DataGridViewCheckBoxColumn
        With IsAddedCol
            .HeaderText = ""
            .Name = "Included"
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
            .FlatStyle = FlatStyle.Standard
            .CellTemplate = New DataGridViewCheckBoxCell()
            .ReadOnly = False
        End With
        LVComp.Columns.Add(IsAddedCol)
        LVComp.Columns.Item("Included").MinimumWidth = 2
        LVComp.Columns.Item("Included").Width = 60
        LVComp.Columns.Item("Included").DisplayIndex = 0
        ' Columns.Add returns the new index, which the loop below also uses to style each property
        ' column.
        colIndex = LVComp.Columns.Add("Quantity", resManager.GetString("Quantity"))
        LVComp.Columns.Item("Quantity").ReadOnly = True
        LVComp.Columns.Item("Quantity").MinimumWidth = 2
        LVComp.Columns.Item("Quantity").Width = 60
        LVComp.Columns.Item("Quantity").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        For i As Integer = 0 To dtCommonProperities.Rows.Count - 1
            ' A property whose internal name already has a column is not added a second time.
            If (LVComp.Columns.Contains(dtCommonProperities.Rows(i)("InternalName"))) = False Then
                colIndex = LVComp.Columns.Add(dtCommonProperities.Rows(i)("InternalName"), dtCommonProperities.Rows(i)("DisplayName"))
                If dataComponent.IsNumericProperty(dtCommonProperities.Rows(i)("InternalName")) = True Then
                    LVComp.Columns.Item(colIndex).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                Else
                    LVComp.Columns.Item(colIndex).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                End If
            End If
            LVComp.Columns.Item(colIndex).ReadOnly = True
            LVComp.Columns.Item(colIndex).MinimumWidth = 2
            If dtCommonProperities.Rows(i)("InternalName") = "ModelCode" Then
                LVComp.Columns.Item(colIndex).Width = 100
            ElseIf dtCommonProperities.Rows(i)("InternalName") = "Description" Then
                LVComp.Columns.Item(colIndex).Width = 100
            ElseIf dtCommonProperities.Rows(i)("InternalName") = "Manufacturer" Then
                LVComp.Columns.Item(colIndex).DisplayIndex = 4
                LVComp.Columns.Item(colIndex).Width = 100
            Else
                LVComp.Columns.Item(colIndex).Width = 90
            End If

        Next
        ' Fixes the visible order as Included, ModelCode, Quantity. This assumes the common
        ' properties include ModelCode. Freezing keeps these three in view when the grid scrolls
        ' horizontally.
        LVComp.Columns.Item("Included").DisplayIndex = 0
        LVComp.Columns.Item("ModelCode").DisplayIndex = 1
        LVComp.Columns.Item("Quantity").DisplayIndex = 2

        LVComp.Columns.Item("Quantity").Frozen = True
        LVComp.Columns.Item("Included").Frozen = True
        LVComp.Columns.Item("ModelCode").Frozen = True


        CheckedRowIndex = New Collection
        LVComp.Rows.Clear()
        ' Cleared as soon as any row starts unchecked, and later used as the header checkbox's
        ' initial state.
        Dim blnCheckAll As Boolean = True
        For tempCount As Integer = 0 To tempTable.Rows.Count - 1
            Dim rowIndex As Integer
            ' Fetch mode reads each row's property values from the model database rather than from
            ' the caller's list.
            If oFetchAccessory = True Then 'this is use to fetch accessory that is linked to linked accessory of symbol
                Dim dataCodeTable As DataTable = dataComponent.GetModelData(tempTable.Rows(tempCount).Item("ComponentTypeID").ToString(), tempTable.Rows(tempCount).Item("ModelCode").ToString(), CurntUnitType, False)
                rowIndex = LVComp.Rows.Add()
                LVComp.Rows(rowIndex).Cells("Quantity").Value = tempTable.Rows(tempCount).Item("Qty").ToString()
                For colcount As Integer = 0 To LVComp.Columns.Count - 1
                    If LVComp.Columns(colcount).Name = "Quantity" Or LVComp.Columns(colcount).Name = "Included" Then
                        Continue For
                    End If

                    If dataCodeTable.Columns.Contains(LVComp.Columns(colcount).Name) = True Then
                        ' Only the first row of the model data table is used.
                        LVComp.Rows(rowIndex).Cells(LVComp.Columns(colcount).Name).Value = dataCodeTable.Rows(0).Item(LVComp.Columns(colcount).Name).ToString()
                    End If
                Next
                'Set the Check Box
                Dim oldAcceCount As Integer = 0
                For Each oldAcces As Accessory In oldAccessories
                    If oldAcces.ModelData.Item("ModelCode").Value = tempTable.Rows(tempCount).Item("ModelCode").ToString() Then
                        oldAcceCount = oldAcceCount + 1
                    End If
                Next
                ' A row starts checked only when the caller's list already holds at least Qty
                ' accessories with that model code. Example: Qty 2 with one existing match leaves
                ' the row unchecked and clears blnCheckAll.
                If oldAcceCount <> 0 And oldAcceCount >= CDbl(tempTable.Rows(tempCount).Item("Qty").ToString()) Then
                    LVComp.Rows(rowIndex).Cells("Included").Value = True
                    CheckedRowIndex.Add(tempTable.Rows(tempCount).Item("ModelCode").ToString(), CType(rowIndex, String))
                Else
                    LVComp.Rows(rowIndex).Cells("Included").Value = False
                    blnCheckAll = False
                End If

            Else
                ' Starts as an empty Accessory and is replaced by the first existing accessory
                ' with the same model code, whose property values fill the row.
                Dim oAccessory As New Accessory
                For Each oAcce As Accessory In oldAccessories
                    If oAcce.ModelData.Item("ModelCode").Value.ToString() = tempTable.Rows(tempCount).Item("ModelCode").ToString() Then
                        oAccessory = oAcce
                        Exit For
                    End If
                Next
                rowIndex = LVComp.Rows.Add()
                LVComp.Rows(rowIndex).Cells("Quantity").Value = tempTable.Rows(tempCount).Item("Qty").ToString()
                For colcount As Integer = 0 To LVComp.Columns.Count - 1

                    If LVComp.Columns(colcount).Name = "Quantity" Or LVComp.Columns(colcount).Name = "Included" Then
                        Continue For
                    End If

                    If oAccessory.ModelData.PropertyExists(LVComp.Columns(colcount).Name) = True Then
                        LVComp.Rows(rowIndex).Cells(LVComp.Columns(colcount).Name).Value = oAccessory.ModelData.Item(LVComp.Columns(colcount).Name).Value.ToString()
                    End If
                Next
                'Set the Check Box
                LVComp.Rows(rowIndex).Cells("Included").Value = True
                CheckedRowIndex.Add(tempTable.Rows(tempCount).Item("ModelCode").ToString(), CType(rowIndex, String))
            End If
            LVComp.Rows(rowIndex).Selected = False
            ' The Description cell's Tag carries the component type name. SaveSymbolAccessoryXML
            ' reads it back to set ComponentType and to look up the type ID.
            LVComp.Rows(tempCount).Cells("Description").Tag = dataComponent.GetCompTypeFromCompTypeID(tempTable.Rows(tempCount).Item("ComponentTypeID").ToString())
        Next

        ' Places the header checkbox only after the rows exist, so its state can reflect
        ' blnCheckAll.
        show_checkBox(blnCheckAll)

    End Sub
    ''' <summary>
    ''' Turns the grid's check states into two results. Rows checked now but not on load become new
    ''' accessories in accessoriesData. Rows checked on load but unchecked now have their model
    ''' codes added to oDeletedAccessory. Rows whose state did not change produce nothing.
    ''' </summary>
    Private Sub SaveSymbolAccessoryXML()
        Dim CompTypeId As Integer
        Dim ModelCode As String
        Dim IndexCount As Integer
        Dim objSpec As PropertySpec
        Dim objModelData As ModelData
        Dim objcolProperties As Properties
        Dim newAccessories As New Accessories
        ' Counts accessories created in this pass, so their NameIDs run AccessoryID0, AccessoryID1
        ' and so on. The caller renumbers them when appending.
        IndexCount = 0
        For count As Integer = 0 To LVComp.Rows.Count - 1
            If LVComp.Rows(count).Cells("Included").Value = True Then
                ' Collection.Contains takes a string key, so count is matched against the
                ' row-index keys stored in PopulateCompList.
                If CheckedRowIndex.Contains(count) = False Then
                    ' One Accessory is created per unit of the row's Quantity. Example: Quantity 3
                    ' yields three accessories, each with Quantity.Value set to 3.
                    For iLoop As Integer = 0 To LVComp.Rows(count).Cells("Quantity").Value - 1
                        Dim objAccessory As New Accessory
                        IndexCount = IndexCount + 1
                        ModelCode = LVComp.Rows(count).Cells("ModelCode").Value
                        objAccessory.ComponentType = LVComp.Rows(count).Cells("Description").Tag
                        objAccessory.Application = strApplication 'idle condition
                        'get ComponentTypeID
                        CompTypeId = dataComponent.GetCompTypeIDFromCompType(LVComp.Rows(count).Cells("Description").Tag, appID)
                        ' Properties come fresh from the model database for the current unit type,
                        ' not from the grid cells.
                        objcolProperties = dataComponent.GetModelProperties(ModelCode, CurntUnitType)
                        objModelData = New ModelData
                        For index As Integer = 0 To objcolProperties.Count - 1
                            objSpec = objcolProperties.Item(index)
                            ' Unit-type properties are marked to show a list.
                            If objSpec.Datatype = PropertySpec.EnumDataType.UnitType Then
                                objSpec.ShowList = True
                            End If
                            objModelData.AddProperty(objSpec)
                        Next
                        objAccessory.ModelData = objModelData
                        objAccessory.LinkedData = GetDataLinkedToModel(objModelData.Item("ModelCode").Value)
                        objAccessory.NameID = "AccessoryID" + CType(IndexCount - 1, String)
                        objAccessory.Quantity.Value = LVComp.Rows(count).Cells("Quantity").Value
                        newAccessories.Add(objAccessory, False)
                    Next
                End If
            Else
                If CheckedRowIndex.Contains(count) = True Then
                    If oDeletedAccessory Is Nothing Then
                        oDeletedAccessory = New Collection
                    End If
                    ' The model code is used as both the item and the key, so the caller can test
                    ' membership with Contains.
                    oDeletedAccessory.Add(LVComp.Rows(count).Cells("ModelCode").Value.ToString(), LVComp.Rows(count).Cells("ModelCode").Value.ToString())
                End If
            End If
        Next
        ' Sorted by the Accessories collection's own Sort before being exposed as the result.
        newAccessories.Sort(False)
        accessoriesData = newAccessories

    End Sub
#End Region
    Public Sub New()
        InitializeComponent()
        ' Replaces control texts and the caption with localized resource strings.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    ''' <summary>
    ''' Configures and shows a fresh dialog instance, then applies its results to Accesories in
    ''' place. It returns "OK", "AddNew" or "Cancel". Returning "AddNew" without showing the dialog
    ''' happens when the model has no linked accessories of the same type. Additions are also stored
    ''' in this instance's oNewAccessory for GetAddedAccessory.
    ''' </summary>
    Public Function SelectLinkedAccessories(ByRef Accesories As Accessories, ByVal ModelCode As String, ByVal applicationType As String, ByVal UnitType As EnumUnitType, ByVal oFetchAccessory As Boolean) As String
        Dim oLinkedAccessoryFrm As New FLinkedAccessories
        Try
        oLinkedAccessoryFrm.drawingCalled = True
        Dim docDg As New HyDrawGenData
        oLinkedAccessoryFrm.appID = docDg.GetApplicationID(applicationType)
        oLinkedAccessoryFrm.CurntUnitType = UnitType
        ' The ComponentData is assigned to this instance too, because the lookups below run here
        ' rather than on the dialog instance.
        dataComponent = New ComponentData()
        oLinkedAccessoryFrm.dataComponent = dataComponent
        oLinkedAccessoryFrm.strApplication = applicationType
        oLinkedAccessoryFrm.SymbolModelCode = ModelCode
        oLinkedAccessoryFrm.oldAccessories = Accesories
        oLinkedAccessoryFrm.oFetchAccessory = oFetchAccessory
        docDg.Dispose()
        docDg = Nothing
        Try
            Dim modelCodeID As Integer = dataComponent.getModelCodeIDbyModelCode(ModelCode)
            Dim dtLinkedAccessoryTable As DataTable = dataComponent.GetLinkedAccessoryofSameComponentType(modelCodeID)
            If dtLinkedAccessoryTable IsNot Nothing Then
                If dtLinkedAccessoryTable.Rows.Count > 0 Then
                    oLinkedAccessoryFrm.oAccessoryTable = dtLinkedAccessoryTable
                Else
                    Return "AddNew"
                End If
            Else
                Return "AddNew"
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, resManager.GetString("LinkedAceessory"))
            ' On a lookup error the message is shown, no dialog opens and Accesories is left
            ' untouched.
            Return "Cancel"
        End Try
        ' OK comes from the OK button, Ignore from the More button, and Cancel from the Cancel
        ' button or any other close.
        Dim selRes As DialogResult = Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(oLinkedAccessoryFrm)
        If selRes = Windows.Forms.DialogResult.OK Then
            'accept changes
            If oFetchAccessory = True Then
                ' Removal walks backwards so removing an item does not shift the indexes still to
                ' be visited.
                If Not oLinkedAccessoryFrm.oDeletedAccessory Is Nothing Then
                    For index As Integer = Accesories.Count - 1 To 0 Step -1
                        Dim strModelCode As String = Accesories.Item(index).ModelData.Item("ModelCode").Value.ToString()
                        If oLinkedAccessoryFrm.oDeletedAccessory.Contains(strModelCode) = True Then
                            Accesories.RemoveItem(Accesories.Item(index))
                        End If
                    Next
                End If

                For Each oAccessory As Accessory In oLinkedAccessoryFrm.accessoriesData
                    ' Each appended accessory is named after the list's count before it is added.
                    ' Example: with 3 existing items, the new ones become AccessoryID3 and
                    ' AccessoryID4.
                    oAccessory.NameID = "AccessoryID" + CType(Accesories.Count, String)
                    Accesories.Add(oAccessory, False)
                Next
                oNewAccessory = oLinkedAccessoryFrm.accessoriesData
            Else
                ' Outside fetch mode every row started checked and is in CheckedRowIndex, so
                ' accessoriesData is always empty; only removals apply.
                If Not oLinkedAccessoryFrm.oDeletedAccessory Is Nothing Then
                    For index As Integer = Accesories.Count - 1 To 0 Step -1
                        Dim strModelCode As String = Accesories.Item(index).ModelData.Item("ModelCode").Value.ToString()
                        If oLinkedAccessoryFrm.oDeletedAccessory.Contains(strModelCode) = True Then
                            Accesories.RemoveItem(Accesories.Item(index))
                        End If
                    Next
                End If
            End If
            Return "OK"
        ElseIf selRes = Windows.Forms.DialogResult.Ignore Then
            'accept changes
            If Not oLinkedAccessoryFrm.oDeletedAccessory Is Nothing Then
                For index As Integer = Accesories.Count - 1 To 0 Step -1
                    Dim strModelCode As String = Accesories.Item(index).ModelData.Item("ModelCode").Value.ToString()
                    If oLinkedAccessoryFrm.oDeletedAccessory.Contains(strModelCode) = True Then
                        Accesories.RemoveItem(Accesories.Item(index))
                    End If
                Next
            End If

            For Each oAccessory As Accessory In oLinkedAccessoryFrm.accessoriesData
                oAccessory.NameID = "AccessoryID" + CType(Accesories.Count, String)
                Accesories.Add(oAccessory, False)
            Next
            oNewAccessory = oLinkedAccessoryFrm.accessoriesData
            Return "AddNew"
        Else
            'cancel
            If oFetchAccessory = False Then
                If Not oLinkedAccessoryFrm.oDeletedAccessory Is Nothing Then
                    For index As Integer = Accesories.Count - 1 To 0 Step -1
                        Dim strModelCode As String = Accesories.Item(index).ModelData.Item("ModelCode").Value.ToString()
                        If oLinkedAccessoryFrm.oDeletedAccessory.Contains(strModelCode) = True Then
                            Accesories.RemoveItem(Accesories.Item(index))
                        End If
                    Next
                End If
                If Not oLinkedAccessoryFrm.accessoriesData Is Nothing Then
                    For Each oAccessory As Accessory In oLinkedAccessoryFrm.accessoriesData
                        oAccessory.NameID = "AccessoryID" + CType(Accesories.Count, String)
                        Accesories.Add(oAccessory, False)
                    Next
                End If
                oNewAccessory = oLinkedAccessoryFrm.accessoriesData
            End If
            Return "Cancel"
        End If
        Finally
            oLinkedAccessoryFrm.Dispose()
        End Try
    End Function

    Private Sub ButSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButSave.Click

        ' Results must be computed before Close, because FormClosing skips its own save when the
        ' result is OK.
        SaveSymbolAccessoryXML()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds a LinkedData from two lookups for the model: linked documents and linked geometries.
    ''' Each row's columns 1 to 4 are file name, description, file name and folder. FolderPath joins
    ''' the last two, e.g. folder C:\Docs and a.pdf give C:\Docs\a.pdf. A lookup with no rows leaves
    ''' its property unset.
    ''' </summary>
    Private Function GetDataLinkedToModel(ByVal ModelCode As String) As LinkedData
        Dim objLinkedData As New LinkedData
        ' Without a ComponentData there is nothing to look up, so Nothing is returned instead of
        ' an empty LinkedData.
        If (dataComponent Is Nothing) = True Then
            Return Nothing
        End If
        Dim modelCodeId As Integer = dataComponent.getModelCodeIDbyModelCode(ModelCode)
        Dim dt As DataTable = dataComponent.GetLinkDocs(modelCodeId)
        Dim docLinks As LinkedDocuments
        Dim docLink As LinkedDocument
        If dt IsNot Nothing Then
            If dt.Rows.Count > 0 Then
                docLinks = New LinkedDocuments
                For Index As Integer = 0 To dt.Rows.Count - 1
                    docLink = New LinkedDocument
                    docLink.FileName = dt.Rows(Index).Item(1)
                    docLink.Description = dt.Rows(Index).Item(2)
                    Dim filename As String = dt.Rows(Index).Item(3)
                    Dim folderPath As String = dt.Rows(Index).Item(4)
                    docLink.FolderPath = folderPath + "\" + filename
                    docLinks.Add(docLink)
                Next
                objLinkedData.LinkedDocuments = docLinks
            End If
        End If

        Dim geomData As New GeometryData
        dt = geomData.GetLinkDataByModelCodeID(modelCodeId)

        If dt IsNot Nothing Then
            If dt.Rows.Count > 0 Then
                docLinks = New LinkedDocuments
                For Index As Integer = 0 To dt.Rows.Count - 1
                    docLink = New LinkedDocument
                    docLink.FileName = dt.Rows(Index).Item(1)
                    docLink.Description = dt.Rows(Index).Item(2)
                    Dim filename As String = dt.Rows(Index).Item(3)
                    Dim folderPath As String = dt.Rows(Index).Item(4)
                    docLink.FolderPath = folderPath + "\" + filename
                    docLinks.Add(docLink)
                Next
                objLinkedData.LinkedGeometries = docLinks
            End If
        End If
        geomData.Dispose()
        geomData = Nothing
        Return objLinkedData
    End Function

    Private Sub LVComp_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LVComp.SelectionChanged

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAddNew.Click

        SaveSymbolAccessoryXML()
        ' Ignore tells SelectLinkedAccessories to apply the changes and return "AddNew".
        Me.DialogResult = Windows.Forms.DialogResult.Ignore
        Me.Close()
    End Sub

    Private Sub ButCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Meaningful only after SelectLinkedAccessories has run on the same instance; until then it
    ''' returns Nothing.
    ''' </summary>
    Public Function GetAddedAccessory() As Accessories
        Return oNewAccessory
    End Function


    Private Sub FLinkedAccessories_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' OK and Ignore have already saved, so the save here runs only for Cancel or any other
        ' close.
        If Me.DialogResult = Windows.Forms.DialogResult.OK Or Me.DialogResult = Windows.Forms.DialogResult.Ignore Then
            Exit Sub
        End If
        If Me.oFetchAccessory = False Then
            'If the Form is Called from Add Accessory of Symbol and the user presses escape or cancel then deselect all Accessory.

            For i As Integer = 0 To LVComp.Rows.Count - 1
                LVComp.Rows(i).Cells("Included").Value = False
            Next
            ' With every row unchecked, each row that started checked is recorded for deletion,
            ' and no additions are produced.
            SaveSymbolAccessoryXML()

        End If
    End Sub

    Private Sub FLinkedAccessories_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The More button exists only in fetch mode, because only the Ignore result path handles
        ' it.
        BtnAddNew.Visible = oFetchAccessory
        If oAccessoryTable IsNot Nothing Then
            PopulateCompList(oAccessoryTable)
        End If
        Dim isEmpty As Boolean = True
        ' Hides property columns that are empty in every row. Columns 0 to 2 are never hidden:
        ' Included, Quantity and the first property column.
        For i As Integer = LVComp.Columns.Count - 1 To 3 Step -1
            isEmpty = True
            For j As Integer = 0 To LVComp.Rows.Count - 1
                If LVComp.Rows(j).Cells(i).Value IsNot Nothing Then
                    If LVComp.Rows(j).Cells(i).Value.ToString() <> String.Empty Then
                        isEmpty = False
                        Exit For
                    End If

                End If
            Next
            If isEmpty = True Then
                LVComp.Columns(i).Visible = False
            End If
        Next
    End Sub

    Private Sub FLinkedAccessories_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    Private Sub FLinkedAccessories_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        HyDrawCAD2022_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub


    Private WithEvents IncludedCheckBox As CheckBox
    ''' <summary>
    ''' Overlays a CheckBox on the Included column header to act as a check-all control. Its offset
    ''' of 5,12 and its size of 14 are scaled for the screen DPI; only the Location of the header
    ''' rectangle is kept.
    ''' </summary>
    Private Sub show_checkBox(ByVal InitialValue As Boolean)
        IncludedCheckBox = New CheckBox()
        Dim rect As Rectangle = LVComp.GetCellDisplayRectangle(0, -1, True)
        rect.X = ChangeDimValueAccordingToDPI(5, Me)
        rect.Y = ChangeDimValueAccordingToDPI(12, Me)
        With IncludedCheckBox
            .BackColor = Color.Transparent
        End With
        IncludedCheckBox.Name = "checkboxHeader"
        IncludedCheckBox.Size = New System.Drawing.Size(ChangeDimValueAccordingToDPI(14, Me), ChangeDimValueAccordingToDPI(14, Me))
        IncludedCheckBox.Location = rect.Location
        IncludedCheckBox.Checked = InitialValue
        LVComp.Controls.Add(IncludedCheckBox)
    End Sub
    Private Sub checkboxHeader_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IncludedCheckBox.CheckedChanged
        ' Acts only when the user has focused the header checkbox. When LVComp_CellEndEdit sets
        ' Checked in code, the rows are not overwritten.
        If IncludedCheckBox.Focused = True Then
            For Each row As DataGridViewRow In LVComp.Rows
                row.Cells(0).Value = IncludedCheckBox.Checked
            Next
            ' Commits the new values so the cell being edited shows them.
            LVComp.EndEdit()
            LVComp.RefreshEdit()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the header checkbox in step with the rows: it is checked only when no row in column 0
    ''' is unchecked.
    ''' </summary>
    Private Sub LVComp_CellEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles LVComp.CellEndEdit
        Dim allSel As Boolean = True
        If e.ColumnIndex = 0 Then
            For Each row As DataGridViewRow In LVComp.Rows
                If row.Cells(0).Value = False Then
                    allSel = False
                    Exit For
                End If
            Next
            If IncludedCheckBox IsNot Nothing Then
                IncludedCheckBox.Checked = allSel
            End If
        End If
    End Sub

    Private Sub LVComp_CellMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles LVComp.CellMouseUp
        If e.ColumnIndex = 0 Then
            ' Commits a checkbox click at once, so LVComp_CellEndEdit runs and the header updates
            ' without waiting for focus to leave the cell.
            LVComp.EndEdit()
            LVComp.RefreshEdit()
        End If
    End Sub

    ''' <summary>
    ''' Scales a design value by the control's horizontal DPI over 96. Example: at 144 DPI the
    ''' factor is 1.5, so 12 becomes 18. With no control the value is returned unchanged. If
    ''' CreateGraphics throws, the result is 0.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal oControl As Control) As Double
        Dim result As Double
        Try
            If Not oControl Is Nothing Then
                Dim g As Graphics = oControl.CreateGraphics()
                Dim dpiX As Single = g.DpiX
                Dim screenScalingFactor As Double = (dpiX) / 96.0F
                result = Value * screenScalingFactor
                g.Dispose()
            Else
                result = Value
            End If
        Catch ex As Exception

        End Try
        Return result
    End Function
End Class
