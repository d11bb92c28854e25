Imports System.Data.Odbc
Imports System.IO

''' <summary>
''' Small helpers that the data manager classes given DataPath share: the data database file and
''' typed reads of single values.
''' </summary>
Friend Module DataManagerHelpers

    ''' <summary>
    ''' File name of the data database in the folder DataPath (see Schema/HyDrawData.1.Core.sql).
    ''' </summary>
    Friend Const DataDatabaseFileName As String = "HyDrawData.db"

    ''' <summary>
    ''' An open connection to the data database in the folder dataPath, made from the HyDrawData
    ''' scripts when the file is missing.
    ''' </summary>
    Friend Function OpenDataDatabaseIn(ByVal dataPath As String) As OdbcConnection
        Return OpenDatabase(Path.Combine(dataPath, DataDatabaseFileName), "HyDrawData")
    End Function

    ''' <summary>
    ''' "?, ?, ?" for an IN list of count values ("NULL" for none, which matches no row).
    ''' </summary>
    Friend Function InList(ByVal count As Integer) As String
        If count <= 0 Then Return "NULL"
        Return String.Join(", ", Enumerable.Repeat("?", count))
    End Function

    ''' <summary>
    ''' The first value of the query as Integer, 0 when it returns no row or NULL.
    ''' </summary>
    Friend Function GetInteger(ByVal oConn As OdbcConnection, ByVal sql As String, ByVal ParamArray values() As Object) As Integer
        Dim oValue As Object = GetValue(oConn, sql, values)
        Return If(oValue Is Nothing, 0, CInt(oValue))
    End Function

    ''' <summary>
    ''' The first value of the query as String, String.Empty when it returns no row or NULL.
    ''' </summary>
    Friend Function GetText(ByVal oConn As OdbcConnection, ByVal sql As String, ByVal ParamArray values() As Object) As String
        Dim oValue As Object = GetValue(oConn, sql, values)
        Return If(oValue Is Nothing, String.Empty, oValue.ToString())
    End Function

    ''' <summary>
    ''' True when the query returns a row whose first value is not NULL, 0 or False.
    ''' </summary>
    Friend Function GetFlag(ByVal oConn As OdbcConnection, ByVal sql As String, ByVal ParamArray values() As Object) As Boolean
        Dim oValue As Object = GetValue(oConn, sql, values)
        Return oValue IsNot Nothing AndAlso CBool(oValue)
    End Function

    ''' <summary>
    ''' The first column of every row, as strings.
    ''' </summary>
    Friend Function GetColumn(ByVal oConn As OdbcConnection, ByVal sql As String, ByVal ParamArray values() As Object) As String()
        Return GetTable(oConn, sql, values).Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()).ToArray()
    End Function

End Module
