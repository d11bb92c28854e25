' Stand-in of Excel as part 001 drives it (assembly Microsoft.Office.Interop.Excel): the
' application, its workbooks and their sheets. Excel can't be had here (it needs Windows and COM).
' The parts list typed (New Application) and late-bound (CreateObject("Excel.Application")):
' Mono's Visual Basic runtime finds a class for a ProgId by its ProgId attribute in the assemblies
' beside the calling one, so the attribute below is all it takes. A workbook saves to and opens
' from a plain XML file of the stand-in's own, whatever the extension; cell values are kept as
' text. Only the members that part 001 calls are here.

Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    <ProgId("Excel.Application")>
    Public Class Application

        Private ReadOnly m_Workbooks As New Workbooks(Me)

        Public Property Visible As Boolean

        ''' <summary>Kept as set; the stand-in never prompts.</summary>
        Public Property DisplayAlerts As Boolean

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return m_Workbooks
            End Get
        End Property

        ''' <summary>The workbook added or opened last and not closed yet.</summary>
        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return m_Workbooks.Last
            End Get
        End Property

        ''' <summary>Closes every workbook without saving.</summary>
        Public Sub Quit()
            m_Workbooks.CloseAll()
        End Sub
    End Class

    Public Class Workbooks

        Private ReadOnly m_Application As Application
        Private ReadOnly m_Items As New List(Of Workbook)

        Friend Sub New(ByVal application As Application)
            m_Application = application
        End Sub

        ''' <summary>
        ''' A new workbook: blank with one sheet, or a copy of the template file's sheets (the
        ''' template itself is left as it is).
        ''' </summary>
        Public Function Add(Optional ByVal Template As Object = Nothing) As Workbook
            Dim oWorkbook As New Workbook(Me)
            If Template Is Nothing Then
                oWorkbook.Sheets.Add()
            Else
                oWorkbook.Load(CStr(Template))
            End If
            m_Items.Add(oWorkbook)
            Return oWorkbook
        End Function

        ''' <summary>Opens a workbook saved by the stand-in.</summary>
        Public Function Open(ByVal Filename As String) As Workbook
            Dim oWorkbook As New Workbook(Me)
            oWorkbook.Load(Filename)
            m_Items.Add(oWorkbook)
            Return oWorkbook
        End Function

        Friend ReadOnly Property Last As Workbook
            Get
                Return If(m_Items.Count = 0, Nothing, m_Items(m_Items.Count - 1))
            End Get
        End Property

        Friend Sub Remove(ByVal oWorkbook As Workbook)
            m_Items.Remove(oWorkbook)
        End Sub

        Friend Sub CloseAll()
            m_Items.Clear()
        End Sub
    End Class

    Public Class Workbook

        Private ReadOnly m_Workbooks As Workbooks
        Private ReadOnly m_Sheets As Sheets

        Friend Sub New(ByVal oWorkbooks As Workbooks)
            m_Workbooks = oWorkbooks
            m_Sheets = New Sheets(Me)
        End Sub

        Public ReadOnly Property Sheets As Sheets
            Get
                Return m_Sheets
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return m_Sheets
            End Get
        End Property

        ''' <summary>Closes the workbook without saving.</summary>
        Public Sub Close()
            m_Workbooks.Remove(Me)
        End Sub

        ''' <summary>
        ''' The file: a Workbook element holding one Worksheet element (with its Name) per sheet,
        ''' each holding a Cell element (Row, Column and whatever was set on it) per used cell.
        ''' </summary>
        Friend Sub Save(ByVal Filename As String)
            Dim oRoot As New XElement("Workbook")
            For Each oSheet As Worksheet In m_Sheets.Items
                oRoot.Add(oSheet.ToXml())
            Next
            oRoot.Save(Filename)
        End Sub

        Friend Sub Load(ByVal Filename As String)
            For Each oElement As XElement In XElement.Load(Filename).Elements("Worksheet")
                m_Sheets.Add().FromXml(oElement)
            Next
        End Sub
    End Class

    Public Class Sheets

        Private ReadOnly m_Workbook As Workbook
        Friend ReadOnly Items As New List(Of Worksheet)

        Friend Sub New(ByVal oWorkbook As Workbook)
            m_Workbook = oWorkbook
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>Adds an empty sheet named "Sheet" and its number, at the end.</summary>
        Public Function Add() As Worksheet
            Dim oSheet As New Worksheet(m_Workbook, "Sheet" & (Items.Count + 1))
            Items.Add(oSheet)
            Return oSheet
        End Function

        ''' <summary>The sheet at a 1-based index.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Worksheet
            Get
                Return Items(CInt(Index) - 1)
            End Get
        End Property
    End Class

End Namespace
