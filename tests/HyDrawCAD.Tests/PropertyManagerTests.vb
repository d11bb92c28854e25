Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD_PropertyManager
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_InsertSymbol
Imports Xunit
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' Part 003's jobs on its sample drawing (valve 34 with accessory 1.1, port 40, pressure line 44,
''' envelope 47, parts list 51), the palette opened by its command as the start program runs it and
''' the objects manager (part 006) keeping the drawing's model; the library rows of its sample in
''' the tests' data database.
''' </summary>
<Collection("Catalogue")>
Public Class PropertyManagerTests
    Implements IDisposable

    Private ReadOnly oManager As New HyDrawObjectsManager
    Private ReadOnly oDoc As Document

    Public Sub New()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".dwg")
        Dim sSample As String = Path.Combine(Path.GetDirectoryName(GetType(PropertyManagerTests).Assembly.Location), "..", "..", "003_HyDrawCADPropertyManager", "sample")
        File.Copy(Path.Combine(sSample, "palette.dwg"), sFile)
        oManager.Initialize()
        oDoc = Acad.DocumentManager.Open(sFile, False)
        Using oConn As New Odbc.OdbcConnection("Driver=SQLite3;Database=" & Path.Combine(New HyDrawCAD2022_Utility.CUtility().DataPath, "HyDrawData.db") & ";")
            oConn.Open()
            For Each sRow As String In File.ReadAllText(Path.Combine(sSample, "library.sql")).Split(";"c).Where(Function(s) s.Contains("INSERT"))
                Using oCommand As New Odbc.OdbcCommand(sRow.Substring(sRow.IndexOf("INSERT")), oConn)
                    oCommand.ExecuteNonQuery()
                End Using
            Next
        End Using
        HyDrawPropertyManager.LoadPropertyManager()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Tabs().SelectedIndex = 0
        oManager.Terminate()
    End Sub

    ''' <summary>
    ''' Clears the selection (Esc: with PICKADD a shown object stays otherwise), then picks the
    ''' objects (the pick-first selection), letting the editor go idle after each, as the start
    ''' program does after each command; the palette reloads at most twice a second.
    ''' </summary>
    Private Sub Pick(ParamArray aHandles As Long())
        For Each aIds As ObjectId() In {New ObjectId() {}, aHandles.Select(Function(h) Id(h)).ToArray()}
            Thread.Sleep(600)
            oDoc.Editor.SetImpliedSelection(aIds)
            GetType(Autodesk.AutoCAD.EditorInput.Editor).GetMethod("RaiseQuiescent", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oDoc.Editor, Nothing)
        Next
    End Sub

    Private Function Id(ByVal lHandle As Long) As ObjectId
        Return oDoc.Database.GetObjectId(False, New Handle(lHandle), 0)
    End Function

    Private Shared Function Grid(ByVal iTab As Integer) As HyDrawSystem.HyDrawPropertyGrid
        Return Tabs().TabPages(iTab).Controls.OfType(Of HyDrawSystem.HyDrawPropertyGrid)().First()
    End Function

    Private Shared Function Tabs() As TabControl
        Dim oPalette As PropertyManager = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().SelectMany(Function(f) AllControls(f)).OfType(Of PropertyManager)().First()
        Return AllControls(oPalette).OfType(Of TabControl)().First()
    End Function

    Private Shared Function AllControls(ByVal oParent As Control) As IEnumerable(Of Control)
        Return oParent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>
    ''' The row of that name in the selected item's grids.
    ''' </summary>
    Private Shared Function Row(ByVal sRow As String) As PropertyDescriptor
        Return AllControls(Grid(0)).OfType(Of PropertyGrid)().Select(Function(g) TypeDescriptor.GetProperties(g.SelectedObject)(sRow)).First(Function(d) d IsNot Nothing)
    End Function

    ''' <summary>
    ''' An edit of a row of the item grid, as typing a value in it makes it.
    ''' </summary>
    Private Shared Sub Edit(ByVal sRow As String, ByVal sValue As String)
        Row(sRow).SetValue(Nothing, sValue)
    End Sub

    Private Function Label(ByVal lHandle As Long, ByVal sTag As String) As String
        Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oSymbol As BlockReference = oTrans.GetObject(Id(lHandle), OpenMode.ForRead)
            Return oSymbol.AttributeCollection.Cast(Of ObjectId)().Select(Function(a) CType(oTrans.GetObject(a, OpenMode.ForRead), AttributeReference)).First(Function(a) a.Tag = sTag).TextString
        End Using
    End Function

    <Fact>
    Public Sub PaletteFollowsTheSelection()
        Assert.True(HyDrawPropertyManager.PropManagerPaletteSet.Visible)
        Assert.True(CBool(oDoc.UserData("PropManagerVisible")))
        Pick(34)
        Assert.Equal("34", CType(Grid(0).SelectedObject, HyDrawSystem.Component).NameID)
        Pick(34, 40)
        Assert.Equal(2, Grid(0).SelectedObjects.Length)
        Pick()
        Assert.Null(Grid(0).SelectedObject)
        Assert.IsType(Of HyDrawSystem.HyDSystem)(Grid(1).SelectedObject)
    End Sub

    ''' <summary>
    ''' An item ID typed in the grid goes to the symbol's data and its ITEM# label; read again, the
    ''' symbol has it.
    ''' </summary>
    <Fact>
    Public Sub EditedItemIDIsWrittenToTheDrawing()
        Pick(34)
        Edit("General.ItemID", "5")
        Assert.Equal("5", Label(34, "ITEM#"))
        Dim oRead As New HyDrawSystem.Component
        Call New SymbolProperty(oDoc).ReadData(Id(34), oRead)
        Assert.Equal("5", oRead.Symbol.ItemID.Value)
    End Sub

    ''' <summary>
    ''' With accessory IDs following the component's, the valve's accessory is renumbered when its
    ''' item ID 3 becomes 7: 3.1 becomes 7.1, and 2.3, which holds the 3 but does not start with
    ''' it, keeps all of its own ID.
    ''' </summary>
    <Theory>
    <InlineData("3.1", "7.1")>
    <InlineData("2.3", "7-2.3")>
    Public Sub EditedItemIDRenumbersTheAccessories(ByVal sAccessory As String, ByVal sRenumbered As String)
        Pick(34)
        Edit("General.ItemID", "3")
        Dim oRow As PropertyDescriptor = Row("Accessories.AccessoryID0")
        oRow.Converter.GetProperties(oRow.GetValue(Nothing))("ItemID").SetValue(Nothing, sAccessory)
        Dim oSettings As HyDrawCAD2022_Utility.Settings = HyDrawCAD2022_Utility.CUtility.ReadData(oDoc)
        oSettings.DisplayAccessoryItemIDAsPerComponent = True
        HyDrawCAD2022_Utility.CUtility.SaveData(oSettings, oDoc)
        Edit("General.ItemID", "7")
        Dim oRead As New HyDrawSystem.Component
        Call New SymbolProperty(oDoc).ReadData(Id(34), oRead)
        Assert.Equal(sRenumbered, oRead.Accessories.Item(0).ItemID.Value)
    End Sub

    ''' <summary>
    ''' Display texts: shown, the text of the property appears beside the symbol; an accessory's
    ''' item ID edited goes to its label.
    ''' </summary>
    <Fact>
    Public Sub DisplayAndAccessoryEditsReachTheLabels()
        Pick(34)
        Edit("Display.Pressure", "True")
        Dim oSymbols As New SymbolProperty(oDoc)
        Assert.True(oSymbols.DisplayTextExist(Id(34), "Pressure"))
        Dim oRow As PropertyDescriptor = Row("Accessories.AccessoryID0")
        oRow.Converter.GetProperties(oRow.GetValue(Nothing))("ItemID").SetValue(Nothing, "1.7")
        Assert.Equal("1.7", Label(34, "ACCESSORYID1"))
    End Sub

    ''' <summary>
    ''' Taken out of the parts list (no accessory question: the drawing's answer is kept), the
    ''' valve's rows are marked.
    ''' </summary>
    <Fact>
    Public Sub ExcludedFromThePartsListMarksItsRows()
        HyDrawCAD2022_Utility.CUtility.SaveData(New HyDrawCAD2022_Utility.Settings With {.ShowExcludeAccDialog = False}, oDoc)
        Pick(34)
        Dim oInclude As ToolStripButton = AllControls(Grid(0)).OfType(Of ToolStrip)().SelectMany(Function(s) s.Items.OfType(Of ToolStripButton)()).First(Function(b) b.Text = "Parts list")
        Assert.True(oInclude.Checked)
        oInclude.PerformClick()
        Assert.False(New SymbolProperty(oDoc).IsIncludedinPartList(CType(Id(34).GetObject(OpenMode.ForRead), Entity)))
        Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oTable As Table = oTrans.GetObject(Id(51), OpenMode.ForRead)
            Assert.Equal({"True", "True"}, {1, 2}.Select(Function(r) CStr(oTable.Rows(r).GetCustomData("IsErased"))).ToArray())
            Assert.Throws(Of Autodesk.AutoCAD.Runtime.Exception)(Function() oTable.Rows(3).GetCustomData("IsErased"))
        End Using
    End Sub

    ''' <summary>
    ''' The clicked button, shown on the palette, above the upper grid of a tab (or the one beside Delete).
    ''' </summary>
    Private Shared Sub Click(ByVal sButton As String, Optional ByVal iTab As Integer = 0, Optional ByVal bLower As Boolean = False)
        Strip(iTab, bLower).Items.OfType(Of ToolStripButton)().First(Function(b) b.Text = sButton AndAlso b.Visible).PerformClick()
    End Sub

    Private Shared Function Strip(ByVal iTab As Integer, ByVal bLower As Boolean) As ToolStrip
        Return AllControls(Grid(iTab)).OfType(Of ToolStrip)().First(Function(s) s.Items.Cast(Of ToolStripItem)().Any(Function(b) b.Text = If(bLower, "Delete", "Note")))
    End Function

    ''' <summary>
    ''' SearchFromLibrary on the picked valve: the model chosen in the library (RV-200, without its
    ''' accessories) goes onto the symbol, its values and the value it did not have (Flow).
    ''' </summary>
    <Fact>
    Public Sub SearchFromLibraryBringsTheChosenModelOntoTheSymbol()
        Pick(34)
        Dim oShown = CatalogueFixture.Answering(Sub() Call New PropertyManager().FetchModel(),
            Sub(f)
                CatalogueFixture.Press("ButtSearch")(f)
                Dim oGrid As DataGridView = CatalogueFixture.Controls(f).OfType(Of DataGridView)().First(Function(c) c.Name = "DGVModelProperties")
                Dim oRow As DataGridViewRow = oGrid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("ModelCode").Value) = "RV-200")
                oGrid.CurrentCell = oRow.Cells(1)
                GetType(DataGridView).GetMethod("OnCellMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oGrid, {New DataGridViewCellMouseEventArgs(1, oRow.Index, 1, 1, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))})
                CatalogueFixture.Controls(f).OfType(Of CheckBox)().First(Function(c) c.Name = "ChkIncludeAcces").Checked = False
                CatalogueFixture.Press("ButtOK")(f)
            End Sub)
        Assert.StartsWith("FComponentSelect|", Assert.Single(oShown))
        Dim oRead As New HyDrawSystem.Component
        Call New SymbolProperty(oDoc).ReadData(Id(34), oRead)
        Assert.Equal({"RV-200", "Relief valve HP", "80"}, {"ModelCode", "Description", "Flow"}.Select(Function(n) oRead.ModelData.Item(n)?.Value).ToArray())
    End Sub

    ''' <summary>
    ''' Line size of the pressure line (metric; 30 l/min): the library's pipes whose velocity is within
    ''' a quarter of the one typed (21.3 x 2.77, 2.56 m/s for 2.5), or all of them (by rated pressure)
    ''' when none is.
    ''' </summary>
    <Fact>
    Public Sub LineSizeKeepsThePipesOfTheVelocity()
        Pick(44)
        Dim oFound As New List(Of String)
        CatalogueFixture.Answering(Sub() Click("Line size"),
            Sub(f)
                Dim oBox = Function(s As String) CatalogueFixture.Controls(f).OfType(Of TextBox)().First(Function(c) c.Name = s)
                Dim oGrid As DataGridView = CatalogueFixture.Controls(f).OfType(Of DataGridView)().First(Function(c) c.Name = "DGVSearchResults")
                oBox("TxtPressure").Text = ""
                oBox("TxtFlow").Text = "30"
                For Each sVelocity As String In {"2.5", "20"}
                    oBox("TxtVelocity").Text = sVelocity
                    oFound.Add(String.Join(" ", oGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CType(r.DataBoundItem, DataRowView)("OD"))))
                Next
                f.Close()
            End Sub)
        Assert.Equal({"21.3", "33.4 21.3 13.7"}, oFound)
    End Sub

    ''' <summary>
    ''' Line size's OK on the pressure line with the 33.4 pipe picked: the line holds it.
    ''' </summary>
    <Fact>
    Public Sub LineSizeOKWritesThePipeToTheLine()
        Pick(44)
        CatalogueFixture.Answering(Sub() Click("Line size"),
            Sub(f)
                CatalogueFixture.Controls(f).OfType(Of TextBox)().First(Function(c) c.Name = "TxtVelocity").Text = "20"
                Dim oGrid As DataGridView = CatalogueFixture.Controls(f).OfType(Of DataGridView)().First(Function(c) c.Name = "DGVSearchResults")
                oGrid.CurrentCell = oGrid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(CType(r.DataBoundItem, DataRowView)("OD")) = "33.4").Cells.Cast(Of DataGridViewCell)().First(Function(c) c.Visible)
                CatalogueFixture.Press("OK")(f)
            End Sub)
        Dim oRead As New HyDrawSystem.Connection
        Call New SymbolProperty(oDoc).ReadData(Id(44), oRead)
        Assert.Equal("33.4", oRead.ModelData.Item("OD")?.Value)
    End Sub

    ''' <summary>
    ''' Port data of the valve where no data database is yet (a new data folder): the dialog
    ''' shows the units of the database made on its first open.
    ''' </summary>
    <Fact>
    Public Sub PortDataOnANewMachineShowsTheUnits()
        Pick(34)
        Dim sUnits As String = Nothing
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(CatalogueFixture.Folder, "new"))
        Try
            CatalogueFixture.Answering(Sub() Click("Port data"),
                Sub(f)
                    sUnits = String.Join(" ", {"LblFlowUnit", "LblPressureUnit"}.Select(Function(n) CatalogueFixture.Controls(f).First(Function(c) c.Name = n).Text))
                    f.Close()
                End Sub)
        Finally
            CatalogueFixture.UseTestFolders()
        End Try
        Assert.Equal("lpm bar", sUnits)
    End Sub

    ''' <summary>
    ''' The row of that name in the lower (or upper) grid of a tab, picked as a click on it does.
    ''' </summary>
    Private Shared Sub PickLink(ByVal sRow As String, Optional ByVal iTab As Integer = 0, Optional ByVal bLower As Boolean = True)
        Dim oGrid As PropertyGrid = Strip(iTab, bLower).Parent.Controls.OfType(Of PropertyGrid)().First()
        Dim oRows As IEnumerable(Of GridItem) = GetType(HyDrawSystem.HyDrawPropertyGrid).GetMethod("AllRows", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {oGrid})
        oRows.First(Function(r) r.PropertyDescriptor?.Name = sRow).Select()
    End Sub

    Private Shared Function Library(ByVal sQuery As String) As Object
        Using oConn As New Odbc.OdbcConnection("Driver=SQLite3;Database=" & Path.Combine(New HyDrawCAD2022_Utility.CUtility().DataPath, "HyDrawData.db") & ";")
            oConn.Open()
            Return New Odbc.OdbcCommand(sQuery, oConn).ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Save (model to the library) of the valve with a model code of its own: the library has the
    ''' model and its values.
    ''' </summary>
    <Fact>
    Public Sub SavedModelGoesToTheLibrary()
        Pick(34)
        Edit("ModelData.ModelCode", "RV-300")
        Assert.Single(CatalogueFixture.Answering(Sub() Click("Save"), CatalogueFixture.Press("OK")))
        Assert.Equal("Relief valve", Library("SELECT v.Value FROM ModelCode m JOIN ModelPropertyValue v ON v.ModelCodeID = m.ModelCodeID WHERE m.ModelCode = 'RV-300' AND v.PropertyID = 4"))
    End Sub

    ''' <summary>
    ''' New accessory (a filter element) on the valve: the symbol's data has it, numbered after the
    ''' last item ID used in the drawing (1.1).
    ''' </summary>
    <Fact>
    Public Sub NewAccessoryIsSavedOnTheSymbol()
        Pick(34)
        CatalogueFixture.Answering(Sub() Click("New", 0, True),
            Sub(f)
                CatalogueFixture.Controls(f).OfType(Of ListBox)().First().SelectedItem = "Filter Element"
                CatalogueFixture.Press("ButOk")(f)
            End Sub)
        Dim oRead As New HyDrawSystem.Component
        Call New SymbolProperty(oDoc).ReadData(Id(34), oRead)
        Assert.Equal({"AccessoryID1", "Filter Element", "Hydraulic", "1.2"}, {oRead.Accessories(1).NameID, oRead.Accessories(1).ComponentType, oRead.Accessories(1).Application, oRead.Accessories(1).ItemID.Value})
    End Sub

    ''' <summary>
    ''' EditAccessories on the valve, its accessory's description edited and OK pressed: the
    ''' symbol's accessory has it.
    ''' </summary>
    <Fact>
    Public Sub EditedAccessoryIsSavedOnOK()
        Pick(34)
        CatalogueFixture.Answering(Sub() Call New PropertyManager().EditAccessories(),
            Sub(f)
                Dim oGrid As PropertyGrid = CatalogueFixture.Controls(f).OfType(Of HyDrawSystem.Editproperties)().First(Function(c) c.Name = "EditModelproperties").propgrid
                Dim oRows As IEnumerable(Of GridItem) = GetType(HyDrawSystem.HyDrawPropertyGrid).GetMethod("AllRows", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {oGrid})
                Dim oRow As GridItem = oRows.First(Function(r) r.PropertyDescriptor?.Name = "Properties.Description")
                oRow.GetType().GetMethod("SetValue").Invoke(oRow, {"20 micron element", Nothing})
                CatalogueFixture.Press("BtnOk")(f)
            End Sub)
        Dim oRead As New HyDrawSystem.Component
        Call New SymbolProperty(oDoc).ReadData(Id(34), oRead)
        Assert.Equal("20 micron element", oRead.Accessories(0).ModelData.Item("Description").Value)
    End Sub

    ''' <summary>
    ''' Save of the valve's accessory (given a model code of its own) picked in the lower grid: the
    ''' library has its model.
    ''' </summary>
    <Fact>
    Public Sub SavedAccessoryGoesToTheLibrary()
        Pick(34)
        Dim oRow As PropertyDescriptor = Row("Accessories.AccessoryID0")
        oRow.Converter.GetProperties(oRow.GetValue(Nothing))("ModelData.ModelCode").SetValue(Nothing, "FE-20")
        PickLink("Accessories.AccessoryID0")
        Assert.Single(CatalogueFixture.Answering(Sub() Click("Save", 0, True), CatalogueFixture.Press("OK")))
        Assert.Equal("10 micron element", Library("SELECT v.Value FROM ModelCode m JOIN ModelPropertyValue v ON v.ModelCodeID = m.ModelCodeID WHERE m.ModelCode = 'FE-20' AND v.PropertyID = 4"))
    End Sub

    ''' <summary>
    ''' Delete of a linked document and then of a linked CAD file, each picked in the lower grid:
    ''' the symbol's linked data keeps neither.
    ''' </summary>
    <Fact>
    Public Sub DeletedLinksLeaveTheSymbol()
        Pick(34)
        Dim oSymbols As New SymbolProperty(oDoc)
        Dim oValve As HyDrawSystem.Component = Grid(0).SelectedObject
        Dim oLinked As HyDrawSystem.LinkedData = oValve.LinkedData
        oLinked.LinkedDocuments.Add(New HyDrawSystem.LinkedDocument With {.FileName = "RV-200.pdf"})
        oLinked.LinkedGeometries.Add(New HyDrawSystem.LinkedDocument With {.FileName = "valve.ipt"})
        oSymbols.SavelinkedData(CType(Id(34).GetObject(OpenMode.ForRead), Entity), oLinked)
        Grid(0).SelectedObject = oValve
        For Each sRow As String In {"Documents.0", "CAD Files.0"}
            PickLink(sRow)
            Assert.Single(CatalogueFixture.Answering(Sub() Click("Delete", 0, True), CatalogueFixture.Press("Yes")))
        Next
        oLinked = oSymbols.ReadLinkedData(CType(Id(34).GetObject(OpenMode.ForRead), Entity))
        Assert.Equal({0, 0}, {oLinked.LinkedDocuments.Count, oLinked.LinkedGeometries.Count})
    End Sub

    ''' <summary>
    ''' SelectCADFiles on the picked valve, a CAD file of the library chosen: the symbol's data
    ''' links it.
    ''' </summary>
    <Fact>
    Public Sub SelectCADFilesLinksTheFile()
        Library("INSERT OR IGNORE INTO GeometryCategory (CategoryID, CategoryName) VALUES (1, '3D model')")
        Library("INSERT OR IGNORE INTO Geometry (GeometryID, FileName, CategoryID, FolderID) VALUES (1, 'valve.ipt', 1, 1)")
        Pick(34)
        CatalogueFixture.Answering(Sub() Call New PropertyManager().FetchCADFile(),
            Sub(f)
                CatalogueFixture.Controls(f).OfType(Of DataGridView)().First().Rows(0).Selected = True
                CatalogueFixture.Press("butOK")(f)
            End Sub)
        Dim oLinked As HyDrawSystem.LinkedData = New SymbolProperty(oDoc).ReadLinkedData(CType(Id(34).GetObject(OpenMode.ForRead), Entity))
        Assert.Equal({"valve.ipt"}, oLinked.LinkedGeometries.Cast(Of HyDrawSystem.LinkedDocument)().Select(Function(d) d.FileName).ToArray())
    End Sub

    ''' <summary>
    ''' The System tab's accessory buttons: New (a filter element) stores it in the drawing, Save
    ''' (given a model code of its own) puts it in the library, Delete takes it out of the drawing.
    ''' </summary>
    <Fact>
    Public Sub SystemAccessoriesNewSaveDelete()
        Tabs().SelectedIndex = 1
        CatalogueFixture.Answering(Sub() Click("New", 1, True),
            Sub(f)
                CatalogueFixture.Controls(f).OfType(Of ListBox)().First().SelectedItem = "Filter Element"
                CatalogueFixture.Press("ButOk")(f)
            End Sub)
        Dim oSystem As New HyDrawSystem.HyDSystem
        Call New SymbolProperty(oDoc).ReadSystemAccessory(oSystem)
        Assert.Equal("Filter Element", Assert.Single(oSystem.Accessories.Cast(Of HyDrawSystem.Accessory)()).ComponentType)
        Dim oAccessory As HyDrawSystem.Accessory = CType(Grid(1).SelectedObject, HyDrawSystem.HyDSystem).Accessories(0)
        oAccessory.ModelData.Item("ModelCode").Value = "FE-30"
        oAccessory.ModelData.Item("Description").Value = "Spare element"
        PickLink("Accessories.AccessoryID0", 1)
        Assert.Single(CatalogueFixture.Answering(Sub() Click("Save", 1, True), CatalogueFixture.Press("OK")))
        Assert.Equal("Spare element", Library("SELECT v.Value FROM ModelCode m JOIN ModelPropertyValue v ON v.ModelCodeID = m.ModelCodeID WHERE m.ModelCode = 'FE-30' AND v.PropertyID = 4"))
        PickLink("Accessories.AccessoryID0", 1)
        Assert.Single(CatalogueFixture.Answering(Sub() Click("Delete", 1, True), CatalogueFixture.Press("Yes")))
        oSystem = New HyDrawSystem.HyDSystem
        Call New SymbolProperty(oDoc).ReadSystemAccessory(oSystem)
        Assert.Equal(0, oSystem.Accessories.Count)
    End Sub

    ''' <summary>
    ''' The System tab refreshed twice with a system accessory in the drawing: the system lists it once.
    ''' </summary>
    <Fact>
    Public Sub SystemTabRefreshListsEachAccessoryOnce()
        Tabs().SelectedIndex = 1
        Dim oAccessories As New HyDrawSystem.Accessories
        oAccessories.Add(New HyDrawSystem.Accessory With {.ComponentType = "Filter Element"})
        Call New SymbolProperty(oDoc).SaveSystemAccessory(oAccessories)
        HyDrawPropertyManager.RefreshHyDrawSystemTab()
        HyDrawPropertyManager.RefreshHyDrawSystemTab()
        Assert.Equal(1, CType(Grid(1).SelectedObject, HyDrawSystem.HyDSystem).Accessories.Count)
    End Sub

    ''' <summary>
    ''' The System tab's Fetch: the filter element picked in the library becomes a system accessory
    ''' of the drawing.
    ''' </summary>
    <Fact>
    Public Sub SystemAccessoryFetchedFromTheLibrary()
        Tabs().SelectedIndex = 1
        CatalogueFixture.Answering(Sub() Click("Fetch", 1, True),
            Sub(f)
                Dim oType As ComboBox = CatalogueFixture.Controls(f).OfType(Of ComboBox)().First(Function(c) c.Name = "ComboCompType")
                oType.SelectedIndex = oType.FindStringExact("Filter Element")
                CatalogueFixture.Press("ButtSearch")(f)
                CatalogueFixture.Controls(f).OfType(Of DataGridView)().First(Function(c) c.Name = "DGVAll").Rows(0).Selected = True
                CatalogueFixture.Press("ButAdd")(f)
                CatalogueFixture.Press("ButSave")(f)
            End Sub)
        Dim oSystem As New HyDrawSystem.HyDSystem
        Call New SymbolProperty(oDoc).ReadSystemAccessory(oSystem)
        Assert.Equal("FE-10", Assert.Single(oSystem.Accessories.Cast(Of HyDrawSystem.Accessory)()).ModelData.Item("ModelCode").Value)
    End Sub

    ''' <summary>
    ''' A row of the System tab picked: its object is selected and the view centred on it.
    ''' </summary>
    <Fact>
    Public Sub SystemRowSelectsAndZooms()
        Tabs().SelectedIndex = 1
        PickLink("Components.34", 1, False)
        Assert.Equal({Id(34)}, oDoc.Editor.SelectImplied().Value.GetObjectIds())
        Dim oExtents As Extents3d = CType(Id(34).GetObject(OpenMode.ForRead), Entity).GeometricExtents
        Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oView As ViewportTableRecord = oTrans.GetObject(CType(oTrans.GetObject(oDoc.Database.ViewportTableId, OpenMode.ForRead), ViewportTable)("*Active"), OpenMode.ForRead)
            Assert.Equal(New Autodesk.AutoCAD.Geometry.Point2d((oExtents.MinPoint.X + oExtents.MaxPoint.X) / 2, (oExtents.MinPoint.Y + oExtents.MaxPoint.Y) / 2), oView.CenterPoint)
        End Using
    End Sub

    ''' <summary>
    ''' Plugged on the open port (00148CIRCLE): the library's plugged symbol (00148CIRCLE1) takes its
    ''' place, with its item ID and model data, and the open one is erased; a port list's row of it
    ''' is keyed by the new symbol, and the row of a port 140 is left as it is.
    ''' </summary>
    <Fact>
    Public Sub PluggedSwapsThePortSymbol()
        Dim sFolder As String = Path.Combine(New HyDrawCAD2022_Utility.CUtility().SymbolLibraryPath, "Miscellaneous Symbols", "dwg")
        Directory.CreateDirectory(sFolder)
        Using oDb As New Database(True, True)
            Using oTrans As Transaction = oDb.TransactionManager.StartTransaction()
                Dim oSpace As BlockTableRecord = oTrans.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(oDb), OpenMode.ForWrite)
                Dim oCircle As New Circle With {.Radius = 1.875}
                oSpace.AppendEntity(oCircle)
                oTrans.AddNewlyCreatedDBObject(oCircle, True)
                oTrans.Commit()
            End Using
            oDb.SaveAs(Path.Combine(sFolder, "00148CIRCLE1.dwg"), DwgVersion.AC1032)
        End Using
        Dim oList As New Table
        oList.InsertRows(1, 0.3, 2)
        oList.Rows(1).SetCustomData("Handle", "KEY40")
        oList.Rows(2).SetCustomData("Handle", "KEY140")
        Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            CType(oTrans.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oList)
            oTrans.AddNewlyCreatedDBObject(oList, True)
            oList.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawPortsList"), New TypedValue(DxfCode.ExtendedDataReal, 0.0))
            oTrans.Commit()
        End Using
        Pick(40)
        Click("Plugged")
        Dim oPort As ObjectId = oDoc.Editor.SelectImplied().Value.GetObjectIds().Single()
        Assert.True(Id(40).IsErased)
        Assert.Equal({"KEY" & oPort.Handle.Value, "KEY140"}, {oList.Rows(1).GetCustomData("Handle"), oList.Rows(2).GetCustomData("Handle")})
        Dim oRead As New HyDrawSystem.Port
        Call New SymbolProperty(oDoc).ReadData(oPort, oRead)
        Assert.Equal({"00148CIRCLE1", "P1", "1/2"}, {oRead.InternalProperties.Item("SymbolName").Value, oRead.Symbol.ItemID.Value, oRead.ModelData.Item("PortSize").Value})
    End Sub

    ''' <summary>
    ''' The port-size look-up: the first size whose maximum flow for the line reaches the flow.
    ''' </summary>
    <Theory>
    <InlineData(True, 8.0, 2)>
    <InlineData(False, 8.0, 3)>
    <InlineData(True, 25.0, 0)>
    Public Sub PortSizeForAFlow(ByVal bPressureLine As Boolean, ByVal dFlow As Double, ByVal iRow As Integer)
        Dim oSizes As New CPortSizeList
        For Each aSize As String() In {New String() {"5", "4"}, New String() {"10", "6"}, New String() {"20", "12"}}
            oSizes.AddItem()
            oSizes.PressureMaxFlowGPM = aSize(0)
            oSizes.ReturnMaxFlowGPM = aSize(1)
        Next
        Assert.Equal(iRow, oSizes(bPressureLine, dFlow))
    End Sub

End Class
