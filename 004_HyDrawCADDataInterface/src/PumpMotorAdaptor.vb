#Region "Imports"
Imports System.ServiceModel
Imports System.ServiceModel.Configuration
Imports System.Configuration
Imports System.Threading.Thread
Imports System.Text
Imports System.IO
Imports System.Globalization
Imports System.Linq
Imports HyDrawSystem
Imports VestLocalization
Imports HyDrawCAD2022_Utility

Imports Settings = HyDrawCAD_Settings
Imports ExceptionMgnt = HyDrawCAD_Exception.clsException
Imports SolvovelDataSvc

#End Region

''' <summary>
''' Dialog form that finds an adaptor for a motor and pump pair. The face-to-face length is the sum
''' of the two shaft lengths. Saved search criteria add extra property inputs to
''' PanelFirstSearchProperty. Searches run against the local ComponentData library or
''' HyDrawComponentDataService and are shown in DGVSearchResults. On OK the chosen row is written
''' into oModelData. Callers enter through getpumpmotordata, which creates and shows a separate
''' instance and then reads the results back from it.
''' </summary>
Public Class PumpMotorAdaptor
    ''' <summary>
    ''' Holds the table last bound by PopulateDataGridView, including the DataSheet column that is
    ''' hidden from the grid. OK_Button_Click reads the data sheet path from it using the grid's
    ''' selected row index. It is Nothing until a search has filled the grid.
    ''' </summary>
    Private outtable As DataTable
    Private dataHyDraw As New HyDrawGenData
    Private appID As Integer
    ''' <summary>
    ''' Keyed by property internal name. When SetDesignSearchParameter creates a textbox for a
    ''' property whose key is present here, the stored value becomes the textbox's starting text.
    ''' </summary>
    Private oDesignProp As New Dictionary(Of String, String)
    Private dataComponent As New ComponentData
    ''' <summary>
    ''' Number of design-property inputs actually created by UpdateDesignSearchCriteria.
    ''' UpdateSearchCriteria sizes its arrays from it: for example, 2 properties give a
    ''' SearchCriteria of 6 slots (name, value, upper value per property) and a SearchCondition of 2
    ''' slots.
    ''' </summary>
    Private PopulatedPropertyCount As Integer
    Private Const FPtMsgCaption As String = "partsdata.example Data Service"
    ''' <summary>
    ''' When True, an online search treats the user as valid without asking the service for
    ''' validation.
    ''' </summary>
    Private IsEvalVersion As Boolean = False
    Private SubscriptionStartDate As Date
    Private SubscriptionExpiryDate As Date
    Private HyDrawLicenceSerialNo As String
    Private SubscriptionExpired As Boolean = False
    Private ValidOnlineDataUser As Boolean = False
    ''' <summary>
    ''' Set to True only when the service answered without a connection error that the user is not
    ''' valid. Later searches then show the subscription dialog without calling the service again. A
    ''' valid answer leaves it False, so each online search re-validates.
    ''' </summary>
    Private OnlineDataUserValidated As Boolean = False
    Private oDict As Dictionary(Of String, String)
    Private IsUserOnlineData As Boolean = False
    Private comptype As String
    ''' <summary>
    ''' Passed to both search back ends: True means the model-code text box holds a model code,
    ''' False means it holds a part number. Choosing the online source always forces True.
    ''' </summary>
    Private IsModelCodeSearch As Boolean = True
    ''' <summary>
    ''' Loaded once by ReadSearchCriteria. Its SearchUsing value picks the model code or part number
    ''' mode, and its property list decides which design-property inputs are built.
    ''' </summary>
    Private SearchCriteriaSettings As Settings.SearchCriteria
    ''' <summary>
    ''' Manufacturer list deserialized from OnlineDataAccessSettings.xml. It feeds the manufacturer
    ''' combo when the online source is chosen.
    ''' </summary>
    Private mvarVESTOnlineDataSettings As ManufacturersSettings
    ''' <summary>
    ''' These four values come from getpumpmotordata. They fill the motor and pump textboxes on Load
    ''' and are written back into them by the Reset button.
    ''' </summary>
    Private Pumpmount As String
    Private FrameSize As String
    Private PumpShaftLength As Double
    Private MotorShaftLength As Double
    ''' <summary>
    ''' Imperial is only the starting value; getpumpmotordata overwrites it. It decides the {in} or
    ''' {mm} suffixes and the source unit of every conversion.
    ''' </summary>
    Private CurntUnitType As Utilities.EnumUnitType = Utilities.EnumUnitType.Imperial
    ''' <summary>
    ''' Shared across all instances and used by the constructor. SetResourceManager must therefore
    ''' run before the first PumpMotorAdaptor is created.
    ''' </summary>
    Private Shared resManager As ResManager
    Private oModelData As ModelData
    Private oOnLineData As Boolean
    ''' <summary>
    ''' Filled by GetDocInfo when OK is pressed on an online result that has a data sheet path. It
    ''' stays Nothing otherwise and is handed back through getpumpmotordata's DataSheet parameter.
    ''' </summary>
    Private SelectModelDataSheet As LinkedDocument
    Private oApplicationID As Integer = 1
    Private Application As String

    ''' <summary>
    ''' Stores the resource manager in the shared field so that every later instance can localise
    ''' its controls and messages.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        PumpMotorAdaptor.resManager = oResourceManager
    End Sub


    ''' <summary>
    ''' InitializeComponent must run first, because UpdateFromResourceFile walks Me.Controls, which
    ''' only exist after the designer code has created them.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    'Significance of Parameter
    'CurntUnitType - Indicates Metric or Imperial
    'oOnLineData - If True - ModelData came from Online Data base of FPT; else From Local Library
    'oModelData - Contains all the necessary components information which is required for comming insert.
    Public Function getpumpmotordata(ByVal componenttype As String, ByVal HyDrawLiSerialNo As String, ByRef ModelData As ModelData,
                                     ByVal UnitType As HyDrawCAD2022_Utility.Settings.EnumUnitType, ByVal oApplication As String,
                                     ByVal opumpmount As String, ByVal oFrmaeSize As String, ByVal oMotorShaftLength As Double,
                                     ByVal oPumpShaftLength As Double, ByVal IsEvalVer As Boolean,
                                     ByRef OnLineData As Boolean, ByRef DataSheet As LinkedDocument)
        ' A new form instance receives the inputs, is shown modally through the CAD application,
        ' and is then read back. The selected adaptor's values reach the caller through the object
        ' placed in oModelData, which OK_Button_Click fills. The data sheet and source flag come
        ' back through the ByRef parameters.
        Dim frmGetmvm As New PumpMotorAdaptor
        frmGetmvm.comptype = componenttype
        frmGetmvm.CurntUnitType = UnitType
        frmGetmvm.Pumpmount = opumpmount
        frmGetmvm.FrameSize = oFrmaeSize
        frmGetmvm.PumpShaftLength = oPumpShaftLength
        frmGetmvm.HyDrawLicenceSerialNo = HyDrawLiSerialNo
        frmGetmvm.MotorShaftLength = oMotorShaftLength
        frmGetmvm.oModelData = ModelData
        frmGetmvm.Application = oApplication
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        ' The application name is resolved once to an ID. Both search back ends and the property
        ' lookup in UpdateDesignSearchCriteria depend on it.
        frmGetmvm.appID = dataHyDraw.GetApplicationID(frmGetmvm.Application)
        frmGetmvm.IsEvalVersion = IsEvalVer
        ' Blocks until the dialog closes. After a Cancel, SelectModelDataSheet is still Nothing,
        ' so DataSheet comes back as Nothing.
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frmGetmvm)
        DataSheet = frmGetmvm.SelectModelDataSheet
        ' Reports which source radio was checked whether the dialog ended with OK or Cancel.
        OnLineData = frmGetmvm.rbVESTOnlineData.Checked
        frmGetmvm.Dispose()
    End Function

    ''' <summary>
    ''' Simpler search by length, frame size and pump mount only. It clears the rows, then adds any
    ''' result column the grid lacks, labelled with its display name when one exists and otherwise
    ''' with the raw column name. Each result row's cells are then copied by column name. For
    ''' example, motor 2.5 plus pump 1.5 searches with a length of 4, after conversion.
    ''' </summary>
    Private Sub PopulateSearchResult()
        Dim sFrameSize As String = TxtFrameSize.Text
        Dim sPumpMount As String = TxtPumpMount.Text
        Dim PumpShaftLength, MotorShaftLength As Double
        ' Empty or non-numeric text parses to 0. If both lengths parse to 0 the sum is 0 and the
        ' search below is skipped entirely, leaving the grid emptied.
        Double.TryParse(TxtMotorShaftLength.Text, MotorShaftLength)
        Double.TryParse(TxtPumpShaftLength.Text.Trim, PumpShaftLength)
        Dim FaceToFaceLength As Double = PumpShaftLength + MotorShaftLength

        '' Clear search results
        DGVSearchResults.Rows.Clear()
        Dim oTable As DataTable = Nothing


        If Not FaceToFaceLength = 0 Then

            ''Topic: PumpMotor Adaptor            
            Dim oComp As New ComponentData()
            ' FaceToFaceLength is a Double passed to a ByRef String parameter. VB converts it to
            ' text on the way in and converts the returned text back to Double, so the converted
            ' length lands back in FaceToFaceLength.
            GetConvertedF2FLength(oComp, FaceToFaceLength)
            Try
                ' Any exception from the lookup is dropped. oTable then stays Nothing and the grid
                ' keeps its cleared rows.
                oTable = oComp.SelectPumpMotorAdaptor(FaceToFaceLength, sFrameSize, sPumpMount, appID, CurntUnitType)

            Catch ex As Exception

            End Try
            If Not oTable Is Nothing Then
                If oTable.Rows.Count > 0 Then
                    Dim sPropDisplay As String = String.Empty
                    For Each dataColumn As DataColumn In oTable.Columns
                        ' Columns already in the grid are kept, so repeated searches only clear
                        ' rows and do not add duplicate columns.
                        If Not DGVSearchResults.Columns.Contains(dataColumn.ColumnName) Then
                            ' Replace column header with propertydisplay name 
                            Try
                                sPropDisplay = oComp.GetPropertyDisplayname(dataColumn.ColumnName)
                                If Not sPropDisplay = String.Empty Then
                                    DGVSearchResults.Columns.Add(dataColumn.ColumnName, sPropDisplay)
                                Else
                                    DGVSearchResults.Columns.Add(dataColumn.ColumnName, dataColumn.ColumnName)
                                End If
                            Catch
                                DGVSearchResults.Columns.Add(dataColumn.ColumnName, dataColumn.ColumnName)
                            End Try
                        End If
                    Next

                    For Each dataRow As DataRow In oTable.Rows
                        Dim rowIndex As Integer = DGVSearchResults.Rows.Add()
                        For Each column As DataGridViewColumn In DGVSearchResults.Columns
                            If oTable.Columns.Contains(column.Name) Then
                                ' Cells are matched by column name. Grid columns with no matching
                                ' table column stay empty, and the value is stored as its text
                                ' form.
                                DGVSearchResults.Rows(rowIndex).Cells(column.Name).Value = dataRow(column.Name).ToString()
                            End If
                        Next
                    Next
                Else
                End If
            Else
            End If

            oComp.Dispose()
            oComp = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Converts a length from the primary unit of the user's unit system to the unit that
    ''' GetFPTUnitCollection maps to the Length category. For example, if the metric primary length
    ''' unit is millimetres, 100 would be converted towards inches. The value changes only when both
    ''' a unit category and a mapped unit are found. An empty string is left untouched, but "0" is
    ''' not empty and is still converted.
    ''' </summary>
    Private Sub GetConvertedF2FLength(ByVal DataObject As Object, ByRef F2FLength As String)
        If Not F2FLength = "" Then
            Dim dataHyDraw As HyDrawGenData = New HyDrawGenData
            Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim oUnit As New HyDrawCAD2022_Utility.HyDrawUnits(doc, False)

            Dim oFPTUnit As Collection = New Collection
            GetFPTUnitCollection(oFPTUnit)
            Dim currentUnit As String
            Dim desiredUnit As String
            Dim UnitCat As String = String.Empty
            Dim FPTUnitCat As String = String.Empty
            ' Called late-bound on the passed data object. A category ID of 0 or less means the
            ' property has no unit, so the length is returned as given.
            Dim unitCatid As Integer = DataObject.GetPropertyUnitCategoryID("Length")
            If unitCatid > 0 Then
                Dim currentUnitId As Integer
                If CurntUnitType = Utilities.EnumUnitType.Imperial Then
                    currentUnit = oUnit.Categories.UnitCategory(unitCatid).PrimaryUnitImperial
                Else
                    currentUnit = oUnit.Categories.UnitCategory(unitCatid).PrimaryUnitMetric
                End If

                currentUnitId = dataHyDraw.GetUnitIDByInternalName(currentUnit)
                ' The category's internal name, for example Length, is the key used in the FPT
                ' unit collection.
                FPTUnitCat = oUnit.Categories.UnitCategory(unitCatid).InternalName

                Dim desiredUnitId As Integer
                Try
                    ' Collection.Item throws for a key that is not present. The catch turns that
                    ' into ID 0, which skips the conversion below.
                    desiredUnitId = dataHyDraw.GetUnitIDByInternalName(oFPTUnit.Item(FPTUnitCat))

                Catch
                    desiredUnitId = 0
                End Try
                If desiredUnitId > 0 Then
                    Dim Converted As String = dataHyDraw.GetConvertedValue(F2FLength, currentUnitId, desiredUnitId)
                    F2FLength = Converted
                End If
            End If

            If Not dataHyDraw Is Nothing Then
                dataHyDraw.Dispose()
                dataHyDraw = Nothing
            End If
            oUnit = Nothing

        End If
    End Sub

    '' Convert to Current Data Units
    Private Sub GetConvertedValue(ByVal DataObject As Object, ByRef Ovalue1 As String, ByRef Ovalue2 As String, ByRef Ovalue3 As String,
                                    ByVal Prop1 As String, ByVal Prop2 As String, ByVal Prop3 As String)

        ' Converts up to three values from the primary unit of the user's unit system into the
        ' unit that the local component data stores for each named property. Any value passed as
        ' empty is skipped, so callers may fill only the first slot. The three blocks are
        ' identical apart from which value and property they use.
        Dim dataHyDraw As HyDrawGenData = New HyDrawGenData
        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oUnit As New HyDrawCAD2022_Utility.HyDrawUnits(doc, False)
        If Not Ovalue1 = "" Then
            Dim currentUnit As String
            Dim desiredUnit As String
            Dim unitCatid As Integer
            Dim currentUnitId As Integer
            Dim desiredUnitId As Integer
            Dim Converted As String

            ' The local data may use a different unit system from the drawing. For example, inch
            ' input is converted into the library's unit when CurntUnitType is Imperial and the
            ' data unit type is metric.
            Dim currentCompDataUnitType As Utilities.EnumUnitType = dataHyDraw.GetCurrentDataUnitType()
            desiredUnit = DataObject.GetPropertyUnits(Prop1, currentCompDataUnitType)
            unitCatid = DataObject.GetPropertyUnitCategoryID(Prop1) '' Comparing passed prop as its already in current data units  
            If CurntUnitType = Utilities.EnumUnitType.Imperial Then
                currentUnit = oUnit.Categories.UnitCategory(unitCatid).PrimaryUnitImperial
            Else
                currentUnit = oUnit.Categories.UnitCategory(unitCatid).PrimaryUnitMetric
            End If
            currentUnitId = dataHyDraw.GetUnitIDByInternalName(currentUnit)
            desiredUnitId = dataHyDraw.GetUnitID(desiredUnit)
            Converted = dataHyDraw.GetConvertedValue(Ovalue1, currentUnitId, desiredUnitId)
            Ovalue1 = Converted

        End If

        If Not Ovalue2 = "" Then
            Dim currentUnit As String
            Dim desiredUnit As String
            Dim unitCatid As Integer
            Dim currentUnitId As Integer
            Dim desiredUnitId As Integer
            Dim Converted As String

            Dim currentCompDataUnitType As Utilities.EnumUnitType = dataHyDraw.GetCurrentDataUnitType()
            desiredUnit = DataObject.GetPropertyUnits(Prop2, currentCompDataUnitType)
            unitCatid = DataObject.GetPropertyUnitCategoryID(Prop2) '' Comparing passed prop as its already in current data units  
            If CurntUnitType = Utilities.EnumUnitType.Imperial Then
                currentUnit = oUnit.Categories.UnitCategory(unitCatid).PrimaryUnitImperial
            Else
                currentUnit = oUnit.Categories.UnitCategory(unitCatid).PrimaryUnitMetric
            End If

            currentUnitId = dataHyDraw.GetUnitIDByInternalName(currentUnit)
            desiredUnitId = dataHyDraw.GetUnitID(desiredUnit)
            Converted = dataHyDraw.GetConvertedValue(Ovalue2, currentUnitId, desiredUnitId)
            Ovalue2 = Converted
        End If
        If Not Ovalue3 = "" Then
            Dim currentUnit As String
            Dim desiredUnit As String
            Dim unitCatid As Integer
            Dim currentUnitId As Integer
            Dim desiredUnitId As Integer
            Dim Converted As String

            Dim currentCompDataUnitType As Utilities.EnumUnitType = dataHyDraw.GetCurrentDataUnitType()
            desiredUnit = DataObject.GetPropertyUnits(Prop3, currentCompDataUnitType)
            unitCatid = DataObject.GetPropertyUnitCategoryID(Prop3) '' Comparing passed prop as its already in current data units  
            If CurntUnitType = Utilities.EnumUnitType.Imperial Then
                currentUnit = oUnit.Categories.UnitCategory(unitCatid).PrimaryUnitImperial
            Else
                currentUnit = oUnit.Categories.UnitCategory(unitCatid).PrimaryUnitMetric
            End If
            currentUnitId = dataHyDraw.GetUnitIDByInternalName(currentUnit)
            desiredUnitId = dataHyDraw.GetUnitID(desiredUnit)
            Converted = dataHyDraw.GetConvertedValue(Ovalue3, currentUnitId, desiredUnitId)
            Ovalue3 = Converted
        End If
        If Not dataHyDraw Is Nothing Then
            dataHyDraw.Dispose()
            dataHyDraw = Nothing
        End If
        oUnit = Nothing
    End Sub

    ''' <summary>
    ''' The order matters here. Filling the shaft-length boxes fires their TextChanged handlers,
    ''' which compute the face-to-face length. The design inputs and SearchCriteriaSettings are then
    ''' built. Only after that is a radio checked, which fires its CheckedChanged handler and
    ''' populates the manufacturer combo.
    ''' </summary>
    Private Sub LoadPumpMountNFrameSize()
        TxtFrameSize.Text = FrameSize
        TxtPumpMount.Text = Pumpmount
        ' Double values are assigned to Text, so they appear formatted in the current culture. For
        ' example, 2.5 shows as "2,5" under a comma-decimal culture.
        TxtMotorShaftLength.Text = MotorShaftLength
        TxtPumpShaftLength.Text = PumpShaftLength

        UpdateDesignSearchCriteria()
        ' A SearchUsing value other than these two leaves the designer label text and the default
        ' of a model-code search.
        If SearchCriteriaSettings.SearchUsing = "MODELCODE" Then
            LblModelCodeorpartnumber.Text = resManager.GetString("ModelCode")
            IsModelCodeSearch = True
        ElseIf SearchCriteriaSettings.SearchUsing = "PARTNUMBER" Then
            LblModelCodeorpartnumber.Text = resManager.GetString("PartNumber")
            IsModelCodeSearch = False
        End If

        ' Restores the last source chosen. The radio handlers save this setting every time either
        ' radio changes.
        If My.Settings.IsLocalPumpMotor Then
            rbLocalComponentData.Checked = True
        Else
            rbVESTOnlineData.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Appends the unit to the face-to-face caption, for example "Minimum face to face Length
    ''' {mm}", before LoadPumpMountNFrameSize builds the rest of the form.
    ''' </summary>
    Private Sub PumpMotorAdaptor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If CurntUnitType = Utilities.EnumUnitType.Imperial Then
            Label4.Text = Label4.Text & " {in}"
        Else
            Label4.Text = Label4.Text & " {mm}"
        End If
        LoadPumpMountNFrameSize()
    End Sub

    Private Sub PumpMotorAdaptor_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Runs once the form is visible, so the position is computed from the form's final size.
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' Re-runs the simple length, frame size and mount search whenever the selection in the sending
    ''' control changes.
    ''' </summary>
    Private Sub CmbMotorFrameSize_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PopulateSearchResult()
    End Sub
    Private Sub CmbPumpMount_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PopulateSearchResult()
    End Sub

    Private Sub TxtFacetoFaceLength_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtFacetoFaceLength.TextChanged

    End Sub

    ''' <summary>
    ''' Keeps the read-only face-to-face box equal to the pump plus motor shaft lengths. Unparseable
    ''' text counts as 0: for example, "abc" and "1.5" give "1.5", while "2.5" and "1.5" give "4".
    ''' </summary>
    Private Sub TxtPumpShaftLength_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtPumpShaftLength.TextChanged
        Dim MotorShaftLength As Double = 0
        Double.TryParse(TxtMotorShaftLength.Text, MotorShaftLength)
        Dim PumpShaftLength As Double = 0
        Double.TryParse(TxtPumpShaftLength.Text.Trim, PumpShaftLength)
        Dim FaceToFaceLength As Double = PumpShaftLength + MotorShaftLength
        TxtFacetoFaceLength.Text = FaceToFaceLength
    End Sub


    ''' <summary>
    ''' Same sum as the pump handler, so editing either shaft length updates the total.
    ''' </summary>
    Private Sub TxtMotorShaftLength_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtMotorShaftLength.TextChanged
        Dim MotorShaftLength As Double = 0
        Double.TryParse(TxtMotorShaftLength.Text, MotorShaftLength)
        Dim PumpShaftLength As Double = 0
        Double.TryParse(TxtPumpShaftLength.Text.Trim, PumpShaftLength)
        Dim FaceToFaceLength As Double = PumpShaftLength + MotorShaftLength
        TxtFacetoFaceLength.Text = FaceToFaceLength

    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Without a current row nothing is written and the dialog stays open.
        If DGVSearchResults.CurrentRow Is Nothing Then
            Dim message As String = resManager.GetString("SelectAAdaptor")
            MsgBox(message, , Text)
        Else
            ' The grid's own row index reads its cells; the table row behind it, which the
            ' auto-filter headers' sorting and filtering move, is taken from the row itself below.
            Dim iSelIndex = DGVSearchResults.CurrentRow.Index
            For i As Integer = 0 To DGVSearchResults.ColumnCount - 1
                ' Only grid columns whose Name is a property of oModelData are copied. The target
                ' item is addressed by the column's Tag, which PopulateDataGridView set from the
                ' DataColumn's Namespace. A DBNull cell writes an empty string.
                If oModelData.PropertyExists(DGVSearchResults.Columns(i).Name) Then
                    If Not IsDBNull(DGVSearchResults.Rows(iSelIndex).Cells(i).Value) Then
                        With DGVSearchResults.Columns(i)
                            oModelData.Item(.Tag).Value = DGVSearchResults.Rows(iSelIndex).Cells(i).Value
                        End With
                    Else
                        With DGVSearchResults.Columns(i)
                            oModelData.Item(.Tag).Value = String.Empty
                        End With
                    End If
                End If
            Next
            ' Cleared first, so a local-library pick, or an online row without a usable path,
            ' returns no data sheet.
            SelectModelDataSheet = Nothing
            If rbVESTOnlineData.Checked Then
                If outtable.Columns.Contains("DataSheet") Then
                    Dim selectedRow As DataRow = CType(DGVSearchResults.CurrentRow.DataBoundItem, DataRowView).Row
                    ' The path comes from the DataSheet column that was kept in outtable but
                    ' removed from the grid. A null or blank path or a GetDocInfo exception
                    ' leaves SelectModelDataSheet as Nothing.
                    Dim DatasheetPath As String = selectedRow("DataSheet").ToString
                    If Not DatasheetPath.Trim = String.Empty Then
                        Try
                            GetDocInfo(DatasheetPath)
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If
            ' The result is set before Close, so the caller's modal call ends with OK. The
            ' settings are saved on the way out.
            DialogResult = DialogResult.OK
            My.Settings.Save()
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Splits the path at whichever separator, \ or /, appears last. For example,
    ''' "C:\docs/sheets/a.pdf" has the backslash at index 2 and the last slash at 14, so FileName is
    ''' "a.pdf" and FolderPath is "C:\docs/sheets". With no separator at all, FileName and
    ''' FolderPath are both the whole string.
    ''' </summary>
    Private Sub GetDocInfo(ByVal DocFilePAth As String)
        Dim pos1 As Integer = DocFilePAth.LastIndexOf("\")
        Dim pos2 As Integer = DocFilePAth.LastIndexOf("/")
        Dim lastslash As String = "\"
        If pos1 < pos2 Then
            lastslash = "/"
        End If
        Dim arr As String() = DocFilePAth.Split(lastslash)
        Dim DocfileName As String = arr(arr.Length - 1)
        SelectModelDataSheet = New LinkedDocument
        SelectModelDataSheet.FileName = DocfileName
        SelectModelDataSheet.FolderPath = DocFilePAth.Replace(lastslash & DocfileName, String.Empty)
        SelectModelDataSheet.Description = resManager.GetString("DataSheet")
    End Sub

    ''' <summary>
    ''' Closes the dialog; the designer gives this button the Cancel dialog result.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the manufacturer list for the chosen source. The local library contributes "All"
    ''' followed by the second column of every manufacturer row. The online source takes names from
    ''' the saved XML settings. In both cases item 0 ends up checked, and the text reads "All"
    ''' whenever there is more than one item.
    ''' </summary>
    Private Sub PopulateManufacturerCombo()


        ComManufacturer.Items.Clear()

        Dim ManufacturerTable As DataTable = Nothing
        If rbLocalComponentData.Checked Then
            ComManufacturer.Items.Add(resManager.GetString("All"))
            Dim oCompData As New ComponentData
            ManufacturerTable = oCompData.GetManufacturersWithComponentData
            For i As Integer = 0 To ManufacturerTable.Rows.Count - 1
                ComManufacturer.Items.Add(ManufacturerTable.Rows(i)(1))
            Next
            ComManufacturer.SetItemChecked(0, True)
            ComManufacturer.Select(0, 1)
        ElseIf rbVESTOnlineData.Checked Then
            ' When the saved file records IsChecked flags, entry 0 of the saved list is shown as
            ' "All" and only later entries flagged IsChecked are listed. Without flags every saved
            ' name is listed and "All" is inserted in front. For example, a saved list A, B gives
            ' "All", A, B.
            Dim IsSavedNodeExists As Boolean = GetOnlineManufacturer()
            For i As Integer = 0 To mvarVESTOnlineDataSettings.Manufacturers.Count - 1

                If IsSavedNodeExists Then
                    If i = 0 Then
                        ComManufacturer.Items.Add(resManager.GetString("All"))
                    ElseIf mvarVESTOnlineDataSettings.Manufacturers.ManufacturerNames(i).IsChecked Then
                        ComManufacturer.Items.Add(mvarVESTOnlineDataSettings.Manufacturers.ManufacturerNames(i).Name)
                    End If
                Else
                    ComManufacturer.Items.Add(mvarVESTOnlineDataSettings.Manufacturers.ManufacturerNames(i).Name)
                End If
            Next

            If IsSavedNodeExists Then
                If mvarVESTOnlineDataSettings.Manufacturers.ManufacturerNames(0).IsChecked = False And ComManufacturer.Items.Count > 1 And ComManufacturer.Items.Contains(resManager.GetString("All")) = False Then
                    ComManufacturer.Items.Insert(0, resManager.GetString("All"))
                End If
                ComManufacturer.SetItemChecked(0, True)
            Else
                ComManufacturer.Items.Insert(0, resManager.GetString("All"))
                ComManufacturer.SetItemChecked(0, True)
            End If

        End If

        ' With one item or fewer there is nothing to group, so that single entry, if any, becomes
        ' the text.
        If ComManufacturer.Items.Count > 1 Then
            ComManufacturer.SetItemChecked(0, True)
            ComManufacturer.Text = resManager.GetString("All")
        Else
            If ComManufacturer.Items.Count > 0 Then
                ComManufacturer.Text = ComManufacturer.Items(0)
            End If
        End If
        ' Moves the caret to the start with no text selected after Text has been set above.
        ComManufacturer.Select(0, 0)


    End Sub

    ''' <summary>
    ''' Checks for IsChecked flags first, then deserializes the manufacturer settings. A missing
    ''' file yields a new empty ManufacturersSettings. A deserialization error is dropped and leaves
    ''' the field as it was, or empty settings with a False flag when there were none. The return
    ''' value is only the flag check.
    ''' </summary>
    Private Function GetOnlineManufacturer() As Boolean
        '' Read XML File
        Dim utility As New CUtility
        Dim LocalSettingsPath As String = utility.LocalSettingsPath
        Dim OnlineAccessFilePath As String = LocalSettingsPath & "\" & "OnlineDataAccessSettings.xml"
        Dim IsSelectedNodeExist As Boolean = IsSelectedNodeExists(OnlineAccessFilePath)
        Try
            If File.Exists(OnlineAccessFilePath) Then
                Dim xmlSerial = New System.Xml.Serialization.XmlSerializer(GetType(ManufacturersSettings))
                Using reader As New StreamReader(OnlineAccessFilePath)
                    mvarVESTOnlineDataSettings = xmlSerial.Deserialize(reader)
                End Using
            Else
                mvarVESTOnlineDataSettings = New ManufacturersSettings
            End If

        Catch ex As Exception
            If mvarVESTOnlineDataSettings Is Nothing Then
                mvarVESTOnlineDataSettings = New ManufacturersSettings
                IsSelectedNodeExist = False
            End If
        End Try
        Return IsSelectedNodeExist
    End Function


    ''Check node exists in xml or not which contains  IsChecked
    Public Function IsSelectedNodeExists(pathToXMLFile As String) As Boolean

        Try
            Dim doc As New Xml.XmlDocument()
            If My.Computer.FileSystem.FileExists(pathToXMLFile) Then
                doc.Load(pathToXMLFile)
                Dim root As Xml.XmlElement = doc.DocumentElement
                If root.InnerXml.Contains("IsChecked") Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If


        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Fires on both check and uncheck, so switching source runs this handler and the online one.
    ''' Each time, grid columns are cleared, OK is disabled until a new row is selected, the
    ''' preference is saved, and the manufacturer list is rebuilt.
    ''' </summary>
    Private Sub rbLocalComponentData_CheckedChanged(sender As Object, e As EventArgs) Handles rbLocalComponentData.CheckedChanged
        DGVSearchResults.Columns.Clear()
        If rbLocalComponentData.Checked Then
            rbVESTOnlineData.Checked = False
        End If

        OK_Button.Enabled = False
        If rbLocalComponentData.Checked Then
            My.Settings.IsLocalPumpMotor = True
            My.Settings.Save()
        Else
            My.Settings.IsLocalPumpMotor = False
            My.Settings.Save()
        End If
        DGVSearchResults.Columns.Clear()
        PopulateManufacturerCombo()
    End Sub

    ''' <summary>
    ''' Online searches always use the model code, so checking this radio forces the model-code
    ''' label and flag. Unchecking it restores whichever mode SearchCriteriaSettings names.
    ''' </summary>
    Private Sub rbVESTOnlineData_CheckedChanged(sender As Object, e As EventArgs) Handles rbVESTOnlineData.CheckedChanged
        If rbVESTOnlineData.Checked Then
            rbLocalComponentData.Checked = False
            IsUserOnlineData = False
            LblModelCodeorpartnumber.Text = resManager.GetString("ModelCode")
            IsModelCodeSearch = True


        Else
            If SearchCriteriaSettings.SearchUsing = "MODELCODE" Then
                LblModelCodeorpartnumber.Text = resManager.GetString("ModelCode")
                IsModelCodeSearch = True
            ElseIf SearchCriteriaSettings.SearchUsing = "PARTNUMBER" Then
                LblModelCodeorpartnumber.Text = resManager.GetString("PartNumber")
                IsModelCodeSearch = False
            End If
        End If

        OK_Button.Enabled = False
        If rbLocalComponentData.Checked Then
            My.Settings.IsLocalPumpMotor = True
            My.Settings.Save()
        Else
            My.Settings.IsLocalPumpMotor = False
            My.Settings.Save()
        End If
        DGVSearchResults.Columns.Clear()
        PopulateManufacturerCombo()
    End Sub

    Private Sub ButtSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtSearch.Click
        ' A new dictionary is created for every search, so no state carries over from the previous
        ' one.
        oDict = New Dictionary(Of String, String)
        Try

            Me.Cursor = Cursors.WaitCursor
            '' Clear search results
            DGVSearchResults.DataSource = Nothing
            DGVSearchResults.Columns.Clear()

            ' Online searches need a valid subscription unless this is an evaluation version. The
            ' service is asked only while OnlineDataUserValidated is False. A connection error
            ' ends the search at once. An invalid user gets the SubscriptionExpired dialog, where
            ' Cancel ends the search and any other result lets it continue.
            If rbVESTOnlineData.Checked Then
                If IsEvalVersion Then
                    ValidOnlineDataUser = True
                Else
                    ' Pumps the message loop so the wait cursor is painted before the blocking
                    ' service call.
                    System.Windows.Forms.Application.DoEvents()
                    If Not OnlineDataUserValidated Then

                        Try

                            Me.Cursor = Cursors.WaitCursor

                            Dim svc As New HyDrawComponentDataService
                            Dim bIsConnectionError As Boolean = False
                            ValidOnlineDataUser = svc.ValidateVESTOnlineDataUser(HyDrawLicenceSerialNo, bIsConnectionError, SubscriptionStartDate, SubscriptionExpiryDate, SubscriptionExpired)
                            svc = Nothing

                            If Not bIsConnectionError Then
                                If Not ValidOnlineDataUser Then
                                    OnlineDataUserValidated = True
                                    Dim frmSubscriptionExpired As New SubscriptionExpired
                                    If Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frmSubscriptionExpired) = Windows.Forms.DialogResult.Cancel Then
                                        frmSubscriptionExpired = Nothing
                                        Exit Sub
                                    Else
                                        frmSubscriptionExpired = Nothing
                                    End If
                                End If
                            Else
                                Exit Sub
                            End If

                        Catch ex As Exception
                            MsgBox(resManager.GetString("FollowingErrorOccurredWhileAuthenticatingTheUser") & ex.Message, , FPtMsgCaption)
                            Exit Sub
                        Finally
                            Me.Cursor = Cursors.Default
                        End Try

                    Else
                        If Not ValidOnlineDataUser Then
                            Dim frmSubscriptionExpired As New SubscriptionExpired
                            If Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frmSubscriptionExpired) = Windows.Forms.DialogResult.Cancel Then
                                frmSubscriptionExpired = Nothing
                                Exit Sub
                            Else
                                frmSubscriptionExpired = Nothing
                            End If
                        End If
                    End If
                End If
            End If

            ' Disables the buttons while searching. DoEvents lets the disabled state show before
            ' ShowSearchResults blocks. Exceptions from the search are dropped, and Search is
            ' re-enabled afterwards.
            OK_Button.Enabled = False
            ButtSearch.Enabled = False

            System.Windows.Forms.Application.DoEvents()

            ShowSearchResults()

            System.Windows.Forms.Application.DoEvents()

        Catch ex As Exception

        End Try
        ButtSearch.Enabled = True
        Me.Cursor = Cursors.Default
    End Sub
    Private Shared Sub ReadConfigurationFile()
        Dim sPathName As String = ""
        ' OpenExeConfiguration takes the assembly path and reads "<path>.config". That section
        ' must contain system.serviceModel with at least one wsHttpBinding, whose four timeouts
        ' are copied into a new WSHttpBinding.
        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(System.Reflection.Assembly.GetExecutingAssembly().Location)
        sPathName = System.Reflection.Assembly.GetExecutingAssembly().Location & ".config"
        If Not File.Exists(sPathName) Then
            Exit Sub
        End If
        ' Get the service model section.
        Dim serviceModel As ServiceModelSectionGroup = DirectCast(config.GetSectionGroup("system.serviceModel"), ServiceModelSectionGroup)
        ' Assume a single WSHttpBinding configuration element exists
        Dim binding As WSHttpBindingElement = serviceModel.Bindings.WSHttpBinding.Bindings(0)
        ' Create a WSHttpBinding with the specified configuration.
        Dim b As New WSHttpBinding()
        b.CloseTimeout = binding.CloseTimeout
        b.OpenTimeout = binding.OpenTimeout
        b.ReceiveTimeout = binding.ReceiveTimeout
        b.SendTimeout = binding.SendTimeout
    End Sub

    ''' <summary>
    ''' Builds the manufacturer list and the property criteria, then queries the chosen source.
    ''' Afterwards it drops columns that are blank in every row, drops ModelCodeID, and binds the
    ''' rest. A zero or negative face-to-face length is rejected with a message before any query.
    ''' </summary>
    Public Sub ShowSearchResults()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()


        Dim Manufacturers() As String = Nothing
        ' "All" expands to every other item; this relies on "All" being item 0. For example, items
        ' All, A, B give i=1 and Manufacturers = {A}, then i=2 and Manufacturers = {A, B}.
        ' Otherwise the checked text is split on the combo's ";" separator, so "A;B" gives {A, B}.
        If ComManufacturer.Text = resManager.GetString("All") Then

            For i As Integer = 0 To ComManufacturer.Items.Count - 1
                If ComManufacturer.Items(i) <> resManager.GetString("All") Then
                    ReDim Preserve Manufacturers(i - 1)
                    Manufacturers(i - 1) = ComManufacturer.Items(i).ToString
                End If
            Next
        Else
            Manufacturers = ComManufacturer.Text.Split(";")
        End If

        Dim hydPropCount As Integer = 41

        'Get Searchcriteria and value
        Dim SearchCriteria() As String = Nothing
        Dim SearchCondition() As String = Nothing
        ''Update Search Criteria Values
        If Not UpdateSearchCriteria(SearchCriteria, SearchCondition) Then
            Exit Sub
        End If
        Dim ResultTable As New DataTable
        Dim sModelCode_PartNumber As String = TxtModelCodeorpartnumber.Text.Trim
        Dim PumpShaftLength, MotorShaftLength As Double
        Double.TryParse(TxtMotorShaftLength.Text, MotorShaftLength)
        Double.TryParse(TxtPumpShaftLength.Text.Trim, PumpShaftLength)
        Dim FaceToFaceLength As Double = PumpShaftLength + MotorShaftLength
        Dim sFrameSize As String = TxtFrameSize.Text
        Dim sPumpMount As String = TxtPumpMount.Text

        Dim FPTSvc As New HyDrawComponentDataService
        ' Italian culture selects Italian results from both back ends.
        Dim CulInfo As CultureInfo = resManager.GetCurrentCulture
        If rbLocalComponentData.Checked Then
            '' Clear search results
            DGVSearchResults.Rows.Clear()
            Dim oResultTable As DataTable = Nothing
            ''Topic: PumpMotor Adaptor
            If FaceToFaceLength > 0 Then
                Dim oComp As New ComponentData()
                ' Converts the length from the user's unit into the local data's Length unit. The
                ' Double goes through a ByRef String parameter, so it is copied out as text and
                ' copied back converted.
                GetConvertedValue(oComp, FaceToFaceLength, "", "", "Length", "", "")
                Try
                    '' Italian results are requested only if Language is Italian(it)
                    Dim GetItalian As Boolean = False
                    If CulInfo.TwoLetterISOLanguageName.ToLowerInvariant = "it" Then
                        GetItalian = True
                    End If
                    ' An exception here is dropped. ResultTable then remains the empty New
                    ' DataTable, so the user sees the "no result" message rather than an error.
                    ResultTable = oComp.SelectPumpMotorAdaptor(Manufacturers, sModelCode_PartNumber, FaceToFaceLength, sFrameSize, sPumpMount, SearchCriteria, SearchCondition, IsModelCodeSearch, appID, CurntUnitType, GetItalian)
                Catch ex As Exception

                End Try


            Else
                ' Both lengths empty or non-numeric give 0, which lands here.
                MsgBox(resManager.GetString("MinFaceToFaceLengthShouldBeGreaterThanZero"), , Text)
                Exit Sub
            End If

        ElseIf rbVESTOnlineData.Checked Then
            ' The value criteria are converted to the service's units in place before the length
            ' check, so "Any" entries become empty strings even if the search then stops.
            Me.Cursor = Cursors.WaitCursor
            If hydPropCount = 45 Then
                hydPropCount = 41
            End If

            GetConvertedValueFromCurrentUnitToFPTUnit(dataComponent, SearchCriteria)

            '' Clear search results
            DGVSearchResults.Rows.Clear()
            If FaceToFaceLength > 0 Then
                ''Topic: PumpMotor Adaptor


                Dim oComp As New ComponentData()
                ' The length is converted to the unit mapped for Length in GetFPTUnitCollection
                ' before being sent to the service.
                GetConvertedF2FLength(oComp, FaceToFaceLength)
                If CulInfo.TwoLetterISOLanguageName.ToLowerInvariant = "it" Then
                    ResultTable = FPTSvc.SelectPumpMotorAdaptor2022IT(Manufacturers, sModelCode_PartNumber, FaceToFaceLength, sFrameSize, sPumpMount, SearchCriteria, SearchCondition, IsModelCodeSearch, appID)
                Else
                    ResultTable = FPTSvc.SelectPumpMotorAdaptor2022(Manufacturers, sModelCode_PartNumber, FaceToFaceLength, sFrameSize, sPumpMount, SearchCriteria, SearchCondition, IsModelCodeSearch, appID)
                End If
            Else
                MsgBox(resManager.GetString("MinFaceToFaceLengthShouldBeGreaterThanZero"), , Text)
                Exit Sub

            End If

            If Not ResultTable Is Nothing Then
                ' Service results come back in the service's units and are converted to
                ' CurntUnitType before display.
                MDataInterface.ChangeTableValuesToCurrentUnitForFPT(ResultTable, CurntUnitType)
            End If
            FPTSvc = Nothing
            Me.Cursor = Cursors.Default
        End If


        ' With zero rows, RemoveBlankColumn drops every column except DataSheet, and the message
        ' below is shown. Otherwise ModelCodeID must still be in the table, because Columns.Remove
        ' throws for a missing name and the caller's Catch would swallow the search.
        If Not ResultTable Is Nothing Then
            RemoveBlankColumn(ResultTable)
            If ResultTable.Rows.Count = 0 Then
                MsgBox(resManager.GetString("SearchIsCompleteNoResultToDisplay") & Environment.NewLine & resManager.GetString("ChangeTheSearchCriteriaAndTryAgain"), , Text)
                DGVSearchResults.DataSource = Nothing
            Else
                ResultTable.Columns.Remove("ModelCodeID")
                PopulateDataGridView(ResultTable)
            End If
        End If

    End Sub

    Private Sub PopulateDataGridView(ByVal ResultTable As DataTable)

        ' Columns are cleared so the BindingSource can generate one grid column per DataTable
        ' column.
        DGVSearchResults.Columns.Clear()

        '' Assign results
        Dim dsDatasource As BindingSource = New BindingSource(ResultTable, Nothing)

        DGVSearchResults.DataSource = dsDatasource
        ' The data sheet path is hidden from the user but stays in ResultTable, which is kept as
        ' outtable for OK_Button_Click.
        If DGVSearchResults.Columns.Contains("DataSheet") Then
            DGVSearchResults.Columns.Remove("DataSheet")
        End If

        outtable = ResultTable

        ' Looked up once per bind and reused for every column header below.
        Dim UnitDetailsTable As DataTable = MDataInterface.GetUnitDetails
        Dim UnitCatTable As DataTable = MDataInterface.GetUnitCategory
        ' Replace column header with propertydisplay name 
        For Each column As DataGridViewColumn In DGVSearchResults.Columns
            ' Wraps each generated header cell in a DataGridViewAutoFilterColumnHeaderCell built
            ' from the existing cell.
            column.HeaderCell = New VESTDataGridViewAutoFilter.DataGridViewAutoFilterColumnHeaderCell(column.HeaderCell)
            column.HeaderText = GetPropertyDisplayname(column.Name, CurntUnitType, UnitDetailsTable, UnitCatTable)
            If column.HeaderText.Trim = "" Then
                ' An empty display name falls back to the raw column name.
                column.HeaderText = column.Name
            End If
            '' Append UOM in column header for Length. 
            If column.HeaderText.ToLowerInvariant.Equals("length") Or column.HeaderText.ToLowerInvariant.Equals("lunghezza") Then
                ' Only a display name that is exactly length or lunghezza matches, which means no
                ' unit suffix was appended. Such a header is rebuilt from the column Name, for
                ' example "Length {in}".
                If CurntUnitType = Utilities.EnumUnitType.Imperial Then
                    column.HeaderText = column.Name & " {in}"
                Else
                    column.HeaderText = column.Name & " {mm}"
                End If
            End If
            ' The DataColumn's Namespace becomes the key OK_Button_Click uses to address
            ' oModelData items.
            column.Tag = ResultTable.Columns.Item(column.Name).Namespace
            column.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            ' The column is auto-sized once to measure its content, then that width is frozen as
            ' the minimum so the user can widen it but not shrink it below its content.
            column.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            Dim oColwidth As Double = column.Width
            column.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            column.MinimumWidth = oColwidth
            column.Resizable = DataGridViewTriState.True
            ' Six pixels per header character: a 24-character header such as "Face to Face Length
            ' {mm}" gets at least 144 pixels.
            If column.Width < (column.HeaderText.Length * 6) Then
                column.Width = column.HeaderText.Length * 6
            End If
        Next
        DGVSearchResults.ColumnHeadersVisible = True
        DGVSearchResults.AllowUserToResizeColumns = True
        ' Clearing the selection fires SelectionChanged with no selected row, so the user must
        ' pick a row before OK applies.
        DGVSearchResults.ClearSelection()

    End Sub
    Public Function GetPropertyDisplayname(ByVal internalName As String, _
                                 ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType, _
                                 ByVal oUnitCategory As DataTable, _
                                 ByVal oUnitDetails As DataTable) As String

        ' Looks up a property's display name by internal name, then appends the unit from its unit
        ' category for the requested unit system. For example, a display name Pressure in a
        ' category whose MetricUnit is bar gives "Pressure {bar}". A name with no matching row is
        ' returned unchanged.
        Dim PropDisplayname As String

        ' Single quotes are doubled for the DataTable.Select filter, so O'Ring becomes 'O''Ring'.
        Dim drArry As DataRow() = oUnitDetails.Select("InternalName ='" & Replace(internalName, "'", "''") & "'")

        If drArry.Length = 0 Then
            Return internalName
        End If

        ' Column 2 of the matched row holds the display name and column 1 the unit category ID.
        PropDisplayname = drArry(0)(2)
        Dim unitCatID As Integer = drArry(0)(1)
        ' Category 0 means the property has no unit, so no suffix is added.
        If unitCatID = 0 Then
            '' Unit category is empty so no need of display unit
            Return PropDisplayname
        End If

        If oUnitCategory.Rows.Count > 0 Then
            Dim unitCatArray As DataRow()
            unitCatArray = oUnitCategory.Select("UnitCategoryID ='" & unitCatID & "'")

            Dim PropCurrentunit As String
            If UnitType = Utilities.EnumUnitType.Imperial Then
                ' Assumes a category row exists for the ID; the first match supplies the unit
                ' text.
                PropCurrentunit = unitCatArray(0)("ImperialUnit")
            Else
                PropCurrentunit = unitCatArray(0)("MetricUnit")
            End If
            Return PropDisplayname & " {" & PropCurrentunit & "}"
        Else
            Return PropDisplayname
        End If

    End Function

    Public Sub GetFPTUnitCollection(ByRef oFPTUnit As Collection)

        ' Collection.Add takes the item first and the key second, so Item("Pressure") returns
        ' "poundspersquareinch". VB Collection keys cannot repeat, so callers must pass a fresh
        ' Collection each time.
        oFPTUnit.Add("poundspersquareinch", "Pressure")
        oFPTUnit.Add("gallonsperminute", "Flow")
        oFPTUnit.Add("poundfeet", "Torque")
        oFPTUnit.Add("inches", "Length")
        oFPTUnit.Add("horsepowerelectric", "Power")
        oFPTUnit.Add("ampere", "Current")
        oFPTUnit.Add("cubicinchrevolution", "Displacement")
        oFPTUnit.Add("second", "Time")
        oFPTUnit.Add("gallonsImp", "Volume")
        oFPTUnit.Add("hertz", "Frequency")
        oFPTUnit.Add("degrees", "Angle")
        oFPTUnit.Add("squareinch", "Area")

    End Sub

    'Convert to Current Unit: Used for FPT DataService
    Private Sub GetConvertedValueFromCurrentUnitToFPTUnit(ByVal DataObject As Object, ByRef SearchCriteria() As String)

        ' Converts each property's search values from the user's primary unit to the unit that
        ' GetFPTUnitCollection names for that property's category. It rewrites the SearchCriteria
        ' array in place before the online request.
        Dim dataHyDraw As HyDrawGenData = New HyDrawGenData
        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oUnit As New HyDrawCAD2022_Utility.HyDrawUnits(doc, False)
        Dim Prop As String
        Dim Value1 As String
        Dim Value2 As String


        Dim oFPTUnit As Collection = New Collection
        GetFPTUnitCollection(oFPTUnit)

        '' Convert to FPT Units location service interface
        For index As Integer = 0 To SearchCriteria.Length - 1 Step 3
            ' The array holds triples of property name, value, upper value, as laid out by
            ' UpdateSearchCriteria. With no populated properties the array is empty and nothing is
            ' converted.
            Prop = SearchCriteria(index)
            ' "Any" from a combo means no filter, so it becomes an empty string the service can
            ' ignore.
            If SearchCriteria(index + 1) = resManager.GetString("Any") Then
                SearchCriteria(index + 1) = ""
            End If
            If (SearchCriteria(index + 2) = resManager.GetString("Any")) Then
                SearchCriteria(index + 2) = ""
            End If
            Value1 = SearchCriteria(index + 1)
            Value2 = SearchCriteria(index + 2)

            ' The second value is only converted when the first one is present.
            If Not Value1 = "" Then
                Dim unitCatid As Integer = DataObject.GetPropertyUnitCategoryID(Prop)

                If unitCatid > 0 Then
                    Dim currentUnit As String = String.Empty
                    Dim currentUnitId As Integer
                    Dim FPTUnitCat As String = String.Empty
                    If CurntUnitType = Utilities.EnumUnitType.Imperial Then
                        currentUnit = oUnit.Categories.UnitCategory(unitCatid).PrimaryUnitImperial
                    Else
                        currentUnit = oUnit.Categories.UnitCategory(unitCatid).PrimaryUnitMetric
                    End If

                    currentUnitId = dataHyDraw.GetUnitIDByInternalName(currentUnit)
                    FPTUnitCat = oUnit.Categories.UnitCategory(unitCatid).InternalName


                    Dim desiredUnitId As Integer
                    Try
                        ' A category missing from the collection throws inside Item, and the
                        ' resulting ID 0 leaves both values unconverted.
                        desiredUnitId = dataHyDraw.GetUnitIDByInternalName(oFPTUnit.Item(FPTUnitCat))
                    Catch
                        desiredUnitId = 0
                    End Try
                    If (desiredUnitId > 0) Then
                        Dim Converted As String = dataHyDraw.GetConvertedValue(Value1, currentUnitId, desiredUnitId)
                        Value1 = Converted
                        SearchCriteria(index + 1) = Value1
                        If Not Value2 Is Nothing Then
                            If Not Value2 = "" Then
                                Dim Converted2 As String = dataHyDraw.GetConvertedValue(Value2, currentUnitId, desiredUnitId)
                                Value2 = Converted2
                                SearchCriteria(index + 2) = Value2
                            End If
                        End If
                    End If
                End If
            End If
        Next


        oFPTUnit = Nothing

        dataHyDraw.Dispose()
        dataHyDraw = Nothing
        oUnit = Nothing

    End Sub

    Private Sub RemoveBlankColumn(ByRef propTable As DataTable)
        ' Walks backwards so that RemoveAt does not shift columns not yet visited. A column whose
        ' every value has empty text, DBNull included, is removed. DataSheet is always kept, and
        ' with zero rows every other column counts as blank.
        For i As Integer = propTable.Columns.Count - 1 To 0 Step -1
            '' Except "DataSheet" col
            If Not propTable.Columns(i).ToString.Equals("DataSheet") Then
                Dim blnAllvaluesBlank As Boolean = True
                For j As Integer = 0 To propTable.Rows.Count - 1
                    If Not propTable.Rows(j)(i).ToString = "" Then
                        blnAllvaluesBlank = False
                        Exit For
                    End If
                Next
                If blnAllvaluesBlank Then
                    propTable.Columns.RemoveAt(i)
                End If
            End If
        Next
    End Sub


    Private Sub ReadSearchCriteria()
        ' Loads the settings only once. If the file is missing, the field keeps the defaults (no
        ' property fields, model code search).
        If SearchCriteriaSettings Is Nothing Then
            SearchCriteriaSettings = New Settings.SearchCriteria()
            ReadSearchCriteriaXmlFile(SearchCriteriaSettings)
        End If

    End Sub
    ''' <summary>
    ''' The ByRef argument is the field itself, so the assignments below replace the field. A
    ''' deserialization error is dropped, leaving the empty instance created by the caller.
    ''' </summary>
    Private Sub ReadSearchCriteriaXmlFile(ByRef SearchCriteriaSettings As Settings.SearchCriteria)
        Dim utility As New CUtility
        Try
            Dim xmlSerial = New System.Xml.Serialization.XmlSerializer(GetType(Settings.SearchCriteria))
            Dim path As String = utility.SearchCriteriaSettingsFile
            If File.Exists(path) Then
                'Open the xml file into a reader
                Dim reader As System.IO.StreamReader = Nothing
                Try
                    reader = New System.IO.StreamReader(path)
                    ' deserialize the data and read it from the object
                    SearchCriteriaSettings = xmlSerial.Deserialize(reader)
                Finally
                    If reader IsNot Nothing Then reader.Close()
                End Try
            Else
                SearchCriteriaSettings = New Settings.SearchCriteria()
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub UpdateDesignSearchCriteria()
        ' Builds one search input for each property of comptype that the saved criteria include.
        ' Slots start at 2, because slots 0 and 1 are the manufacturer combo and the model code
        ' box. The slot only advances when a control was actually added. The buttons are placed
        ' afterwards.
        Dim sourcetable As DataTable = New DataTable
        ' '' Select all Similar like code; Needs to show all properties available for such type of components.
        Dim colProp As Properties = New Properties
        '' Get component type properties and master properties

        colProp = dataComponent.GetPropertiesInsertSymbol(comptype, appID, CurntUnitType, "")

        ''Load Search Criteria ;  default to all properties of the selected component type
        ReadSearchCriteria()
        If Not SearchCriteriaSettings.DisplayProperty Is Nothing Then
            If Not colProp Is Nothing Then
                If colProp.Count > 0 Then
                    Dim iposition As Integer = 2
                    For index As Integer = 0 To colProp.Count - 1
                        Dim propspec As PropertySpec = colProp.Item(index)
                        ' This is a substring test on the joined text, so any internal name that
                        ' appears inside it, such as Model or Code, is also skipped.
                        If Not "ModelCode,Manufaturer,PartNumber,FrameSize,PumpMount,Length".Contains(propspec.InternalName) Then
                            If SearchCriteriaSettings.IsContains(propspec.InternalName) Then
                                If SetDesignSearchParameter(iposition, propspec, SearchCriteriaSettings) Then
                                    iposition += 1
                                End If
                            End If
                        End If
                    Next

                    ''checking and  subtracting 2 ( one for manufacturer and other for partnumber)
                    PopulatedPropertyCount = iposition - 2
                End If
            End If
        End If
        SetSearchButtonLocation()
    End Sub

    Private Sub SetSearchButtonLocation()
        ' Counts the ComboBox and TextBox inputs and remembers the location of the last one in
        ' Controls order, which is the most recently added. Floor equals Ceiling only when the
        ' count is a multiple of 3. A full row of three or more puts the buttons 29 scaled pixels
        ' below the last input. A count of 0 puts them 41 pixels below. Any other count puts them
        ' 4 pixels above the last input's top. For example, a count of 4 gives 4/3 = 1.33, so the
        ' last-input-minus-4 branch applies.
        Dim TextboxCount As Integer = 0
        Dim prevTxtLocation As Point = Nothing
        For Each ctrl As Control In PanelFirstSearchProperty.Controls
            If TypeOf ctrl Is ComboBox Or TypeOf ctrl Is TextBox Then
                TextboxCount += 1
                prevTxtLocation = ctrl.Location
            End If
        Next
        Dim TextboxCountByThree As Double = TextboxCount / 3

        If (TextboxCount Mod 3) = 0 And TextboxCount >= 3 Then
            If Math.Floor(TextboxCountByThree) = Math.Ceiling(TextboxCountByThree) Then
                For iteration As Integer = 0 To 3
                    ButtSearch.Top = prevTxtLocation.Y + ChangeDimValueAccordingToDPI(29, Me)
                    ButtnClear.Top = prevTxtLocation.Y + ChangeDimValueAccordingToDPI(29, Me)
                Next
            End If

        Else
            If Math.Floor(TextboxCountByThree) = Math.Ceiling(TextboxCountByThree) Then
                For iteration As Integer = 0 To 3
                    ButtSearch.Top = prevTxtLocation.Y + ChangeDimValueAccordingToDPI(41, Me)
                    ButtnClear.Top = prevTxtLocation.Y + ChangeDimValueAccordingToDPI(41, Me)
                Next
            Else
                For iteration As Integer = 0 To 3
                    ButtSearch.Top = prevTxtLocation.Y - ChangeDimValueAccordingToDPI(4, Me)
                    ButtnClear.Top = prevTxtLocation.Y - ChangeDimValueAccordingToDPI(4, Me)
                Next

            End If
        End If

    End Sub

    Private Function SetDesignSearchParameter(Index As Integer, PropSpec As PropertySpec, Optional ByVal SearchCriteriaSettings As Settings.SearchCriteria = Nothing) As Boolean

        ' Adds the label and input control for one design property at grid slot Index. Datatype 4
        ' or a master-backed property gets a combo. Datatypes 1 to 3 get a textbox. Any other
        ' datatype adds just the label and still returns True.
        If PropSpec Is Nothing Then
            Return False
        End If

        Dim propIName As String = PropSpec.InternalName
        Dim propDName As String = PropSpec.Name
        Dim PropertyDatatype As Integer = PropSpec.Datatype

        ' The saved criteria entry supplies the condition, the range and whether values come from
        ' a master table.
        Dim oPropertyy As Settings.oPropertyy = SearchCriteriaSettings.GetPropertyy(propIName)
        Dim blnIsTag As Boolean = False
        Dim oTag As String = ""


        Dim PropertyManufact As Point = ComManufacturer.Location
        Dim Propertylabel As Point = LblManufacturer.Location

        If Index > 0 Then
            ' Slots run three to a row, 159 scaled pixels apart horizontally and 41 apart
            ' vertically, measured from the manufacturer controls. For example, Index 4 gives row
            ' 1 and column 1, an offset of +159, +41. Index 2 is the third slot of the first row,
            ' level with the model code box.
            Dim rowNum As Integer = Math.Floor(Index / 3)
            Dim ColumnNum As Integer = Index Mod 3
            PropertyManufact = New Point(PropertyManufact.X + ChangeDimValueAccordingToDPI(ColumnNum * 159, Me), PropertyManufact.Y + ChangeDimValueAccordingToDPI(rowNum * 41, Me))
            Propertylabel = New Point(Propertylabel.X + ChangeDimValueAccordingToDPI(ColumnNum * 159, Me), Propertylabel.Y + ChangeDimValueAccordingToDPI(rowNum * 41, Me))
        End If

        Dim txtboxsiz As Size = TxtModelCodeorpartnumber.Size


        Dim label As New Label
        label.Name = "lblDesignProp" & Index
        label.AccessibleName = "lblDesignProp" & Index
        label.Location = Propertylabel
        label.AutoSize = LblManufacturer.AutoSize
        label.Size = New Size(ChangeDimValueAccordingToDPI(175, label), ChangeDimValueAccordingToDPI(18, label))
        label.AutoEllipsis = True
        label.Visible = True

        label.Anchor = LblManufacturer.Anchor
        label.Font = LblManufacturer.Font
        label.BackColor = LblManufacturer.BackColor
        ' The label's Tag is where UpdateSearchCriteria reads the property's internal name from.
        label.Tag = propIName

        If PropertyDatatype = 4 Or oPropertyy.UseMaster Then
            Dim comboControl As New ComboBox
            comboControl.Name = "txtDesignProp" & Index & "Comb"
            comboControl.AccessibleName = "txtDesignProp" & Index & "Comb"
            comboControl.Location = PropertyManufact
            comboControl.Size = txtboxsiz
            comboControl.Anchor = ComManufacturer.Anchor
            comboControl.Visible = True
            comboControl.DropDownStyle = ComboBoxStyle.DropDownList
            comboControl.BackColor = Color.White


            label.Text = propDName

            ' On failure nothing, not even the label, is added. The caller then reuses this Index
            ' for the next property.
            If ComboControls(Index, comboControl, PropertyDatatype, oPropertyy, PropSpec) = False Then
                '' some problem adding combo values
                Return False
            End If
            PanelFirstSearchProperty.Controls.Add(comboControl)
        ElseIf (PropertyDatatype = 2 Or PropertyDatatype = 1) Or PropertyDatatype = 3 Then

            Dim txtcontrol As New TextBox
            ' The condition and the percentage range are packed as "condition@range" and split
            ' apart again in UpdateSearchCriteria.
            txtcontrol.Tag = oPropertyy.Condition & "@" & oPropertyy.Range
            txtcontrol.Name = "txtDesignProp" & Index
            txtcontrol.AccessibleName = "txtDesignProp" & Index
            txtcontrol.Location = PropertyManufact
            txtcontrol.Visible = True
            txtcontrol.Anchor = ComManufacturer.Anchor
            txtcontrol.BackColor = Color.White
            txtcontrol.Size = txtboxsiz
            If oDesignProp.ContainsKey(PropSpec.InternalName) Then
                txtcontrol.Text = oDesignProp(PropSpec.InternalName)
            End If
            label.Text = propDName
            ' An equality with a range reads, for example, "Flow  =  +/- 10%". Datatype 1 without
            ' such a range shows no condition. Other datatypes show the condition, such as ">=".
            If oPropertyy.Condition = "=" And Not oPropertyy.Range = "" Then
                label.Text &= "  " & oPropertyy.Condition & "  +/- " & oPropertyy.Range & "%"
            ElseIf Not PropertyDatatype = 1 Then
                label.Text &= "  " & oPropertyy.Condition
            End If

            PanelFirstSearchProperty.Controls.Add(txtcontrol)

        End If
        PanelFirstSearchProperty.Controls.Add(label)

        Return True

    End Function

    Private Function ComboControls(ByVal index As Integer, ByRef ComboControl As ComboBox, ByVal oPropDataType As Integer _
                                 , ByVal propobj As Settings.oPropertyy, ByVal PropSpec As PropertySpec) As Boolean
        ' A boolean property gets Any, Yes and No. A master-backed property is filled from its
        ' master table. Any other case returns True with an empty combo.
        Dim blnAddControls As Boolean = False
        If oPropDataType = 4 Then
            '' Datatype is boolean
            blnAddControls = True
        ElseIf propobj.UseMaster Then
            blnAddControls = True
        End If


        If blnAddControls Then
            If oPropDataType = 4 Then
                ComboControl.Items.Add(resManager.GetString("Any"))
                ComboControl.Items.Add(resManager.GetString("Yes"))
                ComboControl.Items.Add(resManager.GetString("No"))
                ComboControl.Text = ComboControl.Items(0)
            Else
                Return UpdateControls(ComboControl, propobj.TableName)
            End If
        End If
        Return True
    End Function

    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal CurrentForm As System.Windows.Forms.Control) As Double
        Try
            If Not CurrentForm Is Nothing Then
                Dim g As Graphics = CurrentForm.CreateGraphics()
                ' Scales a 96-DPI pixel value to the control's DPI: at 144 DPI the factor is 1.5,
                ' so 29 becomes 43.5. A Nothing control returns the value unchanged. An exception
                ' falls through and returns the Double default of 0.
                Dim screenScalingFactor As Double = g.DpiX / 96
                Dim iScaledWidth As Double = Value * screenScalingFactor
                g.Dispose()
                Return iScaledWidth
            Else
                Return Value
            End If
        Catch ex As Exception
        End Try
    End Function

    Private Function UpdateControls(ByRef ComboControl As ComboBox, ByVal oTableName As String) As Boolean

        ComboControl.Enabled = True
        ' Values come from the first column of the master table for comptype. A missing or empty
        ' table returns False so that no control is added.
        Dim oTable As DataTable = dataComponent.GetMasterTableByComponentType(comptype, oTableName)
        If Not oTable Is Nothing Then
            If oTable.Rows.Count > 0 Then
                ComboControl.Items.Clear()
                ' A single value is fixed and the combo disabled. ClearControls skips disabled
                ' combos, so that value survives a Reset.
                If oTable.Rows.Count = 1 Then
                    '' Only 1 value so fill and disable combo
                    ComboControl.Items.Add(oTable.Rows(0)(0).ToString())
                    ComboControl.Text = ComboControl.Items(0)
                    ComboControl.Enabled = False
                Else
                    ComboControl.Enabled = True
                    ComboControl.Items.Add(resManager.GetString("Any"))
                    For iRow As Integer = 0 To oTable.Rows.Count - 1
                        Dim value As String = oTable.Rows(iRow)(0).ToString()
                        ComboControl.Items.Add(value)
                    Next
                    ComboControl.Text = ComboControl.Items(0)
                End If
                ' The Tag records the master table name the values came from.
                ComboControl.Tag = oTableName
            Else
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function

    Private Sub GetConvertedValue(ByVal DataObject As Object, ByRef SearchCriteria() As String)

        ' Converts each triple's values from the user's primary unit into the unit the local data
        ' stores for that property. It uses the same triple layout and the same "Any" to empty
        ' rule as GetConvertedValueFromCurrentUnitToFPTUnit.
        Dim dataHyDraw As HyDrawGenData = New HyDrawGenData
        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oUnit As New HyDrawCAD2022_Utility.HyDrawUnits(doc, False)
        Dim Prop As String
        Dim Value1 As String
        Dim Value2 As String

        '' Convert to user current data units
        For index As Integer = 0 To SearchCriteria.Length - 1 Step 3
            Prop = SearchCriteria(index)
            If SearchCriteria(index + 1) = resManager.GetString("Any") Then
                SearchCriteria(index + 1) = ""
            End If
            If (SearchCriteria(index + 2) = resManager.GetString("Any")) Then
                SearchCriteria(index + 2) = ""
            End If
            Value1 = SearchCriteria(index + 1)
            Value2 = SearchCriteria(index + 2)

            If Not Value1 = "" Then
                Dim currentUnit As String = String.Empty
                Dim currentCompDataUnitType As Utilities.EnumUnitType = dataHyDraw.GetCurrentDataUnitType()
                Dim desiredUnit As String = DataObject.GetPropertyUnits(Prop, currentCompDataUnitType)
                Dim unitCatid As Integer = DataObject.GetPropertyUnitCategoryID(Prop)
                If unitCatid > 0 Then
                    If CurntUnitType = Utilities.EnumUnitType.Imperial Then
                        currentUnit = oUnit.Categories.UnitCategory(unitCatid).PrimaryUnitImperial
                    Else
                        currentUnit = oUnit.Categories.UnitCategory(unitCatid).PrimaryUnitMetric
                    End If

                    Dim currentUnitId As Integer = dataHyDraw.GetUnitIDByInternalName(currentUnit)
                    Dim desiredUnitId As Integer = dataHyDraw.GetUnitID(desiredUnit)
                    Dim Converted1 As String = dataHyDraw.GetConvertedValue(Value1, currentUnitId, desiredUnitId)
                    Value1 = Converted1
                    SearchCriteria(index + 1) = Value1
                    If Not Value2 Is Nothing Then
                        If Not Value2 = "" Then
                            Dim Converted2 As String = dataHyDraw.GetConvertedValue(Value2, currentUnitId, desiredUnitId)
                            Value2 = Converted2
                            SearchCriteria(index + 2) = Value2
                        End If
                    End If
                End If

            End If

        Next

        dataHyDraw.Dispose()
        dataHyDraw = Nothing
        oUnit = Nothing

    End Sub
    Private Function UpdateSearchCriteria(ByRef SearchCriteria() As String, ByRef SearchCondition() As String) As Boolean
        ' Reads every generated input into triples of property, value, upper value, plus one
        ' condition per property. A textbox with a range above 0 and a positive value becomes a
        ' band: 50 with range 10 gives 5, so the slots hold "45" and "55". A combo stores its text
        ' with condition "=". A non-numeric entry for a numeric property shows a message, focuses
        ' the box and returns False.
        ReDim SearchCriteria(PopulatedPropertyCount * 3 - 1)
        ReDim SearchCondition(PopulatedPropertyCount - 1)
        Dim iRange As Double
        Dim iValue As Double
        Dim Percentage As Double

        Dim iIndex As Integer = 0


        With PanelFirstSearchProperty.Controls

            For index As Integer = 0 To PopulatedPropertyCount - 1
                ' In VB + binds tighter than &, so index 0 looks for "txtDesignProp2", matching
                ' the slot numbers SetDesignSearchParameter started at.
                Dim text As Control() = .Find("txtDesignProp" & index + 2, True)
                Dim combControl As Control() = .Find("txtDesignProp" & index + 2 & "Comb", True)
                Dim label As Control() = .Find("lblDesignProp" & index + 2, True)
                ' Every counted slot added a label, so label(0) exists for each index up to
                ' PopulatedPropertyCount.
                SearchCriteria(iIndex) = label(0).Tag.ToString

                If text.Length = 1 Then
                    Dim range As String() = text(0).Tag.ToString.Split("@")
                    SearchCondition(index) = range(0)
                    ' A missing or unparseable range becomes 0, which leaves the typed value as a
                    ' single value.
                    iRange = DoubleFromString(range(1))
                    If (dataComponent.IsNumericProperty(SearchCriteria(iIndex))) Then

                        If Not text(0).Text.Trim = String.Empty Then
                            If Not IsNumeric(text(0).Text) Then
                                Dim propertyName As String = dataComponent.GetPropertyDisplayname(SearchCriteria(iIndex))
                                MsgBox(resManager.GetString("Invalid") & " " & propertyName & " " & resManager.GetString("ValueShouldBeNumeric"), , resManager.GetString("SelectFromLibrary"))
                                text(0).Focus()
                                Return False

                            End If
                        End If
                    End If


                    SearchCriteria(iIndex + 1) = text(0).Text
                    iValue = DoubleFromString(SearchCriteria(iIndex + 1))
                    If iRange > 0 And iValue > 0 Then
                        Percentage = Math.Round(iValue * iRange / 100, 4)
                        ' Doubles stored into the String array are converted with the current
                        ' culture.
                        SearchCriteria(iIndex + 1) = iValue - Percentage
                        SearchCriteria(iIndex + 2) = iValue + Percentage
                    End If
                ElseIf combControl.Length = 1 Then
                    ' The combo text may still be "Any"; the unit conversion routines turn it into
                    ' an empty string later.
                    SearchCriteria(iIndex + 1) = combControl(0).Text()
                    SearchCondition(index) = "="

                End If

                iIndex += 3


            Next


        End With
        Return True
    End Function

    Private Function DoubleFromString(Value As String) As Double
        ' Returns 0 when the text cannot be parsed in the current culture.
        Dim iVal As Double

        Double.TryParse(Value, iVal)
        Return iVal
    End Function
    Private Sub ButtnClear_Click(sender As Object, e As EventArgs) Handles ButtnClear.Click
        ' Empties the design inputs and the results, then restores the four values passed in. That
        ' refires the TextChanged handlers, which recompute the face-to-face length.
        ClearControls()
        DGVSearchResults.Columns.Clear()
        TxtPumpMount.Text = Pumpmount
        TxtFrameSize.Text = FrameSize
        TxtPumpShaftLength.Text = PumpShaftLength
        TxtMotorShaftLength.Text = MotorShaftLength
    End Sub

    Private Sub ClearControls()
        ' The designer controls are matched by Name and left alone. Enabled combos return to their
        ' first item, disabled single-value combos keep their value, textboxes are emptied, and
        ' generated labels are kept.
        With PanelFirstSearchProperty.Controls
            For i As Integer = (.Count - 1) To 0 Step -1
                Dim ctrl As Control = .Item(i)
                If ctrl.Name <> "LblManufacturer" And ctrl.Name <> "ComManufacturer" And ctrl.Name <> "ButtSearch" And ctrl.Name <> "ButtnClear" And ctrl.Name <> "LblModelCodeorpartnumber" And ctrl.Name <> "TxtModelCodeorpartnumber" Then
                    If ctrl.Name.EndsWith("Comb") Then
                        If ctrl.Enabled Then
                            Dim textbox As New ComboBox
                            textbox = ctrl
                            textbox.Text = textbox.Items(0)
                        End If
                    Else
                        If Not ctrl.Name.StartsWith("lbl") Then
                            ctrl.Text = String.Empty
                        End If
                    End If
                End If

            Next
        End With
        TxtModelCodeorpartnumber.Text = String.Empty
        ' "All" is item 0 after PopulateManufacturerCombo, so checking it restores the unfiltered
        ' manufacturer choice.
        ComManufacturer.SetItemCheckState(0, CheckState.Checked)
        ComManufacturer.Text = resManager.GetString("All")
    End Sub


    Private Sub DGVSearchResults_SelectionChanged(sender As Object, e As EventArgs) Handles DGVSearchResults.SelectionChanged
        ' An online user whose validation failed can never enable OK. Otherwise OK enables on
        ' exactly one selected row, and with no selection the button keeps its current state.
        If rbVESTOnlineData.Checked And Not ValidOnlineDataUser Then
            OK_Button.Enabled = False
        ElseIf DGVSearchResults.SelectedRows.Count = 1 Then
            OK_Button.Enabled = True
        End If
    End Sub

End Class
