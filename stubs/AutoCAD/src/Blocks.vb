' Stand-in of the AutoCAD host's .NET API, namespace Autodesk.AutoCAD.DatabaseServices (texts, blocks,
' hatches): texts and attributes, block definitions and references, hatches. Plain in-memory geometry
' that lets the plug-in's code run; it is not the host.

Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports RtException = Autodesk.AutoCAD.Runtime.Exception

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>A single-line text; its outline is the box its characters take (0.6 of the height wide each).</summary>
    Public Class DBText
        Inherits Entity

        Public Property TextString As String = ""
        Public Property Position As Point3d
        Public Property AlignmentPoint As Point3d
        Public Property Height As Double = 0.2
        Public Property Rotation As Double
        Public Property WidthFactor As Double = 1
        Public Property TextStyleId As ObjectId
        Public Property HorizontalMode As TextHorizontalMode = TextHorizontalMode.TextLeft
        Public Property VerticalMode As TextVerticalMode = TextVerticalMode.TextBase
        Public Property IsMirroredInX As Boolean
        Public Property IsMirroredInY As Boolean

        Public Property Justify As AttachmentPoint
            Get
                If HorizontalMode = TextHorizontalMode.TextLeft AndAlso VerticalMode = TextVerticalMode.TextBase Then Return AttachmentPoint.BaseLeft
                Select Case HorizontalMode
                    Case TextHorizontalMode.TextAlign : Return AttachmentPoint.BaseAlign
                    Case TextHorizontalMode.TextFit : Return AttachmentPoint.BaseFit
                    Case TextHorizontalMode.TextMid : Return AttachmentPoint.BaseMid
                End Select
                Dim iRow = If(VerticalMode = TextVerticalMode.TextTop, 0, If(VerticalMode = TextVerticalMode.TextVerticalMid, 1, If(VerticalMode = TextVerticalMode.TextBottom, 2, 3)))
                Return CType(iRow * 3 + CInt(HorizontalMode) + 1, AttachmentPoint)
            End Get
            Set(ByVal value As AttachmentPoint)
                Select Case value
                    Case AttachmentPoint.BaseAlign : HorizontalMode = TextHorizontalMode.TextAlign : VerticalMode = TextVerticalMode.TextBase
                    Case AttachmentPoint.BaseFit : HorizontalMode = TextHorizontalMode.TextFit : VerticalMode = TextVerticalMode.TextBase
                    Case AttachmentPoint.BaseMid : HorizontalMode = TextHorizontalMode.TextMid : VerticalMode = TextVerticalMode.TextBase
                    Case Else
                        Dim i = CInt(value) - 1
                        HorizontalMode = CType(i Mod 3, TextHorizontalMode)
                        VerticalMode = {TextVerticalMode.TextTop, TextVerticalMode.TextVerticalMid, TextVerticalMode.TextBottom, TextVerticalMode.TextBase}(i \ 3)
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Width is estimated as 0.6 of the height per character, times WidthFactor, with an empty
        ''' string counted as one character; for example "AB" at height 0.2 and WidthFactor 1 gives
        ''' 2 × 0.2 × 0.6 = 0.24. The host instead measures the glyphs of the text style's font, so
        ''' outlines built from this width only approximate the host's.
        ''' </summary>
        Friend Function TextWidth() As Double
            Return Math.Max(1, If(TextString, "").Length) * Height * 0.6 * WidthFactor
        End Function

        Friend Overrides Function Outline() As List(Of Point3d())
            Dim w = TextWidth(), h = Height
            Dim ux = New Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0), uy = New Vector3d(-Math.Sin(Rotation), Math.Cos(Rotation), 0)
            If IsMirroredInX Then ux = -ux
            If IsMirroredInY Then uy = -uy
            Dim p = Position
            Return New List(Of Point3d()) From {New Point3d() {p, p + ux * w, p + ux * w + uy * h, p + uy * h, p}}
        End Function

        Friend Overrides Sub Transform(ByVal m As Matrix3d)
            Dim x = m.ApplyVector(New Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0))
            Dim y = m.ApplyVector(New Vector3d(-Math.Sin(Rotation), Math.Cos(Rotation), 0))
            Position = Position.TransformBy(m)
            AlignmentPoint = AlignmentPoint.TransformBy(m)
            Height *= y.Length
            If x.X * y.Y - x.Y * y.X < 0 Then
                IsMirroredInX = Not IsMirroredInX
                x = -x
            End If
            Rotation = Math.Atan2(x.Y, x.X)
        End Sub

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            MyBase.WriteXml(x)
            x.SetAttributeValue("text", TextString)
            x.SetAttributeValue("position", DwgXml.PointText(Position))
            x.SetAttributeValue("alignment", DwgXml.PointText(AlignmentPoint))
            x.SetAttributeValue("height", Height)
            x.SetAttributeValue("rotation", Rotation)
            x.SetAttributeValue("widthfactor", WidthFactor)
            x.SetAttributeValue("style", DwgXml.IdText(TextStyleId))
            x.SetAttributeValue("modes", DwgXml.PointText(CInt(HorizontalMode), CInt(VerticalMode), If(IsMirroredInX, 1, 0) + If(IsMirroredInY, 2, 0)))
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            MyBase.ReadXml(x, oMap)
            TextString = CStr(x.Attribute("text"))
            Position = DwgXml.ReadPoint(CStr(x.Attribute("position")))
            AlignmentPoint = DwgXml.ReadPoint(CStr(x.Attribute("alignment")))
            Height = CDbl(x.Attribute("height"))
            Rotation = CDbl(x.Attribute("rotation"))
            WidthFactor = CDbl(x.Attribute("widthfactor"))
            TextStyleId = DwgXml.ReadId(CStr(x.Attribute("style")), oMap)
            Dim m = DwgXml.ReadPoint(CStr(x.Attribute("modes")))
            HorizontalMode = CType(CInt(m.X), TextHorizontalMode)
            VerticalMode = CType(CInt(m.Y), TextVerticalMode)
            IsMirroredInX = (CInt(m.Z) And 1) <> 0
            IsMirroredInY = (CInt(m.Z) And 2) <> 0
        End Sub
    End Class

    ''' <summary>An attribute of a block definition: tag, prompt and default text.</summary>
    Public Class AttributeDefinition
        Inherits DBText

        Public Property Tag As String = ""
        Public Property Prompt As String = ""
        Public Property Invisible As Boolean
        Public Property Constant As Boolean

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            MyBase.WriteXml(x)
            x.SetAttributeValue("tag", Tag)
            x.SetAttributeValue("prompt", Prompt)
            x.SetAttributeValue("invisible", Invisible)
            x.SetAttributeValue("constant", Constant)
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            MyBase.ReadXml(x, oMap)
            Tag = CStr(x.Attribute("tag"))
            Prompt = CStr(x.Attribute("prompt"))
            Invisible = CBool(x.Attribute("invisible"))
            Constant = CBool(x.Attribute("constant"))
        End Sub
    End Class

    ''' <summary>An attribute of a block reference, owned by the reference.</summary>
    Public Class AttributeReference
        Inherits DBText

        Public Property Tag As String = ""
        Public Property Invisible As Boolean

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            MyBase.WriteXml(x)
            x.SetAttributeValue("tag", Tag)
            x.SetAttributeValue("invisible", Invisible)
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            MyBase.ReadXml(x, oMap)
            Tag = CStr(x.Attribute("tag"))
            Invisible = CBool(x.Attribute("invisible"))
        End Sub
    End Class

    ''' <summary>A multi-line text; "\P" breaks lines in its contents.</summary>
    Public Class MText
        Inherits Entity

        Public Property Contents As String = ""
        Public Property Location As Point3d
        Public Property TextHeight As Double = 0.2
        Public Property Width As Double
        Public Property Rotation As Double
        Public Property Attachment As AttachmentPoint = AttachmentPoint.TopLeft
        Public Property TextStyleId As ObjectId
        Public Property BackgroundFill As Boolean
        Public Property UseBackgroundColor As Boolean
        Public Property BackgroundScaleFactor As Double = 1.5

        Friend Function Lines() As String()
            Dim s = Text_(Contents)
            Return s.Split({"\P"}, StringSplitOptions.None)
        End Function

        Private Shared Function Text_(ByVal s As String) As String
            s = System.Text.RegularExpressions.Regex.Replace(If(s, ""), "\\[A-OQ-Za-oq-z][^;\\{}]*;", "")
            Return s.Replace("{", "").Replace("}", "")
        End Function

        Friend ReadOnly Property ActualHeight As Double
            Get
                ' Height is estimated as line count × TextHeight × 5/3, counted after formatting
                ' codes and braces are stripped; for example two lines at 0.2 give about 0.667.
                ' When Width is 0, ActualWidth takes 0.6 of TextHeight per character of the
                ' longest line. The host measures the laid-out text instead.
                Return Lines().Length * TextHeight * 5 / 3
            End Get
        End Property

        Friend ReadOnly Property ActualWidth As Double
            Get
                Return If(Width > 0, Width, Lines().Max(Function(l) Math.Max(1, l.Length)) * TextHeight * 0.6)
            End Get
        End Property

        Friend Overrides Function Outline() As List(Of Point3d())
            Dim w = ActualWidth, h = ActualHeight
            Dim i = CInt(Attachment) - 1
            Dim fx = If(i Mod 3 = 0, 0.0, If(i Mod 3 = 1, 0.5, 1.0)), fy = If(i \ 3 = 0, 1.0, If(i \ 3 = 1, 0.5, 0.0))
            Dim ux = New Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0), uy = New Vector3d(-Math.Sin(Rotation), Math.Cos(Rotation), 0)
            Dim p = Location - ux * (w * fx) - uy * (h * fy)
            Return New List(Of Point3d()) From {New Point3d() {p, p + ux * w, p + ux * w + uy * h, p + uy * h, p}}
        End Function

        Friend Overrides Sub Transform(ByVal m As Matrix3d)
            Dim x = m.ApplyVector(New Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0))
            Location = Location.TransformBy(m)
            TextHeight *= x.Length
            Width *= x.Length
            Rotation = Math.Atan2(x.Y, x.X)
        End Sub

        ''' <summary>One single-line text per line.</summary>
        Public Overrides Sub Explode(ByVal entitySet As DBObjectCollection)
            Dim a = Lines()
            Dim uy = New Vector3d(-Math.Sin(Rotation), Math.Cos(Rotation), 0)
            Dim top = Outline()(0)(3)
            For i = 0 To a.Length - 1
                Dim t As New DBText With {.TextString = a(i), .Height = TextHeight, .Rotation = Rotation, .TextStyleId = TextStyleId,
                    .Position = top - uy * (TextHeight * (i * 5 / 3 + 1))}
                t.CopyPropsFrom(Me)
                entitySet.Add(t)
            Next
        End Sub

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            MyBase.WriteXml(x)
            x.SetAttributeValue("contents", Contents)
            x.SetAttributeValue("location", DwgXml.PointText(Location))
            x.SetAttributeValue("size", DwgXml.PointText(TextHeight, Width, Rotation))
            x.SetAttributeValue("attachment", CInt(Attachment))
            x.SetAttributeValue("style", DwgXml.IdText(TextStyleId))
            x.SetAttributeValue("background", DwgXml.PointText(If(BackgroundFill, 1, 0), If(UseBackgroundColor, 1, 0), BackgroundScaleFactor))
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            MyBase.ReadXml(x, oMap)
            Contents = CStr(x.Attribute("contents"))
            Location = DwgXml.ReadPoint(CStr(x.Attribute("location")))
            Dim s = DwgXml.ReadPoint(CStr(x.Attribute("size")))
            TextHeight = s.X : Width = s.Y : Rotation = s.Z
            Attachment = CType(CInt(x.Attribute("attachment")), AttachmentPoint)
            TextStyleId = DwgXml.ReadId(CStr(x.Attribute("style")), oMap)
            Dim b = DwgXml.ReadPoint(CStr(x.Attribute("background")))
            BackgroundFill = b.X <> 0 : UseBackgroundColor = b.Y <> 0 : BackgroundScaleFactor = b.Z
        End Sub
    End Class

    ''' <summary>The attribute references of a block reference (their ids).</summary>
    Public Class AttributeCollection
        Implements IEnumerable

        Private ReadOnly moOwner As BlockReference

        Friend Sub New(ByVal oOwner As BlockReference)
            moOwner = oOwner
        End Sub

        Private ReadOnly Property Live As List(Of ObjectId)
            Get
                Return moOwner.Attributes.Where(Function(i) Not i.IsErased).ToList()
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Live.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As ObjectId
            Get
                Return Live(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Live.GetEnumerator()
        End Function
    End Class

    ''' <summary>An insert of a block definition at a position, rotation and scale, with its attributes.</summary>
    Public Class BlockReference
        Inherits Entity

        Friend mBlockId As ObjectId
        Friend mPosition As Point3d
        Friend mRotation As Double
        Friend mScale As New Scale3d(1)
        Friend ReadOnly Attributes As New List(Of ObjectId)

        Public Sub New(ByVal position As Point3d, ByVal blockTableRecord As ObjectId)
            mPosition = position
            mBlockId = blockTableRecord
        End Sub

        Friend Sub New()
        End Sub

        Public Overridable Property BlockTableRecord As ObjectId
            Get
                Return mBlockId
            End Get
            Set(ByVal value As ObjectId)
                mBlockId = value
            End Set
        End Property

        Public ReadOnly Property DynamicBlockTableRecord As ObjectId
            Get
                Return mBlockId
            End Get
        End Property

        ''' <summary>The stand-in has no dynamic blocks.</summary>
        Public ReadOnly Property IsDynamicBlock As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Dim o = TryCast(mBlockId.Target, BlockTableRecord)
                Return If(o Is Nothing, "", o.Name)
            End Get
        End Property

        Public Property Position As Point3d
            Get
                Return mPosition
            End Get
            Set(ByVal value As Point3d)
                ' As in the host, the attributes stay where they are (TransformBy moves them).
                mPosition = value
            End Set
        End Property

        Public Property Rotation As Double
            Get
                Return mRotation
            End Get
            Set(ByVal value As Double)
                mRotation = value
            End Set
        End Property

        Public Property ScaleFactors As Scale3d
            Get
                Return mScale
            End Get
            Set(ByVal value As Scale3d)
                mScale = value
            End Set
        End Property

        Public ReadOnly Property AttributeCollection As AttributeCollection
            Get
                Return New AttributeCollection(Me)
            End Get
        End Property

        Public ReadOnly Property BlockTransform As Matrix3d
            Get
                Dim oOrigin = If(TryCast(mBlockId.Target, BlockTableRecord)?.Origin, Point3d.Origin)
                Dim s = New Matrix3d(New Double() {mScale.X, 0, 0, 0, 0, mScale.Y, 0, 0, 0, 0, mScale.Z, 0, 0, 0, 0, 1})
                Return Matrix3d.Displacement(Point3d.Origin.GetVectorTo(mPosition)) * Matrix3d.Rotation(mRotation, Vector3d.ZAxis, Point3d.Origin) * s *
                    Matrix3d.Displacement(oOrigin.GetVectorTo(Point3d.Origin))
            End Get
        End Property

        Private Sub MoveAttributes(ByVal m As Matrix3d)
            For Each oId In Attributes
                CType(oId.Target, Entity).Transform(m)
            Next
        End Sub

        Friend Overrides Function Outline() As List(Of Point3d())
            Dim o As New List(Of Point3d())
            Dim oBlock = TryCast(mBlockId.Target, BlockTableRecord)
            If oBlock IsNot Nothing Then
                Dim m = BlockTransform
                For Each oId In oBlock.Entities
                    Dim e = CType(oId.Target, Entity)
                    If e.IsErased OrElse TypeOf e Is AttributeDefinition Then Continue For
                    o.AddRange(e.Outline().Select(Function(a) a.Select(Function(p) p.TransformBy(m)).ToArray()))
                Next
            End If
            For Each oId In Attributes
                Dim a = CType(oId.Target, AttributeReference)
                If Not a.IsErased AndAlso Not a.Invisible Then o.AddRange(a.Outline())
            Next
            Return o
        End Function

        ''' <summary>A copy in no database, without attribute references.</summary>
        Public Overrides Function Clone() As Object
            Dim o = CType(MyBase.Clone(), BlockReference)
            o.Attributes.Clear()
            Return o
        End Function

        Public Function GeometryExtentsBestFit() As Extents3d
            Return GeometricExtents
        End Function

        Friend Overrides Sub Transform(ByVal m As Matrix3d)
            Dim oOrigin = If(TryCast(mBlockId.Target, BlockTableRecord)?.Origin, Point3d.Origin)
            Dim t = m * BlockTransform * Matrix3d.Displacement(Point3d.Origin.GetVectorTo(oOrigin))
            Dim x = t.ApplyVector(New Vector3d(1, 0, 0)), y = t.ApplyVector(New Vector3d(0, 1, 0)), z = t.ApplyVector(New Vector3d(0, 0, 1))
            mPosition = t.ApplyPoint(Point3d.Origin)
            ' As the host: a mirrored reference has a negative X scale, its rotation turns the
            ' negated X axis, and rotations lie in [0, 2pi).
            Dim sx = If(x.X * y.Y - x.Y * y.X < 0, -1, 1)
            mRotation = Angle(x.X * sx, x.Y * sx)
            mScale = New Scale3d(sx * x.Length, y.Length, z.Length)
            MoveAttributes(m)
        End Sub

        ''' <summary>The direction's angle in [0, 2pi); a hair from 0 or 2pi is 0.</summary>
        Friend Shared Function Angle(ByVal dx As Double, ByVal dy As Double) As Double
            Dim a = Math.Atan2(dy, dx)
            If a < 0 Then a += 2 * Math.PI
            Return If(a < 0.000000000001 OrElse 2 * Math.PI - a < 0.000000000001, 0, a)
        End Function

        ''' <summary>Copies of the block's entities placed by the reference, in no database.</summary>
        Public Overrides Sub Explode(ByVal entitySet As DBObjectCollection)
            Dim oBlock = TryCast(mBlockId.Target, BlockTableRecord)
            If oBlock Is Nothing Then Return
            Dim m = BlockTransform
            For Each oId In oBlock.Entities
                If oId.IsErased Then Continue For
                Dim e = CType(CType(oId.Target, Entity).Clone(), Entity)
                e.Transform(m)
                entitySet.Add(e)
            Next
        End Sub

        ''' <summary>Adds the exploded entities to the block that holds this reference.</summary>
        Public Function ExplodeToOwnerSpace() As ObjectIdCollection
            Dim oOwner = TryCast(mOwnerId.Target, BlockTableRecord)
            If oOwner Is Nothing Then Throw New RtException(ErrorStatus.NotInDatabase)
            Dim oSet As New DBObjectCollection
            Explode(oSet)
            Dim oIds As New ObjectIdCollection
            For Each e As Entity In oSet
                oOwner.AppendEntity(e)
                e.CloseOpen()
                oIds.Add(e.ObjectId)
            Next
            Return oIds
        End Function

        Friend Overrides Function OwnedIds() As IEnumerable(Of ObjectId)
            Return MyBase.OwnedIds().Concat(Attributes)
        End Function

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            MyBase.WriteXml(x)
            x.SetAttributeValue("block", DwgXml.IdText(mBlockId))
            x.SetAttributeValue("position", DwgXml.PointText(mPosition))
            x.SetAttributeValue("rotation", mRotation)
            x.SetAttributeValue("scale", DwgXml.PointText(mScale.X, mScale.Y, mScale.Z))
            x.Add(DwgXml.WriteIds("Attributes", Attributes))
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            MyBase.ReadXml(x, oMap)
            mBlockId = DwgXml.ReadId(CStr(x.Attribute("block")), oMap)
            mPosition = DwgXml.ReadPoint(CStr(x.Attribute("position")))
            mRotation = CDbl(x.Attribute("rotation"))
            Dim s = DwgXml.ReadPoint(CStr(x.Attribute("scale")))
            mScale = New Scale3d(s.X, s.Y, s.Z)
            Attributes.Clear()
            Attributes.AddRange(DwgXml.ReadIds(x.Element("Attributes"), oMap))
        End Sub
    End Class

    ''' <summary>A block definition (model space, paper space or a named block): a list of entities.</summary>
    Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Implements IEnumerable

        Public Const ModelSpace As String = "*Model_Space"
        Public Const PaperSpace As String = "*Paper_Space"

        Friend ReadOnly Entities As New List(Of ObjectId)
        Friend mDrawOrderId As ObjectId

        Public Property Origin As Point3d
        Public Property Units As UnitsValue = UnitsValue.Undefined

        Public ReadOnly Property HasAttributeDefinitions As Boolean
            Get
                Return Entities.Any(Function(i) Not i.IsErased AndAlso TypeOf i.Target Is AttributeDefinition)
            End Get
        End Property

        ''' <summary>The draw order object of the block (made when first asked for).</summary>
        Public ReadOnly Property DrawOrderTableId As ObjectId
            Get
                If mDrawOrderId.IsNull AndAlso Database IsNot Nothing Then
                    Dim o As New DrawOrderTable
                    Database.AddObject(o, ObjectId)
                    o.CloseOpen()
                    mDrawOrderId = o.ObjectId
                End If
                Return mDrawOrderId
            End Get
        End Property

        Public Function AppendEntity(ByVal entity As Entity) As ObjectId
            If Database Is Nothing Then Throw New RtException(ErrorStatus.NotInDatabase)
            AssertWrite()
            If entity.Database IsNot Nothing Then Throw New RtException(ErrorStatus.InvalidInput, "entity is already in a database")
            Database.AddObject(entity, ObjectId)
            Entities.Add(entity.ObjectId)
            Return entity.ObjectId
        End Function

        ''' <summary>The references to this block anywhere in the database (not erased).</summary>
        Public Function GetBlockReferenceIds(ByVal directOnly As Boolean, ByVal forceValidity As Boolean) As ObjectIdCollection
            ' Both arguments are ignored here. Only references whose own block is this record are
            ' found. In the host, passing directOnly as False also returns nested references that
            ' reach this block through other blocks.
            Dim oIds As New ObjectIdCollection
            If Database Is Nothing Then Return oIds
            For Each o In Database.AllObjects()
                Dim r = TryCast(o, BlockReference)
                If r IsNot Nothing AndAlso Not TypeOf r Is Table AndAlso r.mBlockId.Target Is Me AndAlso Not r.ObjectId.IsEffectivelyErased Then oIds.Add(r.ObjectId)
            Next
            Return oIds
        End Function

        Public Function GetEnumerator() As BlockTableRecordEnumerator
            Return New BlockTableRecordEnumerator(Entities.Where(Function(i) Not i.IsErased).ToArray())
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Friend Overrides Function OwnedIds() As IEnumerable(Of ObjectId)
            Return MyBase.OwnedIds().Concat(Entities).Concat(If(mDrawOrderId.IsNull, New ObjectId() {}, {mDrawOrderId}))
        End Function

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            MyBase.WriteXml(x)
            x.SetAttributeValue("origin", DwgXml.PointText(Origin))
            x.SetAttributeValue("units", CInt(Units))
            x.Add(DwgXml.WriteIds("Entities", Entities))
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            MyBase.ReadXml(x, oMap)
            Origin = DwgXml.ReadPoint(CStr(x.Attribute("origin")))
            Units = CType(CInt(x.Attribute("units")), UnitsValue)
            Entities.Clear()
            Entities.AddRange(DwgXml.ReadIds(x.Element("Entities"), oMap))
        End Sub
    End Class

    Public Enum HatchPatternType
        PreDefined = 1
    End Enum

    <Flags>
    Public Enum HatchLoopTypes
        External = 1
        Polyline = 2
    End Enum

    Public Structure BulgeVertex
        Public ReadOnly Property Vertex As Point2d
        Public ReadOnly Property Bulge As Double

        Public Sub New(ByVal vertex As Point2d, ByVal bulge As Double)
            Me.Vertex = vertex
            Me.Bulge = bulge
        End Sub
    End Structure

    Public Class BulgeVertexCollection
        Inherits List(Of BulgeVertex)
    End Class

    ''' <summary>A boundary of a hatch: a polyline (bulge vertices) or a list of edges.</summary>
    Public Class HatchLoop
        Public Property LoopType As HatchLoopTypes
        Public Property Polyline As BulgeVertexCollection
        Public Property Curves As Curve2dCollection

        Public Sub New(ByVal loopType As HatchLoopTypes)
            Me.LoopType = loopType
        End Sub

        Public ReadOnly Property IsPolyline As Boolean
            Get
                Return Polyline IsNot Nothing
            End Get
        End Property

        ''' <summary>The loop's points (for a polyline loop each bulge rides as Z).</summary>
        Friend Function Points() As Point3d()
            If Polyline IsNot Nothing Then Return Polyline.Select(Function(v) New Point3d(v.Vertex.X, v.Vertex.Y, v.Bulge)).ToArray()
            Return Curves.SelectMany(Function(c) {c.StartPoint, c.EndPoint}).Select(Function(p) New Point3d(p.X, p.Y, 0)).ToArray()
        End Function
    End Class

    ''' <summary>A hatch: a pattern filling boundary loops taken from entities.</summary>
    Public Class Hatch
        Inherits Entity

        Private ReadOnly moLoops As New List(Of HatchLoop)
        Private ReadOnly moAssociated As New ObjectIdCollection

        Public Property PatternType As HatchPatternType = HatchPatternType.PreDefined
        Public Property PatternName As String = "SOLID"
        Public Property PatternScale As Double = 1
        Public Property Associative As Boolean
        Public Property Normal As Vector3d = Vector3d.ZAxis
        Public Property Elevation As Double

        Public Sub SetHatchPattern(ByVal patternType As HatchPatternType, ByVal patternName As String)
            Me.PatternType = patternType
            Me.PatternName = patternName
        End Sub

        Public Function GetLoopAt(ByVal loopIndex As Integer) As HatchLoop
            If loopIndex < 0 OrElse loopIndex >= moLoops.Count Then Throw New RtException(ErrorStatus.InvalidIndex)
            Return moLoops(loopIndex)
        End Function

        ''' <summary>Adds a loop from the outlines of the given entities (associated when Associative).</summary>
        Public Sub AppendLoop(ByVal loopType As HatchLoopTypes, ByVal dbObjIds As ObjectIdCollection)
            ' Each id in the collection becomes a loop of its own here. The host treats all the
            ' ids passed in one call as the pieces of a single boundary loop.
            For Each oId In dbObjIds
                Dim e = CType(oId.Target, Entity)
                Dim oLoop As New HatchLoop(loopType)
                Dim oPl = TryCast(e, Polyline)
                If oPl IsNot Nothing Then
                    oLoop.LoopType = loopType Or HatchLoopTypes.Polyline
                    oLoop.Polyline = New BulgeVertexCollection
                    For i = 0 To oPl.NumberOfVertices - 1
                        oLoop.Polyline.Add(New BulgeVertex(oPl.GetPoint2dAt(i), oPl.GetBulgeAt(i)))
                    Next
                Else
                    ' Entities other than polylines become straight segments along their outline,
                    ' so a curved boundary loses its arcs. The host keeps curved edges in the
                    ' loop.
                    oLoop.Curves = New Curve2dCollection
                    For Each a In e.Outline()
                        For i = 0 To a.Length - 2
                            oLoop.Curves.Add(New LineSegment2d(New Point2d(a(i).X, a(i).Y), New Point2d(a(i + 1).X, a(i + 1).Y)))
                        Next
                    Next
                End If
                moLoops.Add(oLoop)
                If Associative Then moAssociated.Add(oId)
            Next
        End Sub

        Public Sub EvaluateHatch(ByVal underEstimateNumLines As Boolean)
            ' This only checks that at least one loop exists. Unlike the host, no pattern lines or
            ' fill are computed.
            If moLoops.Count = 0 Then Throw New RtException(ErrorStatus.InvalidInput, "hatch has no loops")
        End Sub

        Public Function GetAssociatedObjectIds() As ObjectIdCollection
            Return New ObjectIdCollection(moAssociated.ToArray())
        End Function

        Friend Overrides Function Outline() As List(Of Point3d())
            Return moLoops.Select(Function(l) l.Points().Select(Function(p) New Point3d(p.X, p.Y, Elevation)).ToArray()).ToList()
        End Function

        Friend Overrides Sub Transform(ByVal m As Matrix3d)
            For Each l In moLoops
                If l.Polyline IsNot Nothing Then
                    Dim a = l.Polyline.Select(Function(v) New BulgeVertex(T2(New Point2d(v.Vertex.X, v.Vertex.Y), m), v.Bulge)).ToList()
                    l.Polyline.Clear() : l.Polyline.AddRange(a)
                Else
                    Dim a = l.Curves.Select(Function(c) New Curve2d(T2(c.StartPoint, m), T2(c.EndPoint, m))).ToList()
                    l.Curves.Clear() : l.Curves.AddRange(a)
                End If
            Next
        End Sub

        Private Shared Function T2(ByVal p As Point2d, ByVal m As Matrix3d) As Point2d
            Dim q = New Point3d(p.X, p.Y, 0).TransformBy(m)
            Return New Point2d(q.X, q.Y)
        End Function

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            MyBase.WriteXml(x)
            x.SetAttributeValue("pattern", PatternName)
            x.SetAttributeValue("pattern-type", CInt(PatternType))
            x.SetAttributeValue("scale", PatternScale)
            x.SetAttributeValue("associative", Associative)
            x.SetAttributeValue("elevation", Elevation)
            For Each l In moLoops
                x.Add(New XElement("Loop", New XAttribute("type", CInt(l.LoopType)), New XAttribute("polyline", l.IsPolyline),
                    l.Points().Select(Function(p) New XElement("P", DwgXml.PointText(p)))))
            Next
            x.Add(DwgXml.WriteIds("Associated", moAssociated))
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            MyBase.ReadXml(x, oMap)
            PatternName = CStr(x.Attribute("pattern"))
            PatternType = CType(CInt(x.Attribute("pattern-type")), HatchPatternType)
            PatternScale = CDbl(x.Attribute("scale"))
            Associative = CBool(x.Attribute("associative"))
            Elevation = CDbl(x.Attribute("elevation"))
            moLoops.Clear()
            For Each e In x.Elements("Loop")
                Dim oLoop As New HatchLoop(CType(CInt(e.Attribute("type")), HatchLoopTypes))
                Dim pts = e.Elements("P").Select(Function(p) DwgXml.ReadPoint(p.Value)).ToArray()
                If CBool(e.Attribute("polyline")) Then
                    oLoop.Polyline = New BulgeVertexCollection
                    oLoop.Polyline.AddRange(pts.Select(Function(p) New BulgeVertex(New Point2d(p.X, p.Y), p.Z)))
                Else
                    oLoop.Curves = New Curve2dCollection
                    For i = 0 To pts.Length - 2 Step 2
                        oLoop.Curves.Add(New LineSegment2d(New Point2d(pts(i).X, pts(i).Y), New Point2d(pts(i + 1).X, pts(i + 1).Y)))
                    Next
                End If
                moLoops.Add(oLoop)
            Next
            moAssociated.Clear()
            moAssociated.AddRange(DwgXml.ReadIds(x.Element("Associated"), oMap))
        End Sub
    End Class

End Namespace
