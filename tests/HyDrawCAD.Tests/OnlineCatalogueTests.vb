Imports System.IO
Imports System.Reflection
Imports HyDrawCAD_DataInterface
Imports HyDrawCAD2022_Utility
Imports HyDrawSystem.Utilities
Imports Xunit

''' <summary>
''' Starts the online catalogue stand-in (bin/service/HyDrawDataService.exe) on a new catalogue
''' with the sample rows (stubs/HyDrawDataService/sample/catalogue.sql) and stops it afterwards.
''' </summary>
Public Class OnlineCatalogue
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "HyDrawDataService-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Server As Process

    Public Sub New()
        Dim sRoot As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(OnlineCatalogue).Assembly.Location), "..", ".."))
        Server = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}"" --rows ""{2}""", Path.Combine(sRoot, "bin", "service", "HyDrawDataService.exe"), Folder,
                               Path.Combine(sRoot, "stubs", "HyDrawDataService", "sample", "catalogue.sql"))) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim sLine As String = Server.StandardOutput.ReadLine()
        If sLine Is Nothing OrElse Not sLine.Contains("listening on http://localhost:") Then Throw New InvalidOperationException("The catalogue service did not start: " & sLine)
        CatalogueFixture.UseTestFolders()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill()
        Server.WaitForExit()
        Directory.Delete(Folder, True)
    End Sub

End Class

''' <summary>
''' The online catalogue jobs of part 004 with the stand-in of its web service. Mono's WCF can't call
''' the service's binding (message security with a security context), so 004's client stops at
''' Open; the operations are called in the stand-in's service class and their results go on
''' through 004's code as the dialogs take them. The subscription is always refused.
''' </summary>
Public Class OnlineCatalogueTests
    Implements IClassFixture(Of OnlineCatalogue)

    Private ReadOnly oService As OnlineCatalogueService

    Public Sub New(ByVal oCatalogue As OnlineCatalogue)
        oService = New OnlineCatalogueService(oCatalogue.Folder)
        ' The local library converts the catalogue's values by its own property definitions.
        Using oLocal As New HyDrawDataManagerForApp.ComponentData(New CUtility().DataPath, Nothing, 0)
            For Each oProperty In {({"Pressure", 1})}
                Using oCommand As New Odbc.OdbcCommand("INSERT OR IGNORE INTO Property (ObjectKind, InternalName, DisplayName, PropertyDataType, UnitCategory) VALUES ('Component', ?, ?, 2, ?)", oLocal.oConn)
                    oCommand.Parameters.AddWithValue("?", oProperty(0))
                    oCommand.Parameters.AddWithValue("?", oProperty(0))
                    oCommand.Parameters.AddWithValue("?", oProperty(1))
                    oCommand.ExecuteNonQuery()
                End Using
            Next
        End Using
        If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument Is Nothing Then Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Add("")
    End Sub

    Private Shared Function Cells(ByVal oTable As DataTable, ByVal ParamArray columns() As String) As String()
        Return oTable.Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", columns.Select(Function(c) r(c).ToString()))).ToArray()
    End Function

    <Fact>
    Public Sub LinkedSymbolSearchAnswersInImperialAndComesBackInTheDrawingsUnits()
        ' FComponentSelect's online search: criteria in the service's units, asked in imperial.
        Dim oTable As DataTable = oService.GetLinkedSymbolData2022("HD-1", {"Acme Hydraulics"}, "", "", "RELIEF_VALVE", 41, {"Pressure", "4000", "6000"}, {"="}, EnumUnitType.Imperial, 0, False, "")
        Assert.Equal({"RV-200|5076.32082"}, Cells(oTable, "ModelCode", "Pressure"))
        MDataInterface.ChangeTableValuesToCurrentUnitForFPT(oTable, EnumUnitType.Metric)
        Assert.Equal({"RV-200|350"}, Cells(oTable, "ModelCode", "Pressure"))
    End Sub

    <Fact>
    Public Sub PumpMotorAdaptorSearchTakesTheLengthInInches()
        Dim oTable As DataTable = oService.SelectPumpMotorAdaptor({"Northwind Fluid Power"}, "", 5, "184TC", "SAE A", Nothing, Nothing, True, 41)
        Assert.Equal({"PMA-184|5"}, Cells(oTable, "ModelCode", "Length"))
        Assert.Empty(oService.SelectPumpMotorAdaptor(Nothing, "", 4, "184TC", "SAE A", Nothing, Nothing, True, 41).Rows)
    End Sub

    <Fact>
    Public Sub ManufacturersDialogListsTheCataloguesMakers()
        ' ManufacturerNames lists column 1 of GetManufacturersService's table.
        Assert.Equal({"Acme Hydraulics", "Northwind Fluid Power"}, Cells(oService.GetManufacturersWithComponentDataNew("HD-1", False), "Manufacturer"))
    End Sub

    <Fact>
    Public Sub DataSheetIsTheDocumentDescribedAsOneAndModelLookupsGiveTheModelsValues()
        Assert.Equal("http://localhost/datasheets/relief-valves/RV-200.pdf", ComponentData.GetDataSheet(oService.GetLinkDocsNew("HD-1", "RV-200", False)))
        Dim oModel As DataTable = oService.GetModelDataNew("HD-1", "RV-200", EnumUnitType.Metric, False)
        Assert.Equal({"Maximum pressure", "350"}, {oModel.Columns("Pressure").Caption, oModel.Rows(0)("Pressure").ToString()})
        Assert.Equal({"CV-50", "RV-100", "RV-200"}, Cells(oService.GetModelDataLinkedToSymbol("RELIEF_VALVE", 1), "ModelCode"))
    End Sub

    <Fact>
    Public Sub SubscriptionAndLicenceOperationsAlwaysRefuse()
        Dim bExpired As Boolean, dStart, dExpiry As Date
        Assert.False(oService.ValidateUserBySerialNumber("HD-1", bExpired, dStart, dExpiry))
        Assert.True(bExpired)
        Assert.False(oService.IsUserOnlineDataAvailable("HD-1"))
        Assert.Empty(oService.UserLicenseUsed("HD-1"))
    End Sub

    <Fact>
    Public Sub ThroughPart004sClientMonoStopsAtOpenSoTheSearchEndsBeforeTheSubscriptionForm()
        Dim oShown As New List(Of String)
        Dim bValid As Boolean = True, bLoginFailure, bExpired As Boolean, dStart, dExpiry As Date
        Using oTimer As New Timer With {.Interval = 100}
            AddHandler oTimer.Tick,
                Sub()
                    For Each oForm As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                        oShown.Add(CStr(oForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(oForm)))
                        oForm.Close()
                    Next
                End Sub
            oTimer.Start()
            ' FComponentSelect.ButtSearch_Click's check: a login failure ends the search quietly.
            bValid = New HyDrawComponentDataService().ValidateVESTOnlineDataUser("HD-1", bLoginFailure, dStart, dExpiry, bExpired)
        End Using
        Assert.Equal({False, True, False}, {bValid, bLoginFailure, bExpired})
        Assert.Equal({"channel type IRequestSessionChannel is not supported."}, oShown)
    End Sub

End Class
