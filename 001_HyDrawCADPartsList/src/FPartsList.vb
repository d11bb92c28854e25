Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports Autodesk.AutoCAD
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.DatabaseServices.TransactionManager
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports System.Data
Imports System.Math
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports System.Reflection.Assembly
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_InsertSymbol
Imports HyDrawCAD_CommonFunction.ApplicationSettings
Imports HyDrawCAD2022_Utility

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FPartsList
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only on an explicit Dispose call; on the finalizer path managed
        ' objects must not be touched, and components may be Nothing, so both conditions are
        ' checked before disposing it.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' This runs on both paths so the base Form still releases its window handle and child
        ' controls.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ButtNext As Button
    Friend WithEvents DataGridPartsList As DataGridView
    Friend WithEvents ButtDelete As Button
    Friend WithEvents ButtDown As Button
    Friend WithEvents ButtUp As Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents ButtTopCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents chkSystemAccessories As System.Windows.Forms.CheckBox
    Friend WithEvents chkComponents As System.Windows.Forms.CheckBox
    Friend WithEvents chkCompAccessories As System.Windows.Forms.CheckBox
    Friend WithEvents PanelInsert As System.Windows.Forms.Panel
    Friend WithEvents lblPropmpt As System.Windows.Forms.Label
    Friend WithEvents buttCancelCreate As System.Windows.Forms.Button
    Friend WithEvents cmbFormats As System.Windows.Forms.ComboBox
    Friend WithEvents GroupLine4 As HyDrawControls.GroupLine
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ChkHoses As System.Windows.Forms.CheckBox
    Friend WithEvents ChkSubsystem As System.Windows.Forms.CheckBox
    Friend WithEvents ChkGroupIdentical As System.Windows.Forms.CheckBox
    Friend WithEvents GroupLine2 As HyDrawControls.GroupLine
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents LblMsg As System.Windows.Forms.Label
    Friend WithEvents ButtBack As System.Windows.Forms.Button
    Friend WithEvents butCancel As System.Windows.Forms.Button
    Friend WithEvents BtnUpdate As System.Windows.Forms.Button
    Friend WithEvents ButtExporttoExcel As System.Windows.Forms.Button
    Friend WithEvents ButtInsert As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label

    Private partsListTable As DataTable
    ''' <summary>
    ''' This array stays Nothing until it is assigned, so reading its Length or indexing it before
    ''' then throws.
    ''' </summary>
    Private selectedColumns() As Columns
    Private CurrentFormat As Formats
    Private oSymbolProperty As SymbolProperty
    ''' <summary>
    ''' As a Short, the count cannot exceed 32767.
    ''' </summary>
    Private noOfRowsCreated As Short
    Private selType As SelectionType
    Private isGroupIdentical As Boolean
    Private isQuantityIncluded As Boolean
    ''' <summary>
    ''' This is a non-generic table: keys and values are Object, so reads need casts, and looking up
    ''' a missing key gives Nothing rather than an error.
    ''' </summary>
    Private AlignmentHashTable As System.Collections.Hashtable
    Private textHeight As Double
    ''' <summary>
    ''' Like selectedColumns, this array is Nothing until assigned.
    ''' </summary>
    Private oArrayofWidth() As Double
    Private numberingOptions As HyDrawCAD2022_Utility.Settings.EnumNamingStyle
    Private IncludeSystemAccessories As Boolean
    Private IncludeCompAccessories As Boolean
    Private IncludeComponents As Boolean
    Private IncludeChildComponents As Boolean
    Private oPartsList As ListSettings
    Private DrawingUnit As HyDrawCAD2022_Utility.Settings.EnumDrawingLengthUnit
    ''' <summary>
    ''' AutoCAD ObjectIds are valid only while their drawing's database is open in this session, so
    ''' these ids cannot be used after that drawing closes.
    ''' </summary>
    Private SelectedSymbolsId As ObjectIdCollection
    ''' <summary>
    ''' Unlike oSettings, this is Shared, so every FPartsList object uses the same ResManager
    ''' reference.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager
    Private oSettings As HyDrawCAD2022_Utility.Settings
    Private IsSubsystem As Boolean
    Private SubSystemAssembly As String
    ''' <summary>
    ''' Like SelectedSymbolsId, this collection holds ids tied to the drawing's open database.
    ''' </summary>
    Private ChildEntites As ObjectIdCollection
    ''' <summary>
    ''' As the only Public field, this array can be read or replaced directly by code outside the
    ''' form, and it is Nothing until assigned.
    ''' </summary>
    Public SelectedSystemAccessories() As String
End Class
