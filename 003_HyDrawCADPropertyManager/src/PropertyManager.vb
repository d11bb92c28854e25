#Region "Imports Section"
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Design
Imports System.ComponentModel
Imports HyDrawCAD_InsertSymbol.SymbolProperty
Imports HyDrawCAD_Connections.ConnectionProperties
Imports HyDrawCAD_DataInterface.UserFriendly
Imports Autodesk.AutoCAD.Windows
Imports HyDrawCAD_CommonFunction.CommonUtility
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports VB = Microsoft.VisualBasic

#End Region '[END OF IMPORT SECTION]

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes sure the base UserControl cleanup still runs if disposing the
        ' designer component container throws.
        Try
            ' Managed components are released only on explicit disposal, when disposing is True.
            ' The container is Nothing when no designer component needed one, which is why it is
            ' checked first.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Control disposal also disposes child controls, so both property grids, the tab pages
            ' and the help labels are released here.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblHelp = New System.Windows.Forms.Label()
        Me.LblPropName = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabSelection = New System.Windows.Forms.TabPage()
        Me.HyDrawPropertyGrid = New HyDrawSystem.HyDrawPropertyGrid()
        Me.TabSystem = New System.Windows.Forms.TabPage()
        Me.HyDrawPropertyGridSystem = New HyDrawSystem.HyDrawPropertyGrid()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabSelection.SuspendLayout()
        Me.TabSystem.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 301)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(288, 43)
        Me.Panel1.TabIndex = 4
        '
        'GroupBox1
        '
        Me.GroupBox1.AccessibleName = "GroupBox1"
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.lblHelp)
        Me.GroupBox1.Controls.Add(Me.LblPropName)
        Me.GroupBox1.Location = New System.Drawing.Point(2, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(279, 35)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'lblHelp
        '
        Me.lblHelp.AccessibleName = "lblHelp"
        Me.lblHelp.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblHelp.Location = New System.Drawing.Point(5, 16)
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Size = New System.Drawing.Size(270, 15)
        Me.lblHelp.TabIndex = 1
        '
        'LblPropName
        '
        Me.LblPropName.AccessibleName = "LblPropName"
        Me.LblPropName.AutoSize = True
        Me.LblPropName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPropName.Location = New System.Drawing.Point(5, 10)
        Me.LblPropName.Name = "LblPropName"
        Me.LblPropName.Size = New System.Drawing.Size(0, 13)
        Me.LblPropName.TabIndex = 0
        '
        'TabControl1
        '
        Me.TabControl1.AccessibleName = "TabControl1"
        Me.TabControl1.Controls.Add(Me.TabSelection)
        Me.TabControl1.Controls.Add(Me.TabSystem)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(288, 301)
        Me.TabControl1.TabIndex = 0
        '
        'TabSelection
        '
        Me.TabSelection.AccessibleName = "TabSelection"
        Me.TabSelection.BackColor = System.Drawing.Color.Transparent
        Me.TabSelection.Controls.Add(Me.HyDrawPropertyGrid)
        Me.TabSelection.Location = New System.Drawing.Point(4, 22)
        Me.TabSelection.Margin = New System.Windows.Forms.Padding(0)
        Me.TabSelection.Name = "TabSelection"
        Me.TabSelection.Size = New System.Drawing.Size(280, 275)
        Me.TabSelection.TabIndex = 2
        Me.TabSelection.Text = "Selected Item"
        Me.TabSelection.UseVisualStyleBackColor = True
        '
        'HyDrawPropertyGrid
        '
        Me.HyDrawPropertyGrid.AccessibleName = "HyDrawPropertyGrid"
        Me.HyDrawPropertyGrid.AcessoryGridVisible = True
        Me.HyDrawPropertyGrid.AutoScroll = True
        Me.HyDrawPropertyGrid.BackColor = System.Drawing.SystemColors.Control
        Me.HyDrawPropertyGrid.CompleteCartrigeInfoVisible = False
        Me.HyDrawPropertyGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HyDrawPropertyGrid.EnvelopeGridVisible = True
        Me.HyDrawPropertyGrid.IncludeinPartListVisible = True
        Me.HyDrawPropertyGrid.Location = New System.Drawing.Point(0, 0)
        Me.HyDrawPropertyGrid.ModelFetchButtonVisible = True
        Me.HyDrawPropertyGrid.ModelSaveButtonEnabled = False
        Me.HyDrawPropertyGrid.ModelSaveButtonVisible = True
        Me.HyDrawPropertyGrid.Name = "HyDrawPropertyGrid"
        Me.HyDrawPropertyGrid.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HyDrawPropertyGrid.SelectedObject = Nothing
        Me.HyDrawPropertyGrid.SelectedObjects = Nothing
        Me.HyDrawPropertyGrid.Size = New System.Drawing.Size(280, 275)
        Me.HyDrawPropertyGrid.SymbolLibraryPathString = ""
        Me.HyDrawPropertyGrid.TabIndex = 0
        '
        'TabSystem
        '
        Me.TabSystem.AccessibleName = "TabSystem"
        Me.TabSystem.BackColor = System.Drawing.Color.Transparent
        Me.TabSystem.Controls.Add(Me.HyDrawPropertyGridSystem)
        Me.TabSystem.Location = New System.Drawing.Point(4, 22)
        Me.TabSystem.Name = "TabSystem"
        Me.TabSystem.Padding = New System.Windows.Forms.Padding(3)
        Me.TabSystem.Size = New System.Drawing.Size(280, 275)
        Me.TabSystem.TabIndex = 1
        Me.TabSystem.Text = "System"
        Me.TabSystem.UseVisualStyleBackColor = True
        '
        'HyDrawPropertyGridSystem
        '
        Me.HyDrawPropertyGridSystem.AccessibleName = "HyDrawPropertyGridSystem"
        Me.HyDrawPropertyGridSystem.AcessoryGridVisible = False
        Me.HyDrawPropertyGridSystem.AutoScroll = True
        Me.HyDrawPropertyGridSystem.BackColor = System.Drawing.SystemColors.Control
        Me.HyDrawPropertyGridSystem.CompleteCartrigeInfoVisible = False
        Me.HyDrawPropertyGridSystem.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HyDrawPropertyGridSystem.EnvelopeGridVisible = True
        Me.HyDrawPropertyGridSystem.IncludeinPartListVisible = True
        Me.HyDrawPropertyGridSystem.Location = New System.Drawing.Point(3, 3)
        Me.HyDrawPropertyGridSystem.MinimumSize = New System.Drawing.Size(150, 0)
        Me.HyDrawPropertyGridSystem.ModelFetchButtonVisible = False
        Me.HyDrawPropertyGridSystem.ModelSaveButtonEnabled = False
        Me.HyDrawPropertyGridSystem.ModelSaveButtonVisible = False
        Me.HyDrawPropertyGridSystem.Name = "HyDrawPropertyGridSystem"
        Me.HyDrawPropertyGridSystem.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HyDrawPropertyGridSystem.SelectedObject = Nothing
        Me.HyDrawPropertyGridSystem.SelectedObjects = Nothing
        Me.HyDrawPropertyGridSystem.Size = New System.Drawing.Size(274, 269)
        Me.HyDrawPropertyGridSystem.SymbolLibraryPathString = ""
        Me.HyDrawPropertyGridSystem.TabIndex = 0
        '
        'PropertyManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "PropertyManager"
        Me.Size = New System.Drawing.Size(288, 344)
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabSelection.ResumeLayout(False)
        Me.TabSystem.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Docked at the bottom with a height of 43 pixels, this panel holds the group box with the
    ''' bold property-name label and the help label. The tab control fills the remaining 301 pixels.
    ''' </summary>
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblHelp As System.Windows.Forms.Label
    Friend WithEvents LblPropName As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabSelection As System.Windows.Forms.TabPage
    ''' <summary>
    ''' This is the Selected Item grid. InitializeComponent shows its accessory grid and its model
    ''' fetch and save buttons, with saving disabled at start.
    ''' </summary>
    Friend WithEvents HyDrawPropertyGrid As HyDrawSystem.HyDrawPropertyGrid
    Friend WithEvents TabSystem As System.Windows.Forms.TabPage
    ''' <summary>
    ''' This is the System tab grid, of the same type as the Selected Item grid. Its accessory grid
    ''' and model buttons start hidden, and its minimum width is 150.
    ''' </summary>
    Friend WithEvents HyDrawPropertyGridSystem As HyDrawSystem.HyDrawPropertyGrid

#Region "Variable Declaration"
    Private oWindows As Autodesk.AutoCAD.Windows.Window
    Private oSymbolProperty As HyDrawCAD_InsertSymbol.SymbolProperty
    Private oConnectionProperty As HyDrawCAD_Connections.ConnectionProperties
    Private acSelFtr As SelectionFilter
    Private HyDrawLicenceSerialNo As String
    Private oInitialAccessories As VB.Collection
    Private oAccessoriesItem As VB.Collection
    Private HyDrawVersionNo As String
    Private oTransactionManager As Autodesk.AutoCAD.DatabaseServices.TransactionManager
    Private oDocsManager As DocumentCollection
    ''' <summary>
    ''' Each command name in this list, including the last, is followed by a pipe.
    ''' </summary>
    Const CommandstoHandle As String = "ERASE|COPY|PASTECLIP|EATTEDIT|GRIP_STRETCH|OFFSET|MIRROR|"
    ''' <summary>
    ''' COPY, PASTECLIP, EATTEDIT and OFFSET appear in both command lists.
    ''' </summary>
    Const CommandsForPopulating As String = "COPY|PASTECLIP|EATTEDIT|OFFSET|ASSIGNITEMID|PURGEPROPS|PURGEPRICE|UPDATEPROPS|REFRESHPROPS|EDITPORTNAME|MATCHCONNPROP"
    ''' <summary>
    ''' Because this field is Public Shared, every PropertyManager instance and outside code read
    ''' and write the same value. It starts empty.
    ''' </summary>
    Public Shared CommandInProgress As String = String.Empty
    Private ModifiedObjects As ObjectIdCollection
    Private Caption As String
    Private CurrentSymbolID As Autodesk.AutoCAD.DatabaseServices.ObjectId
    Private LastPopultedTime As TimeSpan
    Private DrgSetting As HyDrawCAD2022_Utility.Settings
    Private Shared resManager As VestLocalization.ResManager
    ''' <summary>
    ''' Shared fields keep a single value across all panel instances. The two dictionaries below are
    ''' created once, when the type is initialised.
    ''' </summary>
    Private Shared oldPosition As Extents3d
    Private Shared portsPositionDict As New Dictionary(Of Point3d, String)
    Private Shared polyLineList As New Dictionary(Of ObjectId, String)
    Private Shared oacc As FManageAccessories
    Private Shared PortText As String = String.Empty
#End Region '[END OF VARIABLE DECLARATION SECTION]

End Class
