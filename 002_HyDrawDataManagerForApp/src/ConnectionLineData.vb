Imports HyDrawCAD2022_Utility
Imports HyDrawSystem

''' <summary>
''' Connection lines in the data database: connection types and how their lines are drawn,
''' physical line types, the connection properties and display properties linked to them, and the
''' pipe/tube catalogue. Values are in the database's units (each unit category's CurrentUnitType);
''' the caller converts them.
''' </summary>
Public Class ConnectionLineData
    Inherits KindPropertiesData

    ''' <summary>
    ''' Opens (or makes) the data database in DataPath. The last argument is the caller's mode and is
    ''' not used here.
    ''' </summary>
    Public Sub New(ByVal DataPath As String, ByVal oUtility As CUtility, ByVal iMode As Integer)
        MyBase.New("Connection")
        MyBase.oConn = OpenDataDatabaseIn(DataPath)
    End Sub

    ''' <summary>
    ''' The connection as part 004 reads it (CheckIfTableExists asks its GetSchema for a table);
    ''' inside this class it stands for the data database's connection.
    ''' </summary>
    Public Shadows ReadOnly Property oConn As SchemaConnection
        Get
            Return New SchemaConnection(MyBase.oConn)
        End Get
    End Property

    Private Const sConnectionTypeID As String = "(SELECT ConnectionTypeID FROM ConnectionType WHERE InternalName = ?)"
    Private Const sLineTypeID As String = "(SELECT LineTypeID FROM LineType WHERE LineType = ? OR InternalName = ?)"

    ''' <summary>
    ''' The connection's model (bDesign False) or design properties linked by ConnectionPropertyLink
    ''' rows that meet the condition.
    ''' </summary>
    Private Function LinkedSpecs(ByVal bDesign As Boolean, ByVal sCondition As String, ByVal ParamArray values() As Object) As Properties
        Return Specs("FROM Property p WHERE p.ObjectKind = 'Connection' AND p.IsDesignProperty = ? AND p.PropertyID IN (SELECT PropertyID FROM ConnectionPropertyLink WHERE " & sCondition & ") ORDER BY p.SortKey, p.PropertyID",
                     {CObj(If(bDesign, 1, 0))}.Concat(values).ToArray())
    End Function

    ''' <summary>
    ''' The properties of a connection type for a scope ("%" for every scope).
    ''' </summary>
    Private Function TypeSpecs(ByVal bDesign As Boolean, ByVal connectionTypeIntName As String, ByVal sScope As String) As Properties
        Return LinkedSpecs(bDesign, "ConnectionTypeID = " & sConnectionTypeID & " AND (Scope = '' OR Scope LIKE ?)", connectionTypeIntName, sScope)
    End Function

    ''' <summary>
    ''' The display properties (DisplayPropertyID, InternalName, DisplayName, IsVisible) linked by
    ''' ConnectionDisplayPropertyLink rows that meet the condition.
    ''' </summary>
    Private Function LinkedDisplay(ByVal sCondition As String, ByVal ParamArray values() As Object) As DataTable
        Return GetTable(oConn, "SELECT d.DisplayPropertyID, d.InternalName, d.DisplayName, MAX(l.IsVisible) AS IsVisible FROM ConnectionDisplayPropertyLink l JOIN DisplayProperty d ON d.DisplayPropertyID = l.DisplayPropertyID " &
                        "WHERE " & sCondition & " GROUP BY d.DisplayPropertyID, d.InternalName, d.DisplayName ORDER BY d.DisplayName", values)
    End Function

    Private Function TypeDisplay(ByVal ConnTypeID As Integer, ByVal sScope As String) As DataTable
        Return LinkedDisplay("l.ConnectionTypeID = ? AND (l.Scope = '' OR l.Scope LIKE ?)", ConnTypeID, sScope)
    End Function

    Public Function GetConnectionPropertiesForApps(ByVal connectionTypeIntName As String, ByVal UnitType As Integer) As Properties
        Return TypeSpecs(False, connectionTypeIntName, "%")
    End Function

    Public Function GetConnectionDesignPropertiesForApps(ByVal connectionTypeIntName As String, ByVal UnitType As Integer) As Properties
        Return TypeSpecs(True, connectionTypeIntName, "%")
    End Function

    Public Function GetConnectionModelPropertiesForAppsExternal(ByVal connectionTypeIntName As String, ByVal UnitType As Integer) As Properties
        Return TypeSpecs(False, connectionTypeIntName, "External")
    End Function

    Public Function GetConnectionModelPropertiesForAppsInternal(ByVal connectionTypeIntName As String, ByVal UnitType As Integer) As Properties
        Return TypeSpecs(False, connectionTypeIntName, "Internal")
    End Function

    Public Function GetConnectionModelPropertiesForAppsElectrical(ByVal connectionTypeIntName As String, ByVal UnitType As Integer) As Properties
        Return TypeSpecs(False, connectionTypeIntName, "Electrical")
    End Function

    Public Function GetConnectionDesignPropertiesForAppsExternal(ByVal connectionTypeIntName As String, ByVal UnitType As Integer) As Properties
        Return TypeSpecs(True, connectionTypeIntName, "External")
    End Function

    Public Function GetConnectionDesignPropertiesForAppsInternal(ByVal connectionTypeIntName As String, ByVal UnitType As Integer) As Properties
        Return TypeSpecs(True, connectionTypeIntName, "Internal")
    End Function

    Public Function GetConnectionDesignPropertiesForAppsNewElectrical(ByVal connectionTypeIntName As String, ByVal UnitType As Integer) As Properties
        Return TypeSpecs(True, connectionTypeIntName, "Electrical")
    End Function

    ''' <summary>
    ''' The model properties of a physical line type (as pipe, tube or hose).
    ''' </summary>
    Public Function GetConnectionModelPropertiesForPhysicalConnectionChanged(ByVal UnitType As Integer, ByVal LineType As String) As Properties
        Return LinkedSpecs(False, "LineTypeID = " & sLineTypeID, LineType, LineType)
    End Function

    Public Function GetConnectionDesignPropertiesForPhysicalConnectionChanged(ByVal UnitType As Integer, ByVal LineType As String) As Properties
        Return LinkedSpecs(True, "LineTypeID = " & sLineTypeID, LineType, LineType)
    End Function

    Public Function GetConnectionLinkedDisplayProperties(ByVal ConnTypeID As Integer) As DataTable
        Return TypeDisplay(ConnTypeID, "%")
    End Function

    Public Function GetConnectionLinkedDisplayPropertiesExternal(ByVal ConnTypeID As Integer) As DataTable
        Return TypeDisplay(ConnTypeID, "External")
    End Function

    Public Function GetConnectionLinkedDisplayPropertiesInternal(ByVal ConnTypeID As Integer) As DataTable
        Return TypeDisplay(ConnTypeID, "Internal")
    End Function

    Public Function GetConnectionLinkedDisplayPropertiesNewElectrical(ByVal ConnTypeID As Integer) As DataTable
        Return TypeDisplay(ConnTypeID, "Electrical")
    End Function

    ''' <summary>
    ''' The display properties of a connection type for a line type; where none are linked to that
    ''' line type, those for any line type (LineTypeID 0).
    ''' </summary>
    Public Function GetConnectionLinkedDisplayPropertiesPhysicalConnectionChanged(ByVal ConnTypeID As Integer, ByVal LineTypeID As Integer) As DataTable
        Return LinkedDisplay("l.ConnectionTypeID = ? AND l.LineTypeID = CASE WHEN EXISTS (SELECT 1 FROM ConnectionDisplayPropertyLink WHERE ConnectionTypeID = ? AND LineTypeID = ?) THEN ? ELSE 0 END",
                             ConnTypeID, ConnTypeID, LineTypeID, LineTypeID)
    End Function

    ''' <summary>
    ''' The display properties linked to a line type.
    ''' </summary>
    Public Function GetConnectionDisplayPropertiesPhysicalConnectionChanged(ByVal LineType As String) As DataTable
        Return LinkedDisplay("l.LineTypeID = " & sLineTypeID, LineType, LineType)
    End Function

    ''' <summary>
    ''' The connection type's row: ConnectionTypeID, InternalName, DisplayName, ApplicationID, Color,
    ''' LineType, LineWeight, LineLayer.
    ''' </summary>
    Public Function GetConnectionTypeData(ByVal internalName As String) As DataTable
        Return GetTable(oConn, "SELECT * FROM ConnectionType WHERE InternalName = ?", internalName)
    End Function

    ''' <summary>
    ''' Every connection type (columns as GetConnectionTypeData).
    ''' </summary>
    Public Function GetConnectionTypes(ByVal UnitType As Integer) As DataTable
        Return GetTable(oConn, "SELECT * FROM ConnectionType ORDER BY DisplayName")
    End Function

    Public Function GetConnectionInternalName(ByVal displayName As String) As String
        Return GetText(oConn, "SELECT InternalName FROM ConnectionType WHERE DisplayName = ?", displayName)
    End Function

    Public Function GetConnectionDisplayName(ByVal ConnInternalName As String) As String
        Return GetText(oConn, "SELECT DisplayName FROM ConnectionType WHERE InternalName = ?", ConnInternalName)
    End Function

    Public Function GetConnectionTypeID(ByVal InternalName As String) As Integer
        Return GetInteger(oConn, "SELECT ConnectionTypeID FROM ConnectionType WHERE InternalName = ?", InternalName)
    End Function

    ''' <summary>
    ''' Sets how lines of a connection type of the application are drawn, and its name.
    ''' </summary>
    Public Function UpdateConnectionLine(ByVal internalName As String, ByVal ConnectionName As String, ByVal colorStr As String, ByVal lineType As String, ByVal lineWeight As Double, ByVal LineLayer As String, ByVal ApplicationID As Integer) As Boolean
        Return Execute(oConn, "UPDATE ConnectionType SET DisplayName = ?, Color = ?, LineType = ?, LineWeight = ?, LineLayer = ? WHERE InternalName = ? AND IFNULL(ApplicationID, ?) = ?",
                       ConnectionName, colorStr, lineType, lineWeight, LineLayer, internalName, ApplicationID, ApplicationID) > 0
    End Function

    ''' <summary>
    ''' The physical line types: LineTypeID, InternalName, LineType.
    ''' </summary>
    Public Function GetLineTyes() As DataTable
        Return GetTable(oConn, "SELECT LineTypeID, InternalName, LineType FROM LineType ORDER BY LineTypeID")
    End Function

    Public Function GetLineTypeID(ByVal LineType As String) As Integer
        Return GetInteger(oConn, "SELECT LineTypeID FROM LineType WHERE LineType = ? OR InternalName = ?", LineType, LineType)
    End Function

    Public Function GetLineTypeInternalName(ByVal LineType As String) As String
        Return GetText(oConn, "SELECT InternalName FROM LineType WHERE LineType = ? OR InternalName = ?", LineType, LineType)
    End Function

    Public Function IsConnTypeLinkedToPhysicalConnectionType(ByVal ConnTypeID As String, ByVal LineTypeID As Integer) As Boolean
        Return GetValue(oConn, "SELECT 1 FROM ConnectionTypeLineType WHERE ConnectionTypeID = ? AND LineTypeID = ?", CInt(ConnTypeID), LineTypeID) IsNot Nothing
    End Function

    ''' <summary>
    ''' The materials of the catalogue's lines of a line type.
    ''' </summary>
    Public Function GetPipeOrTubeMaterials(ByVal LineType As String) As DataTable
        Return GetTable(oConn, "SELECT DISTINCT Material FROM PipeTube WHERE LineTypeID = " & sLineTypeID & " ORDER BY Material", LineType, LineType)
    End Function

    ''' <summary>
    ''' The catalogue query of a line type and material (empty for any): LineID, a column per
    ''' property (named by internal name), DataSheet last.
    ''' </summary>
    Private Function PipeTubeQuery(ByVal LineType As String, ByVal Material As String, ByVal oProperties As IEnumerable(Of DataRow), ByRef oValues As List(Of Object)) As String
        Dim oColumns As New List(Of String)
        oValues = New List(Of Object)
        For Each oRow As DataRow In oProperties
            oColumns.Add("(SELECT Value FROM PipeTubeValue v WHERE v.LineID = t.LineID AND v.PropertyID = ?) AS """ & oRow("InternalName").ToString().Replace("""", """""") & """")
            oValues.Add(oRow("PropertyID"))
        Next
        oValues.AddRange({LineType, LineType, If(Material, ""), Material})
        Return "SELECT t.LineID, " & String.Join(", ", oColumns.Concat({"t.DataSheet"})) & " FROM PipeTube t WHERE t.LineTypeID = " & sLineTypeID & " AND (? = '' OR t.Material = ?)"
    End Function

    Private Function LineTypeProperties(ByVal LineType As String) As IEnumerable(Of DataRow)
        Return GetTable(oConn, "SELECT p.PropertyID, p.InternalName FROM Property p WHERE p.ObjectKind = 'Connection' AND p.IsDesignProperty = 0 AND p.PropertyID IN " &
                        "(SELECT PropertyID FROM ConnectionPropertyLink WHERE LineTypeID = " & sLineTypeID & ") ORDER BY p.SortKey, p.PropertyID", LineType, LineType).Rows.Cast(Of DataRow)
    End Function

    ''' <summary>
    ''' The catalogue's lines of a line type and material with the line type's model properties.
    ''' </summary>
    Public Function GetPipesOrTubes(ByVal LineType As String, ByVal Material As String) As DataTable
        Dim oValues As List(Of Object) = Nothing
        Dim sQuery As String = PipeTubeQuery(LineType, Material, LineTypeProperties(LineType), oValues)
        Return GetTable(oConn, sQuery & " ORDER BY t.LineID", oValues.ToArray())
    End Function

    ''' <summary>
    ''' The same, with the properties named (connection model properties; other names are left out).
    ''' </summary>
    Public Function GetPipesOrTubes(ByVal LineType As String, ByVal Material As String, ByVal oProperties() As String) As DataTable
        Dim oRows As New List(Of DataRow)
        For Each sName As String In oProperties
            Dim oRow() As DataRow = GetTable(oConn, "SELECT PropertyID, InternalName FROM Property WHERE ObjectKind = 'Connection' AND IsDesignProperty = 0 AND InternalName = ?", sName).Select()
            If oRow.Length > 0 Then oRows.Add(oRow(0))
        Next
        Dim oValues As List(Of Object) = Nothing
        Dim sQuery As String = PipeTubeQuery(LineType, Material, oRows, oValues)
        Return GetTable(oConn, sQuery & " ORDER BY t.LineID", oValues.ToArray())
    End Function

    ''' <summary>
    ''' The catalogue's lines of a line type and material whose inside diameter (ID) and rated
    ''' pressure (RatedPressure), given in the unit system UnitType, are at least those asked for,
    ''' smallest first.
    ''' </summary>
    Public Function SelectPipeOrTubeByPressureAndIDForApps(ByVal LineType As String, ByVal Material As String, ByVal ID As Double, ByVal pressure As Double, ByVal UnitType As Integer) As DataTable
        Dim oValues As List(Of Object) = Nothing
        Dim sQuery As String = PipeTubeQuery(LineType, Material, LineTypeProperties(LineType), oValues)
        oValues.Add(DatabaseValue("ID", ID, UnitType))
        oValues.Add(DatabaseValue("RatedPressure", pressure, UnitType))
        Return GetTable(oConn, "SELECT * FROM (" & sQuery & ") WHERE CAST(""ID"" AS REAL) >= ? AND CAST(""RatedPressure"" AS REAL) >= ? ORDER BY CAST(""ID"" AS REAL), CAST(""RatedPressure"" AS REAL)", oValues.ToArray())
    End Function

    ''' <summary>
    ''' A value of the connection property given in the unit system UnitType, in the database's.
    ''' </summary>
    Private Function DatabaseValue(ByVal InternalName As String, ByVal dValue As Double, ByVal UnitType As Integer) As Double
        Dim iCategory As Integer = GetPropertyUnitCategoryID(InternalName)
        Dim iStored As Integer = GetInteger(oConn, "SELECT CurrentUnitType FROM UnitCategory WHERE UnitCategoryID = ?", iCategory)
        Return Double.Parse(UnitValues.ConvertValue(oConn, "", dValue.ToString(Globalization.CultureInfo.InvariantCulture), iCategory, UnitType, iStored), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The value of one property (named by internal name) of a catalogue line.
    ''' </summary>
    Public Function GetValueOfOtherProperties(ByVal TableName As String, ByVal LineID As Integer) As Object
        Return GetValue(oConn, "SELECT v.Value FROM PipeTubeValue v JOIN Property p ON p.PropertyID = v.PropertyID WHERE p.ObjectKind = 'Connection' AND p.InternalName = ? AND v.LineID = ?", TableName, LineID)
    End Function

    ''' <summary>
    ''' The connection model properties shown in the connection form: PropertyID, InternalName,
    ''' DisplayName, PropertyDataType, UnitCategory.
    ''' </summary>
    Public Function GetDisplayableModelProperties() As DataTable
        Return GetTable(oConn, "SELECT PropertyID, InternalName, DisplayName, PropertyDataType, UnitCategory FROM Property WHERE ObjectKind = 'Connection' AND IsDesignProperty = 0 AND Displayable = 1 ORDER BY SortKey, PropertyID")
    End Function

    Public Function GetDisplayableDesignProperties() As DataTable
        Return GetTable(oConn, "SELECT PropertyID, InternalName, DisplayName, PropertyDataType, UnitCategory FROM Property WHERE ObjectKind = 'Connection' AND IsDesignProperty = 1 AND Displayable = 1 ORDER BY SortKey, PropertyID")
    End Function

    ''' <summary>
    ''' InternalName and UnitCategory of every connection property.
    ''' </summary>
    Public Function GetUnitCategorywithInternalName() As DataTable
        Return GetTable(oConn, "SELECT InternalName, MAX(UnitCategory) AS UnitCategory FROM Property WHERE ObjectKind = 'Connection' GROUP BY InternalName")
    End Function

End Class

''' <summary>
''' A connection to a data manager's database whose GetSchema answers the "Tables" collection
''' from the database's own catalogue (Mono's ODBC connection does not implement GetSchema).
''' </summary>
Public Class SchemaConnection

    Private ReadOnly oConnection As Odbc.OdbcConnection

    Friend Sub New(ByVal oConnection As Odbc.OdbcConnection)
        Me.oConnection = oConnection
    End Sub

    Public Shared Widening Operator CType(ByVal oSchema As SchemaConnection) As Odbc.OdbcConnection
        Return oSchema.oConnection
    End Operator

    ''' <summary>
    ''' The tables (TABLE_NAME) that meet the restrictions {catalog, schema, table name, table
    ''' type}; only the table name restricts here.
    ''' </summary>
    Public Function GetSchema(ByVal collectionName As String, ByVal restrictionValues As String()) As DataTable
        Dim sName As String = If(restrictionValues IsNot Nothing AndAlso restrictionValues.Length > 2, restrictionValues(2), Nothing)
        Return GetTable(oConnection, "SELECT name AS TABLE_NAME, 'TABLE' AS TABLE_TYPE FROM sqlite_master WHERE type = 'table' AND (? IS NULL OR name = ?)", sName, sName)
    End Function

End Class
