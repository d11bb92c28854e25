Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Text
Imports HyDrawCAD2022_Utility
Imports HyDrawSystem

''' <summary>
''' The component catalogue of the data database: component types and groups, manufacturers,
''' models with their property values, symbol links, accessories, documents, display properties
''' and cavities. Values are read and written in the database's units; the callers convert them.
''' Model tables have one row per model: ModelCodeID first, then ModelCode, Manufacturer,
''' BaseModel, PartNumber, ComponentType, one column per model property (named by its internal
''' name) and DataSheet last.
''' </summary>
Public Class ComponentData
    Inherits KindPropertiesData

    ''' <summary>
    ''' True when the data database could not be opened.
    ''' </summary>
    Public ReadOnly Property ErrorInDataConnection As Boolean

    ''' <summary>
    ''' Opens (and on first use makes) the data database in the folder DataPath. A failure to open
    ''' it is kept in ErrorInDataConnection instead of being thrown. The utility object and the
    ''' last argument (0 from every caller) are taken as the callers pass them.
    ''' </summary>
    Public Sub New(ByVal DataPath As String, ByVal oUtility As CUtility, ByVal iOption As Integer)
        MyBase.New("Component")
        Try
            oConn = OpenDataDatabaseIn(DataPath)
        Catch ex As Exception When TypeOf ex Is OdbcException OrElse TypeOf ex Is IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException
            _ErrorInDataConnection = True
        End Try
    End Sub

#Region "Model tables and searches"

    ''' <summary>
    ''' Model properties kept as columns of ModelCode (or Manufacturer) rather than as values.
    ''' </summary>
    Private Shared ReadOnly FixedProperties() As String = {"ModelCode", "Manufacturer", "BaseModel", "PartNumber", "DataSheet"}

    Private Const ModelFrom As String = " FROM ModelCode m JOIN ComponentType ct ON ct.ComponentTypeID = m.ComponentTypeID LEFT JOIN Manufacturer mf ON mf.ManufacturerID = m.ManufacturerID "

    ''' <summary>
    ''' The SQL value of a model property for model m (a fixed column or its stored value v).
    ''' </summary>
    Private Const ValueOfProperty As String = "COALESCE(CASE p.InternalName WHEN 'ModelCode' THEN m.ModelCode WHEN 'Manufacturer' THEN mf.Manufacturer " &
        "WHEN 'BaseModel' THEN m.BaseModel WHEN 'PartNumber' THEN m.PartNumber WHEN 'DataSheet' THEN m.DataSheet ELSE v.Value END, '')"

    Private Shared Function IsFixedProperty(ByVal InternalName As String) As Boolean
        Return FixedProperties.Any(Function(s) String.Equals(s, InternalName, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' The conditions of a model query and the values of their "?" placeholders, in order.
    ''' </summary>
    Private Class ModelFilter
        Public ReadOnly Clauses As New List(Of String) From {"1 = 1"}
        Public ReadOnly Values As New List(Of Object)

        Public Sub Add(ByVal clause As String, ByVal ParamArray values() As Object)
            Clauses.Add(clause)
            Me.Values.AddRange(values)
        End Sub

        Public Overrides Function ToString() As String
            Return String.Join(" AND ", Clauses)
        End Function

        ''' <summary>
        ''' Component types by ID; none, or only zeros, leaves every type.
        ''' </summary>
        Public Sub ComponentTypes(ByVal ids As IEnumerable(Of Integer))
            Dim oIDs As Object() = If(ids, Enumerable.Empty(Of Integer)()).Where(Function(i) i > 0).Select(Function(i) CObj(i)).ToArray()
            If oIDs.Length > 0 Then Add("m.ComponentTypeID IN (" & InList(oIDs.Length) & ")", oIDs)
        End Sub

        ''' <summary>
        ''' A component type given as text: its ID, or its name.
        ''' </summary>
        Public Sub ComponentType(ByVal compType As String)
            If String.IsNullOrWhiteSpace(compType) OrElse compType.Trim() = "0" Then Return
            Dim iID As Integer
            If Integer.TryParse(compType.Trim(), iID) Then
                Add("m.ComponentTypeID = ?", iID)
            Else
                Add("ct.ComponentType = ?", compType.Trim())
            End If
        End Sub

        ''' <summary>
        ''' Manufacturers by name; blank names are left out and none leaves every manufacturer.
        ''' </summary>
        Public Sub Manufacturers(ByVal names As IEnumerable(Of String))
            Dim oNames As Object() = If(names, Enumerable.Empty(Of String)()).Where(Function(n) Not String.IsNullOrWhiteSpace(n)).Select(Function(n) CObj(n.Trim())).ToArray()
            If oNames.Length > 0 Then Add("mf.Manufacturer IN (" & InList(oNames.Length) & ")", oNames)
        End Sub

        ''' <summary>
        ''' Text that a column starts with (blank leaves every row).
        ''' </summary>
        Public Sub StartsWith(ByVal column As String, ByVal text As String)
            If Not String.IsNullOrWhiteSpace(text) Then Add(column & " LIKE ?", text.Trim() & "%")
        End Sub

        Public Sub Application(ByVal ApplicationID As Integer)
            If ApplicationID > 0 Then Add("ct.ApplicationID = ?", ApplicationID)
        End Sub

        ''' <summary>
        ''' Models linked to the named symbol; the link's library must be LibraryID when that names
        ''' a library of the database.
        ''' </summary>
        Public Sub Symbol(ByVal SymbolName As String, ByVal LibraryID As Integer)
            If String.IsNullOrWhiteSpace(SymbolName) Then Return
            Add("EXISTS (SELECT 1 FROM ModelSymbol s WHERE s.ModelCodeID = m.ModelCodeID AND s.SymbolName = ? " &
                "AND (s.LibraryID = ? OR NOT EXISTS (SELECT 1 FROM Library WHERE LibraryID = ?)))", SymbolName.Trim(), LibraryID, LibraryID)
        End Sub

        Public Sub WithSymbols()
            Add("EXISTS (SELECT 1 FROM ModelSymbol s WHERE s.ModelCodeID = m.ModelCodeID)")
        End Sub

        ''' <summary>
        ''' The property criteria of a search: SearchCriteria holds one triple per property
        ''' (internal name, value or lower bound, upper bound), SearchCondition the operator of each
        ''' (=, &lt;, &gt;, &lt;=, &gt;=, &lt;&gt; or Like). A triple with both bounds asks for a
        ''' value between them; a blank value leaves the property out. A design property is
        ''' searched on the model property it is linked to.
        ''' </summary>
        Public Sub Criteria(ByVal SearchCriteria() As String, ByVal SearchCondition() As String)
            If SearchCriteria Is Nothing Then Return
            For i As Integer = 0 To SearchCriteria.Length \ 3 - 1
                Dim sName As String = If(SearchCriteria(3 * i), "").Trim()
                Dim sFrom As String = If(SearchCriteria(3 * i + 1), "").Trim()
                Dim sTo As String = If(SearchCriteria(3 * i + 2), "").Trim()
                Dim sOperator As String = If(SearchCondition IsNot Nothing AndAlso i < SearchCondition.Length, If(SearchCondition(i), "=").Trim(), "=")
                If sName = String.Empty OrElse (sFrom = String.Empty AndAlso sTo = String.Empty) Then Continue For
                Dim sValue As String
                Dim oNameValue As New List(Of Object)
                Select Case sName.ToUpperInvariant()
                    Case "MODELCODE" : sValue = "m.ModelCode"
                    Case "MANUFACTURER" : sValue = "mf.Manufacturer"
                    Case "BASEMODEL" : sValue = "m.BaseModel"
                    Case "PARTNUMBER" : sValue = "m.PartNumber"
                    Case Else
                        sValue = "(SELECT v2.Value FROM ModelPropertyValue v2 WHERE v2.ModelCodeID = m.ModelCodeID AND v2.PropertyID IN " &
                                 "(SELECT CASE WHEN IsDesignProperty AND LinkedModelPropertyID > 0 THEN LinkedModelPropertyID ELSE PropertyID END " &
                                 "FROM Property WHERE ObjectKind = 'Component' AND InternalName = ?))"
                        oNameValue.Add(sName)
                End Select
                Dim dFrom, dTo As Double
                Dim bNumeric As Boolean = (sFrom = String.Empty OrElse ToNumber(sFrom, dFrom)) AndAlso (sTo = String.Empty OrElse ToNumber(sTo, dTo))
                If bNumeric Then sValue = "CAST(" & sValue & " AS REAL)"
                If sFrom <> String.Empty AndAlso sTo <> String.Empty Then
                    oNameValue.Add(If(bNumeric, CObj(Math.Min(dFrom, dTo)), sFrom))
                    oNameValue.Add(If(bNumeric, CObj(Math.Max(dFrom, dTo)), sTo))
                    Add(sValue & " BETWEEN ? AND ?", oNameValue.ToArray())
                Else
                    Dim sText As String = If(sFrom <> String.Empty, sFrom, sTo)
                    If sOperator.Equals("Like", StringComparison.OrdinalIgnoreCase) Then
                        oNameValue.Add("%" & sText & "%")
                        Add(sValue & " LIKE ?", oNameValue.ToArray())
                    Else
                        If Not {"=", "<", ">", "<=", ">=", "<>"}.Contains(sOperator) Then sOperator = "="
                        oNameValue.Add(If(bNumeric, CObj(If(sFrom <> String.Empty, dFrom, dTo)), sText))
                        Add(sValue & " " & sOperator & " ?" & If(bNumeric, "", " COLLATE NOCASE"), oNameValue.ToArray())
                    End If
                End If
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A number written with a point or in the current culture.
    ''' </summary>
    Private Shared Function ToNumber(ByVal text As String, ByRef value As Double) As Boolean
        Return Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, value) OrElse Double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, value)
    End Function

    Private Shared Function QuoteName(ByVal name As String) As String
        Return """" & name.Replace("""", """""") & """"
    End Function

    ''' <summary>
    ''' The models that the filter selects, one row each (see the class summary), the property
    ''' columns being those the selected models have values for. With bComponentTypeLast the
    ''' model's ComponentTypeId follows DataSheet.
    ''' </summary>
    Private Function ModelTable(ByVal oFilter As ModelFilter, Optional ByVal bComponentTypeLast As Boolean = False) As DataTable
        Dim sWhere As String = " WHERE " & oFilter.ToString()
        Dim oProperties As DataTable = GetTable(oConn, "SELECT p.PropertyID, p.InternalName FROM Property p WHERE p.PropertyID IN " &
            "(SELECT v.PropertyID FROM ModelPropertyValue v WHERE v.ModelCodeID IN (SELECT m.ModelCodeID" & ModelFrom & sWhere & ")) ORDER BY p.SortKey, p.PropertyID", oFilter.Values.ToArray())
        Dim oSql As New StringBuilder("SELECT m.ModelCodeID, m.ModelCode, mf.Manufacturer, m.BaseModel, m.PartNumber, ct.ComponentType")
        Dim oValues As New List(Of Object)
        Dim oNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"ModelCodeID", "ComponentType", "ComponentTypeId"}
        For Each oRow As DataRow In oProperties.Rows
            Dim sName As String = oRow("InternalName").ToString()
            If IsFixedProperty(sName) OrElse Not oNames.Add(sName) Then Continue For
            oSql.Append(", MAX(CASE WHEN v.PropertyID = ? THEN v.Value END) AS " & QuoteName(sName))
            oValues.Add(CInt(oRow("PropertyID")))
        Next
        oSql.Append(", m.DataSheet")
        If bComponentTypeLast Then oSql.Append(", m.ComponentTypeID AS ComponentTypeId")
        oSql.Append(ModelFrom & "LEFT JOIN ModelPropertyValue v ON v.ModelCodeID = m.ModelCodeID" & sWhere & " GROUP BY m.ModelCodeID ORDER BY m.ModelCode")
        oValues.AddRange(oFilter.Values)
        Return GetTable(oConn, oSql.ToString(), oValues.ToArray())
    End Function

    ''' <summary>
    ''' The filter of a model search: application, component types, manufacturers, the start of a
    ''' code column and the property criteria.
    ''' </summary>
    Private Shared Function SearchFilter(ByVal ApplicationID As Integer, ByVal ComponentTypeIds As IEnumerable(Of Integer), ByVal manufacturers As String(), ByVal sColumn As String, ByVal sText As String, ByVal SearchCriteria As String(), ByVal SearchCondition As String()) As ModelFilter
        Dim oFilter As New ModelFilter
        oFilter.Application(ApplicationID)
        oFilter.ComponentTypes(ComponentTypeIds)
        oFilter.Manufacturers(manufacturers)
        oFilter.StartsWith(sColumn, sText)
        oFilter.Criteria(SearchCriteria, SearchCondition)
        Return oFilter
    End Function

    ''' <summary>
    ''' The models of a component type (given as ID or name) in an application, with optional
    ''' manufacturer, model code (exact with bExactModelCode, else its start), model family and
    ''' part number.
    ''' </summary>
    Public Function GetComponentData(ByVal ApplicationID As Integer, ByVal compTypeId As String, ByVal manufacturer As String, ByVal modelCode As String, ByVal UnitType As Utilities.EnumUnitType, ByVal bExactModelCode As Boolean) As DataTable
        Return GetComponentData(ApplicationID, compTypeId, manufacturer, modelCode, String.Empty, UnitType, bExactModelCode, String.Empty)
    End Function

    Public Function GetComponentData(ByVal ApplicationID As Integer, ByVal compTypeId As String, ByVal manufacturer As String, ByVal modelCode As String, ByVal ModelFamily As String, ByVal UnitType As Utilities.EnumUnitType, ByVal bExactModelCode As Boolean, ByVal PartNumber As String) As DataTable
        Dim oFilter As New ModelFilter
        oFilter.Application(ApplicationID)
        oFilter.ComponentType(compTypeId)
        oFilter.Manufacturers({manufacturer})
        If bExactModelCode AndAlso Not String.IsNullOrWhiteSpace(modelCode) Then
            oFilter.Add("m.ModelCode = ?", modelCode.Trim())
        Else
            oFilter.StartsWith("m.ModelCode", modelCode)
        End If
        If Not String.IsNullOrWhiteSpace(ModelFamily) Then oFilter.Add("m.BaseModel = ?", ModelFamily.Trim())
        If Not String.IsNullOrWhiteSpace(PartNumber) Then oFilter.Add("m.PartNumber = ?", PartNumber.Trim())
        Return ModelTable(oFilter)
    End Function

    ''' <summary>
    ''' The model of that model code (one row, or none); of the component type compTypeId when it
    ''' is not 0, or of an accessory type with IsAccessory.
    ''' </summary>
    Public Function GetModelDataForApp(ByVal compTypeId As Integer, ByVal modelCode As String, ByVal UnitType As Utilities.EnumUnitType, ByVal IsAccessory As Boolean) As DataTable
        Dim oFilter As New ModelFilter
        oFilter.Add("m.ModelCode = ?", If(modelCode, "").Trim())
        If IsAccessory Then
            oFilter.Add("ct.IsAccessory")
        Else
            oFilter.ComponentTypes({compTypeId})
        End If
        Return ModelTable(oFilter)
    End Function

    ''' <summary>
    ''' The models of a component type: ModelCodeID, ModelCode, Manufacturer, BaseModel,
    ''' PartNumber; optionally only those with a symbol, of subsystem types, or of a model family
    ''' and part number.
    ''' </summary>
    Public Function GetModelList(ByVal ApplicationID As Integer, ByVal compTypeId As Integer, ByVal manufacturer As String, ByVal modelCode As String, ByVal ModelsWithSymbols As Boolean, ByVal IsSubsystem As Boolean, ByVal ModelFamily As String, ByVal PartNumber As String) As DataTable
        Dim oFilter As New ModelFilter
        oFilter.Application(ApplicationID)
        oFilter.ComponentTypes({compTypeId})
        oFilter.Manufacturers({manufacturer})
        oFilter.StartsWith("m.ModelCode", modelCode)
        oFilter.StartsWith("m.BaseModel", ModelFamily)
        oFilter.StartsWith("m.PartNumber", PartNumber)
        If ModelsWithSymbols Then oFilter.WithSymbols()
        oFilter.Add("ct.IsSubSystem = ?", IsSubsystem)
        Return GetTable(oConn, "SELECT m.ModelCodeID, m.ModelCode, mf.Manufacturer, m.BaseModel, m.PartNumber" & ModelFrom & "WHERE " & oFilter.ToString() & " ORDER BY m.ModelCode", oFilter.Values.ToArray())
    End Function

    ''' <summary>
    ''' Accessory models of an application: of the accessory type compTypeId (every accessory type
    ''' when 0), a manufacturer and a model code start, matching the search criteria. The type's ID
    ''' follows as last column ComponentTypeId.
    ''' </summary>
    Public Function GetAcessoryList(ByVal ApplicationID As Integer, ByVal compTypeId As Integer, ByVal modelCode As String, ByVal manufacurer As String, ByVal SearchCriteria As String(), ByVal UnitType As Utilities.EnumUnitType, ByVal SearchCondition As String()) As DataTable
        Dim oFilter As ModelFilter = SearchFilter(ApplicationID, {compTypeId}, {manufacurer}, "m.ModelCode", modelCode, SearchCriteria, SearchCondition)
        oFilter.Add("ct.IsAccessory")
        Return ModelTable(oFilter, True)
    End Function

    ''' <summary>
    ''' Models (with their symbol link when symbolName is given) of a component type, manufacturer
    ''' and model code start.
    ''' </summary>
    Public Function GetLinkedCompData(ByVal compTypeId As String, ByVal manufacturer As String, ByVal modelCode As String, ByVal symbolName As String, ByVal libraryID As Integer, ByVal UnitType As Utilities.EnumUnitType) As DataTable
        Return GetLinkedCompData(compTypeId, {manufacturer}, modelCode, symbolName, libraryID, Nothing, Nothing, UnitType)
    End Function

    ''' <summary>
    ''' The same for several manufacturers, matching the search criteria too.
    ''' </summary>
    Public Function GetLinkedCompData(ByVal compTypeId As String, ByVal manufacturers As String(), ByVal modelCode As String, ByVal symbolName As String, ByVal libraryID As Integer, ByVal SearchCriteria As String(), ByVal SearchCondition As String(), ByVal UnitType As Utilities.EnumUnitType) As DataTable
        Return LinkedModels(compTypeId, manufacturers, "m.ModelCode", modelCode, symbolName, libraryID, SearchCriteria, SearchCondition)
    End Function

    Public Function GetLinkedCompDataForApplicatoion(ByVal compTypeId As String, ByVal manufacturer As String, ByVal modelCode As String, ByVal symbolName As String, ByVal libraryID As Integer, ByVal SearchCriteria As String(), ByVal SearchCondition As String(), ByVal UnitType As Utilities.EnumUnitType) As DataTable
        Return LinkedModels(compTypeId, {manufacturer}, "m.ModelCode", modelCode, symbolName, libraryID, SearchCriteria, SearchCondition)
    End Function

    ''' <summary>
    ''' As GetLinkedCompData, by the start of the part number.
    ''' </summary>
    Public Function GetLinkedCompDataForApplicatoionByPartNumber(ByVal compTypeId As String, ByVal manufacturers As String(), ByVal PartNumber As String, ByVal symbolName As String, ByVal libraryID As Integer, ByVal SearchCriteria As String(), ByVal SearchCondition As String(), ByVal UnitType As Utilities.EnumUnitType) As DataTable
        Return LinkedModels(compTypeId, manufacturers, "m.PartNumber", PartNumber, symbolName, libraryID, SearchCriteria, SearchCondition)
    End Function

    Public Function GetLinkedCompDataForApplicatoionByPartNumber(ByVal compTypeId As String, ByVal manufacturer As String, ByVal PartNumber As String, ByVal symbolName As String, ByVal libraryID As Integer, ByVal SearchCriteria As String(), ByVal SearchCondition As String(), ByVal UnitType As Utilities.EnumUnitType) As DataTable
        Return LinkedModels(compTypeId, {manufacturer}, "m.PartNumber", PartNumber, symbolName, libraryID, SearchCriteria, SearchCondition)
    End Function

    Private Function LinkedModels(ByVal compTypeId As String, ByVal manufacturers As String(), ByVal sCodeColumn As String, ByVal sCode As String, ByVal symbolName As String, ByVal libraryID As Integer, ByVal SearchCriteria As String(), ByVal SearchCondition As String()) As DataTable
        Dim oFilter As New ModelFilter
        oFilter.ComponentType(compTypeId)
        oFilter.Manufacturers(manufacturers)
        oFilter.StartsWith(sCodeColumn, sCode)
        oFilter.Symbol(symbolName, libraryID)
        oFilter.Criteria(SearchCriteria, SearchCondition)
        Return ModelTable(oFilter)
    End Function

    ''' <summary>
    ''' The models of a model family (BaseModel) of the given component types and manufacturers
    ''' that match the search criteria.
    ''' </summary>
    Public Function GetModelsLinkedByModelFamily(ByVal ComponentTypeIds As Integer(), ByVal manufacturer As String(), ByVal BaseModel As String, ByVal SearchCriteria As String(), ByVal ApplicationID As Integer, ByVal UnitType As Utilities.EnumUnitType, ByVal SearchCondition As String()) As DataTable
        Return ModelTable(SearchFilter(ApplicationID, ComponentTypeIds, manufacturer, "m.BaseModel", BaseModel, SearchCriteria, SearchCondition))
    End Function

    Public Function GetModelsLinkedByModelFamily(ByVal ComponentTypeIds As Integer(), ByVal manufacturer As String, ByVal BaseModel As String, ByVal SearchCriteria As String(), ByVal ApplicationID As Integer, ByVal UnitType As Utilities.EnumUnitType, ByVal SearchCondition As String()) As DataTable
        Return GetModelsLinkedByModelFamily(ComponentTypeIds, {manufacturer}, BaseModel, SearchCriteria, ApplicationID, UnitType, SearchCondition)
    End Function

    ''' <summary>
    ''' The models of a component type and manufacturer whose part number starts with PartNumber
    ''' and that match the search criteria.
    ''' </summary>
    Public Function GetModelsLinkedByPartNumber(ByVal ComponentTypeId As Integer, ByVal manufacturer As String, ByVal PartNumber As String, ByVal SearchCriteria As String(), ByVal ApplicationID As Integer, ByVal UnitType As Utilities.EnumUnitType, ByVal SearchCondition As String()) As DataTable
        Return ModelTable(SearchFilter(ApplicationID, {ComponentTypeId}, {manufacturer}, "m.PartNumber", PartNumber, SearchCriteria, SearchCondition))
    End Function

    ''' <summary>
    ''' Searches the models of the given component types and manufacturer for the text modelCode:
    ''' first as the start of the model code, then of the model family, then of the part number.
    ''' SearchBy tells which one matched ("ModelCode", "BaseModel" or "PartNumber", empty for
    ''' none) and IsMultipleModelFamily whether the rows span more than one model family.
    ''' </summary>
    Public Function GetSearchDataBaseModel(ByVal ComponentTypeIds As Integer(), ByVal manufacturer As String, ByVal modelCode As String, ByVal SearchCriteria As String(), ByRef SearchBy As String, ByVal ApplicationID As Integer, ByVal UnitType As Utilities.EnumUnitType, ByVal SearchCondition As String(), ByRef IsMultipleModelFamily As Boolean) As DataTable
        Return SearchDataBaseModel(ComponentTypeIds, {manufacturer}, modelCode, SearchCriteria, SearchBy, ApplicationID, SearchCondition, IsMultipleModelFamily)
    End Function

    Public Function GetSearchDataBaseModel(ByVal ComponentTypeIds As Integer(), ByVal manufacturer As String(), ByVal modelCode As String, ByRef SearchBy As String, ByVal ApplicationID As Integer, ByVal UnitType As Utilities.EnumUnitType, ByVal SearchCriteria As String(), ByVal SearchCondition As String(), ByRef IsMultipleModelFamily As Boolean) As DataTable
        Return SearchDataBaseModel(ComponentTypeIds, manufacturer, modelCode, SearchCriteria, SearchBy, ApplicationID, SearchCondition, IsMultipleModelFamily)
    End Function

    Private Function SearchDataBaseModel(ByVal ComponentTypeIds As Integer(), ByVal manufacturers As String(), ByVal sText As String, ByVal SearchCriteria As String(), ByRef SearchBy As String, ByVal ApplicationID As Integer, ByVal SearchCondition As String(), ByRef IsMultipleModelFamily As Boolean) As DataTable
        Dim oTable As DataTable = Nothing
        SearchBy = String.Empty
        For Each sColumn As String In {"ModelCode", "BaseModel", "PartNumber"}
            oTable = ModelTable(SearchFilter(ApplicationID, ComponentTypeIds, manufacturers, "m." & sColumn, sText, SearchCriteria, SearchCondition))
            If oTable.Rows.Count > 0 Then
                SearchBy = sColumn
                Exit For
            End If
            If String.IsNullOrWhiteSpace(sText) Then Exit For
        Next
        IsMultipleModelFamily = oTable.Rows.Cast(Of DataRow)().Select(Function(r) r("BaseModel").ToString()).Distinct().Count() > 1
        Return oTable
    End Function

    ''' <summary>
    ''' Models of accessory types offered as components of a component type search: of the given
    ''' type (every accessory type when 0), manufacturer and model code start, matching the
    ''' criteria, with ComponentTypeId last.
    ''' </summary>
    Public Function GetComponentListAsAccessory(ByVal ComponentTypeId As Integer, ByVal manufacturer As String, ByVal modelCode As String, ByVal SearchCriteria As String(), ByVal ApplicationID As Integer, ByVal UnitType As Utilities.EnumUnitType, ByVal SearchCondition As String()) As DataTable
        Return GetAccessories(ComponentTypeId, {manufacturer}, modelCode, SearchCriteria, ApplicationID, UnitType, SearchCondition, True, True)
    End Function

    ''' <summary>
    ''' Accessory search: models of the component type ComponentTypeId (with AsComponent any
    ''' type, else only accessory types), of the manufacturers, whose model code (ByModelCode) or
    ''' part number starts with ModelCode, matching the criteria; ComponentTypeId is the last
    ''' column.
    ''' </summary>
    Public Function GetAccessories(ByVal ComponentTypeId As Integer, ByVal manufacturer As String(), ByVal ModelCode As String, ByVal SearchCriteria As String(), ByVal ApplicationID As Integer, ByVal UnitType As Utilities.EnumUnitType, ByVal SearchCondition As String(), ByVal AsComponent As Boolean, ByVal ByModelCode As Boolean) As DataTable
        Dim oFilter As ModelFilter = SearchFilter(ApplicationID, {ComponentTypeId}, manufacturer, If(ByModelCode, "m.ModelCode", "m.PartNumber"), ModelCode, SearchCriteria, SearchCondition)
        If Not AsComponent Then oFilter.Add("ct.IsAccessory")
        Return ModelTable(oFilter, True)
    End Function

    ''' <summary>
    ''' The models linked to a symbol of a library.
    ''' </summary>
    Public Function GetModelDataLinkedToSymbol(ByVal symbolName As String, ByVal LibraryID As Integer) As DataTable
        Dim oFilter As New ModelFilter
        oFilter.Add("EXISTS (SELECT 1 FROM ModelSymbol s WHERE s.ModelCodeID = m.ModelCodeID AND s.SymbolName = ? AND s.LibraryID = ?)", If(symbolName, "").Trim(), LibraryID)
        Return ModelTable(oFilter)
    End Function

    ''' <summary>
    ''' The same; IsmultFamily tells whether the models span more than one model family.
    ''' </summary>
    Public Function GetModelDataLinkedToSymbolMultModelFamily(ByVal symbolName As String, ByVal LibraryID As Integer, ByRef IsmultFamily As Boolean) As DataTable
        Dim oTable As DataTable = GetModelDataLinkedToSymbol(symbolName, LibraryID)
        IsmultFamily = oTable.Rows.Cast(Of DataRow)().Select(Function(r) r("BaseModel").ToString()).Distinct().Count() > 1
        Return oTable
    End Function

    ''' <summary>
    ''' The models of an orifice component type (oCompID) of an application.
    ''' </summary>
    Public Function SelectOrificeData(ByVal ApplicationID As Integer, ByVal oCompID As Integer, ByVal UnitType As Utilities.EnumUnitType) As DataTable
        Dim oFilter As New ModelFilter
        oFilter.Application(ApplicationID)
        oFilter.Add("m.ComponentTypeID = ?", oCompID)
        Return ModelTable(oFilter)
    End Function

#End Region

#Region "Component types and groups"

    Private Const TypeColumns As String = "SELECT ct.ComponentTypeID, ct.ComponentType, ct.ComponentCode, ct.Category, ct.ComponentTypeGroupID, ct.ApplicationID, ct.IsAccessory, ct.IsSubSystem FROM ComponentType ct "

    ''' <summary>
    ''' The component types of an application (of subsystems or not) that have a model linked to
    ''' a symbol: ComponentTypeID, ComponentType, ComponentCode, ...
    ''' </summary>
    Public Function GetComponentTypesWithSymbol(ByVal applicationID As Integer, ByVal IsSubSystem As Boolean) As DataTable
        Return GetTable(oConn, TypeColumns & "WHERE ct.ApplicationID = ? AND ct.IsSubSystem = ?" &
                        " AND EXISTS (SELECT 1 FROM ModelCode m JOIN ModelSymbol s ON s.ModelCodeID = m.ModelCodeID WHERE m.ComponentTypeID = ct.ComponentTypeID) ORDER BY ct.ComponentType", applicationID, IsSubSystem)
    End Function

    ''' <summary>
    ''' The component types of an application (of subsystems or not) whose name contains
    ''' PartialCompType (every type when blank).
    ''' </summary>
    Public Function GetComponentType(ByVal applicationID As Integer, ByVal IsSubSystem As Boolean, ByVal PartialCompType As String) As DataTable
        Return GetTable(oConn, TypeColumns & "WHERE ct.ApplicationID = ? AND ct.IsSubSystem = ? AND ct.ComponentType LIKE ? ORDER BY ct.ComponentType",
                        applicationID, IsSubSystem, "%" & If(PartialCompType, "").Trim() & "%")
    End Function

    Public Function GetComponentTypeWithPartialName(ByVal ApplicationId As Integer, ByVal IsSubSystem As Boolean, ByVal PartialCompType As String) As DataTable
        Return GetComponentType(ApplicationId, IsSubSystem, PartialCompType)
    End Function

    ''' <summary>
    ''' The same over every application.
    ''' </summary>
    Public Function GetComponentTypeWithPartialName(ByVal IsSubSystem As Boolean, ByVal PartialCompType As String) As DataTable
        Return GetTable(oConn, TypeColumns & "WHERE ct.IsSubSystem = ? AND ct.ComponentType LIKE ? ORDER BY ct.ComponentType", IsSubSystem, "%" & If(PartialCompType, "").Trim() & "%")
    End Function

    ''' <summary>
    ''' The accessory component types of an application.
    ''' </summary>
    Public Function GetComponentTypeAcce(ByVal appID As Integer) As DataTable
        Return GetTable(oConn, TypeColumns & "WHERE ct.ApplicationID = ? AND ct.IsAccessory ORDER BY ct.ComponentType", appID)
    End Function

    ''' <summary>
    ''' The names of the component types whose IDs are in the first column of the table:
    ''' ComponentTypeID, ComponentType.
    ''' </summary>
    Public Function GetComponentTypeNames(ByVal ComponentTypeID As DataTable) As DataTable
        Dim oIDs As Object() = If(ComponentTypeID Is Nothing, New Object() {}, ComponentTypeID.Rows.Cast(Of DataRow)().Where(Function(r) Not IsDBNull(r(0))).Select(Function(r) CObj(CInt(r(0)))).ToArray())
        Return GetTable(oConn, "SELECT ComponentTypeID, ComponentType FROM ComponentType WHERE ComponentTypeID IN (" & InList(oIDs.Length) & ") ORDER BY ComponentType", oIDs)
    End Function

    Public Function GetCompTypeFromCompTypeID(ByVal compID As Integer) As String
        Return GetText(oConn, "SELECT ComponentType FROM ComponentType WHERE ComponentTypeID = ?", compID)
    End Function

    Public Function GetCompTypeIDFromCompType(ByVal compType As String, ByVal ApplicationID As Integer) As Integer
        Return GetInteger(oConn, "SELECT ComponentTypeID FROM ComponentType WHERE ComponentType = ? AND ApplicationID = ?", compType, ApplicationID)
    End Function

    ''' <summary>
    ''' The ID of the first of the named types that the application has (0 when none).
    ''' </summary>
    Public Function GetCompTypeIDFromCompType(ByVal CompType() As String, ByVal ApplicationID As Integer) As Integer
        For Each sType As String In If(CompType, New String() {})
            Dim iID As Integer = GetCompTypeIDFromCompType(sType, ApplicationID)
            If iID <> 0 Then Return iID
        Next
        Return 0
    End Function

    Public Function GetCompTypeIdByModelCodeID(ByVal modelCodeID As String) As Integer
        Return GetInteger(oConn, "SELECT ComponentTypeID FROM ModelCode WHERE ModelCodeID = ?", CInt(Val(modelCodeID)))
    End Function

    ''' <summary>
    ''' The component code (the letter code of item numbers) of a type.
    ''' </summary>
    Public Function GetComponentCode(ByVal ComponentTypeID As Integer) As String
        Return GetText(oConn, "SELECT ComponentCode FROM ComponentType WHERE ComponentTypeID = ?", ComponentTypeID)
    End Function

    Public Function GetComponentCodeFromComponentType(ByVal componentType As String) As Object
        Return GetText(oConn, "SELECT ComponentCode FROM ComponentType WHERE ComponentType = ? ORDER BY ComponentTypeID LIMIT 1", componentType)
    End Function

    ''' <summary>
    ''' The categories of the component types.
    ''' </summary>
    Public Function GetComponentCategories() As DataTable
        Return GetTable(oConn, "SELECT DISTINCT Category FROM ComponentType WHERE Category <> '' ORDER BY Category")
    End Function

    Private Const GroupColumns As String = "SELECT g.ComponentTypeGroupID, g.GroupName, g.InternalName, g.ApplicationID, g.IsAccessory, g.IsSubSystem, g.MediumCode FROM ComponentTypeGroup g "

    Public Function GetComponentTypeGroup() As DataTable
        Return GetTable(oConn, GroupColumns & "ORDER BY g.GroupName")
    End Function

    ''' <summary>
    ''' The groups of an application, of accessories or not and of subsystems or not.
    ''' </summary>
    Public Function GetComponentTypeGroup(ByVal ApplicationId As Integer, ByVal IsAccessory As Boolean, ByVal IsSubSystem As Boolean) As DataTable
        Return GetTable(oConn, GroupColumns & "WHERE g.ApplicationID = ? AND g.IsAccessory = ? AND g.IsSubSystem = ? ORDER BY g.GroupName", ApplicationId, IsAccessory, IsSubSystem)
    End Function

    ''' <summary>
    ''' The name of the group of a component type.
    ''' </summary>
    Public Function GetComponentTypeGroupName(ByVal CompType As String) As String
        Return GetText(oConn, "SELECT g.GroupName FROM ComponentType ct JOIN ComponentTypeGroup g ON g.ComponentTypeGroupID = ct.ComponentTypeGroupID WHERE ct.ComponentType = ? LIMIT 1", CompType)
    End Function

    Public Function GetComponentTypeGroupInternalName(ByVal CompType As String) As String
        Return GetText(oConn, "SELECT g.InternalName FROM ComponentType ct JOIN ComponentTypeGroup g ON g.ComponentTypeGroupID = ct.ComponentTypeGroupID WHERE ct.ComponentType = ? LIMIT 1", CompType)
    End Function

    ''' <summary>
    ''' The internal name of the group of that name.
    ''' </summary>
    Public Function GetComponentTypeGroupFromCompGroupInternalName(ByVal CompGroupName As String) As String
        Return GetText(oConn, "SELECT InternalName FROM ComponentTypeGroup WHERE GroupName = ? LIMIT 1", CompGroupName)
    End Function

    ''' <summary>
    ''' The ID of the group of that internal name.
    ''' </summary>
    Public Function GetIdByComponentTypeGroupInternalName(ByVal CompType As String) As String
        Return GetText(oConn, "SELECT ComponentTypeGroupID FROM ComponentTypeGroup WHERE InternalName = ?", CompType)
    End Function

    ''' <summary>
    ''' The component types of a group: ComponentTypeID, ComponentType.
    ''' </summary>
    Public Function GetCompTypeIdByCompTypeGroupId(ByVal CompGrpId As Integer) As DataTable
        Return GetTable(oConn, "SELECT ComponentTypeID, ComponentType FROM ComponentType WHERE ComponentTypeGroupID = ? ORDER BY ComponentType", CompGrpId)
    End Function

    ''' <summary>
    ''' The component types of the group of that internal name.
    ''' </summary>
    Public Function GetComponentTypeFromComponentGroup(ByVal ComponentGroupInternalName As String) As DataTable
        Return GetTable(oConn, TypeColumns & "JOIN ComponentTypeGroup g ON g.ComponentTypeGroupID = ct.ComponentTypeGroupID WHERE g.InternalName = ? ORDER BY ct.ComponentType", ComponentGroupInternalName)
    End Function

    Public Function GetCompTypeFromCompGroupAndAppID(ByVal ComponentGroupInternalName As String, ByVal ApplicationID As Integer) As DataTable
        Return GetTable(oConn, TypeColumns & "JOIN ComponentTypeGroup g ON g.ComponentTypeGroupID = ct.ComponentTypeGroupID WHERE g.InternalName = ? AND ct.ApplicationID = ? ORDER BY ct.ComponentType", ComponentGroupInternalName, ApplicationID)
    End Function

    ''' <summary>
    ''' The medium code of a group (the medium its components carry), by its internal name or
    ''' name.
    ''' </summary>
    Public Function GetMediumCode(ByVal componentGroup As String) As Object
        Return GetText(oConn, "SELECT MediumCode FROM ComponentTypeGroup WHERE InternalName = ? OR GroupName = ? LIMIT 1", componentGroup, componentGroup)
    End Function

#End Region

#Region "Manufacturers, master lists, adaptors and cavities"

    Public Function GetManufacturers() As DataTable
        Return GetTable(oConn, "SELECT ManufacturerID, Manufacturer FROM Manufacturer ORDER BY Manufacturer")
    End Function

    ''' <summary>
    ''' The manufacturers that have at least one model.
    ''' </summary>
    Public Function GetManufacturersWithComponentData() As DataTable
        Return GetTable(oConn, "SELECT ManufacturerID, Manufacturer FROM Manufacturer mf WHERE EXISTS (SELECT 1 FROM ModelCode m WHERE m.ManufacturerID = mf.ManufacturerID) ORDER BY Manufacturer")
    End Function

    ''' <summary>
    ''' The values a model property takes over the catalogue (of one component type when
    ''' ComponentType is given), sorted: the property's master list.
    ''' </summary>
    Public Function GetModelPropertyValues(ByVal PropInternalName As String, ByVal ComponentType As String) As DataTable
        Return MasterValues(PropInternalName, If(String.IsNullOrWhiteSpace(ComponentType), "", "ct.ComponentType = ?"), ComponentType)
    End Function

    ''' <summary>
    ''' The master list (values) of the property TableName over the models of a model family.
    ''' </summary>
    Public Function GetMasterTableByModelFamily(ByVal ModelFamily As String, ByVal TableName As String) As DataTable
        Return MasterValues(TableName, "m.BaseModel = ?", ModelFamily)
    End Function

    ''' <summary>
    ''' The master list (values) of the property TableName over the models of a component type.
    ''' </summary>
    Public Function GetMasterTableByComponentType(ByVal CompType As String, ByVal TableName As String) As DataTable
        Return MasterValues(TableName, "ct.ComponentType = ?", CompType)
    End Function

    Private Function MasterValues(ByVal InternalName As String, ByVal sCondition As String, ByVal oValue As Object) As DataTable
        Dim oValues As New List(Of Object) From {If(InternalName, "")}
        If sCondition <> String.Empty Then oValues.Add(oValue)
        Return GetTable(oConn, "SELECT DISTINCT " & ValueOfProperty & " AS Value" & ModelFrom & "JOIN Property p ON p.ObjectKind = 'Component' AND NOT p.IsDesignProperty AND p.InternalName = ? " &
                        "LEFT JOIN ModelPropertyValue v ON v.ModelCodeID = m.ModelCodeID AND v.PropertyID = p.PropertyID" &
                        If(sCondition = String.Empty, "", " WHERE " & sCondition) & " ORDER BY 1", oValues.ToArray())
    End Function

    ''' <summary>
    ''' The pump mounts of the catalogue (values of the model property PumpMount).
    ''' </summary>
    Public Function GetPumpMount() As DataTable
        Return NonEmpty(MasterValues("PumpMount", "", Nothing))
    End Function

    ''' <summary>
    ''' The motor frame sizes of the catalogue (values of the model property FrameSize).
    ''' </summary>
    Public Function GetMotorFrameSize() As DataTable
        Return NonEmpty(MasterValues("FrameSize", "", Nothing))
    End Function

    Private Shared Function NonEmpty(ByVal oTable As DataTable) As DataTable
        For Each oRow As DataRow In oTable.Select("Value = ''")
            oRow.Delete()
        Next
        oTable.AcceptChanges()
        Return oTable
    End Function

    ''' <summary>
    ''' Every row of a table of the database (Nothing when it has no such table).
    ''' </summary>
    Public Function GetTableData(ByVal TableName As String) As DataTable
        Dim sName As String = GetText(oConn, "SELECT name FROM sqlite_master WHERE type = 'table' AND name = ? COLLATE NOCASE", If(TableName, ""))
        If sName = String.Empty Then Return Nothing
        Return GetTable(oConn, "SELECT * FROM " & QuoteName(sName))
    End Function

    ''' <summary>
    ''' Makes a column of a table hold values of the given size. The columns of this database hold
    ''' text and numbers of any length, so nothing needs to change: True when the column exists.
    ''' </summary>
    Public Function UpdateTableSize(ByVal TableName As String, ByVal ColumnName As String, ByVal datatype As String, ByVal Size As Double) As Boolean
        Dim sName As String = GetText(oConn, "SELECT name FROM sqlite_master WHERE type = 'table' AND name = ? COLLATE NOCASE", If(TableName, ""))
        If sName = String.Empty Then Return False
        Return GetTable(oConn, "PRAGMA table_info(" & QuoteName(sName) & ")").Rows.Cast(Of DataRow)().Any(Function(r) String.Equals(r("name").ToString(), ColumnName, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Pump-motor adaptors (models with the properties PumpMount, FrameSize and Length) of an
    ''' application, for that frame size and pump mount (each blank for any) and face-to-face
    ''' length FTFLength (any when 0).
    ''' </summary>
    Public Function SelectPumpMotorAdaptor(ByVal FTFLength As Double, ByVal Framesize As String, ByVal pumpmount As String, ByVal appid As Integer) As DataTable
        Return SelectPumpMotorAdaptor(Nothing, String.Empty, FTFLength, Framesize, pumpmount, Nothing, Nothing, True, appid, False)
    End Function

    ''' <summary>
    ''' The same, of the manufacturers and model code (IsModelCodeSearch) or part number start,
    ''' matching the search criteria. The values are the catalogue's, in whatever language it was
    ''' filled in, so isItalian changes nothing here. Each column's Namespace names its property
    ''' (the adaptor dialog copies the chosen row into the model by it).
    ''' </summary>
    Public Function SelectPumpMotorAdaptor(ByVal manufacturers As String(), ByVal modelCodeorpartnumber As String, ByVal FTFLength As Double, ByVal Framesize As String, ByVal pumpmount As String, ByVal SearchCriteria As String(), ByVal SearchCondition As String(), ByVal IsModelCodeSearch As Boolean, ByVal appid As Integer, ByVal isItalian As Boolean) As DataTable
        Dim oFilter As ModelFilter = SearchFilter(appid, Nothing, manufacturers, If(IsModelCodeSearch, "m.ModelCode", "m.PartNumber"), modelCodeorpartnumber, SearchCriteria, SearchCondition)
        oFilter.Add("EXISTS (SELECT 1 FROM ModelPropertyValue v3 JOIN Property p3 ON p3.PropertyID = v3.PropertyID WHERE v3.ModelCodeID = m.ModelCodeID AND p3.InternalName = 'PumpMount')")
        oFilter.Criteria({"PumpMount", If(pumpmount, ""), "", "FrameSize", If(Framesize, ""), "", "Length", If(FTFLength > 0, FTFLength.ToString(CultureInfo.InvariantCulture), ""), ""}, {"=", "=", "="})
        Dim oTable As DataTable = ModelTable(oFilter)
        For Each oColumn As DataColumn In oTable.Columns
            oColumn.Namespace = oColumn.ColumnName
        Next
        Return oTable
    End Function

    ''' <summary>
    ''' The cartridge cavities defined by Definedby and named Name (each blank for any):
    ''' CavityID, CavityName, DefinedBy.
    ''' </summary>
    Public Function GetCavities(ByVal Definedby As String, ByVal Name As String) As DataTable
        Return GetTable(oConn, "SELECT CavityID, CavityName, DefinedBy FROM Cavity WHERE (? = '' OR DefinedBy = ?) AND (? = '' OR CavityName = ?) ORDER BY CavityName",
                        If(Definedby, ""), If(Definedby, ""), If(Name, ""), If(Name, ""))
    End Function

    ''' <summary>
    ''' Those who define cavities, as column Category.
    ''' </summary>
    Public Function GetCavitiesDefinedBy() As DataTable
        Return GetTable(oConn, "SELECT DISTINCT DefinedBy AS Category FROM Cavity WHERE DefinedBy <> '' ORDER BY DefinedBy")
    End Function

#End Region

#Region "Properties"

    Private Const PropertyColumns As String = "SELECT p.PropertyID, p.InternalName, p.DisplayName, p.SortKey, p.PropertyDataType, p.UnitCategory, p.Displayable, p.IsDesignProperty, p.IsPermanent FROM Property p "
    Private Const DesignPropertyColumns As String = "SELECT p.PropertyID, p.InternalName, p.DisplayName, p.SortKey, p.PropertyDataType, p.UnitCategory, p.Displayable, p.SearchOperator, p.SearchDeviation, p.LinkedModelPropertyID FROM Property p "
    Private Const ModelProperty As String = "p.ObjectKind = 'Component' AND NOT p.IsDesignProperty"
    Private Const DesignProperty As String = "p.ObjectKind = 'Component' AND p.IsDesignProperty"
    Private Const OfType As String = " AND p.PropertyID IN (SELECT PropertyID FROM ComponentTypeProperty WHERE ComponentTypeID = ?)"
    Private Const PropertyOrder As String = " ORDER BY p.SortKey, p.PropertyID"

    ''' <summary>
    ''' Every model property of components: PropertyID, InternalName, DisplayName, SortKey,
    ''' PropertyDataType, UnitCategory, Displayable, IsDesignProperty, IsPermanent.
    ''' </summary>
    Public Function GetProperties() As DataTable
        Return GetTable(oConn, PropertyColumns & "WHERE " & ModelProperty & PropertyOrder)
    End Function

    ''' <summary>
    ''' Every design property of components, with its search operator, deviation and linked model
    ''' property.
    ''' </summary>
    Public Function GetDesignProperties() As DataTable
        Return GetTable(oConn, DesignPropertyColumns & "WHERE " & DesignProperty & PropertyOrder)
    End Function

    ''' <summary>
    ''' The design property of that internal name (one row, or none).
    ''' </summary>
    Public Function GetDesignProperties(ByVal InternalName As String) As DataTable
        Return GetTable(oConn, DesignPropertyColumns & "WHERE " & DesignProperty & " AND p.InternalName = ?", InternalName)
    End Function

    ''' <summary>
    ''' The model properties of a component type (given as ID): PropertyID, InternalName,
    ''' DisplayName, SortKey, PropertyDataType, UnitCategory, ...
    ''' </summary>
    Public Function GetCompCustProperty(ByVal comTypeId As String) As DataTable
        Return GetTable(oConn, PropertyColumns & "WHERE " & ModelProperty & OfType & PropertyOrder, CInt(Val(comTypeId)))
    End Function

    ''' <summary>
    ''' The model properties that any of the component types carries.
    ''' </summary>
    Public Function GetComponentModelProperties(ByVal comTypeId As Integer()) As DataTable
        Dim oIDs As Object() = If(comTypeId, New Integer() {}).Select(Function(i) CObj(i)).ToArray()
        Return GetTable(oConn, PropertyColumns & "WHERE " & ModelProperty & " AND p.PropertyID IN (SELECT PropertyID FROM ComponentTypeProperty WHERE ComponentTypeID IN (" & InList(oIDs.Length) & "))" & PropertyOrder, oIDs)
    End Function

    ''' <summary>
    ''' The displayable model properties of a component type.
    ''' </summary>
    Public Function GetDisplayableModelProperties(ByVal ComponentTypeID As Integer) As DataTable
        Return GetTable(oConn, PropertyColumns & "WHERE " & ModelProperty & " AND p.Displayable" & OfType & PropertyOrder, ComponentTypeID)
    End Function

    ''' <summary>
    ''' The displayable design properties of a component type.
    ''' </summary>
    Public Function GetDisplayableDesignProperties(ByVal ComponentTypeID As Integer) As DataTable
        Return GetTable(oConn, DesignPropertyColumns & "WHERE " & DesignProperty & " AND p.Displayable" & OfType & PropertyOrder, ComponentTypeID)
    End Function

    ''' <summary>
    ''' The model properties that every one of the component types carries.
    ''' </summary>
    Private Function CommonProperties(ByVal sTypes As String, ByVal ParamArray values() As Object) As DataTable
        Return GetTable(oConn, PropertyColumns & "WHERE " & ModelProperty & " AND p.PropertyID IN (SELECT ctp.PropertyID FROM ComponentTypeProperty ctp WHERE ctp.ComponentTypeID IN (" & sTypes & ") " &
                        "GROUP BY ctp.PropertyID HAVING COUNT(*) = (SELECT COUNT(*) FROM ComponentType WHERE ComponentTypeID IN (" & sTypes & ")))" & PropertyOrder, values.Concat(values).ToArray())
    End Function

    ''' <summary>
    ''' The model properties common to every accessory type of an application.
    ''' </summary>
    Public Function GetAccesCommonProperties(ByVal AppID As Integer) As DataTable
        Return CommonProperties("SELECT ComponentTypeID FROM ComponentType WHERE IsAccessory AND ApplicationID = ?", AppID)
    End Function

    ''' <summary>
    ''' The model properties common to the component types whose IDs are in the table's first
    ''' column (or its column ComponentTypeId).
    ''' </summary>
    Public Function GetAccesCommonProperties(ByVal CompIDTable As DataTable) As DataTable
        Dim oIDs As New List(Of Object)
        If CompIDTable IsNot Nothing Then
            Dim iColumn As Integer = If(CompIDTable.Columns.Contains("ComponentTypeId"), CompIDTable.Columns.IndexOf("ComponentTypeId"), 0)
            For Each oRow As DataRow In CompIDTable.Rows
                If Not IsDBNull(oRow(iColumn)) AndAlso Not oIDs.Contains(CInt(oRow(iColumn))) Then oIDs.Add(CInt(oRow(iColumn)))
            Next
        End If
        Return CommonProperties(InList(oIDs.Count), oIDs.ToArray())
    End Function

    ''' <summary>
    ''' The model properties of the accessory type of that name (in every application).
    ''' </summary>
    Public Function GetAccesCommonProperties(ByVal ComponentType As String) As DataTable
        Return CommonProperties("SELECT ComponentTypeID FROM ComponentType WHERE IsAccessory AND ComponentType = ?", ComponentType)
    End Function

    ''' <summary>
    ''' The model properties common to every accessory type.
    ''' </summary>
    Public Function GetAllAccesCommonProperties() As DataTable
        Return CommonProperties("SELECT ComponentTypeID FROM ComponentType WHERE IsAccessory")
    End Function

    ''' <summary>
    ''' The model properties common to every (non-accessory) component type of an application.
    ''' </summary>
    Public Function GetCommonProperties(ByVal AppID As Integer) As DataTable
        Return CommonProperties("SELECT ComponentTypeID FROM ComponentType WHERE NOT IsAccessory AND NOT IsSubSystem AND ApplicationID = ?", AppID)
    End Function

    Public Function IsPropertyLinkedToComponentType(ByVal ComponentType As String, ByVal PropertyID As Integer, ByVal ApplicationID As Integer) As Boolean
        Return GetFlag(oConn, "SELECT COUNT(*) FROM ComponentTypeProperty ctp JOIN ComponentType ct ON ct.ComponentTypeID = ctp.ComponentTypeID " &
                       "WHERE ct.ComponentType = ? AND ct.ApplicationID = ? AND ctp.PropertyID = ?", ComponentType, ApplicationID, PropertyID)
    End Function

    ''' <summary>
    ''' The permanent model properties of a model with their values: InternalName, DisplayName,
    ''' Value.
    ''' </summary>
    Public Function GetPermanentProperty(ByVal modelCodeID As Integer) As DataTable
        Return GetTable(oConn, "SELECT p.InternalName, p.DisplayName, " & ValueOfProperty & " AS Value FROM Property p JOIN ModelCode m ON m.ModelCodeID = ? " &
                        "LEFT JOIN Manufacturer mf ON mf.ManufacturerID = m.ManufacturerID LEFT JOIN ModelPropertyValue v ON v.ModelCodeID = m.ModelCodeID AND v.PropertyID = p.PropertyID " &
                        "WHERE " & ModelProperty & " AND p.IsPermanent" & PropertyOrder, modelCodeID)
    End Function

    ''' <summary>
    ''' The permanent model properties of a component type of an application.
    ''' </summary>
    Public Function GetPermanentProperty(ByVal CompType As String, ByVal ApplicationID As Integer) As DataTable
        Return GetTable(oConn, PropertyColumns & "WHERE " & ModelProperty & " AND p.IsPermanent" & OfType & PropertyOrder, GetCompTypeIDFromCompType(CompType, ApplicationID))
    End Function

    Private Function PropertyValue(ByVal sColumn As String, ByVal sKind As String, ByVal InternalName As String) As Object
        Return GetValue(oConn, "SELECT " & sColumn & " FROM Property p WHERE " & sKind & " AND p.InternalName = ?", InternalName)
    End Function

    Public Overloads Function GetPropertyUnitCategoryID(ByVal PropertyID As Integer) As Integer
        Return GetInteger(oConn, "SELECT UnitCategory FROM Property WHERE PropertyID = ?", PropertyID)
    End Function

    ''' <summary>
    ''' The unit categories of the named component properties (model properties first): one row
    ''' per known name, InternalName, UnitCategory, DisplayName.
    ''' </summary>
    Public Overrides Function GetPropertyUnitCategoryIDFromInternalName(ByVal InternalName() As String) As DataTable
        Dim oNames As Object() = If(InternalName, New String() {}).Where(Function(n) n IsNot Nothing).Distinct().Select(Function(n) CObj(n)).ToArray()
        Return GetTable(oConn, "SELECT p.InternalName, p.UnitCategory, p.DisplayName FROM Property p WHERE p.ObjectKind = 'Component' AND p.InternalName IN (" & InList(oNames.Length) & ") " &
                        "AND NOT EXISTS (SELECT 1 FROM Property q WHERE q.ObjectKind = 'Component' AND q.InternalName = p.InternalName AND q.IsDesignProperty < p.IsDesignProperty)" & PropertyOrder, oNames)
    End Function

    Public Function IsPropertyCurencyType(ByVal InternalName As String) As Boolean
        Return GetFlag(oConn, "SELECT COUNT(*) FROM Property p JOIN PropertyDataType t ON t.PropertyDataTypeID = p.PropertyDataType WHERE p.ObjectKind = 'Component' AND p.InternalName = ? AND t.InternalName = 'Currency'", InternalName)
    End Function

    ''' <summary>
    ''' True when the component property has a numeric data type.
    ''' </summary>
    Public Function IsNumericProperty(ByVal InternalName As String) As Boolean
        Return GetFlag(oConn, "SELECT COUNT(*) FROM Property p JOIN PropertyDataType t ON t.PropertyDataTypeID = p.PropertyDataType WHERE p.ObjectKind = 'Component' AND p.InternalName = ? AND t.IsNumeric", InternalName)
    End Function

    Public Function IsNumericProperty(ByVal PropID As Integer) As Boolean
        Return GetFlag(oConn, "SELECT COUNT(*) FROM Property p JOIN PropertyDataType t ON t.PropertyDataTypeID = p.PropertyDataType WHERE p.PropertyID = ? AND t.IsNumeric", PropID)
    End Function

    ''' <summary>
    ''' The display name of a model property (the callers add the unit).
    ''' </summary>
    Public Overloads Function GetPropertyDisplayname(ByVal internalName As String, ByVal UnitType As Utilities.EnumUnitType) As String
        Return GetPropertyDisplayname(internalName)
    End Function

    Public Overloads Function GetPropertyDisplayname(ByVal propertyID As Integer, ByVal UnitType As Utilities.EnumUnitType) As String
        Return GetText(oConn, "SELECT DisplayName FROM Property WHERE PropertyID = ?", propertyID)
    End Function

    Public Overrides Function GetPropertyInternalName(ByVal PropertyID As Integer) As String
        Return GetText(oConn, "SELECT InternalName FROM Property WHERE PropertyID = ?", PropertyID)
    End Function

    ''' <summary>
    ''' A property's row (model or design) by ID.
    ''' </summary>
    Public Function GetPropertyDetailsByID(ByVal PropertyID As Integer) As DataTable
        Return GetTable(oConn, PropertyColumns & "WHERE p.PropertyID = ?", PropertyID)
    End Function

    ''' <summary>
    ''' The search operator (=, &lt;, &gt;, ...) of a design property.
    ''' </summary>
    Public Function GetDesignPropSearchOperator(ByVal DesignPropInternalName As String) As String
        Dim oValue As Object = PropertyValue("p.SearchOperator", DesignProperty, DesignPropInternalName)
        Return If(oValue Is Nothing, String.Empty, oValue.ToString())
    End Function

    ''' <summary>
    ''' The deviation (in percent) a model may differ from a design property's value.
    ''' </summary>
    Public Function GetDesignPropSearchDeviation(ByVal DesignPropInternalName As String) As Double
        Dim oValue As Object = PropertyValue("p.SearchDeviation", DesignProperty, DesignPropInternalName)
        Return If(oValue Is Nothing, 0, CDbl(oValue))
    End Function

    Public Function GetDesignPropLinkedModelPropertyID(ByVal DesignPropInternalName As String) As Integer
        Dim oValue As Object = PropertyValue("p.LinkedModelPropertyID", DesignProperty, DesignPropInternalName)
        Return If(oValue Is Nothing, 0, CInt(oValue))
    End Function

    ''' <summary>
    ''' Every component property: DisplayName, InternalName.
    ''' </summary>
    Public Function GetPropertiesDisplayNameAndInternalName() As DataTable
        Return GetTable(oConn, "SELECT p.DisplayName, p.InternalName FROM Property p WHERE p.ObjectKind = 'Component'" & PropertyOrder)
    End Function

    ''' <summary>
    ''' Every component property: PropertyDataType, InternalName.
    ''' </summary>
    Public Function GetPropertyTypeAndInternalName() As DataTable
        Return GetTable(oConn, "SELECT p.PropertyDataType, p.InternalName FROM Property p WHERE p.ObjectKind = 'Component'" & PropertyOrder)
    End Function

    ''' <summary>
    ''' Every component property: InternalName, UnitCategory, DisplayName.
    ''' </summary>
    Public Function GetPropertyUnitTypeAndDisplayName() As DataTable
        Return GetTable(oConn, "SELECT p.InternalName, p.UnitCategory, p.DisplayName FROM Property p WHERE p.ObjectKind = 'Component'" & PropertyOrder)
    End Function

#End Region

#Region "Property sets (PropertySpec)"

    ''' <summary>
    ''' The model (or design) properties of a component type as PropertySpecs, in sort order, with
    ''' the values of the model modelCodeID (empty when 0). A model's properties include every one
    ''' it has a value for. bDisplayableOnly leaves out those not shown.
    ''' </summary>
    Private Function PropertySpecs(ByVal ComponentTypeID As Integer, ByVal ModelCodeID As Integer, ByVal bDesign As Boolean, ByVal bDisplayableOnly As Boolean) As Properties
        Dim oTable As DataTable = GetTable(oConn, "SELECT p.InternalName, p.DisplayName, p.SortKey, p.PropertyDataType, p.UnitCategory, p.IsDesignProperty, p.Displayable, " &
            If(ModelCodeID = 0, "''", ValueOfProperty) & " AS Value FROM Property p LEFT JOIN ModelCode m ON m.ModelCodeID = ? LEFT JOIN Manufacturer mf ON mf.ManufacturerID = m.ManufacturerID " &
            "LEFT JOIN ModelPropertyValue v ON v.ModelCodeID = m.ModelCodeID AND v.PropertyID = p.PropertyID " &
            "WHERE " & If(bDesign, DesignProperty, ModelProperty) & If(bDisplayableOnly, " AND p.Displayable", "") &
            " AND (p.PropertyID IN (SELECT PropertyID FROM ComponentTypeProperty WHERE ComponentTypeID = ?) OR v.Value IS NOT NULL)" & PropertyOrder, ModelCodeID, ComponentTypeID)
        Dim oProperties As New Properties
        For Each oRow As DataRow In oTable.Rows
            Dim oSpec As New PropertySpec
            oSpec.InternalName = oRow("InternalName").ToString()
            oSpec.Name = oRow("DisplayName").ToString()
            oSpec.SortKey = CInt(oRow("SortKey"))
            oSpec.Datatype = CType(CInt(oRow("PropertyDataType")), PropertySpec.EnumDataType)
            oSpec.UnitCategory = CInt(oRow("UnitCategory"))
            oSpec.DesignProperty = CBool(oRow("IsDesignProperty"))
            oSpec.Displayable = CBool(oRow("Displayable"))
            oSpec.Visible = oSpec.Displayable
            oSpec.Value = oRow("Value").ToString()
            oSpec.InitalValue = oSpec.Value
            oProperties.AddProperty(oSpec)
        Next
        Return oProperties
    End Function

    Private Function ApplicationIDOf(ByVal ApplicationName As String) As Integer
        Return GetInteger(oConn, "SELECT ApplicationID FROM Application WHERE ApplicationName = ?", ApplicationName)
    End Function

    ''' <summary>
    ''' The design properties of a component type (by name) of an application (by name).
    ''' </summary>
    Public Function GetComponentDesignProperties(ByVal componentType As String, ByVal applicationType As String, ByVal UnitType As Utilities.EnumUnitType) As Properties
        Return GetComponentDesignProperties(componentType, ApplicationIDOf(applicationType), UnitType)
    End Function

    Public Function GetComponentDesignProperties(ByVal componentType As String, ByVal applicationTypeID As Integer, ByVal UnitType As Utilities.EnumUnitType) As Properties
        Return PropertySpecs(GetCompTypeIDFromCompType(componentType, applicationTypeID), 0, True, False)
    End Function

    ''' <summary>
    ''' The design properties shown when a symbol of the component type is inserted (the
    ''' displayable ones).
    ''' </summary>
    Public Function GetComponentDesignPropertiesInsertSymbol(ByVal componentType As String, ByVal applicationType As String, ByVal UnitType As Utilities.EnumUnitType) As Properties
        Return GetComponentDesignPropertiesInsertSymbol(componentType, ApplicationIDOf(applicationType), UnitType)
    End Function

    Public Function GetComponentDesignPropertiesInsertSymbol(ByVal componentType As String, ByVal ApplicationID As Integer, ByVal UnitType As Utilities.EnumUnitType) As Properties
        Return PropertySpecs(GetCompTypeIDFromCompType(componentType, ApplicationID), 0, True, True)
    End Function

    Public Function GetComponentDesignPropertiesInsertSymbolByID(ByVal componentTypeID As Integer, ByVal applicationTypeID As Integer, ByVal UnitType As Utilities.EnumUnitType) As Properties
        Return PropertySpecs(componentTypeID, 0, True, True)
    End Function

    ''' <summary>
    ''' The model properties of a model (by its model code) with their values.
    ''' </summary>
    Public Function GetModelPropertiesForApplicationNew(ByVal CompleteModelcode As String, ByVal UnitType As Utilities.EnumUnitType) As Properties
        Dim iModelCodeID As Integer = getModelCodeIDbyModelCode(CompleteModelcode)
        Return PropertySpecs(GetCompTypeIdByModelCodeID(CStr(iModelCodeID)), iModelCodeID, False, False)
    End Function

    ''' <summary>
    ''' The model properties of a component type offered when a symbol is inserted, with the
    ''' values of the model modelcode when given.
    ''' </summary>
    Public Function GetPropertiesInsertSymbol(ByVal componentType As String, ByVal applicationType As String, ByVal UnitType As Utilities.EnumUnitType, ByVal modelcode As String) As Properties
        Return GetPropertiesInsertSymbol(componentType, ApplicationIDOf(applicationType), UnitType, modelcode)
    End Function

    Public Function GetPropertiesInsertSymbol(ByVal componentType As String, ByVal ApplicationId As Integer, ByVal UnitType As Utilities.EnumUnitType, ByVal modelcode As String) As Properties
        Return GetPropertiesInsertSymbolByID(GetCompTypeIDFromCompType(componentType, ApplicationId), ApplicationId, UnitType, modelcode)
    End Function

    Public Function GetPropertiesInsertSymbolByID(ByVal ComonentID As Integer, ByVal ApplicationID As Integer, ByVal UnitType As Utilities.EnumUnitType, ByVal modelcode As String) As Properties
        Return PropertySpecs(ComonentID, getModelCodeIDbyModelCode(modelcode), False, False)
    End Function

    ''' <summary>
    ''' The same, with the values of the model of that part number.
    ''' </summary>
    Public Function GetPropertiesInsertSymbolByPartNumber(ByVal componentType As String, ByVal ApplicationID As Integer, ByVal UnitType As Utilities.EnumUnitType, ByVal PartNumber As String) As Properties
        Dim iModelCodeID As Integer = GetInteger(oConn, "SELECT ModelCodeID FROM ModelCode WHERE PartNumber = ? ORDER BY ModelCodeID LIMIT 1", If(PartNumber, "").Trim())
        Return PropertySpecs(GetCompTypeIDFromCompType(componentType, ApplicationID), iModelCodeID, False, False)
    End Function

#End Region

#Region "Saving models"

    Public Function getModelCodeIDbyModelCode(ByVal modelCode As String) As Integer
        Return GetInteger(oConn, "SELECT ModelCodeID FROM ModelCode WHERE ModelCode = ?", If(modelCode, "").Trim())
    End Function

    ''' <summary>
    ''' Adds the model that the properties describe (ModelCode must be among them) to a component
    ''' type of an application. False when it has no model code or the code is taken.
    ''' </summary>
    Public Function InsertCompData(ByVal oCompData As Properties, ByVal compTypeID As Integer, ByVal ApplicationID As Integer, ByVal UnitType As Utilities.EnumUnitType) As Boolean
        Dim sMessage As String = String.Empty
        Return SaveModel(oCompData, 0, compTypeID, ApplicationID, sMessage)
    End Function

    ''' <summary>
    ''' Writes the properties over the model IDModelCode. False, with the reason in strMsg, when
    ''' the model does not exist or the properties hold no model code; strMsg also names the
    ''' properties the database does not know (their values are not kept).
    ''' </summary>
    Public Function UpdateComponentData(ByVal oCompData As Properties, ByVal IDModelCode As Integer, ByRef strMsg As String, ByVal UnitType As Utilities.EnumUnitType) As Boolean
        strMsg = String.Empty
        If GetInteger(oConn, "SELECT COUNT(*) FROM ModelCode WHERE ModelCodeID = ?", IDModelCode) = 0 Then
            strMsg = "Model code ID " & IDModelCode & " does not exist."
            Return False
        End If
        Return SaveModel(oCompData, IDModelCode, 0, 0, strMsg)
    End Function

    ''' <summary>
    ''' Inserts (ModelCodeID 0) or updates a model from its properties: ModelCode, Manufacturer,
    ''' BaseModel, PartNumber and DataSheet into its row, every other known model property into
    ''' its values, all in one transaction.
    ''' </summary>
    Private Function SaveModel(ByVal oCompData As Properties, ByVal ModelCodeID As Integer, ByVal ComponentTypeID As Integer, ByVal ApplicationID As Integer, ByRef strMsg As String) As Boolean
        If oCompData Is Nothing Then Return False
        Dim oFixed As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each sName As String In FixedProperties
            Dim oSpec As PropertySpec = oCompData.Item(sName)
            oFixed(sName) = If(oSpec Is Nothing OrElse oSpec.Value Is Nothing, String.Empty, oSpec.Value.Trim())
        Next
        If oFixed("ModelCode") = String.Empty Then
            strMsg = "The model has no model code."
            Return False
        End If
        If ModelCodeID = 0 AndAlso getModelCodeIDbyModelCode(oFixed("ModelCode")) <> 0 Then
            strMsg = "Model code " & oFixed("ModelCode") & " already exists."
            Return False
        End If
        Dim oUnknown As New List(Of String)
        Execute(oConn, "BEGIN")
        Try
            Dim oManufacturerID As Object = Nothing
            If oFixed("Manufacturer") <> String.Empty Then
                Execute(oConn, "INSERT OR IGNORE INTO Manufacturer (Manufacturer) VALUES (?)", oFixed("Manufacturer"))
                oManufacturerID = GetInteger(oConn, "SELECT ManufacturerID FROM Manufacturer WHERE Manufacturer = ?", oFixed("Manufacturer"))
            End If
            If ModelCodeID = 0 Then
                Execute(oConn, "INSERT INTO ModelCode (ModelCode, ComponentTypeID, ApplicationID, ManufacturerID, BaseModel, PartNumber, DataSheet) VALUES (?, ?, ?, ?, ?, ?, ?)",
                        oFixed("ModelCode"), ComponentTypeID, If(ApplicationID > 0, CObj(ApplicationID), Nothing), oManufacturerID, oFixed("BaseModel"), oFixed("PartNumber"), oFixed("DataSheet"))
                ModelCodeID = LastInsertId(oConn)
            Else
                Execute(oConn, "UPDATE ModelCode SET ModelCode = ?, ManufacturerID = ?, BaseModel = ?, PartNumber = ?, DataSheet = ? WHERE ModelCodeID = ?",
                        oFixed("ModelCode"), oManufacturerID, oFixed("BaseModel"), oFixed("PartNumber"), oFixed("DataSheet"), ModelCodeID)
            End If
            For Each oSpec As PropertySpec In oCompData
                If IsFixedProperty(oSpec.InternalName) Then Continue For
                Dim iPropertyID As Integer = GetInteger(oConn, "SELECT p.PropertyID FROM Property p WHERE " & ModelProperty & " AND p.InternalName = ?", oSpec.InternalName)
                If iPropertyID = 0 Then
                    oUnknown.Add(oSpec.InternalName)
                ElseIf String.IsNullOrEmpty(oSpec.Value) Then
                    Execute(oConn, "DELETE FROM ModelPropertyValue WHERE ModelCodeID = ? AND PropertyID = ?", ModelCodeID, iPropertyID)
                Else
                    Execute(oConn, "INSERT OR REPLACE INTO ModelPropertyValue (ModelCodeID, PropertyID, Value) VALUES (?, ?, ?)", ModelCodeID, iPropertyID, oSpec.Value)
                End If
            Next
            Execute(oConn, "COMMIT")
        Catch
            Execute(oConn, "ROLLBACK")
            Throw
        End Try
        If oUnknown.Count > 0 Then strMsg = "Properties not in the library: " & String.Join(", ", oUnknown)
        Return True
    End Function

    ''' <summary>
    ''' Saves each accessory's model (see SaveAccessory); True when every one was saved.
    ''' </summary>
    Public Function SaveAccessories(ByVal oAccesris As Accessories, ByVal Application As String, ByVal UnitType As Utilities.EnumUnitType) As Boolean
        If oAccesris Is Nothing Then Return False
        Dim bAll As Boolean = True
        For Each oAccessory As Accessory In oAccesris
            bAll = SaveModelOfAccessory(oAccessory, Application) AndAlso bAll
        Next
        Return bAll
    End Function

    ''' <summary>
    ''' Saves an accessory's model data to the library: a new model of its component type in the
    ''' application, or over the model of the same model code.
    ''' </summary>
    Public Sub SaveAccessory(ByVal oAccessory As Accessory, ByVal Application As String, ByVal UnitType As Utilities.EnumUnitType)
        SaveModelOfAccessory(oAccessory, Application)
    End Sub

    Private Function SaveModelOfAccessory(ByVal oAccessory As Accessory, ByVal Application As String) As Boolean
        If oAccessory Is Nothing OrElse oAccessory.ModelData Is Nothing Then Return False
        Dim iApplicationID As Integer = ApplicationIDOf(Application)
        Dim oCode As PropertySpec = oAccessory.ModelData.Item("ModelCode")
        Dim iModelCodeID As Integer = If(oCode Is Nothing, 0, getModelCodeIDbyModelCode(oCode.Value))
        Dim sMessage As String = String.Empty
        If iModelCodeID <> 0 Then Return SaveModel(oAccessory.ModelData, iModelCodeID, 0, 0, sMessage)
        Dim iTypeID As Integer = GetCompTypeIDFromCompType(oAccessory.ComponentType, iApplicationID)
        If iTypeID = 0 Then Return False
        Return SaveModel(oAccessory.ModelData, 0, iTypeID, iApplicationID, sMessage)
    End Function

#End Region

#Region "Symbols, accessories and documents of models"

    ''' <summary>
    ''' Links a symbol of a library to a model (once).
    ''' </summary>
    Public Sub LinkComponentToSymbol(ByVal symbolname As String, ByVal modelCodeID As Integer, ByVal LibraryID As Integer)
        Execute(oConn, "INSERT OR IGNORE INTO ModelSymbol (ModelCodeID, SymbolName, LibraryID) VALUES (?, ?, ?)", modelCodeID, symbolname, LibraryID)
    End Sub

    ''' <summary>
    ''' Removes every symbol link of a model; True when there was one.
    ''' </summary>
    Public Function DeleteModelCodeSymbolLink(ByVal modelCodeID As Integer) As Boolean
        Return Execute(oConn, "DELETE FROM ModelSymbol WHERE ModelCodeID = ?", modelCodeID) > 0
    End Function

    ''' <summary>
    ''' Removes every model link of a symbol of a library; True when there was one.
    ''' </summary>
    Public Function DeleteModelCodeSymbolLink(ByVal SymbolName As String, ByVal LibraryID As Integer) As Boolean
        Return Execute(oConn, "DELETE FROM ModelSymbol WHERE SymbolName = ? AND LibraryID = ?", SymbolName, LibraryID) > 0
    End Function

    Private Const SymbolColumns As String = "SELECT DISTINCT s.SymbolName, s.LibraryID, m.ModelCode, m.ModelCodeID FROM ModelSymbol s JOIN ModelCode m ON m.ModelCodeID = s.ModelCodeID "

    ''' <summary>
    ''' The symbols linked to the models of a model family: SymbolName, LibraryID, ModelCode,
    ''' ModelCodeID.
    ''' </summary>
    Public Function GetSymbolNamesFromBaseModel(ByVal baseModel As String) As DataTable
        Return GetTable(oConn, SymbolColumns & "WHERE m.BaseModel = ? ORDER BY s.SymbolName", If(baseModel, "").Trim())
    End Function

    Public Function GetSymbolNamesFromModelCode(ByVal ModelCode As String) As DataTable
        Return GetTable(oConn, SymbolColumns & "WHERE m.ModelCode = ? ORDER BY s.SymbolName", If(ModelCode, "").Trim())
    End Function

    ''' <summary>
    ''' The symbols linked to the models whose model code contains ModelCode.
    ''' </summary>
    Public Function GetSymbolNamesFromPartialModelCode(ByVal ModelCode As String) As DataTable
        Return GetTable(oConn, SymbolColumns & "WHERE m.ModelCode LIKE ? ORDER BY s.SymbolName", "%" & If(ModelCode, "").Trim() & "%")
    End Function

    Public Function GetSymbolNamesFromPartNumber(ByVal PartNumber As String) As DataTable
        Return GetTable(oConn, SymbolColumns & "WHERE m.PartNumber = ? ORDER BY s.SymbolName", If(PartNumber, "").Trim())
    End Function

    Public Function GetSymbolsLinkedToModelCodeAndCompType(ByVal ModelCode As String, ByVal ComponentTypeID As Integer) As DataTable
        Return GetTable(oConn, SymbolColumns & "WHERE m.ModelCode = ? AND m.ComponentTypeID = ? ORDER BY s.SymbolName", If(ModelCode, "").Trim(), ComponentTypeID)
    End Function

    Public Function GetSymbolsLinkedToModelCodeAndCompType(ByVal ModelCode As String, ByVal ComponentTypeID As Integer, ByVal LibraryID As Integer) As DataTable
        Return GetTable(oConn, SymbolColumns & "WHERE m.ModelCode = ? AND m.ComponentTypeID = ? AND s.LibraryID = ? ORDER BY s.SymbolName", If(ModelCode, "").Trim(), ComponentTypeID, LibraryID)
    End Function

    ''' <summary>
    ''' The symbols linked to the models of a manufacturer's model family of the component types.
    ''' </summary>
    Public Function GetSymbolsLinkedToBaseModelManufacturerNCompTypeID(ByVal Manfacturer As String, ByVal CompTypeID As Integer(), ByVal baseModel As String) As DataTable
        Dim oValues As New List(Of Object) From {If(Manfacturer, "").Trim(), If(baseModel, "").Trim()}
        oValues.AddRange(If(CompTypeID, New Integer() {}).Select(Function(i) CObj(i)))
        Return GetTable(oConn, SymbolColumns & "JOIN Manufacturer mf ON mf.ManufacturerID = m.ManufacturerID WHERE mf.Manufacturer = ? AND m.BaseModel = ? " &
                        "AND m.ComponentTypeID IN (" & InList(oValues.Count - 2) & ") ORDER BY s.SymbolName", oValues.ToArray())
    End Function

    ''' <summary>
    ''' The accessories linked to a model: ModelCode, ComponentType, Manufacturer, ModelCodeID,
    ''' ComponentTypeID (all of the accessory) and the quantity linked, Qty.
    ''' </summary>
    Public Function GetLinkAccessoryData(ByVal modelCodeID As Integer) As DataTable
        Return GetTable(oConn, "SELECT m.ModelCode, ct.ComponentType, mf.Manufacturer, m.ModelCodeID, m.ComponentTypeID, a.Quantity AS Qty FROM ModelAccessory a " &
                        "JOIN ModelCode m ON m.ModelCodeID = a.AccessoryModelCodeID JOIN ComponentType ct ON ct.ComponentTypeID = m.ComponentTypeID " &
                        "LEFT JOIN Manufacturer mf ON mf.ManufacturerID = m.ManufacturerID WHERE a.ModelCodeID = ? ORDER BY m.ModelCode", modelCodeID)
    End Function

    ''' <summary>
    ''' The accessory models linked to a model, with ComponentTypeId last.
    ''' </summary>
    Public Function GetLinkedAccessory(ByVal modelCodeID As Integer) As DataTable
        Dim oFilter As New ModelFilter
        oFilter.Add("m.ModelCodeID IN (SELECT AccessoryModelCodeID FROM ModelAccessory WHERE ModelCodeID = ?)", modelCodeID)
        Return ModelTable(oFilter, True)
    End Function

    ''' <summary>
    ''' The accessory models linked to any model of the same component type as this model, with
    ''' ComponentTypeId and the largest quantity linked, Qty, last.
    ''' </summary>
    Public Function GetLinkedAccessoryofSameComponentType(ByVal modelCodeID As Integer) As DataTable
        Const sLinks As String = "FROM ModelAccessory a JOIN ModelCode o ON o.ModelCodeID = a.ModelCodeID WHERE o.ComponentTypeID = (SELECT ComponentTypeID FROM ModelCode WHERE ModelCodeID = ?)"
        Dim oFilter As New ModelFilter
        oFilter.Add("m.ModelCodeID IN (SELECT a.AccessoryModelCodeID " & sLinks & ")", modelCodeID)
        Dim oTable As DataTable = ModelTable(oFilter, True)
        oTable.Columns.Add("Qty", GetType(Integer))
        For Each oRow As DataRow In oTable.Rows
            oRow("Qty") = GetInteger(oConn, "SELECT MAX(a.Quantity) " & sLinks & " AND a.AccessoryModelCodeID = ?", modelCodeID, oRow("ModelCodeID"))
        Next
        Return oTable
    End Function

    Private Const DocumentColumns As String = "SELECT d.DocumentID, d.FileName, d.Description, f.FolderName, f.FolderPath, f.isWebFolder, d.DocCategory FROM Document d LEFT JOIN DocumentFolder f ON f.FolderID = d.FolderID "

    ''' <summary>
    ''' The documents linked to a model: DocumentID, FileName, Description, FolderName,
    ''' FolderPath, isWebFolder, DocCategory.
    ''' </summary>
    Public Function GetLinkDocs(ByVal modelCodeID As Integer) As DataTable
        Return GetTable(oConn, DocumentColumns & "JOIN ModelDocument md ON md.DocumentID = d.DocumentID WHERE md.ModelCodeID = ? ORDER BY d.FileName", modelCodeID)
    End Function

    ''' <summary>
    ''' The documents of a category (any when blank) whose file name contains FileName.
    ''' </summary>
    Public Function GetDocuments(ByVal DocCategory As String, ByVal FileName As String) As DataTable
        Return GetTable(oConn, DocumentColumns & "WHERE (? = '' OR d.DocCategory = ?) AND d.FileName LIKE ? ORDER BY d.FileName",
                        If(DocCategory, ""), If(DocCategory, ""), "%" & If(FileName, "").Trim() & "%")
    End Function

    ''' <summary>
    ''' The document categories in use (column Description).
    ''' </summary>
    Public Function GetDocumentDescriptions() As DataTable
        Return GetTable(oConn, "SELECT DISTINCT DocCategory AS Description FROM Document WHERE DocCategory <> '' ORDER BY DocCategory")
    End Function

    ''' <summary>
    ''' Where a document lies: file name, folder name and folder path (empty when unknown).
    ''' </summary>
    Public Function GetDocPath(ByVal documentID As Integer) As String()
        Dim oTable As DataTable = GetTable(oConn, DocumentColumns & "WHERE d.DocumentID = ?", documentID)
        If oTable.Rows.Count = 0 Then Return {String.Empty, String.Empty, String.Empty}
        Return {oTable.Rows(0)("FileName").ToString(), oTable.Rows(0)("FolderName").ToString(), oTable.Rows(0)("FolderPath").ToString()}
    End Function

#End Region

#Region "Display properties"

    ''' <summary>
    ''' The display properties of a component type, with IsVisible.
    ''' </summary>
    Public Function GetComponentDisplayProperties(ByVal comTypeId As Integer) As DataTable
        Return GetTable(oConn, "SELECT d.DisplayPropertyID, d.InternalName, d.DisplayName, l.IsVisible FROM DisplayProperty d JOIN ComponentTypeDisplayProperty l ON l.DisplayPropertyID = d.DisplayPropertyID " &
                        "WHERE l.ComponentTypeID = ? ORDER BY d.DisplayName", comTypeId)
    End Function

    Public Function GetComponentDisplayProperties(ByVal ComponentType As String, ByVal ApplicationId As Integer) As DataTable
        Return GetComponentDisplayProperties(GetCompTypeIDFromCompType(ComponentType, ApplicationId))
    End Function

    Public Function GetDisplayPropertyID(ByVal displayName As String) As Integer
        Return GetInteger(oConn, "SELECT DisplayPropertyID FROM DisplayProperty WHERE ObjectKind = 'Component' AND DisplayName = ?", displayName)
    End Function

    Public Function GetDisplayPropertyInternalName(ByVal displayName As String) As String
        Return GetText(oConn, "SELECT InternalName FROM DisplayProperty WHERE ObjectKind = 'Component' AND DisplayName = ?", displayName)
    End Function

    Public Function GetDisplayPropertyDisplayName(ByVal InternalName As String) As String
        Return GetText(oConn, "SELECT DisplayName FROM DisplayProperty WHERE ObjectKind = 'Component' AND InternalName = ?", InternalName)
    End Function

    ''' <summary>
    ''' Adds a display property of components; its new ID.
    ''' </summary>
    Public Function AddDisplayProperty(ByVal Name As String, ByVal IntName As String) As Integer
        Execute(oConn, "INSERT INTO DisplayProperty (ObjectKind, InternalName, DisplayName) VALUES ('Component', ?, ?)", IntName, Name)
        Return LastInsertId(oConn)
    End Function

    ''' <summary>
    ''' The same; the callers' OLE DB transaction cannot take part on this ODBC connection, so the
    ''' statement commits on its own.
    ''' </summary>
    Public Function AddDisplayProperty(ByVal Name As String, ByVal IntName As String, ByVal oTrans As OleDbTransaction) As Integer
        Return AddDisplayProperty(Name, IntName)
    End Function

    ''' <summary>
    ''' Renames the display property of that ID.
    ''' </summary>
    Public Function UpdateDisplayProperty(ByVal Name As String, ByVal PropertyID As Integer) As Boolean
        Return Execute(oConn, "UPDATE DisplayProperty SET DisplayName = ? WHERE DisplayPropertyID = ?", Name, PropertyID) > 0
    End Function

    ''' <summary>
    ''' Shows (or hides) a display property on a component type, adding the link when missing.
    ''' </summary>
    Public Function AddComponentDisplayProperty(ByVal displayPropID As Integer, ByVal ComponentTypeID As Integer, ByVal isVisible As Boolean) As Boolean
        Return Execute(oConn, "INSERT OR REPLACE INTO ComponentTypeDisplayProperty (ComponentTypeID, DisplayPropertyID, IsVisible) VALUES (?, ?, ?)", ComponentTypeID, displayPropID, isVisible) > 0
    End Function

    ''' <summary>
    ''' The same; the OLE DB transaction cannot take part on this ODBC connection.
    ''' </summary>
    Public Function LinkDisplayPropertyToComponent(ByVal displayPropID As Integer, ByVal ComponentTypeID As Integer, ByVal isVisible As Boolean, ByVal oTrans As OleDbTransaction) As Boolean
        Return AddComponentDisplayProperty(displayPropID, ComponentTypeID, isVisible)
    End Function

    Public Function DeleteDisplayPropertyCompTypelink(ByVal compTypeID As Integer, ByVal propertyID As Integer) As Boolean
        Return Execute(oConn, "DELETE FROM ComponentTypeDisplayProperty WHERE ComponentTypeID = ? AND DisplayPropertyID = ?", compTypeID, propertyID) > 0
    End Function

    Public Function IsDisplayPropertyLinkedToComponentType(ByVal comptypeID As Integer, ByVal PropertyID As Integer) As Boolean
        Return GetFlag(oConn, "SELECT COUNT(*) FROM ComponentTypeDisplayProperty WHERE ComponentTypeID = ? AND DisplayPropertyID = ?", comptypeID, PropertyID)
    End Function

    ''' <summary>
    ''' Puts a property at position PropIndex of a display property's text, with its prefix,
    ''' suffix and whether its unit is shown.
    ''' </summary>
    Public Function AddDisplayPropertyInfo(ByVal displayPropID As Integer, ByVal PropertyID As Integer, ByVal isDesignProp As Boolean, ByVal Prefix As String, ByVal Suffix As String, ByVal ShowUnit As Boolean, ByVal PropIndex As Integer) As Boolean
        Return Execute(oConn, "INSERT INTO DisplayPropertyInfo (DisplayPropertyID, PropertyIndex, PropertyID, IsDesignProperty, Prefix, Suffix, ShowUnit) VALUES (?, ?, ?, ?, ?, ?, ?)",
                       displayPropID, PropIndex, PropertyID, isDesignProp, If(Prefix, ""), If(Suffix, ""), ShowUnit) > 0
    End Function

    ''' <summary>
    ''' The same; the OLE DB transaction cannot take part on this ODBC connection.
    ''' </summary>
    Public Function AddDisplayPropertyInfo(ByVal displayPropID As Integer, ByVal PropertyID As Integer, ByVal isDesignProp As Boolean, ByVal Prefix As String, ByVal Suffix As String, ByVal ShowUnit As Boolean, ByVal PropIndex As Integer, ByVal oTrans As OleDbTransaction) As Boolean
        Return AddDisplayPropertyInfo(displayPropID, PropertyID, isDesignProp, Prefix, Suffix, ShowUnit, PropIndex)
    End Function

    Public Function UpdateDisplayPropertyInfo(ByVal displayPropID As Integer, ByVal PropertyID As Integer, ByVal isDesignProp As Boolean, ByVal Prefix As String, ByVal Suffix As String, ByVal ShowUnit As Boolean, ByVal PropIndex As Integer) As Boolean
        Return Execute(oConn, "UPDATE DisplayPropertyInfo SET PropertyID = ?, IsDesignProperty = ?, Prefix = ?, Suffix = ?, ShowUnit = ? WHERE DisplayPropertyID = ? AND PropertyIndex = ?",
                       PropertyID, isDesignProp, If(Prefix, ""), If(Suffix, ""), ShowUnit, displayPropID, PropIndex) > 0
    End Function

    Public Function DeleteDisplayPropertyInfo(ByVal DisplayPropID As Integer, ByVal PropertyIndex As Integer) As Boolean
        Return Execute(oConn, "DELETE FROM DisplayPropertyInfo WHERE DisplayPropertyID = ? AND PropertyIndex = ?", DisplayPropID, PropertyIndex) > 0
    End Function

    Public Function DisplayPropertyInfoExist(ByVal DisplayPropID As Integer, ByVal PropertyIndex As Integer) As Boolean
        Return GetFlag(oConn, "SELECT COUNT(*) FROM DisplayPropertyInfo WHERE DisplayPropertyID = ? AND PropertyIndex = ?", DisplayPropID, PropertyIndex)
    End Function

    Private Const InfoColumns As String = "SELECT i.DisplayPropertyID, i.PropertyIndex, i.PropertyID, i.IsDesignProperty, i.Prefix, i.Suffix, i.ShowUnit"

    ''' <summary>
    ''' The parts of the display properties whose IDs are in the table (its column
    ''' DisplayPropertyID, else the first), each with its property's InternalName, DisplayName
    ''' (as PropertyName), UnitCategory and PropertyDataType.
    ''' </summary>
    Public Overrides Function GetDisplayPropertyInfoWithPropDetails(ByVal displayPropID As DataTable) As DataTable
        Dim oIDs As New List(Of Object)
        If displayPropID IsNot Nothing AndAlso displayPropID.Columns.Count > 0 Then
            Dim iColumn As Integer = If(displayPropID.Columns.Contains("DisplayPropertyID"), displayPropID.Columns.IndexOf("DisplayPropertyID"), 0)
            For Each oRow As DataRow In displayPropID.Rows
                If Not IsDBNull(oRow(iColumn)) AndAlso Not oIDs.Contains(CInt(oRow(iColumn))) Then oIDs.Add(CInt(oRow(iColumn)))
            Next
        End If
        Return GetTable(oConn, InfoColumns & ", p.InternalName, p.DisplayName AS PropertyName, p.UnitCategory, p.PropertyDataType FROM DisplayPropertyInfo i JOIN Property p ON p.PropertyID = i.PropertyID " &
                        "WHERE i.DisplayPropertyID IN (" & InList(oIDs.Count) & ") ORDER BY i.DisplayPropertyID, i.PropertyIndex", oIDs.ToArray())
    End Function

    ''' <summary>
    ''' Every display property of components with the unit category of the first property of its
    ''' text (0 when none): DisplayPropertyID, InternalName, DisplayName, UnitCategory.
    ''' </summary>
    Public Function GetDisplayPropertyWithUnitCategory() As DataTable
        Return GetTable(oConn, "SELECT d.DisplayPropertyID, d.InternalName, d.DisplayName, COALESCE((SELECT p.UnitCategory FROM DisplayPropertyInfo i JOIN Property p ON p.PropertyID = i.PropertyID " &
                        "WHERE i.DisplayPropertyID = d.DisplayPropertyID ORDER BY i.PropertyIndex LIMIT 1), 0) AS UnitCategory FROM DisplayProperty d WHERE d.ObjectKind = 'Component' ORDER BY d.DisplayName")
    End Function

#End Region

#Region "Data upgrades"

    ''' <summary>
    ''' True when the CAD 2018 upgrade (UpdatetoCAD2018) has been made on this database.
    ''' </summary>
    Public Function isDataAlreadyMigrated() As Boolean
        Return GetFlag(oConn, "SELECT COUNT(*) FROM DataMigration WHERE Version = 'CAD2018'")
    End Function

    ''' <summary>
    ''' True when the CAD 2019 upgrade (UpdatetoCAD2019) has been made on this database.
    ''' </summary>
    Public Function isDataAlreadyMigratedIn700() As Boolean
        Return GetFlag(oConn, "SELECT COUNT(*) FROM DataMigration WHERE Version = 'CAD2019'")
    End Function

    ''' <summary>
    ''' Upgrades the data database in the folder oPath (this one when blank) to the CAD 2018
    ''' release: makes it from the scripts if missing and marks the upgrade. True when the mark
    ''' was not there before.
    ''' </summary>
    Public Function UpdatetoCAD2018(ByVal oPath As String) As Boolean
        Return MarkUpgrade(oPath, "CAD2018")
    End Function

    ''' <summary>
    ''' The same for the CAD 2019 release.
    ''' </summary>
    Public Function UpdatetoCAD2019(ByVal oPath As String) As Boolean
        Return MarkUpgrade(oPath, "CAD2019")
    End Function

    Private Function MarkUpgrade(ByVal oPath As String, ByVal sVersion As String) As Boolean
        If String.IsNullOrWhiteSpace(oPath) Then Return Execute(oConn, "INSERT OR IGNORE INTO DataMigration (Version) VALUES (?)", sVersion) > 0
        Using oOther As OdbcConnection = OpenDataDatabaseIn(oPath)
            Return Execute(oOther, "INSERT OR IGNORE INTO DataMigration (Version) VALUES (?)", sVersion) > 0
        End Using
    End Function

#End Region

End Class
