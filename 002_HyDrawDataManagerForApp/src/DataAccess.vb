Imports System.Data.Odbc
Imports System.IO
Imports System.Reflection

''' <summary>
''' The open connection that a data manager class works on; Dispose closes it.
''' </summary>
Public MustInherit Class OdbcDataManager : Implements IDisposable

    ''' <summary>
    ''' Connection to the class's database (004 reads ConnectionLineData.oConn).
    ''' </summary>
    Public oConn As OdbcConnection

    Public Sub Dispose() Implements IDisposable.Dispose
        If oConn IsNot Nothing Then
            oConn.Dispose()
            oConn = Nothing
        End If
    End Sub

End Class

''' <summary>
''' Opens the data manager's SQLite database files through ODBC (driver SQLite3) and runs
''' parameterised SQL on them. A database file that is missing is made from its schema script,
''' which ships inside this assembly (folder Schema).
''' </summary>
Friend Module DataAccess

    ''' <summary>
    ''' File name of the data database in the folder DataPath (see Schema/HyDrawData.1.Core.sql).
    ''' </summary>
    Friend Const DataDatabaseFileName As String = "HyDrawData.db"

    ''' <summary>
    ''' The path with this system's folder separator: the callers build paths with "\", which the
    ''' ODBC driver, opening the file itself, would otherwise take as part of a file name.
    ''' </summary>
    Friend Function LocalPath(ByVal sPath As String) As String
        Return sPath.Replace("\"c, Path.DirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' An open connection to the data database in the folder dataPath, made from the HyDrawData
    ''' scripts when the file is missing.
    ''' </summary>
    Friend Function OpenDataDatabaseIn(ByVal dataPath As String) As OdbcConnection
        Return OpenDatabase(Path.Combine(dataPath, DataDatabaseFileName), "HyDrawData")
    End Function

    ''' <summary>
    ''' An open connection to databaseFile (made from the scripts of scriptPrefix when missing)
    ''' with the data database in the folder dataPath, made first when missing, attached as "HyData".
    ''' </summary>
    Friend Function OpenWithDataDatabase(ByVal databaseFile As String, ByVal scriptPrefix As String, ByVal dataPath As String) As OdbcConnection
        OpenDataDatabaseIn(dataPath).Dispose()
        Dim oConn As OdbcConnection = OpenDatabase(databaseFile, scriptPrefix)
        Execute(oConn, "ATTACH DATABASE ? AS HyData", LocalPath(Path.Combine(dataPath, DataDatabaseFileName)))
        Return oConn
    End Function

    ''' <summary>
    ''' An open connection to the database file; when the file is missing it is created and every
    ''' embedded script whose name starts with scriptPrefix (e.g. "HyDrawData" runs HyDrawData.1.Core.sql,
    ''' then HyDrawData.2.Connections.sql) is run on it first, in name order.
    ''' </summary>
    Friend Function OpenDatabase(ByVal databaseFile As String, ByVal scriptPrefix As String) As OdbcConnection
        databaseFile = LocalPath(databaseFile)
        Dim bNew As Boolean = Not File.Exists(databaseFile)
        If bNew Then Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(databaseFile)))
        Dim oConn As New OdbcConnection("Driver=SQLite3;Database=" & databaseFile & ";FKSupport=1;")
        oConn.Open()
        If bNew Then
            Dim sPrefix As String = "HyDrawDataManagerForApp." & scriptPrefix
            Dim oScripts = Assembly.GetExecutingAssembly().GetManifestResourceNames().Where(Function(n) n.StartsWith(sPrefix) AndAlso n.EndsWith(".sql"))
            For Each sScript As String In oScripts.OrderBy(Function(n) n, StringComparer.Ordinal)
                RunScript(oConn, sScript.Substring("HyDrawDataManagerForApp.".Length))
            Next
        End If
        Return oConn
    End Function

    ''' <summary>
    ''' Runs each statement of an embedded schema script (statements end with ";" at a line end).
    ''' </summary>
    Friend Sub RunScript(ByVal oConn As OdbcConnection, ByVal scriptName As String)
        Dim sScript As String
        Using oStream As Stream = Assembly.GetExecutingAssembly().GetManifestResourceStream("HyDrawDataManagerForApp." & scriptName)
            Using oReader As New StreamReader(oStream)
                sScript = oReader.ReadToEnd()
            End Using
        End Using
        Dim oStatement As New System.Text.StringBuilder
        For Each sLine As String In sScript.Split({vbLf}, StringSplitOptions.None)
            If sLine.Trim().StartsWith("--") Then Continue For
            oStatement.AppendLine(sLine)
            If sLine.TrimEnd().EndsWith(";") Then
                Execute(oConn, oStatement.ToString())
                oStatement.Clear()
            End If
        Next
    End Sub

    Private Function NewCommand(ByVal oConn As OdbcConnection, ByVal sql As String, ByVal values() As Object) As OdbcCommand
        Dim oCommand As New OdbcCommand(sql, oConn)
        For Each value As Object In values
            oCommand.Parameters.AddWithValue("?", If(value, DBNull.Value))
        Next
        Return oCommand
    End Function

    ''' <summary>
    ''' The rows that the query returns; values fill its "?" placeholders in order.
    ''' </summary>
    Friend Function GetTable(ByVal oConn As OdbcConnection, ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
        Dim oTable As New DataTable
        Using oAdapter As New OdbcDataAdapter(NewCommand(oConn, sql, values))
            oAdapter.Fill(oTable)
        End Using
        Return oTable
    End Function

    ''' <summary>
    ''' The first column of the first row, or Nothing when the query returns no row.
    ''' </summary>
    Friend Function GetValue(ByVal oConn As OdbcConnection, ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using oCommand As OdbcCommand = NewCommand(oConn, sql, values)
            Dim oValue As Object = oCommand.ExecuteScalar()
            Return If(oValue Is DBNull.Value, Nothing, oValue)
        End Using
    End Function

    ''' <summary>
    ''' Runs an insert, update, delete or schema statement; returns the rows it touched.
    ''' </summary>
    Friend Function Execute(ByVal oConn As OdbcConnection, ByVal sql As String, ByVal ParamArray values() As Object) As Integer
        Using oCommand As OdbcCommand = NewCommand(oConn, sql, values)
            Return oCommand.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' The id that the last insert on this connection gave its row.
    ''' </summary>
    Friend Function LastInsertId(ByVal oConn As OdbcConnection) As Integer
        Return CInt(GetValue(oConn, "SELECT last_insert_rowid()"))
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
