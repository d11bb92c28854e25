' Stand-in of the AutoCAD host's .NET API, namespace Autodesk.AutoCAD.DatabaseServices (database): the
' drawing database with its tables, header values, object events, cloning between databases and the
' drawing files (one plain XML format of the stand-in's own, see DwgXml). It is not the host.

Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports RtException = Autodesk.AutoCAD.Runtime.Exception

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum DwgVersion
        AC1014 = 23
        AC1015 = 25
        AC1018 = 26
        AC1021 = 27
        AC1024 = 29
        AC1027 = 31
        AC1032 = 33
        Current = 33
    End Enum

    Public Enum DuplicateRecordCloning
        Replace = 2
    End Enum

    Public NotInheritable Class HostApplicationServices
        Private Sub New()
        End Sub

        ''' <summary>The database that calls without one work on (the active drawing's).</summary>
        Public Shared Property WorkingDatabase As Database
    End Class

    Public NotInheritable Class SymbolUtilityServices
        Private Sub New()
        End Sub

        Public Shared Function GetBlockModelSpaceId(ByVal db As Database) As ObjectId
            Return db.BlockTable.Find(BlockTableRecord.ModelSpace)
        End Function
    End Class

    Public Class LongTransaction
        Inherits DBObject

        Public Property OriginBlock As ObjectId
    End Class

    ''' <summary>
    ''' A drawing: its objects by handle, the symbol tables and named-objects dictionary, the header values
    ''' the plug-ins read, transactions and object events.
    ''' </summary>
    Public Class Database
        Inherits DisposableWrapper

        Friend ReadOnly Objects As New SortedDictionary(Of Long, DBObject)
        Friend mlNextHandle As Long = 1
        Private ReadOnly moManager As TransactionManager
        Private miAnonymous As Integer

        Friend mBlockTableId, mLayerTableId, mLinetypeTableId, mTextStyleTableId, mRegAppTableId, mViewportTableId, mViewTableId, mNamedObjectsId As ObjectId

        Public Event ObjectAppended As ObjectEventHandler
        Public Event ObjectModified As ObjectEventHandler
        Public Event ObjectErased As ObjectErasedEventHandler
        Public Event ObjectReappended As ObjectEventHandler
        Public Event ObjectUnappended As ObjectEventHandler
        Public Event ObjectOpenedForModify As ObjectEventHandler

        ''' <summary>A database with the default tables and records, or an empty one to read a file into.</summary>
        Public Sub New(ByVal buildDefaultDrawing As Boolean, ByVal noDocument As Boolean)
            moManager = New TransactionManager(Me)
            If Not buildDefaultDrawing Then Return
            mBlockTableId = AddRoot(New BlockTable)
            mLayerTableId = AddRoot(New LayerTable)
            mLinetypeTableId = AddRoot(New LinetypeTable)
            mTextStyleTableId = AddRoot(New TextStyleTable)
            mRegAppTableId = AddRoot(New RegAppTable)
            mViewportTableId = AddRoot(New ViewportTable)
            mViewTableId = AddRoot(New ViewTable)
            mNamedObjectsId = AddRoot(New DBDictionary)
            BlockTable.Add(New BlockTableRecord With {.Name = BlockTableRecord.ModelSpace})
            BlockTable.Add(New BlockTableRecord With {.Name = BlockTableRecord.PaperSpace})
            For Each s In {"ByBlock", "ByLayer", "Continuous"}
                LinetypeTable.Add(New LinetypeTableRecord With {.Name = s})
            Next
            LayerTable.Add(New LayerTableRecord With {.Name = "0", .LinetypeObjectId = LinetypeTable.Find("Continuous")})
            TextStyleTable.Add(New TextStyleTableRecord With {.Name = "Standard"})
            RegAppTable.Add(New RegAppTableRecord With {.Name = "ACAD"})
            ViewportTable.Add(New ViewportTableRecord With {.Name = "*Active"})
            Dim oStyles As New DBDictionary
            NamedObjects.SetAt("ACAD_TABLESTYLE", oStyles)
            oStyles.SetAt("Standard", New TableStyle)
            NamedObjects.SetAt("ACAD_GROUP", New DBDictionary)
            For Each o In Objects.Values
                o.CloseOpen()
            Next
        End Sub

        Private Function AddRoot(ByVal o As DBObject) As ObjectId
            AddObject(o, ObjectId.Null)
            Return o.ObjectId
        End Function

        ''' <summary>Makes the object resident: a new handle, its owner, open for write; raises ObjectAppended.</summary>
        Friend Sub AddObject(ByVal o As DBObject, ByVal ownerId As ObjectId, Optional ByVal bRaise As Boolean = True)
            If o.Database IsNot Nothing Then Throw New RtException(ErrorStatus.InvalidInput, "object is already in a database")
            o.Database = Me
            o.mHandle = New Handle(mlNextHandle)
            mlNextHandle += 1
            o.SessionId = ObjectId.Register(o)
            o.mOwnerId = ownerId
            o.mbOpen = True
            o.mOpenMode = OpenMode.ForWrite
            Objects(o.mHandle.Value) = o
            If bRaise Then RaiseEvent ObjectAppended(Me, New ObjectEventArgs(o))
        End Sub

        ''' <summary>Takes an object (added in an aborted transaction) out of the database again.</summary>
        Friend Sub Unappend(ByVal o As DBObject)
            For Each oOwner In Objects.Values
                Dim t = TryCast(oOwner, SymbolTable)
                If t IsNot Nothing Then t.Records.Remove(o.ObjectId)
                Dim b = TryCast(oOwner, BlockTableRecord)
                If b IsNot Nothing Then b.Entities.Remove(o.ObjectId)
                Dim r = TryCast(oOwner, BlockReference)
                If r IsNot Nothing Then r.Attributes.Remove(o.ObjectId)
                Dim d = TryCast(oOwner, DBDictionary)
                If d IsNot Nothing Then d.Entries.RemoveAll(Function(e) e.Value = o.ObjectId)
            Next
            RaiseEvent ObjectUnappended(Me, New ObjectEventArgs(o))
            Objects.Remove(o.mHandle.Value)
            o.mbErased = True
        End Sub

        Friend Function AllObjects() As List(Of DBObject)
            Return Objects.Values.ToList()
        End Function

        Friend Sub RaiseModified(ByVal o As DBObject)
            RaiseEvent ObjectModified(Me, New ObjectEventArgs(o))
        End Sub

        Friend Sub RaiseErased(ByVal o As DBObject, ByVal bErased As Boolean)
            RaiseEvent ObjectErased(Me, New ObjectErasedEventArgs(o, bErased))
            If Not bErased Then RaiseEvent ObjectReappended(Me, New ObjectEventArgs(o))
        End Sub

        Friend Sub RaiseOpenedForModify(ByVal o As DBObject)
            RaiseEvent ObjectOpenedForModify(Me, New ObjectEventArgs(o))
        End Sub

        Friend Function AnonymousName(Optional ByVal sPrefix As String = "*U") As String
            miAnonymous += 1
            While BlockTable.Has(sPrefix & miAnonymous)
                miAnonymous += 1
            End While
            Return sPrefix & miAnonymous
        End Function

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return moManager
            End Get
        End Property

        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return mBlockTableId
            End Get
        End Property

        Public ReadOnly Property LayerTableId As ObjectId
            Get
                Return mLayerTableId
            End Get
        End Property

        Public ReadOnly Property LinetypeTableId As ObjectId
            Get
                Return mLinetypeTableId
            End Get
        End Property

        Public ReadOnly Property TextStyleTableId As ObjectId
            Get
                Return mTextStyleTableId
            End Get
        End Property

        Public ReadOnly Property RegAppTableId As ObjectId
            Get
                Return mRegAppTableId
            End Get
        End Property

        Public ReadOnly Property ViewportTableId As ObjectId
            Get
                Return mViewportTableId
            End Get
        End Property

        Public ReadOnly Property NamedObjectsDictionaryId As ObjectId
            Get
                Return mNamedObjectsId
            End Get
        End Property

        Public ReadOnly Property TableStyleDictionaryId As ObjectId
            Get
                Return NamedObjects.GetAt("ACAD_TABLESTYLE")
            End Get
        End Property

        ''' <summary>Model space, or the block open in the block editor.</summary>
        Public ReadOnly Property CurrentSpaceId As ObjectId
            Get
                If Not EditorSpaceId.IsNull AndAlso Not EditorSpaceId.IsErased Then Return EditorSpaceId
                Return BlockTable.Find(BlockTableRecord.ModelSpace)
            End Get
        End Property

        ''' <summary>The block open in the block editor (Null when it is closed).</summary>
        Friend Property EditorSpaceId As ObjectId = ObjectId.Null

        Friend ReadOnly Property BlockTable As BlockTable
            Get
                Return CType(mBlockTableId.Target, BlockTable)
            End Get
        End Property

        Friend ReadOnly Property LayerTable As LayerTable
            Get
                Return CType(mLayerTableId.Target, LayerTable)
            End Get
        End Property

        Friend ReadOnly Property LinetypeTable As LinetypeTable
            Get
                Return CType(mLinetypeTableId.Target, LinetypeTable)
            End Get
        End Property

        Friend ReadOnly Property TextStyleTable As TextStyleTable
            Get
                Return CType(mTextStyleTableId.Target, TextStyleTable)
            End Get
        End Property

        Friend ReadOnly Property RegAppTable As RegAppTable
            Get
                Return CType(mRegAppTableId.Target, RegAppTable)
            End Get
        End Property

        Friend ReadOnly Property ViewportTable As ViewportTable
            Get
                Return CType(mViewportTableId.Target, ViewportTable)
            End Get
        End Property

        Friend ReadOnly Property NamedObjects As DBDictionary
            Get
                Return CType(mNamedObjectsId.Target, DBDictionary)
            End Get
        End Property

        ' Header values (saved with the drawing).
        Public Property Clayer As String = "0"
        Public Property Celtscale As Double = 1
        Public Property Ltscale As Double = 1
        Public Property Insunits As UnitsValue = UnitsValue.Undefined
        Public Property LightingUnits As Integer
        Public Property MsLtScale As Boolean = True
        Public Property MsOleScale As Double = 1
        Public Property ViewportScaleDefault As Double = 1
        Public Property TileMode As Boolean = True
        Public Property Orthomode As Boolean
        Public Property Extmin As Point3d = New Point3d(1.0E+20, 1.0E+20, 1.0E+20)
        Public Property Extmax As Point3d = New Point3d(-1.0E+20, -1.0E+20, -1.0E+20)
        Friend Property Filename As String = ""

        ''' <summary>The id of the object with the handle; unknown handles fail (or give Null when asked to create).</summary>
        Public Function GetObjectId(ByVal createIfNotFound As Boolean, ByVal objHandle As Handle, ByVal identifier As Integer) As ObjectId
            Dim o As DBObject = Nothing
            If Objects.TryGetValue(objHandle.Value, o) Then Return o.ObjectId
            If createIfNotFound Then Return ObjectId.Null
            Throw New RtException(ErrorStatus.UnknownHandle, objHandle.ToString())
        End Function

        Friend Function TryGetObjectId(ByVal objHandle As Handle, ByRef id As ObjectId) As Boolean
            Dim o As DBObject = Nothing
            If Not Objects.TryGetValue(objHandle.Value, o) Then Return False
            id = o.ObjectId
            Return True
        End Function

        ' ---- drawing files ----

        Public Sub ReadDwgFile(ByVal fileName As String, ByVal fileSharing As IO.FileShare, ByVal allowCPConversion As Boolean, ByVal password As String)
            DwgXml.Load(Me, fileName)
        End Sub

        ''' <summary>The file is read whole on ReadDwgFile, so nothing stays open.</summary>
        Public Sub CloseInput(ByVal closeFile As Boolean)
        End Sub

        Public Sub SaveAs(ByVal fileName As String, ByVal version As DwgVersion)
            DwgXml.Save(Me, fileName, version)
            Filename = fileName
        End Sub

        ''' <summary>Writes the drawing in the stand-in's one file format (whatever the extension), marked as DXF: ReadDwgFile refuses it, as the host does.</summary>
        Public Sub DxfOut(ByVal fileName As String, ByVal precision As Integer, ByVal dwgVer As DwgVersion)
            DwgXml.Save(Me, fileName, dwgVer, True)
        End Sub

        ''' <summary>Reads a DXF file written by DxfOut into this (empty) database.</summary>
        Public Sub DxfIn(ByVal fileName As String, ByVal logFilename As String)
            DwgXml.Load(Me, fileName, True)
        End Sub

        ' ---- extents, linetypes ----

        ''' <summary>Sets Extmin/Extmax from the model space entities.</summary>
        Public Sub UpdateExt(ByVal bestFit As Boolean)
            Dim pts As New List(Of Point3d)
            For Each oId In CType(CurrentSpaceId.Target, BlockTableRecord).Entities
                If oId.IsErased Then Continue For
                Dim b = CType(oId.Target, Entity).Bounds
                If b.HasValue Then pts.Add(b.Value.MinPoint) : pts.Add(b.Value.MaxPoint)
            Next
            If pts.Count = 0 Then Return
            Dim e = Extents3d.Of_(pts)
            Extmin = e.MinPoint
            Extmax = e.MaxPoint
        End Sub

        ''' <summary>
        ''' Adds a linetype record from a .lin file (its header "*NAME,description" and the pattern line
        ''' after it, "A,dash,gap,..."). As in the host, a file named without a folder is looked for on the
        ''' support path: the working folder, the support folder (that of the main menu, MENUNAME) and
        ''' the start program's folder; a file not found fails (FilerError), and so does a name the file
        ''' does not hold (UndefinedLineType).
        ''' </summary>
        Public Sub LoadLineTypeFile(ByVal ltypeName As String, ByVal filename As String)
            If LinetypeTable.Has(ltypeName) Then Throw New RtException(ErrorStatus.DuplicateRecordName, ltypeName)
            Dim sSupport = IO.Path.GetDirectoryName(CStr(ApplicationServices.Core.Application.GetSystemVariable("MENUNAME")))
            Dim sPath = {"", sSupport, AppDomain.CurrentDomain.BaseDirectory}.Select(Function(d) IO.Path.Combine(d, filename)).FirstOrDefault(AddressOf IO.File.Exists)
            If sPath Is Nothing Then Throw New RtException(ErrorStatus.FilerError, filename)
            Dim aLines = IO.File.ReadAllLines(sPath)
            Dim i = Array.FindIndex(aLines, Function(l) l.StartsWith("*" & ltypeName & ",", StringComparison.OrdinalIgnoreCase))
            If i < 0 OrElse i + 1 = aLines.Length Then Throw New RtException(ErrorStatus.UndefinedLineType, ltypeName)
            Dim oRecord As New LinetypeTableRecord With {.Name = ltypeName, .AsciiDescription = aLines(i).Substring(ltypeName.Length + 2)}
            oRecord.Dashes.AddRange(aLines(i + 1).Split(","c).Skip(1).Select(Function(s) DwgXml.ParseNum(s.Trim())))
            Dim bOpen = LinetypeTable.IsWriteEnabled
            LinetypeTable.mbOpen = True : LinetypeTable.mOpenMode = OpenMode.ForWrite
            LinetypeTable.Add(oRecord)
            Dim oNew = LinetypeTable.Find(ltypeName).Target
            oNew.CloseOpen()
            If Not bOpen Then LinetypeTable.mbOpen = False : LinetypeTable.mOpenMode = OpenMode.ForRead
        End Sub

        ' ---- cloning ----

        ''' <summary>Copies an object (and what it owns) into this database under the owner; ids it refers to are mapped.</summary>
        Friend Function CloneIn(ByVal src As DBObject, ByVal ownerId As ObjectId, ByVal map As IdMapping, Optional ByVal oNew As List(Of DBObject) = Nothing) As DBObject
            Dim bTop = oNew Is Nothing
            If bTop Then oNew = New List(Of DBObject)
            Dim oState = src.WriteState()
            Dim oCopy = CType(Activator.CreateInstance(src.GetType(), True), DBObject)
            AddObject(oCopy, ownerId, False)
            oNew.Add(oCopy)
            map.Add(New IdPair(src.ObjectId, oCopy.ObjectId))
            For Each oId In src.OwnedIds().ToList()
                If Not oId.IsNull AndAlso Not oId.IsErased AndAlso Not map.Contains(oId) Then CloneIn(oId.Target, oCopy.ObjectId, map, oNew)
            Next
            oCopy.ReadState(oState, New DwgXml.Reader(Me, map, src.Database))
            oCopy.mExtDictId = If(src.mExtDictId.IsNull OrElse Not map.Contains(src.mExtDictId), ObjectId.Null, map(src.mExtDictId).Value)
            If src.Database IsNot Me Then
                ' As the host: the registered applications of the copy's xdata come along.
                For Each v In oCopy.mXData.Where(Function(t) t.TypeCode = DxfCode.ExtendedDataRegAppName).ToList()
                    Dim oApp = src.Database.RegAppTable.Find(CStr(v.Value))
                    If Not oApp.IsNull Then ForeignId(oApp, map)
                Next
            End If
            If bTop Then
                ' As the host: each copy is announced as appended (an owner before what it owns), then closed (modified).
                For Each o In oNew
                    RaiseEvent ObjectAppended(Me, New ObjectEventArgs(o))
                Next
                For Each o In oNew
                    o.CloseOpen()
                Next
            End If
            Return oCopy
        End Function

        ''' <summary>For an id another database's object refers to: the record of that name here (copied in when missing).</summary>
        Friend Function ForeignId(ByVal id As ObjectId, ByVal map As IdMapping) As ObjectId
            Dim oRec = TryCast(id.Target, SymbolTableRecord)
            If oRec IsNot Nothing Then
                Dim oTable As SymbolTable = Objects.Values.OfType(Of SymbolTable).FirstOrDefault(Function(t) t.GetType() Is id.Target.mOwnerId.Target.GetType())
                If oTable Is Nothing Then Return ObjectId.Null
                Dim oMine = oTable.Find(oRec.Name)
                If Not oMine.IsNull Then Return oMine
                Dim oCopy = CloneIn(oRec, oTable.ObjectId, map)
                oTable.Records.Add(oCopy.ObjectId)
                Return oCopy.ObjectId
            End If
            Dim oStyle = TryCast(id.Target, TableStyle)
            If oStyle IsNot Nothing Then
                Dim oDict = CType(TableStyleDictionaryId.Target, DBDictionary)
                If oDict.Contains(oStyle.Name) Then Return oDict.GetAt(oStyle.Name)
                Dim oCopy = CloneIn(oStyle, oDict.ObjectId, map)
                oDict.Entries.Add(New DBDictionaryEntry(oStyle.Name, oCopy.ObjectId))
                Return oCopy.ObjectId
            End If
            Return ObjectId.Null
        End Function

        Private Sub CloneEntities(ByVal ids As IEnumerable(Of ObjectId), ByVal oOwner As BlockTableRecord, ByVal map As IdMapping, ByVal m As Matrix3d?)
            For Each oId In ids.ToList()
                If oId.IsErased Then Continue For
                Dim oCopy = CType(CloneIn(oId.Target, oOwner.ObjectId, map), Entity)
                If m.HasValue Then oCopy.Transform(m.Value)
                oOwner.Entities.Add(oCopy.ObjectId)
            Next
        End Sub

        ''' <summary>Copies the objects into the owner (a block or dictionary) of another database.</summary>
        Public Sub WblockCloneObjects(ByVal identifiers As ObjectIdCollection, ByVal id As ObjectId, ByVal mapping As IdMapping, ByVal cloning As DuplicateRecordCloning, ByVal deferTranslation As Boolean)
            Dim oDest = id.Database
            Dim oBlock = TryCast(id.Target, BlockTableRecord)
            If oBlock IsNot Nothing Then
                oDest.CloneEntities(identifiers, oBlock, mapping, Nothing)
                Return
            End If
            For Each i In identifiers
                Dim oCopy = oDest.CloneIn(i.Target, id, mapping)
                Dim oDict = TryCast(id.Target, DBDictionary)
                Dim oSrcDict = TryCast(i.Target.mOwnerId.Target, DBDictionary)
                If oDict IsNot Nothing AndAlso oSrcDict IsNot Nothing Then
                    Dim sKey = oSrcDict.Entries.First(Function(e) e.Value = i).Key
                    If oDict.Contains(sKey) AndAlso cloning = DuplicateRecordCloning.Replace Then oDict.Entries.RemoveAll(Function(e) String.Equals(e.Key, sKey, StringComparison.OrdinalIgnoreCase))
                    oDict.Entries.Add(New DBDictionaryEntry(sKey, oCopy.ObjectId))
                End If
            Next
        End Sub

        ''' <summary>Copies entities of this database into a block of the same database.</summary>
        Public Sub DeepCloneObjects(ByVal objectIds As ObjectIdCollection, ByVal owner As ObjectId, ByVal idMap As IdMapping, ByVal deferXlation As Boolean)
            CloneEntities(objectIds, CType(owner.Target, BlockTableRecord), idMap, Nothing)
        End Sub

        ''' <summary>A new database whose model space holds copies of the block's entities.</summary>
        Public Function Wblock(ByVal blockId As ObjectId) As Database
            Dim oBlock = CType(blockId.Target, BlockTableRecord)
            Dim oDb As New Database(True, True)
            oDb.CloneEntities(oBlock.Entities, CType(oDb.CurrentSpaceId.Target, BlockTableRecord), New IdMapping,
                              Matrix3d.Displacement(oBlock.Origin.GetVectorTo(Point3d.Origin)))
            oDb.Insunits = oBlock.Units
            Return oDb
        End Function

        ''' <summary>Makes a block of this database from the other's model space (and the blocks it uses); an empty name makes an anonymous block.</summary>
        Public Function Insert(ByVal blockName As String, ByVal dataBase As Database, ByVal preserveSourceDatabase As Boolean) As ObjectId
            Dim oBlock As New BlockTableRecord With {.Name = If(String.IsNullOrEmpty(blockName), AnonymousName(), blockName), .Units = dataBase.Insunits}
            Dim oExisting = BlockTable.Find(oBlock.Name)
            If Not oExisting.IsNull Then Throw New RtException(ErrorStatus.DuplicateRecordName, oBlock.Name)
            AddObject(oBlock, mBlockTableId)
            BlockTable.Records.Add(oBlock.ObjectId)
            CloneEntities(CType(dataBase.CurrentSpaceId.Target, BlockTableRecord).Entities, oBlock, New IdMapping, Nothing)
            oBlock.CloseOpen()
            Return oBlock.ObjectId
        End Function
    End Class

End Namespace
