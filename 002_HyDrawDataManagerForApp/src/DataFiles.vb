Imports System.Data.Odbc
Imports System.IO

''' <summary>
''' Where the data manager's database files lie in the folders that CUtility names.
''' </summary>
Friend Module DataFiles

    ''' <summary>
    ''' The data database in the folder DataPath (as the top comment of Schema/HyDrawData.1.Core.sql
    ''' says).
    ''' </summary>
    Friend Function DataDatabaseFile(ByVal DataPath As String) As String
        Return Path.Combine(DataPath, "HyDrawData.db")
    End Function

    ''' <summary>
    ''' An open connection to the data database, made from the HyDrawData scripts when missing.
    ''' </summary>
    Friend Function OpenDataDatabase(ByVal DataPath As String) As OdbcConnection
        Return OpenDatabase(DataDatabaseFile(DataPath), "HyDrawData")
    End Function

    ''' <summary>
    ''' The sub-systems database in the folder SubSystemDataPath.
    ''' </summary>
    Friend Function SubSystemsDatabaseFile(ByVal SubSystemDataPath As String) As String
        Return Path.Combine(SubSystemDataPath, "SubSystems.db")
    End Function

End Module
