Imports System.Data.Odbc

''' <summary>
''' Conversion of stored values between the unit systems of the data database's unit categories.
''' </summary>
Friend Module UnitValues

    ''' <summary>
    ''' A number (text) given in one unit system's unit of the category, in the other's (temperatures by
    ''' their scales' formula, other units by the factor of UnitConversion); text that is no number,
    ''' or a category without units, is given back as it is. sSchema is "HyData." where the data database is attached, else "".
    ''' </summary>
    Friend Function ConvertValue(ByVal oConn As OdbcConnection, ByVal sSchema As String, ByVal sValue As String, ByVal UnitCategoryID As Integer, ByVal FromUnitType As Integer, ByVal ToUnitType As Integer) As String
        Dim dValue As Double
        If FromUnitType = ToUnitType OrElse UnitCategoryID <= 0 OrElse Not Double.TryParse(sValue, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, dValue) Then Return sValue
        Dim oValue As Object = GetValue(oConn, "SELECT CASE WHEN f.UnitID = t.UnitID THEN ? " &
            "WHEN c.InternalName = 'Temperature' THEN (CASE f.InternalName WHEN 'degreefahrenheit' THEN (? - 32) * 5.0 / 9 WHEN 'kelvin' THEN ? - 273.15 ELSE ? END) * (CASE t.InternalName WHEN 'degreefahrenheit' THEN 9.0 / 5 ELSE 1 END) + (CASE t.InternalName WHEN 'degreefahrenheit' THEN 32 WHEN 'kelvin' THEN 273.15 ELSE 0 END) " &
            "ELSE ? * (SELECT MultiplicationFactor FROM " & sSchema & "UnitConversion WHERE FromUnitID = f.UnitID AND ToUnitID = t.UnitID) END " &
            "FROM " & sSchema & "UnitCategory c JOIN " & sSchema & "Unit f ON f.UnitID = CASE WHEN ? = 1 THEN c.UnitIDImperial ELSE c.UnitIDMetric END " &
            "JOIN " & sSchema & "Unit t ON t.UnitID = CASE WHEN ? = 1 THEN c.UnitIDImperial ELSE c.UnitIDMetric END WHERE c.UnitCategoryID = ?",
            dValue, dValue, dValue, dValue, dValue, FromUnitType, ToUnitType, UnitCategoryID)
        If oValue Is Nothing Then Return sValue
        Return Math.Round(CDbl(oValue), 6).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

End Module
