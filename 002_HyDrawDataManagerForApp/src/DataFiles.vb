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
        Return LocalPath(Path.Combine(DataPath, DataDatabaseFileName))
    End Function

    ''' <summary>
    ''' The sub-systems database in the folder SubSystemDataPath.
    ''' </summary>
    Friend Function SubSystemsDatabaseFile(ByVal SubSystemDataPath As String) As String
        Return LocalPath(Path.Combine(SubSystemDataPath, "SubSystems.db"))
    End Function

    ''' <summary>
    ''' The path with this system's folder separator: the callers build paths with "\", which the
    ''' ODBC driver, opening the file itself, would otherwise take as part of a file name.
    ''' </summary>
    Friend Function LocalPath(ByVal sPath As String) As String
        Return sPath.Replace("\"c, Path.DirectorySeparatorChar)
    End Function

End Module
