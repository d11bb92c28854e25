Imports System.Data.Odbc

''' <summary>
''' Reads an ERP workbook (an Excel file) with SQL through the Excel ODBC driver: each worksheet
''' is a table, named as [Sheet1$] in the SQL.
''' </summary>
Public Class ERPInterface
    Inherits OdbcDataManager

    ''' <summary>
    ''' The ODBC driver that reads Excel workbooks (.xls, .xlsx, .xlsm, .xlsb).
    ''' </summary>
    Private Const ExcelDriver As String = "Microsoft Excel Driver (*.xls, *.xlsx, *.xlsm, *.xlsb)"

    Private ReadOnly sWorkbook As String

    Public Sub New(ByVal excelPath As String)
        sWorkbook = excelPath
    End Sub

    ''' <summary>
    ''' The rows that the query returns from the workbook (read only), opened by the first read.
    ''' Errors of the driver, such as a missing driver or workbook, reach the caller.
    ''' </summary>
    Public Function ReadExcel(ByVal sql As String) As DataTable
        If oConn Is Nothing Then
            Dim oBuilder As New OdbcConnectionStringBuilder()
            oBuilder.Driver = ExcelDriver
            oBuilder("DBQ") = sWorkbook
            oBuilder("ReadOnly") = "1"
            Dim oWorkbook As New OdbcConnection(oBuilder.ConnectionString)
            oWorkbook.Open()
            oConn = oWorkbook
        End If
        Return GetTable(oConn, sql)
    End Function

End Class
