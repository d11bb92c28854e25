Imports VestLocalization
Imports VESTDataGridViewAutoFilter
Imports HyDrawSystem.Utilities.HyDrawFileNameAndPathExtension
Imports HyDrawCAD2022_Utility.CUtility
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Xml.Serialization


''' <summary>
''' Lets the user pick a component model from the local or corporate library, or from the online
''' data service, and returns the chosen row's properties. SelectComponent builds a fresh form,
''' copies the component's type, symbol, design data and model data into private fields, and shows
''' it modally. Form_Load reads the saved search criteria, picks the data source and builds one
''' label and input control per configured property. The Search button checks the online user if
''' needed, then ShowSearchResults turns those controls into criteria arrays, converts units,
''' queries the chosen source, filters the rows and binds them to the grid. OK copies the current
''' row into oCompdata, which SelectComponent returns once the dialog closes.
''' </summary>
Public Class FComponentSelect
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Component type read from the component's ComponentType property. It resolves the type ID for
    ''' local searches and the master tables used when no model family is set.
    ''' </summary>
    Private compType As String
    ''' <summary>
    ''' Symbol name of the component. Local searches pass it only when "Models linked to symbol" is
    ''' chosen and pass an empty string for all models; online searches always pass it.
    ''' </summary>
    Private shapeName As String
    Private libName As String
    ''' <summary>
    ''' Design properties of the component. GetDesignPropertiesValue reads their values so they can
    ''' prefill the matching search text boxes.
    ''' </summary>
    Private oDesignData As HyDrawSystem.DesignData
    ''' <summary>
    ''' Current model properties of the component. BaseModel seeds the family box, and each other
    ''' property listed in the search settings gets a search control.
    ''' </summary>
    Private oModelData As HyDrawSystem.ModelData
    ''' <summary>
    ''' Created in SelectComponent before the form is shown and disposed in FormClosed. Nearly every
    ''' lookup, including Form_Load, depends on it being set first.
    ''' </summary>
    Private dataComponent As ComponentData
    ''' <summary>
    ''' The result returned by SelectComponent. It stays Nothing after Cancel, or when OK is pressed
    ''' with no current grid row.
    ''' </summary>
    Private oCompdata As HyDrawSystem.ModelData
    ''' <summary>
    ''' Resolved from the component's application in SelectComponent. It is used only to look up the
    ''' component type ID; the search calls pass their own fixed application ID.
    ''' </summary>
    Private ApplicationId As Integer
    Private UnitType As HyDrawSystem.Utilities.EnumUnitType
    ''' <summary>
    ''' Set only when the online service answers for a user without a valid subscription, so that
    ''' later searches skip the service call and go straight to the subscription prompt.
    ''' </summary>
    Private OnlineDataUserValidated As Boolean = False
    ''' <summary>
    ''' Result of the online user check. When False, clicking a row of online results leaves OK
    ''' disabled.
    ''' </summary>
    Private ValidOnlineDataUser As Boolean = False
    ''' <summary>
    ''' Datasheet of the chosen online model, built by GetDocInfo. It is cleared on every save and
    ''' stays Nothing for local results or rows without a datasheet.
    ''' </summary>
    Private SelectModelDataSheet As HyDrawSystem.LinkedDocument
    Private Const FPtMsgCaption As String = "partsdata.example Data Service"
    Private SubscriptionStartDate As Date
    Private SubscriptionExpiryDate As Date
    ''' <summary>
    ''' Licence serial number sent to every online service call.
    ''' </summary>
    Private HyDrawLicenceSerialNo As String
    Private DiskID As String
    Private HyDrawVersionNumber As String
    ''' <summary>
    ''' Holds a Boolean assigned as text by SelectComponent ("True" or "False"); Form_Load turns it
    ''' back with CBool.
    ''' </summary>
    Private IsSubSystem As String
    Private SubscriptionExpired As Boolean = False
    Private IsEvalVersion As Boolean = False
    ''' <summary>
    ''' Passed to the online search; switching to the online source resets it to False.
    ''' </summary>
    Private IsUserOnlineData As Boolean = False
    ''' <summary>
    ''' Shared across all instances. SetResourceManager must run before the first form is
    ''' constructed, because New localizes the controls through it.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager
    ''' <summary>
    ''' Model family that drives master-table lookups. It starts as the model's BaseModel and
    ''' changes when the family text box loses focus with a new value.
    ''' </summary>
    Private oModelFamily As String = ""
    ''' <summary>
    ''' Maps each result's ModelCode to its datasheet path, or to an empty string. It is rebuilt on
    ''' every search and reread whenever the grid rebinds or sorts, to restore the datasheet images.
    ''' </summary>
    Private oDict As Dictionary(Of String, String)
    ''' <summary>
    ''' Maps a model property's internal name to the component's design value for it. The first
    ''' design property linked to a given model property wins.
    ''' </summary>
    Private oDesignProp As New Dictionary(Of String, String)
    Private TooTip1 As New ToolTip
    Private manufactList() As String
    ''' <summary>
    ''' Online manufacturer settings deserialized by GetOnlineManufacturer.
    ''' PopulateManufacturerCombo reads its list whenever the online source is selected.
    ''' </summary>
    Dim mvarVESTOnlineDataSettings As ManufacturersSettings
    ''' <summary>
    ''' Chooses between model-code and part-number queries for the local library. The online source
    ''' always searches by model code.
    ''' </summary>
    Private IsModelCodeSearch As Boolean = True
    ''' <summary>
    ''' Number of search controls actually placed on the panel. UpdateSearchCriteria sizes its
    ''' arrays from it and looks controls up by the numbers 1 to this count.
    ''' </summary>
    Private PopulatedPropertyCount As Integer
    ''' <summary>
    ''' Starts as a default instance and is replaced by the deserialized settings file in Form_Load.
    ''' If the file cannot be read, the default stays.
    ''' </summary>
    Private SearchCriteriaSettings As New HyDrawCAD_Settings.SearchCriteria

    ''' <summary>
    ''' Must be called before any FComponentSelect is constructed; New and most handlers read this
    ''' shared manager.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New()

        ' This call is required by the windows form designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    ''' <summary>
    ''' Releases the ComponentData created by SelectComponent. SelectComponent reads only control
    ''' state and oCompdata after the dialog returns, so disposing here does not affect the result.
    ''' </summary>
    Private Sub FComponentSelect_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If Not dataComponent Is Nothing Then
            dataComponent.Dispose()
            dataComponent = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Order matters here. The settings file must be read before SearchUsing is checked, the source
    ''' radio must be set before PopulateManufacturerCombo branches on it, and oDesignProp must be
    ''' filled before the property text boxes are created. Setting a radio's Checked raises its
    ''' CheckedChanged handler, which also rebuilds the manufacturer list and saves the source
    ''' choice.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Select from Library dialog load event. This function checks the availability of panel “Include Accessories” to be displayed. 
        Dim oUtil As New HyDrawCAD2022_Utility.CUtility
        ' The first radio's caption names a local or a corporate database, depending on where the
        ' utility says component data lives.
        If oUtil.IsLocalData = True Then
            rbLocalComponentData.Text = resManager.GetString("MyLocalDatabase")
        Else
            rbLocalComponentData.Text = resManager.GetString("MyCorporateDatabase")
        End If
        oUtil = Nothing

        ' The Replace/Add options are usable only while accessories are included;
        ' ChkIncludeAcces_CheckedChanged applies the same rule later.
        If ChkIncludeAcces.Checked = True Then
            panelAccessories.Enabled = True
        Else
            panelAccessories.Enabled = False
        End If
        ReadSearchCriteriaXmlFile(Me.SearchCriteriaSettings)
        ' Uses the saved source preference. For the local library, SearchUsing chooses whether the
        ' code box searches model codes or part numbers; any other value keeps the default
        ' model-code search.
        If (My.Settings.SearchUsingLocalLibrary = True) Then
            rbLocalComponentData.Checked = True
            If (SearchCriteriaSettings.SearchUsing = "MODELCODE") Then
                LblModelCode.Text = resManager.GetString("ModelCode")
                IsModelCodeSearch = True
            ElseIf (SearchCriteriaSettings.SearchUsing = "PARTNUMBER") Then
                LblModelCode.Text = resManager.GetString("PartNumber")
                IsModelCodeSearch = False
            End If
            ChkIncludeAcces.Checked = True
        Else
            ' The online source searches by model code only and offers no accessories, so the
            ' checkbox is cleared.
            rbVESTOnlineData.Checked = True
            LblModelCode.Text = resManager.GetString("ModelCode")
            IsModelCodeSearch = True
            ChkIncludeAcces.Checked = False
        End If

        ' A subsystem licence cannot use online data, so the local library is forced and the
        ' online radio is disabled.
        If CBool(Me.IsSubSystem) Then
            rbVESTOnlineData.Enabled = False
            rbLocalComponentData.Checked = True
            rbVESTOnlineData.Enabled = False
        End If
        ' Builds the manufacturer list for whichever source is now checked.
        PopulateManufacturerCombo()

        GetDesignPropertiesValue()

        ' Builds the per-property search controls from the model data and the criteria settings
        ' just read.
        Call UpdateDesignSearchCriteria(SearchCriteriaSettings)

        If (Me.IsEvalVersion = True) Then

        End If
        ' OK stays disabled until a result row is clicked.
        ButtOK.Enabled = False
    End Sub

    'to read xml file
    Private Sub ReadSearchCriteriaXmlFile(ByRef SearchCriteriaSettings As HyDrawCAD_Settings.SearchCriteria)
        Dim oUtil As New HyDrawCAD2022_Utility.CUtility

        Try
            Dim xmlSearchCriteriaDeseriltralization As New System.Xml.Serialization.XmlSerializer(GetType(HyDrawCAD_Settings.SearchCriteria))

            Dim sFileName As String = oUtil.SearchCriteriaSettingsFile

            Dim ReadFromFile As System.IO.StreamReader = Nothing
            Try
                ReadFromFile = New System.IO.StreamReader(sFileName)
                SearchCriteriaSettings = CType(xmlSearchCriteriaDeseriltralization.Deserialize(ReadFromFile), HyDrawCAD_Settings.SearchCriteria)
            Finally
                If ReadFromFile IsNot Nothing Then ReadFromFile.Close()
            End Try
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' For each design property, takes the ModelPropertyID of its first linked row and resolves
    ''' that ID to the model property's internal name. The design value is then stored under that
    ''' name. For example, a design property linked to ID 12 whose details row has InternalName X
    ''' gives oDesignProp(X) = the design value, which later prefills text box X. Properties with no
    ''' linked row, or whose ID has no details, are skipped.
    ''' </summary>
    Private Sub GetDesignPropertiesValue()

        For Each ofieldPropertySpec As HyDrawSystem.PropertySpec In oDesignData

            Dim oTempTable As DataTable = dataComponent.GetDesignProperties(ofieldPropertySpec.InternalName)
            If oTempTable.Rows.Count > 0 Then
                Dim PropInternalname As String = ofieldPropertySpec.InternalName
                Dim PropID As Integer = oTempTable.Rows(0).Item("ModelPropertyID")
                Dim locTable As DataTable = dataComponent.GetPropertyDetailsByID(PropID)
                If Not locTable Is Nothing Then
                    If locTable.Rows.Count > 0 Then
                        If oDesignProp.ContainsKey(locTable.Rows(0).Item("InternalName")) = False Then
                            oDesignProp.Add(locTable.Rows(0).Item("InternalName"), ofieldPropertySpec.Value)
                        End If
                    End If
                End If
            End If

        Next
    End Sub
    ''' <summary>
    ''' Runs only when the settings list display properties. Each model property named in that list
    ''' gets a label and input control through SetDesignSearchParameter. j counts placed controls
    ''' starting at 1, so PopulatedPropertyCount ends as the number actually created.
    ''' </summary>
    Private Sub UpdateDesignSearchCriteria(SearchCriteriaSettings As HyDrawCAD_Settings.SearchCriteria)
        If (SearchCriteriaSettings.DisplayProperty Is Nothing = False) Then
            If oModelData.Count > 0 Then
                Dim j As Integer = 1
                ' The model's BaseModel becomes the starting family, both in the text box and in
                ' oModelFamily for master-table lookups.
                oModelFamily = oModelData.GetPropertyByInternalName("BaseModel").Value
                TxtModelFamily.Text = oModelFamily
                For i As Integer = 0 To oModelData.Count - 1
                    Dim oProperty As HyDrawSystem.PropertySpec = oModelData.Item(i)
                    ' The internal name is tested as a substring of this comma list, so ModelCode,
                    ' BaseModel and PartNumber are skipped because they have their own fields. Any
                    ' shorter name that appears inside the text, such as "Model" or "Code", is
                    ' skipped as well.
                    If "ModelCode,BaseModel,Manufaturer,PartNumber".Contains(oProperty.InternalName) = True Then Continue For
                    If SearchCriteriaSettings.IsContains(oProperty.InternalName) Then
                        ' j advances only when a control was really added, so the names stay
                        ' consecutive (1, 2, 3…). UpdateSearchCriteria depends on that when it
                        ' finds controls by number.
                        If (SetDesignSearchParameter(j, oProperty, SearchCriteriaSettings)) Then
                            j += 1
                        End If
                    End If
                Next
                PopulatedPropertyCount = j - 1
                If PopulatedPropertyCount = 0 Then
                    PanelFirstSearchProperty.Visible = False
                Else
                    PanelFirstSearchProperty.Visible = True
                End If
            Else
                ' With no model properties there is nothing to search on, so the property panel is
                ' hidden.
                PanelFirstSearchProperty.Visible = False
            End If
        End If
    End Sub

    Private Function LinkedModelPropertyID(ByVal DesginPropInternalName) As String
        Return dataComponent.GetDesignPropLinkedModelPropertyID(DesginPropInternalName)

    End Function
    'this function determines weather to populate combobox or textbox on the basis of DataType
    Private Function ComboControls(ByVal index As Integer, ByRef ComboControl As ComboBox, ByVal oPropDataType As Integer, ByVal propobj As HyDrawCAD_Settings.oPropertyy, ByVal PropSpec As HyDrawSystem.PropertySpec) As Boolean
        'sort out weather to popuate combos or leave the default
        Dim PopulateComb As Boolean = False
        If (oPropDataType = 4) Then 'boolean
            PopulateComb = True
        ElseIf (propobj.UseMaster = True) Then
            PopulateComb = True
        End If
        If PopulateComb Then
            If oPropDataType = 4 Then 'boolean
                ComboControl.Items.Add(resManager.GetString("Any"))
                ComboControl.Items.Add(resManager.GetString("Yes"))
                ComboControl.Items.Add(resManager.GetString("No"))
                ' "Any" is selected first; the unit-conversion step later blanks "Any" so that
                ' property places no limit on the search.
                ComboControl.Text = ComboControl.Items(0)
                Return True
            Else
                Return UpdateControls(ComboControl, propobj.TableName)
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Scales a length designed at 96 DPI to the control's horizontal DPI; for example, 185 at 144
    ''' DPI gives 185 × 1.5 = 277.5. A null control returns the value unchanged. If CreateGraphics
    ''' throws, the exception is swallowed and the function returns 0.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(Value As Double, oControl As System.Windows.Forms.Control) As Double

        Try
            If oControl IsNot Nothing Then
                Dim oGraphics As Drawing.Graphics = oControl.CreateGraphics()
                Dim locDPI As Double = oGraphics.DpiX / 96
                ChangeDimValueAccordingToDPI = Value * locDPI
                oGraphics.Dispose()
            Else
                ChangeDimValueAccordingToDPI = Value
            End If
        Catch ex As Exception

        End Try

    End Function


#Region "design properties"

    ''' <summary>
    ''' Adds one label and one input control for a model property to the property panel. It returns
    ''' False only when a combo could not be filled, so the caller does not use up the control
    ''' number.
    ''' </summary>
    Private Function SetDesignSearchParameter(ByVal Index As Integer, ByVal PropSpec As HyDrawSystem.PropertySpec, Optional ByVal SearchCriteriaSettings As HyDrawCAD_Settings.SearchCriteria = Nothing) As Boolean
        If PropSpec Is Nothing Then Return False
        ' should work from the local component data
        ' find the linked spec property
        Dim oProertySpecInternalName As String = PropSpec.InternalName
        Dim oProertySpecName As String = PropSpec.Name
        Dim oProperUnitCategory As Integer = PropSpec.UnitCategory
        Dim oProperDataType As Integer = CInt(PropSpec.Datatype)

        ' Per-property settings: whether values come from a master table, the condition operator,
        ' the tolerance range and the master table name.
        Dim SearchSpec = SearchCriteriaSettings.GetPropertyy(oProertySpecInternalName)
        Dim UseMaster As Boolean = False
        Dim locDefaultCriteria As String = ""
        Dim locTxtListParameterLocationPoint As Point = txtDesignPropTest.Location
        Dim locLblListParaMeterLocationPoint As Point = lblDesignPropTest.Location

        Dim locTxtListParameterSize As System.Drawing.Size
        ' Places controls in a grid of 4 columns, offset from the hidden template controls. Each
        ' column is 185 px wide (175 box plus 10 gap) and each row is 45 px tall, before DPI
        ' scaling. For example, Index 6 gives row Floor(5/4) = 1 and column 5 Mod 4 = 1, an offset
        ' of (185, 45) at 96 DPI.
        If Index > 0 Then
            ' increase location
            Dim RowCount As Integer = Math.Floor((Index - 1) / 4)
            Dim ColumnCount As Integer = (Index - 1) Mod 4
            locTxtListParameterLocationPoint = New Point(locTxtListParameterLocationPoint.X + ChangeDimValueAccordingToDPI(ColumnCount * (175 + 10), Me), locTxtListParameterLocationPoint.Y + ChangeDimValueAccordingToDPI(RowCount * 45, Me))
            locLblListParaMeterLocationPoint = New Point(locLblListParaMeterLocationPoint.X + ChangeDimValueAccordingToDPI(ColumnCount * (175 + 10), Me), locLblListParaMeterLocationPoint.Y + ChangeDimValueAccordingToDPI(RowCount * 45, Me))
        End If
        locTxtListParameterSize = Me.txtDesignPropTest.Size

        ' The label's name ends with the control number, and its Tag holds the property's internal
        ' name. UpdateSearchCriteria uses that Tag as the name in each criteria triple.
        Dim oLabel As New Label
        oLabel.Name = "lblDesignProp" & Index
        oLabel.AccessibleName = "lblDesignProp" & Index
        oLabel.Location = locLblListParaMeterLocationPoint
        oLabel.AutoSize = False
        oLabel.Size = New System.Drawing.Size(ChangeDimValueAccordingToDPI(175, oLabel), ChangeDimValueAccordingToDPI(18, oLabel))
        oLabel.AutoEllipsis = True
        oLabel.Visible = True
        oLabel.Anchor = lblDesignPropTest.Anchor
        oLabel.Font = lblDesignPropTest.Font
        oLabel.BackColor = lblDesignPropTest.BackColor
        oLabel.Tag = oProertySpecInternalName

        ' Booleans and master-backed properties get a drop-down list whose name ends in "Comb".
        ' That suffix lets UpdateSearchCriteria and UpdateMasterControls tell combos apart from
        ' text boxes with the same number.
        If oProperDataType = 4 Or SearchSpec.UseMaster = True Then
            Dim locComboProp As New ComboBox
            locComboProp.Name = "txtDesignProp" & Index & "Comb"
            locComboProp.AccessibleName = "txtDesignProp" & Index & "Comb"
            locComboProp.Location = locTxtListParameterLocationPoint
            locComboProp.Size = locTxtListParameterSize
            locComboProp.Anchor = txtDesignPropTest.Anchor
            locComboProp.Visible = True
            locComboProp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            locComboProp.BackColor = System.Drawing.Color.White
            oLabel.Text = oProertySpecName
            ' If the combo cannot be filled, neither the combo nor its label is added.
            If Not ComboControls(Index, locComboProp, oProperDataType, SearchSpec, PropSpec) Then
                Return False
            End If
            PanelFirstSearchProperty.Controls.Add(locComboProp)
        ElseIf oProperDataType = 2 Or oProperDataType = 1 Or oProperDataType = 3 Then
            Dim oTextParameterTest As New TextBox
            ' Stores "condition@range", for example "=@10", which UpdateSearchCriteria splits on
            ' "@" to read the operator and the tolerance percentage.
            oTextParameterTest.Tag = SearchSpec.Condition & "@" & SearchSpec.Range
            oTextParameterTest.Name = "txtDesignProp" & Index
            oTextParameterTest.AccessibleName = "txtDesignProp" & Index
            oTextParameterTest.Location = locTxtListParameterLocationPoint
            oTextParameterTest.Visible = True
            oTextParameterTest.Anchor = txtDesignPropTest.Anchor
            oTextParameterTest.BackColor = System.Drawing.Color.White
            oTextParameterTest.Size = locTxtListParameterSize
            ' Prefills the box with the component's own design value for the linked property, when
            ' there is one.
            If oDesignProp.ContainsKey(PropSpec.InternalName) Then
                oTextParameterTest.Text = oDesignProp.Item(PropSpec.InternalName)
            End If
            oLabel.Text = oProertySpecName
            ' An equality with a range is shown as a tolerance, for example "Pressure  =  +/-
            ' 10%". Other conditions show just the operator, except for data type 1, which shows
            ' none.
            If SearchSpec.Condition = "=" And SearchSpec.Range <> "" Then
                oLabel.Text &= "  " & SearchSpec.Condition & "  +/- " & SearchSpec.Range & "%"
            ElseIf oProperDataType <> 1 Then
                oLabel.Text &= "  " & SearchSpec.Condition
            End If
            PanelFirstSearchProperty.Controls.Add(oTextParameterTest)
        End If

        PanelFirstSearchProperty.Controls.Add(oLabel)
        Return True
    End Function

#End Region

    Private Sub PopulateManufacturer()
        ComManufacturer.Items.Clear()
        Dim locTable As DataTable = dataComponent.GetManufacturersWithComponentData()
        If locTable.Rows.Count > 1 Then ComManufacturer.Items.Add(resManager.GetString("All"))

        For index As Integer = 0 To locTable.Rows.Count - 1
            ComManufacturer.Items.Add(locTable.Rows(index).Item(1))
        Next
        If ComManufacturer.Items.Count > 0 Then ComManufacturer.Text = ComManufacturer.Items.Item(0)
        ComManufacturer.Text = resManager.GetString("All")

    End Sub

#Region "Manufacturer"
    ''' <summary>
    ''' Rebuilds the manufacturer checklist for the current source, with "All" first and checked.
    ''' ShowSearchResults treats the text "All" as every listed manufacturer. For the local source
    ''' the names come from column 1 of the manufacturers-with-data table.
    ''' </summary>
    Private Sub PopulateManufacturerCombo()
        ComManufacturer.Items.Clear()
        Dim locTable As DataTable = Nothing
        If rbLocalComponentData.Checked Then
            ComManufacturer.Items.Add(resManager.GetString("All"))
            locTable = dataComponent.GetManufacturersWithComponentData()
            For index As Integer = 0 To locTable.Rows.Count - 1
                ComManufacturer.Items.Add(locTable.Rows(index).Item(1))
            Next
            ComManufacturer.SetItemChecked(0, True)
            ComManufacturer.Select(0, 1)
        ElseIf rbVESTOnlineData.Checked Then
            Dim Flag As Boolean = GetOnlineManufacturer()
            For index As Integer = 0 To mvarVESTOnlineDataSettings.Manufacturers.Count - 1
                If Flag Then
                    If index = 0 Then
                        ComManufacturer.Items.Add(resManager.GetString("All"))
                    Else
                        If mvarVESTOnlineDataSettings.Manufacturers.ManufacturerNames(index).IsChecked Then
                            ComManufacturer.Items.Add(mvarVESTOnlineDataSettings.Manufacturers.ManufacturerNames(index).Name)
                        End If
                    End If
                Else
                    ComManufacturer.Items.Add(mvarVESTOnlineDataSettings.Manufacturers.ManufacturerNames(index).Name)
                End If
            Next
            If Flag Then
                If mvarVESTOnlineDataSettings.Manufacturers.ManufacturerNames(0).IsChecked = False And ComManufacturer.Items.Count > 1 And ComManufacturer.Items.Contains(resManager.GetString("All")) = False Then
                    ComManufacturer.Items.Insert(0, resManager.GetString("All"))
                End If
                ComManufacturer.SetItemChecked(0, True)
            Else
                ComManufacturer.Items.Insert(0, resManager.GetString("All"))
                ComManufacturer.SetItemChecked(0, True)
            End If
        End If
        ' With more than one entry, "All" is checked and shown. A single entry is shown as itself.
        If ComManufacturer.Items.Count > 1 Then
            ComManufacturer.SetItemChecked(0, True)
            ComManufacturer.Text = resManager.GetString("All")
        Else
            If ComManufacturer.Items.Count > 0 Then ComManufacturer.Text = ComManufacturer.Items.Item(0)
        End If
        ComManufacturer.Select(0, 0)
    End Sub

    ''' <summary>
    ''' Loads the online manufacturer settings from the local settings folder, or uses empty
    ''' settings when the file is absent. Flag is worked out before the file is deserialized. A
    ''' failed deserialize is swallowed and leaves the previous settings in place, or empty
    ''' settings with Flag False when there were none.
    ''' </summary>
    Private Function GetOnlineManufacturer() As Boolean
        Dim oCUtility As New HyDrawCAD2022_Utility.CUtility
        Dim filePath As String = oCUtility.LocalSettingsPath & "\OnlineDataAccessSettings.xml"
        Dim Flag As Boolean = IsSelectedNodeExists(filePath) 'to check that node is selected or not

        Try
            If System.IO.File.Exists(filePath) Then
                Dim DataAccessSettingsSer As New System.Xml.Serialization.XmlSerializer(GetType(ManufacturersSettings))
                Dim ReadFromFile As System.IO.StreamReader = Nothing
                Try
                    ReadFromFile = New System.IO.StreamReader(filePath)
                    mvarVESTOnlineDataSettings = CType(DataAccessSettingsSer.Deserialize(ReadFromFile), ManufacturersSettings)
                Finally
                    If ReadFromFile IsNot Nothing Then ReadFromFile.Close()
                End Try
            Else
                mvarVESTOnlineDataSettings = New ManufacturersSettings()
            End If
        Catch ex As Exception
            If mvarVESTOnlineDataSettings Is Nothing Then
                mvarVESTOnlineDataSettings = New ManufacturersSettings()
                Flag = False
            End If
        End Try
        Return Flag
    End Function

    ''' <summary>
    ''' Returns True when the text "IsChecked" appears anywhere inside the root element, and False
    ''' for a missing file or any load error. Setting XmlResolver to Nothing stops the load from
    ''' fetching external resources.
    ''' </summary>
    Public Function IsSelectedNodeExists(ByVal pathToXMLFile As String) As Boolean
        Try
            Dim oXmlDocument As New System.Xml.XmlDocument
            oXmlDocument.XmlResolver = Nothing
            If My.Computer.FileSystem.FileExists(pathToXMLFile) Then
                oXmlDocument.Load(pathToXMLFile)
                Dim oRoot As System.Xml.XmlElement = oXmlDocument.DocumentElement
                If oRoot.InnerXml.Contains("IsChecked") Then
                    Return True
                End If
                Return False
            End If
            Return False
        Catch ex As Exception
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Reads the timeouts of the first wsHttpBinding in the assembly's own .config into a new
    ''' WSHttpBinding.
    ''' </summary>
    Private Shared Sub ReadConfigurationFile()
        Dim filePath1 As String = ""
        Dim config As System.Configuration.Configuration = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Reflection.Assembly.GetExecutingAssembly().Location)
        filePath1 = System.Reflection.Assembly.GetExecutingAssembly().Location & ".config"

        ' Without a .config file beside the assembly there is nothing to read.
        If Not System.IO.File.Exists(filePath1) Then
            Return
        End If

        Dim serviceModel As System.ServiceModel.Configuration.ServiceModelSectionGroup = CType(config.GetSectionGroup("system.serviceModel"), System.ServiceModel.Configuration.ServiceModelSectionGroup)
        Dim bindingElement As System.ServiceModel.Configuration.WSHttpBindingElement = serviceModel.Bindings.WSHttpBinding.Bindings(0)

        ' Binding object creation for a binding configuration in the app. config file
        Dim binding As New System.ServiceModel.WSHttpBinding()
        binding.CloseTimeout = bindingElement.CloseTimeout
        binding.OpenTimeout = bindingElement.OpenTimeout
        binding.ReceiveTimeout = bindingElement.ReceiveTimeout
        binding.SendTimeout = bindingElement.SendTimeout
    End Sub

    Public Shared Sub Log(ByVal str As String)
    End Sub

    ''' <summary>
    ''' Fills SearchCriteria with one triple per property: internal name, value or lower bound,
    ''' upper bound. SearchCondition holds that property's operator at the same position. For
    ''' example, 2 properties give arrays of length 6 and 2, and a count of 0 gives empty arrays. It
    ''' returns False, which cancels the search, when a numeric property holds non-numeric text.
    ''' </summary>
    Private Function UpdateSearchCriteria(ByRef SearchCriteria() As String, ByRef SearchCondition() As String) As Boolean
        ReDim SearchCriteria(PopulatedPropertyCount * 3 - 1)
        ReDim SearchCondition(PopulatedPropertyCount - 1)
        Dim oSearchValue, oSearchValue1 As Double
        Dim oDeviation As Double
        Dim index As Integer = 0
        Dim cControls As System.Windows.Forms.Control.ControlCollection = PanelFirstSearchProperty.Controls
        For i As Integer = 0 To PopulatedPropertyCount - 1
            ' Each number has either a text box, a "Comb" combo or no input. The label with the
            ' same number always exists and supplies the property name.
            Dim ctls() As Control = cControls.Find("txtDesignProp" & i + 1, True)
            Dim ctlsCom() As Control = cControls.Find("txtDesignProp" & i + 1 & "Comb", True)
            Dim ctlPopLbl() As Control = cControls.Find("lblDesignProp" & i + 1, True)
            SearchCriteria(index) = ctlPopLbl(0).Tag.ToString
            If ctls.Length = 1 Then
                Dim SearchSpec() As String = ctls(0).Tag.ToString.Split("@")
                SearchCondition(i) = SearchSpec(0)
                ' The tolerance percentage from the Tag; an empty or unparsable range reads as 0.
                oSearchValue = DoubleFromString(SearchSpec(1))

                If dataComponent.IsNumericProperty(SearchCriteria(index)) Then
                    ' Empty text is allowed and means no limit. Non-empty text must be numeric for
                    ' numeric properties, or the user is told which property is wrong and the box
                    ' gets focus.
                    If ctls(0).Text.Trim <> String.Empty Then
                        If Not (IsNumeric(ctls(0).Text)) Then
                            Dim locDisplayName As String = dataComponent.GetPropertyDisplayname(SearchCriteria(index))
                            MsgBox(resManager.GetString("Invalid") & " " & locDisplayName & " " & resManager.GetString("ValueShouldBeNumeric"), MsgBoxStyle.OkOnly, resManager.GetString("SelectFromLibrary"))
                            ctls(0).Focus()
                            Return False
                        End If
                    End If
                End If

                SearchCriteria(index + 1) = ctls(0).Text
                oSearchValue1 = DoubleFromString(SearchCriteria(index + 1))
                ' With both a positive value and a positive tolerance, the triple becomes a band.
                ' For example, 200 with 10% gives deviation Round(200 × 10 / 100, 4) = 20, so the
                ' slots hold 180 and 220. Otherwise slot 1 keeps the typed text and slot 2 stays
                ' empty.
                If oSearchValue > 0 And oSearchValue1 > 0 Then
                    oDeviation = Math.Round((oSearchValue1 * oSearchValue) / 100.0, 4)
                    SearchCriteria(index + 1) = oSearchValue1 - oDeviation
                    SearchCriteria(index + 2) = oSearchValue1 + oDeviation
                End If
            ElseIf ctlsCom.Length = 1 Then
                SearchCriteria(index + 1) = ctlsCom(0).Text
                SearchCondition(i) = "="
            End If
            index = index + 3
        Next
        Return True
    End Function

    ''' <summary>
    ''' Runs one search on the UI thread. It builds the manufacturer list, turns the criteria into
    ''' arrays, converts units, queries the local library or the online service, then filters, trims
    ''' and binds the result. It returns without touching the grid when the criteria are invalid or
    ''' the query gives Nothing.
    ''' </summary>
    Public Sub ShowSearchResults()
        ' The DoEvents calls let the status label and cursor set by ButtSearch_Click repaint
        ' before the blocking query.
        ReadConfigurationFile()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        Dim SearchCriteria() As String
        Dim SearchCondition() As String
        Dim Manufacturers() As String
        ' With "All" shown, every entry except "All" is copied to index i - 1, which assumes "All"
        ' is entry 0; for example, ["All","A","B"] gives ["A","B"]. If "All" is the only entry,
        ' Manufacturers stays Nothing. Otherwise the checked names are split on the combo's ";"
        ' separator.
        If ComManufacturer.Text = resManager.GetString("All") Then
            For i As Integer = 0 To ComManufacturer.Items.Count - 1
                If ComManufacturer.Items.Item(i) <> resManager.GetString("All") Then
                    ReDim Preserve Manufacturers(i - 1)
                    Manufacturers(i - 1) = ComManufacturer.Items.Item(i).ToString
                End If
            Next
        Else
            Manufacturers = ComManufacturer.Text.Split(";")
        End If

        ' Fixed application ID sent to every search call; the form's ApplicationId is used only
        ' for the component type lookup.
        Dim locApplicationId As Integer = 41
        If UpdateSearchCriteria(SearchCriteria, SearchCondition) = False Then Exit Sub

        Dim lblTempTable As New DataTable
        Dim oComponentDataServices As New HyDrawComponentDataService

        ' Local searches convert the entered values to the library's data units, then choose
        ' model-code or part-number lookup. Each lookup is limited to this symbol or spans all
        ' models, depending on the scope radio.
        If rbLocalComponentData.Checked = True Then
            Dim CompTypeID As Integer = dataComponent.GetCompTypeIDFromCompType(compType, ApplicationId)

            GetConvertedValue(dataComponent, SearchCriteria)
            If Me.IsModelCodeSearch Then
                If (Me.rbLinkedModels.Checked = True) Then
                    lblTempTable = dataComponent.GetLinkedCompData(CompTypeID, Manufacturers, TxtModelCode.Text.Trim, Me.shapeName, locApplicationId, SearchCriteria, SearchCondition, UnitType)
                Else
                    lblTempTable = dataComponent.GetLinkedCompData(CompTypeID, Manufacturers, TxtModelCode.Text.Trim, "", locApplicationId, SearchCriteria, SearchCondition, UnitType)
                End If
            Else
                If (Me.rbLinkedModels.Checked = True) Then
                    lblTempTable = dataComponent.GetLinkedCompDataByPartNumber(CompTypeID, Manufacturers, TxtModelCode.Text.Trim, Me.shapeName, locApplicationId, SearchCriteria, SearchCondition, UnitType)
                Else
                    lblTempTable = dataComponent.GetLinkedCompDataByPartNumber(CompTypeID, Manufacturers, TxtModelCode.Text.Trim, "", locApplicationId, SearchCriteria, SearchCondition, UnitType)
                End If
            End If
        ElseIf rbVESTOnlineData.Checked = True Then
            ' Online searches convert the values to the service's units and always query in
            ' Imperial. The returned table is then converted back to the drawing's UnitType before
            ' display.
            Me.Cursor = Cursors.WaitCursor
            If (locApplicationId = 45) Then
                locApplicationId = 41
            End If
            GetConvertedValueFromCurrentUnitToFPTUnit(dataComponent, SearchCriteria)
            lblTempTable = oComponentDataServices.GetLinkedSymbolData(HyDrawLicenceSerialNo, Manufacturers, TxtModelCode.Text.Trim, TxtModelFamily.Text.Trim, shapeName, locApplicationId, SearchCriteria, SearchCondition, HyDrawSystem.Utilities.EnumUnitType.Imperial, 0, IsUserOnlineData, DiskID)
            If Not lblTempTable Is Nothing Then
                HyDrawCAD_DataInterface.MDataInterface.ChangeTableValuesToCurrentUnitForFPT(lblTempTable, UnitType)
            End If
            oComponentDataServices = Nothing
            Me.Cursor = Cursors.Default
        End If
        If lblTempTable Is Nothing Then Exit Sub
        ' The family filter runs before blank columns are removed, so the BaseModel column is
        ' still present for the filter.
        ModelFamilyFilter(lblTempTable)

        RemoveBlankColumn(lblTempTable)

        ' Because the filter can empty the table, the no-results message is shown and the grid
        ' cleared here.
        If lblTempTable.Rows.Count = 0 Then
            Dim msg As String = resManager.GetString("SearchIsCompleteNoResultToDisplay") & System.Environment.NewLine & resManager.GetString("ChangeTheSearchCriteriaAndTryAgain")
            MsgBox(msg, MsgBoxStyle.OkOnly, Text)
            Me.DGVModelProperties.DataSource = Nothing
        Else
            ' Results must contain a ModelCodeID column, or Remove throws; ButtSearch_Click's Try
            ' then swallows the error and the grid stays empty.
            lblTempTable.Columns.Remove("ModelCodeID")
            Me.PopulateDataGridView(lblTempTable)
        End If
    End Sub

    ''' <summary>
    ''' Keeps only rows whose BaseModel starts with the family text. CopyToDataTable throws when no
    ''' row matches, and the catch then tries an "ends with" match. For family "HV", "HV200" passes
    ''' the first test and "XHV" only the second. If neither matches, or a quote in the text breaks
    ''' the expression, the outer catch swaps in an empty table and the caller reports no results.
    ''' </summary>
    Private Sub ModelFamilyFilter(ByRef propTable As DataTable)
        If propTable.Rows.Count > 0 Then
            Try
                ' base model filter
                Dim bsemodel As String = String.Empty
                Dim baseModelTable As New DataTable
                ' A blank family means no filtering.
                If Me.TxtModelFamily.Text.Trim <> "" Then
                    bsemodel = Me.TxtModelFamily.Text.Trim
                    Dim Predict As String = "BaseModel LIKE '" & bsemodel & "%'"
                    Try
                        baseModelTable = propTable.Select(Predict).CopyToDataTable
                    Catch ex As Exception
                        If baseModelTable.Rows.Count = 0 Then
                            Predict = "BaseModel LIKE '%" & bsemodel & "'"
                            baseModelTable = propTable.Select(Predict).CopyToDataTable
                        End If
                    End Try

                    If baseModelTable.Rows.Count > 0 Then
                        propTable = baseModelTable
                    End If
                End If
            Catch ex As Exception
                propTable = New DataTable
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Drops every column whose cells are all empty text (DBNull also reads as ""), but always
    ''' keeps DataSheet because the grid code reads it. Walking from the last index down keeps
    ''' RemoveAt from shifting columns not yet checked. A table with no rows loses every column
    ''' except DataSheet.
    ''' </summary>
    Private Sub RemoveBlankColumn(ByRef propTable As DataTable)
        For Index As Integer = propTable.Columns.Count - 1 To 0 Step -1
            If Not (propTable.Columns(Index).ToString.Equals("DataSheet")) Then
                Dim IsEmpty As Boolean = True
                For i As Integer = 0 To propTable.Rows.Count - 1
                    If propTable.Rows(i).Item(Index).ToString <> "" Then
                        IsEmpty = False
                        Exit For
                    End If
                Next
                If IsEmpty Then
                    propTable.Columns.RemoveAt(Index)
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Builds a grid header from the unit-details table: column 2 is the display name and column 1
    ''' the unit category ID. Category 0 gives the plain name. Otherwise the Imperial or Metric unit
    ''' of that category is added in braces, as in "Name {unit}". An unknown internal name is
    ''' returned unchanged.
    ''' </summary>
    Public Function GetPropertyDisplayname(ByVal internalName As String, UnitType As HyDrawSystem.Utilities.EnumUnitType, ByVal oUnitCategory As DataTable, ByVal oUnitDetails As DataTable) As String
        'Used to set the column header of DGVModelProperty data view
        Dim result() As DataRow = oUnitDetails.Select("InternalName ='" & internalName & "'")
        Dim result2() As DataRow
        Dim displayName As String
        If (result.Length = 0) Then
            Return internalName
        End If
        displayName = result(0).Item(2)

        Dim unitCatId As Integer = result(0).Item(1)
        If (unitCatId = 0) Then
            Return displayName
        End If
        If (oUnitCategory.Rows.Count > 0) Then
            result2 = oUnitCategory.Select("UnitCategoryID ='" & unitCatId & "'")
            Dim unitStr As String
            If (UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial) Then
                unitStr = result2(0).Item("ImperialUnit")
            Else
                unitStr = result2(0).Item("MetricUnit")
            End If
            Return (displayName & " {" & unitStr & "}")
        End If
        Return displayName
    End Function

    ''' <summary>
    ''' Binds the results, then adds an unbound image column at position 0 for datasheets. The
    ''' DataSheet column stays in the table but is removed from the grid. The +1 offsets below and
    ''' the Count - 2 bound assume DataSheet is the table's last column, so that every other table
    ''' column c sits at grid column c + 1.
    ''' </summary>
    Private Sub PopulateDataGridView(tempTable As DataTable)
        DGVModelProperties.Columns.Clear()

        Dim bndSrc As New BindingSource(tempTable, Nothing)
        Me.DGVModelProperties.DataSource = bndSrc
        Dim ImageCol As DataGridViewImageColumn
        If (DGVModelProperties.Columns.Contains("DataSheet")) Then
            DGVModelProperties.Columns.Remove("DataSheet")
        End If
        Dim uDetails As DataTable = GetUnitDetails()
        Dim uCategory As DataTable = GetUnitCategory()
        For Each col As DataGridViewColumn In DGVModelProperties.Columns

            ' Wraps each header in an auto-filter header cell so users can filter the results by
            ' column values.
            col.HeaderCell = New VESTDataGridViewAutoFilter.DataGridViewAutoFilterColumnHeaderCell(col.HeaderCell)
            col.HeaderText = GetPropertyDisplayname(col.Name, UnitType, uDetails, uCategory)
            If col.HeaderText.Trim = "" Then col.HeaderText = col.Name
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            ' Keeps at least 6 px per header character; for example, a 20-character header is
            ' widened to 120 px.
            If col.Width < col.HeaderText.Length * 6 Then col.Width = col.HeaderText.Length * 6
        Next

        DGVModelProperties.ColumnHeadersVisible = True

        ImageCol = New DataGridViewImageColumn
        With ImageCol
            .HeaderText = resManager.GetString("DataSheet")
            .Name = "Data Sheet"
            .Width = 40
        End With

        DGVModelProperties.Columns.Insert(0, ImageCol)

        ImageCol = Nothing
        Try
            Dim Row As Int32
            ' Each row gets a catalog icon, with its datasheet path in the cell Tag, and an oDict
            ' entry under its ModelCode. The DataBindingComplete and Sorted handlers use oDict to
            ' reapply the icons after the row order changes. A repeated model code keeps the
            ' entry of its last row.
            For Row = 0 To tempTable.Rows.Count - 1
                If tempTable.Rows(Row).Item("DataSheet").ToString() <> String.Empty Then
                    DGVModelProperties.Rows(Row).Cells(0).Value = My.Resources.Catalog_Alternate
                    DGVModelProperties.Rows(Row).Cells(0).Tag = tempTable.Rows(Row).Item("DataSheet").ToString()
                    Me.oDict(tempTable.Rows(Row).Item("ModelCode").ToString()) = tempTable.Rows(Row).Item("DataSheet").ToString
                Else
                    DGVModelProperties.Rows(Row).Cells(0).Value = My.Resources.Catalog
                    DGVModelProperties.Rows(Row).Cells(0).Tag = String.Empty
                    Me.oDict(tempTable.Rows(Row).Item("ModelCode").ToString()) = String.Empty
                End If
            Next
            Dim ColCount As Int32
            For ColCount = 0 To tempTable.Columns.Count - 2
                ' Boolean columns are shown as "Yes"/"No" text, which the cell can hold only after
                ' its ValueType is switched to String.
                If tempTable.Columns(ColCount).DataType Is System.Type.GetType("System.Boolean") Then
                    DGVModelProperties.Columns(ColCount + 1).ValueType = System.Type.GetType("System.String")
                    For h As Integer = 0 To tempTable.Rows.Count - 1
                        If tempTable.Rows(h).IsNull(ColCount) Then Continue For
                        If CBool((tempTable.Rows(h).Item(ColCount).ToString().Trim)) Then
                            DGVModelProperties.Rows(h).Cells(ColCount + 1).Value = "Yes"
                        Else
                            DGVModelProperties.Rows(h).Cells(ColCount + 1).Value = "No"
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
        End Try
        ' No row starts selected, so OK stays disabled until the user clicks a row.
        DGVModelProperties.ClearSelection()
    End Sub

    ''' this function is used to convert input value to current data unit.
    Private Sub GetConvertedValue(ByVal DataObject As Object, ByRef SearchCriteria() As String)

        Dim propInternaldName As String
        Dim value As String
        Dim value2 As String
        Dim GenData As New HyDrawGenData
        Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oUnitHelper As HyDrawCAD2022_Utility.HyDrawUnits = New HyDrawCAD2022_Utility.HyDrawUnits(oDoc, False)
        For index As Integer = 0 To SearchCriteria.Length - 1 Step 3

            propInternaldName = SearchCriteria(index)
            If SearchCriteria(index + 1) = resManager.GetString("Any") Then SearchCriteria(index + 1) = ""
            If SearchCriteria(index + 2) = resManager.GetString("Any") Then SearchCriteria(index + 2) = ""
            value = SearchCriteria(index + 1)
            value2 = SearchCriteria(index + 2)
            If value <> "" Then
                Dim locRequiredUnitID As Integer
                Dim locUnitString As String = String.Empty
                Dim locCrntDataType As HyDrawSystem.Utilities.EnumUnitType = GenData.GetCurrentDataUnitType()
                ' DataObject is late-bound, so these unit methods are resolved at run time on the
                ' ComponentData passed in.
                Dim locCurrentUnit As String = DataObject.GetPropertyUnits(propInternaldName, locCrntDataType)
                Dim NewUnitCategoryID As Integer = DataObject.GetPropertyUnitCategoryID(propInternaldName)
                If NewUnitCategoryID > 0 Then
                    If (UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial) Then
                        locUnitString = oUnitHelper.Categories(NewUnitCategoryID).PrimaryUnitImperial
                    Else
                        locUnitString = oUnitHelper.Categories(NewUnitCategoryID).PrimaryUnitMetric
                    End If
                    locRequiredUnitID = GenData.GetUnitIDByInternalName(locUnitString)
                    Dim locCurrentUnitID As Integer = GenData.GetUnitID(locCurrentUnit)
                    Dim convertedvalue As String = GenData.GetConvertedValue(value, locRequiredUnitID, locCurrentUnitID)
                    SearchCriteria(index + 1) = convertedvalue

                    If value2 IsNot Nothing And value2 <> "" Then
                        Dim convertedvalue2 As String = GenData.GetConvertedValue(value2, locRequiredUnitID, locCurrentUnitID)
                        SearchCriteria(index + 2) = convertedvalue2
                    End If
                End If
            End If
        Next
        GenData.Dispose()
        GenData = Nothing
        oUnitHelper = Nothing
    End Sub

    ''' <summary>
    ''' Same walk as GetConvertedValue, but the target unit comes from the online unit collection,
    ''' keyed by the category's internal name. A category missing from that collection throws from
    ''' Collection.Item and gives unit ID 0, which leaves the value unconverted.
    ''' </summary>
    Private Sub GetConvertedValueFromCurrentUnitToFPTUnit(ByVal DataObject As Object, ByRef SearchCriteria() As String)

        Dim propInternaldName As String
        Dim value As String
        Dim value2 As String
        Dim index As Integer
        Dim GenData As New HyDrawGenData
        Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oUnitHelper As HyDrawCAD2022_Utility.HyDrawUnits = New HyDrawCAD2022_Utility.HyDrawUnits(oDoc, False)
        Dim oFPTUnitCollection As New Collection
        Call MDataInterface.GetFPTUnitCollection(oFPTUnitCollection)

        For index = 0 To SearchCriteria.Length - 1 Step 3

            propInternaldName = SearchCriteria(index)
            If SearchCriteria(index + 1) = resManager.GetString("Any") Then SearchCriteria(index + 1) = ""
            If SearchCriteria(index + 2) = resManager.GetString("Any") Then SearchCriteria(index + 2) = ""
            value = SearchCriteria(index + 1)
            value2 = SearchCriteria(index + 2)
            If value <> "" Then
                Dim MyUnitstring As String = String.Empty
                Dim MyRequiredUnitstring As String = String.Empty
                Dim NewUnitCategoryID As Integer = DataObject.GetPropertyUnitCategoryID(propInternaldName)
                If NewUnitCategoryID > 0 Then

                    If (UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial) Then
                        MyUnitstring = oUnitHelper.Categories(NewUnitCategoryID).PrimaryUnitImperial
                    Else
                        MyUnitstring = oUnitHelper.Categories(NewUnitCategoryID).PrimaryUnitMetric
                    End If
                    Dim locRequiredUnitID As Integer = GenData.GetUnitIDByInternalName(MyUnitstring)
                    MyRequiredUnitstring = oUnitHelper.Categories(NewUnitCategoryID).InternalName
                    Dim locUnitID As Integer
                    Try
                        locUnitID = GenData.GetUnitIDByInternalName(oFPTUnitCollection.Item(MyRequiredUnitstring))
                    Catch
                        locUnitID = 0
                    End Try

                    If locUnitID > 0 Then
                        Dim convertedvalue As String = GenData.GetConvertedValue(value, locRequiredUnitID, locUnitID)
                        value = convertedvalue
                        SearchCriteria(index + 1) = value

                        If value2 IsNot Nothing And value2 <> "" Then
                            Dim convertedvalue2 As String = GenData.GetConvertedValue(value2, locRequiredUnitID, locUnitID)
                            value2 = convertedvalue2
                            SearchCriteria(index + 2) = value2
                        End If
                    End If
                End If
            End If
        Next
        oFPTUnitCollection = Nothing
        GenData.Dispose()
        GenData = Nothing
        oUnitHelper = Nothing
    End Sub

    ''' this function gets the selected model and assigns its properties to oCompdata
    Private Sub ButtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtOK.Click
        ' Close without a DialogResult; SelectComponent checks oCompdata rather than the dialog
        ' result.
        SaveComponentData()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds oCompdata from the current grid row, skipping column 0 (the datasheet icon). Each
    ''' property takes the bound column's name as its internal name and the header text, including
    ''' any unit suffix, as its display name. Empty cells leave Value unset.
    ''' </summary>
    Private Sub SaveComponentData()
        'save only if some rows are added to DataGridView(Model Datagrid)
        If DGVModelProperties.CurrentRow Is Nothing Then
            Return
        End If
        oCompdata = New HyDrawSystem.ModelData

        Dim oProperSpec As HyDrawSystem.PropertySpec
        Dim i As Integer
        'column count of DataGridView(DGVModelProperties) is more than column of ModelData
        For i = 1 To DGVModelProperties.Columns.Count - 1
            oProperSpec = New HyDrawSystem.PropertySpec
            oProperSpec.InternalName = DGVModelProperties.Columns(i).Name
            oProperSpec.Name = DGVModelProperties.Columns(i).HeaderText
            If Not (DGVModelProperties.CurrentRow.Cells(i).Value Is Nothing) Then
                oProperSpec.Value = DGVModelProperties.CurrentRow.Cells(i).Value.ToString()
            End If
            oCompdata.AddProperty(oProperSpec)
            oProperSpec = Nothing
        Next
        ' Cleared first so a datasheet from an earlier pick is never returned for this one.
        SelectModelDataSheet = Nothing

        ' Only online picks return a datasheet; its path or URL is the icon cell's Tag.
        If Me.rbVESTOnlineData.Checked Then
            Dim PDFLink As String = DGVModelProperties.CurrentRow.Cells(0).Tag
            If (PDFLink.Trim = String.Empty = False) Then
                Try
                    GetDocInfo(PDFLink)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    'Gets the information of the documents onto the SASelectModelDataSheet Object
    Private Sub GetDocInfo(DocFilePAth As String)
        Dim index1 As Integer = DocFilePAth.LastIndexOf("\")
        Dim index2 As Integer = DocFilePAth.LastIndexOf("/")
        Dim DestFolderPath As String = "\"
        If index1 < index2 Then
            DestFolderPath = "/"
        End If
        Dim FlName As String() = DocFilePAth.Split(DestFolderPath)
        Dim FileName As String = FlName(FlName.Length - 1)
        SelectModelDataSheet = New HyDrawSystem.LinkedDocument
        SelectModelDataSheet.FileName = FileName
        SelectModelDataSheet.FolderPath = DocFilePAth.Replace(DestFolderPath & FileName, String.Empty)
        SelectModelDataSheet.Description = resManager.GetString("DataSheet")
    End Sub


    Private Sub ButtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Starts every search with a new oDict and an empty grid. Online searches first check the
    ''' subscription: evaluation versions count as valid, and otherwise the service is asked. A
    ''' login failure ends quietly. A user without a valid subscription sees the SubscriptionExpired
    ''' dialog, where Cancel aborts and any other answer runs the search with OK kept disabled.
    ''' </summary>
    Private Sub ButtSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtSearch.Click

        Me.oDict = New Dictionary(Of String, String)
        Try
            Me.Cursor = Cursors.WaitCursor
            DGVModelProperties.DataSource = Nothing
            DGVModelProperties.Columns.Clear()

            If (Me.rbVESTOnlineData.Checked = True) Then
                If Me.IsEvalVersion Then
                    Me.ValidOnlineDataUser = True
                Else
                    StatusLbl.Visible = True
                    StatusLbl.Text = resManager.GetString("ConnectingDot")
                    System.Windows.Forms.Application.DoEvents()

                    ' OnlineDataUserValidated is set only on the invalid-user path, so a valid
                    ' user is checked with the service again on each search, while an invalid one
                    ' goes straight to the prompt.
                    If OnlineDataUserValidated = False Then
                        Try
                            Me.Cursor = Cursors.WaitCursor
                            Dim oComponentDataServices As New HyDrawComponentDataService
                            Dim UserLoginFailure As Boolean = False
                            ' Call the service
                            ValidOnlineDataUser = oComponentDataServices.ValidateVESTOnlineDataUser(HyDrawLicenceSerialNo, UserLoginFailure, SubscriptionStartDate, SubscriptionExpiryDate, SubscriptionExpired)
                            oComponentDataServices = Nothing
                            If Not UserLoginFailure Then
                                If ValidOnlineDataUser = False Then
                                    If SubscriptionExpired = False Then
                                    End If
                                    OnlineDataUserValidated = True

                                    Dim msg As SubscriptionExpired
                                    msg = New SubscriptionExpired

                                    Dim result As DialogResult = Application.ShowModalDialog(msg)
                                    If result = Windows.Forms.DialogResult.Cancel Then
                                        msg = Nothing
                                        Return
                                    Else
                                        msg = Nothing
                                    End If
                                End If
                            Else
                                Exit Sub
                            End If
                        Catch ex As Exception
                            MsgBox(resManager.GetString("FollowingErrorOccurredWhileAuthenticatingTheUser") & ex.Message, MsgBoxStyle.OkOnly, FPtMsgCaption)
                            Exit Sub
                        Finally
                            Me.Cursor = Cursors.Default
                        End Try
                    Else
                        If ValidOnlineDataUser = False Then
                            Dim msg As SubscriptionExpired
                            msg = New SubscriptionExpired

                            Dim result As DialogResult = Application.ShowModalDialog(msg)
                            If result = Windows.Forms.DialogResult.Cancel Then
                                msg = Nothing
                                Return
                            Else
                                msg = Nothing
                            End If
                        End If
                    End If
                End If
            End If

            ' Disables OK and Search while the blocking search runs; DoEvents lets the status text
            ' paint first.
            ButtOK.Enabled = False
            StatusLbl.Visible = True
            StatusLbl.Text = resManager.GetString("PopulatingModels")
            ButtSearch.Enabled = False
            System.Windows.Forms.Application.DoEvents()

            ShowSearchResults()
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
        End Try

        ' Reached after a search and after any exception swallowed above, so Search is always
        ' enabled again; the early returns above skip this.
        StatusLbl.Visible = False
        ButtSearch.Enabled = True
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Creates its own form instead of using this instance, fills its fields from the component,
    ''' and shows it as an AutoCAD modal dialog. After it closes, the ByRef outputs report accessory
    ''' inclusion, Add versus Replace, the online datasheet and whether online data was used. The
    ''' return value is the chosen model, or Nothing when none was saved.
    ''' </summary>
    Public Function SelectComponent(ByVal Component As HyDrawSystem.Component, UnitType As HyDrawSystem.Utilities.EnumUnitType, ByRef includeAcc As Boolean, ByRef AddAcc As Boolean, ByRef OnLineData As Boolean, ByRef DataSheet As HyDrawSystem.LinkedDocument, HyDrawSerialNumber As String, HyDrawVersion As String, HyDrawSubsystem As Boolean, IsEvalVersion As Boolean) As HyDrawSystem.ModelData
        Dim ownerForm As FComponentSelect
        ownerForm = New FComponentSelect
        Dim oCompType As String = Component.InternalProperties.Item("ComponentType").Value
        Dim shapeName As String = Component.InternalProperties.Item("SymbolName").Value
        Dim libName As String = Component.InternalProperties.Item("LibraryName").Value

        ownerForm.dataComponent = New ComponentData
        ownerForm.IsEvalVersion = IsEvalVersion

        ownerForm.compType = oCompType
        ownerForm.shapeName = shapeName
        ownerForm.libName = libName
        ownerForm.oDesignData = Component.DesignData
        ownerForm.oModelData = Component.ModelData
        ownerForm.UnitType = UnitType
        ownerForm.HyDrawLicenceSerialNo = HyDrawSerialNumber
        ownerForm.HyDrawVersionNumber = HyDrawVersion
        ' The Boolean is stored as text, which Form_Load turns back with CBool.
        ownerForm.IsSubSystem = HyDrawSubsystem
        Dim GenData As New HyDrawGenData
        ownerForm.ApplicationId = GenData.GetApplicationID(Component.Application)
        GenData.Dispose()
        GenData = Nothing

        Application.ShowModalDialog(ownerForm)

        If ownerForm.ChkIncludeAcces.Checked = True Then includeAcc = True Else includeAcc = False
        If ownerForm.RadAdd.Checked Then AddAcc = True Else AddAcc = False
        DataSheet = ownerForm.SelectModelDataSheet
        OnLineData = ownerForm.rbVESTOnlineData.Checked
        Dim locCompdata As HyDrawSystem.ModelData = ownerForm.oCompdata
        ownerForm.Dispose()
        Return locCompdata
    End Function

    ''' <summary>
    ''' Parses with the current culture; blank or invalid text gives 0, which UpdateSearchCriteria
    ''' treats as no tolerance or no value.
    ''' </summary>
    Private Function DoubleFromString(ByVal Value As String) As Double
        Dim d As Double
        Double.TryParse(Value, d)
        Return d
    End Function
    Private Function GetSearchDeviationValue(ByVal Value As String, ByVal DevPercent As Double) As Double

        Return DevPercent
    End Function


#Region "Process components"

    Private Sub butDesignProp1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim oProperty As HyDrawSystem.PropertySpec = GetNewParamaeter()
        If oProperty Is Nothing Then Return

        Dim oTempTable As DataTable = dataComponent.GetDesignProperties(oProperty.InternalName)
    End Sub
    Private Function GetNewParamaeter() As HyDrawSystem.PropertySpec
        Dim Properties() As String = Nothing
        Dim PropertiesValue() As HyDrawSystem.PropertySpec = Nothing
        Dim j As Integer
        Dim i As Integer
        For i = 0 To oDesignData.PropertyCount - 1
            Dim locID As Integer = dataComponent.GetDesignPropLinkedModelPropertyID(oDesignData.Item(i).InternalName)
            Dim locInternalname As String = dataComponent.GetPropertyInternalName(locID)
            If Not IsProipertyUsed(locInternalname) Then
                ReDim Preserve Properties(j)
                ReDim Preserve PropertiesValue(j)
                Properties(j) = dataComponent.GetPropertyDisplayname(locID, Me.UnitType)
                PropertiesValue(j) = oDesignData.Item(i)
                j = j + 1
            End If
        Next

        Dim ownerFrm As New SelectProperty
        Dim RetVal As Integer = ownerFrm.SelectPropert(Properties)
        ownerFrm = Nothing
        If RetVal < 0 Then Return Nothing
        Return PropertiesValue(RetVal)
    End Function

    Private Sub butDesignProp2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim oProperty As HyDrawSystem.PropertySpec = GetNewParamaeter()
        If oProperty Is Nothing Then Return

        Dim oTempTable As DataTable = dataComponent.GetDesignProperties(oProperty.InternalName)
    End Sub
    Private Sub butDesignProp3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim oProperty As HyDrawSystem.PropertySpec = GetNewParamaeter()
        If oProperty Is Nothing Then Return

        Dim oTempTable As DataTable = dataComponent.GetDesignProperties(oProperty.InternalName)
    End Sub
#End Region

    Private Function IsProipertyUsed(ByVal PropName As String) As Boolean
        If lblDesignPropTest.Tag = PropName Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Replace/Add only matters while accessories are included.
    ''' </summary>
    Private Sub ChkIncludeAcces_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkIncludeAcces.CheckedChanged
        If ChkIncludeAcces.Checked = True Then
            panelAccessories.Enabled = True
        Else
            panelAccessories.Enabled = False
        End If
    End Sub

#Region "OnlineData Checked Changed Event"
    ''' <summary>
    ''' Runs on both check and uncheck. Online data supports only symbol-linked, model-code
    ''' searches, so those are forced. Leaving online restores the SearchUsing choice. Either way
    ''' the source is saved to user settings, the grid columns are cleared, and the manufacturer
    ''' list and master combos are rebuilt for the new source. Switching sources also raises
    ''' rbLocalComponentData_CheckedChanged, which rebuilds the manufacturer list again.
    ''' </summary>
    Private Sub rbVESTOnlineData_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbVESTOnlineData.CheckedChanged
        If rbVESTOnlineData.Checked Then
            rbAllModels.Checked = False
            rbAllModels.Enabled = False
            rbLinkedModels.Checked = True
            rbLocalComponentData.Checked = False
            IsUserOnlineData = False
            ChkIncludeAcces.Enabled = False
            LblModelCode.Text = resManager.GetString("ModelCode")
            IsModelCodeSearch = True
        Else
            rbAllModels.Enabled = True
            If (SearchCriteriaSettings.SearchUsing = "MODELCODE") Then
                LblModelCode.Text = resManager.GetString("ModelCode")
                IsModelCodeSearch = True
            ElseIf (SearchCriteriaSettings.SearchUsing = "PARTNUMBER") Then
                LblModelCode.Text = resManager.GetString("PartNumber")
                IsModelCodeSearch = False
            End If
            ChkIncludeAcces.Enabled = True
        End If
        ButtOK.Enabled = False
        My.Settings.SearchUsingLocalLibrary = rbLocalComponentData.Checked
        My.Settings.Save()
        DGVModelProperties.Columns.Clear()
        Me.PopulateManufacturerCombo()
        UpdateMasterControls()
    End Sub
#End Region
    ''' <summary>
    ''' A change of scope makes the shown results stale, so no row can be confirmed until a new
    ''' click.
    ''' </summary>
    Private Sub rbAllModels_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbAllModels.CheckedChanged
        ButtOK.Enabled = False

    End Sub

    Private Function PopulateLinkedDoc(LinkedDocDataRow As DataRow) As HyDrawSystem.LinkedDocument
        Dim oLinkedDoc As New HyDrawSystem.LinkedDocument
        oLinkedDoc.FileName = LinkedDocDataRow(1)
        oLinkedDoc.Description = LinkedDocDataRow(2)

        Dim locDocFolderPath As String = LinkedDocDataRow(3)
        Dim locComponentFolderPath As String = LinkedDocDataRow(4)
        Dim locCustomPath As Boolean = LinkedDocDataRow(5)

        If locCustomPath = False Then
            If locDocFolderPath.StartsWith("\") = False Then
                oLinkedDoc.FolderPath = locComponentFolderPath & "\" & locDocFolderPath
            Else
                oLinkedDoc.FolderPath = locComponentFolderPath & locDocFolderPath
            End If
        Else
            If locDocFolderPath.StartsWith("/") = False Then
                oLinkedDoc.FolderPath = locComponentFolderPath & "/" & locDocFolderPath
            Else
                oLinkedDoc.FolderPath = locComponentFolderPath & locDocFolderPath
            End If
        End If

        Return oLinkedDoc
    End Function

    ''' <summary>
    ''' Accessories are offered only for the local library, so the panel and checkbox follow this
    ''' radio.
    ''' </summary>
    Private Sub rbLocalComponentData_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbLocalComponentData.CheckedChanged
        If rbLocalComponentData.Checked Then
            panelAccessories.Enabled = True
            ChkIncludeAcces.Enabled = True
            rbVESTOnlineData.Checked = False
        Else
            panelAccessories.Enabled = False
            ChkIncludeAcces.Enabled = False
        End If
        ButtOK.Enabled = False
        DGVModelProperties.Columns.Clear()
        PopulateManufacturerCombo()
    End Sub
    Private Sub FComponentSelect_ResizeBegin(sender As Object, e As System.EventArgs) Handles Me.ResizeBegin

    End Sub
    ''' <summary>
    ''' Positions the form on screen, then reapplies the saved source. When that matches what
    ''' Form_Load already set, Checked does not change and no handler runs.
    ''' </summary>
    Private Sub FComponentSelect_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        Call HyDrawCAD2022_Utility.CUtility.GetFormLocationAsPerScreen(Me)
        If My.Settings.SearchUsingLocalLibrary = True Then
            rbLocalComponentData.Checked = True
        Else
            rbVESTOnlineData.Checked = True
        End If

    End Sub

    ''' <summary>
    ''' Rebinding recreates the rows, so the datasheet icon and Tag are reapplied from oDict by each
    ''' row's ModelCode. The grid must have a ModelCode column, and rows whose code is not in oDict
    ''' keep whatever the cell holds.
    ''' </summary>
    Private Sub DGVModelProperties_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles DGVModelProperties.DataBindingComplete

        Dim i As String = VESTDataGridViewAutoFilter.DataGridViewAutoFilterColumnHeaderCell.GetFilterStatus(Me.DGVModelProperties)

        If Me.DGVModelProperties Is Nothing = False Then
            If Me.DGVModelProperties.Rows.Count > 0 Then
                Dim tempCode As String = String.Empty
                For index As Integer = 0 To Me.DGVModelProperties.Rows.Count - 1
                    tempCode = Me.DGVModelProperties.Rows(index).Cells("ModelCode").Value
                    If Me.oDict.Count > 0 Then
                        If (Me.oDict.ContainsKey(tempCode)) Then
                            If (Me.oDict(tempCode) = String.Empty) Then
                                Me.DGVModelProperties.Rows(index).Cells(0).Value = My.Resources.Catalog
                                Me.DGVModelProperties.Rows(index).Cells(0).Tag = ""
                            Else
                                Me.DGVModelProperties.Rows(index).Cells(0).Value = My.Resources.Catalog_Alternate
                                Me.DGVModelProperties.Rows(index).Cells(0).Tag = Me.oDict(tempCode)
                            End If
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Alt+Down or Alt+Up opens the current column's filter list; Handled stops the grid from also
    ''' moving the selection.
    ''' </summary>
    Private Sub DGVModelProperties_KeyDown(sender As Object, e As KeyEventArgs) Handles DGVModelProperties.KeyDown
        'Alt+Down/Alt+Up to show the dropdownlist
        If e.Alt AndAlso (e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Up) Then
            Dim headerCell = TryCast(DGVModelProperties.CurrentCell.OwningColumn.HeaderCell, DataGridViewAutoFilterColumnHeaderCell)
            If headerCell IsNot Nothing Then
                headerCell.ShowDropDownList()
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' A click on any data row (row -1 is the header) enables OK, except for online results when
    ''' the user is not validated. A click on the icon column of a row with a datasheet opens it
    ''' with the shell. For online results only http or https addresses are opened, and other text,
    ''' or any launch failure, shows a could-not-open message.
    ''' </summary>
    Private Sub DGVModelProperties_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGVModelProperties.CellMouseClick
        Dim rowClick As Integer = e.RowIndex
        If rowClick < 0 Then Return
        ButtOK.Enabled = True
        If (rbVESTOnlineData.Checked) Then
            If (Me.ValidOnlineDataUser = False) Then
                ButtOK.Enabled = False
            End If
        End If
        If e.ColumnIndex = 0 And DGVModelProperties.Rows(rowClick).Cells(0).Tag <> String.Empty Then
            Dim pdfContent As String = DGVModelProperties.Rows(rowClick).Cells(0).Tag
            Try
                If rbVESTOnlineData.Checked AndAlso Not IsWebAddress(pdfContent) Then
                    MsgBox(resManager.GetString("CouldNotOpenFile") + " " + pdfContent + ".", MsgBoxStyle.OkOnly, Text)
                    Return
                End If
                System.Diagnostics.Process.Start(pdfContent)
            Catch
                MsgBox(resManager.GetString("CouldNotOpenFile") + " " + pdfContent + ".", MsgBoxStyle.OkOnly, Text)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' True only for an absolute URI with an http or https scheme; relative text and file or other
    ''' schemes give False.
    ''' </summary>
    Private Function IsWebAddress(ByVal sLink As String) As Boolean
        Dim oUri As Uri = Nothing
        If Not Uri.TryCreate(sLink, UriKind.Absolute, oUri) Then Return False
        Return oUri.Scheme = Uri.UriSchemeHttp OrElse oUri.Scheme = Uri.UriSchemeHttps
    End Function

    Private Sub DGVModelProperties_CellMouseLeave(sender As Object, e As DataGridViewCellEventArgs) Handles DGVModelProperties.CellMouseLeave
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shows the hand cursor only over icon cells that hold a datasheet path, matching what
    ''' CellMouseClick will open.
    ''' </summary>
    Private Sub DGVModelProperties_CellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGVModelProperties.CellMouseMove
        Dim RowIndex As Integer = e.RowIndex

        If RowIndex >= 0 Then
            If e.ColumnIndex = 0 And DGVModelProperties.Rows(RowIndex).Cells(0).Tag <> String.Empty Then
                Me.Cursor = Cursors.Hand
            Else
                Me.Cursor = Cursors.Default
            End If
        Else
            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Sizes columns to their content once the grid is bound to a source.
    ''' </summary>
    Private Sub DGVModelProperties_BindingContextChanged(sender As Object, e As EventArgs) Handles DGVModelProperties.BindingContextChanged
        If Me.DGVModelProperties.DataSource Is Nothing Then
            Return
        End If
        Me.DGVModelProperties.AutoResizeColumns()
    End Sub

    Private Sub tsmSubscriptionInformation_Click(sender As System.Object, e As System.EventArgs)
        ' If User is not validated earlier then it will validate  
        If OnlineDataUserValidated = False Then
            Try
                Me.Cursor = Cursors.WaitCursor

                Dim oComponentDataServices As New HyDrawComponentDataService
                Dim UserLoginFailure As Boolean = False

                ' Call the service
                ValidOnlineDataUser = oComponentDataServices.ValidateVESTOnlineDataUser(HyDrawLicenceSerialNo, UserLoginFailure, SubscriptionStartDate, SubscriptionExpiryDate, SubscriptionExpired)
                oComponentDataServices = Nothing
                ' If user is validated with ValidOnlineDataUser made as True or any exception user is returned withOut checking tool properties.
                If Not UserLoginFailure Then
                    ' if user is validated.
                    OnlineDataUserValidated = True
                Else
                    ' if user is not validated then it returns

                    Exit Sub
                End If

            Catch ex As Exception
                MsgBox(resManager.GetString("FollowingErrorOccurredWhileAuthenticatingTheUser") + " " + ex.Message, MsgBoxStyle.OkOnly, FPtMsgCaption)
                Exit Sub
            Finally
                ' Set cursor back to default
                Me.Cursor = Cursors.Default
            End Try
        End If

        'If user is validated for Online data access, Code will show the SubscriptionDetails dialog 
        If ValidOnlineDataUser Then
            Dim ofrmSubscriptionDetails As SubscriptionDetails
            ofrmSubscriptionDetails = New SubscriptionDetails(SubscriptionStartDate, SubscriptionExpiryDate, HyDrawLicenceSerialNo, HyDrawVersionNumber)
            Application.ShowModalDialog(ofrmSubscriptionDetails)
            ofrmSubscriptionDetails = Nothing
        Else
            'Code will show message to the user about its subscription use for online data access
            If (Not Me.SubscriptionExpired) Then
                MsgBox(resManager.GetString("YouHaveNotSubscribedToThisService"), MsgBoxStyle.OkOnly, FPtMsgCaption)
            Else
                If (Me.SubscriptionExpired) Then
                    MsgBox(resManager.GetString("YourSubscrptionHasBeenExpired"), MsgBoxStyle.OkOnly, FPtMsgCaption)
                End If
            End If
        End If
    End Sub

    Private Sub ViewDataLibraryToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs)

        Try
            System.Diagnostics.Process.Start("http://www.partsdata.example/ComponentData.htm")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ContactToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs)

        Try
            System.Diagnostics.Process.Start("http://www.partsdata.example/Contact-Us.htm")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UsageTermsAndCondtionsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)

        Try
            System.Diagnostics.Process.Start("http://www.partsdata.example/Terms-and-Conditions-Disclaimer.htm")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub rbUserOnlineData_CheckedChanged(sender As Object, e As EventArgs)
        ButtOK.Enabled = True
        DGVModelProperties.Rows.Clear()
    End Sub


    Private Sub savesettings()
        'if local data search is selected to be default data search
        If rbLocalComponentData.Checked Then
            panelAccessories.Enabled = True
            ChkIncludeAcces.Enabled = True
            rbVESTOnlineData.Checked = False
        ElseIf rbVESTOnlineData.Checked Then
            rbAllModels.Checked = False
            rbAllModels.Enabled = False
            rbLinkedModels.Checked = True
            ComManufacturer.Enabled = False
            LblManufacturer.Enabled = False
        End If
    End Sub

    Private Sub ToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs)
        Dim ofrmHyDrawInformation As New HyDrawCAD_Exception.HyDrawException
        ofrmHyDrawInformation.ShowHyDrawInformation()
        ofrmHyDrawInformation = Nothing
    End Sub

    Private Sub ToolStripMenuItem2_Click(sender As System.Object, e As System.EventArgs)
        'Get online user
        Dim oComponentDataServices As New HyDrawComponentDataService
        Dim UserLogin As Boolean = False

        If (oComponentDataServices.ISUserDataAvailable(HyDrawLicenceSerialNo)) Then
            'Unit count purpose
            Dim oLicencedUsers() As String = oComponentDataServices.UserLicenseUsed(HyDrawLicenceSerialNo, UserLogin)
            Dim Msg As String = String.Empty

            For index As Integer = 0 To oLicencedUsers.Length - 1
                Msg = Msg & index + 1 & "." & oLicencedUsers(index)
                Msg &= vbNewLine
            Next

            'Showing Message before user login
            Dim oUserOnlineMsgBox As New HyDrawCAD_Exception.UserOnlineMsgBox(Msg)
            Application.ShowModalDialog(oUserOnlineMsgBox)
            oUserOnlineMsgBox = Nothing

        Else
            Dim msg As String = resManager.GetString("YouDoNotHaveAccessToThisFacilityPleaseContactToSupport@cymero.comIfYouHaveBeenProvidedToThisFacililtyAndItIsNotWorking")
            Dim LocHyDrawException As New HyDrawCAD_Exception.HyDrawException
            LocHyDrawException = Nothing
        End If
        oComponentDataServices = Nothing
    End Sub

    Private Sub tsmDataAccessSettings_Click(sender As System.Object, e As System.EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim ofrmManufacturers As New ManufacturerNames(HyDrawLicenceSerialNo, IsUserOnlineData)
            ofrmManufacturers.ShowSettingsOption()
            ofrmManufacturers.Dispose()
        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub
    ''' <summary>
    ''' Sorting reorders rows, so the datasheet icons are reapplied from oDict by ModelCode, as in
    ''' DataBindingComplete.
    ''' </summary>
    Private Sub DGVModelProperties_Sorted(sender As Object, e As EventArgs) Handles DGVModelProperties.Sorted

        If Me.DGVModelProperties Is Nothing = False Then
            If Me.DGVModelProperties.Rows.Count > 0 Then
                Dim tempCode As String = String.Empty
                For index As Integer = 0 To Me.DGVModelProperties.Rows.Count - 1
                    tempCode = Me.DGVModelProperties.Rows(index).Cells("ModelCode").Value
                    If Me.oDict.Count > 0 Then
                        If (Me.oDict.ContainsKey(tempCode)) Then
                            If (Me.oDict(tempCode) = String.Empty) Then
                                Me.DGVModelProperties.Rows(index).Cells(0).Value = My.Resources.Catalog
                                Me.DGVModelProperties.Rows(index).Cells(0).Tag = ""
                            Else
                                Me.DGVModelProperties.Rows(index).Cells(0).Value = My.Resources.Catalog_Alternate
                                Me.DGVModelProperties.Rows(index).Cells(0).Tag = Me.oDict(tempCode)
                            End If

                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets the criteria: the family returns to oModelFamily, the code is cleared, "All"
    ''' manufacturers is checked, text boxes are emptied and combos are set to "Any". It needs at
    ''' least one manufacturer entry for SetItemCheckState(0).
    ''' </summary>
    Private Sub ButtnClear_Click(sender As System.Object, e As System.EventArgs) Handles ButtnClear.Click
        ' Clear all Design Properties and Model Code properties
        TxtModelFamily.Text = Me.oModelFamily
        TxtModelCode.Text = String.Empty
        ComManufacturer.SetItemCheckState(0, CheckState.Checked)
        ComManufacturer.Text = resManager.GetString("All")
        Dim cControls As System.Windows.Forms.Control.ControlCollection = PanelFirstSearchProperty.Controls
        For index As Integer = cControls.Count - 1 To 0 Step -1
            Dim oControl As Control = cControls(index)
            If oControl.Name <> "TextParameterTest" And oControl.Name <> "LblParameterTest" Then

                If TypeOf oControl Is TextBox Then
                    oControl.Text = ""
                ElseIf TypeOf oControl Is ComboBox Then
                    oControl.Text = resManager.GetString("Any")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Refills every master-backed combo, recognised by the table name in its Tag; Boolean combos
    ''' have no Tag and are skipped. When a combo has no master rows for the new source or family,
    ''' the combo and its label are hidden. The label is found by the number taken from the combo's
    ''' name, so "txtDesignProp3Comb" leads to "lblDesignProp3".
    ''' </summary>
    Private Sub UpdateMasterControls()
        Try
            ' called when model family is changed
            For index As Integer = 0 To PanelFirstSearchProperty.Controls.Count - 1
                If TypeOf PanelFirstSearchProperty.Controls(index) Is ComboBox Then
                    Dim tempCombo As ComboBox = PanelFirstSearchProperty.Controls(index)
                    If Not (tempCombo.Tag Is Nothing) Then
                        If Not UpdateControls(tempCombo, tempCombo.Tag) Then
                            Dim PropName As String = tempCombo.Name
                            PropName = PropName.Replace("txtDesignProp", "")
                            PropName = PropName.Replace("Comb", "")
                            Dim lblcontrols() As Control = PanelFirstSearchProperty.Controls.Find("lblDesignProp" & PropName, True)
                            If lblcontrols.Length = 1 Then
                                tempCombo.Visible = False
                                lblcontrols(0).Visible = False
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills a combo from a master table: the online service by family, or the local library by
    ''' family, or by component type when the family is blank. One row gives a single, selected,
    ''' disabled value. Several rows give "Any" followed by the values, enabled. The table name is
    ''' kept in Tag for later refreshes. It returns False, leaving the combo untouched, when no
    ''' table or no rows come back.
    ''' </summary>
    Private Function UpdateControls(ByRef ComboControl As ComboBox, ByVal oTableName As String) As Boolean
        ' called when model family is changed and
        ' when Manufacturer is changed
        Dim oTable As DataTable
        If oModelFamily.Trim = "" Then ComboControl.Enabled = True

        If rbVESTOnlineData.Checked Then
            Dim oComponentDataServices As New HyDrawComponentDataService
            oTable = oComponentDataServices.GetMasterTableByModelFamily(oModelFamily, oTableName)
            oComponentDataServices = Nothing
        Else
            If oModelFamily.Trim = "" Then
                oTable = dataComponent.GetMasterTableByComponentType(compType, oTableName)
            Else
                oTable = dataComponent.GetMasterTableByModelFamily(oModelFamily, oTableName)
            End If
        End If
        If oTable IsNot Nothing Then
            If oTable.Rows.Count > 0 Then
                ComboControl.Items.Clear()
                If oTable.Rows.Count = 1 Then
                    ComboControl.Items.Add(oTable.Rows(0).Item(0).ToString)
                    ComboControl.Text = (ComboControl.Items(0))
                    ComboControl.Enabled = False
                Else
                    ComboControl.Enabled = True
                    ComboControl.Items.Add(resManager.GetString("Any"))
                    For i As Integer = 0 To oTable.Rows.Count - 1
                        Dim Value As String = oTable.Rows(i).Item(0).ToString
                        ComboControl.Items.Add(Value)
                    Next
                    ComboControl.Text = (ComboControl.Items(0))
                End If
                ComboControl.Tag = oTableName
            Else
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function
    Private Sub ComManufacturer_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComManufacturer.KeyPress
        ComManufacturer.Text = sender.windowtext
    End Sub

    ''' <summary>
    ''' The combo may be narrower than the joined list of checked names, so the full text is shown
    ''' as a tooltip.
    ''' </summary>
    Private Sub ComManufacturer_MouseHover(sender As Object, e As EventArgs) Handles ComManufacturer.MouseHover
        TooTip1.SetToolTip(ComManufacturer, ComManufacturer.Text)
        TooTip1.ShowAlways = True
    End Sub


    ''' <summary>
    ''' For the online source, a family change does not query the master tables again. Any combo
    ''' that lacks "Any" (a single-value one) gets it added, selected and enabled, so it no longer
    ''' restricts the search.
    ''' </summary>
    Private Sub InsertAnyInMasterControl()
        ' called when model family is changed
        For index As Integer = 0 To PanelFirstSearchProperty.Controls.Count - 1
            If TypeOf PanelFirstSearchProperty.Controls(index) Is ComboBox Then
                Dim tempCombo As ComboBox = PanelFirstSearchProperty.Controls(index)
                If Not (tempCombo.Tag Is Nothing) Then
                    If tempCombo.Items.Contains(resManager.GetString("Any")) = False Then
                        tempCombo.Items.Insert(0, resManager.GetString("Any"))
                        tempCombo.SelectedIndex = 0
                        tempCombo.Enabled = True
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Acts only when the family text really changed. The new family becomes the lookup key, and
    ''' then the master combos are relaxed (online) or queried again for that family (local).
    ''' </summary>
    Private Sub TxtModelFamily_LostFocus(sender As Object, e As EventArgs) Handles TxtModelFamily.LostFocus
        If TxtModelFamily.Text <> Me.oModelFamily Then
            Me.oModelFamily = TxtModelFamily.Text
            If rbVESTOnlineData.Checked Then
                InsertAnyInMasterControl()
            Else
                UpdateMasterControls()
            End If
        End If
    End Sub

End Class
