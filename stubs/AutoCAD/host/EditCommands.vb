' The host's own editing commands that the plug-in's handlers wait for: COPY, MOVE, ERASE, MIRROR and
' INSERT. Each prompts like the host on the typed input, changes the database in a transaction (so the
' database raises ObjectAppended, ObjectModified and ObjectErased as the host does) and runs between
' the start program's CommandWillStart and CommandEnded (CommandCancelled on ^C).

Imports System.Globalization
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Partial Friend NotInheritable Class EditCommands

    Private Sub New()
    End Sub

    Friend Shared Sub Run(ByVal sName As String, ByVal oDoc As Document, Optional ByVal sArgument As String = "")
        Try
            Select Case sName
                Case "COPY" : Copy(oDoc)
                Case "MOVE" : Move(oDoc)
                Case "ERASE" : [Erase](oDoc)
                Case "MIRROR" : Mirror(oDoc)
                Case "INSERT" : Insert(oDoc)
                Case "EXPLODE" : Explode(oDoc)
                Case "-BEDIT" : BlockEdit(oDoc, sArgument)
                Case "BCLOSE" : BlockClose(oDoc)
                Case "-LAYER" : Layer(oDoc)
            End Select
        Finally
            oDoc.Editor.SetImpliedSelection(New ObjectId() {})
        End Try
    End Sub

    ' ---- prompts ----

    ''' <summary>One typed answer; ^C (or the end of input) cancels the command.</summary>
    Private Shared Function Ask(ByVal sPrompt As String) As String
        Console.Write(Environment.NewLine & sPrompt)
        Dim s = CommandInput.NextLine()
        If s Is Nothing OrElse s = CommandInput.CancelItem OrElse s.Trim().ToUpperInvariant() = "^C" Then
            Console.WriteLine("*Cancel*")
            Throw New OperationCanceledException()
        End If
        Console.WriteLine(s)
        Return s.Trim()
    End Function

    ''' <summary>A number; Enter gives the default.</summary>
    Private Shared Function AskNumber(ByVal sPrompt As String, ByVal dDefault As Double) As Double
        While True
            Dim s = Ask(sPrompt)
            If s = "" Then Return dDefault
            Dim d As Double
            If Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
            Console.Write("Requires numeric value.")
        End While
        Return dDefault
    End Function

    ''' <summary>A point, or a keyword (its name in sKeyword), or Nothing for Enter when allowed.</summary>
    Private Shared Function AskPoint(ByVal oEd As Editor, ByVal sMessage As String, ByVal bAllowNone As Boolean,
                                     ByRef sKeyword As String, ParamArray asKeywords As String()) As Point3d?
        Dim o As New PromptPointOptions(sMessage) With {.AllowNone = bAllowNone}
        For Each k In asKeywords
            o.Keywords.Add(k)
        Next
        If asKeywords.Length > 0 Then o.Keywords.Default = asKeywords(0)
        Dim r = oEd.GetPoint(o)
        sKeyword = r.StringResult
        Select Case r.Status
            Case PromptStatus.OK : Return r.Value
            Case PromptStatus.Cancel : Throw New OperationCanceledException()
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>The pick-first objects, else those selected at the prompt (none: the command ends).</summary>
    Private Shared Function SelectObjects(ByVal oEd As Editor) As ObjectId()
        Dim r = oEd.SelectImplied()
        If r.Status = PromptStatus.OK Then Return r.Value.GetObjectIds()
        r = oEd.GetSelection(New PromptSelectionOptions())
        If r.Status = PromptStatus.Cancel Then Throw New OperationCanceledException()
        Return If(r.Status = PromptStatus.OK, r.Value.GetObjectIds(), New ObjectId() {})
    End Function

    ' ---- the database work ----

    ''' <summary>Copies the entities into their space (appended events), then moves the copies by the matrix.</summary>
    Private Shared Function CopyAll(ByVal oDb As Database, ByVal ids As ObjectId(), ByVal m As Matrix3d) As ObjectId()
        Dim oMap As New IdMapping
        oDb.DeepCloneObjects(New ObjectIdCollection(ids), oDb.CurrentSpaceId, oMap, False)
        Dim aCopies = ids.Where(Function(i) oMap.Contains(i)).Select(Function(i) oMap(i).Value).ToArray()
        TransformAll(oDb, aCopies, m, False)
        Return aCopies
    End Function

    ''' <summary>
    ''' Transforms the entities in one transaction (modified events at its end). For a mirror with
    ''' MIRRTEXT 0, texts and attributes read the right way round again, in the mirrored place.
    ''' </summary>
    Private Shared Sub TransformAll(ByVal oDb As Database, ByVal ids As IEnumerable(Of ObjectId), ByVal m As Matrix3d, ByVal bReadable As Boolean)
        Using oTr = oDb.TransactionManager.StartTransaction()
            For Each id In ids
                Dim e = CType(oTr.GetObject(id, OpenMode.ForWrite), Entity)
                Dim oTexts As New List(Of Entity)
                If bReadable Then
                    If TypeOf e Is DBText OrElse TypeOf e Is MText Then oTexts.Add(e)
                    Dim oRef = TryCast(e, BlockReference)
                    If oRef IsNot Nothing Then oTexts.AddRange(oRef.Attributes.Where(Function(a) Not a.IsErased).Select(Function(a) CType(oTr.GetObject(a, OpenMode.ForWrite), Entity)))
                End If
                Dim oBefore = oTexts.Select(Function(t) Tuple.Create(Centre(t), If(TypeOf t Is MText, CType(t, MText).Rotation, CType(t, DBText).Rotation))).ToList()
                e.TransformBy(m)
                For i = 0 To oTexts.Count - 1
                    Readable(oTexts(i), m, oBefore(i).Item1, oBefore(i).Item2)
                Next
            Next
            oTr.Commit()
        End Using
    End Sub

    Private Shared Function Centre(ByVal e As Entity) As Point3d
        Dim b = e.GeometricExtents
        Return New Point3d((b.MinPoint.X + b.MaxPoint.X) / 2, (b.MinPoint.Y + b.MaxPoint.Y) / 2, (b.MinPoint.Z + b.MaxPoint.Z) / 2)
    End Function

    ''' <summary>
    ''' A mirrored text made readable: of its mirrored reading and upward directions, the one nearer
    ''' the mirror's normal is turned back, the mirror flags stay as before, and the text's centre is
    ''' the mirrored centre.
    ''' </summary>
    Private Shared Sub Readable(ByVal t As Entity, ByVal m As Matrix3d, ByVal oCentre As Point3d, ByVal dRotation As Double)
        Dim u = m.ApplyVector(New Vector3d(Math.Cos(dRotation), Math.Sin(dRotation), 0))
        Dim v = m.ApplyVector(New Vector3d(-Math.Sin(dRotation), Math.Cos(dRotation), 0))
        ' The mirror's normal: the way an axis moves under the mirror (the X axis, or the Y axis when X lies on the line).
        Dim a = m.ApplyVector(New Vector3d(1, 0, 0))
        Dim n = New Vector3d(a.X - 1, a.Y, 0)
        If n.Length < 0.000000001 Then a = m.ApplyVector(New Vector3d(0, 1, 0)) : n = New Vector3d(a.X, a.Y - 1, 0)
        If Math.Abs(Dot(u, n)) >= Math.Abs(Dot(v, n)) Then u = -u
        Dim dAngle = BlockReference.Angle(u.X, u.Y)
        Dim oText = TryCast(t, DBText)
        If oText IsNot Nothing Then
            oText.Rotation = dAngle
            oText.IsMirroredInX = Not oText.IsMirroredInX
        Else
            CType(t, MText).Rotation = dAngle
        End If
        Dim d = Centre(t).GetVectorTo(oCentre.TransformBy(m))
        If oText IsNot Nothing Then
            oText.Position += d
            oText.AlignmentPoint += d
        Else
            CType(t, MText).Location += d
        End If
    End Sub

    Private Shared Function Dot(ByVal a As Vector3d, ByVal b As Vector3d) As Double
        Return a.X * b.X + a.Y * b.Y + a.Z * b.Z
    End Function

    ' ---- the commands ----

    ''' <summary>COPY: objects, base point (or a displacement), then second points until Enter.</summary>
    Private Shared Sub Copy(ByVal oDoc As Document)
        Dim ids = SelectObjects(oDoc.Editor)
        If ids.Length = 0 Then Return
        Dim sKey As String = Nothing
        Dim oBase = AskPoint(oDoc.Editor, "Specify base point or", False, sKey, "Displacement")
        If Not oBase.HasValue Then
            Dim oDisp = AskPoint(oDoc.Editor, "Specify displacement <0,0,0>", True, sKey)
            If oDisp.HasValue Then CopyAll(oDoc.Database, ids, Matrix3d.Displacement(Point3d.Origin.GetVectorTo(oDisp.Value)))
            Return
        End If
        Dim oSecond = AskPoint(oDoc.Editor, "Specify second point or <use first point as displacement>", True, sKey)
        Dim v = If(oSecond.HasValue, oBase.Value.GetVectorTo(oSecond.Value), Point3d.Origin.GetVectorTo(oBase.Value))
        CopyAll(oDoc.Database, ids, Matrix3d.Displacement(v))
        If Not oSecond.HasValue Then Return
        While True
            oSecond = AskPoint(oDoc.Editor, "Specify second point or", True, sKey, "Exit")
            If Not oSecond.HasValue Then Return
            CopyAll(oDoc.Database, ids, Matrix3d.Displacement(oBase.Value.GetVectorTo(oSecond.Value)))
        End While
    End Sub

    ''' <summary>MOVE: objects, base point, second point (Enter: the base point is the displacement).</summary>
    Private Shared Sub Move(ByVal oDoc As Document)
        Dim ids = SelectObjects(oDoc.Editor)
        If ids.Length = 0 Then Return
        Dim sKey As String = Nothing
        Dim oBase = AskPoint(oDoc.Editor, "Specify base point", False, sKey)
        Dim oSecond = AskPoint(oDoc.Editor, "Specify second point or <use first point as displacement>", True, sKey)
        Dim v = If(oSecond.HasValue, oBase.Value.GetVectorTo(oSecond.Value), Point3d.Origin.GetVectorTo(oBase.Value))
        TransformAll(oDoc.Database, ids, Matrix3d.Displacement(v), False)
    End Sub

    ''' <summary>ERASE: objects, erased in one transaction.</summary>
    Private Shared Sub [Erase](ByVal oDoc As Document)
        Dim ids = SelectObjects(oDoc.Editor)
        Using oTr = oDoc.Database.TransactionManager.StartTransaction()
            For Each id In ids
                oTr.GetObject(id, OpenMode.ForWrite).Erase()
            Next
            oTr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' MIRROR: objects, two points of the mirror line, "Erase source objects?". No: mirrored copies;
    ''' Yes: the objects themselves are mirrored. MIRRTEXT 0 keeps texts and attributes readable.
    ''' </summary>
    Private Shared Sub Mirror(ByVal oDoc As Document)
        Dim ids = SelectObjects(oDoc.Editor)
        If ids.Length = 0 Then Return
        Dim sKey As String = Nothing
        Dim p1 = AskPoint(oDoc.Editor, "Specify first point of mirror line", False, sKey)
        Dim p2 As Point3d?
        Do
            p2 = AskPoint(oDoc.Editor, "Specify second point of mirror line", False, sKey)
        Loop While p2.Value.DistanceTo(p1.Value) < 0.000000001
        Dim o As New PromptKeywordOptions("Erase source objects?")
        o.Keywords.Add("Yes")
        o.Keywords.Add("No")
        o.Keywords.Default = "No"
        Dim r = oDoc.Editor.GetKeywords(o)
        If r.Status = PromptStatus.Cancel Then Throw New OperationCanceledException()
        Dim m = Matrix3d.Mirroring(New Line3d(p1.Value, p2.Value))
        Dim bReadable = Convert.ToInt32(Core.Application.GetSystemVariable("MIRRTEXT")) = 0
        If r.StringResult = "Yes" Then
            TransformAll(oDoc.Database, ids, m, bReadable)
        Else
            Dim oMap As New IdMapping
            oDoc.Database.DeepCloneObjects(New ObjectIdCollection(ids), oDoc.Database.CurrentSpaceId, oMap, False)
            TransformAll(oDoc.Database, ids.Where(Function(i) oMap.Contains(i)).Select(Function(i) oMap(i).Value), m, bReadable)
        End If
    End Sub

    ''' <summary>
    ''' INSERT: a block of the drawing or a drawing file (its model space becomes a block named after
    ''' the file), insertion point, X and Y scale, rotation in degrees, then each attribute's value.
    ''' As the host, the new block reference carries no xdata and no extension dictionary of its own. A
    ''' name starting with "*" inserts the block exploded: copies of its entities (with their xdata and
    ''' extension dictionaries) at the insertion point, one scale factor, rotation.
    ''' </summary>
    Private Shared Sub Insert(ByVal oDoc As Document)
        Dim oDb = oDoc.Database
        Dim sName = Ask("Enter block name: ")
        Dim bExplode = sName.StartsWith("*")
        If bExplode Then sName = sName.Substring(1).Trim()
        If sName = "" Then Return
        Dim oBlockId = oDb.BlockTable.Find(sName)
        If oBlockId.IsNull Then
            Dim sFile = {sName, sName & ".dwg"}.FirstOrDefault(Function(f) File.Exists(f))
            If sFile Is Nothing Then
                Console.WriteLine("""" & sName & """: Can't find file in search path.")
                Return
            End If
            oBlockId = oDb.BlockTable.Find(Path.GetFileNameWithoutExtension(sFile))
            If oBlockId.IsNull Then
                Using oSource As New Database(False, True)
                    oSource.ReadDwgFile(sFile, FileShare.Read, True, "")
                    oBlockId = oDb.Insert(Path.GetFileNameWithoutExtension(sFile), oSource, True)
                End Using
            End If
        End If
        Dim sKey As String = Nothing
        Dim p = AskPoint(oDoc.Editor, "Specify insertion point", False, sKey).Value
        If bExplode Then
            Dim dScale = AskNumber("Specify scale factor for XYZ axes <1>: ", 1)
            Dim dAngle = AskNumber("Specify rotation angle <0>: ", 0) * Math.PI / 180
            Dim m = New BlockReference(p, oBlockId) With {.Rotation = dAngle, .ScaleFactors = New Scale3d(dScale)}.BlockTransform
            CopyAll(oDb, CType(oBlockId.Target, BlockTableRecord).Entities.Where(Function(i) Not i.IsErased).ToArray(), m)
            Return
        End If
        Dim sx = AskNumber("Enter X scale factor <1>: ", 1)
        Dim sy = AskNumber("Enter Y scale factor <use X scale factor>: ", sx)
        Dim dRotation = AskNumber("Specify rotation angle <0>: ", 0) * Math.PI / 180
        Dim oBlock = CType(oBlockId.Target, BlockTableRecord)
        Dim oDefs = oBlock.Entities.Where(Function(i) Not i.IsErased).Select(Function(i) i.Target).OfType(Of AttributeDefinition)().Where(Function(a) Not a.Constant).ToList()
        Dim oValues As New List(Of String)
        If oDefs.Count > 0 Then Console.Write(Environment.NewLine & "Enter attribute values")
        For Each d In oDefs
            Dim s = Ask(If(d.Prompt = "", d.Tag, d.Prompt) & " <" & d.TextString & ">: ")
            oValues.Add(If(s = "", d.TextString, s))
        Next
        Using oTr = oDb.TransactionManager.StartTransaction()
            Dim oSpace = CType(oTr.GetObject(oDb.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
            Dim oRef As New BlockReference(p, oBlockId) With {.Rotation = dRotation, .ScaleFactors = New Scale3d(sx, sy, sx)}
            oRef.SetDatabaseDefaults(oDb)
            oSpace.AppendEntity(oRef)
            oTr.AddNewlyCreatedDBObject(oRef, True)
            For i = 0 To oDefs.Count - 1
                ' The attribute starts as its definition (text, height, layer ...) placed by the reference.
                Dim oAtt As New AttributeReference
                oAtt.ReadState(oDefs(i).WriteState(), Nothing)
                oAtt.mXData.Clear()
                oAtt.TextString = oValues(i)
                oAtt.Transform(oRef.BlockTransform)
                oDb.AddObject(oAtt, oRef.ObjectId)
                oRef.Attributes.Add(oAtt.ObjectId)
                oTr.AddNewlyCreatedDBObject(oAtt, True)
            Next
            oTr.Commit()
        End Using
    End Sub

End Class
