Imports System.Data.Odbc
Imports System.IO
Imports HyDrawCAD2022_Utility

''' <summary>
''' The menu database of one symbol library (the MenuData file that the library path names): its
''' folder tree (table MenuData) and the symbols filed in it (table SymbolData). Component types and
''' applications are named in the data database, which is attached as "HyData".
''' </summary>
Public Class LibrariesData
    Inherits OdbcDataManager

    ''' <summary>
    ''' True once a LibrariesData of this process has given every symbol without a display order
    ''' its place at the end of its node; cleared again by the first SymbolLibraryData.
    ''' </summary>
    Public Shared IsDisplayOrderChecked As Boolean = False

    ''' <summary>
    ''' Opens (or makes) the library's menu database at libraryPath and attaches the data database
    ''' under DataPath. The last argument is the caller's mode and is not used here.
    ''' </summary>
    Public Sub New(ByVal libraryPath As String, ByVal DataPath As String, ByVal oUtility As CUtility, ByVal iMode As Integer)
        oConn = OpenWithDataDatabase(libraryPath, "MenuData", DataPath)
        If Not IsDisplayOrderChecked Then
            Execute(oConn, "UPDATE SymbolData SET DisplayOrder = (SELECT COUNT(*) FROM SymbolData s WHERE s.NodeID = SymbolData.NodeID AND (s.DisplayOrder IS NOT NULL OR s.SymbolID < SymbolData.SymbolID)) + 1 WHERE DisplayOrder IS NULL")
            IsDisplayOrderChecked = True
        End If
    End Sub

    Private Function ComponentTypeID(ByVal compType As String) As Object
        Return GetValue(oConn, "SELECT ComponentTypeID FROM HyData.ComponentType WHERE ComponentType = ?", compType)
    End Function

    Private Function ApplicationID(ByVal application As String) As Object
        Return GetValue(oConn, "SELECT ApplicationID FROM HyData.Application WHERE ApplicationName = ?", application)
    End Function

    ''' <summary>
    ''' Renames a folder; True when the folder exists.
    ''' </summary>
    Public Function EditMenuItem(ByVal NodeID As Integer, ByVal NodeName As String) As Boolean
        Return Execute(oConn, "UPDATE MenuData SET NodeName = ? WHERE NodeID = ?", NodeName, NodeID) > 0
    End Function

    ''' <summary>
    ''' Stamps the symbol's modification date. A sub-system library's symbols (IsSubSystem) are kept
    ''' in the same table, so the flag changes nothing here.
    ''' </summary>
    Public Function UpdateDateModified(ByVal SymbolName As String, ByVal IsSubSystem As Boolean) As Boolean
        Return Execute(oConn, "UPDATE SymbolData SET DateModified = ? WHERE DrawingName = ?", Now.ToString("yyyy-MM-dd HH:mm:ss"), SymbolName) > 0
    End Function

    ''' <summary>
    ''' The whole folder tree: NodeID, ParentNodeID (0 for a top folder), NodeName, NodeOrder.
    ''' </summary>
    Public Function GetMenuData() As DataTable
        Return GetTable(oConn, "SELECT NodeID, ParentNodeID, NodeName, NodeOrder FROM MenuData ORDER BY ParentNodeID, NodeOrder, NodeID")
    End Function

    ''' <summary>
    ''' The symbols filed directly in a folder, in display order, with their component type and
    ''' application names.
    ''' </summary>
    Public Function GetPageDataNew(ByVal NodeID As Integer) As DataTable
        Return GetTable(oConn, "SELECT s.SymbolID, s.DrawingName, s.Path, s.ApplicationID, a.ApplicationName, s.ComponentTypeID, c.ComponentType, s.IsStackable, s.DisplayOrder " &
                        "FROM SymbolData s LEFT JOIN HyData.Application a ON a.ApplicationID = s.ApplicationID LEFT JOIN HyData.ComponentType c ON c.ComponentTypeID = s.ComponentTypeID " &
                        "WHERE s.NodeID = ? ORDER BY s.DisplayOrder, s.SymbolID", NodeID)
    End Function

    ''' <summary>
    ''' Every row of the symbol (Path, ApplicationID, ComponentTypeID, ...).
    ''' </summary>
    Public Function GetSymbolDetailsByDrawingName(ByVal oDrawingName As String) As DataTable
        Return GetTable(oConn, "SELECT * FROM SymbolData WHERE DrawingName = ?", oDrawingName)
    End Function

    ''' <summary>
    ''' Files a new symbol in a folder; the component type and application are given by name.
    ''' </summary>
    Public Function AddNewSymbolData(ByVal DrawingName As String, ByVal NodeID As Integer, ByVal path As String, ByVal compType As String, ByVal symbolType As String, ByVal IsStackable As Boolean) As Boolean
        Dim sNow As String = Now.ToString("yyyy-MM-dd HH:mm:ss")
        Return Execute(oConn, "INSERT INTO SymbolData (DrawingName, NodeID, Path, ApplicationID, ComponentTypeID, IsStackable, DateCreated, DateModified, DisplayOrder) " &
                       "VALUES (?, ?, ?, ?, ?, ?, ?, ?, (SELECT IFNULL(MAX(DisplayOrder), 0) + 1 FROM SymbolData WHERE NodeID = ?))",
                       DrawingName, NodeID, path, ApplicationID(symbolType), ComponentTypeID(compType), If(IsStackable, 1, 0), sNow, sNow, NodeID) > 0
    End Function

    ''' <summary>
    ''' True when another folder (not NodeID) of the parent has the name.
    ''' </summary>
    Public Function IsMenuItemExist(ByVal ParentNodeID As Integer, ByVal NodeID As Integer, ByVal NodeName As String) As Boolean
        Return GetValue(oConn, "SELECT 1 FROM MenuData WHERE ParentNodeID = ? AND NodeID <> ? AND NodeName = ?", ParentNodeID, NodeID, NodeName) IsNot Nothing
    End Function

    Public Function IsMenuItemExist(ByVal ParentNodeID As Integer, ByVal NodeName As String) As Boolean
        Return GetValue(oConn, "SELECT 1 FROM MenuData WHERE ParentNodeID = ? AND NodeName = ?", ParentNodeID, NodeName) IsNot Nothing
    End Function

    Public Sub DeleteFolderAndSymbol(ByVal FolderID As Integer, ByVal SymbolLibraryPath As String)
        DeleteFolderAndSymbol(FolderID, SymbolLibraryPath, String.Empty)
    End Sub

    ''' <summary>
    ''' Deletes a folder with its sub-folders and the symbols filed in them, and each symbol's folder
    ''' under SymbolLibraryPath\[SymbolLibrary\]Symbols.
    ''' </summary>
    Public Sub DeleteFolderAndSymbol(ByVal FolderID As Integer, ByVal SymbolLibraryPath As String, ByVal SymbolLibrary As String)
        Const sTree As String = "WITH RECURSIVE Tree(NodeID) AS (SELECT ? UNION SELECT m.NodeID FROM MenuData m JOIN Tree t ON m.ParentNodeID = t.NodeID) "
        Dim sSymbols As String = Path.Combine(SymbolLibraryPath, SymbolLibrary, "Symbols")
        For Each oRow As DataRow In GetTable(oConn, sTree & "SELECT Path FROM SymbolData WHERE NodeID IN (SELECT NodeID FROM Tree)", FolderID).Rows
            Dim sFolder As String = Path.Combine(sSymbols, oRow("Path").ToString())
            If oRow("Path").ToString() <> String.Empty AndAlso Directory.Exists(sFolder) Then Directory.Delete(sFolder, True)
        Next
        Execute(oConn, sTree & "DELETE FROM SymbolData WHERE NodeID IN (SELECT NodeID FROM Tree)", FolderID)
        Execute(oConn, sTree & "DELETE FROM MenuData WHERE NodeID IN (SELECT NodeID FROM Tree)", FolderID)
    End Sub

    Public Function DeleteSymbolDrawingName(ByVal strDrawingName As String) As Boolean
        Return Execute(oConn, "DELETE FROM SymbolData WHERE DrawingName = ?", strDrawingName) > 0
    End Function

    ''' <summary>
    ''' The ID of the parent's folder of that name, 0 when there is none.
    ''' </summary>
    Public Function GetMenuItemID(ByVal ParentNodeID As Integer, ByVal NodeName As String) As Integer
        Return CInt(If(GetValue(oConn, "SELECT NodeID FROM MenuData WHERE ParentNodeID = ? AND NodeName = ?", ParentNodeID, NodeName), 0))
    End Function

    ''' <summary>
    ''' Adds a folder as the parent's last.
    ''' </summary>
    Public Function AddMenuItem(ByVal ParentNodeID As Integer, ByVal NodeName As String) As Boolean
        Return Execute(oConn, "INSERT INTO MenuData (ParentNodeID, NodeName, NodeOrder) VALUES (?, ?, (SELECT IFNULL(MAX(NodeOrder), 0) + 1 FROM MenuData WHERE ParentNodeID = ?))", ParentNodeID, NodeName, ParentNodeID) > 0
    End Function

    ''' <summary>
    ''' The symbols of the given component types.
    ''' </summary>
    Public Function SearchSymbols(ByVal ComponentTypeID() As Integer) As DataTable
        Return GetTable(oConn, "SELECT * FROM SymbolData WHERE ComponentTypeID IN (" & InList(ComponentTypeID.Length) & ") ORDER BY NodeID, DisplayOrder", ComponentTypeID.Cast(Of Object).ToArray())
    End Function

    ''' <summary>
    ''' The folders that hold symbols of the given component types, directly or below, with all
    ''' their parent folders: the menu tree cut down to those types.
    ''' </summary>
    Public Function GetCompleteManuDataWithComponentType(ByVal ComponentTypeID() As Integer) As DataTable
        Return GetTable(oConn, "WITH RECURSIVE Tree(NodeID) AS (SELECT NodeID FROM SymbolData WHERE ComponentTypeID IN (" & InList(ComponentTypeID.Length) & ") " &
                        "UNION SELECT m.ParentNodeID FROM MenuData m JOIN Tree t ON m.NodeID = t.NodeID WHERE m.ParentNodeID <> 0) " &
                        "SELECT NodeID, ParentNodeID, NodeName, NodeOrder FROM MenuData WHERE NodeID IN (SELECT NodeID FROM Tree) ORDER BY ParentNodeID, NodeOrder, NodeID", ComponentTypeID.Cast(Of Object).ToArray())
    End Function

    ''' <summary>
    ''' DrawingName and Path of the symbols of the component types in the collection.
    ''' </summary>
    Public Function GetDwgNameAndPathbyCompID(ByVal ComponentTypeIDs As Collection) As DataTable
        Return GetTable(oConn, "SELECT DrawingName, Path, ComponentTypeID FROM SymbolData WHERE ComponentTypeID IN (" & InList(ComponentTypeIDs.Count) & ")", ComponentTypeIDs.Cast(Of Object).ToArray())
    End Function

    Public Function GetDwgNameAndPathbyCompID(ByVal ComponentTypeID As Integer) As DataTable
        Return GetTable(oConn, "SELECT DrawingName, Path, ComponentTypeID FROM SymbolData WHERE ComponentTypeID = ?", ComponentTypeID)
    End Function

    Public Function GetComponentTypeIDsUsed() As DataTable
        Return GetTable(oConn, "SELECT DISTINCT ComponentTypeID FROM SymbolData WHERE ComponentTypeID IS NOT NULL ORDER BY ComponentTypeID")
    End Function

    Public Function GetComponentTypeIDFromNode(ByVal NodeID As Integer) As DataTable
        Return GetTable(oConn, "SELECT DISTINCT ComponentTypeID FROM SymbolData WHERE NodeID = ? AND ComponentTypeID IS NOT NULL", NodeID)
    End Function

    ''' <summary>
    ''' Sets a symbol's place in its folder; returns the rows changed.
    ''' </summary>
    Public Function UpdateDisplayOrder(ByVal DrawingOrder As Integer, ByVal oDrawingName As String) As Integer
        Return Execute(oConn, "UPDATE SymbolData SET DisplayOrder = ? WHERE DrawingName = ?", DrawingOrder, oDrawingName)
    End Function

    ''' <summary>
    ''' Files the symbol in another folder (Node is the folder's ID).
    ''' </summary>
    Public Function UpdateSymbolFolder(ByVal SymbolName As String, ByVal Node As String) As Boolean
        Return Execute(oConn, "UPDATE SymbolData SET NodeID = ? WHERE DrawingName = ?", CInt(Node), SymbolName) > 0
    End Function

    ''' <summary>
    ''' Moves a folder under another one, as its last.
    ''' </summary>
    Public Sub ChangeParentFolder(ByVal NewParentID As String, ByVal NodeID As String)
        Execute(oConn, "UPDATE MenuData SET ParentNodeID = ?, NodeOrder = (SELECT IFNULL(MAX(NodeOrder), 0) + 1 FROM MenuData WHERE ParentNodeID = ?) WHERE NodeID = ?", CInt(NewParentID), CInt(NewParentID), CInt(NodeID))
    End Sub

    ''' <summary>
    ''' Swaps the places of two folders.
    ''' </summary>
    Public Sub ChangeNodeOrder(ByVal FirstNodeID As Integer, ByVal SecondNodeID As Integer)
        Dim oFirst As Object = GetValue(oConn, "SELECT NodeOrder FROM MenuData WHERE NodeID = ?", FirstNodeID)
        Dim oSecond As Object = GetValue(oConn, "SELECT NodeOrder FROM MenuData WHERE NodeID = ?", SecondNodeID)
        Execute(oConn, "UPDATE MenuData SET NodeOrder = ? WHERE NodeID = ?", oSecond, FirstNodeID)
        Execute(oConn, "UPDATE MenuData SET NodeOrder = ? WHERE NodeID = ?", oFirst, SecondNodeID)
    End Sub

    ''' <summary>
    ''' The folder the symbol is filed in, 0 when it is not filed.
    ''' </summary>
    Public Function GetSymbolNodeID(ByVal oDrawingName As String) As Integer
        Return CInt(If(GetValue(oConn, "SELECT NodeID FROM SymbolData WHERE DrawingName = ?", oDrawingName), 0))
    End Function

    ''' <summary>
    ''' Sets the symbol's component type and application (by name) and whether it stacks.
    ''' </summary>
    Public Function UpdateSymbolPropery(ByVal SymbolName As String, ByVal ComponentType As String, ByVal Application As String, ByVal IsStackable As Boolean) As Boolean
        Return Execute(oConn, "UPDATE SymbolData SET ComponentTypeID = ?, ApplicationID = ?, IsStackable = ? WHERE DrawingName = ?",
                       ComponentTypeID(ComponentType), ApplicationID(Application), If(IsStackable, 1, 0), SymbolName) > 0
    End Function

    ''' <summary>
    ''' The rows of the symbols named in the collection.
    ''' </summary>
    Public Function FetchDataTablebyDrawingNames(ByVal dwgsList As Collection) As DataTable
        Return GetTable(oConn, "SELECT * FROM SymbolData WHERE DrawingName IN (" & InList(dwgsList.Count) & ")", dwgsList.Cast(Of Object).ToArray())
    End Function

    Public Function GetCountByDrawingName(ByVal newDwgName As String) As Integer
        Return CInt(GetValue(oConn, "SELECT COUNT(*) FROM SymbolData WHERE DrawingName = ?", newDwgName))
    End Function

    ''' <summary>
    ''' The symbols of a folder and of all its sub-folders.
    ''' </summary>
    Public Function GetSymbolListForNodeID(ByVal NodeID As Integer) As DataTable
        Return GetTable(oConn, "WITH RECURSIVE Tree(NodeID) AS (SELECT ? UNION SELECT m.NodeID FROM MenuData m JOIN Tree t ON m.ParentNodeID = t.NodeID) " &
                        "SELECT * FROM SymbolData WHERE NodeID IN (SELECT NodeID FROM Tree) ORDER BY NodeID, DisplayOrder", NodeID)
    End Function

    ''' <summary>
    ''' Files a symbol with all its values given (as when a library is copied).
    ''' </summary>
    Public Function AddNewSymbolDataNew(ByVal DrawingName As String, ByVal NodeID As Integer, ByVal path As String, ByVal ApplicationID As Integer, ByVal ComponentTypeId As Integer, ByVal IsStackable As Boolean, ByVal dateCreated As Date, ByVal dateModified As Date, ByVal SortOrder As Integer, ByVal VESTModified As Date, ByVal ModifiedBy As String) As Boolean
        Return Execute(oConn, "INSERT INTO SymbolData (DrawingName, NodeID, Path, ApplicationID, ComponentTypeID, IsStackable, DateCreated, DateModified, DisplayOrder, VESTModified, ModifiedBy) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)",
                       DrawingName, NodeID, path, ApplicationID, ComponentTypeId, If(IsStackable, 1, 0), dateCreated.ToString("yyyy-MM-dd HH:mm:ss"), dateModified.ToString("yyyy-MM-dd HH:mm:ss"), SortOrder, VESTModified.ToString("yyyy-MM-dd HH:mm:ss"), ModifiedBy) > 0
    End Function

    ''' <summary>
    ''' Files the symbols of folder OldNodeID in folder NewNodeID.
    ''' </summary>
    Public Function UpdateNodeId(ByVal NewNodeID As Integer, ByVal OldNodeID As Integer) As Boolean
        Return Execute(oConn, "UPDATE SymbolData SET NodeID = ? WHERE NodeID = ?", NewNodeID, OldNodeID) > 0
    End Function

    ''' <summary>
    ''' Adds to an older menu database the SymbolData columns it lacks.
    ''' </summary>
    Public Sub CheckMissingColumnAndInsertNew()
        Dim oColumns As DataTable = GetTable(oConn, "PRAGMA table_info(SymbolData)")
        For Each sColumn As String In {"DisplayOrder INTEGER", "VESTModified TEXT", "ModifiedBy TEXT", "DateCreated TEXT", "DateModified TEXT", "IsStackable BOOLEAN NOT NULL DEFAULT 0"}
            Dim sName As String = sColumn.Split(" "c)(0)
            If oColumns.Select("name = '" & sName & "'").Length = 0 Then Execute(oConn, "ALTER TABLE SymbolData ADD COLUMN " & sColumn)
        Next
    End Sub

End Class
