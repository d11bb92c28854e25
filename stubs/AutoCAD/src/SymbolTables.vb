' Stand-in of the AutoCAD host's .NET API, namespace Autodesk.AutoCAD.DatabaseServices (data): typed
' values and result buffers, symbol tables and their records, dictionaries, xrecords, draw order.
' Plain in-memory behaviour that lets the plug-in's code run; it is not the host.

Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports RtException = Autodesk.AutoCAD.Runtime.Exception

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum DxfCode As Short
        Text = 1
        BinaryChunk = 310
        ExtendedDataAsciiString = 1000
        ExtendedDataRegAppName = 1001
        ExtendedDataBinaryChunk = 1004
        ExtendedDataReal = 1040
        ExtendedDataDist = 1041
        ExtendedDataInteger32 = 1071
    End Enum

    ''' <summary>One group code with its value.</summary>
    Public Structure TypedValue
        Public ReadOnly Property TypeCode As Short
        Public ReadOnly Property Value As Object

        Public Sub New(ByVal typeCode As Integer, ByVal value As Object)
            Me.TypeCode = CShort(typeCode)
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return "(" & TypeCode & "," & Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture) & ")"
        End Function
    End Structure

    ''' <summary>Walks the items taken when the walk starts: the one body of the typed enumerators below.</summary>
    Public MustInherit Class ArrayEnumerator(Of T)
        Implements IEnumerator

        Private ReadOnly maItems As T()
        Private miPos As Integer = -1

        Friend Sub New(ByVal aItems As T())
            maItems = aItems
        End Sub

        Public ReadOnly Property Current As T
            Get
                Return maItems(miPos)
            End Get
        End Property

        Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            miPos += 1
            Return miPos < maItems.Length
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            miPos = -1
        End Sub
    End Class

    Public Class ResultBufferEnumerator
        Inherits ArrayEnumerator(Of TypedValue)

        Friend Sub New(ByVal aValues As TypedValue())
            MyBase.New(aValues)
        End Sub
    End Class

    ''' <summary>A list of typed values (xdata, xrecord data, filters).</summary>
    Public Class ResultBuffer
        Inherits DisposableWrapper
        Implements IEnumerable

        Private ReadOnly moValues As New List(Of TypedValue)

        Public Sub New()
        End Sub

        Public Sub New(ParamArray values As TypedValue())
            If values IsNot Nothing Then moValues.AddRange(values.Select(AddressOf Held))
        End Sub

        Public Sub Add(ByVal value As TypedValue)
            moValues.Add(Held(value))
        End Sub

        Public Sub Add(ByVal value As Object)
            moValues.Add(Held(CType(value, TypedValue)))
        End Sub

        ''' <summary>The value as the buffer holds it: as in the host, a binary chunk is copied in.</summary>
        Private Shared Function Held(ByVal value As TypedValue) As TypedValue
            Dim aBytes = TryCast(value.Value, Byte())
            Return If(aBytes Is Nothing, value, New TypedValue(value.TypeCode, aBytes.Clone()))
        End Function

        Public Function AsArray() As TypedValue()
            Return moValues.ToArray()
        End Function

        Public Function GetEnumerator() As ResultBufferEnumerator
            Return New ResultBufferEnumerator(moValues.ToArray())
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>Walks the ids of a symbol table or a block's entities.</summary>
    Public Class SymbolTableEnumerator
        Inherits ArrayEnumerator(Of ObjectId)

        Friend Sub New(ByVal aIds As ObjectId())
            MyBase.New(aIds)
        End Sub
    End Class

    Public Class BlockTableRecordEnumerator
        Inherits SymbolTableEnumerator

        Friend Sub New(ByVal aIds As ObjectId())
            MyBase.New(aIds)
        End Sub
    End Class

    ''' <summary>A table of named records (blocks, layers, linetypes, text styles, applications, ...).</summary>
    Public MustInherit Class SymbolTable
        Inherits DBObject
        Implements IEnumerable

        Friend ReadOnly Records As New List(Of ObjectId)

        Friend Function Find(ByVal name As String) As ObjectId
            For Each oId In Records
                If Not oId.IsErased AndAlso String.Equals(CType(oId.Target, SymbolTableRecord).Name, name, StringComparison.OrdinalIgnoreCase) Then Return oId
            Next
            Return ObjectId.Null
        End Function

        Public Function Has(ByVal key As String) As Boolean
            Return Not Find(key).IsNull
        End Function

        Public Function Has(ByVal id As ObjectId) As Boolean
            Return Records.Contains(id) AndAlso Not id.IsErased
        End Function

        Default Public ReadOnly Property Item(ByVal key As String) As ObjectId
            Get
                Dim id = Find(key)
                If id.IsNull Then Throw New RtException(ErrorStatus.KeyNotFound, key)
                Return id
            End Get
        End Property

        ''' <summary>Adds a record (a unique name) to the table and the database.</summary>
        Public Function Add(ByVal value As SymbolTableRecord) As ObjectId
            AssertWrite()
            If String.IsNullOrEmpty(value.Name) AndAlso TypeOf value Is BlockTableRecord Then value.Name = Database.AnonymousName()
            If String.IsNullOrEmpty(value.Name) Then Throw New RtException(ErrorStatus.InvalidInput, "record name")
            If Has(value.Name) Then Throw New RtException(ErrorStatus.DuplicateRecordName, value.Name)
            Database.AddObject(value, ObjectId)
            Records.Add(value.ObjectId)
            Return value.ObjectId
        End Function

        Public Function GetEnumerator() As SymbolTableEnumerator
            Return New SymbolTableEnumerator(Records.Where(Function(i) Not i.IsErased).ToArray())
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Friend Overrides Function OwnedIds() As IEnumerable(Of ObjectId)
            Return MyBase.OwnedIds().Concat(Records)
        End Function

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            x.Add(DwgXml.WriteIds("Records", Records))
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            Records.Clear()
            Records.AddRange(DwgXml.ReadIds(x.Element("Records"), oMap))
        End Sub
    End Class

    Public MustInherit Class SymbolTableRecord
        Inherits DBObject

        Friend msName As String = ""

        Public Property Name As String
            Get
                Return msName
            End Get
            Set(ByVal value As String)
                If Database IsNot Nothing Then
                    AssertWrite()
                    Dim oTable = TryCast(mOwnerId.Target, SymbolTable)
                    Dim oOther = If(oTable Is Nothing, ObjectId.Null, oTable.Find(value))
                    If Not oOther.IsNull AndAlso oOther.Target IsNot Me Then Throw New RtException(ErrorStatus.DuplicateRecordName, value)
                End If
                msName = value
            End Set
        End Property

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            x.SetAttributeValue("name", msName)
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            msName = CStr(x.Attribute("name"))
        End Sub
    End Class

    Public Class BlockTable
        Inherits SymbolTable
    End Class

    Public Class LayerTable
        Inherits SymbolTable
    End Class

    Public Class LinetypeTable
        Inherits SymbolTable
    End Class

    Public Class TextStyleTable
        Inherits SymbolTable
    End Class

    Public Class RegAppTable
        Inherits SymbolTable
    End Class

    Public Class ViewportTable
        Inherits SymbolTable
    End Class

    Public Class ViewTable
        Inherits SymbolTable
    End Class

    Public Class RegAppTableRecord
        Inherits SymbolTableRecord
    End Class

    Public Class LinetypeTableRecord
        Inherits SymbolTableRecord

        Public Property AsciiDescription As String = ""

        ''' <summary>The pattern: dash lengths (a gap negative, a dot 0), repeated along a line.</summary>
        Friend ReadOnly Dashes As New List(Of Double)

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            MyBase.WriteXml(x)
            x.SetAttributeValue("description", AsciiDescription)
            x.SetAttributeValue("pattern", String.Join(" ", Dashes.Select(Function(d) DwgXml.Num(d))))
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            MyBase.ReadXml(x, oMap)
            AsciiDescription = CStr(x.Attribute("description"))
            Dashes.Clear()
            Dashes.AddRange(If(CStr(x.Attribute("pattern")), "").Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) DwgXml.ParseNum(s)))
        End Sub
    End Class

    Public Class TextStyleTableRecord
        Inherits SymbolTableRecord
    End Class

    Public Class LayerTableRecord
        Inherits SymbolTableRecord

        ''' <summary>
        ''' LayerTableRecord's properties take a new value with no write check here, and so do
        ''' AsciiDescription and the view records' properties. They therefore change a record opened
        ''' for read, where AutoCAD throws eNotOpenForWrite.
        ''' </summary>
        Public Property Color As Colors.Color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, 7)
        Public Property LinetypeObjectId As ObjectId
        Public Property LineWeight As LineWeight = LineWeight.ByLineWeightDefault

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            MyBase.WriteXml(x)
            x.SetAttributeValue("color", Color.ToString())
            x.SetAttributeValue("linetype", DwgXml.IdText(LinetypeObjectId))
            x.SetAttributeValue("lineweight", CInt(LineWeight))
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            MyBase.ReadXml(x, oMap)
            Color = Colors.Color.Parse(CStr(x.Attribute("color")))
            LinetypeObjectId = DwgXml.ReadId(CStr(x.Attribute("linetype")), oMap)
            LineWeight = CType(CInt(x.Attribute("lineweight")), LineWeight)
        End Sub
    End Class

    Public MustInherit Class AbstractViewTableRecord
        Inherits SymbolTableRecord

        Public Property CenterPoint As Point2d
        Public Property Height As Double = 10
        Public Property Width As Double = 10
        Public Property Target As Point3d
        Public Property ViewDirection As Vector3d = New Vector3d(0, 0, 1)
        Public Property ViewTwist As Double

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            MyBase.WriteXml(x)
            x.SetAttributeValue("center", DwgXml.PointText(CenterPoint.X, CenterPoint.Y, 0))
            x.SetAttributeValue("size", DwgXml.PointText(Width, Height, ViewTwist))
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            MyBase.ReadXml(x, oMap)
            Dim c = DwgXml.ReadPoint(CStr(x.Attribute("center")))
            CenterPoint = New Point2d(c.X, c.Y)
            Dim s = DwgXml.ReadPoint(CStr(x.Attribute("size")))
            Width = s.X : Height = s.Y : ViewTwist = s.Z
        End Sub
    End Class

    Public Class ViewTableRecord
        Inherits AbstractViewTableRecord
    End Class

    Public Class ViewportTableRecord
        Inherits AbstractViewTableRecord

        Public Property GridIncrements As Point2d = New Point2d(0.5, 0.5)
        Public Property SnapIncrements As Point2d = New Point2d(0.5, 0.5)
        Public Property GridMajor As Integer = 5

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            MyBase.WriteXml(x)
            x.SetAttributeValue("grid", DwgXml.PointText(GridIncrements.X, GridIncrements.Y, GridMajor))
            x.SetAttributeValue("snap", DwgXml.PointText(SnapIncrements.X, SnapIncrements.Y, 0))
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            MyBase.ReadXml(x, oMap)
            Dim g = DwgXml.ReadPoint(CStr(x.Attribute("grid")))
            GridIncrements = New Point2d(g.X, g.Y) : GridMajor = CInt(g.Z)
            Dim s = DwgXml.ReadPoint(CStr(x.Attribute("snap")))
            SnapIncrements = New Point2d(s.X, s.Y)
        End Sub
    End Class

    Public Structure DBDictionaryEntry
        Public ReadOnly Property Key As String
        Public ReadOnly Property Value As ObjectId

        Public Sub New(ByVal key As String, ByVal value As ObjectId)
            Me.Key = key
            Me.Value = value
        End Sub
    End Structure

    Public Class DbDictionaryEnumerator
        Inherits ArrayEnumerator(Of DBDictionaryEntry)

        Friend Sub New(ByVal aEntries As DBDictionaryEntry())
            MyBase.New(aEntries)
        End Sub
    End Class

    ''' <summary>A dictionary of named objects that it owns.</summary>
    Public Class DBDictionary
        Inherits DBObject
        Implements IEnumerable

        Friend ReadOnly Entries As New List(Of DBDictionaryEntry)

        Private Function IndexOf(ByVal key As String) As Integer
            Return Entries.FindIndex(Function(e) String.Equals(e.Key, key, StringComparison.OrdinalIgnoreCase) AndAlso Not e.Value.IsErased)
        End Function

        Public Function Contains(ByVal key As String) As Boolean
            Return IndexOf(key) >= 0
        End Function

        Public Function GetAt(ByVal key As String) As ObjectId
            Dim i = IndexOf(key)
            If i < 0 Then Throw New RtException(ErrorStatus.KeyNotFound, key)
            Return Entries(i).Value
        End Function

        ''' <summary>Puts the object under the key (replacing an entry of that key) and into the database.</summary>
        Public Function SetAt(ByVal searchKey As String, ByVal newValue As DBObject) As ObjectId
            AssertWrite()
            If newValue.Database Is Nothing Then Database.AddObject(newValue, ObjectId)
            Dim i = IndexOf(searchKey)
            ' A key that is already present keeps its place here and only gets the new id, and the
            ' object it held stays in the database unerased. AutoCAD instead erases the object of
            ' the replaced entry.
            If i >= 0 Then
                Entries(i) = New DBDictionaryEntry(searchKey, newValue.ObjectId)
            Else
                Entries.Add(New DBDictionaryEntry(searchKey, newValue.ObjectId))
            End If
            Return newValue.ObjectId
        End Function

        Public Function Remove(ByVal key As String) As ObjectId
            AssertWrite()
            Dim i = IndexOf(key)
            If i < 0 Then Throw New RtException(ErrorStatus.KeyNotFound, key)
            Dim id = Entries(i).Value
            Entries.RemoveAt(i)
            Return id
        End Function

        ''' <summary>Removes the entry of the object (erased or not).</summary>
        Public Sub Remove(ByVal objId As ObjectId)
            AssertWrite()
            Dim i = Entries.FindIndex(Function(e) e.Value = objId)
            If i < 0 Then Throw New RtException(ErrorStatus.KeyNotFound, objId.ToString())
            Entries.RemoveAt(i)
        End Sub

        Public Function GetEnumerator() As DbDictionaryEnumerator
            Return New DbDictionaryEnumerator(Entries.Where(Function(e) Not e.Value.IsErased).ToArray())
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Friend Overrides Function OwnedIds() As IEnumerable(Of ObjectId)
            Return MyBase.OwnedIds().Concat(Entries.Select(Function(e) e.Value))
        End Function

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            For Each e In Entries
                x.Add(New XElement("Entry", New XAttribute("key", e.Key), New XAttribute("id", DwgXml.IdText(e.Value))))
            Next
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            Entries.Clear()
            For Each e In x.Elements("Entry")
                Entries.Add(New DBDictionaryEntry(CStr(e.Attribute("key")), DwgXml.ReadId(CStr(e.Attribute("id")), oMap)))
            Next
        End Sub
    End Class

    ''' <summary>An object holding a list of typed values.</summary>
    Public Class Xrecord
        Inherits DBObject

        Private moData As New List(Of TypedValue)

        Public Property Data As ResultBuffer
            Get
                Return If(moData.Count = 0, Nothing, New ResultBuffer(moData.ToArray()))
            End Get
            Set(ByVal value As ResultBuffer)
                AssertWrite()
                moData = If(value Is Nothing, New List(Of TypedValue), value.AsArray().ToList())
            End Set
        End Property

        Friend Overrides Sub WriteXml(ByVal x As XElement)
            x.Add(DwgXml.WriteValues("Data", moData))
        End Sub

        Friend Overrides Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            moData = DwgXml.ReadValues(x.Element("Data"), oMap)
        End Sub
    End Class

    ''' <summary>The draw order of a block's entities: the order of the block's entity list.</summary>
    Public Class DrawOrderTable
        Inherits DBObject

        Public Sub MoveToTop(ByVal entityIds As ObjectIdCollection)
            AssertWrite()
            Dim oBlock = TryCast(mOwnerId.Target, BlockTableRecord)
            If oBlock Is Nothing Then Return
            ' Moving an entity to the top here reorders the block's own entity list, so a later
            ' walk of the block meets the moved entities last. In AutoCAD the order lives in the
            ' draw order table, and a walk of the block keeps its own order.
            For Each oId In entityIds
                If oBlock.Entities.Remove(oId) Then oBlock.Entities.Add(oId)
            Next
        End Sub

    End Class

End Namespace
