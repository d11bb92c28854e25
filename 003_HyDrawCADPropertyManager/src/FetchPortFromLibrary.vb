Imports VestLocalization

Public Class FetchPortFromLibrary
#Region " Variables "
    ''' <summary>
    ''' Chooses how OK persists the edits: True (entity constructor) writes ModelData and DesignData
    ''' onto the drawing entity, False (property-grid constructor) reassigns the grid's
    ''' SelectedObject.
    ''' </summary>
    Private SaveDataToShape As Boolean = False
    ''' <summary>
    ''' The port passed in by the caller; OK writes its ModelData and DesignData properties in
    ''' place.
    ''' </summary>
    Private oPort As HyDrawSystem.Port
    ''' <summary>
    ''' Late-bound grid object; only its SelectedObject member is used, and only when
    ''' SaveDataToShape is False.
    ''' </summary>
    Private OpropGrid As Object
    ''' <summary>
    ''' Set only by the entity constructor; used to save symbol properties and to read and write the
    ''' per-document settings behind the "Don't show again" box.
    ''' </summary>
    Private oDocument As Autodesk.AutoCAD.ApplicationServices.Document
    Private mvrEntity As Autodesk.AutoCAD.DatabaseServices.Entity
    ''' <summary>
    ''' Picks whether the primary imperial or primary metric unit is used for label captions and
    ''' value conversion.
    ''' </summary>
    Private CurntUnitType As HyDrawSystem.Utilities.EnumUnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial
    ''' <summary>
    ''' Shared across all instances and used in both constructors, so SetResourceManager must be
    ''' called before any instance of this form is created.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager
    ''' <summary>
    ''' Gate for PortDataRefresh; both constructors set it after InitializeComponent. It also keeps
    ''' CheckedChanged events raised inside InitializeComponent, when RadPressureLine is checked,
    ''' from querying the library before oPort is assigned.
    ''' </summary>
    Private IsIntialize As Boolean = False
    ''' <summary>
    ''' Set at the end of Load so that type selections made while the form fills itself do not
    ''' trigger a second refresh through ComboPortType_SelectedIndexChanged.
    ''' </summary>
    Private IsLoad As Boolean = False
    ''' <summary>
    ''' One-based cursor over the size rows of the current type. Setting Index moves the cursor, and
    ''' the field properties read the row under it. Each PortDataRefresh rebuilds it.
    ''' </summary>
    Private oPortSizeList As CPortSizeList
#End Region

#Region " Localization "
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        ' Stores the localizer used for control captions, the title and the yes/no and error texts
        ' of every later instance.
        resManager = oResourceManager
    End Sub
#End Region

#Region " Constructors "
    Public Sub New(ByRef Port As HyDrawSystem.Port, ByVal oEntity As Autodesk.AutoCAD.DatabaseServices.Entity, ByVal UnitType As HyDrawCAD2022_Utility.Settings.EnumUnitType)
        ' This call is required by the designer.
        InitializeComponent()
        CurntUnitType = UnitType
        oPort = Port
        mvrEntity = oEntity
        SaveDataToShape = True
        ' Height 280 is passed through the DPI helper; this layout also shows the item ID box and
        ' the "Don't show again" box.
        Me.Height = HyDrawCAD2022_Utility.CUtility.ChangeDimValueAccordingToDPI(280, Me)
        lblItemID.Visible = True
        txtItemID.Visible = True
        chkShowDialog.Visible = True
        ' The document that is active when the dialog opens is kept; later saves go to this
        ' document even if another one becomes active.
        oDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        Me.Text = resManager.GetString("ConfigureExternalPort")
        ' Add any initialization after the InitializeComponent() call.
        IsIntialize = True

    End Sub

    ''' <summary>
    ''' Grid variant: edits stay on the port object and are handed back by refreshing the grid, so
    ''' the entity-only controls are hidden.
    ''' </summary>
    Public Sub New(ByRef Port As HyDrawSystem.Port, ByRef PropertyGrid As Object, ByVal UnitType As HyDrawCAD2022_Utility.Settings.EnumUnitType)
        ' This call is required by the designer.
        InitializeComponent()
        CurntUnitType = UnitType
        oPort = Port
        OpropGrid = PropertyGrid
        SaveDataToShape = False


        '----------------
        Dim gr As Graphics = Me.CreateGraphics()

        ' Compares the device DpiX with 120 and picks the taller of the two
        ' layouts, 380, when they match; otherwise 300 is used.
        If gr.DpiX = 120 Then
            Me.Height = HyDrawCAD2022_Utility.CUtility.ChangeDimValueAccordingToDPI(380, Me)
        Else
            Me.Height = HyDrawCAD2022_Utility.CUtility.ChangeDimValueAccordingToDPI(300, Me)
        End If

        ' The Graphics object from CreateGraphics holds a device context, so it is disposed as
        ' soon as the DPI has been read.
        gr.Dispose()
        gr = Nothing
        lblItemID.Visible = False
        txtItemID.Visible = False
        chkShowDialog.Visible = False
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        Me.Text = resManager.GetString("ConfigureExternalPort")

        ' Add any initialization after the InitializeComponent() call.
        IsIntialize = True
    End Sub


#End Region

#Region " Events "
    Private Sub FetchPortFromLibrary_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Fills the type list and refreshes the sizes once. At this point the pressure and flow
        ' boxes are still empty, because they are filled below.
        PopulatePortTypeList()
        Try
            ' With a type chosen but no size, the last size saved in the settings is tried, and
            ' then the first list entry. If the list is empty, Items(0) throws and the empty Catch
            ' leaves the size blank.
            If Me.ComboPortType.Text <> String.Empty Then
                If Me.ComboPortSize.Text = String.Empty Then

                    Me.ComboPortSize.Text = My.Settings.LastUsedPortSize
                    If Me.ComboPortSize.Text = String.Empty Then
                        ComboPortSize.Text = ComboPortSize.Items(0)
                    End If

                End If
            End If
        Catch ex As Exception

        End Try

        ' Existing design values are copied into the text boxes in their stored form; they are
        ' converted later, when PortDataRefresh reads the boxes.
        If oPort.DesignData.PropertyExists("DesignFlow") Then
            TxtFlow.Text = oPort.DesignData("DesignFlow").Value
        End If

        If oPort.DesignData.PropertyExists("DesignPressure") Then
            txtPressure.Text = oPort.DesignData("DesignPressure").Value
        End If

        Dim oUnit As New HyDrawCAD2022_Utility.HyDrawUnits(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, False)
        Dim PPressureUnitInternalName, PFlowUnitInternalName As String
        ' Takes the internal name of the primary pressure and flow unit for the current unit
        ' system, to caption the labels.
        If CurntUnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
            PPressureUnitInternalName = oUnit.Categories.UnitByInternalName("Pressure").PrimaryUnitImperial
            PFlowUnitInternalName = oUnit.Categories.UnitByInternalName("Flow").PrimaryUnitImperial

        Else
            PPressureUnitInternalName = oUnit.Categories.UnitByInternalName("Pressure").PrimaryUnitMetric
            PFlowUnitInternalName = oUnit.Categories.UnitByInternalName("Flow").PrimaryUnitMetric

        End If

        Dim DisplayNamePressure As String
        Dim DisplayNameFlow As String
        ' If a lookup throws, the display name stays Nothing and the caption ends with " {}",
        ' because & turns Nothing into an empty string.
        Try
            DisplayNamePressure = oUnit.Categories.UnitByInternalName("Pressure").UnitByInternalName(PPressureUnitInternalName).DisplayName
            DisplayNameFlow = oUnit.Categories.UnitByInternalName("Flow").UnitByInternalName(PFlowUnitInternalName).DisplayName
        Catch ex As Exception
        End Try
        ' Appends the unit in braces. The caption is built once per Load, so "Pressure" becomes
        ' "Pressure {X}", where X is the display name found above.
        lblPressure.Text += " {" & DisplayNamePressure & "}"
        lblFlow.Text += " {" & DisplayNameFlow & "}"
        ' A second refresh runs only when a pressure or flow value was loaded, so that the size
        ' pick takes those values into account; FromLoad keeps the port's saved size and
        ' description.
        If txtPressure.Text.Trim <> String.Empty Or TxtFlow.Text.Trim <> String.Empty Then
            PortDataRefresh(True)
        End If
        IsLoad = True
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Nothing is written without a chosen size. OK_Button has DialogResult OK, so the form
        ' closes either way.
        If ComboPortSize.Text <> String.Empty Then

            ' The description comes from the text box. All library fields below come from
            ' whichever oPortSizeList row the cursor is on, which the size combo or the last
            ' refresh set.
            If oPort.ModelData.PropertyExists("Description") Then
                oPort.ModelData("Description").Value = txtDescription.Text
            End If

            If oPort.DesignData.PropertyExists("DesignFlow") Then
                oPort.DesignData("DesignFlow").Value = TxtFlow.Text
            End If

            If oPort.DesignData.PropertyExists("DesignPressure") Then
                oPort.DesignData("DesignPressure").Value = txtPressure.Text
            End If

            ' The values stored here are the rated pressure and flow limits read from the library
            ' row, taken as the row gives them, with no unit conversion.
            If oPort.ModelData.PropertyExists("RatedPressure") Then
                oPort.ModelData("RatedPressure").Value = oPortSizeList.MaxPressurePSI
            End If

            If oPort.ModelData.PropertyExists("PressureLineMaxFlow") Then
                oPort.ModelData("PressureLineMaxFlow").Value = oPortSizeList.PressureMaxFlowGPM
            End If

            If oPort.ModelData.PropertyExists("ReturnLineMaxFlow") Then
                oPort.ModelData("ReturnLineMaxFlow").Value = oPortSizeList.ReturnMaxFlowGPM
            End If

            If oPort.ModelData.PropertyExists("CavityName") Then
                oPort.ModelData("CavityName").Value = oPortSizeList.CavityFootprintName
            End If

            ' The chosen size and type are also remembered in the user settings, so that Load and
            ' PopulatePortTypeList can preselect them next time; they persist only through
            ' My.Settings.Save below.
            If oPort.ModelData.PropertyExists("PortSize") Then
                oPort.ModelData("PortSize").Value = oPortSizeList.PortSize
                My.Settings.LastUsedPortSize = oPortSizeList.PortSize
            End If

            If oPort.ModelData.PropertyExists("PortType") Then
                oPort.ModelData("PortType").Value = oPortSizeList.PortType
                My.Settings.LastUsedPortType = oPortSizeList.PortType
            End If

            If oPort.ModelData.PropertyExists("Mounting") Then
                oPort.ModelData("Mounting").Value = oPortSizeList.Mounting
            End If

            If oPort.ModelData.PropertyExists("NominalID") Then
                oPort.ModelData("NominalID").Value = oPortSizeList.NominalID
            End If

            ' Boolean library flags are stored as the localized yes and no strings, not as True or
            ' False.
            If oPort.ModelData.PropertyExists("WithOring") Then
                If oPortSizeList.WithOring Then
                    oPort.ModelData("WithOring").Value = resManager.GetString("PromptDoptionYes")
                Else
                    oPort.ModelData("WithOring").Value = resManager.GetString("PromptDoptionNo")
                End If
            End If

            If oPort.ModelData.PropertyExists("WithThroughBoltHoles") Then
                If oPortSizeList.WithThroughBoltHoles Then
                    oPort.ModelData("WithThroughBoltHoles").Value = resManager.GetString("PromptDoptionYes")
                Else
                    oPort.ModelData("WithThroughBoltHoles").Value = resManager.GetString("PromptDoptionNo")
                End If
            End If

            ' The entity path writes both property sets to the symbol, ModelData first and then
            ' DesignData, under those section names.
            If SaveDataToShape Then
                Dim oSymbolProperty As New HyDrawCAD_InsertSymbol.SymbolProperty(oDocument)

                oSymbolProperty.SaveSymbolProperties(mvrEntity, oPort.ModelData, "ModelData")
                oSymbolProperty.SaveSymbolProperties(mvrEntity, oPort.DesignData, "DesignData")
                oSymbolProperty = Nothing

            Else
                ' Reassigning SelectedObject makes the grid show the values just written into
                ' oPort.
                OpropGrid.SelectedObject = oPort
            End If

            ' Saved only on a successful OK, so cancelling leaves the last-used type and size
            ' unchanged.
            My.Settings.Save()

        End If

    End Sub
#End Region

#Region " Functions "
    Private Sub PopulatePortTypeList()
        ' The data-interface object is disposed as soon as the type table is read; column 0 of
        ' each row becomes a combo entry.
        Dim oPortDataClass As New HyDrawCAD_DataInterface.ExternalPortData
        Dim oPortTypeDT As DataTable = oPortDataClass.GetPortType
        If oPortDataClass IsNot Nothing Then
            oPortDataClass.Dispose()
            oPortDataClass = Nothing
        End If
        If oPortTypeDT IsNot Nothing Then
            For Rows As Integer = 0 To oPortTypeDT.Rows.Count - 1 Step 1
                ComboPortType.Items.Add(oPortTypeDT.Rows(Rows)(0))
            Next
        End If
        Try
            ' The preselected type follows a fallback order: the port's own PortType first, then
            ' the last used type from the settings, then the first entry. An empty list makes
            ' Items(0) throw, and the empty Catch then leaves the type blank.
            If oPort.ModelData.PropertyExists("PortType") Then
                ComboPortType.Text = oPort.ModelData("PortType").Value
            End If

            If ComboPortType.Text = String.Empty Then
                If My.Settings.LastUsedPortType <> String.Empty Then
                    ComboPortType.Text = My.Settings.LastUsedPortType
                Else
                    ComboPortType.Text = ComboPortType.Items(0)
                End If
            End If


        Catch ex As Exception

        End Try
        ' IsLoad is still False here, so setting ComboPortType.Text above does not refresh through
        ' the event; this explicit call does it instead.
        PortDataRefresh(True)
    End Sub

    Private Sub PortDataRefresh(Optional ByVal FromLoad As Boolean = False)

        ' Until a constructor sets IsIntialize, the method returns here and the
        ' size list is not built.
        If IsIntialize = False Then
            Exit Sub
        End If
        Dim PortType As String
        Dim RadPressureLineChecked As Boolean
        Dim PortPressure, PortFlow As String
        PortType = ComboPortType.Text
        RadPressureLineChecked = RadPressureLine.Checked
        PortPressure = txtPressure.Text
        PortFlow = TxtFlow.Text
        Dim oPortDataClass As New HyDrawCAD_DataInterface.ExternalPortData

        ' Pressure is converted against the RatedPressure property's units and flow against
        ' PressureLineMaxFlow's; the third pair is empty, so it is skipped. PortPressure and
        ' PortFlow are changed in place.
        GetConvertedValue(oPortDataClass, PortPressure, PortFlow, "", "RatedPressure", "PressureLineMaxFlow", "")
        ' Asks the library for the size rows of the selected line kind, port type and converted
        ' pressure, in the current unit system; the fourth argument is always 0.
        Dim oPortSizeDataDT As DataTable = oPortDataClass.GetPortSizeData(RadPressureLineChecked, PortType, PortPressure, 0, CurntUnitType)
        If oPortDataClass IsNot Nothing Then
            oPortDataClass.Dispose()
            oPortDataClass = Nothing
        End If
        If oPortSizeList IsNot Nothing Then
            oPortSizeList = Nothing
        End If
        ' The combo is cleared before the list is rebuilt, so it never shows sizes left over from
        ' a different type.
        ComboPortSize.Items.Clear()
        ComboPortSize.Text = String.Empty
        oPortSizeList = New CPortSizeList()
        If oPortSizeDataDT IsNot Nothing Then

            ' Each row appends an item to the list and moves the cursor onto it, so the property
            ' assignments that follow fill that new item.
            For Rows As Integer = 0 To oPortSizeDataDT.Rows.Count - 1 Step 1
                oPortSizeList.AddItem()
                oPortSizeList.ID = oPortSizeDataDT.Rows(Rows)("PortSizeID")
                oPortSizeList.CavityFootprintName = ""
                oPortSizeList.Description = oPortSizeDataDT.Rows(Rows)("Description")
                oPortSizeList.MaxPressurePSI = oPortSizeDataDT.Rows(Rows)("RatedPressure")
                oPortSizeList.PortSize = oPortSizeDataDT.Rows(Rows)("PortSize")
                oPortSizeList.PortType = PortType
                oPortSizeList.PressureMaxFlowGPM = oPortSizeDataDT.Rows(Rows)("PressureLineMaxFlow")
                oPortSizeList.ReturnMaxFlowGPM = oPortSizeDataDT.Rows(Rows)("ReturnLineMaxFlow")
                oPortSizeList.CavityFootprintName = oPortSizeDataDT.Rows(Rows)("CavityName")
                oPortSizeList.Mounting = oPortSizeDataDT.Rows(Rows)("Mounting").ToString()
                oPortSizeList.NominalID = oPortSizeDataDT.Rows(Rows)("NominalID").ToString()
                oPortSizeList.WithOring = (oPortSizeDataDT.Rows(Rows)("WithOring"))
                oPortSizeList.WithThroughBoltHoles = oPortSizeDataDT.Rows(Rows)("WithThroughBoltHoles")
            Next
        End If
        ' Sorting comes before the combo is filled, so combo item i always matches list item i +
        ' 1, which ComboPortSize_SelectedIndexChanged relies on.
        oPortSizeList.SortAscOnFlow()
        For Index As Integer = 1 To oPortSizeList.Count Step 1
            oPortSizeList.Index = Index
            ComboPortSize.Items.Add(oPortSizeList.PortSize)
        Next

        'getting index from list
        If ComboPortType.Text <> String.Empty Then
            Dim oPortSizeListIndex As Integer = 1
            If PortFlow <> String.Empty Then
                ' Item returns the one-based position the list picks for this flow on the chosen
                ' line kind; an empty flow is sent as "0".
                oPortSizeListIndex = oPortSizeList.Item(RadPressureLineChecked, PortFlow)
            Else
                oPortSizeListIndex = oPortSizeList.Item(RadPressureLineChecked, "0")
            End If
            ' Moves the cursor so that the Description read below belongs to the picked size.
            oPortSizeList.Index = oPortSizeListIndex
            'PortSize
            If ComboPortSize.Items.Count > 0 Then
                ' On load, the port's saved size wins over the computed pick; otherwise the pick
                ' is shown.
                If FromLoad Then
                    If (oPort.ModelData("PortSize").Value.ToString) <> String.Empty Then
                        ComboPortSize.Text = oPort.ModelData("PortSize").Value
                    Else
                        If oPortSizeListIndex > 0 Then
                            ' Maps the one-based pick to the zero-based combo index: for example,
                            ' a pick of 3 shows Items(2). A result of zero or less falls back to
                            ' the first item.
                            ComboPortSize.Text = ComboPortSize.Items(oPortSizeListIndex - 1).ToString
                        Else
                            ComboPortSize.Text = ComboPortSize.Items(0).ToString
                        End If
                    End If
                Else
                    If oPortSizeListIndex > 0 Then
                        ComboPortSize.Text = ComboPortSize.Items(oPortSizeListIndex - 1).ToString
                    Else
                        ComboPortSize.Text = ComboPortSize.Items(0).ToString
                    End If
                End If

            End If
            'Description
            If FromLoad Then
                ' As with the size, a description already saved on the port is kept on load;
                ' otherwise the picked row's description is shown, or an empty string when no rows
                ' came back.
                If (oPort.ModelData("Description").Value.ToString) <> String.Empty Then
                    txtDescription.Text = oPort.ModelData("Description").Value
                Else
                    If oPortSizeList.Count > 0 Then
                        txtDescription.Text = oPortSizeList.Description
                    Else
                        txtDescription.Text = String.Empty
                    End If
                End If
            Else
                If oPortSizeList.Count > 0 Then
                    txtDescription.Text = oPortSizeList.Description
                Else
                    txtDescription.Text = String.Empty
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts up to three numeric strings in place. Each non-empty value is converted from the
    ''' unit the data store uses for its property to the primary unit of that property's category in
    ''' CurntUnitType; an empty value is left untouched.
    ''' </summary>
    Private Sub GetConvertedValue(ByVal DataObject As Object, ByRef Ovalue1 As String, ByRef Ovalue2 As String, ByRef Ovalue3 As String, ByVal Prop1 As String, ByVal Prop2 As String, ByVal Prop3 As String)
        Dim oGendata As New HyDrawCAD_DataInterface.HyDrawGenData
        Dim unit As New HyDrawCAD2022_Utility.HyDrawUnits(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, False)
        Dim UnitInternalName As String
        Dim UnitTo, UnitFrom, UnitCategoryID As Integer
        Dim CurrentControlDataUnitType As HyDrawSystem.Utilities.EnumUnitType
        Dim CurrentControlDataUnitTypeInternal As String
        Dim convertedValue As String
        'convert value 1
        If Ovalue1 <> "" Then
            ' The source unit depends on the data store's current unit type, while the target
            ' depends on this dialog's CurntUnitType, so the two can differ.
            CurrentControlDataUnitType = oGendata.GetCurrentDataUnitType
            CurrentControlDataUnitTypeInternal = DataObject.GetPropertyUnits(Prop1, CurrentControlDataUnitType)
            UnitCategoryID = DataObject.GetPropertyUnitCategoryID(Prop1)
            If CurntUnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
                UnitInternalName = unit.Categories.UnitCategory(UnitCategoryID).PrimaryUnitImperial
            Else
                UnitInternalName = unit.Categories.UnitCategory(UnitCategoryID).PrimaryUnitMetric
            End If
            ' The dialog's unit goes in as UnitTo and the property's stored unit goes in as
            ' UnitFrom.
            UnitTo = oGendata.GetUnitIDByInternalName(UnitInternalName)
            UnitFrom = oGendata.GetUnitID(CurrentControlDataUnitTypeInternal)
            convertedValue = oGendata.GetConvertedValue(Ovalue1, UnitTo, UnitFrom)  'specifiing UnitType ,to avoid call from Uidata from different Unitype
            Ovalue1 = convertedValue

        End If
        'convert value 2
        If Ovalue2 <> "" Then
            ' Same steps as value 1, with the property named by Prop2.
            Dim UnitTo2, UnitFrom2, UnitCategoryID2 As Integer
            Dim UnitInternalName2, CurrentControlDataUnitTypeInternal2 As String
            Dim CurrentControlDataUnitType2 As HyDrawSystem.Utilities.EnumUnitType
            CurrentControlDataUnitType2 = oGendata.GetCurrentDataUnitType
            CurrentControlDataUnitTypeInternal2 = DataObject.GetPropertyUnits(Prop2, CurrentControlDataUnitType2)
            UnitCategoryID2 = DataObject.GetPropertyUnitCategoryID(Prop2)
            If CurntUnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
                UnitInternalName2 = unit.Categories.UnitCategory(UnitCategoryID2).PrimaryUnitImperial
            Else
                UnitInternalName2 = unit.Categories.UnitCategory(UnitCategoryID2).PrimaryUnitMetric
            End If
            UnitTo2 = oGendata.GetUnitIDByInternalName(UnitInternalName2)
            UnitFrom2 = oGendata.GetUnitID(CurrentControlDataUnitTypeInternal2)
            Dim convertedValue2 As String
            convertedValue2 = oGendata.GetConvertedValue(Ovalue2, UnitTo2, UnitFrom2) 'specifiing UnitType ,to avoid call from Uidata from different Unitype
            Ovalue2 = convertedValue2
        End If

        'convert value 3
        If Ovalue3 <> "" Then
            ' Same steps again for Prop3; this form always passes an empty third value, so the
            ' block is skipped.
            Dim UnitTo3, UnitFrom3, UnitCategoryID3 As Integer
            Dim UnitInternalName3, CurrentControlDataUnitTypeInternal3 As String
            Dim CurrentControlDataUnitType3 As HyDrawSystem.Utilities.EnumUnitType
            CurrentControlDataUnitType3 = oGendata.GetCurrentDataUnitType
            CurrentControlDataUnitTypeInternal3 = DataObject.GetPropertyUnits(Prop3, CurrentControlDataUnitType3)
            UnitCategoryID3 = DataObject.GetPropertyUnitCategoryID(Prop3)
            If CurntUnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
                UnitInternalName3 = unit.Categories.UnitCategory(UnitCategoryID3).PrimaryUnitImperial
            Else
                UnitInternalName3 = unit.Categories.UnitCategory(UnitCategoryID3).PrimaryUnitMetric
            End If
            UnitTo3 = oGendata.GetUnitIDByInternalName(UnitInternalName3)
            UnitFrom3 = oGendata.GetUnitID(CurrentControlDataUnitTypeInternal3)
            Dim convertedValue3 As String
            convertedValue3 = oGendata.GetConvertedValue(Ovalue3, UnitTo3, UnitFrom3)
            Ovalue3 = convertedValue3
        End If
        ' The data object is disposed before returning; the unit helper is only released.
        If oGendata IsNot Nothing Then
            oGendata.Dispose()
            oGendata = Nothing
        End If
        unit = Nothing
    End Sub

#End Region

    ''' <summary>
    ''' Changing the line kind raises CheckedChanged on both radio buttons, so the list is rebuilt
    ''' twice per switch.
    ''' </summary>
    Private Sub RadPressureLine_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadPressureLine.CheckedChanged
        PortDataRefresh()
    End Sub

    Private Sub RadReturnLine_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadReturnLine.CheckedChanged
        PortDataRefresh()
    End Sub

    Private Sub ComboPortType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboPortType.SelectedIndexChanged
        ' Ignores changes made while the form is still loading.
        If IsLoad = False Then
            Exit Sub
        End If
        PortDataRefresh()
        If ComboPortType.Tag <> ComboPortType.Text Then
            Err.Clear()
        End If
    End Sub

    Private Sub ComboPortSize_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboPortSize.SelectedIndexChanged
        ' SelectedIndex is -1 after the combo is cleared or given text that is not in its items.
        If ComboPortSize.SelectedIndex < 0 Then Exit Sub
        ' Keeps the list cursor on the chosen size: the combo is zero-based and the list is
        ' one-based, so SelectedIndex 0 becomes Index 1.
        oPortSizeList.Index = ComboPortSize.SelectedIndex + 1
        txtDescription.Text = oPortSizeList.Description
    End Sub

    Private Sub TxtFlow_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TxtFlow.Validating
        ' Empty text refreshes with no flow value. Non-numeric text shows a message and sets
        ' e.Cancel, so focus stays in the box and the list is not rebuilt.
        If TxtFlow.Text = "" Then

        Else
            If Not IsNumeric(TxtFlow.Text) Then
                MsgBox(resManager.GetString("EnterNumericValueForFlow"), MsgBoxStyle.OkOnly, Me.Text)
                e.Cancel = True
                Exit Sub
            End If
        End If
        PortDataRefresh()
    End Sub

    Private Sub txtPressure_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPressure.Validating
        ' Same handling as flow: empty text refreshes, and non-numeric text shows a message,
        ' cancels the focus change and skips the refresh.
        If txtPressure.Text = "" Then

        Else
            If Not IsNumeric(txtPressure.Text) Then
                MsgBox(resManager.GetString("EnterNumericValueForFlow"), MsgBoxStyle.OkOnly, Me.Text)
                e.Cancel = True
                Exit Sub
            End If
        End If
        PortDataRefresh()
    End Sub

    Private Sub chkShowDialog_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowDialog.CheckedChanged
        ' Reads the settings stored for oDocument, flips the show flag and writes them back at
        ' once, so the choice sticks even if the dialog is cancelled afterwards.
        Dim oPreviousData As HyDrawCAD2022_Utility.Settings
        oPreviousData = HyDrawCAD2022_Utility.CUtility.ReadData(oDocument)

        ' A checked box means "don't show", so it stores ShowPortConfigDialouge as False.
        If chkShowDialog.Checked = True Then
            oPreviousData.ShowPortConfigDialouge = False
        Else
            oPreviousData.ShowPortConfigDialouge = True
        End If
        HyDrawCAD2022_Utility.CUtility.SaveData(oPreviousData, oDocument)
        oPreviousData = Nothing
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Closes without writing anything, because only the OK handler changes the port.
        Me.Close()
    End Sub

    Private Sub FetchPortFromLibrary_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Runs after the form is first displayed, once its real size is known, so it can be moved
        ' to fit the screen.
        HyDrawCAD2022_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' Scales a layout value by the control's horizontal DPI over 96: at 144 DPI the ratio is 1.5,
    ''' so 280 becomes 420. With no control, the value is returned unscaled.
    ''' </summary>
    Public Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal oControl As Windows.Forms.Control) As Double
        Try
            If oControl IsNot Nothing Then
                Dim gr As Graphics = oControl.CreateGraphics
                Dim DpiRatio As Double
                DpiRatio = gr.DpiX / 96
                ChangeDimValueAccordingToDPI = Value * DpiRatio
                ' The Graphics object is disposed right after DpiX is read.
                gr.Dispose()

            Else
                ChangeDimValueAccordingToDPI = Value
            End If
        Catch ex As Exception
        End Try
    End Function


    Private Sub PanelMain_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles PanelMain.Paint

    End Sub
End Class
