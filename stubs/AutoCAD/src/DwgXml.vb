' Stand-in of the AutoCAD host's drawing files: one plain XML format of the stand-in's own, used by
' ReadDwgFile, SaveAs, DxfOut and opening a drawing whatever the file's extension. Each object is an
' element named by its kind with its handle, owner and state; ids are written as handles. The same
' state writing serves undo (Abort) and copies (Clone, Wblock, Insert). It is not the host's format.

Imports System.Globalization
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports RtException = Autodesk.AutoCAD.Runtime.Exception

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>
    ''' Writing sets a thread-static flag so that every id in the state is written as its handle,
    ''' with erased ones left out, and the flag is restored in Finally. Outside that flag, an id is
    ''' written as "#" and its OldIdPtr as a decimal number. The Reader turns such an id back
    ''' through an IdMapping for copies. Reading runs in two passes: it first creates an empty
    ''' object of the named kind for each element and registers it under its handle, then fills in
    ''' owners, extension dictionaries and states, so an object may refer to one that comes later in
    ''' the file. Header values go through CallByName by property name, with Insunits carried as an
    ''' integer.
    ''' </summary>
    Friend NotInheritable Class DwgXml

        Private Sub New()
        End Sub

        Friend Const RootName As String = "CadDrawing"

        ''' <summary>True while a file is written: ids are then written as handles, erased objects left out.</summary>
        <ThreadStatic> Private Shared mbFileMode As Boolean

        ''' <summary>Turns the ids read back into ids: of the file (handles) or of a copy (mapped ids).</summary>
        Friend Class Reader
            Private ReadOnly moDb As Database
            Private ReadOnly moMap As IdMapping
            Private ReadOnly moSource As Database

            Friend Sub New(ByVal oDb As Database, ByVal oMap As IdMapping, ByVal oSource As Database)
                moDb = oDb : moMap = oMap : moSource = oSource
            End Sub

            Friend Function Resolve(ByVal s As String) As ObjectId
                If s.StartsWith("#") Then
                    Dim id = New ObjectId(New IntPtr(Long.Parse(s.Substring(1), CultureInfo.InvariantCulture)))
                    If moMap Is Nothing OrElse id.IsNull Then Return id
                    If moMap.Contains(id) Then Return moMap(id).Value
                    If id.Database IsNot moDb AndAlso id.Database Is moSource Then Return moDb.ForeignId(id, moMap)
                    Return id
                End If
                Dim o As DBObject = Nothing
                If moDb.Objects.TryGetValue(Long.Parse(s, NumberStyles.HexNumber, CultureInfo.InvariantCulture), o) Then Return o.ObjectId
                Return ObjectId.Null
            End Function
        End Class

        Friend Shared Function Num(ByVal d As Double) As String
            Return d.ToString("R", CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function ParseNum(ByVal s As String) As Double
            Return Double.Parse(s, CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function PointText(ByVal x As Double, ByVal y As Double, ByVal z As Double) As String
            Return Num(x) & "," & Num(y) & "," & Num(z)
        End Function

        Friend Shared Function PointText(ByVal p As Point3d) As String
            Return PointText(p.X, p.Y, p.Z)
        End Function

        Friend Shared Function ReadPoint(ByVal s As String) As Point3d
            Dim a = s.Split(","c)
            Return New Point3d(ParseNum(a(0)), ParseNum(a(1)), If(a.Length > 2, ParseNum(a(2)), 0))
        End Function

        Friend Shared Function IdText(ByVal id As ObjectId) As String
            If id.IsNull Then Return ""
            If mbFileMode Then Return If(id.IsErased, "", id.Handle.ToString())
            Return "#" & id.OldIdPtr.ToInt64().ToString(CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function ReadId(ByVal s As String, ByVal oMap As Reader) As ObjectId
            If String.IsNullOrEmpty(s) Then Return ObjectId.Null
            If oMap Is Nothing Then oMap = New Reader(Nothing, Nothing, Nothing)
            Return oMap.Resolve(s)
        End Function

        Friend Shared Function WriteIds(ByVal sName As String, ByVal ids As IEnumerable(Of ObjectId)) As XElement
            Return New XElement(sName, String.Join(" ", ids.Select(Function(i) IdText(i)).Where(Function(s) s <> "")))
        End Function

        Friend Shared Function ReadIds(ByVal x As XElement, ByVal oMap As Reader) As List(Of ObjectId)
            If x Is Nothing Then Return New List(Of ObjectId)
            Return x.Value.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) ReadId(s, oMap)).Where(Function(i) Not i.IsNull).ToList()
        End Function

        ''' <summary>A value with its type: text, numbers, flags, bytes (base64), points, ids, handles.</summary>
        Friend Shared Function WriteObject(ByVal sName As String, ByVal o As Object) As XElement
            Dim x As New XElement(sName)
            If o Is Nothing Then Return x
            Dim sType As String, sText As String
            Select Case True
                Case TypeOf o Is String : sType = "string" : sText = CStr(o)
                Case TypeOf o Is Double, TypeOf o Is Single, TypeOf o Is Decimal : sType = "real" : sText = Num(Convert.ToDouble(o))
                Case TypeOf o Is Short : sType = "int16" : sText = o.ToString()
                Case TypeOf o Is Integer : sType = "int32" : sText = o.ToString()
                Case TypeOf o Is Long : sType = "int64" : sText = o.ToString()
                Case TypeOf o Is Byte : sType = "byte" : sText = o.ToString()
                Case TypeOf o Is Boolean : sType = "bool" : sText = o.ToString()
                Case TypeOf o Is Byte() : sType = "bytes" : sText = Convert.ToBase64String(CType(o, Byte()))
                Case TypeOf o Is Point3d : sType = "point" : sText = PointText(CType(o, Point3d))
                Case TypeOf o Is ObjectId : sType = "id" : sText = IdText(CType(o, ObjectId))
                Case TypeOf o Is Handle : sType = "handle" : sText = CType(o, Handle).ToString()
                Case TypeOf o Is Date : sType = "date" : sText = CDate(o).ToString("o", CultureInfo.InvariantCulture)
                Case Else : sType = "string" : sText = Convert.ToString(o, CultureInfo.InvariantCulture)
            End Select
            x.SetAttributeValue("type", sType)
            x.Value = sText
            Return x
        End Function

        Friend Shared Function ReadObject(ByVal x As XElement, Optional ByVal oMap As Reader = Nothing) As Object
            Dim s = x.Value
            Select Case CStr(x.Attribute("type"))
                Case Nothing : Return Nothing
                Case "real" : Return ParseNum(s)
                Case "int16" : Return Short.Parse(s, CultureInfo.InvariantCulture)
                Case "int32" : Return Integer.Parse(s, CultureInfo.InvariantCulture)
                Case "int64" : Return Long.Parse(s, CultureInfo.InvariantCulture)
                Case "byte" : Return Byte.Parse(s, CultureInfo.InvariantCulture)
                Case "bool" : Return Boolean.Parse(s)
                Case "bytes" : Return Convert.FromBase64String(s)
                Case "point" : Return ReadPoint(s)
                Case "id" : Return ReadId(s, oMap)
                Case "handle" : Return New Handle(Long.Parse(s, NumberStyles.HexNumber, CultureInfo.InvariantCulture))
                Case "date" : Return Date.Parse(s, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind)
                Case Else : Return s
            End Select
        End Function

        Friend Shared Function WriteValues(ByVal sName As String, ByVal oValues As IEnumerable(Of TypedValue)) As XElement
            Dim x As New XElement(sName)
            For Each v In oValues
                Dim e = WriteObject("V", v.Value)
                e.SetAttributeValue("code", v.TypeCode)
                x.Add(e)
            Next
            Return x
        End Function

        Friend Shared Function ReadValues(ByVal x As XElement, ByVal oMap As Reader) As List(Of TypedValue)
            If x Is Nothing Then Return New List(Of TypedValue)
            Return x.Elements("V").Select(Function(e) New TypedValue(CInt(e.Attribute("code")), ReadObject(e, oMap))).ToList()
        End Function

        ' ---- whole drawings ----

        Private Shared ReadOnly masHeader As String() = {"Clayer", "Celtscale", "Ltscale", "Insunits", "LightingUnits", "MsLtScale", "MsOleScale", "ViewportScaleDefault", "TileMode", "Orthomode", "Extmin", "Extmax"}

        Friend Shared Function Write(ByVal oDb As Database, ByVal eVersion As DwgVersion) As XDocument
            Dim bOld = mbFileMode
            mbFileMode = True
            Try
                Dim oRoot As New XElement(RootName, New XAttribute("version", eVersion.ToString()), New XAttribute("nexthandle", oDb.mlNextHandle.ToString("X")))
                Dim oHeader As New XElement("Header")
                For Each s In masHeader
                    oHeader.Add(WriteObject(s, If(s = "Insunits", CInt(oDb.Insunits), CallByName(oDb, s, CallType.Get))))
                Next
                For Each kv In {("BlockTable", oDb.mBlockTableId), ("LayerTable", oDb.mLayerTableId), ("LinetypeTable", oDb.mLinetypeTableId),
                                ("TextStyleTable", oDb.mTextStyleTableId), ("RegAppTable", oDb.mRegAppTableId), ("ViewportTable", oDb.mViewportTableId),
                                ("ViewTable", oDb.mViewTableId), ("NamedObjects", oDb.mNamedObjectsId)}
                    oHeader.Add(New XElement(kv.Item1 & "Id", IdText(kv.Item2)))
                Next
                oRoot.Add(oHeader)
                Dim oObjects As New XElement("Objects")
                For Each o In oDb.Objects.Values
                    If o.IsErased OrElse o.ObjectId.IsEffectivelyErased Then Continue For
                    Dim oState = o.WriteState()
                    Dim x As New XElement(oState.Name, New XAttribute("handle", o.Handle.ToString()), New XAttribute("owner", IdText(o.OwnerId)))
                    If Not o.mExtDictId.IsNull Then x.SetAttributeValue("extdict", IdText(o.mExtDictId))
                    x.Add(oState.Attributes(), oState.Nodes())
                    oObjects.Add(x)
                Next
                oRoot.Add(oObjects)
                Return New XDocument(oRoot)
            Finally
                mbFileMode = bOld
            End Try
        End Function

        Friend Shared Sub Read(ByVal oDb As Database, ByVal oDoc As XDocument)
            Dim oRoot = oDoc.Root
            If oRoot Is Nothing OrElse oRoot.Name.LocalName <> RootName Then Throw New RtException(ErrorStatus.FilerError, "not a drawing file of this format")
            If oDb.Objects.Count > 0 Then Throw New RtException(ErrorStatus.InvalidInput, "the database is not empty")
            Dim oReader As New Reader(oDb, Nothing, Nothing)
            Dim oElements = oRoot.Element("Objects").Elements().ToList()
            ' First every object with its handle, then their states (which refer to one another).
            For Each x In oElements
                Dim t = GetType(DBObject).Assembly.GetType("Autodesk.AutoCAD.DatabaseServices." & x.Name.LocalName)
                If t Is Nothing OrElse Not GetType(DBObject).IsAssignableFrom(t) Then Throw New RtException(ErrorStatus.FilerError, "unknown object kind " & x.Name.LocalName)
                Dim o = CType(Activator.CreateInstance(t, True), DBObject)
                o.Database = oDb
                o.mHandle = New Handle(Long.Parse(CStr(x.Attribute("handle")), NumberStyles.HexNumber, CultureInfo.InvariantCulture))
                o.SessionId = ObjectId.Register(o)
                o.mbOpen = False
                o.mOpenMode = OpenMode.ForRead
                oDb.Objects(o.mHandle.Value) = o
            Next
            For Each x In oElements
                Dim o = oDb.Objects(Long.Parse(CStr(x.Attribute("handle")), NumberStyles.HexNumber, CultureInfo.InvariantCulture))
                o.mOwnerId = ReadId(CStr(x.Attribute("owner")), oReader)
                o.mExtDictId = ReadId(CStr(x.Attribute("extdict")), oReader)
                o.ReadState(x, oReader)
            Next
            oDb.mlNextHandle = Long.Parse(CStr(oRoot.Attribute("nexthandle")), NumberStyles.HexNumber, CultureInfo.InvariantCulture)
            Dim oHeader = oRoot.Element("Header")
            For Each s In masHeader
                Dim v = ReadObject(oHeader.Element(s), oReader)
                If s = "Insunits" Then oDb.Insunits = CType(CInt(v), UnitsValue) Else CallByName(oDb, s, CallType.Let, v)
            Next
            oDb.mBlockTableId = ReadId(oHeader.Element("BlockTableId").Value, oReader)
            oDb.mLayerTableId = ReadId(oHeader.Element("LayerTableId").Value, oReader)
            oDb.mLinetypeTableId = ReadId(oHeader.Element("LinetypeTableId").Value, oReader)
            oDb.mTextStyleTableId = ReadId(oHeader.Element("TextStyleTableId").Value, oReader)
            oDb.mRegAppTableId = ReadId(oHeader.Element("RegAppTableId").Value, oReader)
            oDb.mViewportTableId = ReadId(oHeader.Element("ViewportTableId").Value, oReader)
            oDb.mViewTableId = ReadId(oHeader.Element("ViewTableId").Value, oReader)
            oDb.mNamedObjectsId = ReadId(oHeader.Element("NamedObjectsId").Value, oReader)
        End Sub

        ''' <summary>Writes the file; a DXF file (DxfOut) is marked as one, as only DxfIn reads it back.</summary>
        Friend Shared Sub Save(ByVal oDb As Database, ByVal sFile As String, ByVal eVersion As DwgVersion, Optional ByVal bDxf As Boolean = False)
            Try
                Using oWriter As New IO.StreamWriter(sFile, False, New Text.UTF8Encoding(False))
                    Dim oDoc = Write(oDb, eVersion)
                    If bDxf Then oDoc.Root.SetAttributeValue("format", "dxf")
                    oDoc.Save(oWriter)
                End Using
            Catch ex As IO.IOException
                Throw New RtException(ErrorStatus.FilerError, ex.Message)
            Catch ex As UnauthorizedAccessException
                Throw New RtException(ErrorStatus.FilerError, ex.Message)
            End Try
        End Sub

        ''' <summary>Reads the file: a DWG (bDxf False), a DXF (True) or either (Nothing, as opening a drawing).</summary>
        Friend Shared Sub Load(ByVal oDb As Database, ByVal sFile As String, Optional ByVal bDxf As Boolean? = False)
            If Not IO.File.Exists(sFile) Then Throw New RtException(ErrorStatus.FileNotFound, sFile)
            Dim oDoc As XDocument
            Try
                oDoc = XDocument.Load(sFile)
            Catch ex As Xml.XmlException
                Throw New RtException(ErrorStatus.FilerError, sFile & ": " & ex.Message)
            End Try
            If bDxf.HasValue AndAlso bDxf.Value <> (CStr(oDoc.Root?.Attribute("format")) = "dxf") Then
                Throw New RtException(ErrorStatus.FilerError, sFile & ": not a " & If(bDxf.Value, "DXF", "DWG") & " file")
            End If
            Read(oDb, oDoc)
            oDb.Filename = sFile
        End Sub
    End Class

End Namespace
