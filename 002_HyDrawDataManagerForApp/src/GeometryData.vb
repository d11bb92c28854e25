Imports System.Data.Odbc
Imports HyDrawCAD2022_Utility

''' <summary>
''' The CAD geometry files of the data database (by category, in local or web folders) and the
''' ones linked to models.
''' </summary>
Public Class GeometryData
    Inherits OdbcDataManager

    ''' <summary>
    ''' Opens (and on first use makes) the data database in the folder DataPath. The utility
    ''' object and the last argument (0 from every caller) are taken as the callers pass them.
    ''' </summary>
    Public Sub New(ByVal DataPath As String, ByVal oUtility As CUtility, ByVal iOption As Integer)
        oConn = OpenDataDatabaseIn(DataPath)
    End Sub

    Private Const GeometryColumns As String = "SELECT g.GeometryID, g.FileName, c.CategoryName, f.FolderName, f.FolderPath FROM Geometry g " &
        "LEFT JOIN GeometryCategory c ON c.CategoryID = g.CategoryID LEFT JOIN DocumentFolder f ON f.FolderID = g.FolderID "

    ''' <summary>
    ''' Every geometry category: CategoryID, CategoryName.
    ''' </summary>
    Public Function GetCategories() As DataTable
        Return GetTable(oConn, "SELECT CategoryID, CategoryName FROM GeometryCategory ORDER BY CategoryName")
    End Function

    Public Function GetCategoryID(ByVal Category As String) As Integer
        Return GetInteger(oConn, "SELECT CategoryID FROM GeometryCategory WHERE CategoryName = ?", Category)
    End Function

    ''' <summary>
    ''' The geometry files of a category (every category when blank) whose name contains
    ''' FileName: GeometryID, FileName, CategoryName, FolderName, FolderPath.
    ''' </summary>
    Public Function GetGeometry(ByVal Category As String, ByVal FileName As String) As DataTable
        Return GetTable(oConn, GeometryColumns & "WHERE (? = '' OR c.CategoryName = ?) AND g.FileName LIKE ? ORDER BY g.FileName",
                        If(Category, ""), If(Category, ""), "%" & If(FileName, "").Trim() & "%")
    End Function

    ''' <summary>
    ''' The geometry file of that ID (one row, or none), same columns as GetGeometry.
    ''' </summary>
    Public Function GetFileDataByID(ByVal ID As Integer) As DataTable
        Return GetTable(oConn, GeometryColumns & "WHERE g.GeometryID = ?", ID)
    End Function

    Public Function GetFileNameByID(ByVal ID As Integer) As String
        Return GetText(oConn, "SELECT FileName FROM Geometry WHERE GeometryID = ?", ID)
    End Function

    ''' <summary>
    ''' The path of the folder PathID in FolderPath; False (FolderPath unchanged) when there is no
    ''' such folder.
    ''' </summary>
    Public Function GetFolderPathByFolderID(ByRef PathID As Integer, ByRef FolderPath As String) As Boolean
        Dim oPath As Object = GetValue(oConn, "SELECT FolderPath FROM DocumentFolder WHERE FolderID = ?", PathID)
        If oPath Is Nothing Then Return False
        FolderPath = oPath.ToString()
        Return True
    End Function

    ''' <summary>
    ''' True when the folder of that path is a web folder.
    ''' </summary>
    Public Function isWebFolder(ByVal folderPath As String) As Boolean
        Return GetFlag(oConn, "SELECT isWebFolder FROM DocumentFolder WHERE FolderPath = ? ORDER BY isWebFolder DESC LIMIT 1", folderPath)
    End Function

    ''' <summary>
    ''' The geometry files linked to a model: GeometryID, FileName, CategoryName, FolderName,
    ''' FolderPath.
    ''' </summary>
    Public Function GetLinkDataByModelCodeID(ByVal modelCodeID As Integer) As DataTable
        Return GetTable(oConn, GeometryColumns & "JOIN ModelGeometry mg ON mg.GeometryID = g.GeometryID WHERE mg.ModelCodeID = ? ORDER BY g.FileName", modelCodeID)
    End Function

End Class
