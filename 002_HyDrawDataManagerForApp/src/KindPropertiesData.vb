Imports System.Data.Odbc
Imports HyDrawSystem

''' <summary>
''' The look-ups that ComponentData, ConnectionLineData and ExternalPortData share over the data
''' database's property, design-property and display-property tables, each for its own ObjectKind
''' ('Component', 'Connection' or 'Port'); each opens the connection itself. Unit names are those
''' of the unit system asked for (1 imperial, else metric).
''' </summary>
Public MustInherit Class KindPropertiesData
    Inherits OdbcDataManager

    ''' <summary>
    ''' The ObjectKind of the property rows this class works on.
    ''' </summary>
    Protected ReadOnly sKind As String

    Protected Sub New(ByVal ObjectKind As String)
        sKind = ObjectKind
    End Sub

    ''' <summary>
    ''' One column of the kind's property (design: IsDesignProperty 1) found by a column's value.
    ''' </summary>
    Private Function PropertyValue(ByVal sColumn As String, ByVal bDesign As Boolean, ByVal sKey As String, ByVal oKey As Object) As Object
        Return GetValue(oConn, "SELECT " & sColumn & " FROM Property WHERE ObjectKind = ? AND IsDesignProperty = ? AND " & sKey & " = ?", sKind, If(bDesign, 1, 0), oKey)
    End Function

    Private Function PropertyText(ByVal sColumn As String, ByVal bDesign As Boolean, ByVal sKey As String, ByVal oKey As Object) As String
        Return If(PropertyValue(sColumn, bDesign, sKey, oKey), String.Empty).ToString()
    End Function

    Private Function PropertyNumber(ByVal sColumn As String, ByVal bDesign As Boolean, ByVal sKey As String, ByVal oKey As Object) As Integer
        Return CInt(If(PropertyValue(sColumn, bDesign, sKey, oKey), 0))
    End Function

    ''' <summary>
    ''' The display name of the unit of the property's category in the unit system.
    ''' </summary>
    Private Function Units(ByVal InternalName As String, ByVal bDesign As Boolean, ByVal UnitType As Integer) As String
        Return GetText(oConn, "SELECT u.DisplayName FROM Property p JOIN UnitCategory c ON c.UnitCategoryID = p.UnitCategory JOIN Unit u ON u.UnitID = CASE WHEN ? = 1 THEN c.UnitIDImperial ELSE c.UnitIDMetric END " &
                    "WHERE p.ObjectKind = ? AND p.IsDesignProperty = ? AND p.InternalName = ?", UnitType, sKind, If(bDesign, 1, 0), InternalName)
    End Function

    ''' <summary>
    ''' PropertySpecs for the rows of a query over Property p (values empty).
    ''' </summary>
    Protected Function Specs(ByVal sql As String, ByVal ParamArray values() As Object) As Properties
        Dim oProperties As New Properties
        For Each oRow As DataRow In GetTable(oConn, "SELECT p.InternalName, p.DisplayName, p.SortKey, p.PropertyDataType, p.UnitCategory, p.IsDesignProperty, p.Displayable " & sql, values).Rows
            oProperties.AddProperty(New PropertySpec With {.InternalName = oRow("InternalName").ToString(), .Name = oRow("DisplayName").ToString(), .SortKey = CInt(oRow("SortKey")),
                                    .Datatype = CType(CInt(oRow("PropertyDataType")), PropertySpec.EnumDataType), .UnitCategory = CInt(oRow("UnitCategory")),
                                    .DesignProperty = CBool(oRow("IsDesignProperty")), .Displayable = CBool(oRow("Displayable"))})
        Next
        Return oProperties
    End Function

    Public Function GetPropertyDisplayName(ByVal PropertyID As Integer) As String
        Return PropertyText("DisplayName", False, "PropertyID", PropertyID)
    End Function

    Public Function GetPropertyDisplayName(ByVal InternalName As String) As String
        Return PropertyText("DisplayName", False, "InternalName", InternalName)
    End Function

    Public Function GetPropertyID(ByVal displayName As String) As Integer
        Return PropertyNumber("PropertyID", False, "DisplayName", displayName)
    End Function

    Public Overridable Function GetPropertyInternalName(ByVal PropertyID As Integer) As String
        Return PropertyText("InternalName", False, "PropertyID", PropertyID)
    End Function

    Public Function GetPropertyInternalName(ByVal DisplayName As String) As String
        Return PropertyText("InternalName", False, "DisplayName", DisplayName)
    End Function

    Public Function GetPropertyDataTypeID(ByVal InternalName As String) As Integer
        Return PropertyNumber("PropertyDataType", False, "InternalName", InternalName)
    End Function

    Public Function GetPropertyUnitCategoryID(ByVal InternalName As String) As Integer
        Return PropertyNumber("UnitCategory", False, "InternalName", InternalName)
    End Function

    Public Function GetPropertyUnits(ByVal InternalName As String, ByVal UnitType As Integer) As String
        Return Units(InternalName, False, UnitType)
    End Function

    Public Function GetDesignPropertyDisplayName(ByVal PropertyID As Integer) As String
        Return PropertyText("DisplayName", True, "PropertyID", PropertyID)
    End Function

    Public Function GetDesignPropertyDisplayName(ByVal oInternalName As String) As String
        Return PropertyText("DisplayName", True, "InternalName", oInternalName)
    End Function

    Public Function GetDesignPropertyInternalName(ByVal DisplayName As String) As String
        Return PropertyText("InternalName", True, "DisplayName", DisplayName)
    End Function

    Public Function GetDesignPropertyInternalName(ByVal PropertyID As Integer) As String
        Return PropertyText("InternalName", True, "PropertyID", PropertyID)
    End Function

    Public Function GetDesignPropertyUnitCategoryID(ByVal InternalName As String) As Integer
        Return PropertyNumber("UnitCategory", True, "InternalName", InternalName)
    End Function

    Public Function GetDesignPropertyUnits(ByVal InternalName As String, ByVal UnitType As Integer) As String
        Return Units(InternalName, True, UnitType)
    End Function

    Public Function GetDesignPropertyDataTypeID(ByVal InternalName As String) As Integer
        Return PropertyNumber("PropertyDataType", True, "InternalName", InternalName)
    End Function

    ''' <summary>
    ''' True when the kind has a design property of that internal name.
    ''' </summary>
    Public Function isDesignProperty(ByVal internalName As String) As Boolean
        Return PropertyValue("1", True, "InternalName", internalName) IsNot Nothing
    End Function

    ''' <summary>
    ''' InternalName and UnitCategory of the kind's (model and design) properties of those names;
    ''' names that are no property have no row.
    ''' </summary>
    Public Overridable Function GetPropertyUnitCategoryIDFromInternalName(ByVal InternalName() As String) As DataTable
        Dim oNames() As Object = InternalName.Where(Function(s) s IsNot Nothing).Cast(Of Object).ToArray()
        Return GetTable(oConn, "SELECT InternalName, MAX(UnitCategory) AS UnitCategory FROM Property WHERE ObjectKind = ? AND InternalName IN (" & InList(oNames.Length) & ") GROUP BY InternalName", {CObj(sKind)}.Concat(oNames).ToArray())
    End Function

    Public Function GetUnitCategorywithInternalNameForDisplayFormat(ByVal prop1 As String, ByVal prop2 As String, ByVal prop3 As String) As DataTable
        Return GetPropertyUnitCategoryIDFromInternalName({prop1, prop2, prop3})
    End Function

    ''' <summary>
    ''' The kind's display properties: DisplayPropertyID, InternalName, DisplayName.
    ''' </summary>
    Public Function GetDisplayProperties() As DataTable
        Return GetTable(oConn, "SELECT DisplayPropertyID, InternalName, DisplayName FROM DisplayProperty WHERE ObjectKind = ? ORDER BY DisplayName", sKind)
    End Function

    Public Function GetDisplayPropertyIDByInternalName(ByVal InternalName As String) As Integer
        Return GetInteger(oConn, "SELECT DisplayPropertyID FROM DisplayProperty WHERE ObjectKind = ? AND InternalName = ?", sKind, InternalName)
    End Function

    ''' <summary>
    ''' The parts of a display property in PropertyIndex order.
    ''' </summary>
    Public Function GetDisplayPropertyInfo(ByVal displayPropID As Integer) As DataTable
        Return GetTable(oConn, "SELECT * FROM DisplayPropertyInfo WHERE DisplayPropertyID = ? ORDER BY PropertyIndex", displayPropID)
    End Function

    ''' <summary>
    ''' The parts of the display properties listed in a table (column DisplayPropertyID, else its
    ''' first column), each with its property's InternalName, DisplayName, PropertyDataType and
    ''' UnitCategory.
    ''' </summary>
    Public Overridable Function GetDisplayPropertyInfoWithPropDetails(ByVal displayPropID As DataTable) As DataTable
        Dim iColumn As Integer = If(displayPropID.Columns.Contains("DisplayPropertyID"), displayPropID.Columns("DisplayPropertyID").Ordinal, 0)
        Dim oIDs() As Object = displayPropID.Rows.Cast(Of DataRow).Select(Function(r) r(iColumn)).ToArray()
        Return GetTable(oConn, "SELECT i.*, p.InternalName, p.DisplayName, p.PropertyDataType, p.UnitCategory FROM DisplayPropertyInfo i JOIN Property p ON p.PropertyID = i.PropertyID " &
                        "WHERE i.DisplayPropertyID IN (" & InList(oIDs.Length) & ") ORDER BY i.DisplayPropertyID, i.PropertyIndex", oIDs)
    End Function

End Class
