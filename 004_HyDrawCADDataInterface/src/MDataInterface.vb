Imports System.Configuration

Module MDataInterface
#Region " Global Declarations "

    ''' <summary>
    ''' Rows here pair a property's internal name (column 0) with a "UnitCategory" ID. Each
    ''' table-conversion call overwrites it, so GetUnitCategory returns whatever the most recent
    ''' call produced.
    ''' </summary>
    Dim oUnitCategory As DataTable
    ''' <summary>
    ''' Has one row per unit category in use. Column 0 is the category ID, "InternalName" is the
    ''' category name, "UnitIDImperial" and "UnitIDMetric" are the stored unit per system, and
    ''' "CurrentUnitType" is read from row 0. Each table-conversion call replaces it.
    ''' </summary>
    Dim oUnitsDetails As DataTable ''DataTable for updating the Unit type in DB
    ''' <summary>
    ''' Shared data-access object, created lazily by GetHyDrawGentData and reused by every
    ''' conversion method in this module.
    ''' </summary>
    Public oHyDrawData As HyDrawGenData
    ''' <summary>
    ''' Cached across calls and reloaded only when Nothing or empty. oUnits is indexed by column 0
    ''' (unit ID), "InternalName" and "UnitPrecision". oUnitConversion is indexed by "FromUnitID",
    ''' "ToUnitID" and "MultiplicationFactor".
    ''' </summary>
    Dim oUnits, oUnitConversion As DataTable
    ''' <summary>
    ''' Set to True after the missing-unit warning is shown. Nothing in this module sets it back, so
    ''' the warning appears at most once while the module lives.
    ''' </summary>
    Dim oShowMessage As Boolean = False

#End Region

#Region "Public Method"

    ''' <summary>
    ''' Reads the "UseWCFService" app setting from the .config file that belongs to this assembly,
    ''' not the host executable. Any failure gives False, such as a missing file, a missing key
    ''' (Settings returns Nothing), or a value that cannot become a Boolean.
    ''' </summary>
    Public Function UseWCFService() As Boolean
        Dim oBoolean As Boolean
        Try
            Dim oConfiguration As Configuration = ConfigurationManager.OpenExeConfiguration(Reflection.Assembly.GetExecutingAssembly().Location)
            ' The setting's string is converted implicitly, so "True" or "False" in any letter
            ' case is accepted.
            oBoolean = oConfiguration.AppSettings.Settings("UseWCFService").Value
        Catch ex As Exception
            oBoolean = False
        End Try
        Return oBoolean
    End Function


    ''' <summary>
    ''' Returns the property-to-category table built by the last table-conversion call, or Nothing
    ''' before any call.
    ''' </summary>
    Public Function GetUnitCategory() As DataTable
        Return oUnitCategory
    End Function

    ''' <summary>
    ''' Returns the per-category unit details built by the last table-conversion call, or Nothing
    ''' before any call.
    ''' </summary>
    Public Function GetUnitDetails() As DataTable
        Return oUnitsDetails
    End Function

    ''' <summary>
    ''' Lazy accessor: every conversion method calls it first, so oHyDrawData is never Nothing once
    ''' any of them has run.
    ''' </summary>
    Public Function GetHyDrawGentData() As HyDrawGenData
        If oHyDrawData Is Nothing Then
            oHyDrawData = New HyDrawGenData()
        End If

        Return oHyDrawData
    End Function

    ''' <summary>
    ''' Converts every numeric cell of oTempTable from the unit the database stores to the primary
    ''' unit of UnitType in the active drawing. The table is changed in place. Column 0 is an ID and
    ''' is skipped. A trailing "DATASHEET" column is ignored. Empty or non-numeric cells stay as
    ''' they are.
    ''' </summary>
    Public Sub ChangeTableValuesToCurrentUnitForPipeNTube(ByRef oTempTable As DataTable, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType)

        ' The drawing's unit categories decide the target (primary) unit, so an active document is
        ' required before this runs.
        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim tempHyDrawUnits As New HyDrawCAD2022_Utility.HyDrawUnits(doc, False)
        Dim tempUnitCategory As HyDrawCAD2022_Utility.HyDrawUnits.Units = tempHyDrawUnits.Categories
        oHyDrawData = GetHyDrawGentData()


        ' An empty table returns before any database lookup, so the shared fields keep their
        ' previous contents.
        If oTempTable.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim oCurrentUnitValue As String
        Dim oValue As Double, oUnitCategoryID As Integer
        Dim x As Integer, y As Integer

        ''Get the InternalName for the columns from the DB
        Dim oColumnCount As Integer
        Dim oColInternalNames() As String ''Get the column name InternalName Property

        ' Columns ID, A, B, DATASHEET give the names A and B. Without a trailing DATASHEET, every
        ' column after the first is looked up.
        If oTempTable.Columns(oTempTable.Columns.Count - 1).ColumnName.ToUpperInvariant = "DATASHEET" Then
            ReDim oColInternalNames(oTempTable.Columns.Count - 2)
            oColumnCount = oTempTable.Columns.Count - 2
            For x = 1 To oColumnCount ''First column is ID in the datatable
                Dim oColName As String = oTempTable.Columns(x).ColumnName
                oColInternalNames(x - 1) = oColName
            Next x
        Else
            ReDim oColInternalNames(oTempTable.Columns.Count - 1)
            oColumnCount = oTempTable.Columns.Count - 1
            For x = 1 To oColumnCount ''First column is ID in the datatable
                Dim oColName As String = oTempTable.Columns(x).ColumnName
                oColInternalNames(x - 1) = oColName
            Next x
        End If


        Dim oConnectionData As New ConnectionLineData


        ' Property-to-category rows for pipe and tube columns come from ConnectionLineData. The
        ' other table methods use ComponentData or ExternalPortData instead.
        oUnitCategory = oConnectionData.GetPropertyUnitCategoryIDFromInternalName(oColInternalNames)
        oConnectionData.Dispose()

        ' The result is kept in the shared field so that callers can reuse it through
        ' GetUnitDetails without querying again.
        oUnitsDetails = oHyDrawData.GetUnitDetailsForProperties(oUnitCategory) '' To avoid multiple call to method data was return to form

        ' Any missing or empty lookup result ends the call with the table unchanged.
        If oUnitCategory Is Nothing Then
            Exit Sub
        End If

        If oUnitCategory.Rows.Count = 0 Then
            Exit Sub
        End If

        If oUnitsDetails Is Nothing Then
            Exit Sub
        End If

        If oUnitsDetails.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim oCurrentUnit As HyDrawSystem.Utilities.EnumUnitType
        ' The system the database values are stored in is taken from the first details row and
        ' applies to every category.
        oCurrentUnit = CType(oUnitsDetails.Rows(0)("CurrentUnitType"), HyDrawSystem.Utilities.EnumUnitType)
        ' Unit and conversion tables are fetched once and then reused by later calls. A table that
        ' came back empty is fetched again next time.
        If oUnits Is Nothing Then
            oUnits = oHyDrawData.GetUnitsTable()
        ElseIf oUnits.Rows.Count = 0 Then
            oUnits = oHyDrawData.GetUnitsTable()
        End If

        If oUnitConversion Is Nothing Then
            oUnitConversion = oHyDrawData.GetUnitConversiontable()
        ElseIf oUnitConversion.Rows.Count = 0 Then
            oUnitConversion = oHyDrawData.GetUnitConversiontable()
        End If

        ' Each details row is one unit category. Every table column mapped to that category is
        ' converted with the same source and target units.
        For y = 0 To oUnitsDetails.Rows.Count - 1

            oUnitCategoryID = CInt(oUnitsDetails.Rows(y)(0))

            ' Categories that the drawing's unit settings do not know are skipped, and their
            ' columns keep their stored values.
            If tempUnitCategory.UnitCategoryExistByID(oUnitCategoryID) Then
                ' Finds every table column whose property belongs to this category. r(0) is the
                ' column name used to index oTempTable.
                Dim Rows() As DataRow = oUnitCategory.Select("UnitCategory ='" & oUnitCategoryID.ToString & "'")
                For Each r As DataRow In Rows
                    Dim oProp As String = r(0).ToString
                    Dim oCurrentUnitID As Integer
                    ' Source unit: the stored unit ID for the system the database is in, not the
                    ' system being requested.
                    If oCurrentUnit = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
                        oCurrentUnitID = CInt(oUnitsDetails.Rows(y)("UnitIDImperial"))
                    Else
                        oCurrentUnitID = CInt(oUnitsDetails.Rows(y)("UnitIDMetric"))
                    End If

                    ' Target unit: the drawing's primary unit for the requested system, given as
                    ' an internal name and resolved to an ID next.
                    If UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then '' TO get the Primary unit
                        oCurrentUnitValue = tempUnitCategory.UnitCategory(oUnitCategoryID).PrimaryUnitImperial
                    Else
                        oCurrentUnitValue = tempUnitCategory.UnitCategory(oUnitCategoryID).PrimaryUnitMetric
                    End If

                    Dim oUnitID As Integer
                    ' The target unit's internal name must exist in the units table, because row 0
                    ' of the result is read directly.
                    Dim oPType As DataRow() = oUnits.Select("InternalName ='" & oCurrentUnitValue & "'")
                    oUnitID = CInt(oPType(0).Item(0))

                    ' When the stored unit and the target unit are the same, the column is left
                    ' untouched. For example, metric data requested as metric is not touched.
                    If Not oCurrentUnitID = oUnitID Then

                        ' Decimal places come from the target unit's row and are applied before
                        ' GetRoundOFConvertedValue's magnitude-based rounding.
                        Dim oUnitPrecision As Integer = CInt(oPType(0)("UnitPrecision"))

                        Dim oUnitName As String = CType(oUnitsDetails.Rows(y)("InternalName"), String)
                        Dim oUnitNameCurrent As String = String.Empty
                        Dim oCurrentUnitSelected As DataRow()
                        ' Temperature cannot use a plain factor because of the offset between
                        ' scales, so the source unit's internal name is fetched for
                        ' GetConversionFactorForTemparature.
                        If oUnitName = "Temperature" Then
                            oCurrentUnitSelected = oUnits.Select("UnitID ='" & oCurrentUnitID & "'")
                            oUnitNameCurrent = CType(oCurrentUnitSelected(0)("InternalName"), String)
                        End If

                        Dim oFactor As Double
                        For x = 0 To oTempTable.Rows.Count - 1
                            ' Blank cells and DBNull (whose ToString is empty) are skipped, as are
                            ' text values that do not parse as Double. oValue only serves as the
                            ' parse target.
                            If Not oTempTable.Rows(x).Item(oProp).ToString = String.Empty Then
                                If Double.TryParse(oTempTable.Rows(x).Item(oProp).ToString, oValue) Then
                                    If oUnitName = "Temperature" Then
                                        oTempTable.Rows(x).Item(oProp) = GetConversionFactorForTemparature(oTempTable.Rows(x).Item(oProp).ToString, oUnitNameCurrent, oCurrentUnitValue, oUnitPrecision)
                                    Else
                                        ' The factor is looked up per cell only for
                                        ' non-temperature categories. A FromUnitID/ToUnitID row
                                        ' for the pair must exist.
                                        oFactor = GetUnitConversionFactor(oCurrentUnitID, oUnitID, oUnitConversion)
                                        oTempTable.Rows(x).Item(oProp) = GetConvertedValue(oTempTable.Rows(x).Item(oProp).ToString, oFactor, oUnitPrecision)
                                    End If
                                End If
                            End If
                        Next x
                    End If
                Next r
            End If
        Next y


    End Sub

#Region "FPT, PORT"

    ''' <summary>
    ''' Fills oFPTUnit so that each category internal name (the key) maps to the unit internal name
    ''' that FPT values are held in. The Collection rejects a duplicate key, so the collection
    ''' passed in must not already hold these keys.
    ''' </summary>
    Public Sub GetFPTUnitCollection(ByRef oFPTUnit As Collection)
        oFPTUnit.Add("poundspersquareinch", "Pressure")
        oFPTUnit.Add("gallonsperminute", "Flow")
        oFPTUnit.Add("poundfeet", "Torque")
        oFPTUnit.Add("inches", "Length")
        oFPTUnit.Add("horsepowerelectric", "Power")
        oFPTUnit.Add("ampere", "Current")
        oFPTUnit.Add("cubicinchrevolution", "Displacement")
        oFPTUnit.Add("second", "Time")
        oFPTUnit.Add("gallonsImp", "Volume")
        oFPTUnit.Add("hertz", "Frequency")
        oFPTUnit.Add("degrees", "Angle")
        oFPTUnit.Add("squareinch", "Area")
    End Sub
    ''' <summary>
    ''' Works like ChangeTableValuesToCurrentUnit, except that the source unit comes from the fixed
    ''' FPT map instead of the database's Imperial or Metric unit IDs. Categories missing from that
    ''' map are not converted.
    ''' </summary>
    Public Sub ChangeTableValuesToCurrentUnitForFPT(ByRef oTempTable As DataTable, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType)
        oHyDrawData = GetHyDrawGentData()
        If oTempTable.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim oCurrentUnitValue As String
        Dim oValue As Double, oUnitCategoryID As Integer
        Dim x As Integer, y As Integer

        ''Get the InternalName for the columns from the DB
        Dim oColumnCount As Integer
        Dim oColInternalNames() As String ''Get the column name InternalName Property

        ' Column 0 is skipped, as is a trailing DATASHEET column. The remaining column names are
        ' sent for the category lookup.
        If oTempTable.Columns(oTempTable.Columns.Count - 1).ColumnName.ToUpperInvariant = "DATASHEET" Then
            ReDim oColInternalNames(oTempTable.Columns.Count - 2)
            oColumnCount = oTempTable.Columns.Count - 2
            For x = 1 To oColumnCount ''First column is ID in the datatable
                Dim oColName As String = oTempTable.Columns(x).ColumnName
                oColInternalNames(x - 1) = oColName
            Next x
        Else
            ReDim oColInternalNames(oTempTable.Columns.Count - 1)
            oColumnCount = oTempTable.Columns.Count - 1
            For x = 1 To oColumnCount ''First column is ID in the datatable
                Dim oColName As String = oTempTable.Columns(x).ColumnName
                oColInternalNames(x - 1) = oColName
            Next x
        End If

        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim tempHyDrawUnits As New HyDrawCAD2022_Utility.HyDrawUnits(doc, False)
        Dim tempUnitCategory As HyDrawCAD2022_Utility.HyDrawUnits.Units = tempHyDrawUnits.Categories
        ' Builds the category-to-unit map that fixes the source unit of each FPT category.
        Dim FPT As New Collection
        GetFPTUnitCollection(FPT)


        Dim oConnectionData As New ComponentData

        ' ComponentData supplies the property-to-category rows for FPT columns.
        oUnitCategory = oConnectionData.GetPropertyUnitCategoryIDFromInternalName(oColInternalNames)
        oConnectionData.Dispose()

        oUnitsDetails = oHyDrawData.GetUnitDetailsForProperties(oUnitCategory) '' To avoid multiple call to method data was return to form

        If oUnitCategory Is Nothing Then
            Exit Sub
        End If

        If oUnitCategory.Rows.Count = 0 Then
            Exit Sub
        End If

        If oUnitsDetails Is Nothing Then
            Exit Sub
        End If

        If oUnitsDetails.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim oCurrentUnit As HyDrawSystem.Utilities.EnumUnitType
        ' Read for the shared layout, but here the source unit comes from the FPT map, not from
        ' the stored system.
        oCurrentUnit = CType(oUnitsDetails.Rows(0)("CurrentUnitType"), HyDrawSystem.Utilities.EnumUnitType)
        If oUnits Is Nothing Then
            oUnits = oHyDrawData.GetUnitsTable()
        ElseIf oUnits.Rows.Count = 0 Then
            oUnits = oHyDrawData.GetUnitsTable()
        End If

        If oUnitConversion Is Nothing Then
            oUnitConversion = oHyDrawData.GetUnitConversiontable()
        ElseIf oUnitConversion.Rows.Count = 0 Then
            oUnitConversion = oHyDrawData.GetUnitConversiontable()
        End If

        For y = 0 To oUnitsDetails.Rows.Count - 1

            oUnitCategoryID = CInt(oUnitsDetails.Rows(y)(0))
            ' The category's internal name, such as "Pressure", is the key into the FPT map.
            Dim PropertyNameForUnit As String = CType(oUnitsDetails.Rows(y)("InternalName"), String)
            If tempUnitCategory.UnitCategoryExistByID(oUnitCategoryID) Then
                Dim Rows() As DataRow = oUnitCategory.Select("UnitCategory ='" & oUnitCategoryID.ToString & "'")
                For Each r As DataRow In Rows
                    Dim oProp As String = r(0).ToString


                    ' VB Collection keys match without regard to case, so "pressure" also finds
                    ' the "Pressure" entry.
                    If FPT.Contains(PropertyNameForUnit) Then
                        ' Example: the "Flow" category gives the source unit name
                        ' "gallonsperminute", which is then resolved to its unit ID in oUnits.
                        Dim CurrentUnit As String = FPT(PropertyNameForUnit).ToString
                        Dim oCurrentUnitID As Integer
                        Dim oCurrentUnitRows() As DataRow = oUnits.Select("InternalName ='" & CurrentUnit & "'")
                        ' The unit ID is read only when the name is found in the units table.
                        If oCurrentUnitRows.Length > 0 Then
                            oCurrentUnitID = CInt(oCurrentUnitRows(0).Item(0))
                        End If

                        ' The target is the drawing's primary unit for the requested system, as in
                        ' the other table methods.
                        If UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then '' TO get the Primary unit
                            oCurrentUnitValue = tempUnitCategory.UnitCategory(oUnitCategoryID).PrimaryUnitImperial
                        Else
                            oCurrentUnitValue = tempUnitCategory.UnitCategory(oUnitCategoryID).PrimaryUnitMetric
                        End If


                        Dim oUnitID As Integer
                        ' Resolves the target unit's name to an ID. The same row also supplies the
                        ' precision used below.
                        Dim oCurrentUnitValueRows() As DataRow = oUnits.Select("InternalName ='" & oCurrentUnitValue & "'")
                        If oCurrentUnitValueRows.Length > 0 Then
                            oUnitID = CInt(oCurrentUnitValueRows(0).Item(0))
                        End If


                        ' If the FPT unit already equals the target unit, nothing in this column
                        ' changes.
                        If oCurrentUnitRows.Length > 0 AndAlso oCurrentUnitValueRows.Length > 0 AndAlso Not oCurrentUnitID = oUnitID Then

                            Dim oUnitPrecision As Integer = CInt(oCurrentUnitValueRows(0)("UnitPrecision"))

                            Dim oUnitName As String = CType(oUnitsDetails.Rows(y)("InternalName"), String)
                            Dim oUnitNameCurrent As String = String.Empty
                            Dim oCurrentUnitSelected As DataRow()
                            ' The source unit's internal name comes from its ID so that the
                            ' temperature formula can pick a branch.
                            If oUnitName = "Temperature" Then
                                oCurrentUnitSelected = oUnits.Select("UnitID ='" & oCurrentUnitID & "'")
                                oUnitNameCurrent = CType(oCurrentUnitSelected(0)("InternalName"), String)
                            End If

                            Dim oFactor As Double
                            For x = 0 To oTempTable.Rows.Count - 1
                                If Not oTempTable.Rows(x).Item(oProp).ToString = String.Empty Then
                                    If Double.TryParse(oTempTable.Rows(x).Item(oProp).ToString, oValue) Then
                                        ' The factor is looked up only for non-temperature
                                        ' categories, where it is used.
                                        If oUnitName = "Temperature" Then
                                            oTempTable.Rows(x).Item(oProp) = GetConversionFactorForTemparature(oTempTable.Rows(x).Item(oProp).ToString, oUnitNameCurrent, oCurrentUnitValue, oUnitPrecision)
                                        Else
                                            oFactor = GetUnitConversionFactor(oCurrentUnitID, oUnitID, oUnitConversion)
                                            oTempTable.Rows(x).Item(oProp) = GetConvertedValue(oTempTable.Rows(x).Item(oProp).ToString, oFactor, oUnitPrecision)
                                        End If

                                    End If
                                End If
                            Next x
                        End If
                    End If

                Next r
            End If
        Next y

    End Sub

    ''' <summary>
    ''' General form of the table conversion, used for component tables. Column categories come from
    ''' ComponentData, and the source unit is the database's stored unit for its current system.
    ''' </summary>
    Public Sub ChangeTableValuesToCurrentUnit(ByRef oTempTable As DataTable, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType)

        oHyDrawData = GetHyDrawGentData()

        If oTempTable.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim oCurrentUnitValue As String
        Dim oValue As Double, oUnitCategoryID As Integer
        Dim x As Integer, y As Integer

        ''Get the InternalName for the columns from the DB
        Dim oColumnCount As Integer
        Dim oColInternalNames() As String ''Get the column name InternalName Property

        ' Column 0 is an ID. A trailing DATASHEET column holds no convertible value and is left
        ' out of the lookup.
        If oTempTable.Columns(oTempTable.Columns.Count - 1).ColumnName.ToUpperInvariant = "DATASHEET" Then
            ReDim oColInternalNames(oTempTable.Columns.Count - 2)
            oColumnCount = oTempTable.Columns.Count - 2
            For x = 1 To oColumnCount ''First column is ID in the datatable
                Dim oColName As String = oTempTable.Columns(x).ColumnName
                oColInternalNames(x - 1) = oColName
            Next x
        Else
            ReDim oColInternalNames(oTempTable.Columns.Count - 1)
            oColumnCount = oTempTable.Columns.Count - 1
            For x = 1 To oColumnCount ''First column is ID in the datatable
                Dim oColName As String = oTempTable.Columns(x).ColumnName
                oColInternalNames(x - 1) = oColName
            Next x
        End If

        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim tempHyDrawUnits As New HyDrawCAD2022_Utility.HyDrawUnits(doc, False)
        Dim tempUnitCategory As HyDrawCAD2022_Utility.HyDrawUnits.Units = tempHyDrawUnits.Categories


        Dim oConnectionData As New ComponentData
        ' ComponentData maps each column name to its unit category.
        oUnitCategory = oConnectionData.GetPropertyUnitCategoryIDFromInternalName(oColInternalNames)
        oConnectionData.Dispose()

        oUnitsDetails = oHyDrawData.GetUnitDetailsForProperties(oUnitCategory) '' To avoid multiple call to method data was return to form

        If oUnitCategory Is Nothing Then
            Exit Sub
        End If

        If oUnitCategory.Rows.Count = 0 Then
            Exit Sub
        End If

        If oUnitsDetails Is Nothing Then
            Exit Sub
        End If

        If oUnitsDetails.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim oCurrentUnit As HyDrawSystem.Utilities.EnumUnitType
        ' Every category uses the system stored in the first details row as its source.
        oCurrentUnit = CType(oUnitsDetails.Rows(0)("CurrentUnitType"), HyDrawSystem.Utilities.EnumUnitType)
        If oUnits Is Nothing Then
            oUnits = oHyDrawData.GetUnitsTable()
        ElseIf oUnits.Rows.Count = 0 Then
            oUnits = oHyDrawData.GetUnitsTable()
        End If

        If oUnitConversion Is Nothing Then
            oUnitConversion = oHyDrawData.GetUnitConversiontable()
        ElseIf oUnitConversion.Rows.Count = 0 Then
            oUnitConversion = oHyDrawData.GetUnitConversiontable()
        End If

        ' Outer loop over categories, inner loop over the columns in each category, innermost loop
        ' over rows.
        For y = 0 To oUnitsDetails.Rows.Count - 1

            oUnitCategoryID = CInt(oUnitsDetails.Rows(y)(0))

            If tempUnitCategory.UnitCategoryExistByID(oUnitCategoryID) Then
                Dim Rows() As DataRow = oUnitCategory.Select("UnitCategory ='" & oUnitCategoryID.ToString & "'")
                For Each r As DataRow In Rows
                    Dim oProp As String = r(0).ToString
                    Dim oCurrentUnitID As Integer
                    ' Picks the stored unit ID that matches the database's current system.
                    If oCurrentUnit = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
                        oCurrentUnitID = CInt(oUnitsDetails.Rows(y)("UnitIDImperial"))
                    Else
                        oCurrentUnitID = CInt(oUnitsDetails.Rows(y)("UnitIDMetric"))
                    End If

                    If UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then '' TO get the Primary unit
                        oCurrentUnitValue = tempUnitCategory.UnitCategory(oUnitCategoryID).PrimaryUnitImperial
                    Else
                        oCurrentUnitValue = tempUnitCategory.UnitCategory(oUnitCategoryID).PrimaryUnitMetric
                    End If


                    Dim oUnitID As Integer
                    Dim oPType As DataRow() = oUnits.Select("InternalName ='" & oCurrentUnitValue & "'")
                    ' Column 0 of the units table is the unit ID compared with oCurrentUnitID
                    ' below.
                    oUnitID = CInt(oPType(0).Item(0))

                    ' Conversion runs only when the source and target IDs differ, so calling this
                    ' again after a conversion is harmless only if the stored system has changed
                    ' to match.
                    If Not oCurrentUnitID = oUnitID Then

                        Dim oUnitPrecision As Integer = CInt(oPType(0)("UnitPrecision"))

                        Dim oUnitName As String = CType(oUnitsDetails.Rows(y)("InternalName"), String)
                        Dim oUnitNameCurrent As String = String.Empty
                        Dim oCurrentUnitSelected As DataRow()
                        If oUnitName = "Temperature" Then
                            oCurrentUnitSelected = oUnits.Select("UnitID ='" & oCurrentUnitID & "'")
                            oUnitNameCurrent = CType(oCurrentUnitSelected(0)("InternalName"), String)
                        End If

                        Dim oFactor As Double
                        For x = 0 To oTempTable.Rows.Count - 1
                            If Not oTempTable.Rows(x).Item(oProp).ToString = String.Empty Then
                                If Double.TryParse(oTempTable.Rows(x).Item(oProp).ToString, oValue) Then

                                    ' As in the FPT method, a factor row is required for the pair
                                    ' only outside the temperature branch.
                                    If oUnitName = "Temperature" Then
                                        oTempTable.Rows(x).Item(oProp) = GetConversionFactorForTemparature(oTempTable.Rows(x).Item(oProp).ToString, oUnitNameCurrent, oCurrentUnitValue, oUnitPrecision)
                                    Else
                                        oFactor = GetUnitConversionFactor(oCurrentUnitID, oUnitID, oUnitConversion)
                                        oTempTable.Rows(x).Item(oProp) = GetConvertedValue(oTempTable.Rows(x).Item(oProp).ToString, oFactor, oUnitPrecision)
                                    End If

                                End If
                            End If
                        Next x

                    End If

                Next r

            End If
        Next y


    End Sub
    ''' <summary>
    ''' Same flow as ChangeTableValuesToCurrentUnit, but the column-to-category rows come from
    ''' ExternalPortData. It is used for port tables.
    ''' </summary>
    Public Sub ChangeTableValuesToCurrentUnitForPort(ByRef oTempTable As DataTable, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType)

        oHyDrawData = GetHyDrawGentData()


        If oTempTable.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim oCurrentUnitValue As String
        Dim oValue As Double, oUnitCategoryID As Integer
        Dim x As Integer, y As Integer

        ''Get the InternalName for the columns from the DB
        Dim oColumnCount As Integer
        Dim oColInternalNames() As String ''Get the column name InternalName Property

        ' The ID column and a trailing DATASHEET column are excluded from the category lookup.
        If oTempTable.Columns(oTempTable.Columns.Count - 1).ColumnName.ToUpperInvariant = "DATASHEET" Then
            ReDim oColInternalNames(oTempTable.Columns.Count - 2)
            oColumnCount = oTempTable.Columns.Count - 2
            For x = 1 To oColumnCount ''First column is ID in the datatable
                Dim oColName As String = oTempTable.Columns(x).ColumnName
                oColInternalNames(x - 1) = oColName
            Next x
        Else
            ReDim oColInternalNames(oTempTable.Columns.Count - 1)
            oColumnCount = oTempTable.Columns.Count - 1
            For x = 1 To oColumnCount ''First column is ID in the datatable
                Dim oColName As String = oTempTable.Columns(x).ColumnName
                oColInternalNames(x - 1) = oColName
            Next x
        End If

        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim tempHyDrawUnits As New HyDrawCAD2022_Utility.HyDrawUnits(doc, False)
        Dim tempUnitCategory As HyDrawCAD2022_Utility.HyDrawUnits.Units = tempHyDrawUnits.Categories


        Dim oConnectionData As New ExternalPortData
        ' ExternalPortData maps port table columns to their unit categories.
        oUnitCategory = oConnectionData.GetPropertyUnitCategoryIDFromInternalName(oColInternalNames)
        oConnectionData.Dispose()

        oUnitsDetails = oHyDrawData.GetUnitDetailsForProperties(oUnitCategory) '' To avoid multiple call to method data was return to form

        If oUnitCategory Is Nothing Then
            Exit Sub
        End If

        If oUnitCategory.Rows.Count = 0 Then
            Exit Sub
        End If

        If oUnitsDetails Is Nothing Then
            Exit Sub
        End If

        If oUnitsDetails.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim oCurrentUnit As HyDrawSystem.Utilities.EnumUnitType
        oCurrentUnit = CType(oUnitsDetails.Rows(0)("CurrentUnitType"), HyDrawSystem.Utilities.EnumUnitType)
        If oUnits Is Nothing Then
            oUnits = oHyDrawData.GetUnitsTable()
        ElseIf oUnits.Rows.Count = 0 Then
            oUnits = oHyDrawData.GetUnitsTable()
        End If

        If oUnitConversion Is Nothing Then
            oUnitConversion = oHyDrawData.GetUnitConversiontable()
        ElseIf oUnitConversion.Rows.Count = 0 Then
            oUnitConversion = oHyDrawData.GetUnitConversiontable()
        End If

        ' For each category, every mapped port column is converted from the stored unit to the
        ' drawing's primary unit.
        For y = 0 To oUnitsDetails.Rows.Count - 1

            oUnitCategoryID = CInt(oUnitsDetails.Rows(y)(0))

            If tempUnitCategory.UnitCategoryExistByID(oUnitCategoryID) Then
                Dim Rows() As DataRow = oUnitCategory.Select("UnitCategory ='" & oUnitCategoryID.ToString & "'")
                For Each r As DataRow In Rows
                    Dim oProp As String = r(0).ToString
                    Dim oCurrentUnitID As Integer
                    If oCurrentUnit = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
                        oCurrentUnitID = CInt(oUnitsDetails.Rows(y)("UnitIDImperial"))
                    Else
                        oCurrentUnitID = CInt(oUnitsDetails.Rows(y)("UnitIDMetric"))
                    End If

                    If UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then '' TO get the Primary unit
                        oCurrentUnitValue = tempUnitCategory.UnitCategory(oUnitCategoryID).PrimaryUnitImperial
                    Else
                        oCurrentUnitValue = tempUnitCategory.UnitCategory(oUnitCategoryID).PrimaryUnitMetric
                    End If


                    Dim oUnitID As Integer
                    Dim oPType As DataRow() = oUnits.Select("InternalName ='" & oCurrentUnitValue & "'")
                    oUnitID = CInt(oPType(0).Item(0))

                    If Not oCurrentUnitID = oUnitID Then

                        Dim oUnitPrecision As Integer = CInt(oPType(0)("UnitPrecision"))

                        Dim oUnitName As String = CType(oUnitsDetails.Rows(y)("InternalName"), String)
                        Dim oUnitNameCurrent As String = String.Empty
                        Dim oCurrentUnitSelected As DataRow()
                        If oUnitName = "Temperature" Then
                            oCurrentUnitSelected = oUnits.Select("UnitID ='" & oCurrentUnitID & "'")
                            oUnitNameCurrent = CType(oCurrentUnitSelected(0)("InternalName"), String)
                        End If

                        Dim oFactor As Double
                        For x = 0 To oTempTable.Rows.Count - 1
                            If Not oTempTable.Rows(x).Item(oProp).ToString = String.Empty Then
                                If Double.TryParse(oTempTable.Rows(x).Item(oProp).ToString, oValue) Then
                                    ' A conversion row is needed for every source/target pair,
                                    ' except temperature.
                                    If oUnitName = "Temperature" Then
                                        oTempTable.Rows(x).Item(oProp) = GetConversionFactorForTemparature(oTempTable.Rows(x).Item(oProp).ToString, oUnitNameCurrent, oCurrentUnitValue, oUnitPrecision)
                                    Else
                                        oFactor = GetUnitConversionFactor(oCurrentUnitID, oUnitID, oUnitConversion)
                                        oTempTable.Rows(x).Item(oProp) = GetConvertedValue(oTempTable.Rows(x).Item(oProp).ToString, oFactor, oUnitPrecision)
                                    End If
                                End If
                            End If
                        Next x

                    End If

                Next r

            End If
        Next y

    End Sub
    ''' <summary>
    ''' Converts real-number and feet-inch-fraction properties to the drawing's primary unit for UnitType and
    ''' appends the unit's display name to each converted property's Name. It checks categories
    ''' against the database's unit-setting table instead of the drawing's own category list. Any
    ''' category not found there is counted and triggers the one-time warning.
    ''' </summary>
    Public Function ChangePropValueToCurrentUnitNew(ByVal oProp As HyDrawSystem.Properties, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As HyDrawSystem.Properties

        ' Counts properties whose category is missing from the unit-setting table. A count above
        ' zero shows the warning.
        Dim oUnitSkp As Integer = 0
        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim tempHyDrawUnits As New HyDrawCAD2022_Utility.HyDrawUnits(doc, False)
        Dim tempUnitCategory As HyDrawCAD2022_Utility.HyDrawUnits.Units = tempHyDrawUnits.Categories
        oHyDrawData = GetHyDrawGentData()

        Dim oCurrentUnitValue As String
        Dim oDesignPrecision As String
        Dim oUnitCategoryID As Integer
        Dim oUnitCategoryKeyID As Integer

        ' Both tables are loaded once per call and searched for every property, not once per
        ' property.
        Dim oDtUnitCategory As DataTable = CType(oHyDrawData.GetUnitCategoryWithUnitSetting(), DataTable)
        Dim oDtUnits As DataTable = oHyDrawData.GetUnitWithUnitPrecision()

        ' Each PropertySpec is changed in place, and the same oProp object is returned at the end.
        For Each oPropSpec As HyDrawSystem.PropertySpec In oProp

            ' Real numbers and feet-inch-fraction lengths carry unit-aware values here (saving
            ' converts real numbers back). Every other data type keeps its value.
            If oPropSpec.Datatype = HyDrawSystem.PropertySpec.EnumDataType.eFeet_Inch_Fraction_Length OrElse oPropSpec.Datatype = HyDrawSystem.PropertySpec.EnumDataType.RealNumber Then
                oUnitCategoryID = oPropSpec.UnitCategory
                ' A category of 0 or less means the property has no unit, so its value stays as it
                ' is.
                If oUnitCategoryID > 0 Then
                    Dim oDrImperial() As DataRow
                    ' The filter compares numbers, unlike the quoted string filters used in the
                    ' table methods.
                    oDrImperial = oDtUnitCategory.Select("UnitCategoryID =" & oUnitCategoryID)

                    If oDrImperial.Length > 0 Then
                        If UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then '' TO get the Primary unit
                            oCurrentUnitValue = tempUnitCategory.UnitCategory(oUnitCategoryID).PrimaryUnitImperial
                        Else
                            oCurrentUnitValue = tempUnitCategory.UnitCategory(oUnitCategoryID).PrimaryUnitMetric
                        End If

                        Try

                            ' The display name of the target unit is used as the label. A missing
                            ' unit or category is swallowed so that labelling never stops the
                            ' conversion.
                            oDesignPrecision = tempUnitCategory.UnitCategory(oUnitCategoryID).UnitByInternalName(oCurrentUnitValue).DisplayName

                            If Not oDesignPrecision.Trim = String.Empty Then
                                ' A name P with display name D becomes "P {D}". The Name is
                                ' changed on the object itself, so passing the same Properties
                                ' again appends a second label.
                                oPropSpec.Name = oPropSpec.Name & " {" & oDesignPrecision & "}" '' Append the design Precision to Name.
                            End If

                        Catch ex As Exception
                            '' Suppress the error
                        End Try

                        ' The ID stored on the drawing's category object is what
                        ' GetConvertedValueFromDBUnit takes as its category key.
                        oUnitCategoryKeyID = tempUnitCategory.UnitCategory(oUnitCategoryID).ID


                        ' Blank values are labelled but not converted.
                        If Not oPropSpec.Value.Trim = "" Then


                            Dim oSelectUnit As DataRow()

                            ' When the target unit has a precision row, it is passed along.
                            ' Otherwise the overload without a unit row is used.
                            oSelectUnit = oDtUnits.Select("InternalName='" & oCurrentUnitValue & "'")
                            If oSelectUnit.Length > 0 Then
                                oPropSpec.Value = oHyDrawData.GetConvertedValueFromDBUnit(oPropSpec.Value, oCurrentUnitValue, oUnitCategoryKeyID, oDrImperial(0), oSelectUnit(0))
                            Else
                                ' Fallback for a target unit name that is absent from the
                                ' precision table.
                                oPropSpec.Value = oHyDrawData.GetConvertedValueFromDBUnit(oPropSpec.Value, oCurrentUnitValue, oUnitCategoryKeyID, oDrImperial(0))
                            End If


                        End If
                    Else
                        oPropSpec.Value = oPropSpec.Value
                        ' A category missing from the unit-setting table leaves the value
                        ' unconverted and counts toward the warning.
                        oUnitSkp = oUnitSkp + 1
                    End If
                Else
                    oPropSpec.Value = oPropSpec.Value
                End If
            Else
                oPropSpec.Value = oPropSpec.Value
            End If


        Next oPropSpec


        ' The warning appears at most once. Later skipped properties raise no further message
        ' after oShowMessage is set.
        If oShowMessage = False Then
            If oUnitSkp > 0 Then
                Dim res As New VestLocalization.ResManager
                ' The message text is the localized resource string with a full stop added.
                MsgBox(res.GetString("UnitsAreNotUpdatedResetUnitsFromHydrawOptions") & ".", MsgBoxStyle.Critical)
                oShowMessage = True
            End If
        End If


        Return oProp

    End Function
    ''' <summary>
    ''' Earlier form of ChangePropValueToCurrentUnitNew. It checks categories against the drawing's
    ''' own category list and converts with the three-argument GetConvertedValueFromDBUnit, without
    ''' passing database rows.
    ''' </summary>
    Public Function ChangePropValueToCurrentUnit(ByVal oProp As HyDrawSystem.Properties, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As HyDrawSystem.Properties

        Dim oUnitSkp As Integer = 0

        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim tempHyDrawUnits As New HyDrawCAD2022_Utility.HyDrawUnits(doc, False)
        Dim tempUnitCategory As HyDrawCAD2022_Utility.HyDrawUnits.Units = tempHyDrawUnits.Categories

        oHyDrawData = GetHyDrawGentData()

        Dim oCurrentUnitValue As String
        Dim oDesignPrecision As String
        Dim oUnitCategoryID As Integer
        Dim oUnitCategoryKeyID As Integer

        For Each oPropSpec As HyDrawSystem.PropertySpec In oProp

            ' Real-number and feet-inch-fraction length properties are converted. All others are
            ' returned unchanged.
            If oPropSpec.Datatype = HyDrawSystem.PropertySpec.EnumDataType.eFeet_Inch_Fraction_Length OrElse oPropSpec.Datatype = HyDrawSystem.PropertySpec.EnumDataType.RealNumber Then
                oUnitCategoryID = oPropSpec.UnitCategory
                If oUnitCategoryID > 0 Then

                    ' A category that the drawing does not know is counted as skipped instead of
                    ' raising an error.
                    If tempUnitCategory.UnitCategoryExistByID(oUnitCategoryID) Then

                        If UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then '' TO get the Primary unit
                            oCurrentUnitValue = tempUnitCategory.UnitCategory(oUnitCategoryID).PrimaryUnitImperial
                        Else
                            oCurrentUnitValue = tempUnitCategory.UnitCategory(oUnitCategoryID).PrimaryUnitMetric
                        End If

                        Try

                            ' Errors while reading the display name are ignored, and the property
                            ' keeps its original Name.
                            oDesignPrecision = tempUnitCategory.UnitCategory(oUnitCategoryID).UnitByInternalName(oCurrentUnitValue).DisplayName

                            If Not oDesignPrecision.Trim = String.Empty Then
                                oPropSpec.Name = oPropSpec.Name & " {" & oDesignPrecision & "}" '' Append the design Precision to Name.
                            End If

                        Catch ex As Exception
                            '' Suppress the error
                        End Try


                        oUnitCategoryKeyID = tempUnitCategory.UnitCategory(oUnitCategoryID).ID


                        If Not oPropSpec.Value.Trim = "" Then
                            ' The shared data object converts the stored value into the target
                            ' unit named by oCurrentUnitValue.
                            oPropSpec.Value = oHyDrawData.GetConvertedValueFromDBUnit(oPropSpec.Value, oCurrentUnitValue, oUnitCategoryKeyID)
                        End If
                    Else
                        oPropSpec.Value = oPropSpec.Value
                        ' The skip is counted so that the warning below can tell the user to reset
                        ' units from the options.
                        oUnitSkp = oUnitSkp + 1
                    End If
                Else
                    oPropSpec.Value = oPropSpec.Value
                End If
            Else
                oPropSpec.Value = oPropSpec.Value
            End If


        Next oPropSpec

        ' Shares the oShowMessage flag with ChangePropValueToCurrentUnitNew, so one warning covers
        ' both methods.
        If oShowMessage = False Then
            If oUnitSkp > 0 Then
                Dim res As New VestLocalization.ResManager
                MsgBox(res.GetString("UnitsAreNotUpdatedResetUnitsFromHydrawOptions") & ".", MsgBoxStyle.Critical)
                oShowMessage = True
            End If
        End If


        Return oProp

    End Function


    ''' <summary>
    ''' Returns the MultiplicationFactor for converting from unit FromPropId to unit ToPropID. A row
    ''' for that exact ordered pair must exist, because the first match is read without a length
    ''' check.
    ''' </summary>
    Private Function GetUnitConversionFactor(ByVal FromPropId As Integer, ByVal ToPropID As Integer, ByVal oUnitConversion As DataTable) As Double

        ' The order matters: 1→2 and 2→1 are separate rows with reciprocal factors.
        Dim oFilter As String = "FromUnitID ='" & FromPropId.ToString & "' AND ToUnitID='" & ToPropID.ToString & "'"

        Dim oRows As DataRow() = oUnitConversion.Select(oFilter)

        Return CDbl(oRows(0)("MultiplicationFactor"))

    End Function
    ''' <summary>
    ''' Converts a temperature string between degreecelsius, degreefahrenheit and kelvin by formula.
    ''' It rounds to UnitPrecision and then applies GetRoundOFConvertedValue. Any other pair,
    ''' including the same unit on both sides, leaves the result at 0.
    ''' </summary>
    Private Function GetConversionFactorForTemparature(ByVal oValue As String, ByVal oFromTemp As String, ByVal oToTemp As String, ByVal UnitPrecision As Integer) As Object

        Dim oTempValue As Double

        If oFromTemp = "degreecelsius" Then
            If oToTemp = "degreefahrenheit" Then
                ' Example: 100 °C × 1.8 + 32 = 212 °F.
                oTempValue = CDbl(oValue) * 1.8 + 32
                oTempValue = Math.Round(oTempValue, UnitPrecision)
            ElseIf oToTemp = "kelvin" Then
                ' Example: 25 °C + 273.15 = 298.15 K, which GetRoundOFConvertedValue then rounds
                ' to 298 because it is at least 100.
                oTempValue = CDbl(oValue) + 273.15
                oTempValue = Math.Round(oTempValue, UnitPrecision)
            End If
        ElseIf oFromTemp = "degreefahrenheit" Then
            If oToTemp = "degreecelsius" Then
                ' Example: (212 − 32) / 1.8 = 100 °C.
                oTempValue = (CDbl(oValue) - 32) / 1.8
                oTempValue = Math.Round(oTempValue, UnitPrecision)
            ElseIf oToTemp = "kelvin" Then
                ' Converts to Celsius first and then adds the Kelvin offset. For example, 32 °F
                ' gives 273.15 K, which the final rounding makes 273.
                oTempValue = (CDbl(oValue) - 32) / 1.8 + 273.15
                oTempValue = Math.Round(oTempValue, UnitPrecision)
            End If
        ElseIf oFromTemp = "kelvin" Then
            If oToTemp = "degreecelsius" Then
                oTempValue = CDbl(oValue) - 273.15
                oTempValue = Math.Round(oTempValue, UnitPrecision)
            ElseIf oToTemp = "degreefahrenheit" Then
                ' Example: 300 K gives (26.85 × 1.8) + 32 = 80.33 °F. At precision 2 it stays
                ' 80.33, and the final rounding gives 80.3.
                oTempValue = (CDbl(oValue) - 273.15) * 1.8 + 32
                oTempValue = Math.Round(oTempValue, UnitPrecision)
            End If
        End If
        ' The final rounding depends on magnitude, so values of 100 or more lose their decimals
        ' whatever the unit precision is.
        Return GetRoundOFConvertedValue(oTempValue)
    End Function
    ''' <summary>
    ''' Multiplies a numeric string by ConversionFactor, rounds it to UnitPrecision, then applies
    ''' magnitude-based rounding. An empty string returns Nothing.
    ''' </summary>
    Public Function GetConvertedValue(ByVal oValue As String, ByVal ConversionFactor As Double, ByVal UnitPrecision As Integer) As String

        Dim oConvertedValue As String
        Dim oResultValue As Double

        If oValue <> "" Then
            ' A comma decimal separator becomes a point before parsing, so "12,5" is read as 12.5.
            oValue = oValue.Replace(",", ".")
            ' Example: 12.5 × 25.4 = 317.5.
            oResultValue = Double.Parse(oValue, System.Globalization.CultureInfo.InvariantCulture) * ConversionFactor
            ' At precision 2, 317.5 stays 317.5. The next step then rounds it to 318 because it is
            ' at least 100.
            oResultValue = Math.Round(oResultValue, UnitPrecision)
            ' The Double result is turned back into a string for the table cell.
            oConvertedValue = GetRoundOFConvertedValue(oResultValue)
        End If

        Return oConvertedValue

    End Function
    ''' <summary>
    ''' Limits decimals by magnitude: 0 places at 100 or more, 1 from 10 to under 100, 2 from 1 to
    ''' under 10, 3 below 1. Zero is returned unchanged.
    ''' </summary>
    Public Function GetRoundOFConvertedValue(ByVal ConvertValue As Double) As Double

        Try
            If Not ConvertValue = 0 Then
                ' Example: 123.456 becomes 123.
                If ConvertValue >= 100 Then
                    Return Math.Round(ConvertValue, 0)
                ElseIf ConvertValue >= 10 And ConvertValue < 100 Then
                    Return Math.Round(ConvertValue, 1)
                ElseIf ConvertValue >= 1 And ConvertValue < 10 Then
                    ' Example: 3.14159 becomes 3.14.
                    Return Math.Round(ConvertValue, 2)
                ElseIf ConvertValue < 1 Then
                    ' Negative values also land here, so −40.1234 becomes −40.123. Magnitude is
                    ' not taken into account for them.
                    Return Math.Round(ConvertValue, 3)
                End If
            End If

        Catch ex As Exception

        End Try

        ' Reached only for zero.
        Return ConvertValue

    End Function

#End Region


#End Region

End Module
