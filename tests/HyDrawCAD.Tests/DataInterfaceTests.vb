' Exercises the catalogue calls of ComponentData, HyDrawGenData, ExternalPortData,
' ConnectionLineData and ManufacturerDataInterface against the SQLite database that
' CatalogueFixture fills, so every test reads or adds rows in that one shared database. Reads are
' checked in metric and imperial units: pressures are stored in bar and temperatures in °C, and
' imperial results come back in psi and °F. Saves take values in the given unit system and store
' them in database units. Any question window a save opens is answered through
' CatalogueFixture.Answering, and the windows it records are asserted.
Imports HyDrawCAD_DataInterface
Imports HyDrawSystem
Imports Xunit
Imports Unit = HyDrawSystem.Utilities.EnumUnitType

''' <summary>
''' Part 004's data calls in local mode over part 002 on SQLite, as parts 001, 003 and 007 make
''' them, with the drawing's units; and the saves to the library with their prompts.
''' </summary>
<Collection("Catalogue")>
Public Class DataInterfaceTests

    ''' <summary>
    ''' Joins the named columns of each row with "|" and sorts the strings, so the assertions do not
    ''' depend on the order in which the query returns rows.
    ''' </summary>
    Private Shared Function Rows(ByVal oTable As DataTable, ByVal ParamArray columns() As String) As String()
        Return oTable.Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", columns.Select(Function(c) r(c).ToString()))).OrderBy(Function(s) s).ToArray()
    End Function

    ''' <summary>
    ''' Builds a catalogue model for the first maker with two real-number properties: pressure in
    ''' unit category 1 and temperature in unit category 5, matching the Property rows of the
    ''' fixture. The values are passed as text in whatever unit system the caller then names.
    ''' </summary>
    Private Shared Function Model(ByVal sCode As String, ByVal sPressure As String, ByVal sTemperature As String) As ModelData
        Dim oModel As New ModelData
        oModel.AddProperty(New PropertySpec With {.InternalName = "ModelCode", .Name = "Model Code", .Value = sCode})
        oModel.AddProperty(New PropertySpec With {.InternalName = "Manufacturer", .Name = "Manufacturer", .Value = "Acme Hydraulics"})
        oModel.AddProperty(New PropertySpec With {.InternalName = "RatedPressure", .Name = "Rated Pressure", .Value = sPressure, .Datatype = PropertySpec.EnumDataType.RealNumber, .UnitCategory = 1})
        oModel.AddProperty(New PropertySpec With {.InternalName = "MaxTemperature", .Name = "Max Temperature", .Value = sTemperature, .Datatype = PropertySpec.EnumDataType.RealNumber, .UnitCategory = 5})
        Return oModel
    End Function

    <Fact>
    Public Sub LibrarySearchFiltersAndConvertsToTheDrawingsUnits()
        Using oData As New ComponentData
            Dim sBoth() As String = {"Acme Hydraulics", "Brook Fluid"}
            ' Both makers, metric: the three pumps that have a PUMP_FIXED symbol row come back
            ' with their stored values unchanged.
            Assert.Equal({"GX-20|160|60", "PV-100-A|210|80", "PV-100-B|350|90"}, Rows(oData.GetLinkedCompData("1", sBoth, "", "PUMP_FIXED", 1, Nothing, Nothing, Unit.Metric), "ModelCode", "RatedPressure", "MaxTemperature"))
            ' Imperial converts each value: 210 bar × 14.5038 ≈ 3046 psi and 80 °C × 1.8 + 32 =
            ' 176 °F; 350 bar gives 5076 psi and 90 °C gives 194 °F. Only the first maker's two
            ' pumps are listed.
            Assert.Equal({"PV-100-A|3046|176", "PV-100-B|5076|194"}, Rows(oData.GetLinkedCompData("1", {"Acme Hydraulics"}, "", "PUMP_FIXED", 1, Nothing, Nothing, Unit.Imperial), "ModelCode", "RatedPressure", "MaxTemperature"))
            ' The criteria come in database units (the dialogs convert them).
            Assert.Equal({"PV-100-A|3046"}, Rows(oData.GetLinkedCompData("1", sBoth, "", "PUMP_FIXED", 1, {"RatedPressure", "200", "300"}, {"="}, Unit.Imperial), "ModelCode", "RatedPressure"))
            ' The part-number text "BF" keeps GX-20 (BF-20). FE-10 (BF-10) also starts with BF but
            ' has no PUMP_FIXED symbol row and is of another type, so it is not listed.
            Assert.Equal({"GX-20"}, Rows(oData.GetLinkedCompDataByPartNumber("1", sBoth, "BF", "PUMP_FIXED", 1, Nothing, Nothing, Unit.Metric), "ModelCode"))
            Assert.Equal({"Acme Hydraulics", "Brook Fluid"}, Rows(oData.GetManufacturersWithComponentData(), "Manufacturer"))
            ' The property names carry the display unit in braces. The Description value comes
            ' from property 4 of the model, and the order is model code, manufacturer,
            ' description, then the type's properties.
            Dim oProps As Properties = oData.GetModelProperties("PV-100-A", Unit.Imperial)
            Assert.Equal({"Model Code=PV-100-A", "Manufacturer=Acme Hydraulics", "Description=Piston pump", "Rated Pressure {psi}=3046", "Max Temperature {degF}=176"}, oProps.Cast(Of PropertySpec).Select(Function(p) p.Name & "=" & p.Value))
        End Using
    End Sub

    <Fact>
    Public Sub ConversionsGoBothWaysAndKeepAValueAlreadyInDatabaseUnits()
        Using oGen As New HyDrawGenData
            ' Category 1 is pressure and category 5 is temperature here. Going back, 3046 psi ÷
            ' 14.5038 ≈ 210.01 and is stored as 210, so the round trip ends where it began.
            Assert.Equal({"3046", "176", "210", "80"}, {oGen.GetConvertedValueFromDBUnit("210", "poundspersquareinch", 1), oGen.GetConvertedValueFromDBUnit("80", "degreefahrenheit", 5),
                                                      oGen.GetConvertedValueToDBUnit("3046", "poundspersquareinch", 1), oGen.GetConvertedValueToDBUnit("176", "degreefahrenheit", 5)})
            ' "bar" is already the database unit for pressure, so the value passes through as 210.
            Assert.Equal("210", oGen.GetConvertedValueToDBUnit("210", "bar", 1))
            ' 41 is the ApplicationID that the fixture gave the "Hydraulic" row.
            Assert.Equal(41, oGen.GetApplicationID("Hydraulic"))
        End Using
    End Sub

    <Fact>
    Public Sub SavingAModelInsertsItOrOverwritesItOnYes()
        Using oData As New ComponentData
            ' A new model code opens no window. It is saved from imperial: 4351 psi ≈ 300 bar and
            ' 212 °F = 100 °C.
            Assert.Empty(CatalogueFixture.Answering(Sub() oData.SaveCompData("PUMP_VAR", Model("PV-200", "4351", "212"), "Pump", "ISO Hydraulic", "Hydraulic", Unit.Imperial)))
            Assert.Equal({"PV-200|300|100"}, Rows(oData.GetLinkedCompData("1", {"Acme Hydraulics"}, "PV-200", "PUMP_VAR", 1, Nothing, Nothing, Unit.Metric), "ModelCode", "RatedPressure", "MaxTemperature"))
            ' Saving the same code again asks whether to overwrite it. "No" leaves the stored 300
            ' bar in place.
            Dim oShown = CatalogueFixture.Answering(Sub() oData.SaveCompData("PUMP_VAR", Model("PV-200", "250", "90"), "Pump", "ISO Hydraulic", "Hydraulic", Unit.Metric), CatalogueFixture.Press("No"))
            Assert.EndsWith("|Model code already exists. Do you want to overwrite it?", Assert.Single(oShown))
            Assert.Equal({"PV-200|300"}, Rows(oData.GetLinkedCompData("1", {"Acme Hydraulics"}, "PV-200", "PUMP_VAR", 1, Nothing, Nothing, Unit.Metric), "ModelCode", "RatedPressure"))
            ' This time "Yes" replaces the row, so the metric 250 is read back.
            CatalogueFixture.Answering(Sub() oData.SaveCompData("PUMP_VAR", Model("PV-200", "250", "90"), "Pump", "ISO Hydraulic", "Hydraulic", Unit.Metric), CatalogueFixture.Press("Yes"))
            Assert.Equal({"PV-200|250"}, Rows(oData.GetLinkedCompData("1", {"Acme Hydraulics"}, "PV-200", "PUMP_VAR", 1, Nothing, Nothing, Unit.Metric), "ModelCode", "RatedPressure"))
        End Using
    End Sub

    <Fact>
    Public Sub SavingAModelOfAnUnknownTypeAsksForAnEquivalentType()
        ' Gives the SelectComponentType dialog a resource manager before any save in this test can
        ' open it.
        SelectComponentType.SetResourceManager(New VestLocalization.ResManager)
        ' Picks "Pump" in the first combo box of the type-choice window and presses its OK button.
        ' Press matches the button's name "butOK" as well as its text.
        Dim PickPump As Action(Of Form) = Sub(f)
                                              Dim oList = CatalogueFixture.Controls(f).OfType(Of ComboBox)().First()
                                              oList.SelectedIndex = oList.FindStringExact("Pump")
                                              CatalogueFixture.Press("butOK")(f)
                                          End Sub
        Using oData As New ComponentData
            Dim oHX1 As ModelData = Model("HX-1", "100", "50")
            oHX1.AddProperty(New PropertySpec With {.InternalName = "Weight", .Name = "Weight", .Value = "12"})
            ' "Hydro Pump" is not a catalogue type, so the save opens three windows in turn: a
            ' question answered Yes, the type choice answered with Pump, and a second question
            ' answered Yes.
            Dim oShown = CatalogueFixture.Answering(Sub() oData.SaveCompData("PUMP_VAR", oHX1, "Hydro Pump", "ISO Hydraulic", "Hydraulic", Unit.Metric), CatalogueFixture.Press("Yes"), PickPump, CatalogueFixture.Press("Yes"))
            Assert.Equal(3, oShown.Count)
            Assert.StartsWith("SelectComponentType|", oShown(1))
            ' The model is stored under the chosen type Pump, with its pressure unchanged at 100
            ' bar.
            Assert.Equal({"HX-1|Pump|100"}, Rows(oData.GetLinkedCompData("1", {"Acme Hydraulics"}, "HX", "PUMP_VAR", 1, Nothing, Nothing, Unit.Metric), "ModelCode", "ComponentType", "RatedPressure"))
            ' No to the question: nothing is saved.
            CatalogueFixture.Answering(Sub() oData.SaveCompData("PUMP_VAR", Model("HX-2", "100", "50"), "Hydro Pump", "ISO Hydraulic", "Hydraulic", Unit.Metric), CatalogueFixture.Press("No"))
            ' After "No" to the first question, the lookup of HX-2 gives 0 because no model row
            ' exists for it.
            Assert.Equal(0, oData.getModelCodeIDbyModelCode("HX-2"))
        End Using
    End Sub

    <Fact>
    Public Sub SavingAnAccessoryOfAnUnknownTypeSavesItUnderTheChosenType()
        ' "Strainer Basket" has no ComponentType row, and the model gets no pressure or
        ' temperature properties.
        Dim oAccessory As New Accessory With {.ComponentType = "Strainer Basket", .Application = "Hydraulic", .ModelData = New ModelData}
        For Each sPair In {({"ModelCode", "SB-1"}), ({"Manufacturer", "Brook Fluid"}), ({"Description", "Strainer basket"})}
            oAccessory.ModelData.AddProperty(New PropertySpec With {.InternalName = sPair(0), .Name = sPair(0), .Value = sPair(1)})
        Next
        Using oData As New ComponentData
            Dim oShown = CatalogueFixture.Answering(Sub() oData.SaveAccessory(oAccessory, "Hydraulic", Unit.Metric), CatalogueFixture.Press("Yes"),
                Sub(f)
                    Dim oList = CatalogueFixture.Controls(f).OfType(Of ComboBox)().First()
                    oList.SelectedIndex = oList.FindStringExact("Filter Element")
                    CatalogueFixture.Press("butOK")(f)
                End Sub)
            ' Two windows appear: a question naming the unknown type in quotes, then the type
            ' choice, where "Filter Element" is picked.
            Assert.Equal(2, oShown.Count)
            Assert.Contains("'Strainer Basket'", oShown(0))
            Assert.StartsWith("SelectComponentType|", oShown(1))
            ' Follows model code → ModelCodeID → ComponentTypeID → type name to confirm that the
            ' accessory was filed under the picked type.
            Assert.Equal("Filter Element", oData.GetCompTypeFromCompTypeID(oData.GetCompTypeIdByModelCodeID(oData.getModelCodeIDbyModelCode("SB-1"))))
        End Using
    End Sub

    <Fact>
    Public Sub SavingAccessoriesAndAPortConvertsToDatabaseUnits()
        Dim oAccessory As New Accessory With {.ComponentType = "Filter Element", .ModelData = Model("FE-20", "1450", "212")}
        Dim oAccessories As New Accessories
        oAccessories.Add(New Accessory With {.ComponentType = "Filter Element", .ModelData = Model("FE-21", "100", "50")})
        Using oData As New ComponentData
            ' Saved from imperial: 1450 psi ÷ 14.5038 ≈ 99.97, stored as 100 bar, and 212 °F as
            ' 100 °C. FE-21 is saved from metric and keeps 100 and 50.
            oData.SaveAccessory(oAccessory, "Hydraulic", Unit.Imperial)
            Assert.True(oData.SaveAccessories(oAccessories, "Hydraulic", Unit.Metric))
            ' Only properties with a unit category above 0 are kept, which leaves the pressure and
            ' temperature values in database units.
            Assert.Equal({"FE-20|100|100", "FE-21|100|50"}, {"FE-20", "FE-21"}.Select(Function(c) c & "|" & String.Join("|", oData.GetModelProperties(c, Unit.Metric).Cast(Of PropertySpec).Where(Function(p) p.UnitCategory > 0).Select(Function(p) p.Value))))
        End Using
        Dim oPort As New ModelData
        oPort.AddProperty(New PropertySpec With {.InternalName = "PortType", .Value = "SAE"})
        oPort.AddProperty(New PropertySpec With {.InternalName = "PortSize", .Value = "SAE-8"})
        oPort.AddProperty(New PropertySpec With {.InternalName = "RatedPressure", .Value = "5076", .Datatype = PropertySpec.EnumDataType.RealNumber, .UnitCategory = 1})
        Using oPorts As New ExternalPortData
            ' The port's 5076 psi is stored as 350 bar and read back in metric as 350.
            Assert.True(oPorts.SavePortDataToLibrary(oPort, Unit.Imperial))
            Assert.Equal({"SAE-8|350"}, Rows(oPorts.GetPortSizeData("SAE", "SAE-8", Unit.Metric), "PortSize", "RatedPressure"))
        End Using
    End Sub

    <Fact>
    Public Sub OtherDataAreasAnswerFromTheirDatabases()
        Using oLines As New ConnectionLineData
            ' One known table and one unknown table, so both results of the existence check are
            ' covered.
            Assert.Equal({True, False}, {oLines.CheckIfTableExists("PipeTube"), oLines.CheckIfTableExists("NoSuchTable")})
        End Using
        Dim oModel As New ModelData
        For Each sPair In {({"ModelCode", "PV-100-A"}), ({"BaseModel", "PV-100"}), ({"Manufacturer", "Acme Hydraulics"})}
            oModel.AddProperty(New PropertySpec With {.InternalName = sPair(0), .Value = sPair(1)})
        Next
        Dim oMaker As New ManufacturerDataInterface(oModel)
        ' The address is built from manufacturer, base model and model code as path segments, with
        ' the symbol name as a query value.
        Assert.Equal("http://localhost/catalogue/Acme Hydraulics/PV-100/PV-100-A?symbol=PUMP_FIXED", oMaker.GetUrl("PUMP_FIXED"))
        ' RemoveUnit strips "bar" and "Nm" but returns "12 kW" unchanged.
        Assert.Equal({"210", "45", "12 kW"}, {oMaker.RemoveUnit("210 bar"), oMaker.RemoveUnit("45 Nm"), oMaker.RemoveUnit("12 kW")})
    End Sub

End Class
