Option Strict Off
Imports Autodesk.AutoCAD.ApplicationServices
Imports HyDrawCAD2022_Utility
Imports VestLocalization

''' <summary>
''' One instance acts as the caller: its SelectAccessory method creates a second instance, shows it
''' as the dialog, and keeps the result for GetAddedAccessory.
''' </summary>
Public Class SelectNewAccessory
    ''' <summary>
    ''' AppID is resolved in Load from appType, so appType must be assigned before the form is
    ''' shown.
    ''' </summary>
    Private AppID As Integer
	Private appType As String
    ''' <summary>
    ''' Assigned by SelectAccessory before the dialog is shown. It is disposed by the OK click or by
    ''' FormClosed, whichever runs first.
    ''' </summary>
    Private dataComponent As ComponentData
    Private oAccessory As HyDrawSystem.Accessory
    Private oNewAccessory As HyDrawSystem.Accessory


    ''' <summary> Instance holds ResourceManager </summary>
    Private Shared resManager As ResManager


    ''' <summary>
    ''' Method is used to call from other modules
    ''' </summary>
    ''' <param name="oResourceManager"></param>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)

        resManager = oResourceManager

    End Sub
    ''' <summary>
    ''' Looks up the type id for the selected name, then reads its custom property rows for the
    ''' current document's drawing unit. Each row becomes a hidden PropertySpec with an empty value.
    ''' Column 1 of a row gives the internal name, column 2 the display name, and the remaining
    ''' fields are read by column name.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButOk.Click
        Dim compCode As String = String.Empty
        Dim Setting As HyDrawCAD2022_Utility.Settings = HyDrawCAD2022_Utility.CUtility.ReadData(CUtility.getCurrentDocument)
        Dim CompTypeId As Integer = dataComponent.GetCompTypeIDFromCompType(LSAccCompType.SelectedItem.ToString, AppID)
        Dim datatable As DataTable = dataComponent.GetCompCustProperty(CompTypeId, Setting.DrawingUnit)
        Setting = Nothing

        Dim customProp As HyDrawSystem.PropertySpec
        Dim ModelDataAccessory As New HyDrawSystem.ModelData

        If datatable.Rows.Count > 0 Then
            For i As Integer = 0 To datatable.Rows.Count - 1
                customProp = New HyDrawSystem.PropertySpec
                customProp.Displayable = False
                customProp.InitalValue = String.Empty
                customProp.ShowList = False
                customProp.InternalName = CStr(datatable.Rows(i).Item(1))
                customProp.Name = CStr(datatable.Rows(i).Item(2))
                customProp.Value = String.Empty
                customProp.SortKey = CInt(datatable.Rows(i).Item("SortKey"))
                customProp.Datatype = CInt(datatable.Rows(i).Item("PropertyDataType"))
                customProp.UnitCategory = CInt(datatable.Rows(i).Item("UnitCategory"))
                ' Properties whose data type is DotNetList are marked to show a value list.
                If customProp.Datatype = HyDrawSystem.PropertySpec.EnumDataType.DotNetList Then
                    customProp.ShowList = True
                End If
                ModelDataAccessory.AddProperty(customProp)
            Next
        End If

        oAccessory = New HyDrawSystem.Accessory
		oAccessory.ModelData = ModelDataAccessory
		oAccessory.ComponentType = Me.LSAccCompType.SelectedItem.ToString
		oAccessory.Application = appType
        ' The component code is looked up from ComponentType, so ComponentType must be set first.
        oAccessory.ComponentCode = CStr(dataComponent.GetComponentCodeFromComponentType(oAccessory.ComponentType))
        ' Disposing here and clearing the field means FormClosed finds Nothing and skips a second
        ' Dispose.
        dataComponent.Dispose()
        dataComponent = Nothing

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub SelectAccessory_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If dataComponent IsNot Nothing Then
            dataComponent.Dispose()
            dataComponent = Nothing
        End If
    End Sub


    ''' <summary>
    ''' AppID must be resolved before the list is populated, because both queries take it.
    ''' </summary>
    Private Sub SelectAccessory_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim GenData As New HyDrawGenData
        AppID = GenData.GetApplicationID(appType)
        GenData.Dispose()
        GenData = Nothing

        ' The saved setting is True when the accessory list was last used, so the checkbox is its
        ' inverse. If this flips the box to checked, CheckedChanged has already filled the list
        ' once. The explicit call below covers the unchecked case, where no event fires.
        ChkCompAsAcc.Checked = Not My.Settings.AddNewAccessory
        PopulateComponentTypes(ChkCompAsAcc.Checked)

    End Sub

    ''' <summary>
    ''' Builds a fresh dialog, gives it the data access object and application type, and shows it
    ''' modally through AutoCAD. NameID takes the count before the add; for example, with three
    ''' accessories already present it becomes "AccessoryID3". Returns True only when the dialog
    ''' closes with OK.
    ''' </summary>
    Public Function SelectAccessory(ByRef Accesories As HyDrawSystem.Accessories, ByVal ApplicationType As String) As Boolean
        Using F As New SelectNewAccessory
            F.dataComponent = New ComponentData
            F.appType = ApplicationType
            If Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(F) = Windows.Forms.DialogResult.OK Then
                F.oAccessory.NameID = "AccessoryID" & CStr(Accesories.Count)
                If F.oAccessory IsNot Nothing Then
                    Accesories.Add(F.oAccessory, False)
                End If
                oNewAccessory = F.oAccessory
                Return True
            End If
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Returns the accessory from the last successful SelectAccessory call on this instance, or
    ''' Nothing if there has been none.
    ''' </summary>
    Public Function GetAddedAccessory() As HyDrawSystem.Accessory
        Return oNewAccessory
    End Function


    Private Sub LSAccCompType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LSAccCompType.SelectedIndexChanged
        If LSAccCompType.SelectedItem Is Nothing Then
            ButOk.Enabled = False
        Else
            ButOk.Enabled = True
        End If
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

    End Sub

    Private Sub SelectNewAccessory_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        HyDrawCAD2022_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
    Private Sub ChkCompAsAcc_CheckedChanged(sender As Object, e As EventArgs) Handles ChkCompAsAcc.CheckedChanged
        PopulateComponentTypes(ChkCompAsAcc.Checked)
    End Sub
    ''' <summary>
    ''' True lists component types and False lists accessory types. Each branch saves the inverse
    ''' choice to AddNewAccessory right away, so the next opening restores the same mode.
    ''' </summary>
    Public Sub PopulateComponentTypes(IsComponent As Boolean)
        If IsComponent = True Then
            Label1.Text = resManager.GetString("ComponentType")
            LSAccCompType.Items.Clear()
            Dim dt As DataTable = dataComponent.GetComponentTypesWithSymbol(AppID, False)
            For i As Integer = 0 To dt.Rows.Count - 1
                Me.LSAccCompType.Items.Add(dt.Rows(i).Item("ComponentType"))
            Next i
            dt.Dispose()
            dt = Nothing
            My.Settings.AddNewAccessory = False
            My.Settings.Save()
        Else
            Label1.Text = resManager.GetString("AccessoryType")
            Dim dt As DataTable = dataComponent.GetComponentTypeAcce(AppID)
            Me.LSAccCompType.Items.Clear()
            If dt IsNot Nothing Then
                For i As Integer = 0 To dt.Rows.Count - 1
                    Me.LSAccCompType.Items.Add(dt.Rows(i).Item("ComponentType"))
                Next i
                dt.Dispose()
            End If
            dt = Nothing
            My.Settings.AddNewAccessory = True
            My.Settings.Save()
        End If
        ' Clearing the items drops any selection, so OK is disabled until a new entry is picked.
        Me.ButOk.Enabled = False
    End Sub
End Class
