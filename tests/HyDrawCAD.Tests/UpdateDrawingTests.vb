Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD_Connections
Imports HyDrawCAD_UpdateDrawing
Imports VestLocalization
Imports Xunit
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' Part 008's jobs on its sample schematic: valve 2D and pump 32 with ports, envelope 36 with port
''' symbols 3C and 43, and connection lines of the older format 47 (Pressure, a pipe), 4A (Pilot, no
''' model data; it ends on 47), 4D (Tank, a hose) and 50 (Drain, design data only; it crosses 47).
''' </summary>
Public Class UpdateDrawingTests

    Private ReadOnly oRes As New ResManager

    Private Shared Function OpenSample() As Document
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".dwg")
        File.Copy(Path.Combine(Path.GetDirectoryName(GetType(UpdateDrawingTests).Assembly.Location), "..", "..", "008_HyDrawCADUpdateDrawing", "sample", "schematic.dwg"), sFile)
        Return Acad.DocumentManager.Open(sFile, False)
    End Function

    ''' <summary>
    ''' Connection, ConnectionType, ConnectorType and Version of each connection line.
    ''' </summary>
    Private Shared Function Connections(ByVal oDoc As Document) As String()
        Dim oProps As New ConnectionProperties(oDoc)
        Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Return {&H47, &H4A, &H4D, &H50}.Select(
                Function(h)
                    Dim oLine As Entity = oTrans.GetObject(oDoc.Database.GetObjectId(False, New Handle(h), 0), OpenMode.ForRead)
                    Return String.Join(",", {"Connection", "ConnectionType", "ConnectorType", "Version"}.Select(Function(n) oProps.GetPropValue(oTrans, oLine, n, "InternalProperties")))
                End Function).ToArray()
        End Using
    End Function

    ''' <summary>
    ''' The code after the command's licence check: the old lines get the new properties, with or
    ''' without model data, and the user is told.
    ''' </summary>
    <Fact>
    Public Sub UpdateDrawingRewritesOldConnections()
        Dim oDoc As Document = OpenSample()
        Dim oShown As List(Of String) = LicenceCheckTests.Dialogs(Sub() Call New ClsUpdateDrawing().UpdateDrawingPorts())
        Assert.Equal({oRes.GetString("UpdateDrawing") & "|" & oRes.GetString("TheSchematicHasBeenUpdatedSuccessfully")}, oShown)
        Assert.Equal({"Pressure,Pipe,Pressure,2021", "Control,,Pilot,2021", "Reservoir,Hose,Tank,2021", "Drain,,Drain,2021"}, Connections(oDoc))
    End Sub

    <Fact>
    Public Sub UpdateDrawingLeavesUpdatedConnections()
        Dim oDoc As Document = OpenSample()
        LicenceCheckTests.Dialogs(Sub() Call New ClsUpdateDrawing().UpdateDrawingPorts())
        Acad.DocumentManager.MdiActiveDocument.Database.SaveAs(oDoc.Name, DwgVersion.AC1032)
        Dim sFirst As String = File.ReadAllText(oDoc.Name)
        LicenceCheckTests.Dialogs(Sub() Call New ClsUpdateDrawing().UpdateDrawingPorts())
        Acad.DocumentManager.MdiActiveDocument.Database.SaveAs(oDoc.Name, DwgVersion.AC1032)
        Assert.Equal(sFirst, File.ReadAllText(oDoc.Name))
    End Sub

    ''' <summary>
    ''' A new drawing, and part 006's sample (two symbols and a parts-list table, no connection line).
    ''' </summary>
    <Theory>
    <InlineData("")>
    <InlineData("006_HyDrawCADObjectsManager")>
    Public Sub UpdateDrawingWithoutConnectionsSaysSo(ByVal sPart As String)
        If sPart = "" Then Acad.DocumentManager.Add("") Else Acad.DocumentManager.Open(Path.Combine(Path.GetDirectoryName(GetType(UpdateDrawingTests).Assembly.Location), "..", "..", sPart, "sample", "schematic.dwg"), True)
        Dim oShown As List(Of String) = LicenceCheckTests.Dialogs(Sub() Call New ClsUpdateDrawing().UpdateDrawingPorts())
        Assert.Equal({oRes.GetString("UpdateDrawing") & "|" & oRes.GetString("ThereIsNoConnectionInTheDrawing")}, oShown)
    End Sub

    ''' <summary>
    ''' SimplifyDrawingTemp with typed answers (all objects, black and white or not, a file) of the
    ''' sample and a copy of the valve with the model DV-20: the written drawing holds the simplified
    ''' entities, each valve's model text beside it, the source drawing keeps its own.
    ''' </summary>
    <Theory>
    <InlineData("Yes", ".dwg")>
    <InlineData("No", ".dxf")>
    Public Sub SimplifyDrawingWritesTheSimplifiedDrawing(ByVal sBlackAndWhite As String, ByVal sExtension As String)
        Dim oDoc As Document = OpenSample()
        Dim oValveId As ObjectId = oDoc.Database.GetObjectId(False, New Handle(&H2D), 0)
        Dim oMap As New IdMapping
        oDoc.Database.DeepCloneObjects(New ObjectIdCollection({oValveId}), oDoc.Database.CurrentSpaceId, oMap, False)
        Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oCopy As BlockReference = oTrans.GetObject(oMap(oValveId).Value, OpenMode.ForWrite)
            oCopy.TransformBy(Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(New Autodesk.AutoCAD.Geometry.Vector3d(0, 200, 0)))
            For Each oAttId As ObjectId In oCopy.AttributeCollection
                Dim oAtt As AttributeReference = oTrans.GetObject(oAttId, OpenMode.ForWrite)
                If oAtt.Tag = "MODEL" Then oAtt.TextString = "DV-20"
            Next
            oTrans.Commit()
        End Using
        Dim sOut As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & sExtension)
        Console.SetIn(New StringReader("ALL" & vbLf & sBlackAndWhite & vbLf & sOut & vbLf))
        Call New SimplifyDrawing().SimplifyDrawingTemp()
        Dim oOut As New Database(False, True)
        If sExtension = ".dxf" Then oOut.DxfIn(sOut, Nothing) Else oOut.ReadDwgFile(sOut, FileShare.Read, False, "")
        Using oTrans As Transaction = oOut.TransactionManager.StartTransaction()
            Dim oBlocks As BlockTable = oTrans.GetObject(oOut.BlockTableId, OpenMode.ForRead)
            Dim Entities = Function(sBlock As String) CType(oTrans.GetObject(oBlocks(sBlock), OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().Select(Function(i) CType(oTrans.GetObject(i, OpenMode.ForRead), Entity)).ToList()
            Dim oSpace As List(Of Entity) = Entities(BlockTableRecord.ModelSpace)
            Assert.All(oSpace, Sub(e) Assert.Null(e.XData))
            Dim oLines As String() = oSpace.OfType(Of Polyline)().Select(Function(p) String.Join(" ", Enumerable.Range(0, p.NumberOfVertices).Select(Function(i) p.GetPoint2dAt(i).X & "," & p.GetPoint2dAt(i).Y))).ToArray()
            ' The envelope cut at its ports, the jump of line 47 over line 50, the dot where 4A ends on 47.
            Assert.Superset(New HashSet(Of String)({"90,10 90,29", "90,31 90,50", "49,50 10,50", "90,50 51,50", "35,30 44,30 46,30 65,30", "49.5,30 50.5,30"}), New HashSet(Of String)(oLines))
            Assert.DoesNotContain("10,10 90,10 90,50 10,50", oLines)
            Assert.Single(oSpace.OfType(Of Hatch)())
            Dim oValve As List(Of Entity) = Entities("Valve")
            Assert.Equal({"A", "B"}, oValve.OfType(Of DBText)().Where(Function(t) Not TypeOf t Is AttributeDefinition).Select(Function(t) t.TextString).OrderBy(Function(s) s))
            Assert.Equal({"DV-10", "DV-20"}, oSpace.OfType(Of DBText)().Select(Function(t) t.TextString).Where(Function(s) s.StartsWith("DV-")).OrderBy(Function(s) s))
            Assert.Equal({"SOLID", "SOLID"}, oValve.OfType(Of Hatch)().Select(Function(h) h.PatternName))
            Assert.Empty(oValve.OfType(Of BlockReference)())
            ' The arrow head's hatch (red): white in black and white.
            Assert.Equal(If(sBlackAndWhite = "Yes", 7, 1), oValve.OfType(Of Hatch)().Last().ColorIndex)
            Dim oLayer As LayerTableRecord = oTrans.GetObject(CType(oTrans.GetObject(oOut.LayerTableId, OpenMode.ForRead), LayerTable)("0"), OpenMode.ForRead)
            Assert.Equal(7, oLayer.Color.ColorIndex)
        End Using
        Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oSource As BlockTableRecord = oTrans.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead)
            Assert.Equal(10, oSource.Cast(Of ObjectId)().Count(Function(i) CType(oTrans.GetObject(i, OpenMode.ForRead), Entity).XData IsNot Nothing))
        End Using
    End Sub

    ''' <summary>
    ''' SimplifyDrawingTemp of an imperial drawing: the written drawing is imperial, and the source
    ''' keeps its own settings.
    ''' </summary>
    <Fact>
    Public Sub SimplifyDrawingOfAnImperialDrawingWritesTheUnitToTheNewFile()
        Dim oDoc As Document = OpenSample()
        HyDrawCAD2022_Utility.CUtility.SaveData(New HyDrawCAD2022_Utility.Settings With {.DrawingUnit = HyDrawCAD2022_Utility.Settings.EnumUnitType.Imperial, .ISOPrefix = "K"}, oDoc)
        Dim sOut As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".dwg")
        Console.SetIn(New StringReader("ALL" & vbLf & "No" & vbLf & sOut & vbLf))
        Call New SimplifyDrawing().SimplifyDrawingTemp()
        Assert.Equal("K", HyDrawCAD2022_Utility.CUtility.ReadData(oDoc).ISOPrefix)
        Assert.Equal(HyDrawCAD2022_Utility.Settings.EnumUnitType.Imperial, HyDrawCAD2022_Utility.CUtility.ReadData(Acad.DocumentManager.Open(sOut, True)).DrawingUnit)
    End Sub

    ''' <summary>
    ''' SimplifyDrawingTemp to a folder that does not exist: the save's error is shown, and the
    ''' second pass does not go on to read the file that was not written.
    ''' </summary>
    <Fact>
    Public Sub SimplifyDrawingThatCannotBeSavedShowsTheError()
        OpenSample()
        Dim sOut As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString(), "out.dwg")
        Console.SetIn(New StringReader("ALL" & vbLf & "No" & vbLf & sOut & vbLf))
        Dim oOld As TextWriter = Console.Out, oShown As New StringWriter
        Console.SetOut(oShown)
        Try
            Call New SimplifyDrawing().SimplifyDrawingTemp()
        Finally
            Console.SetOut(oOld)
        End Try
        Assert.Contains("Could not find a part of the path", oShown.ToString())
        Assert.DoesNotContain("Unable to open", oShown.ToString())
    End Sub

    ''' <summary>
    ''' SimplifyDrawingTemp of a drawing with two references of one sub-system (the valve made a
    ''' sub-system, and a copy of it): the simplified drawing is written.
    ''' </summary>
    <Fact>
    Public Sub SimplifyDrawingWithTwoReferencesOfOneSubSystemIsWritten()
        Dim oDoc As Document = OpenSample()
        Dim oValveId As ObjectId = oDoc.Database.GetObjectId(False, New Handle(&H2D), 0)
        Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oSubSystem As New HyDrawSystem.PropertySpec With {.InternalName = "ComponentType", .Value = "SubSystem"}
            Call New HyDrawCAD_InsertSymbol.SymbolProperty(oDoc).UpadatePropertyValueByInternalName(oTrans.GetObject(oValveId, OpenMode.ForWrite), oSubSystem, "InternalProperties")
            oTrans.Commit()
        End Using
        oDoc.Database.DeepCloneObjects(New ObjectIdCollection({oValveId}), oDoc.Database.CurrentSpaceId, New IdMapping, False)
        Dim sOut As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".dwg")
        Console.SetIn(New StringReader("ALL" & vbLf & "Yes" & vbLf & sOut & vbLf))
        Call New SimplifyDrawing().SimplifyDrawingTemp()
        Assert.True(File.Exists(sOut))
    End Sub

    ''' <summary>
    ''' The file version each save choice writes (by its position in the save dialog's list).
    ''' </summary>
    <Theory>
    <InlineData(4, "AC1018", Nothing)>
    <InlineData(10, "AC1018", "dxf")>
    <InlineData(11, "AC1015", "dxf")>
    Public Sub SaveChoiceGivesItsVersion(ByVal iChoice As Integer, ByVal sVersion As String, ByVal sFormat As String)
        Dim oDoc As Document = OpenSample()
        Dim sOut As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Dim oLine As ObjectId = oDoc.Database.GetObjectId(False, New Handle(&H47), 0)
        Call New SimplifyDrawing().CopyReqObjectstoNewSheet(New ObjectIdCollection({oLine}), Tuple.Create(sOut, iChoice))
        Dim oRoot As XElement = XDocument.Load(sOut).Root
        Assert.Equal({sVersion, sFormat}, {CStr(oRoot.Attribute("version")), CStr(oRoot.Attribute("format"))})
    End Sub

End Class
