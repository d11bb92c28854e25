' Checks the program's startup, licence gate, ribbon and drawing-event work by raising the host's
' document and command events directly. The constructor leaves no licence held and gives
' clsRibbonMenu a fresh licence check. OpenSample opens a private copy of the sample schematic and
' starts one HyDrawEventHandler per test instance, and RunCommand wraps each edit in the
' command-start and command-end events the way a typed command would. Dispose uses reflection to
' unhook that handler from every event of the document manager, the documents and their databases,
' so handlers from one test never fire in the next. Handles &H1A and &H1E address the valve and
' the pump of the sample.
Imports System.IO
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD
Imports HyDrawCAD2022_LicenseCheck
Imports HyDrawCAD2022_Utility
Imports Xunit
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application

''' <summary>
''' Part 007's jobs: the start of the whole program through the start program, the licence gate at a
''' command's start, the ribbon command, and the host-event jobs of HyDrawEventHandler on the sample
''' schematic (valve 1A and pump 1E, parts list 22), with commands run as the start program runs them
''' (its licence gate refuses silently here: the commands' work runs just behind it).
''' </summary>
Public Class EntryPointTests
    Implements IDisposable

    ''' <summary>
    ''' One folder above the test assembly's folder. The host executable, the plugins and the sample
    ''' drawing are all located from here.
    ''' </summary>
    Private Shared ReadOnly msBin As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(EntryPointTests).Assembly.Location), ".."))
    ''' <summary>
    ''' Created at most once per test instance, by OpenSample, and unhooked from the events again in
    ''' Dispose.
    ''' </summary>
    Private moHandler As HyDrawEventHandler

    Public Sub New()
        ' No licence is held (the licence-server stand-in refuses): the gate's check returns False.
        HyDrawCAD2022_LicenseCheck.Common.licensing = Nothing
        ' Writes a new CLicenseCheck into the private shared field of clsRibbonMenu, so the gate
        ' does not reuse an instance left by an earlier test.
        GetType(clsRibbonMenu).GetField("CLSLicenseCheck", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, New CLicenseCheck)
    End Sub

    ''' <summary>The event handler stops: its handlers leave the documents' and databases' events.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Event sources: the document manager, plus each open document and its database.
        Dim oSources As New List(Of Object) From {Acad.DocumentManager}
        For Each oDoc As Document In Acad.DocumentManager
            oSources.AddRange({oDoc, oDoc.Database})
        Next
        For Each oSource In oSources
            ' Every non-public instance field of delegate type is taken as an event's backing
            ' store, so the events are found without naming them.
            For Each oField In oSource.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Where(Function(f) GetType([Delegate]).IsAssignableFrom(f.FieldType))
                Dim oEvent = CType(oField.GetValue(oSource), [Delegate])
                ' An event with no subscribers yields an empty list. Only delegates whose target
                ' is a HyDrawEventHandler are removed, and all other subscribers are kept.
                For Each oCall In If(oEvent?.GetInvocationList(), {}).Where(Function(d) TypeOf d.Target Is HyDrawEventHandler)
                    oEvent = [Delegate].Remove(oEvent, oCall)
                Next
                ' Written back even when it has become Nothing, which happens once the last
                ' delegate of the list has been removed.
                oField.SetValue(oSource, oEvent)
            Next
        Next
    End Sub

    ''' <summary>A copy of the sample schematic, the active drawing, with the event handler running.</summary>
    Private Function OpenSample() As Document
        ' A unique temporary name, so each test edits its own copy and the sample file itself is
        ' never changed.
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".dwg")
        File.Copy(Path.Combine(msBin, "..", "006_HyDrawCADObjectsManager", "sample", "schematic.dwg"), sFile)
        ' False opens the copy for writing, because the tests modify it.
        Dim oDoc As Document = Acad.DocumentManager.Open(sFile, False)
        If moHandler Is Nothing Then moHandler = New HyDrawEventHandler
        Return oDoc
    End Function

    ''' <summary>Runs a command as the start program does; the gate's queued cancel is taken back.</summary>
    Private Shared Sub RunCommand(ByVal oDoc As Document, ByVal sName As String, ByVal oWork As Action)
        ' msCommand holds the command name while the start event, the work and the end event run,
        ' and it is cleared afterwards so that later events see no active command.
        oDoc.msCommand = sName
        oDoc.RaiseCommandWillStart(sName)
        ' The start handlers' licence gate refuses here and queues a cancel. Taking it back lets
        ' the work run as if the licence had been granted.
        CommandInput.TakeCancels()
        oWork()
        ' Raised after the work, so the end handlers see the edits the work made.
        oDoc.RaiseCommandEnded(sName)
        oDoc.msCommand = ""
    End Sub

    Private Shared Function Id(ByVal oDoc As Document, ByVal lHandle As Long) As ObjectId
        ' False means no ObjectId is created for a handle that is not in the drawing.
        Return oDoc.Database.GetObjectId(False, New Handle(lHandle), 0)
    End Function

    ''' <summary>The balloons (HyDrawBalloon xdata) of the drawing: symbol handle and centre.</summary>
    Private Shared Function Balloons(ByVal oDoc As Document) As List(Of String)
        Dim oFound As New List(Of String)
        Using oTr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' Scans only the current space, where the balloons are drawn.
            For Each oId As ObjectId In CType(oTr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
                Dim oEnt As Entity = oTr.GetObject(oId, OpenMode.ForRead)
                Dim oData As ResultBuffer = oEnt.GetXDataForApplication("HyDrawBalloon")
                ' Element 0 of the xdata is the registered application name, and element 1 holds
                ' the symbol's handle in decimal (&H1E gives "30"). The entity is cast to Circle
                ' because the tests draw circular balloons.
                If oData IsNot Nothing Then oFound.Add(oData.AsArray()(1).Value & "@" & CType(oEnt, Circle).Center.X & "," & CType(oEnt, Circle).Center.Y)
            Next
        End Using
        Return oFound
    End Function

    Private Shared Sub Transform(ByVal oDoc As Document, ByVal oId As ObjectId, ByVal oMatrix As Matrix3d)
        Using oTr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' Each transform gets its own transaction, committed at once, so each edit is a
            ' separate database modification.
            CType(oTr.GetObject(oId, OpenMode.ForWrite), Entity).TransformBy(oMatrix)
            oTr.Commit()
        End Using
    End Sub

    ''' <summary>Runs work while a timer closes each modal window it opens; gives their class names.</summary>
    Private Shared Function Dialogs(ByVal work As Action) As List(Of String)
        Dim oShown As New List(Of String)
        ' A Windows Forms timer ticks only while a message loop runs. While work is blocked in a
        ' modal dialog's loop, the ticks come from that loop, and so the dialog can be closed from
        ' here.
        Using oTimer As New Timer With {.Interval = 100}
            AddHandler oTimer.Tick, Sub()
                                        ' Only modal windows are recorded and closed, so forms
                                        ' that are shown without blocking are left alone.
                                        For Each oForm As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                            oShown.Add(oForm.GetType().Name)
                                            oForm.Close()
                                        Next
                                    End Sub
            oTimer.Start()
            work()
        End Using
        Return oShown
    End Function

    <Fact>
    Public Sub TheStartProgramStartsTheWholeProgramAndEndsItAtQuit()
        ' Starts the host under mono with the plugins folder as its argument, and redirects both
        ' input and output so the test can drive it.
        Dim oStart As New ProcessStartInfo("mono", """" & Path.Combine(msBin, "host", "acad.exe") & """ """ & Path.Combine(msBin, "plugins") & """") With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        ' MONO_IOMAP=all lets mono resolve Windows-style paths whose case or separators differ
        ' from the files on disk.
        oStart.EnvironmentVariables("MONO_IOMAP") = "all"
        Using oHost As Process = Process.Start(oStart)
            ' QUIT is written before the output is read: ReadToEnd returns only when the host
            ' closes its output, which it does when it ends.
            oHost.StandardInput.WriteLine("QUIT")
            Dim sOutput As String = oHost.StandardOutput.ReadToEnd()
            Assert.True(oHost.WaitForExit(60000))
            ' Each of the five modules must report that it loaded, and "failed" must appear
            ' nowhere in the output.
            For Each sModule In {"HyDrawCAD.dll", "HyDrawCAD Connections.dll", "HyDrawCAD DesignNote.dll", "HyDrawCAD TitleBlock.dll", "HyDrawCAD AutoUpadatePartList.dll"}
                Assert.Contains("Loaded " & sModule, sOutput)
            Next
            Assert.DoesNotContain("failed", sOutput)
        End Using
    End Sub

    <Fact>
    Public Sub TheGateCancelsATypedCommandWithTheOptionsDialogAndLetsQuitPass()
        Dim oDoc As Document = OpenSample()
        Dim oUtil As New CUtility
        ' The stored licence type is blanked for this test and restored in Finally, so other tests
        ' see the original value.
        Dim sSaved As String = oUtil.LicenseType
        oUtil.LicenseType = ""
        Try
            Dim oCancelled As New List(Of Boolean)
            Dim oShown As List(Of String) = Dialogs(
                Sub()
                    ' With no licence type set, the check opens the LicenseOptionsHyDraw dialog,
                    ' which Dialogs closes.
                    Call New CLicenseCheck().CheckIfLicenseIsAlreadyExists(HyDrawLicenseManagerSettings.ClsCommonLicensing.oLicenseType)
                    For Each sCommand In {"COPY", "QUIT"}
                        oDoc.RaiseCommandWillStart(sCommand)
                        ' TakeCancels reports whether the start handlers queued a cancel: COPY
                        ' gives True and QUIT gives False.
                        oCancelled.Add(CommandInput.TakeCancels())
                    Next
                End Sub)
            Assert.Equal({True, False}, oCancelled)
            Assert.Equal({"LicenseOptionsHyDraw"}, oShown)
        Finally
            oUtil.LicenseType = sSaved
        End Try
    End Sub

    <Fact>
    Public Sub AccessRibbonPutsTheSettingsLaunchersOnTheHomeTab()
        OpenSample()
        ' Loads the program's menu file so that the HyDrawHome tab exists before the ribbon is
        ' changed.
        AcadApp.LoadPartialMenu(Path.Combine(msBin, "plugins", "HyDrawCAD.cuix"))
        Autodesk.Windows.ComponentManager.CreateRibbon()
        Call New clsRibbonMenu().ChangeRibbonAtRuntime()
        Dim oHome = Autodesk.Windows.ComponentManager.Ribbon.Tabs.First(Function(t) t.Name = "HyDrawHome")
        ' The launchers of panels 0 and 4 of the home tab carry the settings commands as their
        ' CommandParameter.
        Dim oLaunchers = {0, 4}.Select(Function(i) oHome.Panels(i).Source.DialogLauncher).ToList()
        Assert.Equal({"ConfigCon", "ConfigERP"}, oLaunchers.Select(Function(b) CStr(b.CommandParameter)))
        oLaunchers(0).CommandHandler.Execute(oLaunchers(0))
        ' Running the first launcher puts "ConfigCon" on the command input as the next line.
        Assert.Equal("ConfigCon", CommandInput.NextLine())
    End Sub

    <Fact>
    Public Sub ANewDrawingGetsTheIsoLayersTheirSettingsAndTheRegisteredApplication()
        OpenSample()
        ' OpenSample has already started the handler, so this new empty drawing is created while
        ' it listens.
        Dim oDoc As Document = Acad.DocumentManager.Add("")
        Using oTr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oLayers As LayerTable = oTr.GetObject(oDoc.Database.LayerTableId, OpenMode.ForRead)
            Dim oPressure As LayerTableRecord = oTr.GetObject(oLayers("ISO_LIN_PRE"), OpenMode.ForRead)
            ' Colour index 30 on the pressure layer, together with HyDrawLayerSettings xdata on
            ' that layer.
            Assert.Equal(30, oPressure.Color.ColorIndex)
            Assert.NotNull(oPressure.GetXDataForApplication("HyDrawLayerSettings"))
            Assert.True({"ISO_LIN_RES", "ISO_LIN_CON", "ISO_LIN_DRA", "ISO_LIN_WOR"}.All(Function(s) oLayers.Has(s)))
            Assert.True(CType(oTr.GetObject(oDoc.Database.RegAppTableId, OpenMode.ForRead), RegAppTable).Has("QuickManifoldsProperties"))
        End Using
    End Sub

    <Fact>
    Public Sub TheIsoLayersKeepTheirColoursInTheSavedDrawing()
        OpenSample()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".dwg")
        ' A new drawing that received the layers is saved and reopened, to check that the colours
        ' 30, 140 and 70 persist in the file.
        Acad.DocumentManager.Add("").Database.SaveAs(sFile, DwgVersion.Current)
        Dim oDoc As Document = Acad.DocumentManager.Open(sFile, False)
        Using oTr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oLayers As LayerTable = oTr.GetObject(oDoc.Database.LayerTableId, OpenMode.ForRead)
            Assert.Equal({30, 140, 70}, {"ISO_LIN_PRE", "ISO_LIN_RES", "ISO_LIN_WOR"}.Select(Function(s) CInt(CType(oTr.GetObject(oLayers(s), OpenMode.ForRead), LayerTableRecord).Color.ColorIndex)))
        End Using
    End Sub

    <Fact>
    Public Sub AnOldDrawingOpensTheUpdateMessage()
        OpenSample()
        ' A database with a default drawing that is not tied to a document, built and saved
        ' outside the host's document list.
        Dim oOld As New Database(True, False)
        Using oTr As Transaction = oOld.TransactionManager.StartTransaction()
            Dim oLine As New Polyline
            oLine.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
            oLine.AddVertexAt(1, New Point2d(10, 0), 0, 0, 0)
            CType(oTr.GetObject(oOld.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oLine)
            oTr.AddNewlyCreatedDBObject(oLine, True)
            oLine.CreateExtensionDictionary()
            ' Group code 1004 is a DXF binary chunk. It holds the UTF-8 bytes of the XML, which
            ' has an empty InternalProperties element.
            Dim oData As New Xrecord With {.Data = New ResultBuffer(New TypedValue(1004, Text.Encoding.UTF8.GetBytes("<HyDraw><InternalProperties/></HyDraw>")))}
            CType(oTr.GetObject(oLine.ExtensionDictionary, OpenMode.ForWrite), DBDictionary).SetAt("VESTHyDraw", oData)
            oTr.AddNewlyCreatedDBObject(oData, True)
            oTr.Commit()
        End Using
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".dwg")
        oOld.SaveAs(sFile, DwgVersion.Current)
        ' Opening the saved file is expected to show exactly one modal dialog, FUpdateMessage.
        Assert.Equal({"FUpdateMessage"}, Dialogs(Sub() Acad.DocumentManager.Open(sFile, False)))
    End Sub

    ''' <summary>
    ''' A symbol session (EDITSYMBOL recorded an edit of a symbol): -BEDIT with the symbol of scale 2
    ''' picked scales the block's contents by 2, BCLOSE scales them back and ends the session.
    ''' </summary>
    <Fact>
    Public Sub BlockEditorScalesTheSymbolAndBCloseEndsTheSession()
        Dim oDoc As Document = OpenSample()
        ' Scales the valve reference by 2 about (20, 20), so the reference has scale 2 when the
        ' block editor opens.
        Transform(oDoc, Id(oDoc, &H1A), Matrix3d.Scaling(2, New Point3d(20, 20, 0)))
        Dim oNod As DBObject
        Using oTr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            oNod = oTr.GetObject(oDoc.Database.NamedObjectsDictionaryId, OpenMode.ForWrite)
            oNod.CreateExtensionDictionary()
            ' An AddEditType record of eight text values is stored in the extension dictionary of
            ' the named objects dictionary.
            Dim oRecord As New Xrecord With {.Data = New ResultBuffer({"26", "3", "COMPONENT", "HYDRAULIC", "False", "0", "", "3"}.Select(Function(s) New TypedValue(1, s)).ToArray())}
            CType(oTr.GetObject(oNod.ExtensionDictionary, OpenMode.ForWrite), DBDictionary).SetAt("AddEditType", oRecord)
            oTr.AddNewlyCreatedDBObject(oRecord, True)
            oTr.Commit()
        End Using
        ' The largest X of the polylines in the valve's block definition, which shows whether the
        ' definition's contents were scaled.
        Dim oExtents As Func(Of Double) = Function()
                                               Using oTr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
                                                   Dim oValve As BlockTableRecord = oTr.GetObject(CType(oTr.GetObject(Id(oDoc, &H1A), OpenMode.ForRead), BlockReference).BlockTableRecord, OpenMode.ForRead)
                                                   Return oValve.Cast(Of ObjectId).Select(Function(i) CType(oTr.GetObject(i, OpenMode.ForRead), Entity)).OfType(Of Polyline).Max(Function(p) p.GeometricExtents.MaxPoint.X)
                                               End Using
                                           End Function
        Dim dBefore As Double = oExtents()
        RunCommand(oDoc, "EDITSYMBOL", Sub() oDoc.Editor.SetImpliedSelection({Id(oDoc, &H1A)}))
        RunCommand(oDoc, "-BEDIT", Sub() oDoc.OpenBlockEditor("Valve"))
        ' The definition's contents are doubled while the editor is open, compared to 6 decimal
        ' places.
        Assert.Equal(2 * dBefore, oExtents(), 6)
        CommandInput.TakeCancels()
        ' Clears any cancels and queued command lines left from the session before BCLOSE runs.
        While CommandInput.HasPending : CommandInput.NextLine() : End While
        RunCommand(oDoc, "BCLOSE", Sub() oDoc.CloseBlockEditor())
        Assert.Equal(dBefore, oExtents(), 6)
        ' An empty name no longer counts as open for editing, so the session has ended.
        Assert.False(PublicModule.IsOpenForEditing(""))
    End Sub

    ''' <summary>
    ''' COPY of a symbol with its balloon: the copied balloon (still naming the source) is erased, and
    ''' the copy gets a block definition of its own.
    ''' </summary>
    <Fact>
    Public Sub CopyErasesTheCopiedBalloonAndGivesTheCopyItsOwnDefinition()
        Dim oDoc As Document = OpenSample()
        ' Draws one circular balloon for the valve.
        Call New HyDrawCAD_InsertSymbol.SymbolProperty(oDoc).DrawBalloon(Id(oDoc, &H1A), Settings.EnumBalloonType.Circle, False)
        Dim sBalloon As String = Balloons(oDoc).Single()
        ' The selection is the valve plus every balloon in the current space, as a COPY of the
        ' symbol together with its balloon would pick them.
        Dim oPicked As New ObjectIdCollection({Id(oDoc, &H1A)})
        Using oTr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            For Each oId As ObjectId In CType(oTr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
                If CType(oTr.GetObject(oId, OpenMode.ForRead), Entity).GetXDataForApplication("HyDrawBalloon") IsNot Nothing Then oPicked.Add(oId)
            Next
        End Using
        Dim oMap As New IdMapping
        ' The clone fills oMap, which later gives the copied valve's id from the original's id.
        RunCommand(oDoc, "COPY", Sub() oDoc.Database.DeepCloneObjects(oPicked, oDoc.Database.CurrentSpaceId, oMap, False))
        Assert.Equal({sBalloon}, Balloons(oDoc))
        Using oTr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oCopy As BlockReference = oTr.GetObject(oMap(Id(oDoc, &H1A)).Value, OpenMode.ForRead)
            ' The copied reference points to a block definition whose name is a GUID, not the
            ' original's name.
            Assert.True(Guid.TryParse(CType(oTr.GetObject(oCopy.BlockTableRecord, OpenMode.ForRead), BlockTableRecord).Name, Nothing))
        End Using
    End Sub

    <Fact>
    Public Sub MoveTakesTheBalloonAlongLeavesNoCopyAndEraseRemovesIt()
        Dim oDoc As Document = OpenSample()
        Call New HyDrawCAD_InsertSymbol.SymbolProperty(oDoc).DrawBalloon(Id(oDoc, &H1E), Settings.EnumBalloonType.Circle, False)
        Dim sBefore As String = Balloons(oDoc).Single()
        RunCommand(oDoc, "MOVE", Sub() Transform(oDoc, Id(oDoc, &H1E), Matrix3d.Displacement(New Vector3d(5, 10, 0))))
        ' The balloon's centre before the move, taken from the "handle@x,y" text.
        Dim aCentre = sBefore.Split("@"c)(1).Split(","c).Select(Function(s) CDbl(s)).ToArray()
        ' After a displacement of (5, 10), the balloon of handle 30 (the pump, &H1E) lies at its
        ' old centre plus (5, 10).
        Assert.Equal({"30@" & (aCentre(0) + 5) & "," & (aCentre(1) + 10)}, Balloons(oDoc))
        ' The clone that re-checks the connections at the old position is gone again: two symbols.
        Using oTr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' Counts the entities that carry VESTHyDraw xdata. Only the valve and the pump may
            ' remain.
            Assert.Equal(2, CType(oTr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().Count(Function(i) CType(oTr.GetObject(i, OpenMode.ForRead), Entity).GetXDataForApplication("VESTHyDraw") IsNot Nothing))
        End Using
        RunCommand(oDoc, "ERASE", Sub()
                                      Using oTr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
                                          ' Erasing the pump inside ERASE must remove its balloon
                                          ' as well.
                                          oTr.GetObject(Id(oDoc, &H1E), OpenMode.ForWrite).Erase()
                                          oTr.Commit()
                                      End Using
                                  End Sub)
        Assert.Empty(Balloons(oDoc))
    End Sub

    ''' <summary>
    ''' REFRESHPROPS (which detaches the database handlers while it runs) and MOVE, both cancelled:
    ''' a MOVE after them still takes the balloon along, and leaves no open-for-modify handler behind.
    ''' </summary>
    <Fact>
    Public Sub CancelledCommandsLeaveTheEditsTrackedAndNoHandlerBehind()
        Dim oDoc As Document = OpenSample()
        Call New HyDrawCAD_InsertSymbol.SymbolProperty(oDoc).DrawBalloon(Id(oDoc, &H1E), Settings.EnumBalloonType.Circle, False)
        Dim aCentre = Balloons(oDoc).Single().Split("@"c)(1).Split(","c).Select(Function(s) CDbl(s)).ToArray()
        ' Each command is started and cancelled without any work, so only the start and cancel
        ' handlers run.
        For Each sName As String In {"REFRESHPROPS", "MOVE"}
            oDoc.msCommand = sName
            oDoc.RaiseCommandWillStart(sName)
            CommandInput.TakeCancels()
            oDoc.RaiseCommandCancelled(sName)
            oDoc.msCommand = ""
        Next
        ' A normal MOVE after the two cancelled commands must still carry the balloon by (5, 10).
        RunCommand(oDoc, "MOVE", Sub() Transform(oDoc, Id(oDoc, &H1E), Matrix3d.Displacement(New Vector3d(5, 10, 0))))
        Assert.Equal({"30@" & (aCentre(0) + 5) & "," & (aCentre(1) + 10)}, Balloons(oDoc))
        ' Reads the backing field of the ObjectOpenedForModify event directly, to list the
        ' handlers still attached to it.
        Dim oEvent = CType(GetType(Database).GetField("ObjectOpenedForModifyEvent", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oDoc.Database), [Delegate])
        Assert.DoesNotContain(If(oEvent?.GetInvocationList(), {}), Function(d) TypeOf d.Target Is HyDrawEventHandler)
    End Sub

    ''' <summary>
    ''' MOVE of a plain MText together with a connection line's display text that lies across the
    ''' line: the display text gets its mask.
    ''' </summary>
    <Fact>
    Public Sub MovingAPlainTextWithADisplayTextMasksTheDisplayText()
        Dim oDoc As Document = OpenSample()
        Dim aTexts(1) As ObjectId
        Using oTr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oSpace As BlockTableRecord = oTr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite)
            Dim oLine As New Polyline
            ' A vertical line at x = 300, from y = 0 to y = 100.
            oLine.AddVertexAt(0, New Point2d(300, 0), 0, 0, 0)
            oLine.AddVertexAt(1, New Point2d(300, 100), 0, 0, 0)
            oSpace.AppendEntity(oLine)
            oTr.AddNewlyCreatedDBObject(oLine, True)
            For i As Integer = 0 To 1
                ' i = 0 places "P0" at x = 390, clear of the line. i = 1 places "P1" at x = 290
                ' with width 20, so it spans x = 290 to 310 across the line.
                Dim oText As New MText With {.Contents = "P" & i, .Location = New Point3d(290 + 100 * (1 - i), 50, 0), .TextHeight = 2.5, .Width = 20}
                aTexts(i) = oSpace.AppendEntity(oText)
                oTr.AddNewlyCreatedDBObject(oText, True)
            Next
            ' Only "P1" becomes the line's display text. "P0" stays a plain MText.
            Call New HyDrawCAD_Connections.ConnectionProperties(oDoc).AddConXdataToDisplayText(oTr, oTr.GetObject(aTexts(1), OpenMode.ForWrite), oLine)
            oTr.Commit()
        End Using
        RunCommand(oDoc, "MOVE", Sub()
                                     For Each oId As ObjectId In aTexts
                                         ' Both texts are shifted by 1 in x within the same MOVE.
                                         Transform(oDoc, oId, Matrix3d.Displacement(New Vector3d(1, 0, 0)))
                                     Next
                                 End Sub)
        Using oTr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' The display text that lies across the line ends with its background fill on.
            Assert.True(CType(oTr.GetObject(aTexts(1), OpenMode.ForRead), MText).BackgroundFill)
        End Using
    End Sub

    ''' <summary>
    ''' A MIRROR that leaves a display text of a connection line, then a PASTECLIP of the valve: the
    ''' paste keeps that text.
    ''' </summary>
    <Fact>
    Public Sub PasteKeepsTheDisplayTextOfAnEarlierMirror()
        Dim oDoc As Document = OpenSample()
        ' Created before the command, so its ObjectId can still be checked after the paste.
        Dim oText As New MText With {.Contents = "P1", .Location = New Point3d(300, 50, 0), .TextHeight = 2.5}
        RunCommand(oDoc, "MIRROR", Sub()
                                       Using oTr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
                                           Dim oSpace As BlockTableRecord = oTr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite)
                                           Dim oLine As New Polyline
                                           oLine.AddVertexAt(0, New Point2d(300, 0), 0, 0, 0)
                                           oLine.AddVertexAt(1, New Point2d(300, 100), 0, 0, 0)
                                           ' The text at (300, 50) sits on the line, and both are
                                           ' added in one transaction.
                                           For Each oEntity As Entity In {oLine, oText}
                                               oSpace.AppendEntity(oEntity)
                                               oTr.AddNewlyCreatedDBObject(oEntity, True)
                                           Next
                                           Call New HyDrawCAD_Connections.ConnectionProperties(oDoc).AddConXdataToDisplayText(oTr, oText, oLine)
                                           oTr.Commit()
                                       End Using
                                   End Sub)
        ' Pastes a clone of the valve. The earlier display text must not be erased by it.
        RunCommand(oDoc, "PASTECLIP", Sub() oDoc.Database.DeepCloneObjects(New ObjectIdCollection({Id(oDoc, &H1A)}), oDoc.Database.CurrentSpaceId, New IdMapping, False))
        Assert.False(oText.ObjectId.IsErased)
    End Sub

    ''' <summary>
    ''' MOVE of the valve and the pump together: the design-note icon of each (linked by the xdata
    ''' DesignNoteIconToEntity) follows its own symbol's move.
    ''' </summary>
    <Fact>
    Public Sub MovingTwoSymbolsTakesEachDesignNoteAlong()
        Dim oDoc As Document = OpenSample()
        Dim aIcons(1) As ObjectId
        Using oTr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oApps As RegAppTable = oTr.GetObject(oDoc.Database.RegAppTableId, OpenMode.ForWrite)
            ' The icon link application is registered before any entity is given xdata under its
            ' name.
            Dim oApp As New RegAppTableRecord With {.Name = HyDrawCAD_DesignNote.HelperClass.IconLinkAppName}
            oApps.Add(oApp)
            oTr.AddNewlyCreatedDBObject(oApp, True)
            Dim oSpace As BlockTableRecord = oTr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite)
            For i As Integer = 0 To 1
                ' Icon 0 at (100, 0) and icon 1 at (100, 100).
                Dim oIcon As New Circle With {.Center = New Point3d(100, 100 * i, 0), .Radius = 1}
                aIcons(i) = oSpace.AppendEntity(oIcon)
                oTr.AddNewlyCreatedDBObject(oIcon, True)
                ' The valve's xdata points to icon 0 and the pump's to icon 1, each by the icon's
                ' handle as text.
                oTr.GetObject(Id(oDoc, {&H1A, &H1E}(i)), OpenMode.ForWrite).XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, HyDrawCAD_DesignNote.HelperClass.IconLinkAppName), New TypedValue(DxfCode.ExtendedDataAsciiString, oIcon.Handle.Value.ToString()))
            Next
            oTr.Commit()
        End Using
        RunCommand(oDoc, "MOVE", Sub()
                                     Transform(oDoc, Id(oDoc, &H1A), Matrix3d.Displacement(New Vector3d(5, 10, 0)))
                                     Transform(oDoc, Id(oDoc, &H1E), Matrix3d.Displacement(New Vector3d(5, 10, 0)))
                                 End Sub)
        Using oTr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' Each icon moved by its own symbol's (5, 10): (100, 0) becomes (105, 10) and (100,
            ' 100) becomes (105, 110).
            Assert.Equal({New Point3d(105, 10, 0), New Point3d(105, 110, 0)}, aIcons.Select(Function(i) CType(oTr.GetObject(i, OpenMode.ForRead), Circle).Center))
        End Using
    End Sub

    ''' <summary>
    ''' COPY of two envelopes with their item ID texts, moved down by 100: each copy gets its new item
    ''' ID text where its own copied text went.
    ''' </summary>
    <Fact>
    Public Sub CopyOfTwoEnvelopesPlacesEachNewItemIDAtItsOwnCopiedText()
        Dim oDoc As Document = OpenSample()
        Dim oProps As New HyDrawCAD_InsertSymbol.SymbolProperty(oDoc)
        oProps.UpdateDrawing()
        Dim oPicked As New ObjectIdCollection
        Using oTr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oSpace As BlockTableRecord = oTr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite)
            For i As Integer = 0 To 1
                Dim oEnv As New Polyline
                ' Envelope i runs from (100i, 0) to (100i + 50, 30).
                oEnv.AddVertexAt(0, New Point2d(100 * i, 0), 0, 0, 0)
                oEnv.AddVertexAt(1, New Point2d(100 * i + 50, 30), 0, 0, 0)
                oSpace.AppendEntity(oEnv)
                oTr.AddNewlyCreatedDBObject(oEnv, True)
                ' The VESTHyDrawEnv xdata marks the polyline as an envelope.
                oEnv.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawEnv"))
                ' Adds a visible item ID text with value 5 + i and returns its handle as a string.
                ' The next line records that handle on the envelope.
                Dim sText As String = oProps.AddEnvelopeOtherDisplayText(oTr, oEnv, New HyDrawSystem.PropertySpec("ItemID", "Item ID") With {.Value = CStr(5 + i), .Visible = True}, 2.5)
                oProps.AddEnvelopeDisplayTextHandle(oEnv, "ItemID", sText)
                ' The text is moved to (100i + 10, 40), away from where it was placed, so its own
                ' position has to be kept on copy.
                CType(oTr.GetObject(Id(oDoc, CLng(sText)), OpenMode.ForWrite), DBText).Position = New Point3d(100 * i + 10, 40, 0)
                oPicked.Add(oEnv.ObjectId)
                ' Each envelope is followed by its text, so indexes 0 and 2 of oPicked are the
                ' envelopes.
                oPicked.Add(Id(oDoc, CLng(sText)))
            Next
            oTr.Commit()
        End Using
        Dim oMap As New IdMapping
        RunCommand(oDoc, "COPY", Sub()
                                     oDoc.Database.DeepCloneObjects(oPicked, oDoc.Database.CurrentSpaceId, oMap, False)
                                     For Each oId As ObjectId In oPicked
                                         ' Every copy is moved down by 100 after the clone.
                                         Transform(oDoc, oMap(oId).Value, Matrix3d.Displacement(New Vector3d(0, -100, 0)))
                                     Next
                                 End Sub)
        Using oTr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' Reads element 1 of each copied envelope's display-text handles. Its text must sit at
            ' the copied text's position: 40 − 100 = −60, so (10, −60) and (110, −60).
            Assert.Equal({New Point3d(10, -60, 0), New Point3d(110, -60, 0)}, {0, 2}.Select(Function(i) CType(oTr.GetObject(Id(oDoc, CLng(oProps.GetEnvDisplayTextHandles(oTr.GetObject(oMap(oPicked(i)).Value, OpenMode.ForRead))(1))), OpenMode.ForRead), DBText).Position))
        End Using
    End Sub

    <Fact>
    Public Sub ExplodeRestoresMirrText()
        Dim oDoc As Document = OpenSample()
        ' MIRRTEXT starts at 0. EXPLODE sets it to 1 for the command and returns it to 0
        ' afterwards.
        Acad.SetSystemVariable("MIRRTEXT", 0)
        Dim iDuring As Integer
        RunCommand(oDoc, "EXPLODE", Sub()
                                        iDuring = CInt(Acad.GetSystemVariable("MIRRTEXT"))
                                        Using oTr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
                                            Dim oValve As BlockReference = oTr.GetObject(Id(oDoc, &H1A), OpenMode.ForWrite)
                                            ' The owning space is opened for write before the
                                            ' explode adds the pieces to it.
                                            oTr.GetObject(oValve.OwnerId, OpenMode.ForWrite)
                                            oValve.ExplodeToOwnerSpace()
                                            oValve.Erase()
                                            oTr.Commit()
                                        End Using
                                    End Sub)
        Assert.Equal({1, 0}, {iDuring, CInt(Acad.GetSystemVariable("MIRRTEXT"))})
    End Sub

    <Fact>
    Public Sub PickingASymbolAttachesItsContextMenuAndAnEmptySelectionDetachesIt()
        Dim oDoc As Document = OpenSample()
        ' Picking the valve adds the "HyDraw Symbol" object context menu.
        oDoc.Editor.SetImpliedSelection({Id(oDoc, &H1A)})
        Assert.Contains("HyDraw Symbol", AcadApp.ObjectContextMenuExtensions.Select(Function(m) m.Title))
        ' An empty selection removes every object context menu extension.
        oDoc.Editor.SetImpliedSelection(New ObjectId() {})
        Assert.Empty(AcadApp.ObjectContextMenuExtensions)
    End Sub

End Class
