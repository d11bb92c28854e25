Imports System.Data.Odbc
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_PartsList
Imports Xunit
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' Part 001's sample (001_HyDrawCADPartsList/sample): its catalogue and symbol library rows put into
''' a data folder of its own (the program's folders follow XDG_DATA_HOME here), its library
''' symbols, and its drawing parts.dwg (valves 1A and 20, items 1.1 and 1.2 of DV-10; pump 29, item
''' 2 of PU-20 with filter element 3; system accessory 4) opened with the objects manager started.
''' </summary>
Public Class PartsListFixture
    Implements IDisposable

    Private ReadOnly sOldHome As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "hydraw001-" & Guid.NewGuid().ToString("N"))
    Public Shared ReadOnly Sample As String = Path.Combine(Path.GetDirectoryName(GetType(PartsListFixture).Assembly.Location), "..", "..", "001_HyDrawCADPartsList", "sample")
    Private ReadOnly oManager As New HyDrawObjectsManager

    Public Sub New()
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Folder)
        Dim oUtility As New HyDrawCAD2022_Utility.CUtility
        Using New HyDrawCAD_DataInterface.HyDrawGenData()
        End Using
        RunScript(Path.Combine(oUtility.DataPath, "HyDrawData.db"), "catalogue.sql")
        Dim sLibrary As String = Path.Combine(oUtility.SymbolLibraryPath, "Hydraulic")
        For Each sFile As String In Directory.GetFiles(Path.Combine(Sample, "Symbol Libraries", "Hydraulic"), "*.dwg", SearchOption.AllDirectories)
            Dim sTarget As String = sLibrary & sFile.Substring(Path.Combine(Sample, "Symbol Libraries", "Hydraulic").Length)
            Directory.CreateDirectory(Path.GetDirectoryName(sTarget))
            File.Copy(sFile, sTarget)
        Next
        Dim sMenu As String = Path.Combine(sLibrary, "MenuData", "HydraulicSymbols.db")
        Directory.CreateDirectory(Path.GetDirectoryName(sMenu))
        Using New HyDrawCAD_DataInterface.SymbolLibraryData(sMenu)
        End Using
        RunScript(sMenu, "menudata.sql")
        Dim sDrawing As String = Path.Combine(Folder, "parts.dwg")
        File.Copy(Path.Combine(Sample, "parts.dwg"), sDrawing)
        Acad.DocumentManager.Open(sDrawing, False)
        oManager.Initialize()
    End Sub

    Private Shared Sub RunScript(ByVal sDatabase As String, ByVal sScript As String)
        Using oConn As New OdbcConnection("Driver=SQLite3;Database=" & sDatabase & ";")
            oConn.Open()
            Dim sSql As String = String.Join(vbLf, File.ReadAllLines(Path.Combine(Sample, sScript)).Where(Function(l) Not l.StartsWith("--")))
            For Each sStatement As String In sSql.Split(";"c).Where(Function(s) s.Trim() <> "")
                Using oCommand As New OdbcCommand(sStatement, oConn)
                    oCommand.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oManager.Terminate()
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", sOldHome)
    End Sub

End Class

''' <summary>
''' Part 001's jobs on its sample, from just behind the licence check of its commands (the
''' licence-server stand-in refuses every licence).
''' </summary>
Public Class PartsListTests
    Implements IClassFixture(Of PartsListFixture)

    Private ReadOnly oDoc As Document = Acad.DocumentManager.MdiActiveDocument

    Private Shared Function Ids(ByVal ParamArray lHandles() As Long) As ObjectIdCollection
        Dim oDb As Database = Acad.DocumentManager.MdiActiveDocument.Database
        Return New ObjectIdCollection(lHandles.Select(Function(h) oDb.GetObjectId(False, New Handle(h), 0)).ToArray())
    End Function

    ''' <summary>The grid's visible cells, row by row ("|" between cells).</summary>
    Private Shared Function Grid(ByVal oForm As FPartsList) As List(Of String)
        Return oForm.DataGridPartsList.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Where(Function(c) c.OwningColumn.Visible).Select(Function(c) CStr(c.Value)))).ToList()
    End Function

    ''' <summary>The parts list window on the symbols, past Next with the accessories ticked.</summary>
    Private Shared Function ListOf(ByVal ParamArray lHandles() As Long) As FPartsList
        FPartsList.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As FPartsList = FPartsList.GetInstance(Ids(lHandles))
        oForm.Show()
        oForm.chkCompAccessories.Checked = True
        oForm.chkSystemAccessories.Checked = True
        oForm.ButtNext.PerformClick()
        Return oForm
    End Function

    ''' <summary>Answers the file dialog now shown with the file name.</summary>
    Private Shared Function FileName(ByVal oDialog As FileDialog, ByVal sFile As String) As Action(Of Form)
        Return Sub(f)
                   CType(GetType(FileDialog).GetField("fileNameComboBox", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oDialog), ComboBox).Text = sFile
                   CType(GetType(FileDialog).GetField("openSaveButton", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oDialog), Button).PerformClick()
               End Sub
    End Function

    Private Function Entities(Of T As Entity)() As List(Of T)
        Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oSpace As BlockTableRecord = oTrans.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead)
            Return oSpace.Cast(Of ObjectId)().Select(Function(id) TryCast(oTrans.GetObject(id, OpenMode.ForRead), T)).Where(Function(e) e IsNot Nothing).ToList()
        End Using
    End Function

    ''' <summary>
    ''' HyDrawPartsList behind its licence check: the valves, pump and system accessory selected,
    ''' Next lists them grouped (two DV-10 valves as item 1, quantity 2) in item order; the pump's
    ''' empty description typed and updated goes to the pump; Insert in a window 12 high places the
    ''' list in two tables tagged as parts lists, each row keyed by its symbols.
    ''' </summary>
    <Fact>
    Public Sub PartsListGroupsUpdatesAndInsertsTables()
        Dim oForm As FPartsList = ListOf(&H29, &H20, &H1A)
        Assert.Equal({"1|2|DV-10|Directional valve 4/3", "2|1|PU-20|", "3|1|FE-10|Filter element 10 micron", "4|1|SK-1|Seal kit"}, Grid(oForm))
        Dim oGrid As DataGridView = oForm.DataGridPartsList
        oGrid.CurrentCell = oGrid.Rows(1).Cells("Description")
        oGrid.BeginEdit(True)
        oGrid.EditingControl.Text = "Gear pump"
        oGrid.EndEdit()
        CatalogueFixture.Answering(Sub() oForm.BtnUpdate.PerformClick(), CatalogueFixture.Press("Yes"))
        Dim oPump As New HyDrawSystem.Component
        Call New HyDrawCAD_InsertSymbol.SymbolProperty(oDoc).ReadData(Ids(&H29)(0), oPump)
        Assert.Equal("Gear pump", oPump.ModelData("Description").Value)
        Console.SetIn(New StringReader("0,100" & vbLf & "120,88" & vbLf & "0,50" & vbLf & "120,38" & vbLf))
        oForm.ButtInsert.PerformClick()
        Dim oTables As List(Of Table) = Entities(Of Table)().Where(Function(t) t.GetXDataForApplication("VESTHyDrawPartsList") IsNot Nothing).ToList()
        Assert.Equal(2, oTables.Count)
        Assert.Equal({"Item", "1", "2"}, Enumerable.Range(0, 3).Select(Function(r) oTables(0).Cells(r, 0).TextString))
        Assert.Equal("Key32_Comp;Key26_Comp", oTables(0).Rows(1).GetCustomData("Handle"))
        Assert.Equal({"Item", "3", "4"}, Enumerable.Range(0, 3).Select(Function(r) oTables(1).Cells(r, 0).TextString))
    End Sub

    ''' <summary>
    ''' Export to Excel, then HyDrawInsertSymbolPartsList behind its licence check: Browse reads the
    ''' exported workbook; Insert All places valve DV-10 twice (the second of its two symbols chosen
    ''' each time, the first at a typed point, then Automatic) and the pump; the filter element and
    ''' the seal kit have no symbol, so their rows go red and the log tells why.
    ''' </summary>
    <Fact>
    Public Sub ExportedListInsertsItsSymbols()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        ' Mono's file dialogs open on the desktop folder and stop at a message when it is missing.
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
        Dim oList As FPartsList = ListOf(&H29, &H20, &H1A)
        CatalogueFixture.Answering(Sub() oList.ButtExporttoExcel.PerformClick(), FileName(oList.SaveFileDialog1, sFile))
        oList.Dispose()
        Dim oBefore As List(Of Long) = Entities(Of BlockReference)().Select(Function(b) b.Handle.Value).ToList()
        fInsertfromBOM.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As fInsertfromBOM = fInsertfromBOM.GetInstance()
        oForm.Show()
        CatalogueFixture.Answering(Sub() oForm.ButtBrowse.PerformClick(), FileName(oForm.FileDialog, sFile))
        Assert.Equal({"1|2|DV-10|Directional valve 4/3", "2|1|PU-20|", "3|1|FE-10|Filter element 10 micron", "4|1|SK-1|Seal kit"},
                     oForm.LVBOM.Items.Cast(Of ListViewItem)().Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Take(4).Select(Function(s) s.Text))))
        Console.SetIn(New StringReader("200,0" & vbLf & vbLf))
        Dim oPick As Action(Of Form) = Sub(f)
                                           CType(f, fSelectSymbol).ListViewSymbol.Items(1).Selected = True
                                           CType(f, fSelectSymbol).ButInsert.PerformClick()
                                       End Sub
        CatalogueFixture.Answering(Sub() oForm.ButtInsertAll.PerformClick(), oPick, oPick)
        Assert.Equal({"DV_3WAY", "DV_3WAY", "PUMP_FIXED"}, Entities(Of BlockReference)().Where(Function(b) Not oBefore.Contains(b.Handle.Value)).Select(Function(b) b.Name))
        Assert.Equal({Color.PaleGreen, Color.PaleGreen, Color.Red, Color.Red}, oForm.LVBOM.Items.Cast(Of ListViewItem)().Select(Function(i) i.BackColor))
        Assert.Contains("FE-10", HyDrawCAD_PartsList.Log.LogText)
        oForm.Close()
    End Sub

    ''' <summary>
    ''' A column of a Yes/No property (data type 4) is exported as text, not as a number.
    ''' </summary>
    <Fact>
    Public Sub YesNoColumnIsExportedAsText()
        Using oConn As New OdbcConnection("Driver=SQLite3;Database=" & Path.Combine(New HyDrawCAD2022_Utility.CUtility().DataPath, "HyDrawData.db") & ";")
            oConn.Open()
            Call New OdbcCommand("INSERT OR IGNORE INTO Property (PropertyID, InternalName, DisplayName, PropertyDataType) VALUES (104, 'Greased', 'Greased', 4)", oConn).ExecuteNonQuery()
        End Using
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
        Using oList As FPartsList = ListOf(&H29)
            oList.DataGridPartsList.Columns.Insert(4, New DataGridViewTextBoxColumn With {.Name = "Greased"})
            oList.DataGridPartsList.Rows(0).Cells("Greased").Value = "Yes"
            CatalogueFixture.Answering(Sub() oList.ButtExporttoExcel.PerformClick(), FileName(oList.SaveFileDialog1, sFile))
        End Using
        Assert.Equal("@", CStr(Xml.Linq.XDocument.Load(sFile).Descendants("Cell").First(Function(c) CStr(c.Attribute("Value")) = "Yes").Attribute("NumberFormat")))
    End Sub

    ''' <summary>
    ''' IUU: the first run loads UpdateTable.dwg from the add-in folder as block UpdateTable, the
    ''' second uses that block; each places a reference at the origin.
    ''' </summary>
    <Fact>
    Public Sub IUUInsertsTheUpdateTableBlockAtTheOrigin()
        ' In the host, whose program is not managed, My.Application.Info names the add-in's own
        ' assembly (here it would name the test runner).
        Dim oApplication As Object = GetType(PartsList).Assembly.GetType("HyDrawCAD_PartsList.My.MyProject").GetProperty("Application", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        GetType(Microsoft.VisualBasic.ApplicationServices.ApplicationBase).GetField("m_AssemblyInfo", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(oApplication, New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(GetType(PartsList).Assembly))
        Dim oCommands As New PartsList
        oCommands.InsertTermininator()
        oCommands.InsertTermininator()
        Dim oRefs As List(Of BlockReference) = Entities(Of BlockReference)().Where(Function(b) b.Name = "UpdateTable").ToList()
        Assert.Equal(2, oRefs.Count)
        Assert.True(oRefs.All(Function(b) b.Position = Point3d.Origin AndAlso b.BlockTableRecord = oRefs(0).BlockTableRecord))
    End Sub

    ''' <summary>
    ''' FPartsList.CreatePartsListForSelectedItems gives the list of the objects as a table, grouped:
    ''' item, quantity, model, description, then the key, component type and assembly columns.
    ''' </summary>
    <Fact>
    Public Sub CreatePartsListForSelectedItemsGivesTheGroupedTable()
        FPartsList.SetResourceManager(New VestLocalization.ResManager)
        Using oForm As New FPartsList(Ids(&H1A, &H20, &H29))
            Dim oTable As Data.DataTable = oForm.CreatePartsListForSelectedItems(True, True, True)
            Assert.Equal({"1|2|DV-10|Key26_Comp;Key32_Comp|Directional Valve", "2|1|PU-20|Key41_Comp|Pump", "3|1|FE-10|Key41_AccessoryID0|Filter Element", "4|1|SK-1|Key_SysAccessoryID0|Seal Kit"},
                         oTable.Rows.Cast(Of Data.DataRow)().Select(Function(r) String.Join("|", r("ItemID"), r("Quantity"), r("ModelCode"), r("Name"), r("ComponentType"))))
        End Using
    End Sub

    ''' <summary>
    ''' Grouping by the drawing's item ID settings: identical rows whose numbers share the base
    ''' before the dash (option 2), the dot (option 3), the letters (option 1) or are equal (option
    ''' 4) become one row of that base, quantity 2; a row of another model stays apart. An
    ''' assembly prefix ("1.") is taken off the front only: 1.1.1 and 1.1.2 become 1.1.
    ''' </summary>
    <Theory>
    <InlineData("NamingFormatOption1", "4A", "4B")>
    <InlineData("NamingFormatOption2", "4-1", "4-2")>
    <InlineData("NamingFormatOption3", "4.1", "4.2")>
    <InlineData("NamingFormatOption4", "4", "4")>
    <InlineData("NamingFormatOption3", "1.1.1", "1.1.2", "1.")>
    Public Sub GroupingMergesIdenticalItemsByTheirBaseNumber(ByVal sOption As String, ByVal sFirst As String, ByVal sSecond As String, Optional ByVal sAssembly As String = "")
        FPartsList.SetResourceManager(New VestLocalization.ResManager)
        Using oForm As New FPartsList(New ObjectIdCollection)
            Dim oTable As New Data.DataTable
            For Each sColumn As String In {"ItemID", "Quantity", "ModelCode", "Name", "ComponentType", "AssemblyID"}
                oTable.Columns.Add(sColumn)
            Next
            oTable.Rows.Add(sFirst, "1", "DV-10", "", "Valve", sAssembly)
            oTable.Rows.Add("5", "1", "PU-20", "", "Pump", "")
            oTable.Rows.Add(sSecond, "1", "DV-10", "", "Valve", sAssembly)
            GetType(FPartsList).GetField("partsListTable", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(oForm, oTable)
            GetType(FPartsList).GetMethod(sOption).Invoke(oForm, Nothing)
            Assert.Equal({sAssembly & sFirst.Substring(sAssembly.Length, 1) & "|2", "5|1", sSecond & "|NA"}, oTable.Rows.Cast(Of Data.DataRow)().Select(Function(r) r("ItemID") & "|" & r("Quantity")))
        End Using
    End Sub

    ''' <summary>
    ''' A grouped row's price (a currency property, data type 5) is multiplied by its quantity in
    ''' the number's own form whatever the culture: under de-DE, 12.5 times 3 is 37.5 and 12,5
    ''' times 3 is 37,5.
    ''' </summary>
    <Theory>
    <InlineData("12.5", "37.5")>
    <InlineData("12,5", "37,5")>
    Public Sub GroupedPriceIsMultipliedByTheQuantity(ByVal sPrice As String, ByVal sTotal As String)
        FPartsList.SetResourceManager(New VestLocalization.ResManager)
        Using oConn As New OdbcConnection("Driver=SQLite3;Database=" & Path.Combine(New HyDrawCAD2022_Utility.CUtility().DataPath, "HyDrawData.db") & ";")
            oConn.Open()
            Call New OdbcCommand("INSERT OR IGNORE INTO Property (PropertyID, InternalName, DisplayName, PropertyDataType) VALUES (105, 'ListPrice', 'List Price', 5)", oConn).ExecuteNonQuery()
        End Using
        Dim oCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Using oForm As New FPartsList(New ObjectIdCollection)
            Dim oTable As New Data.DataTable
            oTable.Columns.Add("Quantity")
            oTable.Columns.Add("ListPrice")
            oTable.Rows.Add("3", sPrice)
            GetType(FPartsList).GetField("partsListTable", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(oForm, oTable)
            Try
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
                GetType(FPartsList).GetMethod("UpdateCurrencyPropsByQauntity", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oForm, Nothing)
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = oCulture
            End Try
            Assert.Equal(sTotal, oTable.Rows(0)("ListPrice"))
        End Using
    End Sub

    ''' <summary>
    ''' Update after the pump was erased from the drawing behind the window: the host's refusal is
    ''' shown after the question, instead of nothing.
    ''' </summary>
    <Fact>
    Public Sub UpdateOfAnErasedSymbolShowsTheError()
        Dim oForm As FPartsList = ListOf(&H29)
        Dim SetErased = Sub(bErased As Boolean)
                            Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
                                oTrans.GetObject(Ids(&H29)(0), OpenMode.ForWrite, True).Erase(bErased)
                                oTrans.Commit()
                            End Using
                        End Sub
        Try
            Dim oGrid As DataGridView = oForm.DataGridPartsList
            oGrid.CurrentCell = oGrid.Rows(0).Cells("Description")
            oGrid.BeginEdit(True)
            oGrid.EditingControl.Text = "Vane pump"
            oGrid.EndEdit()
            SetErased(True)
            Dim oShown As List(Of String) = CatalogueFixture.Answering(Sub() oForm.BtnUpdate.PerformClick(), CatalogueFixture.Press("Yes"))
            Assert.Equal(2, oShown.Count)
            Assert.StartsWith("MessageBoxForm|" & oForm.Text & "|", oShown(1))
        Finally
            SetErased(False)
            oForm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The list's item order: numbers by value within each run, so 2.9 before 2.10 and 9 before 10.
    ''' </summary>
    <Fact>
    Public Sub ItemNumbersSortByTheValueOfTheirNumberRuns()
        Dim aItems() As String = {"10", "2.10", "A1", "9", "2.9"}
        Array.Sort(aItems, New HyDrawCAD2022_Utility.CustomComparator)
        Assert.Equal({"2.9", "2.10", "9", "10", "A1"}, aItems)
    End Sub

    ''' <summary>
    ''' An edited cell is checked by its property's data type: a number (type 2) must be above
    ''' zero, else the message and the cell is emptied; a valid one keeps its value.
    ''' </summary>
    <Theory>
    <InlineData("-5", "", "Value should be greater than zero")>
    <InlineData("abc", "", "Enter numeric value")>
    <InlineData("25", "25", Nothing)>
    Public Sub EditedNumberMustBePositive(ByVal sTyped As String, ByVal sKept As String, ByVal sMessage As String)
        Dim oForm As FPartsList = ListOf(&H29)
        Try
            Dim oGrid As DataGridView = oForm.DataGridPartsList
            oGrid.Columns.Add("RatedPressure", "Rated Pressure")
            oGrid.CurrentCell = oGrid.Rows(0).Cells("RatedPressure")
            oGrid.BeginEdit(True)
            oGrid.EditingControl.Text = sTyped
            Dim oShown As List(Of String) = CatalogueFixture.Answering(Sub() oGrid.EndEdit())
            Assert.Equal(sKept, CStr(oGrid.Rows(0).Cells("RatedPressure").Value))
            Assert.Equal(If(sMessage Is Nothing, New String() {}, {sMessage}), oShown.Where(Function(w) w.StartsWith("MessageBoxForm")).Select(Function(w) w.Substring(w.LastIndexOf("|"c) + 1)))
        Finally
            oForm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' HyDrawPartsList with the licence refused (after the start-up's checkout): the licence
    ''' options dialog, then the command ends without a parts list window.
    ''' </summary>
    <Fact>
    Public Sub PartsListCommandEndsAtTheRefusedLicence()
        Call New HyDrawCAD2022_LicenseCheck.CLicenseCheck().CheckIfLicenseIsAlreadyExists(HyDrawLicenseManagerSettings.ClsCommonLicensing.oLicenseType)
        Dim oShown As List(Of String) = CatalogueFixture.Answering(Sub() Call New PartsList().CreatePartList())
        Assert.Equal({"LicenseOptionsHyDraw"}, oShown.Select(Function(w) w.Split("|"c)(0)))
    End Sub

End Class
