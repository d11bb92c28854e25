' Stand-in of the online catalogue service HyDrawDataService: the operations of its contract
' IHyDrawDataService that part 004's HyDrawComponentDataService calls. The real service can't be had;
' this one answers from a catalogue database of its own (part 002's data database, HyDrawData.db in
' the catalogue folder) through part 002's data classes. Its subscription and licence operations
' always refuse, as a licence server's stand-in does.
'
' Units: the database keeps values in the unit system of its unit categories (CurrentUnitType).
' Search criteria come, and model tables go, in the unit system an operation is given; operations
' that are given none (pump-motor adaptors, the models of a symbol) use imperial, the units that
' part 004 converts their results from (MDataInterface.GetFPTUnitCollection). Master lists are
' values as stored. The serial number, disk ID, language and the user-data flag select nothing: the
' catalogue holds one data set in one language and no user's own data.

Imports System.Globalization
Imports System.ServiceModel
Imports HyDrawDataManagerForApp
Imports HyDrawSystem.Utilities
Imports Contract = HyDrawCAD_DataInterface.HyDrawDataService.IHyDrawDataService

<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single)>
Public Class OnlineCatalogueService
    Implements Contract

    Private ReadOnly sDataPath As String

    ''' <summary>
    ''' The unit system of the model tables of operations that are given none.
    ''' </summary>
    Private Const ServiceUnitType As EnumUnitType = EnumUnitType.Imperial

    ''' <summary>
    ''' The service over the data database (HyDrawData.db) in the folder DataPath, made from part
    ''' 002's scripts when missing.
    ''' </summary>
    Public Sub New(ByVal DataPath As String)
        sDataPath = DataPath
    End Sub

    Private Function Catalogue() As ComponentData
        Return New ComponentData(sDataPath, Nothing, 0)
    End Function

#Region "Units"

    ''' <summary>
    ''' The unit category of each of the named component properties that has one.
    ''' </summary>
    Private Shared Function UnitCategories(ByVal oData As ComponentData, ByVal names As IEnumerable(Of String)) As Dictionary(Of String, Integer)
        Return oData.GetPropertyUnitCategoryIDFromInternalName(names.ToArray()).Rows.Cast(Of DataRow)().Where(Function(r) CInt(r("UnitCategory")) > 0) _
            .ToDictionary(Function(r) r("InternalName").ToString(), Function(r) CInt(r("UnitCategory")), StringComparer.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' A number (text with a point) of unit category iCategory, from the unit system the database
    ''' keeps the category in to UnitType (with bToDatabase the other way); other text stays. With
    ''' iSide -1 or 1 (into the database), the lower or upper end of the values that the program
    ''' would have sent as sValue: sValue less or plus half its rounding step, converted; a value
    ''' that isn't converted has no upper end (blank), so it is searched as it is.
    ''' </summary>
    Private Shared Function ConvertValue(ByVal oGen As HyDrawGenData, ByVal sValue As String, ByVal iCategory As Integer, ByVal UnitType As EnumUnitType, ByVal bToDatabase As Boolean, Optional ByVal iSide As Integer = 0) As String
        Dim dValue As Double
        Dim oCategory As DataRow = oGen.GetUnitCategoryWithDefaultUnit(iCategory).Rows.Cast(Of DataRow)().FirstOrDefault()
        If oCategory Is Nothing OrElse Not Double.TryParse(sValue, NumberStyles.Float, CultureInfo.InvariantCulture, dValue) Then Return If(iSide > 0, "", sValue)
        Dim iStored As Integer = CInt(oCategory(If(CInt(oCategory("CurrentUnitType")) = EnumUnitType.Imperial, "UnitIDImperial", "UnitIDMetric")))
        Dim iAsked As Integer = CInt(oCategory(If(UnitType = EnumUnitType.Imperial, "UnitIDImperial", "UnitIDMetric")))
        Dim iFrom As Integer = If(bToDatabase, iAsked, iStored)
        Dim iTo As Integer = If(bToDatabase, iStored, iAsked)
        If iFrom = iTo Then Return If(iSide > 0, "", sValue)
        dValue += iSide * 0.5 * 10 ^ -Math.Min(oGen.GetUnitPrecision(iFrom), Decimals(dValue))
        If oCategory("InternalName").ToString() = "Temperature" Then
            ' Temperature scales by formula, through degrees Celsius.
            Dim oOffset As New Dictionary(Of String, Double()) From {{"degreefahrenheit", {5 / 9, 32}}, {"kelvin", {1, 273.15}}}
            Dim dFrom() As Double = If(oOffset.ContainsKey(oGen.GetUnitInternalName(iFrom)), oOffset(oGen.GetUnitInternalName(iFrom)), {1, 0})
            Dim dTo() As Double = If(oOffset.ContainsKey(oGen.GetUnitInternalName(iTo)), oOffset(oGen.GetUnitInternalName(iTo)), {1, 0})
            dValue = (dValue - dFrom(1)) * dFrom(0) / dTo(0) + dTo(1)
        Else
            dValue *= oGen.GetUnitConversionFactor(iFrom, iTo)
        End If
        If Not bToDatabase OrElse iSide <> 0 Then Return Math.Round(dValue, 6).ToString(CultureInfo.InvariantCulture)
        ' Into the database's unit as the program rounds a converted value: to that unit's
        ' precision, then by magnitude; so a value that went through the program's conversion
        ' finds its row.
        dValue = Math.Round(dValue, oGen.GetUnitPrecision(iTo))
        Return Math.Round(dValue, Decimals(dValue)).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The decimals that the program keeps of a converted value (HyDrawGenData.GetConvertedValue)
    ''' by its magnitude: 0, 1, 2 or 3 for values of 100 or more, 10 to 100, 1 to 10 and below 1.
    ''' </summary>
    Private Shared Function Decimals(ByVal dValue As Double) As Integer
        Return If(dValue >= 100, 0, If(dValue >= 10, 1, If(dValue >= 1, 2, 3)))
    End Function

    ''' <summary>
    ''' The search criteria (triples: property, value or lower bound, upper bound) given in
    ''' UnitType's units, in the database's. A single value searched with "=" (SearchCondition's
    ''' operator, "=" when missing), which the program rounded when it converted it, becomes the
    ''' band of the values that round to it.
    ''' </summary>
    Private Function CriteriaInDatabaseUnits(ByVal oData As ComponentData, ByVal SearchCriteria() As String, ByVal SearchCondition() As String, ByVal UnitType As EnumUnitType) As String()
        If SearchCriteria Is Nothing Then Return Nothing
        Dim sCriteria() As String = CType(SearchCriteria.Clone(), String())
        Dim oCategories = UnitCategories(oData, Enumerable.Range(0, sCriteria.Length \ 3).Select(Function(i) If(sCriteria(3 * i), "")))
        Using oGen As New HyDrawGenData(sDataPath, Nothing, 0)
            For i As Integer = 0 To sCriteria.Length \ 3 - 1
                Dim iCategory As Integer
                Dim sValue As String = If(sCriteria(3 * i + 1), "").Trim() & If(sCriteria(3 * i + 2), "").Trim()
                Dim bBand As Boolean = If(SearchCondition IsNot Nothing AndAlso i < SearchCondition.Length, If(SearchCondition(i), "=").Trim(), "=") = "=" AndAlso
                                       String.IsNullOrWhiteSpace(sCriteria(3 * i + 1)) <> String.IsNullOrWhiteSpace(sCriteria(3 * i + 2))
                If oCategories.TryGetValue(If(sCriteria(3 * i), ""), iCategory) Then
                    sCriteria(3 * i + 1) = ConvertValue(oGen, If(bBand, sValue, sCriteria(3 * i + 1)), iCategory, UnitType, True, If(bBand, -1, 0))
                    sCriteria(3 * i + 2) = ConvertValue(oGen, If(bBand, sValue, sCriteria(3 * i + 2)), iCategory, UnitType, True, If(bBand, 1, 0))
                End If
            Next
        End Using
        Return sCriteria
    End Function

    ''' <summary>
    ''' The table with the values of its property columns in UnitType's units, named so that it can
    ''' be sent.
    ''' </summary>
    Private Function InUnits(ByVal oData As ComponentData, ByVal oTable As DataTable, ByVal UnitType As EnumUnitType) As DataTable
        Using oGen As New HyDrawGenData(sDataPath, Nothing, 0)
            For Each oColumn In UnitCategories(oData, oTable.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
                For Each oRow As DataRow In oTable.Rows
                    If Not IsDBNull(oRow(oColumn.Key)) Then oRow(oColumn.Key) = ConvertValue(oGen, oRow(oColumn.Key).ToString(), oColumn.Value, UnitType, False)
                Next
            Next
        End Using
        Return Named(oTable)
    End Function

    ''' <summary>
    ''' The table with a name (a nameless DataTable can't be serialized).
    ''' </summary>
    Private Shared Function Named(ByVal oTable As DataTable) As DataTable
        If oTable IsNot Nothing AndAlso oTable.TableName = String.Empty Then oTable.TableName = "Table"
        Return oTable
    End Function

    ''' <summary>
    ''' A search's models: at most MaxData rows when that is above 0; MaxData becomes the number of
    ''' models found.
    ''' </summary>
    Private Function Found(ByVal oData As ComponentData, ByVal oTable As DataTable, ByVal UnitType As EnumUnitType, ByRef MaxData As Integer) As DataTable
        Dim iFound As Integer = oTable.Rows.Count
        If MaxData > 0 Then
            For i As Integer = iFound - 1 To MaxData Step -1
                oTable.Rows.RemoveAt(i)
            Next
        End If
        MaxData = iFound
        Return InUnits(oData, oTable, UnitType)
    End Function

#End Region

#Region "Catalogue"

    ''' <summary>
    ''' The component types that have models: ComponentTypeID, ComponentType.
    ''' </summary>
    Public Function GetComponentTypesWithComponentDataNew(ByVal HyDrawSerialNo As String, ByVal IsUserOnlineData As Boolean) As DataTable Implements Contract.GetComponentTypesWithComponentDataNew
        Using oData = Catalogue()
            Return Named(oData.GetComponentTypeNames(oData.GetTableData("ModelCode").DefaultView.ToTable(True, "ComponentTypeID")))
        End Using
    End Function

    Public Function GetManufacturersWithComponentDataNew(ByVal HyDrawSerialNo As String, ByVal IsUserOnlinedata As Boolean) As DataTable Implements Contract.GetManufacturersWithComponentDataNew
        Using oData = Catalogue()
            Return Named(oData.GetManufacturersWithComponentData())
        End Using
    End Function

    Public Function GetLinkedCompDataNew2020(ByVal SerialNo As String, ByVal compTypeId As String, ByVal manufacturer() As String, ByVal modelCode As String, ByVal symbolName As String, ByVal libraryID As Integer, ByVal SearchCiteria() As String, ByVal SearchCondition() As String, ByVal UnitType As EnumUnitType, ByRef MaxData As Integer, ByVal IsUserOnlineData As Boolean, ByVal DiskID As String) As DataTable Implements Contract.GetLinkedCompDataNew2020
        Using oData = Catalogue()
            Return Found(oData, oData.GetLinkedCompData(compTypeId, manufacturer, modelCode, symbolName, libraryID, CriteriaInDatabaseUnits(oData, SearchCiteria, SearchCondition, UnitType), SearchCondition, UnitType), UnitType, MaxData)
        End Using
    End Function

    ''' <summary>
    ''' The models linked to a symbol (of any component type), of the manufacturers, whose model
    ''' code starts with modelCode and model family with BaseModel, matching the criteria.
    ''' </summary>
    Public Function GetLinkedSymbolData2022(ByVal SerialNo As String, ByVal manufacturer() As String, ByVal modelCode As String, ByVal BaseModel As String, ByVal symbolName As String, ByVal libraryID As Integer, ByVal SearchCiteria() As String, ByVal SearchCondition() As String, ByVal UnitType As EnumUnitType, ByRef MaxData As Integer, ByVal IsUserOnlineData As Boolean, ByVal DiskID As String) As DataTable Implements Contract.GetLinkedSymbolData2022
        Using oData = Catalogue()
            Dim oTable As DataTable = oData.GetLinkedCompData("", manufacturer, modelCode, symbolName, libraryID, CriteriaInDatabaseUnits(oData, SearchCiteria, SearchCondition, UnitType), SearchCondition, UnitType)
            For Each oRow In oTable.Rows.Cast(Of DataRow)().Where(Function(r) Not r("BaseModel").ToString().StartsWith(If(BaseModel, "").Trim(), StringComparison.OrdinalIgnoreCase)).ToList()
                oTable.Rows.Remove(oRow)
            Next
            Return Found(oData, oTable, UnitType, MaxData)
        End Using
    End Function

    Public Function GetSymbolNamesFromBaseModelNew(ByVal baseModel As String, ByVal HyDrawSerialNo As String, ByVal IsUserOnlineData As Boolean, ByVal DiskID As String) As DataTable Implements Contract.GetSymbolNamesFromBaseModelNew
        Using oData = Catalogue()
            Return Named(oData.GetSymbolNamesFromBaseModel(baseModel))
        End Using
    End Function

    Public Function GetSymbolNamesFromModelCodeNew(ByVal modelCode As String, ByVal HyDrawSerialNo As String, ByVal IsUserOnlineData As Boolean, ByVal DiskID As String) As DataTable Implements Contract.GetSymbolNamesFromModelCodeNew
        Using oData = Catalogue()
            Return Named(oData.GetSymbolNamesFromModelCode(modelCode))
        End Using
    End Function

    Public Function GetSearchDataBaseModelNew2021(ByVal SerialNo As String, ByVal ComponentTypeId As Integer, ByVal manufacturer() As String, ByVal modelCode As String, ByVal SearchCriteria() As String, ByRef SearchBy As String, ByVal ApplicationID As Integer, ByVal UnitType As EnumUnitType, ByVal SearchCondition() As String, ByRef MaxData As Integer, ByVal IsUserOnlineData As Boolean, ByVal DiskID As String) As DataTable Implements Contract.GetSearchDataBaseModelNew2021
        Using oData = Catalogue()
            Dim bMultipleModelFamilies As Boolean
            Return Found(oData, oData.GetSearchDataBaseModel({ComponentTypeId}, manufacturer, modelCode, SearchBy, ApplicationID, UnitType, CriteriaInDatabaseUnits(oData, SearchCriteria, SearchCondition, UnitType), SearchCondition, bMultipleModelFamilies), UnitType, MaxData)
        End Using
    End Function

    Public Function GetMasterTableByModelFamily(ByVal oModelFamily As String, ByVal oTableName As String) As DataTable Implements Contract.GetMasterTableByModelFamily
        Using oData = Catalogue()
            Return Named(oData.GetMasterTableByModelFamily(oModelFamily, oTableName))
        End Using
    End Function

    Public Function GetMasterTableByComponentType(ByVal CompType As String, ByVal oTableName As String) As DataTable Implements Contract.GetMasterTableByComponentType
        Using oData = Catalogue()
            Return Named(oData.GetMasterTableByComponentType(CompType, oTableName))
        End Using
    End Function

    Public Function GetModelsLinkedByModelFamilyNew2020(ByVal SerialNo As String, ByVal ComponentTypeId As Integer, ByVal manufacturer() As String, ByVal BaseModel As String, ByVal SearchCriteria() As String, ByVal ApplicationID As Integer, ByVal UnitType As EnumUnitType, ByVal SearchCondition() As String, ByRef MaxData As Integer, ByVal IsUserOnlineData As Boolean, ByVal DiskID As String) As DataTable Implements Contract.GetModelsLinkedByModelFamilyNew2020
        Using oData = Catalogue()
            Return Found(oData, oData.GetModelsLinkedByModelFamily({ComponentTypeId}, manufacturer, BaseModel, CriteriaInDatabaseUnits(oData, SearchCriteria, SearchCondition, UnitType), ApplicationID, UnitType, SearchCondition), UnitType, MaxData)
        End Using
    End Function

    ''' <summary>
    ''' Pump-motor adaptors for a face-to-face length (inches), frame size and pump mount; the
    ''' criteria and the rows in imperial units.
    ''' </summary>
    Public Function SelectPumpMotorAdaptor(ByVal manufacturers() As String, ByVal modelCodeorpartnumber As String, ByVal FTFLength As Double, ByVal Framesize As String, ByVal pumpmount As String, ByVal SearchCriteria() As String, ByVal SearchCondition() As String, ByVal IsModelCodeSearch As Boolean, ByVal appid As Integer) As DataTable Implements Contract.SelectPumpMotorAdaptor
        Return PumpMotorAdaptors(manufacturers, modelCodeorpartnumber, FTFLength, Framesize, pumpmount, SearchCriteria, SearchCondition, IsModelCodeSearch, appid, False)
    End Function

    ''' <summary>
    ''' The same for the Italian program (part 002 keeps the catalogue in one language).
    ''' </summary>
    Public Function SelectPumpMotorAdaptorIT(ByVal manufacturers() As String, ByVal modelCodeorpartnumber As String, ByVal FTFLength As Double, ByVal Framesize As String, ByVal pumpmount As String, ByVal SearchCriteria() As String, ByVal SearchCondition() As String, ByVal IsModelCodeSearch As Boolean, ByVal appid As Integer) As DataTable Implements Contract.SelectPumpMotorAdaptorIT
        Return PumpMotorAdaptors(manufacturers, modelCodeorpartnumber, FTFLength, Framesize, pumpmount, SearchCriteria, SearchCondition, IsModelCodeSearch, appid, True)
    End Function

    Private Function PumpMotorAdaptors(ByVal manufacturers() As String, ByVal modelCodeorpartnumber As String, ByVal FTFLength As Double, ByVal Framesize As String, ByVal pumpmount As String, ByVal SearchCriteria() As String, ByVal SearchCondition() As String, ByVal IsModelCodeSearch As Boolean, ByVal appid As Integer, ByVal isItalian As Boolean) As DataTable
        ' The length (any when 0) as one more criterion, with "=", so that it is searched as a band.
        Dim iCount As Integer = If(SearchCriteria Is Nothing, 0, SearchCriteria.Length \ 3)
        Dim sCondition(iCount) As String
        If SearchCondition IsNot Nothing Then Array.Copy(SearchCondition, sCondition, Math.Min(iCount, SearchCondition.Length))
        sCondition(iCount) = "="
        Dim sCriteria() As String = If(SearchCriteria, {}).Take(3 * iCount).Concat({"Length", If(FTFLength > 0, FTFLength.ToString(CultureInfo.InvariantCulture), ""), ""}).ToArray()
        Using oData = Catalogue()
            Dim oTable As DataTable = oData.SelectPumpMotorAdaptor(manufacturers, modelCodeorpartnumber, 0, Framesize, pumpmount,
                                                                   CriteriaInDatabaseUnits(oData, sCriteria, sCondition, ServiceUnitType), sCondition, IsModelCodeSearch, appid, isItalian)
            Return InUnits(oData, oTable, ServiceUnitType)
        End Using
    End Function

    ''' <summary>
    ''' The documents linked to a model: DocumentID, FileName, Description, FolderName,
    ''' FolderPath, isWebFolder, DocCategory (part 004 reads columns 1 to 5).
    ''' </summary>
    Public Function GetLinkDocsNew(ByVal SerialNo As String, ByVal modelCode As String, ByVal IsUserOnlineData As Boolean) As DataTable Implements Contract.GetLinkDocsNew
        Using oData = Catalogue()
            Return Named(oData.GetLinkDocs(oData.getModelCodeIDbyModelCode(modelCode)))
        End Using
    End Function

    ''' <summary>
    ''' The model of a model code as one row, each property column captioned with its display name.
    ''' </summary>
    Public Function GetModelDataNew(ByVal SerialNo As String, ByVal modelCode As String, ByVal UnitType As EnumUnitType, ByVal ISUserOnlineData As Boolean) As DataTable Implements Contract.GetModelDataNew
        Using oData = Catalogue()
            Dim oTable As DataTable = oData.GetComponentData(0, "", "", modelCode, UnitType, True)
            For Each oColumn As DataColumn In oTable.Columns
                Dim sName As String = oData.GetPropertyDisplayName(oColumn.ColumnName)
                If sName <> String.Empty Then oColumn.Caption = sName
            Next
            Return InUnits(oData, oTable, UnitType)
        End Using
    End Function

    Public Function GetModelDataLinkedToSymbol(ByVal SymbolName As String, ByVal LibraryID As Integer) As DataTable Implements Contract.GetModelDataLinkedToSymbol
        Using oData = Catalogue()
            Return InUnits(oData, oData.GetModelDataLinkedToSymbol(SymbolName, LibraryID), ServiceUnitType)
        End Using
    End Function

    Public Function GetCompTypeIDFromCompType_UNI(ByVal compType As String, ByVal AppID As Integer, ByVal sCurrentLanguage As String) As Integer Implements Contract.GetCompTypeIDFromCompType_UNI
        Using oData = Catalogue()
            Return oData.GetCompTypeIDFromCompType(compType, AppID)
        End Using
    End Function

    Public Function GetComponentTypesWithSymbol_UNI(ByVal SerialNo As String, ByVal AppID As Integer, ByVal IsOnlineData As Boolean, ByVal sCurrentLanguage As String) As DataTable Implements Contract.GetComponentTypesWithSymbol_UNI
        Using oData = Catalogue()
            Return Named(oData.GetComponentTypesWithSymbol(AppID, False))
        End Using
    End Function

    Public Function GetCompTypeGroup(ByVal AppID As Integer, ByVal isAccessory As Boolean, ByVal isSubSystem As Boolean) As DataTable Implements Contract.GetCompTypeGroup
        Using oData = Catalogue()
            Return Named(oData.GetComponentTypeGroup(AppID, isAccessory, isSubSystem))
        End Using
    End Function

    ''' <summary>
    ''' The symbols of a library linked to a manufacturer's model family of the component types.
    ''' </summary>
    Public Function GetSymbolsLinkedToBaseModelManufacturerNCompTypeID(ByVal HyDrawSerialNo As String, ByVal Manfacturer As String, ByVal LibraryID As Integer, ByVal CompTypeID() As Integer, ByVal baseModel As String, ByVal IsUserOnlineData As Boolean) As DataTable Implements Contract.GetSymbolsLinkedToBaseModelManufacturerNCompTypeID
        Using oData = Catalogue()
            Dim oTable As DataTable = oData.GetSymbolsLinkedToBaseModelManufacturerNCompTypeID(Manfacturer, CompTypeID, baseModel)
            For Each oRow In oTable.Rows.Cast(Of DataRow)().Where(Function(r) CInt(r("LibraryID")) <> LibraryID).ToList()
                oTable.Rows.Remove(oRow)
            Next
            Return Named(oTable)
        End Using
    End Function

    Public Function GetTableData(ByVal TableName As String) As DataTable Implements Contract.GetTableData
        Using oData = Catalogue()
            Return Named(oData.GetTableData(TableName))
        End Using
    End Function

#End Region

#Region "Subscription and licences: always refused"

    ''' <summary>
    ''' Refuses every serial number: no valid subscription, SubscriptionExpired set.
    ''' </summary>
    Public Function ValidateUserBySerialNumber(ByVal serialNumber As String, ByRef SubscriptionExpired As Boolean, ByRef SubscriptionStartDate As Date, ByRef SubscriptionExpiryDate As Date) As Boolean Implements Contract.ValidateUserBySerialNumber
        SubscriptionExpired = True
        Return False
    End Function

    ''' <summary>
    ''' No licence of a serial number is ever in use.
    ''' </summary>
    Public Function UserLicenseUsed(ByVal serialNumber As String) As String() Implements Contract.UserLicenseUsed
        Return New String() {}
    End Function

    ''' <summary>
    ''' No serial number has online data of its own.
    ''' </summary>
    Public Function IsUserOnlineDataAvailable(ByVal serialNumber As String) As Boolean Implements Contract.IsUserOnlineDataAvailable
        Return False
    End Function

#End Region

End Class
