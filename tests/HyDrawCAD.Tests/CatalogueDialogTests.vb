' Drives the catalogue dialogs by running each dialog's entry method inside
' CatalogueFixture.Answering and handing it a callback that receives the shown form, sets its
' controls and presses its buttons by name. After the dialog closes, each test checks three
' things: the record of shown forms, the grid rows it copied out during the callback, and the
' values the entry method wrote back through its arguments. Find and ClickRow are the only
' helpers, so every control is reached by its Name. The xUnit collection "Catalogue" keeps these
' tests from running in parallel with other tests in that collection.
Imports System.Reflection
Imports HyDrawCAD_DataInterface
Imports HyDrawSystem
Imports VestLocalization
Imports Xunit
Imports Unit = HyDrawSystem.Utilities.EnumUnitType

''' <summary>
''' Part 004's catalogue dialogs under Xvfb, each opened the way its caller opens it, over the
''' shared catalogue.
''' </summary>
<Collection("Catalogue")>
Public Class CatalogueDialogTests

    ''' <summary>
    ''' First throws when no control of type T has that Name, so a renamed or retyped control fails
    ''' the test here rather than at an assertion.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(ByVal oForm As Form, ByVal sName As String) As T
        Return CatalogueFixture.Controls(oForm).OfType(Of T)().First(Function(c) c.Name = sName)
    End Function

    ''' <summary>
    ''' Clicks a row of a grid as the user does (its CellMouseClick).
    ''' </summary>
    Private Shared Sub ClickRow(ByVal oGrid As DataGridView, ByVal iRow As Integer)
        ' Setting CurrentCell first moves the selection to the row, as a real click would, before
        ' the dialog's CellMouseClick handlers run and read it.
        oGrid.CurrentCell = oGrid.Rows(iRow).Cells(1)
        ' OnCellMouseClick is protected, so it is invoked through reflection; the arguments give
        ' column 1, row iRow, a point at (1, 1) and a single left-button click.
        GetType(DataGridView).GetMethod("OnCellMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oGrid, {New DataGridViewCellMouseEventArgs(1, iRow, 1, 1, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))})
    End Sub

    <Fact>
    Public Sub ComponentSelectSearchesTheLibraryByFamilyAndReturnsTheChosenModel()
        FComponentSelect.SetResourceManager(New ResManager)
        Dim oComponent As New Component With {.Application = "Hydraulic"}
        ' Each pair is an internal property name and its value, which the dialog reads from the
        ' component's InternalProperties.
        For Each sPair In {({"ComponentType", "Pump"}), ({"SymbolName", "PUMP_FIXED"}), ({"LibraryName", "ISO Hydraulic"})}
            oComponent.InternalProperties.AddProperty(New PropertySpec With {.InternalName = sPair(0), .Value = sPair(1)})
        Next
        Dim oFound As String() = Nothing
        Dim oModel As ModelData = Nothing
        Dim bAcc, bAdd, bOnline As Boolean
        Dim oSheet As LinkedDocument = Nothing
        ' The ByRef flags and sheet are captured locals, so the values the method leaves in them
        ' can be checked after Answering returns.
        Dim oShown = CatalogueFixture.Answering(Sub() oModel = New FComponentSelect().SelectComponent(oComponent, Unit.Imperial, bAcc, bAdd, bOnline, oSheet, "", "", False, False),
            Sub(f)
                Find(Of TextBox)(f, "TxtModelFamily").Text = "PV-100"
                CatalogueFixture.Press("ButtSearch")(f)
                Dim oGrid = Find(Of DataGridView)(f, "DGVModelProperties")
                ' The rows are copied while the form is open, as "ModelCode|RatedPressure" strings
                ' in grid order.
                oFound = oGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) Convert.ToString(r.Cells("ModelCode").Value) & "|" & Convert.ToString(r.Cells("RatedPressure").Value)).ToArray()
                ' Row 1 is the second result, "PV-100-B|5076", so the returned model must hold
                ' PV-100-B and 5076.
                ClickRow(oGrid, 1)
                CatalogueFixture.Press("ButtOK")(f)
            End Sub)
        Assert.StartsWith("FComponentSelect|", Assert.Single(oShown))
        Assert.Equal({"PV-100-A|3046", "PV-100-B|5076"}, oFound)
        Assert.Equal({"PV-100-B", "5076", "False"}, {oModel.Item("ModelCode").Value, oModel.Item("RatedPressure").Value, bOnline.ToString()})
    End Sub

    <Fact>
    Public Sub PumpMotorAdaptorSearchesTheLibraryByMountFrameAndLengthAndFillsTheModel()
        PumpMotorAdaptor.SetResourceManager(New ResManager)
        Dim oModel As New ModelData
        For Each sName In {"ModelCode", "Manufacturer", "Length"}
            oModel.AddProperty(New PropertySpec With {.InternalName = sName, .Value = ""})
        Next
        Dim oFound As String() = Nothing
        ' bOnline starts True, so the closing check that it reads False shows the method wrote it.
        Dim bOnline As Boolean = True
        Dim oSheet As LinkedDocument = Nothing
        Dim oShown = CatalogueFixture.Answering(Sub() Call New PumpMotorAdaptor().getpumpmotordata("Pump Motor Adaptor", "", oModel, HyDrawCAD2022_Utility.Settings.EnumUnitType.Metric, "Hydraulic", "SAE-B", "90", 60, 90, False, bOnline, oSheet),
            Sub(f)
                ' Choosing local component data makes the search read the local catalogue.
                Find(Of RadioButton)(f, "rbLocalComponentData").Checked = True
                CatalogueFixture.Press("ButtSearch")(f)
                Dim oGrid = Find(Of DataGridView)(f, "DGVSearchResults")
                ' Exactly one row, PMA-90 with length 150, is expected; clicking row 0 then fills
                ' the three blank properties of oModel.
                oFound = oGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) Convert.ToString(r.Cells("ModelCode").Value) & "|" & Convert.ToString(r.Cells("Length").Value)).ToArray()
                ClickRow(oGrid, 0)
                CatalogueFixture.Press("OK_Button")(f)
            End Sub)
        Assert.StartsWith("PumpMotorAdaptor|", Assert.Single(oShown))
        Assert.Equal({"PMA-90|150"}, oFound)
        Assert.Equal({"PMA-90", "Acme Hydraulics", "150", "False"}, {oModel.Item("ModelCode").Value, oModel.Item("Manufacturer").Value, oModel.Item("Length").Value, bOnline.ToString()})
    End Sub

    <Fact>
    Public Sub AccessoriesDialogAddsFoundAccessoriesAndRemovesUntickedLinkedOnes()
        FAccessory.SetResourceManager(New ResManager)
        Dim oHeld As New Accessories
        Dim oNew As Accessories = Nothing
        Dim bOK As Boolean
        Dim oFound As String() = Nothing
        Dim oShown = CatalogueFixture.Answering(Sub() bOK = New FAccessory().SelectComponent(oHeld, "", "Hydraulic", Unit.Metric, oNew),
            Sub(f)
                ' Unticking this box before picking the type is the order the dialog expects for
                ' an accessory-only search.
                Find(Of CheckBox)(f, "ChkCompAsAcc").Checked = False
                Dim oTypes = Find(Of ComboBox)(f, "ComboCompType")
                oTypes.SelectedIndex = oTypes.FindStringExact("Filter Element")
                CatalogueFixture.Press("ButtSearch")(f)
                Dim oGrid = Find(Of DataGridView)(f, "DGVAll")
                oFound = oGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) Convert.ToString(r.Cells("ModelCode").Value)).ToArray()
                ' The row index is taken from oFound, which is in grid order, so the row holding
                ' FE-10 is selected wherever it lands.
                oGrid.Rows(Array.IndexOf(oFound, "FE-10")).Selected = True
                CatalogueFixture.Press("ButAdd")(f)
                ' Pressing Add twice adds FE-10 twice; the held accessories are named AccessoryID0
                ' and AccessoryID1 in the order they were added.
                CatalogueFixture.Press("ButAdd")(f)
                CatalogueFixture.Press("ButSave")(f)
            End Sub)
        Assert.StartsWith("FAccessory|", Assert.Single(oShown))
        Assert.Contains("FE-10", oFound)
        Assert.True(bOK)
        Assert.Equal({"AccessoryID0|FE-10|Filter Element|FE|2", "AccessoryID1|FE-10|Filter Element|FE|2"}, oHeld.Cast(Of Accessory).Select(Function(a) String.Join("|", a.NameID, a.ModelData.Item("ModelCode").Value, a.ComponentType, a.ComponentCode, a.Quantity.Value)))
        Assert.Equal(2, oNew.Count)

        ' The pump's linked accessory starts ticked, as both units are held; unticked, OK removes them.
        Dim oDialog As New FAccessory
        ' The same oHeld is passed again with the pump model PV-100-A, so the linked grid shows
        ' FE-10, which is already held.
        CatalogueFixture.Answering(Sub() bOK = oDialog.SelectComponent(oHeld, "PV-100-A", "Hydraulic", Unit.Metric, oNew),
            Sub(f)
                Dim oLinked = Find(Of DataGridView)(f, "DGVLinked")
                Assert.Equal({True, False}, {CBool(oLinked.Rows(0).Cells("Included").Value), Find(Of RadioButton)(f, "RBtnAll").Checked})
                oLinked.Rows(0).Cells("Included").Value = False
                CatalogueFixture.Press("ButSave")(f)
            End Sub)
        Assert.True(bOK)
        ' Unticking the single linked row and saving removes both held FE-10 units, and the dialog
        ' reports FE-10 among its deleted accessories.
        Assert.Equal(0, oHeld.Count)
        Assert.True(oDialog.GetDeletedAccessories().Contains("FE-10"))
    End Sub

    <Fact>
    Public Sub LinkedAccessoriesAreConfirmedAndANewOneIsAddedByType()
        Dim oAccessories As New Accessories
        Dim sResult As String = Nothing
        ' The last argument True, together with ticking row 0 of LVComp, is expected to yield "OK"
        ' and two FE-10 accessories.
        Dim oShown = CatalogueFixture.Answering(Sub() sResult = New FLinkedAccessories().SelectLinkedAccessories(oAccessories, "PV-100-A", "Hydraulic", Unit.Metric, True),
            Sub(f)
                Find(Of DataGridView)(f, "LVComp").Rows(0).Cells("Included").Value = True
                CatalogueFixture.Press("ButSave")(f)
            End Sub)
        Assert.StartsWith("FLinkedAccessories|", Assert.Single(oShown))
        Assert.Equal("OK", sResult)
        Assert.Equal({"AccessoryID0|FE-10", "AccessoryID1|FE-10"}, oAccessories.Cast(Of Accessory).Select(Function(a) a.NameID & "|" & a.ModelData.Item("ModelCode").Value))

        SelectNewAccessory.SetResourceManager(New ResManager)
        Dim oSelect As New SelectNewAccessory
        CatalogueFixture.Answering(Sub() oSelect.SelectAccessory(oAccessories, "Hydraulic"),
            Sub(f)
                Dim oList = Find(Of ListBox)(f, "LSAccCompType")
                oList.SelectedIndex = oList.FindStringExact("Filter Element")
                CatalogueFixture.Press("ButOk")(f)
            End Sub)
        ' The new accessory is numbered after the two already held, as AccessoryID2, which brings
        ' the count to 3.
        Dim oAdded As Accessory = oSelect.GetAddedAccessory()
        Assert.Equal({"AccessoryID2", "Filter Element", "FE", "3"}, {oAdded.NameID, oAdded.ComponentType, oAdded.ComponentCode, oAccessories.Count.ToString()})
        ' Its model data holds exactly these three properties, in this order.
        Assert.Equal({"ModelCode", "Manufacturer", "Description"}, oAdded.ModelData.Cast(Of PropertySpec).Select(Function(p) p.InternalName))
    End Sub

    <Fact>
    Public Sub SmallDialogsReturnTheChoice()
        Dim oTypes As New DataTable
        oTypes.Columns.Add("ID") : oTypes.Columns.Add("Type")
        oTypes.Rows.Add(1, "Pump") : oTypes.Rows.Add(2, "Motor")
        ' The table's rows are the choices; index 1 selects "Motor", which BtnMap returns with
        ' DialogResult OK.
        Dim oMap As New MapComponentType("Hydro Pump", oTypes)
        Dim eMapped As DialogResult
        CatalogueFixture.Answering(Sub() eMapped = oMap.ShowDialog(), Sub(f)
                                                                         Find(Of ComboBox)(f, "CombCompType").SelectedIndex = 1
                                                                         CatalogueFixture.Press("BtnMap")(f)
                                                                     End Sub)
        Assert.Equal({"OK", "Motor"}, {eMapped.ToString(), oMap.CombCompType.Text})

        SelectProperty.SetResourceManager(New ResManager)
        Dim iPicked As Integer
        ' SelectPropert returns the index of the chosen list entry: 1 for "Height".
        CatalogueFixture.Answering(Sub() iPicked = New SelectProperty().SelectPropert({"Width", "Height"}), Sub(f)
                                                                                                   Find(Of ListBox)(f, "ListBox1").SelectedIndex = 1
                                                                                                   CatalogueFixture.Press("OK_Button")(f)
                                                                                               End Sub)
        Assert.Equal(1, iPicked)

        ' This box is checked without any dialog; only the item ticked at index 1 appears in
        ' CheckedItems.
        Using oBox As New VESTCheckComboBox.CheckedComboBox
            oBox.Items.AddRange({"Acme Hydraulics", "Brook Fluid"})
            oBox.SetItemChecked(1, True)
            Assert.Equal({"Brook Fluid"}, oBox.CheckedItems.Cast(Of Object).Select(Function(o) o.ToString()))
        End Using
    End Sub

End Class
