Imports System.IO
Imports System.Reflection
Imports HyDrawCAD_DataInterface
Imports HyDrawCAD2022_Utility
Imports HyDrawSystem.Utilities
Imports Xunit

''' <summary>
''' Starts the online catalogue stand-in (bin/service/HyDrawDataService.exe) on a new catalogue
''' with the sample rows (stubs/HyDrawDataService/sample/catalogue.sql), at a free port of this
''' machine, and stops it afterwards.
''' </summary>
Public Class OnlineCatalogue
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "HyDrawDataService-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Server As Process
    Public ReadOnly Address As String

    Public Sub New()
        Dim sRoot As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(OnlineCatalogue).Assembly.Location), "..", ".."))
        Dim oPort As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        oPort.Start()
        Address = "http://localhost:" & CType(oPort.LocalEndpoint, Net.IPEndPoint).Port & "/HyDrawDataService/"
        oPort.Stop()
        Server = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}"" --rows ""{2}"" --address {3}", Path.Combine(sRoot, "bin", "service", "HyDrawDataService.exe"), Folder,
                               Path.Combine(sRoot, "stubs", "HyDrawDataService", "sample", "catalogue.sql"), Address)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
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
''' The online catalogue jobs of part 004 with the stand-in of its web service: the search through
''' part 004's client over the wire, the other operations in the stand-in's service class, their
''' results on through 004's code as the dialogs take them. The subscription is always refused.
''' </summary>
Public Class OnlineCatalogueTests
    Implements IClassFixture(Of OnlineCatalogue)

    Private ReadOnly oService As OnlineCatalogueService
    Private ReadOnly sAddress As String

    Public Sub New(ByVal oCatalogue As OnlineCatalogue)
        oService = New OnlineCatalogueService(oCatalogue.Folder)
        sAddress = oCatalogue.Address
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
    Public Sub LinkedSymbolSearchThroughPart004sClientAnswersInImperialAndComesBackInTheDrawingsUnits()
        ' Part 004's client, its endpoint 0 pointed at the fixture's stand-in (a service error's
        ' message box is closed). FComponentSelect's online search: criteria in the service's
        ' units, asked in imperial.
        HyDrawDataServiceClientConfigurator.GetConfiguredClient()
        GetType(HyDrawDataServiceClientConfigurator).GetField("serviceModelGroup", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing).Client.Endpoints(0).Address = New Uri(sAddress)
        Dim oTable As DataTable
        Using oTimer As New Timer With {.Interval = 100, .Enabled = True}
            AddHandler oTimer.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList().ForEach(Sub(f) f.Close())
            oTable = New HyDrawComponentDataService().GetLinkedSymbolData("HD-1", {"Acme Hydraulics"}, "", "", "RELIEF_VALVE", 41, {"Pressure", "4000", "6000"}, {"="}, EnumUnitType.Imperial, 0, False, "")
            ' "=" on a value that the program rounded when it converted it: 40 l/min sent as 10.6 gpm.
            Dim oUnits As New HyDrawGenData()
            Dim sFlow As String = oUnits.GetConvertedValue("40", oUnits.GetUnitIDByInternalName("litersperminute"), oUnits.GetUnitIDByInternalName("gallonsperminute"))
            Assert.Equal({"RV-100"}, Cells(New HyDrawComponentDataService().GetLinkedSymbolData("HD-1", {"Acme Hydraulics"}, "", "", "RELIEF_VALVE", 41, {"Flow", sFlow, ""}, {"="}, EnumUnitType.Imperial, 0, False, ""), "ModelCode"))
        End Using
        Assert.Equal({"RV-200|5076.32082"}, Cells(oTable, "ModelCode", "Pressure"))
        Dim oGerman As DataTable = oTable.Copy()
        MDataInterface.ChangeTableValuesToCurrentUnitForFPT(oTable, EnumUnitType.Metric)
        Assert.Equal({"RV-200|350"}, Cells(oTable, "ModelCode", "Pressure"))
        ' The same under a culture that writes a decimal comma.
        Dim oCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            MDataInterface.ChangeTableValuesToCurrentUnitForFPT(oGerman, EnumUnitType.Metric)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = oCulture
        End Try
        Assert.Equal({"RV-200|350"}, Cells(oGerman, "ModelCode", "Pressure"))
    End Sub

    <Fact>
    Public Sub PumpMotorAdaptorSearchTakesTheLengthInInches()
        ' 70 + 80 mm as part 004 converts it for the service (5.91 in).
        Dim oUnits As New HyDrawGenData()
        Dim dLength As Double = oUnits.GetConvertedValue("150", oUnits.GetUnitIDByInternalName("millimeter"), oUnits.GetUnitIDByInternalName("inches"))
        Dim oTable As DataTable = oService.SelectPumpMotorAdaptor({"Northwind Fluid Power"}, "", dLength, "215TC", "SAE B", Nothing, Nothing, True, 41)
        Assert.Equal({"PMA-215|5.905512"}, Cells(oTable, "ModelCode", "Length"))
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

End Class
