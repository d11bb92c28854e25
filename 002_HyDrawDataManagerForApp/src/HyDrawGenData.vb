Imports System.Data.Odbc
Imports HyDrawCAD2022_Utility
Imports HyDrawSystem

''' <summary>
''' General data of the data database: applications, symbol libraries, units, unit categories and
''' conversion factors, and the connection properties. Values are returned as stored; the callers
''' convert between unit systems.
''' </summary>
Public Class HyDrawGenData
    Inherits OdbcDataManager

    ''' <summary>
    ''' Opens (and on first use makes) the data database in the folder DataPath. The utility
    ''' object and the last argument (0 from every caller) are taken as the callers pass them.
    ''' </summary>
    Public Sub New(ByVal DataPath As String, ByVal oUtility As CUtility, ByVal iOption As Integer)
        oConn = OpenDataDatabaseIn(DataPath)
    End Sub

#Region "Applications and libraries"

    ''' <summary>
    ''' Every application: ApplicationID, ApplicationName.
    ''' </summary>
    Public Function GetApplications() As DataTable
        Return GetTable(oConn, "SELECT ApplicationID, ApplicationName FROM Application ORDER BY ApplicationID")
    End Function

    ''' <summary>
    ''' The names of every application, in ID order.
    ''' </summary>
    Public Function GetApplicationList() As String()
        Return GetColumn(oConn, "SELECT ApplicationName FROM Application ORDER BY ApplicationID")
    End Function

    Public Function GetApplicationID(ByVal ApplicationName As String) As Integer
        Return GetInteger(oConn, "SELECT ApplicationID FROM Application WHERE ApplicationName = ?", ApplicationName)
    End Function

    Public Function GetApplicationName(ByVal ApplicationID As Integer) As String
        Return GetText(oConn, "SELECT ApplicationName FROM Application WHERE ApplicationID = ?", ApplicationID)
    End Function

    Private Const LibraryColumns As String = "SELECT LibraryID, LibraryName, ParentLibraryID, ApplicationID, DatabaseName, SymbolLibraryPath, IsSubSystem, IsEval FROM Library "

    ''' <summary>
    ''' Every library with its menu database, folder and flags.
    ''' </summary>
    Public Function GetLibraryDetailsList() As DataTable
        Return GetTable(oConn, LibraryColumns & "ORDER BY LibraryID")
    End Function

    ''' <summary>
    ''' The library of that ID (one row, or none): DatabaseName, SymbolLibraryPath, LibraryName,
    ''' IsSubSystem, ...
    ''' </summary>
    Public Function GetLibraryDetail(ByVal LibraryID As Integer) As DataTable
        Return GetTable(oConn, LibraryColumns & "WHERE LibraryID = ?", LibraryID)
    End Function

    ''' <summary>
    ''' The library of that name (one row, or none).
    ''' </summary>
    Public Function GetLibraryDetails(ByVal LibraryName As String) As DataTable
        Return GetTable(oConn, LibraryColumns & "WHERE LibraryName = ?", LibraryName)
    End Function

    Public Function GetLibraryName(ByVal LibraryID As Integer) As String
        Return GetText(oConn, "SELECT LibraryName FROM Library WHERE LibraryID = ?", LibraryID)
    End Function

    Public Function GetLibraryID(ByVal LibraryName As String) As Integer
        Return GetInteger(oConn, "SELECT LibraryID FROM Library WHERE LibraryName = ?", LibraryName)
    End Function

    ''' <summary>
    ''' The ID of the top library above the named one (its own ID when it has no parent), the
    ''' library that symbol links name.
    ''' </summary>
    Public Function GetParentLibraryID(ByVal LibraryName As String) As Integer
        Return GetInteger(oConn, "WITH RECURSIVE Up (LibraryID, ParentLibraryID) AS (SELECT LibraryID, ParentLibraryID FROM Library WHERE LibraryName = ? " &
                          "UNION ALL SELECT l.LibraryID, l.ParentLibraryID FROM Library l JOIN Up ON l.LibraryID = Up.ParentLibraryID) " &
                          "SELECT LibraryID FROM Up WHERE ParentLibraryID = 0 OR ParentLibraryID IS NULL LIMIT 1", LibraryName)
    End Function

    ''' <summary>
    ''' 1 when the named library is an evaluation library, else 0.
    ''' </summary>
    Public Function IsEvalLibrary(ByVal LibraryName As String) As Integer
        Return GetInteger(oConn, "SELECT CASE WHEN IsEval THEN 1 ELSE 0 END FROM Library WHERE LibraryName = ?", LibraryName)
    End Function

#End Region

#Region "Units"

    Private Const CategoryColumns As String = "SELECT UnitCategoryID, InternalName, DisplayName, CurrentUnitType, UnitIDImperial, UnitIDMetric FROM UnitCategory "

    ''' <summary>
    ''' Every unit category: UnitCategoryID, InternalName, DisplayName, CurrentUnitType,
    ''' UnitIDImperial, UnitIDMetric.
    ''' </summary>
    Public Function GetUnitCategories() As DataTable
        Return GetTable(oConn, CategoryColumns & "ORDER BY UnitCategoryID")
    End Function

    ''' <summary>
    ''' Every unit category with its unit setting (the default imperial and metric unit and the
    ''' system the database keeps its values in).
    ''' </summary>
    Public Function GetUnitCategoryWithUnitSetting() As DataTable
        Return GetUnitCategories()
    End Function

    ''' <summary>
    ''' The unit category of that ID (one row, or none) with its default units.
    ''' </summary>
    Public Function GetUnitCategoryWithDefaultUnit(ByVal UnitCategoryID As Integer) As DataTable
        Return GetTable(oConn, CategoryColumns & "WHERE UnitCategoryID = ?", UnitCategoryID)
    End Function

    ''' <summary>
    ''' Every unit category with its default units and the unit its values are stored in (the
    ''' unit of CurrentUnitType): CurrentUnitID, CurrentUnitInternalName, CurrentUnitDisplayName,
    ''' UnitPrecision.
    ''' </summary>
    Public Function GetUnitDetails() As DataTable
        Return GetTable(oConn, "SELECT c.UnitCategoryID, c.InternalName, c.DisplayName, c.CurrentUnitType, c.UnitIDImperial, c.UnitIDMetric, " &
                        "u.UnitID AS CurrentUnitID, u.InternalName AS CurrentUnitInternalName, u.DisplayName AS CurrentUnitDisplayName, u.UnitPrecision " &
                        "FROM UnitCategory c JOIN Unit u ON u.UnitID = CASE WHEN c.CurrentUnitType = ? THEN c.UnitIDImperial ELSE c.UnitIDMetric END " &
                        "ORDER BY c.UnitCategoryID", CInt(Utilities.EnumUnitType.Imperial))
    End Function

    ''' <summary>
    ''' The unit categories that the properties of a property table use (its column UnitCategory),
    ''' one row each: UnitCategoryID first, then CurrentUnitType, UnitIDImperial, UnitIDMetric, the
    ''' category's InternalName and DisplayName, and the display names of its default units
    ''' (ImperialUnit, MetricUnit).
    ''' </summary>
    Public Function GetUnitDetailsForProperties(ByVal UnitCategory As DataTable) As DataTable
        Dim oIDs As New List(Of Object)
        If UnitCategory IsNot Nothing AndAlso UnitCategory.Columns.Contains("UnitCategory") Then
            For Each oRow As DataRow In UnitCategory.Rows
                If Not IsDBNull(oRow("UnitCategory")) AndAlso Not oIDs.Contains(CInt(oRow("UnitCategory"))) Then oIDs.Add(CInt(oRow("UnitCategory")))
            Next
        End If
        Return GetTable(oConn, "SELECT c.UnitCategoryID, c.CurrentUnitType, c.UnitIDImperial, c.UnitIDMetric, c.InternalName, c.DisplayName, " &
                        "ui.DisplayName AS ImperialUnit, um.DisplayName AS MetricUnit FROM UnitCategory c " &
                        "JOIN Unit ui ON ui.UnitID = c.UnitIDImperial JOIN Unit um ON um.UnitID = c.UnitIDMetric " &
                        "WHERE c.UnitCategoryID IN (" & InList(oIDs.Count) & ") ORDER BY c.UnitCategoryID", oIDs.ToArray())
    End Function

    Public Function GetUnitCategoryIDByInterName(ByVal InternalName As String) As Integer
        Return GetInteger(oConn, "SELECT UnitCategoryID FROM UnitCategory WHERE InternalName = ?", InternalName)
    End Function

    Public Function isUnitCategoryExists(ByVal CategoryName As String) As Boolean
        Return GetFlag(oConn, "SELECT COUNT(*) FROM UnitCategory WHERE InternalName = ? OR DisplayName = ?", CategoryName, CategoryName)
    End Function

    Public Function isUnitCategoryExists(ByVal CategoryID As Integer) As Boolean
        Return GetFlag(oConn, "SELECT COUNT(*) FROM UnitCategory WHERE UnitCategoryID = ?", CategoryID)
    End Function

    ''' <summary>
    ''' The ID of the category's default unit in the given unit system.
    ''' </summary>
    Public Function GetDefaultUnitID(ByVal UnitCategoryID As Integer, ByVal UnitType As Utilities.EnumUnitType) As Integer
        Return GetInteger(oConn, "SELECT CASE WHEN ? = ? THEN UnitIDImperial ELSE UnitIDMetric END FROM UnitCategory WHERE UnitCategoryID = ?",
                          CInt(UnitType), CInt(Utilities.EnumUnitType.Imperial), UnitCategoryID)
    End Function

    Private Const DefaultUnitSql As String = "SELECT u.DisplayName FROM UnitCategory c JOIN Unit u ON u.UnitID = CASE WHEN ? = ? THEN c.UnitIDImperial ELSE c.UnitIDMetric END WHERE "

    ''' <summary>
    ''' The display name of the category's default unit in the given unit system; the category
    ''' is named by its internal or display name.
    ''' </summary>
    Public Function GetDefaultUnit(ByVal CategoryName As String, ByVal UnitType As Utilities.EnumUnitType) As String
        Return GetText(oConn, DefaultUnitSql & "c.InternalName = ? OR c.DisplayName = ?", CInt(UnitType), CInt(Utilities.EnumUnitType.Imperial), CategoryName, CategoryName)
    End Function

    Public Function GetDefaultUnit(ByVal CategoryID As Integer, ByVal UnitType As Utilities.EnumUnitType) As String
        Return GetText(oConn, DefaultUnitSql & "c.UnitCategoryID = ?", CInt(UnitType), CInt(Utilities.EnumUnitType.Imperial), CategoryID)
    End Function

    ''' <summary>
    ''' Sets a category's default imperial and metric unit; False when the category is unknown.
    ''' </summary>
    Public Function SetDefaultUnit(ByVal CategoryID As Integer, ByVal ImperialUnitID As Integer, ByVal MetricUnitID As Integer) As Boolean
        Return Execute(oConn, "UPDATE UnitCategory SET UnitIDImperial = ?, UnitIDMetric = ? WHERE UnitCategoryID = ?", ImperialUnitID, MetricUnitID, CategoryID) > 0
    End Function

    ''' <summary>
    ''' The unit system the database keeps its values in (that of its unit categories).
    ''' </summary>
    Public Function GetCurrentDataUnitType() As Utilities.EnumUnitType
        Return CType(GetInteger(oConn, "SELECT CurrentUnitType FROM UnitCategory ORDER BY UnitCategoryID LIMIT 1"), Utilities.EnumUnitType)
    End Function

    Private Const UnitColumns As String = "SELECT u.UnitID, u.InternalName, u.DisplayName, u.UnitPrecision, u.UnitCategoryID, c.InternalName AS PropertyName FROM Unit u JOIN UnitCategory c ON c.UnitCategoryID = u.UnitCategoryID "

    ''' <summary>
    ''' Every unit: UnitID, InternalName, DisplayName, UnitPrecision, UnitCategoryID and its
    ''' category's internal name as PropertyName.
    ''' </summary>
    Public Function Units() As DataTable
        Return GetTable(oConn, UnitColumns & "ORDER BY u.UnitID")
    End Function

    ''' <summary>
    ''' Every unit with its precision (same columns as Units).
    ''' </summary>
    Public Function GetUnitWithUnitPrecision() As DataTable
        Return Units()
    End Function

    ''' <summary>
    ''' Every unit the database knows, with its category (same columns as Units).
    ''' </summary>
    Public Function GetAllPreviousUnits() As DataTable
        Return GetTable(oConn, UnitColumns & "ORDER BY c.UnitCategoryID, u.UnitID")
    End Function

    ''' <summary>
    ''' The units of one category (same columns as Units).
    ''' </summary>
    Public Function GetUnitsByCategoryID(ByVal CategoryID As Integer) As DataTable
        Return GetTable(oConn, UnitColumns & "WHERE u.UnitCategoryID = ? ORDER BY u.UnitID", CategoryID)
    End Function

    ''' <summary>
    ''' Every conversion factor: FromUnitID, ToUnitID, MultiplicationFactor.
    ''' </summary>
    Public Function UnitConversion() As DataTable
        Return GetTable(oConn, "SELECT FromUnitID, ToUnitID, MultiplicationFactor FROM UnitConversion")
    End Function

    ''' <summary>
    ''' The factor that takes a value from one unit to the other: 1 for the same unit, 0 when the
    ''' pair has none.
    ''' </summary>
    Public Function GetUnitConversionFactor(ByVal FromUnitID As Integer, ByVal ToUnitID As Integer) As Double
        If FromUnitID = ToUnitID Then Return 1
        Dim oFactor As Object = GetValue(oConn, "SELECT MultiplicationFactor FROM UnitConversion WHERE FromUnitID = ? AND ToUnitID = ?", FromUnitID, ToUnitID)
        Return If(oFactor Is Nothing, 0, CDbl(oFactor))
    End Function

    ''' <summary>
    ''' The ID of the unit of that display name (the unit text shown to the user).
    ''' </summary>
    Public Function GetUnitID(ByVal UnitStr As String) As Integer
        Return GetInteger(oConn, "SELECT UnitID FROM Unit WHERE DisplayName = ?", UnitStr)
    End Function

    Public Function GetUnitIDByInternalName(ByVal InternalName As String) As Integer
        Return GetInteger(oConn, "SELECT UnitID FROM Unit WHERE InternalName = ?", InternalName)
    End Function

    ''' <summary>
    ''' The internal name of the unit of that display name.
    ''' </summary>
    Public Function GetUnitInternalName(ByVal UnitStr As String) As String
        Return GetText(oConn, "SELECT InternalName FROM Unit WHERE DisplayName = ?", UnitStr)
    End Function

    Public Function GetUnitInternalName(ByVal UnitID As Integer) As String
        Return GetText(oConn, "SELECT InternalName FROM Unit WHERE UnitID = ?", UnitID)
    End Function

    ''' <summary>
    ''' The display name (unit text) of the unit of that ID.
    ''' </summary>
    Public Function GetUnitStr(ByVal UnitID As Integer) As String
        Return GetText(oConn, "SELECT DisplayName FROM Unit WHERE UnitID = ?", UnitID)
    End Function

    Public Function GetUnitDisplayName(ByVal InternalName As String) As String
        Return GetText(oConn, "SELECT DisplayName FROM Unit WHERE InternalName = ?", InternalName)
    End Function

    Public Function GetUnitPrecision(ByVal UnitID As Integer) As Integer
        Return GetInteger(oConn, "SELECT UnitPrecision FROM Unit WHERE UnitID = ?", UnitID)
    End Function

    Public Function GetUnitCatIDByUnitID(ByVal UnitID As Integer) As Integer
        Return GetInteger(oConn, "SELECT UnitCategoryID FROM Unit WHERE UnitID = ?", UnitID)
    End Function

    Public Function GetUnitCatInternalNameByUnitID(ByVal UnitID As Integer) As String
        Return GetText(oConn, "SELECT c.InternalName FROM Unit u JOIN UnitCategory c ON c.UnitCategoryID = u.UnitCategoryID WHERE u.UnitID = ?", UnitID)
    End Function

#End Region

#Region "Connection properties"

    Private Const ConnectionPropertyColumns As String = "SELECT p.PropertyID, p.InternalName, p.DisplayName, p.PropertyDataType, p.UnitCategory, p.SortKey, p.Displayable FROM Property p "

    ''' <summary>
    ''' The model properties of connection lines.
    ''' </summary>
    Public Function GetConnectionModelProperties() As DataTable
        Return GetTable(oConn, ConnectionPropertyColumns & "WHERE p.ObjectKind = 'Connection' AND NOT p.IsDesignProperty ORDER BY p.SortKey, p.PropertyID")
    End Function

    ''' <summary>
    ''' The design properties of connection lines.
    ''' </summary>
    Public Function GetConnectionDesignProperties() As DataTable
        Return GetTable(oConn, ConnectionPropertyColumns & "WHERE p.ObjectKind = 'Connection' AND p.IsDesignProperty ORDER BY p.SortKey, p.PropertyID")
    End Function

    Private Const LinkedToConnectionType As String = " AND p.PropertyID IN (SELECT l.PropertyID FROM ConnectionPropertyLink l WHERE l.ConnectionTypeID = 0 OR l.ConnectionTypeID IN " &
        "(SELECT ConnectionTypeID FROM ConnectionType WHERE InternalName = ? OR DisplayName = ?))"

    ''' <summary>
    ''' The model properties of connection lines linked to the connection type (by internal or
    ''' display name), or to every type (the link tables of Schema/HyDrawData.2.Connections.sql).
    ''' </summary>
    Public Function GetLinkedModelPropertiesToConnectionType(ByVal ConnectorType As String) As DataTable
        Return GetTable(oConn, ConnectionPropertyColumns & "WHERE p.ObjectKind = 'Connection' AND NOT p.IsDesignProperty" & LinkedToConnectionType & " ORDER BY p.SortKey, p.PropertyID", ConnectorType, ConnectorType)
    End Function

    ''' <summary>
    ''' The design properties of connection lines linked to the connection type, or to every type.
    ''' </summary>
    Public Function GetLinkedDesignPropertiesToConnectionType(ByVal ConnectorType As String) As DataTable
        Return GetTable(oConn, ConnectionPropertyColumns & "WHERE p.ObjectKind = 'Connection' AND p.IsDesignProperty" & LinkedToConnectionType & " ORDER BY p.SortKey, p.PropertyID", ConnectorType, ConnectorType)
    End Function

    ''' <summary>
    ''' Gives the connection types of the data database in the folder DataPath the line types of
    ''' ISO 1219-1: pilot, drain, control and flushing lines dashed, enclosure (boundary) lines
    ''' chain-dotted, every other (working) line continuous.
    ''' </summary>
    Public Sub UpdateConnectionLineAsperISO(ByVal DataPath As String)
        Using oData As OdbcConnection = OpenDataDatabaseIn(DataPath)
            Execute(oData, "UPDATE ConnectionType SET LineType = CASE " &
                    "WHEN lower(InternalName) LIKE '%pilot%' OR lower(InternalName) LIKE '%drain%' OR lower(InternalName) LIKE '%control%' OR lower(InternalName) LIKE '%flush%' THEN ? " &
                    "WHEN lower(InternalName) LIKE '%enclosure%' OR lower(InternalName) LIKE '%boundary%' THEN ? ELSE ? END", "DASHED", "DASHDOT", "CONTINUOUS")
        End Using
    End Sub

#End Region

End Class
