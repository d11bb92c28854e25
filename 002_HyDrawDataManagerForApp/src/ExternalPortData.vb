Imports HyDrawCAD2022_Utility
Imports HyDrawSystem

''' <summary>
''' External ports in the data database: the port properties and display properties, and the
''' port-size library (table PortSize, one column per port model property). Values are in the
''' database's units; the caller converts them.
''' </summary>
Public Class ExternalPortData
    Inherits KindPropertiesData

    ''' <summary>
    ''' Opens (or makes) the data database in DataPath.
    ''' </summary>
    Public Sub New(ByVal DataPath As String, ByVal oUtility As CUtility)
        MyBase.New("Port")
        oConn = OpenDataDatabaseIn(DataPath)
    End Sub

    Private Const sPortProperties As String = "FROM Property p WHERE p.ObjectKind = 'Port' AND p.IsDesignProperty = ? AND p.Displayable >= ? ORDER BY p.SortKey, p.PropertyID"

    ''' <summary>
    ''' The port model properties: PropertyID, InternalName, DisplayName, PropertyDataType,
    ''' UnitCategory, SortKey.
    ''' </summary>
    Public Function GetProperties() As DataTable
        Return GetTable(oConn, "SELECT p.PropertyID, p.InternalName, p.DisplayName, p.PropertyDataType, p.UnitCategory, p.SortKey " & sPortProperties, 0, 0)
    End Function

    ''' <summary>
    ''' The port design properties (columns as GetProperties).
    ''' </summary>
    Public Function GetPortDesignProperties() As DataTable
        Return GetTable(oConn, "SELECT p.PropertyID, p.InternalName, p.DisplayName, p.PropertyDataType, p.UnitCategory, p.SortKey " & sPortProperties, 1, 0)
    End Function

    Public Function GetPortProperties(ByVal UnitType As Integer) As Properties
        Return Specs(sPortProperties, 0, 0)
    End Function

    Public Function GetPortDesignProperties(ByVal UnitType As Integer) As Properties
        Return Specs(sPortProperties, 1, 0)
    End Function

    ''' <summary>
    ''' The port model properties shown when a symbol is inserted (the displayable ones).
    ''' </summary>
    Public Function GetPortPropertiesInsertSymbol(ByVal UnitType As Integer) As Properties
        Return Specs(sPortProperties, 0, 1)
    End Function

    Public Function GetPortDesignPropertiesInsertSymbol(ByVal UnitType As Integer) As Properties
        Return Specs(sPortProperties, 1, 1)
    End Function

    ''' <summary>
    ''' The display name of a port model or design property.
    ''' </summary>
    Public Function GetPortPropertyDisplayName(ByVal internalName As String) As String
        Return GetText(oConn, "SELECT DisplayName FROM Property WHERE ObjectKind = 'Port' AND InternalName = ? ORDER BY IsDesignProperty", internalName)
    End Function

    ''' <summary>
    ''' The port display properties with the properties they show: DisplayPropertyID, InternalName,
    ''' DisplayName, PropertyIndex, PropertyInternalName, UnitCategory.
    ''' </summary>
    Public Function GetPortDisplayPropertyWithUnitCategory() As DataTable
        Return GetTable(oConn, "SELECT d.DisplayPropertyID, d.InternalName, d.DisplayName, i.PropertyIndex, p.InternalName AS PropertyInternalName, IFNULL(p.UnitCategory, 0) AS UnitCategory " &
                        "FROM DisplayProperty d LEFT JOIN DisplayPropertyInfo i ON i.DisplayPropertyID = d.DisplayPropertyID LEFT JOIN Property p ON p.PropertyID = i.PropertyID " &
                        "WHERE d.ObjectKind = 'Port' ORDER BY d.DisplayName, i.PropertyIndex")
    End Function

    ''' <summary>
    ''' The port types of the library (column 0).
    ''' </summary>
    Public Function GetPortType() As DataTable
        Return GetTable(oConn, "SELECT DISTINCT PortType FROM PortSize ORDER BY PortType")
    End Function

    ''' <summary>
    ''' The sizes of a port type whose rated pressure and (pressure line or return line) maximum flow
    ''' reach the values given in the database's units (an empty value asks nothing), lowest flow
    ''' first.
    ''' </summary>
    Public Function GetPortSizeData(ByVal pressureLine As Boolean, ByVal PortType As String, ByVal maxPressure As String, ByVal maxFlow As String, ByVal unitType As Integer) As DataTable
        Dim sFlow As String = If(pressureLine, "PressureLineMaxFlow", "ReturnLineMaxFlow")
        Return GetTable(oConn, "SELECT * FROM PortSize WHERE PortType = ? AND (? = '' OR RatedPressure >= CAST(? AS REAL)) AND (? = '' OR " & sFlow & " >= CAST(? AS REAL)) ORDER BY " & sFlow,
                        PortType, If(maxPressure, ""), maxPressure, If(maxFlow, ""), maxFlow)
    End Function

    Public Function GetPortSizeData(ByVal PortType As String, ByVal PortSize As String) As DataTable
        Return GetTable(oConn, "SELECT * FROM PortSize WHERE PortType = ? AND PortSize = ?", PortType, PortSize)
    End Function

    Public Function GetPortSizeForPortType(ByVal PortType As String, ByVal unitType As Integer) As DataTable
        Return GetTable(oConn, "SELECT * FROM PortSize WHERE PortType = ? ORDER BY PressureLineMaxFlow", PortType)
    End Function

    ''' <summary>
    ''' True when the library has the port size.
    ''' </summary>
    Public Function isPortExists(ByVal portSize As String) As Boolean
        Return GetValue(oConn, "SELECT 1 FROM PortSize WHERE PortSize = ?", portSize) IsNot Nothing
    End Function

    ''' <summary>
    ''' The PortSize columns that the port data has properties for, with their values (yes/no as
    ''' 1 or 0).
    ''' </summary>
    Private Function PortColumns(ByVal portData As ModelData, ByRef oValues As List(Of Object)) As List(Of String)
        Dim oColumns As New List(Of String)
        oValues = New List(Of Object)
        For Each oRow As DataRow In GetTable(oConn, "PRAGMA table_info(PortSize)").Rows
            Dim oSpec As PropertySpec = portData(oRow("name").ToString())
            If oSpec Is Nothing OrElse oRow("name").ToString() = "PortSizeID" Then Continue For
            oColumns.Add(oRow("name").ToString())
            If oRow("type").ToString() = "BOOLEAN" Then
                oValues.Add(If({"YES", "TRUE", "1"}.Contains(oSpec.Value.Trim().ToUpperInvariant()), 1, 0))
            Else
                oValues.Add(If(oSpec.Value = String.Empty AndAlso oRow("type").ToString() = "NUMERIC", Nothing, oSpec.Value))
            End If
        Next
        Return oColumns
    End Function

    ''' <summary>
    ''' Adds a port size to the library from the port's model data (values in the database's units).
    ''' </summary>
    Public Function SavePortDataToLibrary(ByVal portData As ModelData, ByVal unitType As Integer) As Boolean
        Dim oValues As List(Of Object) = Nothing
        Dim oColumns As List(Of String) = PortColumns(portData, oValues)
        Return Execute(oConn, "INSERT INTO PortSize (" & String.Join(", ", oColumns) & ") VALUES (" & InList(oColumns.Count) & ")", oValues.ToArray()) > 0
    End Function

    ''' <summary>
    ''' Overwrites the library's row of the port size with the port's model data.
    ''' </summary>
    Public Function UpdatePortData(ByVal portData As ModelData, ByVal unitType As Integer) As Boolean
        Dim oValues As List(Of Object) = Nothing
        Dim oColumns As List(Of String) = PortColumns(portData, oValues)
        oValues.Add(portData("PortSize").Value)
        Return Execute(oConn, "UPDATE PortSize SET " & String.Join(", ", oColumns.Select(Function(c) c & " = ?")) & " WHERE PortSize = ?", oValues.ToArray()) > 0
    End Function

End Class
