Imports System.Data.Odbc
Imports System.IO
Imports HyDrawCAD2022_Utility
Imports HyDrawSystem

''' <summary>
''' The sub-systems catalogue (SubSystems.db in SubSystemDataPath): sub-systems with their
''' mandatory properties (model code, description, manufacturer, category, application, drawing)
''' and their optional properties, categories, manufacturers and master lists. Units, data types and
''' applications come from the data database, attached as "HyData".
''' </summary>
Public Class SubSystemsData
    Inherits OdbcDataManager

    ''' <summary>
    ''' The base query of the sub-system lists: one row a sub-system with its mandatory properties.
    ''' </summary>
    Private Const sSubSystems As String = "SELECT s.SubSystemID, s.DrawingName, s.ModelCode, s.Description, m.Manufacturer, c.Category, s.ApplicationID, a.ApplicationName AS Application " &
        "FROM SubSystem s LEFT JOIN Manufacturer m ON m.ManufacturerID = s.ManufacturerID LEFT JOIN SubSystemCategory c ON c.CategoryID = s.CategoryID " &
        "LEFT JOIN HyData.Application a ON a.ApplicationID = s.ApplicationID "

    ''' <summary>
    ''' Opens (or makes) the sub-systems database in SubSystemDataPath and attaches the data database
    ''' in DataPath. The last argument is the caller's mode and is not used here.
    ''' </summary>
    Public Sub New(ByVal SubSystemDataPath As String, ByVal DataPath As String, ByVal oUtility As CUtility, ByVal iMode As Integer)
        oConn = OpenWithDataDatabase(Path.Combine(SubSystemDataPath, "SubSystems.db"), "SubSystems", DataPath)
    End Sub

    Private Function PropertyID(ByVal InternalName As String) As Integer
        Return GetInteger(oConn, "SELECT PropertyID FROM SubSystemProperty WHERE InternalName = ?", InternalName)
    End Function

    Private Function ManufacturerID(ByVal Manufacturer As String) As Object
        If Manufacturer = String.Empty Then Return Nothing
        Execute(oConn, "INSERT OR IGNORE INTO Manufacturer (Manufacturer) VALUES (?)", Manufacturer)
        Return GetValue(oConn, "SELECT ManufacturerID FROM Manufacturer WHERE Manufacturer = ?", Manufacturer)
    End Function

    Private Function CategoryIDOf(ByVal Category As String) As Object
        Return GetValue(oConn, "SELECT CategoryID FROM SubSystemCategory WHERE Category = ?", Category)
    End Function

    Private Function ApplicationIDOf(ByVal Application As String) As Object
        Return GetValue(oConn, "SELECT ApplicationID FROM HyData.Application WHERE ApplicationName = ?", Application)
    End Function

    ''' <summary>
    ''' The name of a table or column of this database exactly as the schema spells it, so that it
    ''' can stand in SQL; an error when there is none.
    ''' </summary>
    Private Function SchemaName(ByVal TableName As String, Optional ByVal ColumnName As String = Nothing) As String
        Dim sTable As Object = GetValue(oConn, "SELECT name FROM main.sqlite_master WHERE type = 'table' AND name = ? COLLATE NOCASE", TableName)
        If sTable Is Nothing Then Throw New ArgumentException("No table " & TableName)
        If ColumnName Is Nothing Then Return sTable.ToString()
        For Each oRow As DataRow In GetTable(oConn, "PRAGMA main.table_info(" & sTable.ToString() & ")").Rows
            If String.Equals(oRow("name").ToString(), ColumnName, StringComparison.OrdinalIgnoreCase) Then Return oRow("name").ToString()
        Next
        Throw New ArgumentException("No column " & ColumnName & " in " & TableName)
    End Function

    Private Function ConvertValue(ByVal sValue As String, ByVal UnitCategoryID As Integer, ByVal FromUnitType As Integer, ByVal ToUnitType As Integer) As String
        Return UnitValues.ConvertValue(oConn, "HyData.", sValue, UnitCategoryID, FromUnitType, ToUnitType)
    End Function

    Public Function GetCategoryID(ByVal CategoryName As String) As Integer
        Return CInt(If(CategoryIDOf(CategoryName), 0))
    End Function

    ''' <summary>
    ''' The categories: CategoryID, Category.
    ''' </summary>
    Public Function GetCategory() As DataTable
        Return GetTable(oConn, "SELECT CategoryID, Category FROM SubSystemCategory ORDER BY Category")
    End Function

    ''' <summary>
    ''' The sub-systems that match the filters (empty filters match all; the model code is matched
    ''' as a beginning) and up to three property filters, with their optional properties as columns
    ''' named by internal name; values are in the database's units.
    ''' </summary>
    Public Function SearchSubSystemsForCAD(ByVal CategoryName As String, ByVal manufacturer As String, ByVal modelCode As String, ByVal ApplicationID As Integer, ByVal UnitType As Integer,
                                           ByVal param1 As String, ByVal param1value1 As String, ByVal param1value2 As String, ByVal param2 As String, ByVal param2value1 As String, ByVal param2value2 As String,
                                           ByVal param3 As String, ByVal param3value1 As String, ByVal param3value2 As String) As DataTable
        Dim oTable As DataTable = GetSubSystems(CategoryName, manufacturer, modelCode, ApplicationID, GetCurrentDataUnitType())
        Dim iDataUnit As Integer = GetCurrentDataUnitType()
        For Each oFilter As String() In {New String() {param1, param1value1, param1value2}, New String() {param2, param2value1, param2value2}, New String() {param3, param3value1, param3value2}}
            If String.IsNullOrEmpty(oFilter(0)) Then Continue For
            Dim iCategory As Integer = GetPropertyUnitCategoryID(oFilter(0))
            FilterDataByPropertyValue(oTable, oFilter(0), ConvertValue(oFilter(1), iCategory, UnitType, iDataUnit), ConvertValue(oFilter(2), iCategory, UnitType, iDataUnit))
        Next
        Return oTable
    End Function

    Public Function GetInternalName(ByVal PropertyID As Integer) As String
        Return GetText(oConn, "SELECT InternalName FROM SubSystemProperty WHERE PropertyID = ?", PropertyID)
    End Function

    Public Function GetInternalName(ByVal DisplayName As String) As String
        Return GetText(oConn, "SELECT InternalName FROM SubSystemProperty WHERE DisplayName = ?", DisplayName)
    End Function

    ''' <summary>
    ''' The property definitions used with an application (Hydraulic, Pneumatic or Electrical).
    ''' </summary>
    Public Function GetProperties(ByVal Apllication As String) As DataTable
        Return GetTable(oConn, "SELECT * FROM SubSystemProperty WHERE CASE lower(?) WHEN 'hydraulic' THEN UsedWithHydraulic WHEN 'pneumatic' THEN UsedWithPneumatic WHEN 'electrical' THEN UsedWithElectrical ELSE 1 END = 1 ORDER BY SortKey, PropertyID", Apllication)
    End Function

    ''' <summary>
    ''' Every property definition: PropertyID, InternalName, DisplayName, DataTypeID, UnitCategoryID,
    ''' SortKey, IsMandatory and the three application flags.
    ''' </summary>
    Public Function GetProperties() As DataTable
        Return GetTable(oConn, "SELECT * FROM SubSystemProperty ORDER BY SortKey, PropertyID")
    End Function

    ''' <summary>
    ''' One sub-system as one row: its mandatory properties and its optional ones as columns named by
    ''' internal name, values in the database's units.
    ''' </summary>
    Public Function GetSubSystemProperties(ByVal subsystemId As String) As DataTable
        Dim oTable As DataTable = GetTable(oConn, sSubSystems & "WHERE s.SubSystemID = ?", CInt(subsystemId))
        PopulateOptionalProperties(oTable)
        Return oTable
    End Function

    ''' <summary>
    ''' The manufacturers that sub-systems use.
    ''' </summary>
    Public Function GetManufacturers() As DataTable
        Return GetTable(oConn, "SELECT DISTINCT m.Manufacturer FROM Manufacturer m JOIN SubSystem s ON s.ManufacturerID = m.ManufacturerID ORDER BY m.Manufacturer")
    End Function

    ''' <summary>
    ''' The display name with the unit of unitType in braces for a property with units, "Name {bar}".
    ''' </summary>
    Public Function GetPropertyDisplayName(ByVal InternalName As String, ByVal unitType As Integer) As String
        Dim sName As String = GetPropertyDisplayName(InternalName)
        Dim sUnit As String = GetPropertyUnits(InternalName, unitType)
        Return If(sUnit = String.Empty, sName, sName & " {" & sUnit & "}")
    End Function

    Public Function GetPropertyDisplayName(ByVal internalname As String) As String
        Return GetText(oConn, "SELECT DisplayName FROM SubSystemProperty WHERE InternalName = ?", internalname)
    End Function

    ''' <summary>
    ''' The display name of the property's unit in the unit system UnitType (1 imperial, else
    ''' metric); empty for a property without units.
    ''' </summary>
    Public Function GetPropertyUnits(ByVal InternalName As String, ByVal UnitType As Integer) As String
        Return GetText(oConn, "SELECT u.DisplayName FROM SubSystemProperty p JOIN HyData.UnitCategory c ON c.UnitCategoryID = p.UnitCategoryID " &
                    "JOIN HyData.Unit u ON u.UnitID = CASE WHEN ? = 1 THEN c.UnitIDImperial ELSE c.UnitIDMetric END WHERE p.InternalName = ?", UnitType, InternalName)
    End Function

    Public Function GetDrawingName(ByVal SubSystemID As Integer) As String
        Return GetText(oConn, "SELECT DrawingName FROM SubSystem WHERE SubSystemID = ?", SubSystemID)
    End Function

    ''' <summary>
    ''' Adds a value to a property's master list (Manufacturer and Category have their own tables).
    ''' </summary>
    Public Function InsertMasterPropertyValue(ByVal internalName As String, ByVal PropertyValue As String) As Boolean
        Select Case internalName
            Case "Manufacturer" : Return Execute(oConn, "INSERT OR IGNORE INTO Manufacturer (Manufacturer) VALUES (?)", PropertyValue) > 0
            Case "Category" : Return AddCategory(PropertyValue)
        End Select
        Return Execute(oConn, "INSERT OR IGNORE INTO MasterPropertyValue (PropertyID, Value) SELECT PropertyID, ? FROM SubSystemProperty WHERE InternalName = ?", PropertyValue, internalName) > 0
    End Function

    Public Function DeletePropertyValueFromMaster(ByVal internalName As String, ByVal valueData As String) As Boolean
        Select Case internalName
            Case "Manufacturer" : Return Execute(oConn, "DELETE FROM Manufacturer WHERE Manufacturer = ?", valueData) > 0
            Case "Category" : Return Execute(oConn, "DELETE FROM SubSystemCategory WHERE Category = ?", valueData) > 0
        End Select
        Return Execute(oConn, "DELETE FROM MasterPropertyValue WHERE Value = ? AND PropertyID = (SELECT PropertyID FROM SubSystemProperty WHERE InternalName = ?)", valueData, internalName) > 0
    End Function

    ''' <summary>
    ''' Renames a master-list value, and the value wherever sub-systems use it.
    ''' </summary>
    Public Function UpdateMasterPropertyValue(ByVal internalName As String, ByVal oldPropertyValue As String, ByVal newPropertyValue As String) As Boolean
        Select Case internalName
            Case "Manufacturer" : Return Execute(oConn, "UPDATE Manufacturer SET Manufacturer = ? WHERE Manufacturer = ?", newPropertyValue, oldPropertyValue) > 0
            Case "Category" : Return UpdateCategory(oldPropertyValue, newPropertyValue)
        End Select
        Dim iProperty As Integer = PropertyID(internalName)
        Execute(oConn, "UPDATE SubSystemPropertyValue SET Value = ? WHERE PropertyID = ? AND Value = ?", newPropertyValue, iProperty, oldPropertyValue)
        Return Execute(oConn, "UPDATE MasterPropertyValue SET Value = ? WHERE PropertyID = ? AND Value = ?", newPropertyValue, iProperty, oldPropertyValue) > 0
    End Function

    Public Function AddCategory(ByVal CategoryName As String) As Boolean
        Return Execute(oConn, "INSERT OR IGNORE INTO SubSystemCategory (Category) VALUES (?)", CategoryName) > 0
    End Function

    Public Function UpdateCategory(ByVal CategoryID As Integer, ByVal CategoryName As String) As Boolean
        Return Execute(oConn, "UPDATE SubSystemCategory SET Category = ? WHERE CategoryID = ?", CategoryName, CategoryID) > 0
    End Function

    Public Function UpdateCategory(ByVal OldName As String, ByVal NewName As String) As Boolean
        Return Execute(oConn, "UPDATE SubSystemCategory SET Category = ? WHERE Category = ?", NewName, OldName) > 0
    End Function

    ''' <summary>
    ''' Changes a property definition, or adds it when the internal name is new.
    ''' </summary>
    Public Function UpdateProperty(ByVal InternalName As String, ByVal DisplayName As String, ByVal dataType As Integer, ByVal UnitCategoryId As Integer, ByVal UsedWithHydraulic As Boolean, ByVal UsedWithPneumatic As Boolean, ByVal UsedWithElectrical As Boolean) As Boolean
        Dim oFlags() As Object = {DisplayName, dataType, UnitCategoryId, If(UsedWithHydraulic, 1, 0), If(UsedWithPneumatic, 1, 0), If(UsedWithElectrical, 1, 0), InternalName}
        If Execute(oConn, "UPDATE SubSystemProperty SET DisplayName = ?, DataTypeID = ?, UnitCategoryID = ?, UsedWithHydraulic = ?, UsedWithPneumatic = ?, UsedWithElectrical = ? WHERE InternalName = ?", oFlags) > 0 Then Return True
        Return Execute(oConn, "INSERT INTO SubSystemProperty (DisplayName, DataTypeID, UnitCategoryID, UsedWithHydraulic, UsedWithPneumatic, UsedWithElectrical, InternalName, SortKey) " &
                       "VALUES (?, ?, ?, ?, ?, ?, ?, (SELECT IFNULL(MAX(SortKey), 0) + 1 FROM SubSystemProperty))", oFlags) > 0
    End Function

    Public Function UpdateSortKey(ByVal InternalName As String, ByVal sortKey As Integer) As Boolean
        Return Execute(oConn, "UPDATE SubSystemProperty SET SortKey = ? WHERE InternalName = ?", sortKey, InternalName) > 0
    End Function

    ''' <summary>
    ''' Deletes a category that no sub-system uses.
    ''' </summary>
    Public Function DeleteCategory(ByVal CategoryID As Integer) As Boolean
        Return Execute(oConn, "DELETE FROM SubSystemCategory WHERE CategoryID = ? AND NOT EXISTS (SELECT 1 FROM SubSystem WHERE CategoryID = ?)", CategoryID, CategoryID) > 0
    End Function

    ''' <summary>
    ''' Deletes a sub-system with its property values.
    ''' </summary>
    Public Function DeleteSubSystem(ByVal subsystemID As Integer) As Boolean
        Execute(oConn, "DELETE FROM SubSystemPropertyValue WHERE SubSystemID = ?", subsystemID)
        Return Execute(oConn, "DELETE FROM SubSystem WHERE SubSystemID = ?", subsystemID) > 0
    End Function

    ''' <summary>
    ''' Deletes a sub-system and its drawing's folder SymbolLibraryPath\SymbolLibrary\Symbols\drawing.
    ''' </summary>
    Public Function DeleteSubSystemFolder(ByVal subsystemID As Integer, ByVal SymbolLibraryPath As String, ByVal SymbolLibrary As String) As Boolean
        Dim sDrawing As String = GetDrawingName(subsystemID)
        Dim sFolder As String = Path.Combine(SymbolLibraryPath, SymbolLibrary, "Symbols", sDrawing)
        If sDrawing <> String.Empty AndAlso Directory.Exists(sFolder) Then Directory.Delete(sFolder, True)
        Return DeleteSubSystem(subsystemID)
    End Function

    ''' <summary>
    ''' Adds a sub-system from its mandatory properties; the manufacturer joins its master list.
    ''' </summary>
    Public Function AddSubSystem(ByVal DrawingName As String, ByVal Category As String, ByVal ModelCode As String, ByVal Description As String, ByVal Manufacturer As String, ByVal Application As String) As Boolean
        Return Execute(oConn, "INSERT INTO SubSystem (DrawingName, CategoryID, ModelCode, Description, ManufacturerID, ApplicationID) VALUES (?, ?, ?, ?, ?, ?)",
                       DrawingName, CategoryIDOf(Category), ModelCode, Description, ManufacturerID(Manufacturer), ApplicationIDOf(Application)) > 0
    End Function

    ''' <summary>
    ''' The ID of the row of a master table (Manufacturer, SubSystemCategory) whose column holds the
    ''' value; 0 when there is none.
    ''' </summary>
    Public Function GetMasterPropertyID(ByVal PropertyTableName As String, ByVal columnName As String, ByVal propertyData As String) As Integer
        Dim sTable As String = SchemaName(PropertyTableName)
        Dim sKey As String = GetTable(oConn, "PRAGMA main.table_info(" & sTable & ")").Select("pk = 1")(0)("name").ToString()
        Return GetInteger(oConn, "SELECT " & sKey & " FROM " & sTable & " WHERE " & SchemaName(sTable, columnName) & " = ?", propertyData)
    End Function

    ''' <summary>
    ''' Sets a mandatory property (ModelCode, Description, DrawingName, Manufacturer, Category,
    ''' Application) of a sub-system.
    ''' </summary>
    Public Function UpdateMandatoryProperty(ByVal PropertyInternalName As String, ByVal subsystemID As String, ByVal Value As String) As Boolean
        Select Case PropertyInternalName
            Case "Manufacturer" : Return Execute(oConn, "UPDATE SubSystem SET ManufacturerID = ? WHERE SubSystemID = ?", ManufacturerID(Value), CInt(subsystemID)) > 0
            Case "Category" : Return Execute(oConn, "UPDATE SubSystem SET CategoryID = ? WHERE SubSystemID = ?", CategoryIDOf(Value), CInt(subsystemID)) > 0
            Case "Application" : Return Execute(oConn, "UPDATE SubSystem SET ApplicationID = ? WHERE SubSystemID = ?", ApplicationIDOf(Value), CInt(subsystemID)) > 0
        End Select
        Return Execute(oConn, "UPDATE SubSystem SET " & SchemaName("SubSystem", PropertyInternalName) & " = ? WHERE SubSystemID = ?", Value, CInt(subsystemID)) > 0
    End Function

    ''' <summary>
    ''' Sets an optional property's value for a sub-system (in the database's units).
    ''' </summary>
    Public Function UpdateOptionalProperty(ByVal InternalName As String, ByVal SubSystemID As String, ByVal Value As String) As Boolean
        Return Execute(oConn, "INSERT OR REPLACE INTO SubSystemPropertyValue (SubSystemID, PropertyID, Value) SELECT ?, PropertyID, ? FROM SubSystemProperty WHERE InternalName = ?", CInt(SubSystemID), Value, InternalName) > 0
    End Function

    Public Function DeleteOptionalProperty(ByVal InternalName As String, ByVal SubSystemID As String) As Boolean
        Return Execute(oConn, "DELETE FROM SubSystemPropertyValue WHERE SubSystemID = ? AND PropertyID = (SELECT PropertyID FROM SubSystemProperty WHERE InternalName = ?)", CInt(SubSystemID), InternalName) > 0
    End Function

    Public Function IsPropertyExist(ByVal DisplayName As String) As Boolean
        Return GetFlag(oConn, "SELECT 1 FROM SubSystemProperty WHERE DisplayName = ?", DisplayName)
    End Function

    Public Function IsSubSysPropertyExist(ByVal InternalName As String) As Boolean
        Return GetFlag(oConn, "SELECT 1 FROM SubSystemProperty WHERE InternalName = ?", InternalName)
    End Function

    Public Function IsCategoryExist(ByVal CategoryName As String) As Boolean
        Return GetFlag(oConn, "SELECT 1 FROM SubSystemCategory WHERE Category = ?", CategoryName)
    End Function

    Public Function IsModelCodeExist(ByVal modelcode As String) As Boolean
        Return GetFlag(oConn, "SELECT 1 FROM SubSystem WHERE ModelCode = ?", modelcode)
    End Function

    ''' <summary>
    ''' True when a sub-system has the value for the property.
    ''' </summary>
    Public Function IsMasterPropValueUsed(ByVal PropertyName As String, ByVal Value As String) As Boolean
        Select Case PropertyName
            Case "Manufacturer" : Return GetFlag(oConn, "SELECT 1 FROM SubSystem s JOIN Manufacturer m ON m.ManufacturerID = s.ManufacturerID WHERE m.Manufacturer = ?", Value)
            Case "Category" : Return IsCategoryUsed(Value)
        End Select
        Return GetFlag(oConn, "SELECT 1 FROM SubSystemPropertyValue v JOIN SubSystemProperty p ON p.PropertyID = v.PropertyID WHERE p.InternalName = ? AND v.Value = ?", PropertyName, Value)
    End Function

    Public Function IsCategoryUsed(ByVal CategoryName As String) As Boolean
        Return GetFlag(oConn, "SELECT 1 FROM SubSystem s JOIN SubSystemCategory c ON c.CategoryID = s.CategoryID WHERE c.Category = ?", CategoryName)
    End Function

    Public Function GetPropertyUnitCategoryID(ByVal InternalName As String) As Integer
        Return GetInteger(oConn, "SELECT UnitCategoryID FROM SubSystemProperty WHERE InternalName = ?", InternalName)
    End Function

    Public Function GetPropertyDataTypeID(ByVal InternalName As String) As Integer
        Return GetInteger(oConn, "SELECT DataTypeID FROM SubSystemProperty WHERE InternalName = ?", InternalName)
    End Function

    ''' <summary>
    ''' The unit system the stored values are in (0 metric, 1 imperial).
    ''' </summary>
    Public Function GetCurrentDataUnitType() As Integer
        Return GetInteger(oConn, "SELECT CurrentUnitType FROM SubSystemSetting")
    End Function

    ''' <summary>
    ''' Puts the stored values into the unit system unitType: each value of a property with units is
    ''' converted from the old system's unit of its category to the new one's.
    ''' </summary>
    Public Function SetCurrentUnit(ByVal unitType As Integer) As Boolean
        Dim iOld As Integer = GetCurrentDataUnitType()
        If iOld = unitType Then Return True
        For Each oRow As DataRow In GetTable(oConn, "SELECT v.SubSystemID, v.PropertyID, v.Value, p.UnitCategoryID FROM SubSystemPropertyValue v JOIN SubSystemProperty p ON p.PropertyID = v.PropertyID WHERE p.UnitCategoryID > 0").Rows
            Execute(oConn, "UPDATE SubSystemPropertyValue SET Value = ? WHERE SubSystemID = ? AND PropertyID = ?", ConvertValue(oRow("Value").ToString(), CInt(oRow("UnitCategoryID")), iOld, unitType), oRow("SubSystemID"), oRow("PropertyID"))
        Next
        Return Execute(oConn, "UPDATE SubSystemSetting SET CurrentUnitType = ?", unitType) > 0
    End Function

    ''' <summary>
    ''' True when the master table's column holds the value.
    ''' </summary>
    Public Function IsMasterPropertyValueExists(ByVal TableName As String, ByVal FiledName As String, ByVal Value As String) As Boolean
        Dim sTable As String = SchemaName(TableName)
        Return GetFlag(oConn, "SELECT 1 FROM " & sTable & " WHERE " & SchemaName(sTable, FiledName) & " = ?", Value)
    End Function

    ''' <summary>
    ''' The ID of the sub-system with the model code ("0" when there is none).
    ''' </summary>
    Public Function GetSubsystemID(ByVal ModelCode As String) As String
        Return GetInteger(oConn, "SELECT SubSystemID FROM SubSystem WHERE ModelCode = ?", ModelCode).ToString()
    End Function

    Public Function GetApplicationID(ByVal SubsystemID As Integer) As String
        Return GetText(oConn, "SELECT ApplicationID FROM SubSystem WHERE SubSystemID = ?", SubsystemID)
    End Function

    ''' <summary>
    ''' The value of a sub-system's property given by internal or display name, mandatory or
    ''' optional.
    ''' </summary>
    Public Function GetCustPropDataBySubSystemID(ByVal subsystemID As String, ByVal PropName As String) As String
        Dim oTable As DataTable = GetSubSystemProperties(subsystemID)
        If oTable.Rows.Count = 0 Then Return String.Empty
        Dim sColumn As String = If(oTable.Columns.Contains(PropName), PropName, GetInternalName(PropName))
        If Not oTable.Columns.Contains(sColumn) Then Return String.Empty
        Return oTable.Rows(0)(sColumn).ToString()
    End Function

    ''' <summary>
    ''' The values a property can take, one a row in column 0: its master list, or else the values
    ''' sub-systems have used, the latest last.
    ''' </summary>
    Public Function GetModelPropertyValues(ByVal PropInternalName As String) As DataTable
        Select Case PropInternalName
            Case "Manufacturer" : Return GetTable(oConn, "SELECT Manufacturer FROM Manufacturer ORDER BY Manufacturer")
            Case "Category" : Return GetTable(oConn, "SELECT Category FROM SubSystemCategory ORDER BY Category")
        End Select
        Dim iProperty As Integer = PropertyID(PropInternalName)
        If GetFlag(oConn, "SELECT 1 FROM MasterPropertyValue WHERE PropertyID = ?", iProperty) Then
            Return GetTable(oConn, "SELECT Value FROM MasterPropertyValue WHERE PropertyID = ? ORDER BY Value", iProperty)
        End If
        If GetFlag(oConn, "SELECT 1 FROM pragma_table_info('SubSystem') WHERE name = ?", PropInternalName) Then
            Dim sColumn As String = SchemaName("SubSystem", PropInternalName)
            Return GetTable(oConn, "SELECT " & sColumn & " FROM SubSystem WHERE " & sColumn & " IS NOT NULL GROUP BY " & sColumn & " ORDER BY MAX(SubSystemID)")
        End If
        Return GetTable(oConn, "SELECT Value FROM SubSystemPropertyValue WHERE PropertyID = ? AND Value IS NOT NULL GROUP BY Value ORDER BY MAX(SubSystemID)", iProperty)
    End Function

    ''' <summary>
    ''' True when a sub-system of the application has a value for the property.
    ''' </summary>
    Public Function IsPropertyUsed(ByVal PropInternalName As String, ByVal AppID As Integer) As Boolean
        Return GetFlag(oConn, "SELECT 1 FROM SubSystemPropertyValue v JOIN SubSystemProperty p ON p.PropertyID = v.PropertyID JOIN SubSystem s ON s.SubSystemID = v.SubSystemID WHERE p.InternalName = ? AND s.ApplicationID = ?", PropInternalName, AppID)
    End Function

    Public Function IsMandatoryProperty(ByVal PropInternalName As String) As Boolean
        Return GetFlag(oConn, "SELECT 1 FROM SubSystemProperty WHERE InternalName = ? AND IsMandatory = 1", PropInternalName)
    End Function

    ''' <summary>
    ''' The sub-systems that match the filters (empty ones match all, the model code as a beginning),
    ''' with their optional properties; values in the unit system UnitType.
    ''' </summary>
    Public Function GetSubSystems(ByVal Category As String, ByVal manufacturer As String, ByVal modelCode As String, ByVal ApplicationID As Integer, ByVal UnitType As Integer) As DataTable
        Dim oTable As DataTable = GetTable(oConn, sSubSystems & "WHERE (? = '' OR c.Category = ?) AND (? = '' OR m.Manufacturer = ?) AND s.ModelCode LIKE ? || '%' AND (? = 0 OR s.ApplicationID = ?) ORDER BY s.ModelCode",
                                           If(Category, ""), Category, If(manufacturer, ""), manufacturer, If(modelCode, ""), ApplicationID, ApplicationID)
        PopulateOptionalProperties(oTable)
        Dim iDataUnit As Integer = GetCurrentDataUnitType()
        If UnitType <> iDataUnit Then
            For Each oProperty As DataRow In GetTable(oConn, "SELECT InternalName, UnitCategoryID FROM SubSystemProperty WHERE UnitCategoryID > 0").Rows
                If Not oTable.Columns.Contains(oProperty(0).ToString()) Then Continue For
                For Each oRow As DataRow In oTable.Rows
                    oRow(oProperty(0).ToString()) = ConvertValue(oRow(oProperty(0).ToString()).ToString(), CInt(oProperty(1)), iDataUnit, UnitType)
                Next
            Next
        End If
        Return oTable
    End Function

    Public Function GetApplicationName(ByVal ApplicationID As Integer) As String
        Return GetText(oConn, "SELECT ApplicationName FROM HyData.Application WHERE ApplicationID = ?", ApplicationID)
    End Function

    ''' <summary>
    ''' Adds to a table of sub-systems (column SubSystemID) a text column per optional property,
    ''' named by internal name, holding each sub-system's value.
    ''' </summary>
    Public Sub PopulateOptionalProperties(ByRef tempTable As DataTable)
        For Each oProperty As DataRow In GetTable(oConn, "SELECT PropertyID, InternalName FROM SubSystemProperty WHERE IsMandatory = 0 ORDER BY SortKey, PropertyID").Rows
            If Not tempTable.Columns.Contains(oProperty(1).ToString()) Then tempTable.Columns.Add(oProperty(1).ToString(), GetType(String))
        Next
        For Each oRow As DataRow In tempTable.Rows
            For Each oValue As DataRow In GetTable(oConn, "SELECT p.InternalName, v.Value FROM SubSystemPropertyValue v JOIN SubSystemProperty p ON p.PropertyID = v.PropertyID WHERE v.SubSystemID = ? AND p.IsMandatory = 0", oRow("SubSystemID")).Rows
                oRow(oValue(0).ToString()) = oValue(1)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Drops from a table of sub-systems the rows whose property param1 does not match: a numeric
    ''' property lies from param1value1 to param1value2 (either may be empty); another property equals
    ''' param1value1 (or any value when it is empty).
    ''' </summary>
    Public Sub FilterDataByPropertyValue(ByRef DataToFilter As DataTable, ByVal param1 As String, ByVal param1value1 As String, ByVal param1value2 As String)
        Dim oMatches As DataTable
        Dim sColumn As String = "v.Value"
        Dim sFrom As String = "FROM SubSystemPropertyValue v JOIN SubSystemProperty p ON p.PropertyID = v.PropertyID WHERE p.InternalName = ? AND "
        If IsMandatoryProperty(param1) AndAlso Not {"Manufacturer", "Category", "Application"}.Contains(param1) Then
            sColumn = SchemaName("SubSystem", param1)
            sFrom = "FROM SubSystem v WHERE ? <> '' AND "
        End If
        If IsNumericProperty(param1) Then
            oMatches = GetTable(oConn, "SELECT v.SubSystemID " & sFrom & "(? = '' OR CAST(" & sColumn & " AS REAL) >= CAST(? AS REAL)) AND (? = '' OR CAST(" & sColumn & " AS REAL) <= CAST(? AS REAL))",
                                param1, If(param1value1, ""), param1value1, If(param1value2, ""), param1value2)
        Else
            oMatches = GetTable(oConn, "SELECT v.SubSystemID " & sFrom & "(? = '' OR " & sColumn & " = ?)", param1, If(param1value1, ""), param1value1)
        End If
        Dim oIDs As New HashSet(Of String)(oMatches.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()))
        For Each oRow As DataRow In DataToFilter.Rows.Cast(Of DataRow).ToList()
            If Not oIDs.Contains(oRow("SubSystemID").ToString()) Then DataToFilter.Rows.Remove(oRow)
        Next
    End Sub

    ''' <summary>
    ''' True when the property's data type is a number.
    ''' </summary>
    Public Function IsNumericProperty(ByVal InternalName As String) As Boolean
        Return IsNumericProperty(GetPropertyDataTypeID(InternalName))
    End Function

    Public Function IsNumericProperty(ByVal PropertyDataTypeID As Integer) As Boolean
        Return GetFlag(oConn, "SELECT 1 FROM HyData.PropertyDataType WHERE PropertyDataTypeID = ? AND IsNumeric = 1", PropertyDataTypeID)
    End Function

    Public Function IsYesNoProperty(ByVal PropertyDataTypeID As Integer) As Boolean
        Return GetFlag(oConn, "SELECT 1 FROM HyData.PropertyDataType WHERE PropertyDataTypeID = ? AND InternalName = 'YesNo'", PropertyDataTypeID)
    End Function

    ''' <summary>
    ''' A PropertySpec for a SubSystemProperty row with the value given.
    ''' </summary>
    Private Shared Function NewSpec(ByVal oRow As DataRow, ByVal sValue As String) As PropertySpec
        Dim oSpec As New PropertySpec
        oSpec.InternalName = oRow("InternalName").ToString()
        oSpec.Name = oRow("DisplayName").ToString()
        oSpec.SortKey = CInt(oRow("SortKey"))
        oSpec.Datatype = CType(CInt(If(IsDBNull(oRow("DataTypeID")), 1, oRow("DataTypeID"))), PropertySpec.EnumDataType)
        oSpec.UnitCategory = CInt(oRow("UnitCategoryID"))
        oSpec.Value = sValue
        oSpec.InitalValue = sValue
        Return oSpec
    End Function

    ''' <summary>
    ''' The properties of the sub-system with the model code, values in the database's units: the
    ''' type properties (Application, Category; made when Nothing is given, their values set from the
    ''' sub-system) first, then the other mandatory properties and the optional ones it has.
    ''' </summary>
    Public Function GetSubSystemProperties(ByVal CompleteModelcode As String, ByVal unitType As Integer, Optional ByRef SubsystemTypeProp As Properties = Nothing) As Properties
        Dim oTable As DataTable = GetSubSystemProperties(GetSubsystemID(CompleteModelcode))
        Dim oProperties As New Properties
        If oTable.Rows.Count = 0 Then Return oProperties
        Dim oSubSystem As DataRow = oTable.Rows(0)
        If SubsystemTypeProp Is Nothing Then
            SubsystemTypeProp = New Properties
            For Each sName As String In {"Application", "Category"}
                SubsystemTypeProp.AddProperty(New PropertySpec With {.InternalName = sName, .Name = sName})
            Next
        End If
        For Each oSpec As PropertySpec In SubsystemTypeProp
            If oTable.Columns.Contains(oSpec.InternalName) Then oSpec.Value = oSubSystem(oSpec.InternalName).ToString() : oSpec.InitalValue = oSpec.Value
            oProperties.AddProperty(oSpec)
        Next
        For Each oRow As DataRow In GetTable(oConn, "SELECT * FROM SubSystemProperty ORDER BY SortKey, PropertyID").Rows
            Dim sName As String = oRow("InternalName").ToString()
            If SubsystemTypeProp(sName) IsNot Nothing OrElse Not oTable.Columns.Contains(sName) Then Continue For
            If Not CBool(oRow("IsMandatory")) AndAlso IsDBNull(oSubSystem(sName)) Then Continue For
            oProperties.AddProperty(NewSpec(oRow, oSubSystem(sName).ToString()))
        Next
        Return oProperties
    End Function

    ''' <summary>
    ''' The empty properties of a new sub-system of the application: the type properties, then every
    ''' property used with the application.
    ''' </summary>
    Public Function GetHyDrawSubSystemProperties(ByVal Application As String, ByRef SubsystemTypeProp As Properties, ByVal unitType As Integer) As Properties
        Dim oProperties As New Properties
        If SubsystemTypeProp IsNot Nothing Then
            For Each oSpec As PropertySpec In SubsystemTypeProp
                oProperties.AddProperty(oSpec)
            Next
        End If
        For Each oRow As DataRow In GetProperties(Application).Rows
            If oProperties(oRow("InternalName").ToString()) Is Nothing Then oProperties.AddProperty(NewSpec(oRow, String.Empty))
        Next
        Return oProperties
    End Function

    ''' <summary>
    ''' Adds a sub-system from its properties (values in the database's units): the mandatory ones
    ''' go into its row, the optional ones with a value into its property values.
    ''' </summary>
    Public Function AddSubSystem(ByVal subsystemData As Properties, ByVal DrawingName As String, ByVal Application As String, ByVal Category As String, ByVal UnitType As Integer) As Boolean
        Dim sModelCode As String = If(subsystemData("ModelCode") Is Nothing, String.Empty, subsystemData("ModelCode").Value)
        If Not AddSubSystem(DrawingName, Category, sModelCode, If(subsystemData("Description") Is Nothing, String.Empty, subsystemData("Description").Value),
                            If(subsystemData("Manufacturer") Is Nothing, String.Empty, subsystemData("Manufacturer").Value), Application) Then Return False
        Dim sID As String = LastInsertId(oConn).ToString()
        For Each oSpec As PropertySpec In subsystemData
            If oSpec.Value <> String.Empty AndAlso Not IsMandatoryProperty(oSpec.InternalName) Then UpdateOptionalProperty(oSpec.InternalName, sID, oSpec.Value)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Saves a sub-system's edited properties, given in the unit system UnitType (numbers with units
    ''' are stored in the database's); an optional property made empty loses its value.
    ''' </summary>
    Public Function UpdatesubSystem(ByVal subsystemData As Properties, ByVal IDModelCode As Integer, ByVal Category As String, ByVal UnitType As Integer) As Boolean
        If Not GetFlag(oConn, "SELECT 1 FROM SubSystem WHERE SubSystemID = ?", IDModelCode) Then Return False
        Dim iDataUnit As Integer = GetCurrentDataUnitType()
        UpdateMandatoryProperty("Category", IDModelCode.ToString(), Category)
        For Each oSpec As PropertySpec In subsystemData
            If oSpec.InternalName = "Category" OrElse Not (IsSubSysPropertyExist(oSpec.InternalName) OrElse oSpec.InternalName = "Application") Then Continue For
            If oSpec.InternalName = "Application" OrElse IsMandatoryProperty(oSpec.InternalName) Then
                UpdateMandatoryProperty(oSpec.InternalName, IDModelCode.ToString(), oSpec.Value)
            ElseIf oSpec.Value = String.Empty Then
                DeleteOptionalProperty(oSpec.InternalName, IDModelCode.ToString())
            Else
                UpdateOptionalProperty(oSpec.InternalName, IDModelCode.ToString(), ConvertValue(oSpec.Value, GetPropertyUnitCategoryID(oSpec.InternalName), UnitType, iDataUnit))
            End If
        Next
        Return True
    End Function

End Class
