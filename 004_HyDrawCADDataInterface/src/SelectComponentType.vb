Imports VestLocalization
Public Class SelectComponentType
    Private mvarCompData As ComponentData
    Private mvarItemSelected As String
    Private mvarAccessoryCompType As Boolean = False
    Private mvarAppID As Integer = 1


    ''' <summary> Instance holds ResourceManager </summary>
    Private Shared resManager As ResManager


    'Method is used to call from other modules
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)

        resManager = oResourceManager

    End Sub
    Public ReadOnly Property SelectedItem() As String
        Get
            Return mvarItemSelected
        End Get
    End Property

    Private Sub SelectComponentType_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If mvarCompData IsNot Nothing Then
            mvarCompData.Dispose()
            mvarCompData = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Disposes any earlier ComponentData before opening a new one, so showing the same instance
    ''' again starts on a fresh connection. In accessory mode the list is not filled here; it is
    ''' filled by the radio handlers.
    ''' </summary>
    Private Sub SelectCavity_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If mvarCompData IsNot Nothing Then
            mvarCompData.Dispose()
            mvarCompData = Nothing
        End If
        mvarCompData = New ComponentData
        If mvarAccessoryCompType = False Then
            RbtnComponent.Visible = False
            RbtnAccessory.Visible = False
            populateComponentTypes()
            ' With the radio buttons hidden, docking lets the list take the whole group box,
            ' including the strip the buttons would use.
            comblsbValues.Dock = DockStyle.Fill
        Else
            RbtnComponent.Visible = True
            RbtnAccessory.Visible = True
            ' Checking this radio raises RbtnAccessory_CheckedChanged, which fills the list with
            ' accessory types. If the radio is already checked, no change event is raised and the
            ' list is not refilled.
            RbtnAccessory.Checked = True
        End If


    End Sub

    ''' <summary>
    ''' Fills the list only in component mode; in accessory mode the radio handlers fill it instead.
    ''' Column 1 of each returned row is the type name that is shown and later returned.
    ''' </summary>
    Private Sub populateComponentTypes()
        Dim dt As DataTable

        comblsbValues.Items.Clear()

        If mvarAccessoryCompType = False Then
            dt = mvarCompData.GetComponentTypesWithSymbol(mvarAppID, False)
            If dt IsNot Nothing Then
                For i As Integer = 0 To dt.Rows.Count - 1
                    comblsbValues.Items.Add(dt.Rows(i).Item(1))
                Next i
            End If
        End If

    End Sub

    ''' <summary>
    ''' mvarItemSelected is set only on this path, so SelectedItem stays Nothing when the dialog is
    ''' cancelled. The message text comes from the shared resource manager.
    ''' </summary>
    Private Sub butOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles butOK.Click

        If comblsbValues.SelectedIndex >= 0 Then
            mvarItemSelected = comblsbValues.Text
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MsgBox(resManager.GetString("SelectAComponentType"), MsgBoxStyle.OkOnly, Me.Text)
        End If
    End Sub

    ''' <summary>
    ''' Enables OK whenever a list entry is selected. comblsbValues_TextChanged may turn it off
    ''' again when typed text no longer matches that entry.
    ''' </summary>
    Private Sub lsbItems_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comblsbValues.SelectedIndexChanged
        If comblsbValues.SelectedItem Is Nothing Then
            butOK.Enabled = False
        Else
            butOK.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' The controls must exist before UpdateFromResourceFile can relabel them, so
    ''' InitializeComponent comes first. SetResourceManager must already have been called.
    ''' </summary>
    Public Sub New(ByVal ApplicationId As Integer, ByVal CompTypeAccessories As Boolean)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        mvarAccessoryCompType = CompTypeAccessories
        mvarAppID = ApplicationId

        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

    End Sub

    ''' <summary>
    ''' The Simple-style combo accepts typing, so OK stays on only while the text matches the
    ''' selected entry, ignoring case. For example, with "Valve" selected, "valve" keeps OK enabled
    ''' and "Valv" disables it.
    ''' </summary>
    Private Sub comblsbValues_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comblsbValues.TextChanged
        If comblsbValues.SelectedItem Is Nothing Then
            butOK.Enabled = False
        Else
            If comblsbValues.Text.ToUpperInvariant <> comblsbValues.SelectedItem.ToString().ToUpperInvariant Then
                butOK.Enabled = False
            Else
                butOK.Enabled = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Switching radios raises CheckedChanged on both buttons. Only the one becoming checked
    ''' refills the list, so each switch clears and loads the list once.
    ''' </summary>
    Private Sub RbtnAccessory_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RbtnAccessory.CheckedChanged
        If RbtnAccessory.Checked Then
            Dim dt As DataTable
            comblsbValues.Items.Clear()
            dt = mvarCompData.GetComponentTypeAcce(mvarAppID)
            If dt IsNot Nothing Then
                For i As Integer = 0 To dt.Rows.Count - 1
                    comblsbValues.Items.Add(dt.Rows(i).Item(1))
                Next i
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the same component-type query as populateComponentTypes, so in accessory mode the user
    ''' can still pick ordinary component types.
    ''' </summary>
    Private Sub RbtnComponent_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RbtnComponent.CheckedChanged
        If RbtnComponent.Checked Then
            Dim dt As DataTable
            comblsbValues.Items.Clear()
            dt = mvarCompData.GetComponentTypesWithSymbol(mvarAppID, False)
            If dt IsNot Nothing Then
                For i As Integer = 0 To dt.Rows.Count - 1
                    comblsbValues.Items.Add(dt.Rows(i).Item(1))
                Next i
            End If
        End If
    End Sub

    Private Sub SelectComponentType_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        HyDrawCAD2022_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class
