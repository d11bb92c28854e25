Imports System.Data.Odbc
Imports System.IO
Imports System.Reflection
Imports Xunit
Imports HyDrawCAD_DataInterface

''' <summary>
''' A data database made by part 002 from its scripts, in a folder of its own (the program's
''' folders follow XDG_DATA_HOME here), with catalogue rows of two makers (pumps, a filter
''' element, pump-motor adaptors), and an open drawing in the host stand-in. Shared by the tests
''' of part 004. Part 004 keeps the data database it opens first for the whole process, so every
''' test uses this one folder.
''' </summary>
Public Class CatalogueFixture
    Implements IDisposable

    Public Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "hydraw004-" & Guid.NewGuid().ToString("N"))

    Public Shared Sub UseTestFolders()
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Folder)
    End Sub

    Public Sub New()
        UseTestFolders()
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Add("")
        Using New HyDrawGenData()
        End Using
        Using oConn As New OdbcConnection("Driver=SQLite3;Database=" & Path.Combine(New HyDrawCAD2022_Utility.CUtility().DataPath, "HyDrawData.db") & ";")
            oConn.Open()
            For Each sRow As String In Catalogue
                Using oCommand As New OdbcCommand("INSERT OR IGNORE INTO " & sRow, oConn)
                    oCommand.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Private Shared ReadOnly Catalogue As String() = {
        "Application (ApplicationID, ApplicationName) VALUES (41, 'Hydraulic')",
        "Library (LibraryID, LibraryName, ApplicationID) VALUES (1, 'ISO Hydraulic', 41)",
        "ComponentTypeGroup (ComponentTypeGroupID, InternalName, GroupName, ApplicationID) VALUES (1, 'PUMP', 'Pumps', 41), (2, 'FILTER', 'Filters', 41), (3, 'MOTORPUMPADAPTER', 'Adaptors', 41)",
        "ComponentType (ComponentTypeID, ComponentType, ComponentCode, ComponentTypeGroupID, ApplicationID, IsAccessory) VALUES (1, 'Pump', 'P', 1, 41, 0), (2, 'Filter Element', 'FE', 2, 41, 1), (3, 'Pump Motor Adaptor', 'PMA', 3, 41, 0)",
        "Property (PropertyID, ObjectKind, IsDesignProperty, InternalName, DisplayName, PropertyDataType, UnitCategory, SortKey) VALUES (101, 'Component', 0, 'RatedPressure', 'Rated Pressure', 2, 1, 1), (102, 'Component', 0, 'MaxTemperature', 'Max Temperature', 2, 5, 2), (107, 'Component', 0, 'PumpMount', 'Pump Mount', 1, 0, 4), (108, 'Component', 0, 'FrameSize', 'Frame Size', 1, 0, 5)",
        "ComponentTypeProperty (ComponentTypeID, PropertyID, SortKey) VALUES (1, 101, 1), (1, 102, 2), (1, 4, 3), (2, 4, 1), (1, 1, 0), (2, 1, 0), (1, 2, 0), (2, 2, 0), (3, 1, 0), (3, 2, 0), (3, 107, 1), (3, 108, 2), (3, 5, 3)",
        "Manufacturer (ManufacturerID, Manufacturer) VALUES (1, 'Acme Hydraulics'), (2, 'Brook Fluid')",
        "ModelCode (ModelCodeID, ModelCode, ComponentTypeID, ApplicationID, ManufacturerID, BaseModel, PartNumber) VALUES (1, 'PV-100-A', 1, 41, 1, 'PV-100', 'AC-1001'), (2, 'PV-100-B', 1, 41, 1, 'PV-100', 'AC-1002'), (3, 'GX-20', 1, 41, 2, 'GX', 'BF-20'), (4, 'FE-10', 2, 41, 2, 'FE', 'BF-10'), (5, 'PMA-90', 3, 41, 1, 'PMA', 'AC-5001'), (6, 'PMA-132', 3, 41, 2, 'PMA', 'BF-6001')",
        "ModelPropertyValue (ModelCodeID, PropertyID, Value) VALUES (1, 101, '210'), (1, 102, '80'), (1, 4, 'Piston pump'), (2, 101, '350'), (2, 102, '90'), (2, 4, 'Piston pump HP'), (3, 101, '160'), (3, 102, '60'), (3, 4, 'Gear pump'), (4, 4, '10 micron element'), (5, 107, 'SAE-B'), (5, 108, '90'), (5, 5, '150'), (6, 107, 'SAE-C'), (6, 108, '132'), (6, 5, '210')",
        "ModelSymbol (ModelCodeID, SymbolName, LibraryID) VALUES (1, 'PUMP_FIXED', 1), (2, 'PUMP_FIXED', 1), (3, 'PUMP_FIXED', 1)",
        "ModelAccessory (ModelCodeID, AccessoryModelCodeID, Quantity) VALUES (1, 4, 2)"}

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

    ''' <summary>
    ''' Runs work while a timer answers each window it opens, in turn, with the next answer (a
    ''' window with no answer left is closed); gives "type|caption|message" of each window.
    ''' </summary>
    Public Shared Function Answering(ByVal work As Action, ByVal ParamArray answers() As Action(Of Form)) As List(Of String)
        Dim oShown As New List(Of String)
        Dim oSeen As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible))
        Using oTimer As New Timer With {.Interval = 150}
            AddHandler oTimer.Tick,
                Sub()
                    For Each oForm As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso Not oSeen.Contains(f)).ToList()
                        oSeen.Add(oForm)
                        Dim oText As FieldInfo = oForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        oShown.Add(oForm.GetType().Name & "|" & oForm.Text & "|" & If(oText Is Nothing, "", CStr(oText.GetValue(oForm))))
                        If oShown.Count <= answers.Length Then answers(oShown.Count - 1)(oForm) Else oForm.Close()
                    Next
                End Sub
            oTimer.Start()
            work()
        End Using
        Return oShown
    End Function

    ''' <summary>
    ''' An answer that clicks the window's button of that text (or name).
    ''' </summary>
    Public Shared Function Press(ByVal sButton As String) As Action(Of Form)
        Return Sub(f) Controls(f).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = sButton OrElse b.Name = sButton).PerformClick()
    End Function

    Public Shared Function Controls(ByVal oParent As Control) As IEnumerable(Of Control)
        Return oParent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Controls(c)))
    End Function

End Class

<CollectionDefinition("Catalogue")>
Public Class CatalogueCollection
    Implements ICollectionFixture(Of CatalogueFixture)
End Class
