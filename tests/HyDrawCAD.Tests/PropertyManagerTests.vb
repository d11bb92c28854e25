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
        Dim oPalette As PropertyManager = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().SelectMany(Function(f) AllControls(f)).OfType(Of PropertyManager)().First()
        Dim oTabs As TabControl = AllControls(oPalette).OfType(Of TabControl)().First()
        Return oTabs.TabPages(iTab).Controls.OfType(Of HyDrawSystem.HyDrawPropertyGrid)().First()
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
    ''' The clicked button of the item grid.
    ''' </summary>
    Private Shared Sub Click(ByVal sButton As String)
        AllControls(Grid(0)).OfType(Of ToolStrip)().SelectMany(Function(s) s.Items.OfType(Of ToolStripButton)()).First(Function(b) b.Text = sButton).PerformClick()
    End Sub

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
