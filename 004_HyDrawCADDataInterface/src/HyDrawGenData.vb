Imports System.Data
Imports VestLocalization
Imports HyDrawSystem

Public Class HyDrawGenData
    Implements IDisposable
    ''' <summary>
    ''' Local data manager that every non-service branch delegates to. It is created only in the
    ''' constructor when UseWCFService is False, so any method that calls it without checking
    ''' the mode needs that local setup.
    ''' </summary>
    Private oHyDrawData As HyDrawDataManagerForApp.HyDrawGenData
    ''' <summary>
    ''' Set only on an explicit Dispose call (disposing True), so the managed cleanup block runs
    ''' at most once.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Supplies the localized message texts shown in every MsgBox this class raises.
    ''' </summary>
    Private oResManager As New ResManager

    ''' <summary>
    ''' Releasing the data manager sits outside the disposed check, yet it still runs at most
    ''' once, because the field is cleared to Nothing afterwards and the null test skips later
    ''' calls.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                If MDataInterface.UseWCFService Then
                End If
                disposed = True
            End If
        End If
        ' This release runs whether disposing is True or False, so the manager is freed on
        ' either disposal path.
        If Not oHyDrawData Is Nothing Then
            oHyDrawData.Dispose()
            ' Clearing the reference makes a repeated Dispose a no-op for the manager and lets
            ' later null checks see that it is gone.
            oHyDrawData = Nothing
        End If
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Call the Dispose method with True to specify
        ' user-initiated disposal - that is, by calling this method from your code.
        Dispose(True)
        ' Cleanup has already run through Dispose(True), so the runtime is told not to queue
        ' this instance for finalization.
        GC.SuppressFinalize(Me)
    End Sub
    Public Shared Sub Log(ByVal str As String)
        Try

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Sets up the data source for the lifetime of the object. In service mode it reports
    ''' connection failures to the user; otherwise it opens the local manager on the utility's
    ''' data path.
    ''' </summary>
    Public Sub New()
        ' The utility object is needed only for its DataPath and as an argument to the manager
        ' constructor; the local reference is dropped at the end.
        Dim oCUtility As New HyDrawCAD2022_Utility.CUtility()
        If MDataInterface.UseWCFService Then
            Try


            Catch ex As Exception

                ' Exceptions are sorted by simple type name. Any exception whose class is
                ' named ProtocolException or EndpointNotFoundException, from any namespace,
                ' gets the restart-service message; everything else shows the generic error
                ' text followed by the exception message.
                If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then

                    MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), vbOKOnly, "HyDraw GenData")

                Else
                    MsgBox(oResManager.GetString("Error") & ex.Message)
                End If

            End Try
        Else
            ' The manager receives the data folder, the utility itself and the value 0. From
            ' here on, every lookup in local mode goes through this single instance.
            oHyDrawData = New HyDrawDataManagerForApp.HyDrawGenData(oCUtility.DataPath, oCUtility, 0)
        End If
        oCUtility = Nothing
    End Sub
    ''' <summary>
    ''' Returns the applications table from the local manager. On a service-mode exception the
    ''' user sees a message box and the caller gets Nothing, so callers must handle a null
    ''' table.
    ''' </summary>
    Public Function GetApplications() As DataTable
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oHyDrawData.GetApplications()
        End If
    End Function

    ''' <summary>
    ''' Same delegation pattern: the local manager supplies the list of library details, and a
    ''' service-mode failure yields Nothing after a message box.
    ''' </summary>
    Public Function GetLibraryDetailsList() As DataTable
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oHyDrawData.GetLibraryDetailsList()
        End If
    End Function

    ''' <summary>
    ''' Library details for one ID; the ID is passed through unchanged to the local manager.
    ''' </summary>
    Public Function GetLibraryDetail(ByVal LibraryID As Integer) As DataTable
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oHyDrawData.GetLibraryDetail(LibraryID)
        End If
    End Function
    ''' <summary>
    ''' On a service-mode failure the caller receives String.Empty rather than Nothing, so
    ''' callers can test the name for emptiness.
    ''' </summary>
    Public Function GetLibraryName(ByVal libraryID As Integer) As String
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oHyDrawData.GetLibraryName(libraryID)
        End If
    End Function
    ''' <summary>
    ''' Returns the application names as an array; a failure yields Nothing, not an empty array.
    ''' </summary>
    Public Function GetApplicationList() As String()
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oHyDrawData.GetApplicationList
        End If
    End Function
    ''' <summary>
    ''' In an Integer function, Return Nothing yields 0, so a failed lookup reaches the caller
    ''' as ID 0.
    ''' </summary>
    Public Function GetParentLibraryID(ByVal libraryName As String) As Integer
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oHyDrawData.GetParentLibraryID(libraryName)
        End If
    End Function
    ''' <summary>
    ''' As with the parent lookup, a failure returns 0, because Nothing converts to the Integer
    ''' default.
    ''' </summary>
    Public Function GetLibraryID(ByVal libraryName As String) As Integer
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oHyDrawData.GetLibraryID(libraryName)
        End If
    End Function
    ''' <summary>
    ''' Resolves an application name to its ID; the failure path again returns 0.
    ''' </summary>
    Public Function GetApplicationID(ByVal application As String) As Integer
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oHyDrawData.GetApplicationID(application)
        End If
    End Function

    ''' <summary>
    ''' Reverse of GetApplicationID; a failure returns String.Empty.
    ''' </summary>
    Public Function GetApplicationName(ByVal applicationID As Integer) As String
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oHyDrawData.GetApplicationName(applicationID)
        End If
    End Function
    ''' <summary>
    ''' Returns an Integer flag rather than a Boolean; the failure path returns 0.
    ''' </summary>
    Public Function IsEvalLibrary(ByVal libraryName As String) As Integer
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oHyDrawData.IsEvalLibrary(libraryName)
        End If
    End Function
    ''' <summary>
    ''' Forwards to the manager's GetUnitCategoryIDByInterName, so the key is the category's
    ''' internal name, not its display name; a failure returns 0.
    ''' </summary>
    Public Function GetCategoryIDByInternalName(ByVal Internalname As String) As Integer
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oHyDrawData.GetUnitCategoryIDByInterName(Internalname)
        End If
    End Function
    ''' <summary>
    ''' Convenience overload taking unit strings: both strings are resolved to unit IDs with
    ''' GetUnitID, and the ID-based overload does the conversion. Empty input returns
    ''' String.Empty without any lookup.
    ''' </summary>
    Public Function GetConvertedValue(ByVal oValue As String, ByVal FromProp As String, ByVal ToProp As String) As String
        If oValue <> "" Then
            Dim ConversionFactor As Double
            Dim FromPropId As Integer = GetUnitID(FromProp)
            Dim ToPropID As Integer = GetUnitID(ToProp)
            Return GetConvertedValue(oValue, FromPropId, ToPropID)
        End If
        Return String.Empty

    End Function

    ''' <summary>
    ''' Core conversion. The target unit sets the rounding precision, the source unit's category
    ''' chooses between the temperature formulas and a multiplicative factor, and the result is
    ''' then rounded again by magnitude. Any exception, such as a non-numeric oValue failing
    ''' CDbl or a failed lookup, is swallowed and String.Empty is returned.
    ''' </summary>
    Public Function GetConvertedValue(ByVal oValue As String, ByVal FromPropId As Integer, ByVal ToPropID As Integer) As String
        Dim Value As Double
        Try
            If oValue <> "" Then

                Dim unitprecision As Integer
                Dim cFactor As Double
                Dim CategoryName As String
                ' Precision comes from the target unit because the result is expressed in that
                ' unit.
                unitprecision = GetUnitPrecision(ToPropID)
                ' The category is read from the source unit only; the target unit's category
                ' is not checked.
                CategoryName = GetUnitCatInternalName(FromPropId)
                ' Temperature scales have offsets, so a single factor cannot convert between
                ' them and each pair gets its own formula. A pair not listed below leaves
                ' Value at 0 before the magnitude rounding. The DB-unit wrappers call this
                ' only when the two unit IDs differ.
                If CategoryName = "Temperature" Then
                    Dim FromUnitInternalName As String = GetUnitInternalName(FromPropId)
                    Dim ToUnitInternalName As String = GetUnitInternalName(ToPropID)
                    If FromUnitInternalName = "degreecelsius" Then
                        If ToUnitInternalName = "degreefahrenheit" Then
                            ' Example: 100 degreecelsius gives 100 * 1.8 + 32 = 212
                            ' degreefahrenheit.
                            Value = CDbl(oValue) * 1.8 + 32
                            Value = Math.Round(Value, unitprecision)
                        ElseIf ToUnitInternalName = "kelvin" Then
                            ' Example: 25 degreecelsius gives 298.15 kelvin before rounding to
                            ' the target precision.
                            Value = CDbl(oValue) + CDbl(273.15)
                            Value = Math.Round(Value, unitprecision)
                        End If

                    ElseIf FromUnitInternalName = "degreefahrenheit" Then
                        If ToUnitInternalName = "degreecelsius" Then
                            ' Example: 212 degreefahrenheit gives (212 - 32) / 1.8 = 100
                            ' degreecelsius.
                            Value = (CDbl(oValue) - 32) / 1.8
                            Value = Math.Round(Value, unitprecision)
                        ElseIf ToUnitInternalName = "kelvin" Then
                            ' Goes through Celsius first: 212 degreefahrenheit becomes 100,
                            ' then 373.15 kelvin.
                            Value = (CDbl(oValue) - 32) / 1.8 + CDbl(273.15)
                            Value = Math.Round(Value, unitprecision)
                        End If

                    ElseIf FromUnitInternalName = "kelvin" Then
                        If ToUnitInternalName = "degreecelsius" Then
                            ' Example: 300 kelvin gives 26.85 degreecelsius.
                            Value = CDbl(oValue) - CDbl(273.15)
                            Value = Math.Round(Value, unitprecision)
                        ElseIf ToUnitInternalName = "degreefahrenheit" Then
                            ' Example: 373.15 kelvin gives 100 * 1.8 + 32 = 212
                            ' degreefahrenheit.
                            Value = (CDbl(oValue) - CDbl(273.15)) * 1.8 + 32
                            Value = Math.Round(Value, unitprecision)
                        End If

                    End If

                Else
                    ' Only this factor path turns a comma decimal separator into a point
                    ' and parses invariantly; the temperature formulas parse oValue as given.
                    oValue = oValue.Replace(",", ".")
                    ' The factor belongs to the ordered pair, so From and To must not be
                    ' swapped. The value is multiplied by it: for example, 2 with a factor of
                    ' 25.4 gives 50.8 before rounding.
                    cFactor = GetUnitConversionFactor(FromPropId, ToPropID)
                    Value = Math.Round(Double.Parse(oValue, System.Globalization.CultureInfo.InvariantCulture) * cFactor, unitprecision)
                End If
                ' Second rounding by magnitude on top of the unit precision. Values of 100 or
                ' more keep no decimals, 10 to under 100 keep one, 1 to under 10 keep two, and
                ' anything under 1, negatives included, keeps three. For example, 1234.567
                ' gives 1235, 45.678 gives 45.7, 3.14159 gives 3.14, 0.12345 gives 0.123, and
                ' -40 stays -40. The Double result is converted to String on return.
                If Value >= 100 Then
                    ' Math.Round uses banker's rounding by default, so 102.5 becomes 102 while
                    ' 103.5 becomes 104.
                    Return Math.Round(Value, 0)
                ElseIf Value >= 10 And Value < 100 Then
                    Return Math.Round(Value, 1)
                ElseIf Value >= 1 And Value < 10 Then
                    Return Math.Round(Value, 2)
                ElseIf Value < 1 Then
                    ' A NaN result fails every comparison above and falls through to
                    ' String.Empty.
                    Return Math.Round(Value, 3)
                End If
            End If

        Catch ex As Exception

        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Row-based variant of the core conversion: precision and category come from the
    ''' UnitPrecision and PropertyName columns of r instead of two lookups, which saves those
    ''' calls when many values share one unit row. r must contain both columns; otherwise the
    ''' read throws and String.Empty is returned.
    ''' </summary>
    Public Function GetConvertedValue(ByVal oValue As String, ByVal FromPropId As Integer, ByVal ToPropID As Integer, ByVal r As DataRow) As String
        Dim Value As Double
        Try
            If oValue <> "" Then

                Dim unitprecision As Integer
                Dim cFactor As Double
                Dim CategoryName As String
                ' The row's precision becomes the Math.Round digit count. Math.Round accepts
                ' only 0 to 15 digits; any other value throws and is swallowed by the Catch.
                unitprecision = r.Item("UnitPrecision")
                CategoryName = r.Item("PropertyName")
                ' Only a PropertyName of exactly "Temperature" selects the formula branch;
                ' unit internal names are still looked up on each call.
                If CategoryName = "Temperature" Then
                    Dim FromUnitInternalName As String = GetUnitInternalName(FromPropId)
                    Dim ToUnitInternalName As String = GetUnitInternalName(ToPropID)
                    If FromUnitInternalName = "degreecelsius" Then
                        If ToUnitInternalName = "degreefahrenheit" Then
                            Value = CDbl(oValue) * 1.8 + 32
                            Value = Math.Round(Value, unitprecision)
                        ElseIf ToUnitInternalName = "kelvin" Then
                            Value = CDbl(oValue) + CDbl(273.15)
                            Value = Math.Round(Value, unitprecision)
                        End If

                    ElseIf FromUnitInternalName = "degreefahrenheit" Then
                        If ToUnitInternalName = "degreecelsius" Then
                            Value = (CDbl(oValue) - 32) / 1.8
                            Value = Math.Round(Value, unitprecision)
                        ElseIf ToUnitInternalName = "kelvin" Then
                            Value = (CDbl(oValue) - 32) / 1.8 + CDbl(273.15)
                            Value = Math.Round(Value, unitprecision)
                        End If

                    ElseIf FromUnitInternalName = "kelvin" Then
                        If ToUnitInternalName = "degreecelsius" Then
                            Value = CDbl(oValue) - CDbl(273.15)
                            Value = Math.Round(Value, unitprecision)
                        ElseIf ToUnitInternalName = "degreefahrenheit" Then
                            Value = (CDbl(oValue) - CDbl(273.15)) * 1.8 + 32
                            Value = Math.Round(Value, unitprecision)
                        End If

                    End If

                Else
                    ' Same comma normalization and factor lookup as the ID-only overload.
                    oValue = oValue.Replace(",", ".")
                    cFactor = GetUnitConversionFactor(FromPropId, ToPropID)
                    Value = Math.Round(Double.Parse(oValue, System.Globalization.CultureInfo.InvariantCulture) * cFactor, unitprecision)
                End If
                ' Same magnitude rounding as the ID-only overload, so both give identical
                ' strings for the same value and precision.
                If Value >= 100 Then
                    Return Math.Round(Value, 0)
                ElseIf Value >= 10 And Value < 100 Then
                    Return Math.Round(Value, 1)
                ElseIf Value >= 1 And Value < 10 Then
                    Return Math.Round(Value, 2)
                ElseIf Value < 1 Then
                    Return Math.Round(Value, 3)
                End If
            End If

        Catch ex As Exception

        End Try
        Return String.Empty
    End Function
    ''' <summary>
    ''' Converts a value held in the category's current default unit into the unit named by
    ''' PropInternalName. If the two IDs match, oValue is returned untouched, with no rounding.
    ''' An empty oValue reaches the end of the function, so the caller receives Nothing.
    ''' </summary>
    Public Function GetConvertedValueFromDBUnit(ByVal oValue As String, ByVal PropInternalName As String, ByVal UnitCategoryID As Integer) As String
        If oValue <> "" Then
            ' Resolves to the single-argument Integer overload, which picks the Imperial or
            ' Metric unit according to the category's CurrentUnitType.
            Dim CurrentUnitID = GetDefaultUnitID(UnitCategoryID)
            Dim ValueInputUnitID = GetUnitIDByInternalName(PropInternalName)
            ' Example: with a category default of unit 7 and a property unit of 9, the value
            ' is converted from 7 to 9; equal IDs skip both the conversion and its rounding.
            If CurrentUnitID <> ValueInputUnitID Then
                Return GetConvertedValue(oValue, CurrentUnitID, ValueInputUnitID)
            Else
                Return oValue
            End If
        Else

        End If
    End Function
    ''' <summary>
    ''' Same as the three-argument form, but the default unit is read from the supplied category
    ''' row, which avoids a table query per value.
    ''' </summary>
    Public Function GetConvertedValueFromDBUnit(ByVal oValue As String, ByVal PropInternalName As String, ByVal UnitCategoryID As Integer, ByVal UnitCategoryTableRow As DataRow) As String
        If oValue <> "" Then
            Dim CurrentUnitID = GetDefaultUnitID(UnitCategoryTableRow)
            Dim ValueInputUnitID = GetUnitIDByInternalName(PropInternalName)
            If CurrentUnitID <> ValueInputUnitID Then
                Return GetConvertedValue(oValue, CurrentUnitID, ValueInputUnitID)
            Else
                Return oValue
            End If
        Else

        End If
    End Function
    ''' <summary>
    ''' Fully row-driven variant: the default unit comes from the category row, and the target
    ''' unit ID from the UnitID column of the unit row. That row is also passed on, so the
    ''' converter takes precision and category from it.
    ''' </summary>
    Public Function GetConvertedValueFromDBUnit(ByVal oValue As String, ByVal PropInternalName As String, ByVal UnitCategoryID As Integer, ByVal UnitCategoryTableRow As DataRow, ByVal UnitTableRow As DataRow) As String
        If oValue <> "" Then
            Dim CurrentUnitID = GetDefaultUnitID(UnitCategoryTableRow)
            Dim ValueInputUnitID As Integer = UnitTableRow.Item("UnitID")
            If CurrentUnitID <> ValueInputUnitID Then
                ' UnitTableRow describes the target unit here, which matches the core
                ' converter's rule of rounding to the target unit's precision.
                Return GetConvertedValue(oValue, CurrentUnitID, ValueInputUnitID, UnitTableRow)
            Else
                Return oValue
            End If
        Else

        End If
    End Function
    ''' <summary>
    ''' Reverse direction of GetConvertedValueFromDBUnit: converts from the property's unit back
    ''' into the category's current default unit.
    ''' </summary>
    Public Function GetConvertedValueToDBUnit(ByVal oValue As String, ByVal PropInternalName As String, ByVal UnitCategoryID As Integer) As String
        If oValue <> "" Or oValue.ToString <> "0" Then
            Dim CurrentUnitID = GetDefaultUnitID(UnitCategoryID)
            Dim ValueInputUnitID = GetUnitIDByInternalName(PropInternalName)
            If ValueInputUnitID <> CurrentUnitID Then
                ' The argument order is swapped relative to the FromDBUnit overloads, so the
                ' factor looked up is property unit to default unit.
                Return GetConvertedValue(oValue, ValueInputUnitID, CurrentUnitID)
            Else
                Return oValue
            End If

        Else

        End If
    End Function
    ''' <summary>
    ''' Row-based reverse conversion that reads the default unit from the category row instead
    ''' of querying it.
    ''' </summary>
    Public Function GetConvertedValueToDBUnit(ByVal oValue As String, ByVal PropInternalName As String, ByVal UnitCategoryID As Integer, ByVal UnitCategoryTableRow As DataRow) As String
        If oValue <> "" Or oValue.ToString <> "0" Then
            Dim CurrentUnitID = GetDefaultUnitID(UnitCategoryTableRow)
            Dim ValueInputUnitID = GetUnitIDByInternalName(PropInternalName)
            If ValueInputUnitID <> CurrentUnitID Then
                Return GetConvertedValue(oValue, ValueInputUnitID, CurrentUnitID)
            Else
                Return oValue
            End If

        Else

        End If
    End Function
    ''' <summary>
    ''' Fully row-driven reverse conversion. UnitTableRow here describes the source unit, and
    ''' the converter reads its UnitPrecision and PropertyName, so in this path precision
    ''' follows the source unit.
    ''' </summary>
    Public Function GetConvertedValueToDBUnit(ByVal oValue As String, ByVal PropInternalName As String, ByVal UnitCategoryID As Integer, ByVal UnitCategoryTableRow As DataRow, ByVal UnitTableRow As DataRow) As String
        If oValue <> "" Or oValue.ToString <> "0" Then
            Dim CurrentUnitID = GetDefaultUnitID(UnitCategoryTableRow)
            Dim ValueInputUnitID As Integer = UnitTableRow.Item("UnitID")
            If ValueInputUnitID <> CurrentUnitID Then
                Return GetConvertedValue(oValue, ValueInputUnitID, CurrentUnitID, UnitTableRow)
            Else
                Return oValue
            End If

        Else

        End If
    End Function
    ''' <summary>
    ''' For Pipe and Tube we need to get the Number of Digits after the decimal
    ''' </summary>
    ''' <param name="oValue"></param>
    ''' <param name="FromPropId"></param>
    ''' <param name="ToPropID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetConvertedValueForPipeNTube(ByVal oValue As String, ByVal FromPropId As Integer, ByVal ToPropID As Integer) As String
        ' Factor-only conversion with no temperature branch: precision comes from the target
        ' unit, and the same magnitude rounding applies. Non-numeric input or a failed lookup
        ' is caught and returns String.Empty.
        Dim Value As Double
        Try
            If oValue <> "" Then

                Dim unitprecision As Integer
                Dim cFactor As Double
                Dim CategoryName As String
                unitprecision = GetUnitPrecision(ToPropID)

                oValue = oValue.Replace(",", ".")
                cFactor = GetUnitConversionFactor(FromPropId, ToPropID)

                Value = Math.Round(Double.Parse(oValue, System.Globalization.CultureInfo.InvariantCulture) * cFactor, unitprecision)
                ' As in the core converter: 0, 1, 2 or 3 decimals for values of 100 or more,
                ' 10 to 100, 1 to 10, and below 1.
                If Value >= 100 Then
                    Return Math.Round(Value, 0)
                ElseIf Value >= 10 And Value < 100 Then
                    Return Math.Round(Value, 1)
                ElseIf Value >= 1 And Value < 10 Then
                    Return Math.Round(Value, 2)
                ElseIf Value < 1 Then
                    Return Math.Round(Value, 3)
                End If
            End If

        Catch ex As Exception

        End Try
        Return String.Empty
    End Function
    ''' <summary>
    ''' Requires UnitcategoryID as Integer and returns UnitID of Default Selected Unit
    ''' </summary>
    ''' <param name="UnitCategoryID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDefaultUnitID(ByVal UnitCategoryID As Integer, UnitType As Utilities.EnumUnitType) As String
        ' Returns the default unit ID as a String. The single-argument overload instead
        ' returns an Integer chosen from the category's own CurrentUnitType; here the caller
        ' names the unit system explicitly.
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oHyDrawData.GetDefaultUnitID(UnitCategoryID, UnitType)
        End If
    End Function
    ''' <summary>
    ''' Default unit looked up by category name for the given unit system; a service-mode
    ''' failure returns String.Empty.
    ''' </summary>
    Public Function GetDefaultUnit(ByVal categoryName As String, UnitType As Utilities.EnumUnitType) As String
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oHyDrawData.GetDefaultUnit(categoryName, UnitType)
        End If
    End Function

    ''' <summary>
    ''' Stores both defaults for a category at once, one per unit system. The Boolean passes on
    ''' the manager's result, and a service-mode failure gives False.
    ''' </summary>
    Public Function SetDefaultUnit(ByVal categoryID As Integer, ByVal ImperialUnitID As Integer, ByVal MetricUnitID As Integer) As Boolean
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oHyDrawData.SetDefaultUnit(categoryID, ImperialUnitID, MetricUnitID)
        End If
        Return False
    End Function


    ''' <summary>
    ''' Existence check by category name; a failure returns False.
    ''' </summary>
    Public Function IsUnitCategoryExist(ByVal categoryName As String) As Boolean
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oHyDrawData.isUnitCategoryExists(categoryName)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same existence check keyed by category ID.
    ''' </summary>
    Public Function IsUnitCategoryExist(ByVal CategoryID As Integer) As Boolean
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oHyDrawData.isUnitCategoryExists(CategoryID)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Requires UnitID it self and returns Unit Disaply Name
    ''' </summary>
    ''' <param name="UnitID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public Function GetUnitDisplayName(ByVal UnitID As Integer) As String
        ' Returns the manager's unit string for the given unit ID.
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oHyDrawData.GetUnitStr(UnitID)
        End If
        Return False
    End Function
    ''' <summary>
    ''' Looks up the display name by internal name instead of by ID.
    ''' </summary>
    Public Function GetUnitDisplayName(ByVal InternalName As String) As String
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oHyDrawData.GetUnitDisplayName(InternalName)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Requires UnitCategoryID and returns DataTable.
    ''' </summary>
    ''' <param name="CategoryID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetUnitsByCategoryID(ByVal CategoryID As Integer) As DataTable
        ' Returns all units of one category as a table; a failure returns Nothing.
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oHyDrawData.GetUnitsByCategoryID(CategoryID)
        End If
    End Function


    ''' <summary>
    ''' Gets Current Unit type either Imperial or SI i.e. metric.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCurrentDataUnitType() As Utilities.EnumUnitType
        ' Reports which unit system is currently active, as the enum value from the local
        ' manager.
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oHyDrawData.GetCurrentDataUnitType()
        End If
    End Function

    ''' <summary>
    ''' Returns Unit Categories List
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetUnitsCategories() As DataTable
        ' Table of all unit categories from the local manager; a failure returns Nothing.
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oHyDrawData.GetUnitCategories()
        End If
    End Function

    ''' <summary>
    ''' Requires ToUnitID, FromUnitID and returns conversion factor.
    ''' </summary>
    ''' <param name="FromUnitID"></param>
    ''' <param name="ToUnitID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetUnitConversionFactor(ByVal FromUnitID As Integer, ByVal ToUnitID As Integer) As Double
        ' Supplies the multiplier for the factor path of the converters. A failure returns 0
        ' (Nothing as Double), so a converted value would then come out as 0.
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oHyDrawData.GetUnitConversionFactor(FromUnitID, ToUnitID)
        End If

    End Function
    ''' <summary>
    ''' Gets Unit ID by unitstring.
    ''' </summary>
    ''' <param name="unitStr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetUnitID(ByVal unitStr As String) As Integer
        ' Resolves a unit string to its ID; a failure gives 0. The string-based
        ' GetConvertedValue depends on this for both of its units.
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oHyDrawData.GetUnitID(unitStr)
        End If

    End Function


    ''' <summary>
    ''' Gets unit InternalName by providing unit string.
    ''' </summary>
    ''' <param name="unitStr"></param>
    ''' <returns>Unit InternalName as string.</returns>
    ''' <remarks></remarks>
    Public Function GetUnitInternalName(ByVal unitStr As String) As String
        ' String-keyed overload; the converters use the Integer overload below.
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oHyDrawData.GetUnitInternalName(unitStr)
        End If
    End Function
    ''' <summary>
    ''' Used by the temperature branch, which compares the returned names with degreecelsius,
    ''' degreefahrenheit and kelvin, so those exact strings must be the stored internal names.
    ''' </summary>
    Public Function GetUnitInternalName(ByVal unitid As Integer) As String
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oHyDrawData.GetUnitInternalName(unitid)
        End If
    End Function
    ''' <summary>
    ''' Gets Unit ID by unitstring.
    ''' </summary>
    ''' <param name="InternalName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetUnitIDByInternalName(ByVal InternalName As String) As Integer
        ' Maps an internal name to its unit ID; the DB-unit converters use this to find the
        ' unit that a property's value is entered in.
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oHyDrawData.GetUnitIDByInternalName(InternalName)
        End If
    End Function

    ''' <summary>
    ''' Returns DataTable comprising of Unit with UnitPrecision.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetUnitWithUnitPrecision() As DataTable
        ' Calls the local manager directly with no mode check, so it needs the manager created
        ' in local mode.
        Return oHyDrawData.GetUnitWithUnitPrecision()
    End Function
    ''' <summary>
    ''' Gets Unit Precision based on Unit ID
    ''' </summary>
    ''' <param name="UnitID"></param>
    ''' <returns>Unit Precisiion in Integer.</returns>
    ''' <remarks></remarks>
    Public Function GetUnitPrecision(ByVal UnitID As Integer) As Integer
        ' Supplies the digit count for Math.Round in the converters, which accept only 0 to 15
        ' digits.
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oHyDrawData.GetUnitPrecision(UnitID)
        End If
    End Function

    ''' <summary>
    ''' Gets Unit accroding to Default Unit Type per category. i.e. either Imperial or metric.
    ''' </summary>
    ''' <param name="categoryID"></param>
    ''' <returns>String Value of Unit</returns>
    ''' <remarks></remarks>
    Public Function GetDefaultUnit(ByVal categoryID As Integer, UnitType As Utilities.EnumUnitType) As String
        ' ID-keyed counterpart of the name-keyed GetDefaultUnit, for the given unit system.
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oHyDrawData.GetDefaultUnit(categoryID, UnitType)
        End If
    End Function
    Public Function GetUnitCatIDByUnitDisplayname(ByVal unitDisplayName As String) As Integer
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            ' A two-step lookup through the local manager: display name to unit ID, then unit ID
            ' to its category ID.
            Dim UnitID As Integer = oHyDrawData.GetUnitID(unitDisplayName)
            Return oHyDrawData.GetUnitCatIDByUnitID(UnitID)
        End If
    End Function
    ''' <summary>
    ''' Gets all the Previous Version Units.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAllUnits() As DataTable
        If MDataInterface.UseWCFService Then
            Try
                ' In service mode the caller gets an empty table rather than Nothing, so
                ' iterating over the result needs no null check.
                Dim oTempTable As New DataTable
                Return oTempTable
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            ' Locally this returns the manager's GetAllPreviousUnits table.
            Return oHyDrawData.GetAllPreviousUnits
        End If
    End Function

    ''' <summary>
    ''' Gets unit catgory's InternalName by providing unit ID.
    ''' </summary>
    ''' <param name="UnitID"></param>
    ''' <returns>Unit Category InternalName as string.</returns>
    ''' <remarks></remarks>
    Public Function GetUnitCatInternalName(ByVal UnitID As Integer) As String
        ' Returns the internal name of a unit's category; the core converter compares it with
        ' "Temperature" to choose the formula branch.
        If MDataInterface.UseWCFService Then
            Try

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oHyDrawData.GetUnitCatInternalNameByUnitID(UnitID)
        End If
    End Function

    Public Sub UpdateConnectionLineAsperISO()
        ' A fresh utility instance supplies the data path that is handed to the manager.
        Dim oCUtility As New HyDrawCAD2022_Utility.CUtility()

        oHyDrawData.UpdateConnectionLineAsperISO(oCUtility.DataPath)
        oCUtility = Nothing
    End Sub

    ''' <summary>
    ''' These accessors call the local manager directly, without a mode check.
    ''' </summary>
    Public Function GetUnitsDetails() As DataTable
        Return oHyDrawData.GetUnitDetails()
    End Function
    ''' <summary>
    ''' Takes a category table and returns the manager's unit details for those properties.
    ''' </summary>
    Public Function GetUnitDetailsForProperties(ByVal UnitCategory As DataTable) As DataTable
        Return oHyDrawData.GetUnitDetailsForProperties(UnitCategory)
    End Function
    Public Function GetUnitsTable() As DataTable
        Return oHyDrawData.Units()
    End Function
    Public Function GetUnitConversiontable() As DataTable
        Return oHyDrawData.UnitConversion()
    End Function

    ''' <summary>
    ''' Picks the category's current default unit: the category row carries CurrentUnitType and
    ''' one unit ID per system. Example: a row with CurrentUnitType Imperial, UnitIDImperial 7
    ''' and UnitIDMetric 3 returns 7; with any other type it returns 3.
    ''' </summary>
    Public Function GetDefaultUnitID(ByVal categoryID As Integer) As Integer
        Dim CurrentUnit As Utilities.EnumUnitType
        Dim unitcategory As DataTable = oHyDrawData.GetUnitCategoryWithDefaultUnit(categoryID)
        ' Exactly one row is required; no row or several rows return Nothing, which the
        ' Integer return turns into 0.
        If unitcategory.Rows.Count = 1 Then
            CurrentUnit = CInt(unitcategory.Rows(0).Item("CurrentUnitType"))
            ' Any value other than Imperial, not just Metric, selects the metric column.
            If CurrentUnit = Utilities.EnumUnitType.Imperial Then
                Return CInt(unitcategory.Rows(0).Item("UnitIDImperial"))
            Else
                Return CInt(unitcategory.Rows(0).Item("UnitIDMetric"))
            End If
        Else
            Return Nothing
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same choice as above, made from a row already in hand. The row must have
    ''' CurrentUnitType, UnitIDImperial and UnitIDMetric; a DBNull in them makes CInt throw, and
    ''' the DB-unit converters pass that exception on to their callers.
    ''' </summary>
    Public Function GetDefaultUnitID(ByVal r As DataRow) As Integer
        Dim CurrentUnit As Utilities.EnumUnitType
        CurrentUnit = CInt(r.Item("CurrentUnitType"))
        If CurrentUnit = Utilities.EnumUnitType.Imperial Then
            Return CInt(r.Item("UnitIDImperial"))
        Else
            Return CInt(r.Item("UnitIDMetric"))
        End If
    End Function
    ''' <summary>
    ''' Library details by name, straight from the local manager.
    ''' </summary>
    Public Function GetLibraryDetails(ByVal libraryName As String) As DataTable
        Return oHyDrawData.GetLibraryDetails(libraryName)
    End Function
    ''' <summary>
    ''' Declared without a return type, so these methods return Object and callers must cast the
    ''' result.
    ''' </summary>
    Public Function GetConnectionModelproperties()
        Return oHyDrawData.GetConnectionModelProperties()
    End Function
    Public Function GetConnectionDesignproperties()
        Return oHyDrawData.GetConnectionDesignProperties()
    End Function
    ''' <summary>
    ''' Returns the model properties linked to the given connector type, as Object.
    ''' </summary>
    Public Function GetLinkedModelPropertiesToConnectionType(ByVal ConnectorType As String)
        Return oHyDrawData.GetLinkedModelPropertiesToConnectionType(ConnectorType)
    End Function
    Public Function GetLinkedDesignPropertiesToConnectionType(ByVal ConnectorType As String)
        Return oHyDrawData.GetLinkedDesignPropertiesToConnectionType(ConnectorType)
    End Function

    ''' <summary>
    ''' Also returns Object; the manager's result for categories with their unit settings is
    ''' passed through unchanged.
    ''' </summary>
    Public Function GetUnitCategoryWithUnitSetting()
        Return oHyDrawData.GetUnitCategoryWithUnitSetting()
    End Function


End Class
