Imports VestLocalization
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Colors

Partial Public Class FPartsList
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Stores the shared resource manager used by every instance; it must be set before the
    ''' constructor runs, because the constructor calls resManager.UpdateFromResourceFile.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Resets the list state and the include flags, builds the designer controls, and then
    ''' localises them through resManager. The default Settings object is replaced by the settings
    ''' read from the active document.
    ''' </summary>
    Public Sub New(ByVal SymbolsId As ObjectIdCollection)
        Me.selectedColumns = Nothing
        Me.CurrentFormat = Nothing
        Me.noOfRowsCreated = 0
        Me.isQuantityIncluded = False
        Me.IncludeSystemAccessories = False
        Me.IncludeCompAccessories = False
        Me.IncludeComponents = False
        Me.IncludeChildComponents = False
        Me.oSettings = New HyDrawCAD2022_Utility.Settings()
        Me.IsSubsystem = False
        Me.SubSystemAssembly = String.Empty
        Me.ChildEntites = New ObjectIdCollection()

        ' This call is required by the designer.
        InitializeComponent()
        SelectedSymbolsId = SymbolsId
        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        Me.oSettings = HyDrawCAD2022_Utility.CUtility.ReadData(Core.Application.DocumentManager.MdiActiveDocument)

    End Sub

    ''' <summary>
    ''' Hands out a form only while myInstance is Nothing. Once an instance exists, every later call
    ''' returns Nothing, so callers must check the result before using it.
    ''' </summary>
    Public Shared Function GetInstance(ByVal SymbolsId As ObjectIdCollection) As FPartsList
        If myInstance Is Nothing Then
            myInstance = New FPartsList(SymbolsId)
            Return myInstance
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Builds the whole list in one call. It sets up everything CreatePartsList expects to be ready
    ''' beforehand: settings, include flags, numbering style, symbol reader, text height and
    ''' formats. It then reads, numbers, merges and prices the rows and returns partsListTable.
    ''' </summary>
    Public Function CreatePartsListForSelectedItems(ByVal oIncludeComponents As Boolean, ByVal oIncludeCompAccessories As Boolean, ByVal oIncludeSystemAccessories As Boolean) As DataTable
        ' Grouping is always on here and the selection is always the active one, whatever the
        ' form's check boxes show.
        Me.isGroupIdentical = True
        ChkHoses.Checked = True
        Me.selType = SelectionType.ActiveSelection
        ' This flag is passed to ReadSymbols but never tested afterwards, so a cancelled selection
        ' still goes on to system accessories and numbering.
        Dim CancelledSelection As Boolean = False
        If Me.oSettings Is Nothing Then
            Me.oSettings = HyDrawCAD2022_Utility.CUtility.ReadData(Core.Application.DocumentManager.MdiActiveDocument)
        End If
        Me.IncludeComponents = oIncludeComponents
        Me.IncludeCompAccessories = oIncludeCompAccessories
        Me.IncludeSystemAccessories = oIncludeSystemAccessories
        Me.numberingOptions = oSettings.NamingStyle
        Me.oSymbolProperty = New HyDrawCAD_InsertSymbol.SymbolProperty(Core.Application.DocumentManager.MdiActiveDocument)
        ' English units pick the inch text size and inch drawing unit; every other unit type falls
        ' to the millimetre pair.
        If Me.oSettings.DrawingUnit = HyDrawCAD2022_Utility.Settings.EnumUnitType.English Then
            Me.textHeight = oSettings.ListTextSizeIN
            Me.DrawingUnit = HyDrawCAD2022_Utility.Settings.EnumDrawingLengthUnit.Inch
        Else
            Me.textHeight = oSettings.ListTextSizeMM
            Me.DrawingUnit = HyDrawCAD2022_Utility.Settings.EnumDrawingLengthUnit.Millimeter
        End If
        LoadPartslistFormats()
        ReadPartsListSettings(Me.oSettings)
        ' Symbols are read once if either components or their accessories are wanted; ReadSymbols
        ' is left to tell the two apart.
        If Me.IncludeComponents Or Me.IncludeCompAccessories Then
            ReadSymbols(Me.selType, CancelledSelection)
        End If
        If Me.IncludeSystemAccessories = True Then
            ReadSystemAccessories()
        End If
        If Me.isGroupIdentical = True AndAlso partsListTable.Columns.Contains("Quantity") Then
            ' When identical items are grouped, the item ID settings choose the numbering.
            ' NoSuffix wins regardless of the separator, then Dash, then Dot. The fourth option
            ' needs both TwoSuffix and NoSeparator. Any other mix leaves the rows unnumbered.
            If Me.oSettings.CompGroupIdenticalItems = True Then
                If oSettings.ComponentItemIDCount = HyDrawCAD2022_Utility.Settings.EnumItemIDCount.NoSuffix Then
                    NamingFormatOption1()
                ElseIf oSettings.ComponentItemIDSeparator = HyDrawCAD2022_Utility.Settings.EnumItemIDSeparator.Dash Then
                    NamingFormatOption2()
                ElseIf oSettings.ComponentItemIDSeparator = HyDrawCAD2022_Utility.Settings.EnumItemIDSeparator.Dot Then
                    NamingFormatOption3()
                ElseIf oSettings.ComponentItemIDCount = HyDrawCAD2022_Utility.Settings.EnumItemIDCount.TwoSuffix And oSettings.ComponentItemIDSeparator = HyDrawCAD2022_Utility.Settings.EnumItemIDSeparator.NoSeparator Then
                    NamingFormatOption4()
                End If
            Else
                ' Without the grouping setting, the naming style maps one to one onto the four
                ' numbering options; an unmatched style numbers nothing.
                If numberingOptions = HyDrawCAD2022_Utility.Settings.EnumNamingStyle.ByFunctionalGroupsLocationAscending Then
                    NamingFormatOption1()
                ElseIf numberingOptions = HyDrawCAD2022_Utility.Settings.EnumNamingStyle.ByFunctionalGroupsFunctionAscending Then
                    NamingFormatOption2()
                ElseIf numberingOptions = HyDrawCAD2022_Utility.Settings.EnumNamingStyle.ByRows Then
                    NamingFormatOption3()
                ElseIf numberingOptions = HyDrawCAD2022_Utility.Settings.EnumNamingStyle.ByColumns Then
                    NamingFormatOption4()
                End If
            End If
            ' Runs after numbering, so rows marked "NA" in Quantity during numbering are dropped
            ' before prices are multiplied.
            RemoveDublicateRow()
            ' Prices are scaled only when a Quantity column is part of the list, because the
            ' scaling reads that column.
            If Me.isQuantityIncluded Then
                UpdateCurrencyPropsByQauntity()
            End If
        End If
        Return partsListTable
    End Function

    ''' <summary>
    ''' Does not set oSymbolProperty, numberingOptions or the include flags itself. They must
    ''' already hold the values assigned by CreatePartsListForSelectedItems or by the form, or the
    ''' reads and numbering use stale or empty state.
    ''' </summary>
    Public Sub CreatePartsList(ByVal selType As SelectionType, ByVal oIsgroupIdentical As Boolean, ByRef CancelledSelection As Boolean)
        Me.isGroupIdentical = oIsgroupIdentical
        ReadPartsListSettings(Me.oSettings)
        If Me.IncludeComponents Or Me.IncludeCompAccessories Then
            If Not ReadSymbols(selType, CancelledSelection) Then CancelledSelection = True
            ' A cancelled selection stops here, before system accessories, numbering and duplicate
            ' removal, so the table keeps only what was read so far.
            If CancelledSelection Then Return
        End If
        If Me.IncludeSystemAccessories = True Then
            ReadSystemAccessories()
        End If
        ' Same numbering choice, merge and price scaling as CreatePartsListForSelectedItems, but
        ' only when the caller asks for grouping.
        If Me.isGroupIdentical = True AndAlso partsListTable.Columns.Contains("Quantity") Then
            If Me.oSettings.CompGroupIdenticalItems = True Then
                If oSettings.ComponentItemIDCount = HyDrawCAD2022_Utility.Settings.EnumItemIDCount.NoSuffix Then
                    NamingFormatOption1()
                ElseIf oSettings.ComponentItemIDSeparator = HyDrawCAD2022_Utility.Settings.EnumItemIDSeparator.Dash Then
                    NamingFormatOption2()
                ElseIf oSettings.ComponentItemIDSeparator = HyDrawCAD2022_Utility.Settings.EnumItemIDSeparator.Dot Then
                    NamingFormatOption3()
                ElseIf oSettings.ComponentItemIDCount = HyDrawCAD2022_Utility.Settings.EnumItemIDCount.TwoSuffix And oSettings.ComponentItemIDSeparator = HyDrawCAD2022_Utility.Settings.EnumItemIDSeparator.NoSeparator Then
                    NamingFormatOption4()
                End If
            Else
                If numberingOptions = HyDrawCAD2022_Utility.Settings.EnumNamingStyle.ByFunctionalGroupsLocationAscending Then
                    NamingFormatOption1()
                ElseIf numberingOptions = HyDrawCAD2022_Utility.Settings.EnumNamingStyle.ByFunctionalGroupsFunctionAscending Then
                    NamingFormatOption2()
                ElseIf numberingOptions = HyDrawCAD2022_Utility.Settings.EnumNamingStyle.ByRows Then
                    NamingFormatOption3()
                ElseIf numberingOptions = HyDrawCAD2022_Utility.Settings.EnumNamingStyle.ByColumns Then
                    NamingFormatOption4()
                End If
            End If
            RemoveDublicateRow()
            If Me.isQuantityIncluded Then
                UpdateCurrencyPropsByQauntity()
            End If
        End If

    End Sub

    ''' <summary>
    ''' An empty or missing selection means every system accessory is included. Otherwise the match
    ''' is by NameID upper-cased, so the selection entries must be stored upper-case to match.
    ''' </summary>
    Private Function IsSysAccIncludedInSel(ByVal NameID As String) As Boolean
        If Not Me.SelectedSystemAccessories Is Nothing AndAlso Me.SelectedSystemAccessories.Count > 0 Then
            If Me.SelectedSystemAccessories.Contains(NameID.ToUpperInvariant) Then
                Return True
            End If
        Else
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Adds one row per selected system accessory. ItemID columns take the accessory's ItemID.
    ''' Other columns take the model property of the same name, or an empty string when that
    ''' property is absent.
    ''' </summary>
    Public Sub ReadSystemAccessories()
        Dim oFormat As Formats = Nothing
        Dim oHydSystem As New HyDrawSystem.HyDSystem
        ' Fills oHydSystem from the drawing; oSymbolProperty must have been created first.
        Me.oSymbolProperty.ReadSystemAccessory(oHydSystem)
        Dim Accessory As HyDrawSystem.Accessory
        For i = 0 To oHydSystem.Accessories.Count - 1
            Accessory = oHydSystem.Accessories(i)
            If IsSysAccIncludedInSel(Accessory.NameID) = True Then
                Dim row As DataRow = partsListTable.NewRow()
                For iField As Integer = 0 To partsListTable.Columns.Count - 1
                    ' Matches any column whose name merely contains "ItemID", so several such
                    ' columns all receive the same value.
                    If partsListTable.Columns(iField).ColumnName.Contains("ItemID") Then
                        row(iField) = Accessory.ItemID.Value
                    Else
                        If Accessory.ModelData.PropertyExists(partsListTable.Columns(iField).ColumnName) Then
                            row(iField) = Accessory.ModelData.Item(partsListTable.Columns(iField).ColumnName).Value
                        Else
                            row(iField) = String.Empty
                        End If
                    End If
                Next
                If Me.isQuantityIncluded Then
                    row("Quantity") = "1"
                End If
                ' The key uses the accessory's index in the full list, not a running count. For
                ' example, with accessories 0, 1 and 2 where only 0 and 2 are selected, the rows
                ' get "Key_SysAccessoryID0" and "Key_SysAccessoryID2".
                row.Item("Name") = "Key_SysAccessoryID" & CStr(i)

                ' ComponentType and AssemblyID are created on first use so system accessory rows
                ' can carry them; the field loop above ran over the columns that existed before
                ' this.
                If Not partsListTable.Columns.Contains("ComponentType") Then
                    partsListTable.Columns.Add("ComponentType")
                End If
                row.Item("ComponentType") = Accessory.ComponentType
                If Not partsListTable.Columns.Contains("AssemblyID") Then
                    partsListTable.Columns.Add("AssemblyID")
                End If
                ' System accessories belong to no assembly, so AssemblyID stays empty.
                row.Item("AssemblyID") = String.Empty
                partsListTable.Rows.Add(row)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks backwards so RemoveAt does not shift rows that have not been checked yet. Only rows
    ''' whose Quantity is exactly "NA" are removed.
    ''' </summary>
    Private Sub RemoveDublicateRow()
        For i As Integer = partsListTable.Rows.Count - 1 To 0 Step -1
            If partsListTable.Rows(i).Item("Quantity") = "NA" Then
                partsListTable.Rows.RemoveAt(i)
            End If
        Next


    End Sub

    ''' <summary>
    ''' For every row with quantity above 1, each numeric cell in a column that ComponentData
    ''' reports as currency is multiplied by the quantity. Rows with quantity 0 or 1 are left as
    ''' they are.
    ''' </summary>
    Private Sub UpdateCurrencyPropsByQauntity()
        Dim oComponentData As New HyDrawCAD_DataInterface.ComponentData
        For i As Integer = 0 To partsListTable.Rows.Count - 1
            ' Runs after RemoveDublicateRow, so the "NA" quantities are gone by the time CInt
            ' converts this value.
            Dim qty As Integer = CInt(partsListTable.Rows(i).Item("Quantity"))
            If qty > 1 Then
                For j As Integer = 0 To partsListTable.Columns.Count - 1
                    Dim num As Double
                    If Double.TryParse(partsListTable.Rows(i).Item(j).ToString, num) Then
                        Dim sPropertyName As String = partsListTable.Columns(j).ColumnName
                        If oComponentData.IsPropertyCurencyType(sPropertyName) Then
                            Dim sCurrency As String
                            ' A comma decimal is swapped to a dot for invariant parsing and swapped back
                            ' afterwards. For example, "12,5" with quantity 3 becomes "12.5", then
                            ' 37.5, then "37,5".
                            If partsListTable.Rows(i).Item(j).ToString.Contains(",") Then
                                If partsListTable.Rows(i).Item(j).ToString.Contains(",") Then
                                End If
                                sCurrency = partsListTable.Rows(i).Item(j).ToString
                                sCurrency = sCurrency.Replace(",", ".")
                                sCurrency = (Double.Parse(sCurrency, System.Globalization.CultureInfo.InvariantCulture) * qty).ToString(System.Globalization.CultureInfo.InvariantCulture)
                                sCurrency = sCurrency.Replace(".", ",")
                            Else
                                ' Without a comma, the cell is parsed invariantly and the product is
                                ' stored as a string.
                                sCurrency = (Double.Parse(partsListTable.Rows(i).Item(j).ToString, System.Globalization.CultureInfo.InvariantCulture) * qty).ToString(System.Globalization.CultureInfo.InvariantCulture)
                            End If
                            partsListTable.Rows(i).Item(j) = sCurrency
                        End If
                    End If
                Next
            End If
        Next
        ' The ComponentData helper is disposed once every row has been processed, since it is
        ' needed only for the currency checks.
        oComponentData.Dispose()
        oComponentData = Nothing
    End Sub

End Class
