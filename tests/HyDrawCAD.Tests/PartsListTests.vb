Imports System.Data.Odbc
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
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

    ''' <summary>
    ''' HyDrawPartsList behind its licence check: the valves, pump and system accessory selected,
    ''' Next lists them grouped (two DV-10 valves as item 1, quantity 2) in item order.
    ''' </summary>
    <Fact>
    Public Sub PartsListNextShowsTheSelectionGroupedInItemOrder()
        FPartsList.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As FPartsList = FPartsList.GetInstance(Ids(&H29, &H20, &H1A))
        Try
            oForm.Show()
            oForm.chkCompAccessories.Checked = True
            oForm.chkSystemAccessories.Checked = True
            oForm.ButtNext.PerformClick()
            Assert.Equal({"1|2|DV-10|Directional valve 4/3", "2|1|PU-20|Gear pump", "3|1|FE-10|Filter element 10 micron", "4|1|SK-1|Seal kit"}, Grid(oForm))
        Finally
            oForm.Dispose()
        End Try
    End Sub

End Class
