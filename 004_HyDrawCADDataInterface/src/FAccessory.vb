#Region "Declarations"

#Region "Imports"

Imports System.IO

'AutoCAD Dependency
Imports Autodesk.AutoCAD.ApplicationServices
Imports HyDrawControls
Imports HyDrawSystem
Imports HyDrawCAD_Settings

#End Region

#End Region

''' <summary>
''' Entry is through SelectComponent, which builds a separate FAccessory instance, gives it the
''' application ID, unit type, a ComponentData connection, the caller's current accessories and any
''' table of linked accessories, and then shows it modally through AutoCAD. In "all" mode the user
''' searches with dynamic fields (SerachResult fills DGVAll), copies rows into DGVSelected with
''' ButAdd and confirms; in linked mode the user ticks rows in DGVLinked. ButSave builds
''' accessoriesData, and SelectComponent merges it, plus any deletions, back into the caller's
''' collection.
''' </summary>
Public Class FAccessory
    Inherits System.Windows.Forms.Form

#Region "Events"

    ''' <summary>
    ''' Raised from FormClosed. It carries AccessoryHash when IDmodelCode differs from Nothing, and
    ''' Nothing otherwise.
    ''' </summary>
    Public Event SelectedAccessory(ByVal AccTable As Hashtable)
    ''' <summary>
    ''' Compared with Nothing in FormClosed. For an Integer, Nothing is 0, so the event carries the
    ''' hash only when this holds a non-zero ID.
    ''' </summary>
    Private IDmodelCode As Integer = 0
    ''' <summary>
    ''' Every library query goes through this object. SelectComponent creates it on the dialog
    ''' instance and FormClosed disposes it, so it can be used only while the dialog is open.
    ''' </summary>
    Private dataComponent As ComponentData

#End Region

#Region "Variable Declarations"

    ''' <summary>
    ''' Rows from GetLinkAccessoryData. Column 3 is the key that PopulateExistingAccessory puts in
    ''' row tags and that SaveAccessoriesData compares against.
    ''' </summary>
    Private ExistingAccessory As DataTable
    ''' <summary>
    ''' Difference map built by SaveAccessoriesData: True for keys newly selected, False for
    ''' existing keys that are no longer selected.
    ''' </summary>
    Private AccessoryHash As Hashtable

    Public drawingCalled As Boolean = False
    Private dataCom As New Properties
    Private acceHash As Hashtable
    Private isPage As Boolean = False

    Public ParentHandle As IntPtr

    ''' <summary>
    ''' ID of the current application, resolved in SelectComponent. It is passed to the
    ''' component-type and accessory queries so results are limited to that application.
    ''' </summary>
    Private appID As Integer 'Current application ID
    ''' <summary>
    ''' Application name, copied into each Accessory built at save.
    ''' </summary>
    Private strApplication As String  'Current applicationName

    ''' <summary>
    ''' Result of the dialog. Either save method replaces it on OK, and SelectComponent reads it
    ''' after ShowModalDialog returns.
    ''' </summary>
    Private accessoriesData As Accessories 'Added accessories
    Private CurntUnitType As Utilities.EnumUnitType ' Current programm's unit
    ''' <summary>
    ''' Shared by all instances. SetResourceManager must run before any FAccessory is constructed,
    ''' because the constructor and most handlers read localized strings through it.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager
    ''' <summary>
    ''' Set by SelectComponent on the dialog instance to the accessories it produced, and returned
    ''' by GetAddedAccessory.
    ''' </summary>
    Private oNewAccessory As Accessories
    ''' <summary>
    ''' Cached property table. It is cleared when the component type changes and refilled on demand
    ''' by ReadPropertyTable.
    ''' </summary>
    Private propertyTable As DataTable
    ''' <summary>
    ''' Loaded once per dialog by ReadSearchCriteria. It lists which properties get search fields,
    ''' with their condition, range percentage and master-table settings.
    ''' </summary>
    Private SearchCriteriaSettings As SearchCriteria
    ''' <summary>
    ''' Properties of the selected type. UpdateDesignSearchCriteria walks them to decide which
    ''' dynamic search fields to create.
    ''' </summary>
    Private oModelData As Properties
    ''' <summary>
    ''' BaseModel value of the selected type. When it is non-blank, UpdateControls loads master
    ''' lists by model family instead of by component type.
    ''' </summary>
    Private oModelFamily As String = ""
    ''' <summary>
    ''' Initial text for numeric search boxes, keyed by property internal name.
    ''' </summary>
    Private oDesignProp As New Dictionary(Of String, String)
    ''' <summary>
    ''' Number of dynamic search fields currently on the panel. UpdateSearchCriteria sizes its
    ''' arrays from it and expects controls numbered 2 to count+1 to exist.
    ''' </summary>
    Private PopulatedPropertyCount As Integer

    ''' <summary>
    ''' Filled only in linked mode. The key is a model code and the value is the row quantity, for
    ''' rows that were included when the dialog opened and are unticked at save; SelectComponent
    ''' removes every caller accessory whose model code is a key.
    ''' </summary>
    Private oDeletedAccessory As Collection
    ''' <summary>
    ''' The caller's accessories. They are counted per model code to decide which linked rows start
    ''' ticked.
    ''' </summary>
    Private oldAccessories As Accessories
    Private SymbolModelCode As String = String.Empty
    ''' <summary>
    ''' Linked accessory rows for the inserted model. The columns ComponentTypeID, ModelCode and Qty
    ''' are read when filling DGVLinked.
    ''' </summary>
    Private oAccessoryTable As DataTable
    ''' <summary>
    ''' Collection keyed by row index as a string, with the model code as the item. It records the
    ''' linked rows that were already ticked at load time, so saving can skip them or report them as
    ''' deleted.
    ''' </summary>
    Private CheckedRowIndex As Collection
    ''' <summary>
    ''' Set by SelectComponent when the model has linked rows. Load uses it to pick linked mode or
    ''' to disable that option.
    ''' </summary>
    Private isLinkedAccessory As Boolean = False

    Private ManufToolTip As New ToolTip
    ''' <summary>
    ''' True means the text box and duplicate detection use ModelCode. False means part-number
    ''' search: the ModelCode column is hidden and the model code travels in the PartNumber cell's
    ''' Tag.
    ''' </summary>
    Private IsModelCodeSearch As Boolean = True

#End Region

#Region "Sub New"
    ''' <summary>
    ''' Class constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ' Set the Form Caption
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

#End Region

#Region "Methods"
    ''' <summary>
    ''' Sets the resource manager.
    ''' </summary>
    ''' <param name="oResourceManager">The o resource manager.</param>
    ''' <remarks></remarks>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        ' Stored in a shared field, so it applies to every later instance of the dialog.
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Picks the builder that matches the visible mode. Both builders leave their result in
    ''' accessoriesData for SelectComponent.
    ''' </summary>
    Private Sub ButSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButSave.Click
        If RBtnAll.Checked Then
            SaveSymbolAccessoryXML()
        Else
            SaveSymbolAccessoryXMLLinkedAcc()
        End If
        ' SelectComponent checks for OK. Close raises FormClosed, which disposes dataComponent, so
        ' all library reads must happen before this point, as the save methods above do.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reads the search criteria.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadSearchCriteria()
        ' Settings are read once per instance. Because the argument is passed ByRef, the reader
        ' can replace the new instance with the deserialized object; an absent file keeps the
        ' defaults.
        If SearchCriteriaSettings Is Nothing Then
            SearchCriteriaSettings = New SearchCriteria
            ReadSearchCriteriaXmlFile(SearchCriteriaSettings)
        End If


    End Sub

    ''' <summary>
    ''' Reads the search criteria configuration file.
    ''' </summary>
    ''' <param name="SearchCriteriaSettings">The search criteria settings.</param>
    ''' <remarks></remarks>
    Private Sub ReadSearchCriteriaXmlFile(ByRef SearchCriteriaSettings As SearchCriteria)
        ' CUtility supplies the path of the settings file.
        Dim oUtil As New HyDrawCAD2022_Utility.CUtility

        ' Any read or parse error is swallowed. If it happens before the assignment, the caller
        ' keeps the freshly created, empty SearchCriteria.
        Try

            ' The serializer expects the XML root to map to SearchCriteria.
            Dim xSerial As New Xml.Serialization.XmlSerializer(GetType(SearchCriteria))
            Dim filePath As String = oUtil.SearchCriteriaSettingsFile
            If File.Exists(filePath) Then
                Dim reader As IO.StreamReader = Nothing
                Try
                    reader = New StreamReader(filePath)
                    ' The whole settings object is replaced by the file contents; nothing from the
                    ' empty instance is kept.
                    SearchCriteriaSettings = CType(xSerial.Deserialize(reader), SearchCriteria)
                Finally
                    If reader IsNot Nothing Then reader.Close()
                End Try
            Else
                ' A missing file leaves the caller holding the defaults (no property fields).
                SearchCriteriaSettings = New SearchCriteria
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Turns rows with the columns InternalName, PropertyDataType and DisplayName into a Properties
    ''' collection. PropertyDataType must convert to EnumDataType, and other columns are ignored.
    ''' </summary>
    Private Function GetPropSpecFromDataTable(ByVal otemp As DataTable) As Properties
        Dim oProp As Properties
        Dim oPropSpec As PropertySpec
        oProp = New Properties
        For i As Integer = 0 To otemp.Rows.Count - 1
            oPropSpec = New PropertySpec
            oPropSpec.InternalName = otemp.Rows(i)("InternalName")
            oPropSpec.Datatype = CType(otemp.Rows(i)("PropertyDataType"), PropertySpec.EnumDataType)
            oPropSpec.Name = otemp.Rows(i)("DisplayName")
            oProp.AddProperty(oPropSpec)
        Next
        Return oProp
    End Function
    ''' <summary>
    ''' Updates the design search criteria.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateDesignSearchCriteria()
        ' Rebuilds the dynamic search fields for the current component type. It picks the property
        ' source by mode, clears the old fields, adds one field per enabled property, and then
        ' moves the Search and Reset buttons below or beside them. It runs at load and on every
        ' type change.
        Dim oPropertyTable As New DataTable
        'Get the properties that are always displayed for each component type
        If ComboCompType.Text <> resManager.GetString("AllComponentTypes") Then
            ' Linked mode takes the accessory common properties for the type name. All mode takes
            ' the insert-symbol properties, filtered by application and unit type.
            If RbtnLinked.Checked Then
                oPropertyTable = dataComponent.GetAccesCommonProperties(ComboCompType.Text.ToString().Trim())
                oModelData = GetPropSpecFromDataTable(oPropertyTable)
            Else
                oModelData = dataComponent.GetPropertiesInsertSymbol(ComboCompType.Text.ToString().Trim, appID, CurntUnitType, "")
            End If
        Else
            ' The "AllComponentTypes" entry gives an empty property set, so only the fixed
            ' Manufacturer and model-code filters remain.
            oModelData = New Properties
        End If


        ' The settings must be loaded before fields are built, because SetDesignSearchParameter
        ' reads each property's condition, range and master-table flag from them.
        ReadSearchCriteria()
        ' Old fields are removed first so that names such as txtDesignProp2 are never present
        ' twice, which would break the lookups by name in UpdateSearchCriteria.
        ResetComponentControls()

        'Add all the properties enabled in the search criteria
        If SearchCriteriaSettings.DisplayProperty IsNot Nothing Then
            'Check if properties exists in the data
            If oModelData IsNot Nothing Then
                If oModelData.Count > 0 Then
                    ' Numbering starts at 2, and UpdateSearchCriteria looks fields up as Ctr + 2.
                    ' In the grid formula, index 2 lands in column 1 of row 0, beside the
                    ' manufacturer combo, which sits at the base position.
                    Dim ADDIndex As Integer = 2
                    ' The family drives UpdateControls, which runs from inside the loop below, so
                    ' it must be set before any field is built (none for a type without BaseModel).
                    oModelFamily = If(oModelData.GetPropertyByInternalName("BaseModel")?.Value, "")
                    For Ctr As Integer = 0 To oModelData.Count - 1
                        Dim oPropSpec As PropertySpec = oModelData.Item(Ctr)
                        ' Identity fields are skipped because they already have fixed controls.
                        ' The test is a substring match against this comma-joined text.
                        If Not "ModelCode,BaseModel,Manufaturer,PartNumber,Description".Contains(oPropSpec.InternalName) Then
                            ' Only properties enabled in the search-criteria file get a field.
                            If SearchCriteriaSettings.IsContains(oPropSpec.InternalName) Then
                                ' The index advances only when a field was really added. This
                                ' keeps the names contiguous, which UpdateSearchCriteria needs
                                ' because it visits every number from 2 to count+1.
                                If SetDesignSearchParameter(ADDIndex, oPropSpec, SearchCriteriaSettings) Then
                                    ADDIndex += 1
                                End If
                            End If
                        End If
                    Next
                    ' Example: three fields added leaves ADDIndex at 5, so the count is 3.
                    PopulatedPropertyCount = ADDIndex - 2
                End If
            End If
        End If

        ' Runs after all fields are placed, since the button row depends on the position of the
        ' last input.
        SetSearchButtonLocation()
    End Sub

    ''' <summary>
    ''' Counts ComboBox and TextBox controls on the panel and remembers the location of the last one
    ''' in collection order. It then sets the Top of both buttons relative to that location. Traced:
    ''' 3 inputs (ctr Mod 3 = 0) puts the buttons 29 scaled pixels below the last input; 4 inputs
    ''' (4/3 is not whole) puts them 4 scaled pixels above its Y, on the same row; 0 inputs gives
    ''' lastY 0 plus 41.
    ''' </summary>
    Private Sub SetSearchButtonLocation()
        Dim ctr As Integer = 0
        Dim oLastControlLocation As New Point
        'Determine the location of the Search and Clear button based on the no of controls added on the search panel
        For Each CTL As Control In PanelFirstSearchProperty.Controls
            If TypeOf CTL Is ComboBox Or TypeOf CTL Is TextBox Then
                ctr += 1
                oLastControlLocation = CTL.Location
            End If
        Next
        Dim yCount As Double = (ctr / 3)
        If ctr Mod 3 = 0 And ctr >= 3 Then
            If Math.Floor(yCount) = Math.Ceiling(yCount) Then
                For j As Integer = 0 To 3
                    ' 29 is converted for DPI, for example to 36.25 at 120 DPI, which rounds when
                    ' assigned to Top.
                    ButtSearch.Top = oLastControlLocation.Y + ChangeDimValueAccordingToDPI(29, Me)
                    ButtnClear.Top = oLastControlLocation.Y + ChangeDimValueAccordingToDPI(29, Me)
                Next
            Else
                For j As Integer = 0 To 3
                    ButtSearch.Top = oLastControlLocation.Y - ChangeDimValueAccordingToDPI(4, Me)
                    ButtnClear.Top = oLastControlLocation.Y - ChangeDimValueAccordingToDPI(4, Me)
                Next
            End If
        Else
            If Math.Floor(yCount) = Math.Ceiling(yCount) Then
                For j As Integer = 0 To 3
                    ButtSearch.Top = oLastControlLocation.Y + ChangeDimValueAccordingToDPI(41, Me)
                    ButtnClear.Top = oLastControlLocation.Y + ChangeDimValueAccordingToDPI(41, Me)
                Next
            Else
                For j As Integer = 0 To 3
                    ButtSearch.Top = oLastControlLocation.Y - ChangeDimValueAccordingToDPI(4, Me)
                    ButtnClear.Top = oLastControlLocation.Y - ChangeDimValueAccordingToDPI(4, Me)
                Next
            End If
        End If
    End Sub

    Private Sub AddSearchAndClearButton(ByVal CriteriaExists As Boolean)

    End Sub

    ''' <summary>
    ''' Resets the component controls.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetComponentControls()

        'Remove all the design properties except Manufacturer
        Dim oCtrlCol As Control.ControlCollection = PanelFirstSearchProperty.Controls
        ' Iterates backwards because removing from a ControlCollection shifts later indexes; a
        ' forward loop would skip the control after each one removed.
        For Ctr As Integer = oCtrlCol.Count - 1 To 0 Step -1
            Dim ctrl As Control = oCtrlCol(Ctr)
            ' Only the four fixed controls survive. Every dynamic label, text box and combo goes.
            If ctrl.Name <> "lblManufacturer" And ctrl.Name <> "CombManufacturer" And ctrl.Name <> "ButtSearch" And ctrl.Name <> "ButtnClear" Then
                PanelFirstSearchProperty.Controls.Remove(ctrl)
            End If
        Next
        ' Resetting the count stops UpdateSearchCriteria from looking for the fields just removed.
        PopulatedPropertyCount = 0
    End Sub

    ''' <summary>
    ''' Creates one label and one input for a property at the grid slot derived from Index. It
    ''' returns False without adding anything when a combo cannot be filled, so the caller does not
    ''' advance the index.
    ''' </summary>
    Private Function SetDesignSearchParameter(ByVal Index As Integer, ByVal PropSpec As PropertySpec, Optional ByVal SearchCriteriaSettings As SearchCriteria = Nothing) As Boolean
        If PropSpec Is Nothing Then
            Return False
        End If
        Dim sPropName As String = PropSpec.InternalName
        Dim sPropDispName As String = PropSpec.Name
        Dim PropDataType As Integer = PropSpec.Datatype
        'Get the property info to determine if master table exists
        Dim oPropInfo As oPropertyy = SearchCriteriaSettings.GetPropertyy(sPropName)
        Dim UseTextControl As Boolean = False
        Dim oControlName As String = ""
        Dim ocontrolPosition As New Point
        Dim olabelPosition As New Point
        ' Slots are offset from the manufacturer combo and its label, so moving those controls in
        ' the designer moves the whole grid.
        ocontrolPosition = CombManufacturer.Location
        olabelPosition = lblManufacturer.Location
        Dim osize As New Size

        ' Three slots per row, with a pitch of 184 by 44 at 96 DPI. Example: Index 5 gives Row =
        ' Floor(4/3) = 1 and Column = 4 Mod 3 = 1, an offset of (184, 44), or (276, 66) at 144
        ' DPI.
        If Index > 0 Then
            Dim Row As Integer = Math.Floor((Index - 1) / 3)
            Dim Column As Integer = (Index - 1) Mod 3
            ocontrolPosition = New System.Drawing.Point(ocontrolPosition.X + ChangeDimValueAccordingToDPI(Column * 184, Me), ocontrolPosition.Y + ChangeDimValueAccordingToDPI(Row * 44, Me))
            olabelPosition = New System.Drawing.Point(olabelPosition.X + ChangeDimValueAccordingToDPI(Column * 184, Me), olabelPosition.Y + ChangeDimValueAccordingToDPI(Row * 44, Me))
        End If
        ' Every dynamic input copies the manufacturer combo's size and anchor so that the grid
        ' stays aligned.
        osize = CombManufacturer.Size
        Dim olabel As New Label
        ' UpdateSearchCriteria finds these controls by name. The names "lblDesignProp"&N,
        ' "txtDesignProp"&N and "txtDesignProp"&N&"Comb" must stay in step with it.
        olabel.Name = "lblDesignProp" & Index
        olabel.AccessibleName = "lblDesignProp" & Index
        olabel.Location = olabelPosition
        olabel.AutoSize = False
        olabel.Size = New Size(ChangeDimValueAccordingToDPI(174, olabel), ChangeDimValueAccordingToDPI(18, olabel))
        olabel.AutoEllipsis = True
        olabel.Visible = True
        olabel.Anchor = lblManufacturer.Anchor
        olabel.Font = (lblManufacturer.Font)
        olabel.BackColor = lblManufacturer.BackColor
        ' The label's Tag carries the internal name that becomes the criterion key in the search
        ' arrays.
        olabel.Tag = sPropName
        ' Datatype 4 and master-table properties get a drop-down list. The numeric datatypes 1 to
        ' 3 get a free-text box.
        If PropDataType = 4 Or oPropInfo.UseMaster Then
            Dim OComboControl As New ComboBox
            OComboControl.Name = "txtDesignProp" & Index & "Comb"
            OComboControl.AccessibleName = "txtDesignProp" & Index & "Comb"
            OComboControl.Location = ocontrolPosition
            OComboControl.Size = osize
            OComboControl.Anchor = CombManufacturer.Anchor
            OComboControl.Visible = True
            OComboControl.DropDownStyle = ComboBoxStyle.DropDownList
            OComboControl.BackColor = Color.White
            olabel.Text = sPropDispName
            ' When the combo cannot be filled (no master rows), the method returns before either
            ' control is added, so the property is dropped from the search.
            If Not ComboControls(Index, OComboControl, PropDataType, oPropInfo, PropSpec) Then
                Return False
            End If
            PanelFirstSearchProperty.Controls.Add(OComboControl)
        ElseIf PropDataType = 2 Or PropDataType = 1 Or PropDataType = 3 Then
            Dim oTextControl As New TextBox
            ' Packed as "condition@range", for example "=@10". UpdateSearchCriteria splits it on
            ' '@' to get the condition and the percentage.
            oTextControl.Tag = oPropInfo.Condition & "@" & oPropInfo.Range
            oTextControl.Name = "txtDesignProp" & Index
            oTextControl.AccessibleName = "txtDesignProp" & Index
            oTextControl.Location = ocontrolPosition
            oTextControl.Visible = True
            oTextControl.Anchor = CombManufacturer.Anchor
            oTextControl.BackColor = Color.White
            oTextControl.Size = osize
            If oDesignProp.ContainsKey(PropSpec.InternalName) Then
                oTextControl.Text = oDesignProp(PropSpec.InternalName)
            End If
            olabel.Text = sPropDispName
            ' Example: Condition "=" with Range "10" gives the label "Name  =  +/- 10%". A non-"="
            ' condition is appended as is, except for datatype 1, which shows only the name.
            If oPropInfo.Condition = "=" And oPropInfo.Range <> "" Then
                olabel.Text += "  " & oPropInfo.Condition & "  +/- " & oPropInfo.Range & "%"
            ElseIf PropDataType <> 1 Then
                olabel.Text += "  " & oPropInfo.Condition

            End If
            PanelFirstSearchProperty.Controls.Add(oTextControl)
        End If
        PanelFirstSearchProperty.Controls.Add(olabel)
        Return True
    End Function

    ''' <summary>
    ''' Fills a new combo. Datatype 4 gets the fixed Any/Yes/No list; master-table properties are
    ''' delegated to UpdateControls. It returns False only when the master list cannot be loaded.
    ''' </summary>
    Private Function ComboControls(ByVal index As Integer, ByRef ComboControl As ComboBox, ByVal oPropDataType As Integer, ByVal propobj As oPropertyy, ByVal PropSpec As PropertySpec) As Boolean
        Dim bIsComboControl As Boolean = False
        If oPropDataType = 4 Then
            bIsComboControl = True
        ElseIf propobj.UseMaster Then
            bIsComboControl = True
        End If
        If bIsComboControl Then
            If oPropDataType = 4 Then
                ComboControl.Items.Add(resManager.GetString("Any"))
                ComboControl.Items.Add(resManager.GetString("Yes"))
                ComboControl.Items.Add(resManager.GetString("No"))
                ' "Any" comes first and is preselected. GetConvertedValue turns it into an empty
                ' string, which means no filter on that property.
                ComboControl.Text = ComboControl.Items(0)
            Else
                Return UpdateControls(ComboControl, propobj.TableName)
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Updates controls.
    ''' </summary>
    ''' <param name="ComboControl">The combo control.</param>
    ''' <param name="oTableName">Name of the o table.</param>
    ''' <remarks></remarks>
    Private Function UpdateControls(ByRef ComboControl As ComboBox, ByVal oTableName As String) As Boolean
        ' Master values come from the model family when one is known, and otherwise from the
        ' component type text. A Nothing or empty table returns False, which makes the caller drop
        ' the property.
        If oModelFamily.Trim = "" Then
            ComboControl.Enabled = True
        End If
        Dim oMasterData As DataTable
        Dim oComptype As String = ComboCompType.Text
        If oModelFamily.Trim = "" Then
            oMasterData = dataComponent.GetMasterTableByComponentType(oComptype, oTableName)
        Else
            oMasterData = dataComponent.GetMasterTableByModelFamily(oModelFamily, oTableName)
        End If
        If oMasterData IsNot Nothing Then

            If oMasterData.Rows.Count > 0 Then
                ComboControl.Items.Clear()
                ' With a single value there is nothing to choose, so the value is preselected and
                ' the combo is disabled, with no "Any" entry.
                If oMasterData.Rows.Count = 1 Then
                    ComboControl.Items.Add(oMasterData.Rows(0).Item(0).ToString)
                    ComboControl.Text = ComboControl.Items(0)
                    ComboControl.Enabled = False
                Else
                    ComboControl.Enabled = True
                    ' With several values, "Any" is prepended as the default so that the property
                    ' stays unfiltered until the user picks a value.
                    ComboControl.Items.Add(resManager.GetString("Any"))
                    For Cnt As Integer = 0 To oMasterData.Rows.Count - 1
                        Dim sVal As String = oMasterData.Rows(Cnt).Item(0).ToString()
                        ComboControl.Items.Add(sVal)
                    Next
                    ComboControl.Text = ComboControl.Items(0)
                End If
                ' The Tag records which master table the list came from.
                ComboControl.Tag = oTableName
            Else
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Saves the accessories data.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveAccessoriesData()
        'create a structure of hash table to save the accessory's data
        If AccessoryHash IsNot Nothing Then
            AccessoryHash = Nothing
        End If
        AccessoryHash = New Hashtable

        ' Builds the difference between the current selection and the stored links. Every selected
        ' row's Tag goes in as True; each existing key in column 3 is removed when already present
        ' and added as False otherwise. Example: selected {A,B} and existing {B,C} give {A:True,
        ' C:False}. Row tags must be distinct, since Hashtable.Add rejects a duplicate key.
        For Each DRow As DataGridViewRow In DGVSelected.Rows
            AccessoryHash.Add(DRow.Tag.ToString(), True)
        Next
        If ExistingAccessory Is Nothing Then Exit Sub
        For Cnt As Integer = 0 To ExistingAccessory.Rows.Count - 1
            If AccessoryHash.Contains(ExistingAccessory.Rows(Cnt).Item(3).ToString()) Then
                AccessoryHash.Remove(ExistingAccessory.Rows(Cnt).Item(3).ToString())
            Else
                AccessoryHash.Add(ExistingAccessory.Rows(Cnt).Item(3).ToString, False)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs on both OK and Cancel. It notifies listeners first and then releases the library
    ''' connection.
    ''' </summary>
    Private Sub FAcceessory_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If IDmodelCode <> Nothing Then
            RaiseEvent SelectedAccessory(AccessoryHash)
        Else
            RaiseEvent SelectedAccessory(Nothing)
        End If
        'Dispose Component Data instance
        If dataComponent IsNot Nothing Then
            ' After this the data component is gone. Setting it to Nothing makes a second close
            ' skip the disposal.
            dataComponent.Dispose()
            dataComponent = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Fills the checked combo with "All" plus the names in column 1 of the manufacturer table.
    ''' "All" is added inside the Try, so a failed query leaves only "All".
    ''' </summary>
    Private Sub PopulateManufacturer()
        'get manufacturer from db
        CombManufacturer.Items.Clear()
        Dim dt As DataTable = dataComponent.GetManufacturers()
        Try
            CombManufacturer.Items.Add(resManager.GetString("All"))
            For Ctr As Integer = 0 To dt.Rows.Count - 1
                CombManufacturer.Items.Add(dt.Rows(Ctr)(1))
            Next
            CombManufacturer.SetItemChecked(0, True)
            CombManufacturer.Select(0, 1)

            ' The text "All" is what SerachResult tests for in order to send every listed
            ' manufacturer.
            If CombManufacturer.Items.Count > 1 Then
                CombManufacturer.SetItemChecked(0, True)
                CombManufacturer.Text = resManager.GetString("All")
            Else
                If CombManufacturer.Items.Count > 0 Then
                    CombManufacturer.Text = CombManufacturer.Items(0)
                End If

            End If
            ' Clears the text selection left by the earlier Select call.
            CombManufacturer.Select(0, 0)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fills DGVLinked from the linked accessory table, then hides each column from the last one
    ''' down to index 3 when every row's cell is Nothing or empty. The Included, Quantity and first
    ''' property columns stay visible. Example: a Size column blank for all rows is hidden.
    ''' </summary>
    Private Sub PopulateLinkedAccessories()
        If oAccessoryTable IsNot Nothing Then
            PopulateCompList(oAccessoryTable)
        End If
        Dim blnHide As Boolean = True
        For i As Integer = Me.DGVLinked.Columns.Count - 1 To 3 Step -1
            blnHide = True
            For j As Integer = 0 To DGVLinked.Rows.Count - 1
                If DGVLinked.Rows(j).Cells(i).Value IsNot Nothing Then
                    If DGVLinked.Rows(j).Cells(i).Value.ToString() <> String.Empty Then
                        blnHide = False
                        Exit For
                    End If
                End If
            Next
            If blnHide = True Then
                DGVLinked.Columns(i).Visible = False
            End If
        Next

    End Sub
    ''' <summary>
    ''' Order matters here. Setting ChkCompAsAcc fires its CheckedChanged handler only when the
    ''' value actually changes, and that handler loads the type list. The check at the end loads the
    ''' list when no event fired.
    ''' </summary>
    Private Sub FAcceessory_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The saved setting means "search accessory types", so the checkbox, which means "use
        ' components", is set to its inverse.
        If My.Settings.SearchAccessories Then
            ChkCompAsAcc.Checked = False
        Else
            ChkCompAsAcc.Checked = True
        End If


        ' Linked mode is offered only when SelectComponent found linked rows for the model.
        ' Otherwise the option is disabled and all mode is forced.
        If isLinkedAccessory Then
            PopulateLinkedAccessories()
            RbtnLinked.Checked = True
        Else
            RbtnLinked.Enabled = False
            RBtnAll.Checked = True
        End If

        ' This runs before SearchUsing is read, so it must not depend on the model-code label or
        ' on IsModelCodeSearch.
        UpdateDesignSearchCriteria()
        ' Any other SearchUsing value keeps the default, which is model-code search.
        If SearchCriteriaSettings.SearchUsing = "MODELCODE" Then
            LblModelCode.Text = resManager.GetString("ModelCode")
            IsModelCodeSearch = True
        ElseIf SearchCriteriaSettings.SearchUsing = "PARTNUMBER" Then
            LblModelCode.Text = resManager.GetString("PartNumber")
            IsModelCodeSearch = False
        End If
        PopulateManufacturer()
        ' Fallback for when the checkbox event did not fire because its value was unchanged.
        If Me.ComboCompType.Items.Count = 0 Then
            PopulateComponentTypes(My.Settings.SearchAccessories)
        End If

    End Sub

    ''' <summary>
    ''' Populates the existing accessory.
    ''' </summary>
    ''' <param name="modelCodeID">The model code ID.</param>
    ''' <remarks></remarks>
    Private Sub PopulateExistingAccessory(ByVal modelCodeID As Integer)

        ' Maps table columns 0, 2 and 1 to grid cells 0, 1 and 2, and stores column 3 in the row
        ' Tag. That is the same key SaveAccessoriesData compares against.
        ExistingAccessory = dataComponent.GetLinkAccessoryData(modelCodeID)

        For i As Integer = 0 To ExistingAccessory.Rows.Count - 1
            Dim dr As New DataGridViewRow
            dr.Cells(0).Value = ExistingAccessory.Rows(i).Item(0).ToString()
            dr.Tag = ExistingAccessory.Rows(i).Item(3).ToString()
            dr.Cells(1).Value = ExistingAccessory.Rows(i).Item(2).ToString()
            dr.Cells(2).Value = ExistingAccessory.Rows(i).Item(1).ToString()
            DGVSelected.Rows.Add(dr)
        Next
        Dim itm As ListViewItem = Nothing
    End Sub

    Private Sub LSCompType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ComboCompType.Items.Count = 0 Then Exit Sub

    End Sub

    ''' <summary>
    ''' Binds search results to DGVAll through a BindingSource and swaps each header for an
    ''' auto-filter header. It then titles columns with unit-aware display names, hides ID columns,
    ''' and widens columns so that the grid is filled.
    ''' </summary>
    Private Sub PopulateCompList(ByVal compType As String, ByVal ModelCode As String, ByVal tempTable As DataTable, ByVal SearchCriteria() As String)

        Dim colIndex As Integer = 0
        ' Columns are cleared before the empty check, so a search with no hits also removes the
        ' previous results.
        DGVAll.Columns.Clear()
        If tempTable.Rows.Count = 0 Then
            MsgBox(resManager.GetString("SearchIsCompleteNoResultToDisplay") & Environment.NewLine & resManager.GetString("ChangeTheSearchCriteriaAndTryAgain"), , Me.Text)
            Exit Sub
        End If
        Dim oBindinSrc As New BindingSource(tempTable, Nothing)
        DGVAll.DataSource = oBindinSrc
        Dim oUnitDetails As DataTable = MDataInterface.GetUnitDetails()
        Dim oUnitCategory As DataTable = MDataInterface.GetUnitCategory()
        ' The result must include ComponentTypeId. It is hidden here but read by ButAdd to tag the
        ' chosen row.
        Dim oCol As DataGridViewColumn = DGVAll.Columns("ComponentTypeId")
        oCol.Visible = False
        Dim tmpCol As DataGridViewColumn
        Dim ToatalSize As Double = 0
        For Each tmpCol In DGVAll.Columns
            tmpCol.HeaderCell = New VESTDataGridViewAutoFilter.DataGridViewAutoFilterColumnHeaderCell(tmpCol.HeaderCell)
            tmpCol.HeaderText = GetPropertyDisplayname(tmpCol.Name, CurntUnitType, oUnitDetails, oUnitCategory)
            ' A blank display name falls back to the raw column name.
            If tmpCol.HeaderText.Trim = "" Then tmpCol.HeaderText = tmpCol.Name
            ' The header text is compared, not the column name, so this hides the column only when
            ' no display name replaced the raw text.
            If tmpCol.HeaderText.ToUpperInvariant.Equals("MODELCODEID") Then
                tmpCol.Visible = False
            End If
            ' In part-number mode the ModelCode column is hidden but keeps its values, which
            ' ButAdd still reads.
            If IsModelCodeSearch = False Then
                If tmpCol.Name.ToUpperInvariant.Equals("MODELCODE") Then
                    tmpCol.Visible = False
                End If
            End If
            tmpCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            ' Minimum width of 6 pixels per header character. Example: "Rated Flow" has 10
            ' characters, so at least 60 pixels.
            If tmpCol.Width < tmpCol.HeaderText.Length * 6 Then
                tmpCol.Width = tmpCol.HeaderText.Length * 6
            End If
            If tmpCol.Visible Then ToatalSize += tmpCol.Width
        Next
        ' When the visible widths add up to less than the grid, the last column stretches to fill
        ' the gap. If that column is the hidden ComponentTypeId, the one before it stretches
        ' instead.
        If ToatalSize < DGVAll.Width Then
            If DGVAll.Columns.Item(DGVAll.Columns.Count - 1).Name = "ComponentTypeId" Then
                DGVAll.Columns.Item(DGVAll.Columns.Count - 2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Else
                ' The extra 22 pixels, scaled for DPI, leave room for the grid line and the sort
                ' glyph beside the header text.
                DGVAll.Columns.Item(DGVAll.Columns.Count - 1).MinimumWidth = DGVAll.Columns.Item(DGVAll.Columns.Count - 1).HeaderCell.Size.Width + ChangeDimValueAccordingToDPI(22, Me) '8px For Grid Line And another 14 px for sort ascending/ Descending Icon
                DGVAll.Columns.Item(DGVAll.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            End If
        End If
        DGVAll.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.[False]
    End Sub
    Public Function GetPropertyDisplayname(ByVal internalName As String, ByVal UnitType As Utilities.EnumUnitType, ByVal oUnitCategory As DataTable, ByVal oUnitDetails As DataTable) As String
        Dim oRes As String
        ' Looks up the row for the internal name. Item 2 is the display text and item 1 is a
        ' unit-category ID, where 0 means no unit. Otherwise the imperial or metric unit of that
        ' category is appended in braces, as "Name {unit}".
        Dim oRows As DataRow() = oUnitDetails.Select("InternalName ='" & internalName & "'")
        If oRows.Length = 0 Then
            Return internalName
        End If
        oRes = oRows(0).Item(2)
        Dim oUnity As Integer = oRows(0).Item(1)
        ' A category of 0 returns the bare display text, with no braces.
        If oUnity = 0 Then Return oRes
        Dim CatRow As DataRow()
        Dim Primaryunit As String

        If oUnitCategory.Rows.Count > 0 Then
            ' Assumes the category ID exists in the table, since CatRow(0) is read without a
            ' length check.
            CatRow = oUnitCategory.Select("UnitCategoryID ='" & oUnity & "'")
            'primaryunit holds the metric or imperial as per the unitType
            If UnitType = Utilities.EnumUnitType.UnitImperial Then
                Primaryunit = CatRow(0).Item("ImperialUnit")
            Else
                Primaryunit = CatRow(0).Item("MetricUnit")
            End If
            Return oRes & " {" & Primaryunit & "}"
        Else
            Return oRes
        End If
    End Function

    ''' <summary>
    ''' Scales a 96-DPI pixel value by the control's horizontal DPI. Example: 184 at 120 DPI gives
    ''' 230. A Nothing control returns the value unchanged, and an exception returns the function's
    ''' default of 0.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal CurrentForm As Control) As Double
        Try
            If CurrentForm IsNot Nothing Then
                Dim ctrlGraph As Graphics
                ' A Graphics object is created from the control on each call and disposed after
                ' the DPI is read.
                ctrlGraph = CurrentForm.CreateGraphics()
                Dim dScaleFac As Double = ctrlGraph.DpiX / 96
                ChangeDimValueAccordingToDPI = Value * dScaleFac
                ctrlGraph.Dispose()
            Else
                ChangeDimValueAccordingToDPI = Value
            End If
        Catch ex As Exception
        End Try

    End Function
    ''' <summary>
    ''' Adds the symbole accessories to hash table
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub ButAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButAdd.Click

        If DGVAll.SelectedRows.Count > 0 Then
            Dim DrSel As DataGridViewRow = DGVAll.SelectedRows(0)
            Dim ColSum As Double
            'If the controls are not added, create the controls
            If Not DGVSelected.Columns.Contains("Quantity") Then
                DGVSelected.Columns.Add("Quantity", "QTY")
                DGVSelected.Columns.Item("Quantity").Frozen = True
                DGVSelected.Columns.Item("Quantity").ReadOnly = False
            End If

            'Copy the required columns from the search result grid
            For Each oCol As DataGridViewColumn In DGVAll.Columns
                ' Copies the visible result columns that are not yet present, reusing each one's
                ' cell template. Later searches that return other columns widen the grid rather
                ' than replace it.
                If oCol.Visible = True And Not DGVSelected.Columns.Contains(oCol.Name) Then
                    Dim oselectedGridCol As New DataGridViewColumn(oCol.CellTemplate)
                    oselectedGridCol.HeaderText = oCol.HeaderText
                    oselectedGridCol.Name = oCol.Name
                    DGVSelected.Columns.Add(oselectedGridCol)
                End If
            Next
            'Always maximize the visible properties
            ColSum = 0
            Dim tmpCol As DataGridViewColumn
            ' Same width rule as the results grid, except that hidden columns are counted too.
            For Each tmpCol In DGVSelected.Columns
                tmpCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                If tmpCol.Width < tmpCol.HeaderText.Length * 6 Then
                    tmpCol.Width = tmpCol.HeaderText.Length * 6
                End If
                ColSum += tmpCol.Width
            Next
            If ColSum < DGVSelected.Width Then
                If DGVSelected.Columns.Item(DGVSelected.Columns.Count - 1).Name = "ComponentTypeId" Then
                    DGVSelected.Columns.Item(DGVSelected.Columns.Count - 2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                Else
                    DGVSelected.Columns.Item(DGVSelected.Columns.Count - 1).MinimumWidth = DGVSelected.Columns.Item(DGVSelected.Columns.Count - 1).HeaderCell.Size.Width
                    DGVSelected.Columns.Item(DGVSelected.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                End If
            End If

            ' In part-number mode this still reads the hidden ModelCode cell of the search row.
            ' That value is stored in the PartNumber Tag below.
            Dim currentModelCodeADD As String = CType(DrSel.Cells.Item("ModelCode").Value, String)
            Dim isSelected As Boolean = False

            'for the symbol model code search convert in to model code search,
            'and increase the quanityt in all other cases treat it as part number search, and increase the quantity
            If IsModelCodeSearch Then
                For Each oselectedDR As DataGridViewRow In DGVSelected.Rows
                    If oselectedDR.Cells.Item("ModelCode").Value = currentModelCodeADD Then
                        If oselectedDR.Cells.Item("Quantity").Value >= 10 Then
                            MsgBox(resManager.GetString("QuantityCannotExceedTen"), , Me.Text)
                            Exit Sub
                        End If
                        oselectedDR.Cells.Item("Quantity").Value += 1
                        ' The Tag mirrors the last valid quantity. The cell validator restores it
                        ' when an edit is rejected.
                        oselectedDR.Cells.Item("Quantity").Tag += 1

                        isSelected = True
                        Exit For
                    End If
                Next
            Else
                ' In part-number mode rows are matched on the model code kept in the PartNumber
                ' cell's Tag; rows without that Tag are never matched.
                For Each oselectedDR As DataGridViewRow In DGVSelected.Rows
                    If Not oselectedDR.Cells.Item("PartNumber").Tag Is Nothing Then
                        If oselectedDR.Cells.Item("PartNumber").Tag = currentModelCodeADD Then
                            If oselectedDR.Cells.Item("Quantity").Value >= 10 Then
                                MsgBox(resManager.GetString("QuantityCannotExceedTen"), , Me.Text)
                                Exit Sub
                            End If
                            oselectedDR.Cells.Item("Quantity").Value += 1
                            oselectedDR.Cells.Item("Quantity").Tag += 1

                            isSelected = True
                            Exit For
                        End If
                    End If
                Next
            End If

            'the property not available in the selected grid need to be added from here
            If isSelected = False Then


                ' Captures the visible values of the chosen search row by column name before the
                ' new row is added.
                Dim oRowIndex As Integer = DGVAll.SelectedRows(0).Index
                'Adding hidden property details which are not available in grid to selected grid
                Dim oRowValues As New Dictionary(Of String, Object)
                For Each oCol As DataGridViewColumn In DGVAll.Columns
                    If oCol.Visible = True Then
                        oRowValues.Add(oCol.Name, DGVAll.Rows(oRowIndex).Cells(oCol.Name).Value)
                    End If
                Next

                ' Adds an empty row and then fills it column by column. Columns that this result
                ' set does not have, left over from earlier searches, get an empty string.
                Dim newRowIndex As Integer = DGVSelected.Rows.Add()

                For Each oCol As DataGridViewColumn In DGVSelected.Columns
                    If oCol.Name = "Quantity" Then
                        DGVSelected.Rows(newRowIndex).Cells("Quantity").Value = 1
                        DGVSelected.Rows(newRowIndex).Cells("Quantity").Tag = 1
                    Else
                        ' Every column except Quantity is made read-only, so quantity is the only
                        ' thing the user can edit here.
                        oCol.ReadOnly = True
                        If oRowValues.ContainsKey(oCol.Name) Then
                            DGVSelected.Rows(newRowIndex).Cells(oCol.Name).Value = oRowValues(oCol.Name)
                        Else
                            DGVSelected.Rows(newRowIndex).Cells(oCol.Name).Value = ""
                        End If
                        If IsModelCodeSearch = False Then
                            If oCol.Name.ToUpperInvariant.Equals("PARTNUMBER") Then
                                ' Keeps the model code on the PartNumber cell.
                                ' SaveSymbolAccessoryXML reads it there in part-number mode.
                                DGVSelected.Rows(newRowIndex).Cells(oCol.Name).Tag = currentModelCodeADD
                            End If
                        End If

                    End If

                Next

                ' The row Tag takes the ComponentTypeId. At save it is converted to Integer to
                ' find the type name and code.
                DGVSelected.Rows(newRowIndex).Tag = DrSel.Cells.Item("ComponentTypeId").Value
            End If
            DGVSelected.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.[False]
        End If
        ' Refreshes Add, OK and Remove. OK in all mode depends on the selected grid now having
        ' rows.
        EnableControls()
    End Sub

    Private Sub LVComp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        EnableControls()
    End Sub

    Private Sub LVSelComp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        EnableControls()
    End Sub

    ''' <summary>
    ''' Removes the selected accessories.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub ButRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButRemove.Click
        ' The grid is single-select, so at most one row is removed per click.
        If DGVSelected.SelectedRows.Count > 0 Then
            DGVSelected.Rows.Remove(DGVSelected.SelectedRows(0))
        End If
    End Sub

    ''' <summary>
    ''' Enable/disable controls.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EnableControls()
        ' In all mode OK needs at least one selected row. In linked mode it needs any linked row,
        ' ticked or not.
        If DGVAll.SelectedRows.Count = 0 Then
            ButAdd.Enabled = False
        Else
            ButAdd.Enabled = True
        End If
        If RBtnAll.Checked Then
            If DGVSelected.Rows.Count = 0 Then
                ButSave.Enabled = False
            Else
                ButSave.Enabled = True
            End If
        Else

            If DGVLinked.Rows.Count > 0 Then

                ButSave.Enabled = True
            Else

                ButSave.Enabled = False
            End If
        End If

        If DGVSelected.SelectedRows.Count = 0 Then
            ButRemove.Enabled = False
        Else
            ButRemove.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Reads the symbol accessory XML.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReadSymbolAccessoryXML()

        ' Puts accessoriesData back into the selected grid, one row per model code. An accessory
        ' whose model code matches an existing row raises that row's quantity by one instead of
        ' adding a row.
        If accessoriesData Is Nothing Then Exit Sub

        Dim itm As ListViewItem = Nothing

        For i As Integer = 0 To accessoriesData.Count - 1
            Dim oAccs As Accessory = accessoriesData(i)

            ' The row count is read again for each accessory, so rows added for earlier
            ' accessories in this pass are also checked for matches.
            Dim OverlapCount As Integer = DGVSelected.Rows.Count
            Dim AlreadyAdded As Boolean = False
            For j As Integer = 0 To OverlapCount - 1
                'it is coming without ModelGroup
                If DGVSelected.Rows(j).Cells.Item("ModelCode").Value = oAccs.ModelData.Item("ModelCode").Value Then
                    DGVSelected.Rows(j).Cells.Item("Quantity").Value = DGVSelected.Rows(j).Cells.Item("Quantity").Value + 1
                    AlreadyAdded = True
                    Exit For

                End If
            Next
            If AlreadyAdded = False Then
                Dim OdgvRow As New DataGridViewRow
                OdgvRow.Cells.Item(0).Value = oAccs.ModelData.Item("ModelCode").Value
                OdgvRow.Cells.Item(0).Value = oAccs.ModelData.Item("Manufacturer").Value
                OdgvRow.Cells.Item(0).Value = oAccs.ModelData.Item("Description").Value
                OdgvRow.Cells.Item(4).Value = 1   'Quantity
                ' Here the Tag holds the accessory's ComponentType value, not a grid
                ' ComponentTypeId.
                OdgvRow.Tag = oAccs.ComponentType
                DGVSelected.Rows.Add(OdgvRow)
            End If
        Next
        itm = Nothing
    End Sub

    ''' <summary>
    ''' Saves the symbol accessory XML.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveSymbolAccessoryXML()
        ' Builds the result for all mode. For each selected row it resolves the model code, the
        ' type name and code (from the row Tag ID) and the model properties, then adds one
        ' Accessory per unit of quantity. Example: rows with quantities 2 and 1 give AccessoryID0,
        ' AccessoryID1 and AccessoryID2, and the first two carry quantity "2".
        Dim accessories As New Accessories
        Dim modelCode As String
        Dim propSpec As PropertySpec
        Dim modelData As ModelData
        Dim oProp As Properties
        Dim ctr As Integer = 0
        For Cnt As Integer = 0 To DGVSelected.Rows.Count - 1
            Dim seletedComponentType As Integer
            If IsModelCodeSearch Then
                modelCode = DGVSelected.Rows(Cnt).Cells("ModelCode").Value
            Else
                ' In part-number mode the model code comes from the PartNumber Tag set in ButAdd,
                ' not from a visible cell.
                modelCode = DGVSelected.Rows(Cnt).Cells("PartNumber").Tag
            End If
            seletedComponentType = CType(DGVSelected.Rows(Cnt).Tag, Integer)
            Dim ComponentType As String = dataComponent.GetCompTypeFromCompTypeID(seletedComponentType)
            Dim componentCode As String = dataComponent.GetComponentCodeFromComponentType(ComponentType)
            ' Properties and linked data are fetched once per row, and every unit of that row is
            ' given the same results.
            oProp = dataComponent.GetModelProperties(modelCode, CurntUnitType)
            modelData = New ModelData
            For i As Integer = 0 To oProp.Count - 1
                propSpec = oProp(i)
                ' Picklist properties are flagged to show their list in the accessory's property
                ' data.
                If propSpec.Datatype = PropertySpec.EnumDataType.PICKLIST_TYPE Then
                    propSpec.ShowList = True
                End If
                modelData.AddProperty(propSpec)
            Next
            ' Linked documents and geometries are looked up by the ModelCode of the fetched
            ' properties.
            Dim LinkedData As LinkedData = GetDataLinkedToModel(modelData.Item("ModelCode").Value)
            For i As Integer = 0 To CInt(DGVSelected.Rows(Cnt).Cells.Item("Quantity").Value) - 1
                Dim acc As New Accessory
                ctr += 1
                acc.Application = strApplication
                acc.ComponentType = ComponentType
                acc.ComponentCode = componentCode

                acc.ModelData = modelData
                acc.LinkedData = LinkedData
                ' ctr has already been incremented, so subtracting 1 gives zero-based IDs that run
                ' on across all rows.
                acc.NameID = "AccessoryID" & ctr - 1
                acc.Quantity.Value = CType(DGVSelected.Rows(Cnt).Cells.Item("Quantity").Value, String)
                accessories.Add(acc, False)
            Next
        Next
        ' Sorted before publishing, so callers receive accessoriesData in the collection's sorted
        ' order.
        accessories.Sort(False)
        accessoriesData = accessories
    End Sub


    ''' <summary>
    ''' Resolves the model code to its ID, then gathers linked documents and linked geometry files.
    ''' Each row supplies name, description, file and folder in columns 1 to 4. FolderPath is folder
    ''' &amp; "\" &amp; file; for example "Docs" and "a.pdf" give "Docs\a.pdf". A list is set only
    ''' when rows exist.
    ''' </summary>
    Private Function GetDataLinkedToModel(ModelCode As String) As LinkedData
        Dim LinkedData As LinkedData = New LinkedData
        ' With no data component it returns Nothing, not an empty LinkedData.
        If dataComponent Is Nothing Then Return Nothing
        Dim ModelCodeID As Integer = dataComponent.getModelCodeIDbyModelCode(ModelCode)
        Dim dtLinkDocument As DataTable = dataComponent.GetLinkDocs(ModelCodeID)
        If dtLinkDocument IsNot Nothing Then
            If dtLinkDocument.Rows.Count > 0 Then
                Dim linkedDocs As LinkedDocuments = New LinkedDocuments()
                For ctr As Integer = 0 To dtLinkDocument.Rows.Count - 1
                    Dim linkdoc As LinkedDocument = New LinkedDocument()
                    linkdoc.FileName = dtLinkDocument.Rows(ctr).Item(1)
                    linkdoc.Description = dtLinkDocument.Rows(ctr).Item(2)
                    Dim filename As String = dtLinkDocument.Rows(ctr).Item(3)
                    Dim folder As String = dtLinkDocument.Rows(ctr).Item(4)
                    linkdoc.FolderPath = folder & "\" & filename
                    linkedDocs.Add(linkdoc)
                    ' The same list object is reassigned on every pass, so the property ends up
                    ' holding every row.
                    LinkedData.LinkedDocuments = linkedDocs
                Next
            End If
        End If

        Dim oGeom As GeometryData = New GeometryData()
        ' The geometry links come from a separate GeometryData source, which is disposed once
        ' read.
        dtLinkDocument = oGeom.GetLinkDataByModelCodeID(ModelCodeID)
        If dtLinkDocument IsNot Nothing Then
            If dtLinkDocument.Rows.Count > 0 Then
                Dim linkedDocs As LinkedDocuments = New LinkedDocuments()
                For ctr As Integer = 0 To dtLinkDocument.Rows.Count - 1
                    Dim linkdoc As LinkedDocument = New LinkedDocument()
                    linkdoc.FileName = dtLinkDocument.Rows(ctr).Item(1)
                    linkdoc.Description = dtLinkDocument.Rows(ctr).Item(2)
                    Dim filename As String = dtLinkDocument.Rows(ctr).Item(3)
                    Dim folder As String = dtLinkDocument.Rows(ctr).Item(4)
                    linkdoc.FolderPath = folder & "\" & filename
                    linkedDocs.Add(linkdoc)
                    LinkedData.LinkedGeometries = linkedDocs
                Next
            End If
        End If
        oGeom.Dispose()
        oGeom = Nothing

        Return LinkedData
    End Function

    ''' <summary>
    ''' Handles the SelectedIndexChanged event of the ComboCompType control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub ComboCompType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboCompType.SelectedIndexChanged
        ' Skips the events raised while PopulateComponentTypes clears and refills the list.
        If ComboCompType.Items.Count = 0 Then Exit Sub
        UpdateDesignSearchCriteria()
        ' The cached property table belongs to the old type, so it is dropped for
        ' ReadPropertyTable to reload.
        propertyTable = Nothing
    End Sub

#Region "Public Methods"
    ''' <summary>
    ''' Selects the component.
    ''' </summary>
    ''' <param name="Accesories">The accesories.</param>
    ''' <param name="oModelCode">The o model code.</param>
    ''' <param name="applicationType">Type of the application.</param>
    ''' <param name="UnitType">Type of the unit.</param>
    ''' <param name="NewAccessories">The new accessories.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SelectComponent(ByRef Accesories As Accessories, ByVal oModelCode As String, ByVal applicationType As String, ByVal UnitType As Utilities.EnumUnitType, ByRef NewAccessories As Accessories) As Boolean

        ' The dialog is a new instance; this instance only passes inputs in and copies results
        ' out. The caller's collection is changed in place, and NewAccessories and this instance's
        ' deletion list receive the outcome.
        Dim oFAccessory As New FAccessory
        oFAccessory.drawingCalled = True
        Dim genData As New HyDrawGenData()
        oFAccessory.appID = genData.GetApplicationID(applicationType)
        oFAccessory.CurntUnitType = UnitType
        oFAccessory.dataComponent = New ComponentData
        oFAccessory.strApplication = applicationType
        genData.Dispose()
        oFAccessory.oldAccessories = Accesories
        genData = Nothing
        ' The linked table goes straight into the dialog's field through the ByRef argument, and
        ' the result decides whether linked mode is offered.
        oFAccessory.isLinkedAccessory = CheckLinkedAccessories(oModelCode, oFAccessory.dataComponent, oFAccessory.oAccessoryTable)
        Autodesk.AutoCAD.Internal.Utils.EnableFloatingWindows(True)
        ' Shows the dialog modally, owned by the AutoCAD main window. Only ButSave returns OK.
        If Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle, oFAccessory) = Windows.Forms.DialogResult.OK Then
            Autodesk.AutoCAD.Internal.Utils.EnableFloatingWindows(True)
            If oFAccessory.oDeletedAccessory IsNot Nothing Then
                ' Iterates backwards because RemoveItem shifts later items. Every unit whose model
                ' code is a deletion key is removed; for example, all three units of a model go at
                ' once.
                For i As Integer = Accesories.Count - 1 To 0 Step -1
                    If oFAccessory.oDeletedAccessory.Contains(Accesories.Item(i).ModelData.Item("ModelCode").Value.ToString()) Then
                        Accesories.RemoveItem(Accesories.Item(i))
                    End If
                Next
            End If

            Dim AccessoryIndex As Integer = 0
            For Each acce As Accessory In oFAccessory.accessoriesData
                ' IDs continue the caller's numbering. With 4 existing accessories, the new ones
                ' become AccessoryID4, AccessoryID5, and so on.
                acce.NameID = "AccessoryID" & Accesories.Count()
                Accesories.Add(acce, False)
                AccessoryIndex += 1
            Next
            oFAccessory.oNewAccessory = oFAccessory.accessoriesData
            ' The caller receives the same collection that was just merged, so it can tell which
            ' items are new.
            NewAccessories = oFAccessory.accessoriesData
            oDeletedAccessory = oFAccessory.oDeletedAccessory
            Return True
        Else
            Return False
        End If

    End Function

    Private Sub ButtSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtSearch.Click
        SerachResult()
    End Sub


    ''' <summary>
    ''' Runs the search pipeline: read the dynamic fields, resolve the manufacturers, convert ranges
    ''' to data units, query, convert the results to display units, and show them. Any exception
    ''' ends the search quietly, leaving the previous grid unless PopulateCompList already cleared
    ''' it.
    ''' </summary>
    Private Sub SerachResult()
        Dim sModelcode As String = String.Empty
        Dim SearchCriteria As String()
        Dim SearchCondition As String()
        Dim oModelCode As String = txtModelCode.Text
        Dim oCompType As String = ComboCompType.SelectedItem
        Dim oProperty As String() 'To hold selected Properties for converting it to metric to display the results
        Try
            ' A blank text box sends an empty model code, which the query receives as no code
            ' filter.
            If oModelCode <> String.Empty Then
                sModelcode = oModelCode
            End If
            'Add default controls to SearchCriteria
            If Not UpdateSearchCriteria(SearchCriteria, SearchCondition) Then
                Exit Sub
            End If
            'check if All selected
            Dim tempTable As DataTable
            Dim oSelectedManufacturers As String()
            ' "All" expands to every listed name. Because "All" is item 0, item Ctr goes to slot
            ' Ctr - 1; for example All, A, B gives {A, B}.
            If CombManufacturer.Text = resManager.GetString("All") Then
                For Ctr As Integer = 0 To CombManufacturer.Items.Count - 1
                    If CombManufacturer.Items(Ctr) <> resManager.GetString("All") Then
                        ReDim Preserve oSelectedManufacturers(Ctr - 1)
                        oSelectedManufacturers(Ctr - 1) = CombManufacturer.Items(Ctr).ToString
                    End If
                Next
            Else
                ' Otherwise the checked names are split on ";", which matches the combo's
                ' ValueSeparator.
                oSelectedManufacturers = CombManufacturer.Text.Split(";"c)
            End If
            'retrieve the components list
            Dim ComponentTypeID As Integer = dataComponent.GetCompTypeIDFromCompType(oCompType, appID)

            ' Converts the value slots of SearchCriteria in place before the query, so the library
            ' compares values in its own units.
            GetConvertedValue(dataComponent, SearchCriteria)
            ' The checkbox state and IsModelCodeSearch tell the query whether to search components
            ' and whether to match the code as a model code or a part number.
            tempTable = dataComponent.GetAccessories(ComponentTypeID, oSelectedManufacturers, sModelcode, SearchCriteria, appID, CurntUnitType, SearchCondition, ChkCompAsAcc.Checked, IsModelCodeSearch)
            If tempTable IsNot Nothing Then
                'need to change the result table value as per current unittype
                MDataInterface.ChangeTableValuesToCurrentUnit(tempTable, CurntUnitType)
            End If
            PopulateCompList(oCompType, oModelCode, tempTable, SearchCriteria)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Packs the dynamic fields into three slots per property, [name, value or low bound, high
    ''' bound], plus one condition per property. Two fields give arrays of length 6 and 2; with zero
    ''' fields, ReDim to -1 gives empty arrays.
    ''' </summary>
    Private Function UpdateSearchCriteria(ByRef SearchCriteria() As String, ByRef SearchCondition() As String) As Boolean
        ReDim SearchCriteria(PopulatedPropertyCount * 3 - 1)
        ReDim SearchCondition(PopulatedPropertyCount - 1)
        Dim oPropInfo As oPropertyy
        Dim RangeValue1 As Double
        Dim RangeValue2 As Double
        Dim Range As Double
        Dim SearchArrayIndex As Integer = 0 'Starts with 0                            
        Dim ocolCtrls As Control.ControlCollection = PanelFirstSearchProperty.Controls
        For Ctr As Integer = 0 To PopulatedPropertyCount - 1
            ' Finds the fields by the names SetDesignSearchParameter built, offset by 2 to match
            ' its numbering.
            Dim oTxtCtrl() As Control = ocolCtrls.Find("txtDesignProp" & Ctr + 2, True)
            Dim oComboCtrl() As Control = ocolCtrls.Find("txtDesignProp" & Ctr + 2 & "Comb", True)
            Dim olblCtrl() As Control = ocolCtrls.Find("lblDesignProp" & Ctr + 2, True)
            ' Every number must have its label; the label's Tag supplies the property name slot.
            SearchCriteria(SearchArrayIndex) = olblCtrl(0).Tag.ToString
            If oTxtCtrl.Length = 1 Then
                ' The Tag holds "condition@range". The condition goes into SearchCondition and the
                ' range percentage into RangeValue1.
                Dim oCondtionVal() As String = oTxtCtrl(0).Tag.ToString.Split("@"c)
                SearchCondition(Ctr) = oCondtionVal(0)
                RangeValue1 = DoubleFromString(oCondtionVal(1))
                ' Only numeric properties with non-blank text are checked. A bad value shows a
                ' message, focuses the box and cancels the whole search.
                If dataComponent.IsNumericProperty(SearchCriteria(SearchArrayIndex)) Then
                    If oTxtCtrl(0).Text.Trim <> String.Empty Then
                        If Not IsNumeric(oTxtCtrl(0).Text) Then
                            Dim oPropDispName As String = dataComponent.GetPropertyDisplayname(SearchCriteria(SearchArrayIndex))
                            MsgBox(resManager.GetString("Invalid") & " " & oPropDispName & " " & resManager.GetString("ValueShouldBeNumeric"), , resManager.GetString("SelectFromLibrary"))
                            oTxtCtrl(0).Focus()
                            Return False
                        End If
                    End If

                End If
                SearchCriteria(SearchArrayIndex + 1) = oTxtCtrl(0).Text
                RangeValue2 = DoubleFromString(SearchCriteria(SearchArrayIndex + 1))
                ' With both a range and a value, the search becomes a band. Example: value 50 with
                ' range 10 gives Range = 5, so the low bound is "45" and the high bound is "55".
                ' Otherwise the raw text stays in the low slot and the high slot stays Nothing.
                If RangeValue1 > 0 And RangeValue2 > 0 Then
                    Range = Math.Round(RangeValue2 * RangeValue1 / 100, 4)
                    SearchCriteria(SearchArrayIndex + 1) = CStr(RangeValue2 - Range)
                    SearchCriteria(SearchArrayIndex + 2) = CStr(RangeValue2 + Range)
                End If
            ElseIf oComboCtrl.Length = 1 Then
                SearchCriteria(SearchArrayIndex + 1) = oComboCtrl(0).Text
                SearchCondition(Ctr) = "="
            End If
            SearchArrayIndex = SearchArrayIndex + 3
        Next
        Return True

    End Function

    ''' <summary>
    ''' Parses with the current culture. Unparsable or blank text gives 0, which turns off the range
    ''' band in UpdateSearchCriteria.
    ''' </summary>
    Private Function DoubleFromString(ByVal Value As String) As Double
        Dim doubleval As Double
        Double.TryParse(Value, doubleval)
        Return doubleval
    End Function

    ''' <summary>
    ''' Walks the criteria in steps of three. "Any" becomes blank, and non-blank values of
    ''' properties that have a unit category are converted between the primary unit for this
    ''' dialog's unit type and the property's unit for the current data unit type. Category 0 leaves
    ''' the value as typed. DataObject is late-bound, so its members are resolved at run time.
    ''' </summary>
    Private Sub GetConvertedValue(ByVal DataObject As Object, ByRef SearchCriteria() As String)
        Dim GrdText As String
        Dim oGrdVal As String
        Dim oGrdVal2 As String
        Dim HyGenData As New HyDrawGenData()
        ' Unit categories are read through HyDrawUnits, which is built on the active AutoCAD
        ' document.
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oHydrawUnit As New HyDrawCAD2022_Utility.HyDrawUnits(doc, False)
        For Index As Integer = 0 To SearchCriteria.Length - 1 Step 3
            GrdText = SearchCriteria(Index)
            ' The blank string sent for "Any" tells the query not to filter on that property.
            If SearchCriteria(Index + 1) = resManager.GetString("Any") Then
                SearchCriteria(Index + 1) = ""
            End If
            If SearchCriteria(Index + 2) = resManager.GetString("Any") Then
                SearchCriteria(Index + 2) = ""
            End If
            oGrdVal = SearchCriteria(Index + 1)
            oGrdVal2 = SearchCriteria(Index + 2)
            If oGrdVal <> "" Then
                Dim oUnitID As Integer
                Dim oDataUnit As String = String.Empty
                Dim currentUnitType As Utilities.EnumUnitType = HyGenData.GetCurrentDataUnitType()
                Dim oGrdUnit As String = DataObject.GetPropertyUnits(GrdText, currentUnitType)
                Dim primaryUnitCatID As Integer = DataObject.GetPropertyUnitCategoryID(GrdText)
                If primaryUnitCatID > 0 Then
                    If (CurntUnitType = Utilities.EnumUnitType.UnitImperial) Then
                        oDataUnit = oHydrawUnit.Categories.UnitCategory(primaryUnitCatID).PrimaryUnitImperial
                    Else
                        oDataUnit = oHydrawUnit.Categories.UnitCategory(primaryUnitCatID).PrimaryUnitMetric
                    End If
                    oUnitID = HyGenData.GetUnitIDByInternalName(oDataUnit)
                    Dim oGrdunitID As Integer = HyGenData.GetUnitID(oGrdUnit)
                    Dim oValue As String = HyGenData.GetConvertedValue(oGrdVal, oUnitID, oGrdunitID)
                    SearchCriteria(Index + 1) = oValue
                    ' The high bound is converted only when UpdateSearchCriteria produced one.
                    If oGrdVal2 IsNot Nothing AndAlso oGrdVal2 <> "" Then
                        Dim oValue2 As String = HyGenData.GetConvertedValue(oGrdVal2, oUnitID, oGrdunitID)
                        SearchCriteria(Index + 2) = oValue2
                    End If
                End If
            End If
        Next
        HyGenData.Dispose()
        HyGenData = Nothing
        oHydrawUnit = Nothing
    End Sub

#End Region

    Private Sub txtModelCode_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        txtModelCode.SelectAll()
    End Sub

    ''' <summary>
    ''' Reads the property table.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadPropertyTable()
        ' Fills the cache only when it is empty, picking the common properties for the
        ' "AllComponentTypes" entry and the custom properties of the chosen type otherwise.
        If propertyTable Is Nothing Then
            Dim oComponentTypeID As Integer = 0
            If ComboCompType.Text <> String.Empty Then
                If ComboCompType.Text = resManager.GetString("AllComponentTypes") Then
                    propertyTable = dataComponent.GetCompAccesCommonProperty(appID, CurntUnitType)
                Else
                    oComponentTypeID = dataComponent.GetCompTypeIDFromCompType(ComboCompType.Text, appID)
                    propertyTable = dataComponent.GetCompCustProperty(oComponentTypeID, CurntUnitType)
                End If
            End If

        End If
    End Sub

    Private Sub FAccessory_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Places the form on screen through the shared utility once it is shown.
        HyDrawCAD2022_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    Private Sub RbtnAccessories_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnLinked.CheckedChanged
        ' Switches to the linked grid and re-runs EnableControls, since OK follows a different
        ' rule in linked mode.
        If RbtnLinked.Checked Then
            PanelAllAccessories.Visible = False
            PanelLinkedAcc.Visible = True
            GrpDescription.Caption = resManager.GetString("LinkedAccessories")
            PanelLinkedAcc.Dock = DockStyle.Fill
            EnableControls()
        End If
    End Sub

    Private Sub RBtnComponents_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBtnAll.CheckedChanged
        ' Switches back to the search panel; OK again depends on the selected grid having rows.
        If RBtnAll.Checked Then
            PanelAllAccessories.Visible = True
            PanelLinkedAcc.Visible = False
            GrpDescription.Caption = resManager.GetString("SearchCriteria")
            PanelAllAccessories.Dock = DockStyle.Fill
            EnableControls()
        End If
    End Sub

    Private Sub ButtnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtnClear.Click
        ' Clears the dynamic fields, the code text and the manufacturers. Setting index 0 rebuilds
        ' the fields through SelectedIndexChanged only when the index actually changes.
        ResetComponentControls()
        txtModelCode.Clear()
        CombManufacturer.SetItemCheckState(0, CheckState.Checked)
        CombManufacturer.Text = resManager.GetString("All")
        ComboCompType.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Refills the type list with an "all types" placeholder first. Selecting index 0 fires
    ''' SelectedIndexChanged, which rebuilds the search fields. The choice is saved to the settings
    ''' so that the next dialog opens in the same mode.
    ''' </summary>
    Private Sub PopulateComponentTypes(ByVal IsAccessory As Boolean)
        'display the list contained in the table
        ComboCompType.Items.Clear()
        Dim componenttype As DataTable
        If IsAccessory Then
            componenttype = dataComponent.GetComponentTypeAcce(appID)
            ComboCompType.Items.Add(resManager.GetString("AllAccessoryTypes"))
        Else
            componenttype = dataComponent.GetComponentTypesWithSymbol(appID, False)
            ComboCompType.Items.Add(resManager.GetString("AllComponentTypes"))
        End If

        For Ctr As Integer = 0 To componenttype.Rows.Count - 1
            ComboCompType.Items.Add(componenttype.Rows(Ctr).Item("ComponentType"))
        Next
        ComboCompType.SelectedIndex = 0
        componenttype.Dispose()
        componenttype = Nothing
        My.Settings.SearchAccessories = IsAccessory
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Swaps the type list between component types and accessory types. It clears the search fields
    ''' and the results, since both belong to the previous list.
    ''' </summary>
    Private Sub ChkCompAsAcc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkCompAsAcc.CheckedChanged
        If ChkCompAsAcc.Checked Then
            LblType.Text = resManager.GetString("ComponentType")
            PopulateComponentTypes(False)
            ResetComponentControls()
            DGVAll.Columns.Clear()
        Else

            LblType.Text = resManager.GetString("AccessoryType")
            PopulateComponentTypes(True)
            ResetComponentControls()
            DGVAll.Columns.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Keeps Add in step with whether a search row is selected.
    ''' </summary>
    Private Sub DGVAll_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGVAll.SelectionChanged
        If DGVAll.SelectedRows.Count > 0 Then
            ButAdd.Enabled = True
        Else
            ButAdd.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Keeps Remove in step with whether a selected-grid row is selected.
    ''' </summary>
    Private Sub DGVSelected_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGVSelected.SelectionChanged
        If DGVSelected.SelectedRows.Count > 0 Then
            ButRemove.Enabled = True
        Else
            ButRemove.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' Fills the linked grid. Columns are Included, Quantity, and the common properties of the
    ''' linked types; each linked row is filled from its model data. A row starts ticked when the
    ''' caller already holds at least its quantity of that model. Ticked rows are recorded in
    ''' CheckedRowIndex, and the header checkbox starts checked only if all rows are ticked.
    ''' </summary>
    Private Sub PopulateCompList(ByVal tempTable As DataTable)
        Dim colIndex As Integer
        DGVLinked.Columns.Clear()
        DGVLinked.ColumnHeadersVisible = True
        Dim tempPropertyTable As DataTable

        Dim oComponentTypeID As String = String.Empty
        Dim oColList As List(Of String)

        ' The property columns come from the properties shared by the types in the linked table.
        tempPropertyTable = dataComponent.GetAccesCommonProperties(tempTable)

        Dim oIncldCol As New DataGridViewCheckBoxColumn
        With oIncldCol
            .HeaderText = ""
            .Name = "Included"
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
            .FlatStyle = FlatStyle.Standard
            .CellTemplate = New DataGridViewCheckBoxCell()
            .ReadOnly = False
        End With
        DGVLinked.Columns.Add(oIncldCol)

        DGVLinked.Columns("Included").MinimumWidth = 10
        DGVLinked.Columns("Included").Width = 60
        DGVLinked.Columns("Included").DisplayIndex = 0

        colIndex = DGVLinked.Columns.Add("Quantity", "QTY")
        DGVLinked.Columns("Quantity").ReadOnly = True
        DGVLinked.Columns("Quantity").MinimumWidth = 2
        DGVLinked.Columns("Quantity").Width = 60
        DGVLinked.Columns("Quantity").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight


        ' Adds one read-only column per property, right-aligned for numeric properties and
        ' left-aligned otherwise.
        For ctr As Integer = 0 To tempPropertyTable.Rows.Count - 1
            With tempPropertyTable.Rows(ctr)

                If DGVLinked.Columns.Contains(.Item("InternalName")) = False Then
                    colIndex = DGVLinked.Columns.Add(tempPropertyTable.Rows(ctr).Item("InternalName").ToString, tempPropertyTable.Rows(ctr).Item("DisplayName").ToString)
                    If dataComponent.IsNumericProperty(.Item("InternalName")) = True Then
                        DGVLinked.Columns.Item(colIndex).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    Else
                        DGVLinked.Columns.Item(colIndex).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    End If
                End If

                DGVLinked.Columns.Item(colIndex).ReadOnly = True
                DGVLinked.Columns.Item(colIndex).MinimumWidth = 2

                ' Fixed widths: 100 pixels for model code, description and manufacturer, and 90
                ' for the rest.
                If tempPropertyTable.Rows(ctr).Item("InternalName") = "ModelCode" Then '"ModelCodeName"
                    DGVLinked.Columns.Item(colIndex).Width = 100
                ElseIf tempPropertyTable.Rows(ctr).Item("InternalName") = "Description" Then '"Comp_Desc"
                    DGVLinked.Columns.Item(colIndex).Width = 100
                ElseIf tempPropertyTable.Rows(ctr).Item("InternalName") = "Manufacturer" Then '"Comp_Manu"
                    DGVLinked.Columns.Item(colIndex).DisplayIndex = 4
                    DGVLinked.Columns.Item(colIndex).Width = 100
                Else
                    DGVLinked.Columns.Item(colIndex).Width = 90
                End If
            End With
        Next
        ' Display order is Included, ModelCode, Quantity, and these are frozen so they stay in
        ' view while scrolling sideways.
        DGVLinked.Columns("Included").DisplayIndex = 0
        DGVLinked.Columns("ModelCode").DisplayIndex = 1
        DGVLinked.Columns("Quantity").DisplayIndex = 2
        DGVLinked.Columns("Quantity").Frozen = True
        DGVLinked.Columns("Included").Frozen = True
        DGVLinked.Columns("ModelCode").Frozen = True

        CheckedRowIndex = New Microsoft.VisualBasic.Collection
        Dim tempValueTable As DataTable
        Dim intModelCodeRows As Integer
        Dim matchFound As Boolean = False
        Dim rowCtr As Integer
        ' Rows are cleared, so new rows take indexes 0 to n-1 in table order.
        DGVLinked.Rows.Clear()
        Dim AccessoryAddedCount As Integer
        ' Starts True; any row that is not ticked sets it to False, so the header checkbox
        ' reflects "all included".
        matchFound = True
        For i As Integer = 0 To tempTable.Rows.Count - 1
            ' Each row's values come from the first row of that model's data table.
            tempValueTable = dataComponent.GetModelData(tempTable.Rows(i).Item("ComponentTypeID").ToString, tempTable.Rows(i).Item("ModelCode").ToString, CurntUnitType, False)
            intModelCodeRows = DGVLinked.Rows.Add()

            DGVLinked.Rows.Item(intModelCodeRows).Cells.Item("Quantity").Value = tempTable.Rows(i).Item("Qty").ToString
            For colIndex = 0 To DGVLinked.Columns.Count - 1
                If DGVLinked.Columns.Item(colIndex).Name = "Quantity" Or DGVLinked.Columns.Item(colIndex).Name = "Included" Then
                    Continue For
                Else
                    If tempValueTable.Columns.Contains(DGVLinked.Columns.Item(colIndex).Name) = True Then
                        DGVLinked.Rows.Item(intModelCodeRows).Cells.Item(DGVLinked.Columns.Item(colIndex).Name).Value = tempValueTable.Rows(0).Item(DGVLinked.Columns.Item(colIndex).Name).ToString()
                    End If
                End If
            Next
            AccessoryAddedCount = 0
            For Each oAccessory As Accessory In oldAccessories
                If oAccessory.ModelData.Item("ModelCode").Value = tempTable.Rows(i).Item("ModelCode").ToString Then
                    AccessoryAddedCount += 1
                End If
            Next
            ' Example: Qty 2 while the caller holds 2 units of that model code gives a ticked row;
            ' holding 1 unit leaves it unticked. Zero units never ticks.
            If AccessoryAddedCount <> 0 And AccessoryAddedCount >= CDbl((tempTable.Rows(i).Item("Qty").ToString)) Then
                DGVLinked.Rows.Item(intModelCodeRows).Cells.Item("Included").Value = True
                ' The key is the row index as a string, and the item is the model code. Save looks
                ' rows up by index.
                CheckedRowIndex.Add(tempTable.Rows(i).Item("ModelCode").ToString, CStr(intModelCodeRows))
            Else
                DGVLinked.Rows.Item(intModelCodeRows).Cells.Item("Included").Value = False
                matchFound = False
            End If

            DGVLinked.Rows.Item(intModelCodeRows).Selected = False
            ' Rows(i) is the row just added, since rows were cleared above. The Description Tag
            ' keeps the type name used as ComponentType at save.
            DGVLinked.Rows(i).Cells("Description").Tag = dataComponent.GetCompTypeFromCompTypeID(CInt(tempTable.Rows(i).Item("ComponentTypeID").ToString))
        Next
        show_checkBox(matchFound)
    End Sub

    ''' <summary>
    ''' Builds the result for linked mode. Ticked rows that were not ticked at load add Qty units
    ''' each. Rows that were ticked at load are skipped when still ticked, because the caller
    ''' already holds them, and are reported as deleted when unticked.
    ''' </summary>
    Private Sub SaveSymbolAccessoryXMLLinkedAcc()
        Dim accessories As New Accessories
        Dim modelCode As String
        Dim propSpec As PropertySpec
        Dim modelData As ModelData
        Dim oProp As Properties
        Dim ctr As Integer = 0
        For Cnt As Integer = 0 To DGVLinked.Rows.Count - 1
            If DGVLinked.Rows(Cnt).Cells.Item("Included").Value = True Then

                ' Already held by the caller, so adding it again would duplicate those units.
                If CheckedRowIndex.Contains(CStr(Cnt)) Then
                    Continue For
                End If
                ' One accessory per unit. Example: Qty "3" gives i = 0 to 2, and each unit carries
                ' quantity "3".
                For i As Integer = 0 To CInt(DGVLinked.Rows(Cnt).Cells.Item("Quantity").Value - 1)
                    Dim acc As New Accessory
                    ctr += 1
                    modelCode = DGVLinked.Rows(Cnt).Cells.Item("ModelCode").Value
                    acc.ComponentType = DGVLinked.Rows(Cnt).Cells.Item("Description").Tag
                    acc.Application = strApplication
                    ' The properties and linked data are fetched again for every unit, not once
                    ' per row.
                    oProp = dataComponent.GetModelProperties(modelCode, CurntUnitType)
                    modelData = New ModelData
                    For j As Integer = 0 To oProp.Count - 1
                        propSpec = oProp(j)
                        If propSpec.Datatype = PropertySpec.EnumDataType.PICKLIST_TYPE Then
                            propSpec.ShowList = True
                        End If
                        modelData.AddProperty(propSpec)
                    Next
                    acc.ModelData = modelData
                    acc.LinkedData = GetDataLinkedToModel(modelData.Item("ModelCode").Value)
                    ' IDs start at AccessoryID0 here; SelectComponent renumbers them when merging.
                    acc.NameID = "AccessoryID" & CStr(ctr - 1)
                    acc.Quantity.Value = CStr(DGVLinked.Rows(Cnt).Cells("Quantity").Value)
                    accessories.Add(acc, False)
                Next
            Else
                ' The row was included at load and has been unticked, so it is recorded for
                ' removal from the caller.
                If CheckedRowIndex.Contains(CStr(Cnt)) Then
                    If oDeletedAccessory Is Nothing Then
                        oDeletedAccessory = New Collection
                    End If
                    ' The key is the model code and the item is the quantity. Adding the same key
                    ' twice would throw, so model codes must be unique among the unticked rows.
                    oDeletedAccessory.Add(DGVLinked.Rows(Cnt).Cells.Item("Quantity").Value, DGVLinked.Rows(Cnt).Cells.Item("ModelCode").Value.ToString())
                End If
            End If
        Next
        accessories.Sort(False)
        accessoriesData = accessories

    End Sub

    ''' <summary>
    ''' Resolves the model code to its ID and loads its linked accessory rows. It returns True only
    ''' when rows exist, in which case the table goes out through the ByRef argument and is also
    ''' stored on this instance. Any exception gives False.
    ''' </summary>
    Public Function CheckLinkedAccessories(ModelCode As String, ByVal dataComponentTemp As ComponentData, ByRef tempTable As DataTable) As Boolean
        Try
            Dim ModelCodeID As Integer = dataComponentTemp.getModelCodeIDbyModelCode(ModelCode)
            tempTable = dataComponentTemp.GetLinkAccessoryData(ModelCodeID)
            If tempTable IsNot Nothing Then
                If tempTable.Rows.Count > 0 Then
                    oAccessoryTable = tempTable
                    Return True
                End If
            End If

        Catch ex As Exception

        End Try
        Return False
    End Function

    Private Sub ButCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButCancel.Click
        ' SelectComponent returns False for Cancel and leaves the caller's accessories untouched.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Public Function GetAddedAccessory() As Accessories
        Return oNewAccessory
    End Function

    Public Function GetDeletedAccessories() As Collection
        Return oDeletedAccessory
    End Function

    Private Sub FLinkedAccessories_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    End Sub
    ''' <summary>
    ''' The header checkbox for the Included column. WithEvents wires its CheckedChanged handler
    ''' whenever a new box is assigned.
    ''' </summary>
    Private WithEvents IncludedCheckBox As CheckBox
    ''' <summary>
    ''' Adds a 14-pixel checkbox at a fixed spot over the header of the first column, set to whether
    ''' every linked row starts ticked.
    ''' </summary>
    Private Sub show_checkBox(ByVal InitialValue As Boolean)
        'displaying check list box in sheet list grid  header 
        IncludedCheckBox = New CheckBox
        Dim rect As Rectangle = DGVLinked.GetCellDisplayRectangle(0, -1, True) 'to find indexof column in gridview. needed to reset column width
        rect.X = 5
        rect.Y = 12
        With IncludedCheckBox
            .BackColor = Color.Transparent
        End With
        IncludedCheckBox.Name = "checkboxHeader"
        IncludedCheckBox.Size = New Size(14, 14)
        IncludedCheckBox.Location = rect.Location
        IncludedCheckBox.Checked = InitialValue
        DGVLinked.Controls.Add(IncludedCheckBox)
    End Sub
    Private Sub checkboxHeader_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles IncludedCheckBox.CheckedChanged
        ' The Focused test limits the change to user clicks. Programmatic changes, from
        ' show_checkBox or from the CellEndEdit sync, do not rewrite the rows.
        If IncludedCheckBox.Focused Then
            For Each dr As DataGridViewRow In DGVLinked.Rows
                ' Cell 0 is the Included column, which is the first column added to the
                ' collection.
                dr.Cells(0).Value = IncludedCheckBox.Checked
            Next
            ' Commits any pending edit so that the grid shows the new values.
            DGVLinked.EndEdit()
            DGVLinked.RefreshEdit()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the header in step: it is checked only when no Included cell is False.
    ''' </summary>
    Private Sub DGVLinked_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGVLinked.CellEndEdit
        Dim allChecked As Boolean = True
        If e.ColumnIndex = 0 Then

            For Each dr As DataGridViewRow In DGVLinked.Rows
                If dr.Cells(0).Value = False Then
                    allChecked = False
                    Exit For
                End If
            Next
            If IncludedCheckBox IsNot Nothing Then
                IncludedCheckBox.Checked = allChecked
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ends the edit on mouse up, so a checkbox click is committed at once instead of when the cell
    ''' is left. That also fires CellEndEdit to update the header.
    ''' </summary>
    Private Sub DGVLinked_CellMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DGVLinked.CellMouseUp
        If e.ColumnIndex = 0 Then
            DGVLinked.EndEdit()
            DGVLinked.RefreshEdit()
        End If
    End Sub

    Private Sub ComManufacturer_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CombManufacturer.KeyPress
        CombManufacturer.Text = sender.windowtext
    End Sub

    Private Sub ComManufacturer_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles CombManufacturer.MouseHover
        ' Shows the full manufacturer text on hover, since several checked names may not fit in
        ' the box.
        ManufToolTip.SetToolTip(CombManufacturer, CombManufacturer.Text)
        ManufToolTip.ShowAlways = True
    End Sub


    ''' <summary>
    ''' Occurs when a cell 's value is changed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DGVSelected_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGVSelected.CellValueChanged
        ' Validates a quantity edit: it must be non-blank, numeric, greater than 0 and at most 10.
        ' A rejected value shows a message, is restored from the cell Tag and editing is reopened.
        ' Example: typing 12 over 3 shows the limit message and puts back 3. An accepted value
        ' becomes the new Tag.
        Try
            ' Skips changes made while no cell is current, such as rows filled in code.
            If DGVSelected.CurrentCell Is Nothing Then Exit Try
            If e.ColumnIndex = 0 Then
                ' Column 0 is Quantity only when ButAdd created it first, which holds for this
                ' grid.
                If DGVSelected.Columns.Item(0).Name = "Quantity" Then
                    If String.IsNullOrEmpty(Trim(DGVSelected.Rows(e.RowIndex).Cells(0).Value)) Then
                        MsgBox(resManager.GetString("QuantityShouldNotBeBlank"), , Me.Text)
                        DGVSelected.Rows(e.RowIndex).Cells(0).Value = DGVSelected.Rows(e.RowIndex).Cells(0).Tag
                        DGVSelected.ClearSelection()
                        DGVSelected.BeginEdit(True)
                    Else
                        If Not IsNumeric(DGVSelected.Rows(e.RowIndex).Cells(0).Value) Then
                            MsgBox(resManager.GetString("QuantityShouldBeNumeric"), , Me.Text)
                            DGVSelected.Rows(e.RowIndex).Cells(0).Value = DGVSelected.Rows(e.RowIndex).Cells(0).Tag
                            DGVSelected.ClearSelection()
                            DGVSelected.BeginEdit(True)
                            Exit Sub
                        End If

                        If DGVSelected.Rows(e.RowIndex).Cells(0).Value <= 0 Then
                            MsgBox(resManager.GetString("QuantityShouldBeGreaterThanZero"), , Me.Text)
                            DGVSelected.Rows(e.RowIndex).Cells(0).Value = DGVSelected.Rows(e.RowIndex).Cells(0).Tag
                            DGVSelected.ClearSelection()
                            DGVSelected.BeginEdit(True)
                            Exit Sub
                        End If
                        If DGVSelected.Rows(e.RowIndex).Cells(0).Value > 10 Then
                            MsgBox(resManager.GetString("QuantityCannotExceedTen"), , Me.Text)
                            DGVSelected.Rows(e.RowIndex).Cells(0).Value = DGVSelected.Rows(e.RowIndex).Cells(0).Tag
                            DGVSelected.ClearSelection()
                            DGVSelected.BeginEdit(True)
                            Exit Sub

                        End If
                    End If
                    ' The accepted value becomes the new fallback for later rejected edits.
                    If DGVSelected.Rows(e.RowIndex).Cells(0).Tag <> DGVSelected.Rows(e.RowIndex).Cells(0).Value Then
                        Try
                            DGVSelected.Rows(e.RowIndex).Cells(0).Tag = DGVSelected.Rows(e.RowIndex).Cells(0).Value
                        Catch

                        End Try
                    End If


                End If
            End If
        Catch
        End Try
    End Sub

#End Region

End Class
