' Stand-in of the AutoCAD host's .NET API, namespace Autodesk.AutoCAD.DatabaseServices (entities):
' the entity base with its common properties, extents, transforms and intersections, and the kinds
' the plug-ins use. Plain in-memory geometry that lets the plug-in's code run; it is not the host.

Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports RtException = Autodesk.AutoCAD.Runtime.Exception

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>
    ''' Models drawing entities as in-memory geometry: enums, an axis-aligned box, an abstract
    ''' entity whose subclasses supply world-coordinate outline polylines, and line, circle, arc and
    ''' lightweight polyline kinds. Extents, curve end points and intersections are all derived from
    ''' those outlines, with circles, arcs and bulged polyline segments flattened into short chords.
    ''' Common display properties and each kind's geometry are written to and read back from XML
    ''' attributes.
    ''' </summary>
    Public Enum LineWeight
        ByLineWeightDefault = -3
        ByLayer = -1
        LineWeight020 = 20
    End Enum

    Public Enum Intersect
        OnBothOperands = 0
        ExtendNone = 0
        ExtendThis = 1
        ExtendArgument = 2
    End Enum

    Public Enum TextHorizontalMode
        TextLeft = 0
        TextCenter = 1
        TextRight = 2
        TextAlign = 3
        TextMid = 4
        TextFit = 5
    End Enum

    Public Enum TextVerticalMode
        TextBase = 0
        TextBottom = 1
        TextVerticalMid = 2
        TextTop = 3
    End Enum

    Public Enum AttachmentPoint
        TopLeft = 1
        TopCenter = 2
        TopRight = 3
        MiddleLeft = 4
        MiddleCenter = 5
        MiddleRight = 6
        BottomLeft = 7
        BottomCenter = 8
        BottomRight = 9
        BaseLeft = 10
        BaseCenter = 11
        BaseRight = 12
        BaseAlign = 13
        BaseMid = 15
        BaseFit = 17
    End Enum

    Public Enum UnitsValue
        Undefined = 0
        Inches = 1
    End Enum

    Public Structure Transparency
        Public ReadOnly Property Alpha As Byte
        Public Sub New(ByVal alpha As Byte)
            Me.Alpha = alpha
        End Sub
    End Structure

    ''' <summary>An axis-aligned box.</summary>
    Public Structure Extents3d
        Private moMin, moMax As Point3d

        Public Sub New(ByVal min As Point3d, ByVal max As Point3d)
            moMin = min
            moMax = max
        End Sub

        Public ReadOnly Property MinPoint As Point3d
            Get
                Return moMin
            End Get
        End Property

        Public ReadOnly Property MaxPoint As Point3d
            Get
                Return moMax
            End Get
        End Property

        Private Sub SetTo(ByVal e As Extents3d)
            moMin = e.moMin
            moMax = e.moMax
        End Sub

        Friend Shared Function Of_(ByVal points As IEnumerable(Of Point3d)) As Extents3d
            Dim a = points.ToArray()
            If a.Length = 0 Then Throw New RtException(ErrorStatus.InvalidInput, "empty extents")
            Return New Extents3d(New Point3d(a.Min(Function(p) p.X), a.Min(Function(p) p.Y), a.Min(Function(p) p.Z)),
                                 New Point3d(a.Max(Function(p) p.X), a.Max(Function(p) p.Y), a.Max(Function(p) p.Z)))
        End Function

        Friend Function Corners() As Point3d()
            Return {MinPoint, New Point3d(MaxPoint.X, MinPoint.Y, MinPoint.Z), MaxPoint, New Point3d(MinPoint.X, MaxPoint.Y, MaxPoint.Z)}
        End Function

        Public Sub TransformBy(ByVal m As Matrix3d)
            SetTo(Of_(Corners().Select(Function(p) p.TransformBy(m))))
        End Sub
    End Structure

    ''' <summary>
    ''' A drawn object: layer, linetype, colour and the rest, its outline (polylines in world
    ''' coordinates, from which extents and intersections are computed) and transforms.
    ''' </summary>
    Public MustInherit Class Entity
        Inherits DBObject

        Friend msLayer As String = "0"
        Friend msLinetype As String = "ByLayer"
        Friend moColor As Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)
        Friend mdLinetypeScale As Double = 1
        Friend meLineWeight As LineWeight = LineWeight.ByLayer
        Friend mbVisible As Boolean = True
        Friend moTransparency As Transparency = New Transparency(255)

        ''' <summary>Outline polylines in world coordinates.</summary>
        Friend MustOverride Function Outline() As List(Of Point3d())

        ''' <summary>Moves the entity's own points by the matrix.</summary>
        Friend MustOverride Sub Transform(ByVal m As Matrix3d)

        Public ReadOnly Property BlockId As ObjectId
            Get
                Return mOwnerId
            End Get
        End Property

        Public ReadOnly Property BlockName As String
            Get
                Dim o = TryCast(mOwnerId.Target, BlockTableRecord)
                Return If(o Is Nothing, "", o.Name)
            End Get
        End Property

        Public Property Layer As String
            Get
                Return msLayer
            End Get
            Set(ByVal value As String)
                If Database IsNot Nothing AndAlso Not Database.LayerTable.Has(value) Then Throw New RtException(ErrorStatus.KeyNotFound, value)
                msLayer = value
            End Set
        End Property

        Public Property LayerId As ObjectId
            Get
                Return If(Database Is Nothing, ObjectId.Null, Database.LayerTable.Find(msLayer))
            End Get
            Set(ByVal value As ObjectId)
                msLayer = CType(value.Target, LayerTableRecord).Name
            End Set
        End Property

        Public Property Linetype As String
            Get
                Return msLinetype
            End Get
            Set(ByVal value As String)
                msLinetype = value
            End Set
        End Property

        Public Property LinetypeScale As Double
            Get
                Return mdLinetypeScale
            End Get
            Set(ByVal value As Double)
                mdLinetypeScale = value
            End Set
        End Property

        Public Property LineWeight As LineWeight
            Get
                Return meLineWeight
            End Get
            Set(ByVal value As LineWeight)
                meLineWeight = value
            End Set
        End Property

        Public Property Color As Color
            Get
                Return moColor
            End Get
            Set(ByVal value As Color)
                moColor = value
            End Set
        End Property

        Public Property ColorIndex As Integer
            Get
                Return moColor.ColorIndex
            End Get
            Set(ByVal value As Integer)
                moColor = Color.FromColorIndex(If(value = 256, ColorMethod.ByLayer, If(value = 0, ColorMethod.ByBlock, ColorMethod.ByAci)), CShort(value))
            End Set
        End Property

        Public Property Transparency As Transparency
            Get
                Return moTransparency
            End Get
            Set(ByVal value As Transparency)
                moTransparency = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return mbVisible
            End Get
            Set(ByVal value As Boolean)
                mbVisible = value
            End Set
        End Property

        Public Overridable ReadOnly Property GeometricExtents As Extents3d
            Get
                Return Extents3d.Of_(Outline().SelectMany(Function(a) a))
            End Get
        End Property

        Public ReadOnly Property Bounds As Extents3d?
            Get
                Dim pts = Outline().SelectMany(Function(a) a).ToArray()
                If pts.Length = 0 Then Return Nothing
                Return Extents3d.Of_(pts)
            End Get
        End Property

        Public Sub SetDatabaseDefaults()
            SetDatabaseDefaults(If(Database, HostApplicationServices.WorkingDatabase))
        End Sub

        ''' <summary>
        ''' Only the layer and the linetype scale come from the database here; linetype, colour and
        ''' lineweight are always reset to ByLayer, whereas in AutoCAD they follow the database's
        ''' current CELTYPE, CECOLOR and CELWEIGHT settings.
        ''' </summary>
        Public Sub SetDatabaseDefaults(ByVal db As Database)
            If db Is Nothing Then Return
            msLayer = db.Clayer
            msLinetype = "ByLayer"
            moColor = Color.FromColorIndex(ColorMethod.ByLayer, 256)
            mdLinetypeScale = db.Celtscale
            meLineWeight = LineWeight.ByLayer
        End Sub

        Public Sub TransformBy(ByVal transform As Matrix3d)
            AssertWrite()
            Me.Transform(transform)
        End Sub

        ''' <summary>The stand-in draws nothing; highlighting is a flag.</summary>
        Public Sub Highlight()
            IsHighlighted = True
        End Sub

        Public Sub Unhighlight()
            IsHighlighted = False
        End Sub

        Friend Property IsHighlighted As Boolean

        ''' <summary>
        ''' The empty body does nothing in this stub, whereas in AutoCAD this call marks the
        ''' entity's graphics so the display is regenerated when the transaction ends.
        ''' </summary>
        Public Sub RecordGraphicsModified(ByVal setModified As Boolean)
        End Sub

        ''' <summary>Points where the outlines of the two entities cross.</summary>
        Public Sub IntersectWith(ByVal entityPointer As Entity, ByVal intersectType As Intersect, ByVal points As Point3dCollection, ByVal thisGraphicSystemMarker As IntPtr, ByVal otherGraphicSystemMarker As IntPtr)
            Dim bExtThis = (intersectType And Intersect.ExtendThis) <> 0
            Dim bExtOther = (intersectType And Intersect.ExtendArgument) <> 0
            For Each a In Outline()
                For Each b In entityPointer.Outline()
                    For i = 0 To a.Length - 2
                        For j = 0 To b.Length - 2
                            Dim p As Point3d
                            If SegmentCross(a(i), a(i + 1), b(j), b(j + 1), bExtThis, bExtOther, p) AndAlso
                                Not points.Any(Function(q) q.DistanceTo(p) < 0.000001) Then points.Add(p)
                        Next
                    Next
                Next
            Next
        End Sub

        Private Shared Function SegmentCross(ByVal a1 As Point3d, ByVal a2 As Point3d, ByVal b1 As Point3d, ByVal b2 As Point3d,
                                             ByVal bExtA As Boolean, ByVal bExtB As Boolean, ByRef p As Point3d) As Boolean
            Dim rx = a2.X - a1.X, ry = a2.Y - a1.Y, sx = b2.X - b1.X, sy = b2.Y - b1.Y
            Dim d = rx * sy - ry * sx
            If Math.Abs(d) < 0.000000000001 Then Return False
            Dim t = ((b1.X - a1.X) * sy - (b1.Y - a1.Y) * sx) / d
            Dim u = ((b1.X - a1.X) * ry - (b1.Y - a1.Y) * rx) / d
            Const e = 0.000000001
            If Not bExtA AndAlso (t < -e OrElse t > 1 + e) Then Return False
            If Not bExtB AndAlso (u < -e OrElse u > 1 + e) Then Return False
            p = New Point3d(a1.X + t * rx, a1.Y + t * ry, a1.Z + t * (a2.Z - a1.Z))
            Return True
        End Function

        ''' <summary>Explodes into simpler entities that are in no database.</summary>
        Public Overridable Sub Explode(ByVal entitySet As DBObjectCollection)
            Throw New RtException(ErrorStatus.NotImplementedYet, "cannot explode " & Kind)
        End Sub

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            x.SetAttributeValue("layer", msLayer)
            x.SetAttributeValue("linetype", msLinetype)
            x.SetAttributeValue("color", moColor.ToString())
            x.SetAttributeValue("ltscale", mdLinetypeScale)
            x.SetAttributeValue("lineweight", CInt(meLineWeight))
            x.SetAttributeValue("visible", mbVisible)
            x.SetAttributeValue("alpha", moTransparency.Alpha)
        End Sub

        ''' <summary>Takes layer, linetype, colour and the like from another entity.</summary>
        Friend Sub CopyPropsFrom(ByVal o As Entity)
            msLayer = o.msLayer : msLinetype = o.msLinetype : moColor = o.moColor : mdLinetypeScale = o.mdLinetypeScale
            meLineWeight = o.meLineWeight : mbVisible = o.mbVisible : moTransparency = o.moTransparency
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            msLayer = CStr(x.Attribute("layer"))
            msLinetype = CStr(x.Attribute("linetype"))
            moColor = Color.Parse(CStr(x.Attribute("color")))
            mdLinetypeScale = CDbl(x.Attribute("ltscale"))
            meLineWeight = CType(CInt(x.Attribute("lineweight")), LineWeight)
            mbVisible = CBool(x.Attribute("visible"))
            moTransparency = New Transparency(CByte(CInt(x.Attribute("alpha"))))
        End Sub

        ''' <summary>Outline of a circle or arc as a polyline of short chords.</summary>
        Friend Shared Function ArcPoints(ByVal c As Point3d, ByVal r As Double, ByVal a0 As Double, ByVal a1 As Double) As Point3d()
            If a1 < a0 Then a1 += 2 * Math.PI
            Dim n = Math.Max(4, CInt(Math.Ceiling((a1 - a0) / (Math.PI / 32))))
            Return Enumerable.Range(0, n + 1).Select(Function(i) New Point3d(c.X + r * Math.Cos(a0 + (a1 - a0) * i / n), c.Y + r * Math.Sin(a0 + (a1 - a0) * i / n), c.Z)).ToArray()
        End Function
    End Class

    Public MustInherit Class Curve
        Inherits Entity

        Public ReadOnly Property StartPoint As Point3d
            Get
                Dim a = Outline()
                Return a(0)(0)
            End Get
        End Property

        Public ReadOnly Property EndPoint As Point3d
            Get
                Dim a = Outline()(0)
                Return If(Closed, a(0), a(a.Length - 1))
            End Get
        End Property

        Public ReadOnly Property Closed As Boolean
            Get
                Return IsClosedCore()
            End Get
        End Property

        Friend Overridable Function IsClosedCore() As Boolean
            Return False
        End Function
    End Class

    Public Class Line
        Inherits Curve

        Private moStart, moEnd As Point3d

        Public Sub New()
        End Sub

        Public Sub New(ByVal pointer1 As Point3d, ByVal pointer2 As Point3d)
            moStart = pointer1
            moEnd = pointer2
        End Sub

        Public Shadows Property StartPoint As Point3d
            Get
                Return moStart
            End Get
            Set(ByVal value As Point3d)
                moStart = value
            End Set
        End Property

        Public Shadows Property EndPoint As Point3d
            Get
                Return moEnd
            End Get
            Set(ByVal value As Point3d)
                moEnd = value
            End Set
        End Property

        Friend Overrides Function Outline() As List(Of Point3d())
            Return New List(Of Point3d()) From {New Point3d() {moStart, moEnd}}
        End Function

        Friend Overrides Sub Transform(ByVal m As Matrix3d)
            moStart = moStart.TransformBy(m)
            moEnd = moEnd.TransformBy(m)
        End Sub

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            MyBase.WriteXml(x)
            x.SetAttributeValue("start", DwgXml.PointText(moStart))
            x.SetAttributeValue("end", DwgXml.PointText(moEnd))
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            MyBase.ReadXml(x, oMap)
            moStart = DwgXml.ReadPoint(CStr(x.Attribute("start")))
            moEnd = DwgXml.ReadPoint(CStr(x.Attribute("end")))
        End Sub
    End Class

    Public Class Circle
        Inherits Curve

        Public Property Center As Point3d
        Public Property Radius As Double

        Friend Overrides Function IsClosedCore() As Boolean
            Return True
        End Function

        Friend Overrides Function Outline() As List(Of Point3d())
            Return New List(Of Point3d()) From {ArcPoints(Center, Radius, 0, 2 * Math.PI)}
        End Function

        Friend Overrides Sub Transform(ByVal m As Matrix3d)
            Center = Center.TransformBy(m)
            Radius *= m.ScaleX
        End Sub

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            MyBase.WriteXml(x)
            x.SetAttributeValue("center", DwgXml.PointText(Center))
            x.SetAttributeValue("radius", Radius)
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            MyBase.ReadXml(x, oMap)
            Center = DwgXml.ReadPoint(CStr(x.Attribute("center")))
            Radius = CDbl(x.Attribute("radius"))
        End Sub
    End Class

    Public Class Arc
        Inherits Curve

        Public Property Center As Point3d
        Public Property Radius As Double
        Public Property StartAngle As Double
        Public Property EndAngle As Double

        Friend Overrides Function Outline() As List(Of Point3d())
            Return New List(Of Point3d()) From {ArcPoints(Center, Radius, StartAngle, EndAngle)}
        End Function

        Friend Overrides Sub Transform(ByVal m As Matrix3d)
            Dim p0 = Outline()(0)
            Center = Center.TransformBy(m)
            Radius *= m.ScaleX
            Dim s = p0(0).TransformBy(m), e = p0(p0.Length - 1).TransformBy(m)
            StartAngle = Math.Atan2(s.Y - Center.Y, s.X - Center.X)
            EndAngle = Math.Atan2(e.Y - Center.Y, e.X - Center.X)
        End Sub

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            MyBase.WriteXml(x)
            x.SetAttributeValue("center", DwgXml.PointText(Center))
            x.SetAttributeValue("radius", Radius)
            x.SetAttributeValue("angles", DwgXml.PointText(StartAngle, EndAngle, 0))
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            MyBase.ReadXml(x, oMap)
            Center = DwgXml.ReadPoint(CStr(x.Attribute("center")))
            Radius = CDbl(x.Attribute("radius"))
            Dim a = DwgXml.ReadPoint(CStr(x.Attribute("angles")))
            StartAngle = a.X : EndAngle = a.Y
        End Sub
    End Class

    ''' <summary>A lightweight polyline: 2D vertices with bulges and widths at an elevation.</summary>
    Public Class Polyline
        Inherits Curve

        Private Class Vertex
            Public P As Point2d
            Public Bulge, StartWidth, EndWidth As Double
        End Class

        Private ReadOnly moVertices As New List(Of Vertex)
        Private mbClosed As Boolean

        Public Property Elevation As Double
        Public Sub New()
        End Sub

        Public Sub New(ByVal vertices As Integer)
        End Sub

        Public ReadOnly Property NumberOfVertices As Integer
            Get
                Return moVertices.Count
            End Get
        End Property

        Public Shadows Property Closed As Boolean
            Get
                Return mbClosed
            End Get
            Set(ByVal value As Boolean)
                mbClosed = value
            End Set
        End Property

        Friend Overrides Function IsClosedCore() As Boolean
            Return mbClosed
        End Function

        ''' <summary>The width shared by every segment; -1 when they differ.</summary>
        Public Property ConstantWidth As Double
            Get
                If moVertices.Count = 0 Then Return 0
                Dim w = moVertices(0).StartWidth
                Return If(moVertices.All(Function(v) v.StartWidth = w AndAlso v.EndWidth = w), w, -1)
            End Get
            Set(ByVal value As Double)
                For Each v In moVertices
                    v.StartWidth = value : v.EndWidth = value
                Next
            End Set
        End Property

        Public Sub AddVertexAt(ByVal index As Integer, ByVal pt As Point2d, ByVal bulge As Double, ByVal startWidth As Double, ByVal endWidth As Double)
            If index < 0 OrElse index > moVertices.Count Then Throw New RtException(ErrorStatus.InvalidIndex)
            moVertices.Insert(index, New Vertex With {.P = pt, .Bulge = bulge, .StartWidth = startWidth, .EndWidth = endWidth})
        End Sub

        Private Function Check(ByVal index As Integer) As Integer
            If index < 0 OrElse index >= moVertices.Count Then Throw New RtException(ErrorStatus.InvalidIndex)
            Return index
        End Function

        Public Function GetPoint2dAt(ByVal index As Integer) As Point2d
            Return moVertices(Check(index)).P
        End Function

        Public Function GetPoint3dAt(ByVal value As Integer) As Point3d
            Dim p = GetPoint2dAt(value)
            Return New Point3d(p.X, p.Y, Elevation)
        End Function

        Public Sub SetPointAt(ByVal index As Integer, ByVal pt As Point2d)
            moVertices(Check(index)).P = pt
        End Sub

        Public Sub RemoveVertexAt(ByVal index As Integer)
            moVertices.RemoveAt(Check(index))
        End Sub

        Friend Function GetBulgeAt(ByVal index As Integer) As Double
            Return moVertices(Check(index)).Bulge
        End Function

        Friend Overrides Function Outline() As List(Of Point3d())
            Dim oPts As New List(Of Point3d)
            Dim n = moVertices.Count
            For i = 0 To n - 1
                Dim a = GetPoint3dAt(i)
                oPts.Add(a)
                If i = n - 1 AndAlso Not mbClosed Then Exit For
                Dim b = GetPoint3dAt((i + 1) Mod n)
                Dim u = moVertices(i).Bulge
                If u <> 0 Then
                    ' Arc through the segment: included angle 4*atan(bulge).
                    Dim th = 4 * Math.Atan(u), d = a.DistanceTo(b)
                    Dim r = d / (2 * Math.Sin(th / 2))
                    Dim mx = (a.X + b.X) / 2, my = (a.Y + b.Y) / 2
                    Dim h = r * Math.Cos(th / 2)
                    Dim nx = -(b.Y - a.Y) / d, ny = (b.X - a.X) / d
                    Dim c = New Point3d(mx + nx * h, my + ny * h, Elevation)
                    Dim a0 = Math.Atan2(a.Y - c.Y, a.X - c.X)
                    For k = 1 To 15
                        Dim t = a0 + th * k / 16
                        oPts.Add(New Point3d(c.X + Math.Abs(r) * Math.Cos(t), c.Y + Math.Abs(r) * Math.Sin(t), Elevation))
                    Next
                End If
            Next
            If mbClosed AndAlso n > 0 Then oPts.Add(GetPoint3dAt(0))
            Return New List(Of Point3d()) From {oPts.ToArray()}
        End Function

        Friend Overrides Sub Transform(ByVal m As Matrix3d)
            Dim det = m(0, 0) * m(1, 1) - m(0, 1) * m(1, 0)
            For Each v In moVertices
                Dim p = New Point3d(v.P.X, v.P.Y, Elevation).TransformBy(m)
                v.P = New Point2d(p.X, p.Y)
                If det < 0 Then v.Bulge = -v.Bulge
                v.StartWidth *= m.ScaleX : v.EndWidth *= m.ScaleX
            Next
        End Sub

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            MyBase.WriteXml(x)
            x.SetAttributeValue("closed", mbClosed)
            x.SetAttributeValue("elevation", Elevation)
            For Each v In moVertices
                x.Add(New XElement("Vertex", New XAttribute("at", DwgXml.PointText(v.P.X, v.P.Y, 0)),
                                   New XAttribute("bulge", v.Bulge), New XAttribute("widths", DwgXml.PointText(v.StartWidth, v.EndWidth, 0))))
            Next
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            MyBase.ReadXml(x, oMap)
            mbClosed = CBool(x.Attribute("closed"))
            Elevation = CDbl(x.Attribute("elevation"))
            moVertices.Clear()
            For Each e In x.Elements("Vertex")
                Dim p = DwgXml.ReadPoint(CStr(e.Attribute("at"))), w = DwgXml.ReadPoint(CStr(e.Attribute("widths")))
                moVertices.Add(New Vertex With {.P = New Point2d(p.X, p.Y), .Bulge = CDbl(e.Attribute("bulge")), .StartWidth = w.X, .EndWidth = w.Y})
            Next
        End Sub
    End Class

End Namespace
