' Stand-in of the AutoCAD host's .NET API, namespace Autodesk.AutoCAD.DatabaseServices (core): handles,
' object ids, the database object base, transactions, the object events and id collections.
' Plain in-memory behaviour that lets the plug-in's code run; it is not the host.

Imports Autodesk.AutoCAD.Runtime
Imports RtException = Autodesk.AutoCAD.Runtime.Exception

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
    End Enum

    ''' <summary>An object's handle: a number unique within its database.</summary>
    Public Structure Handle
        Public ReadOnly Property Value As Long

        Public Sub New(ByVal value As Long)
            Me.Value = value
        End Sub

        Public Shared Operator =(ByVal a As Handle, ByVal b As Handle) As Boolean
            Return a.Value = b.Value
        End Operator

        Public Shared Operator <>(ByVal a As Handle, ByVal b As Handle) As Boolean
            Return a.Value <> b.Value
        End Operator

        Public Overrides Function ToString() As String
            Return Value.ToString("X")
        End Function
    End Structure

    ''' <summary>The id of a database object for the session; Null names no object.</summary>
    Public Structure ObjectId
        Private Shared ReadOnly moById As New Dictionary(Of Long, DBObject)
        Private Shared mlNextId As Long = 1
        Friend ReadOnly Target As DBObject

        Friend Sub New(ByVal oObject As DBObject)
            Target = oObject
        End Sub

        ''' <summary>The id whose number (OldIdPtr) is the given value.</summary>
        Public Sub New(ByVal value As IntPtr)
            ' Any number gives an id here only when it is one that Register handed out and the
            ' object is still in the session table; an unknown number yields a null id.
            If value <> IntPtr.Zero Then moById.TryGetValue(value.ToInt64(), Target)
        End Sub

        Friend Shared Function Register(ByVal oObject As DBObject) As Long
            Dim l = mlNextId
            mlNextId += 1
            moById(l) = oObject
            Return l
        End Function

        Public Shared ReadOnly Property Null As ObjectId
            Get
                Return New ObjectId()
            End Get
        End Property

        Public ReadOnly Property IsNull As Boolean
            Get
                Return Target Is Nothing
            End Get
        End Property

        Public ReadOnly Property IsErased As Boolean
            Get
                Return Target IsNot Nothing AndAlso Target.IsErased
            End Get
        End Property

        ''' <summary>Erased, or owned by an erased object.</summary>
        Public ReadOnly Property IsEffectivelyErased As Boolean
            Get
                If Target Is Nothing Then Return False
                If Target.IsErased Then Return True
                Dim oOwner = Target.OwnerId
                Return Not oOwner.IsNull AndAlso oOwner.Target IsNot Target AndAlso oOwner.IsEffectivelyErased
            End Get
        End Property

        Public ReadOnly Property Handle As Handle
            Get
                Return If(Target Is Nothing, New Handle(0), Target.Handle)
            End Get
        End Property

        Public ReadOnly Property Database As Database
            Get
                Return Target?.Database
            End Get
        End Property

        Friend ReadOnly Property OldIdPtr As IntPtr
            Get
                Return New IntPtr(If(Target Is Nothing, 0, Target.SessionId))
            End Get
        End Property

        Public ReadOnly Property ObjectClass As RXClass
            Get
                If Target Is Nothing Then Return Nothing
                Return RXClass.GetClass(Target.GetType())
            End Get
        End Property

        ''' <summary>Opens the object in the top transaction of its database (or on its own).</summary>
        Public Function GetObject(ByVal mode As OpenMode) As DBObject
            ' Without a top transaction this stub opens the object directly, whereas the host's
            ' ObjectId.GetObject needs an active transaction on the object's database and throws
            ' without one.
            Return GetObject(mode, False)
        End Function

        Public Function GetObject(ByVal mode As OpenMode, ByVal openErased As Boolean) As DBObject
            If Target Is Nothing Then Throw New RtException(ErrorStatus.NullObjectId)
            If Target.Database IsNot Nothing Then
                Dim oTr = Target.Database.TransactionManager.TopTransaction
                If oTr IsNot Nothing Then Return oTr.GetObject(Me, mode, openErased)
            End If
            Return Target.OpenAs(mode, openErased, Nothing)
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is ObjectId AndAlso DirectCast(obj, ObjectId).Target Is Target
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return If(Target Is Nothing, 0, Target.SessionId.GetHashCode())
        End Function

        Public Shared Operator =(ByVal a As ObjectId, ByVal b As ObjectId) As Boolean
            Return a.Target Is b.Target
        End Operator

        Public Shared Operator <>(ByVal a As ObjectId, ByVal b As ObjectId) As Boolean
            Return a.Target IsNot b.Target
        End Operator

        Public Overrides Function ToString() As String
            Return "(" & OldIdPtr.ToInt64() & ")"
        End Function
    End Structure

    ''' <summary>A list of object ids.</summary>
    Public Class ObjectIdCollection
        Inherits List(Of ObjectId)

        Public Sub New()
        End Sub

        Public Sub New(ByVal ids As ObjectId())
            MyBase.New(ids)
        End Sub

        Public Shadows Function Remove(ByVal id As ObjectId) As Boolean
            Return MyBase.Remove(id)
        End Function
    End Class

    Public Class DBObjectCollection
        Inherits List(Of DBObject)
    End Class

    Public Class ObjectEventArgs
        Inherits EventArgs

        Public ReadOnly Property DBObject As DBObject

        Public Sub New(ByVal oObject As DBObject)
            DBObject = oObject
        End Sub
    End Class

    Public Class ObjectErasedEventArgs
        Inherits ObjectEventArgs

        Public ReadOnly Property Erased As Boolean

        Public Sub New(ByVal oObject As DBObject, ByVal bErased As Boolean)
            MyBase.New(oObject)
            Erased = bErased
        End Sub
    End Class

    Public Delegate Sub ObjectEventHandler(ByVal sender As Object, ByVal e As ObjectEventArgs)
    Public Delegate Sub ObjectErasedEventHandler(ByVal sender As Object, ByVal e As ObjectErasedEventArgs)

    ''' <summary>
    ''' Base of every database object: id, handle, owner, erased flag, open state, xdata and extension
    ''' dictionary. Each kind writes and reads its own state as XML (drawing files, undo of a transaction).
    ''' </summary>
    Public MustInherit Class DBObject
        Inherits RXObject

        Friend Database As Database
        Friend SessionId As Long
        Friend mHandle As Handle
        Friend mOwnerId As ObjectId
        Friend mbErased As Boolean
        Friend mOpenMode As OpenMode = OpenMode.ForWrite
        Friend mbOpen As Boolean = True
        Friend mXData As New List(Of TypedValue)
        Friend mExtDictId As ObjectId

        ''' <summary>The XML element name of the kind in drawing files.</summary>
        Friend ReadOnly Property Kind As String
            Get
                Return [GetType]().Name
            End Get
        End Property

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return If(Database Is Nothing, ObjectId.Null, New ObjectId(Me))
            End Get
        End Property

        Public ReadOnly Property Id As ObjectId
            Get
                Return ObjectId
            End Get
        End Property

        Public ReadOnly Property Handle As Handle
            Get
                Return mHandle
            End Get
        End Property

        Public ReadOnly Property OwnerId As ObjectId
            Get
                Return mOwnerId
            End Get
        End Property

        Public ReadOnly Property IsErased As Boolean
            Get
                Return mbErased
            End Get
        End Property

        Public ReadOnly Property IsWriteEnabled As Boolean
            Get
                Return Database Is Nothing OrElse (mbOpen AndAlso mOpenMode = OpenMode.ForWrite)
            End Get
        End Property

        Public ReadOnly Property ExtensionDictionary As ObjectId
            Get
                Return mExtDictId
            End Get
        End Property

        Friend Sub AssertWrite()
            If Not IsWriteEnabled Then Throw New RtException(ErrorStatus.NotOpenForWrite)
        End Sub

        Friend Function OpenAs(ByVal mode As OpenMode, ByVal openErased As Boolean, ByVal oTr As Transaction) As DBObject
            If mbErased AndAlso Not openErased Then Throw New RtException(ErrorStatus.WasErased)
            If mode = OpenMode.ForWrite Then
                If Not (mbOpen AndAlso mOpenMode = OpenMode.ForWrite) Then
                    mbOpen = True
                    mOpenMode = OpenMode.ForWrite
                    oTr?.Track(Me)
                    Database?.RaiseOpenedForModify(Me)
                End If
            ElseIf Not mbOpen Then
                mbOpen = True
                mOpenMode = OpenMode.ForRead
            End If
            Return Me
        End Function

        Public Sub UpgradeOpen()
            If mbErased Then Throw New RtException(ErrorStatus.WasErased)
            If mOpenMode = OpenMode.ForWrite AndAlso mbOpen Then Return
            OpenAs(OpenMode.ForWrite, False, Database?.TransactionManager.TopTransaction)
        End Sub

        Public Sub DowngradeOpen()
            If Database Is Nothing Then Return
            If mOpenMode = OpenMode.ForWrite Then Database.RaiseModified(Me)
            mOpenMode = OpenMode.ForRead
        End Sub

        ''' <summary>Closes the object (end of its transaction); a written object announces its change.</summary>
        Friend Sub CloseOpen()
            If mbOpen AndAlso mOpenMode = OpenMode.ForWrite AndAlso Database IsNot Nothing AndAlso Not mbErased Then Database.RaiseModified(Me)
            mbOpen = False
            mOpenMode = OpenMode.ForRead
        End Sub

        Public Sub [Erase]()
            [Erase](True)
        End Sub

        Public Overridable Sub [Erase](ByVal erasing As Boolean)
            AssertWrite()
            If mbErased = erasing Then Throw New RtException(If(erasing, ErrorStatus.WasErased, ErrorStatus.InvalidInput))
            mbErased = erasing
            Database?.RaiseErased(Me, erasing)
        End Sub

        ''' <summary>The xdata of every application, or Nothing when there is none.</summary>
        Public Property XData As ResultBuffer
            Get
                If mXData.Count = 0 Then Return Nothing
                Return New ResultBuffer(mXData.ToArray())
            End Get
            Set(ByVal value As ResultBuffer)
                AssertWrite()
                If value Is Nothing Then Return
                ' Each application named in the buffer gets the data that follow it; a name with no
                ' data removes that application's xdata.
                Dim aValues = value.AsArray()
                Dim i = 0
                While i < aValues.Length
                    If aValues(i).TypeCode <> DxfCode.ExtendedDataRegAppName Then Throw New RtException(ErrorStatus.InvalidInput, "xdata must start with 1001")
                    Dim sApp = CStr(aValues(i).Value)
                    Dim j = i + 1
                    While j < aValues.Length AndAlso aValues(j).TypeCode <> DxfCode.ExtendedDataRegAppName
                        j += 1
                    End While
                    RemoveXData(sApp)
                    If j > i + 1 Then mXData.AddRange(aValues.Skip(i).Take(j - i))
                    i = j
                End While
            End Set
        End Property

        Private Sub RemoveXData(ByVal sApp As String)
            Dim iStart = mXData.FindIndex(Function(t) t.TypeCode = DxfCode.ExtendedDataRegAppName AndAlso String.Equals(CStr(t.Value), sApp, StringComparison.OrdinalIgnoreCase))
            If iStart < 0 Then Return
            Dim iEnd = iStart + 1
            While iEnd < mXData.Count AndAlso mXData(iEnd).TypeCode <> DxfCode.ExtendedDataRegAppName
                iEnd += 1
            End While
            mXData.RemoveRange(iStart, iEnd - iStart)
        End Sub

        Public Function GetXDataForApplication(ByVal applicationName As String) As ResultBuffer
            Dim iStart = mXData.FindIndex(Function(t) t.TypeCode = DxfCode.ExtendedDataRegAppName AndAlso String.Equals(CStr(t.Value), applicationName, StringComparison.OrdinalIgnoreCase))
            If iStart < 0 Then Return Nothing
            Dim oRb As New ResultBuffer()
            oRb.Add(mXData(iStart))
            Dim i = iStart + 1
            While i < mXData.Count AndAlso mXData(i).TypeCode <> DxfCode.ExtendedDataRegAppName
                oRb.Add(mXData(i))
                i += 1
            End While
            Return oRb
        End Function

        Public Sub CreateExtensionDictionary()
            If Not mExtDictId.IsNull Then Return
            If Database Is Nothing Then Throw New RtException(ErrorStatus.NotInDatabase)
            AssertWrite()
            Dim oDict As New DBDictionary()
            Database.AddObject(oDict, ObjectId)
            Database.TransactionManager.TopTransaction?.AddNewlyCreatedDBObject(oDict, True)
            mExtDictId = oDict.ObjectId
        End Sub

        ''' <summary>A copy of the object that is in no database.</summary>
        Public Overridable Function Clone() As Object
            Dim oCopy = CType(Activator.CreateInstance([GetType](), True), DBObject)
            oCopy.ReadState(WriteState(), Nothing)
            Return oCopy
        End Function

        ''' <summary>Writes the object's state (xdata and its own fields) into an element.</summary>
        Friend Function WriteState() As XElement
            Dim x As New XElement(Kind)
            WriteXml(x)
            If mXData.Count > 0 Then x.Add(DwgXml.WriteValues("XData", mXData))
            Return x
        End Function

        ''' <summary>Reads the state written by WriteState; ids are resolved through the map (file handles).</summary>
        Friend Sub ReadState(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
            mXData = DwgXml.ReadValues(x.Element("XData"), oMap)
            ReadXml(x, oMap)
        End Sub

        Friend Overridable Sub WriteXml(ByVal x As XElement)
        End Sub

        Friend Overridable Sub ReadXml(ByVal x As XElement, ByVal oMap As DwgXml.Reader)
        End Sub

        ''' <summary>Ids this object owns (erased, cloned and written with it).</summary>
        Friend Overridable Function OwnedIds() As IEnumerable(Of ObjectId)
            Return If(mExtDictId.IsNull, New ObjectId() {}, New ObjectId() {mExtDictId})
        End Function

        Protected Overrides Sub DeleteUnmanagedObject()
            ' Disposing a resident object closes it, as the host does.
            If Database IsNot Nothing AndAlso Database.TransactionManager.TopTransaction Is Nothing Then CloseOpen()
        End Sub
    End Class

    ''' <summary>Starts the transactions of one database and knows the open one.</summary>
    Public Class TransactionManager
        Friend ReadOnly Database As Database
        Friend ReadOnly Stack As New List(Of Transaction)

        Friend Sub New(ByVal oDb As Database)
            Database = oDb
        End Sub

        Public ReadOnly Property TopTransaction As Transaction
            Get
                Return If(Stack.Count = 0, Nothing, Stack(Stack.Count - 1))
            End Get
        End Property

        Public Function StartTransaction() As Transaction
            Dim oTr As New Transaction(Me)
            Stack.Add(oTr)
            Return oTr
        End Function

        Public Function StartOpenCloseTransaction() As OpenCloseTransaction
            Return New OpenCloseTransaction(Me)
        End Function

        ''' <summary>The stand-in draws nothing, so there is nothing to flush.</summary>
        Public Sub QueueForGraphicsFlush()
        End Sub

    End Class

    ''' <summary>
    ''' A transaction: objects opened through it close on Commit; Abort (or disposing uncommitted)
    ''' puts back the state of every object it opened for write and drops the objects it added.
    ''' </summary>
    Public Class Transaction
        Inherits DisposableWrapper

        Private ReadOnly moManager As TransactionManager
        Private ReadOnly moOpened As New List(Of DBObject)
        Private ReadOnly moBefore As New Dictionary(Of DBObject, XElement)
        Private ReadOnly moAdded As New List(Of DBObject)
        Private mbEnded As Boolean

        Friend Sub New(ByVal oManager As TransactionManager)
            moManager = oManager
        End Sub

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return moManager
            End Get
        End Property

        ''' <summary>Remembers an object opened for write (its state before, for Abort).</summary>
        Friend Sub Track(ByVal o As DBObject)
            If Not moOpened.Contains(o) Then moOpened.Add(o)
            If Not moBefore.ContainsKey(o) AndAlso Not moAdded.Contains(o) Then
                Dim x = o.WriteState()
                x.SetAttributeValue("erased", o.mbErased)
                moBefore(o) = x
            End If
        End Sub

        Public Overridable Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode) As DBObject
            Return GetObject(id, mode, False)
        End Function

        Public Overridable Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode, ByVal openErased As Boolean) As DBObject
            Return GetObject(id, mode, openErased, False)
        End Function

        Public Overridable Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode, ByVal openErased As Boolean, ByVal forceOpenOnLockedLayer As Boolean) As DBObject
            If mbEnded Then Throw New RtException(ErrorStatus.NoActiveTransactions)
            If id.IsNull Then Throw New RtException(ErrorStatus.NullObjectId)
            If id.Target.Database Is Nothing Then Throw New RtException(ErrorStatus.NotInDatabase)
            ' forceOpenOnLockedLayer is ignored and no layer lock is checked here, whereas the
            ' host refuses, with eOnLockedLayer, to open an entity on a locked layer for write
            ' unless that argument is True.
            Dim o = id.Target.OpenAs(mode, openErased, Me)
            If Not moOpened.Contains(o) Then moOpened.Add(o)
            Return o
        End Function

        ''' <summary>Takes an object just added to the database into the transaction.</summary>
        Public Overridable Sub AddNewlyCreatedDBObject(ByVal obj As DBObject, ByVal add As Boolean)
            If obj.Database Is Nothing Then Throw New RtException(ErrorStatus.NotInDatabase)
            If add Then
                If Not moAdded.Contains(obj) Then moAdded.Add(obj)
                If Not moOpened.Contains(obj) Then moOpened.Add(obj)
            Else
                moAdded.Remove(obj)
            End If
        End Sub

        ''' <summary>Ends the transaction; a nested one hands its objects to the one around it, the outermost closes them.</summary>
        Public Overridable Sub Commit()
            If mbEnded Then Throw New RtException(ErrorStatus.NoActiveTransactions)
            EndIt()
            Dim oOuter = If(IsIndependent, Nothing, moManager.TopTransaction)
            If oOuter IsNot Nothing Then
                oOuter.Adopt(Me)
                Return
            End If
            For Each o In moOpened
                o.CloseOpen()
            Next
        End Sub

        ''' <summary>Takes over what a committed nested transaction opened, added and would put back.</summary>
        Private Sub Adopt(ByVal oInner As Transaction)
            For Each kv In oInner.moBefore
                If Not moBefore.ContainsKey(kv.Key) AndAlso Not moAdded.Contains(kv.Key) Then moBefore(kv.Key) = kv.Value
            Next
            For Each o In oInner.moAdded
                If Not moAdded.Contains(o) Then moAdded.Add(o)
            Next
            For Each o In oInner.moOpened
                If Not moOpened.Contains(o) Then moOpened.Add(o)
            Next
        End Sub

        ''' <summary>True for a transaction that does not nest in the one around it.</summary>
        Friend Overridable ReadOnly Property IsIndependent As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable Sub Abort()
            If mbEnded Then Return
            EndIt()
            For Each o In moAdded
                o.Database?.Unappend(o)
            Next
            For Each kv In moBefore
                Dim o = kv.Key
                If o.Database Is Nothing Then Continue For
                o.ReadState(kv.Value, Nothing)
                o.mbErased = CBool(kv.Value.Attribute("erased"))
            Next
            For Each o In moOpened
                o.mbOpen = False
                o.mOpenMode = OpenMode.ForRead
            Next
        End Sub

        Private Sub EndIt()
            mbEnded = True
            moManager.Stack.Remove(Me)
        End Sub

        Protected Overrides Sub DeleteUnmanagedObject()
            If Not mbEnded Then Abort()
        End Sub
    End Class

    ''' <summary>A transaction that opens and closes objects directly; it behaves as Transaction.</summary>
    Public Class OpenCloseTransaction
        Inherits Transaction

        Friend Sub New(ByVal oManager As TransactionManager)
            MyBase.New(oManager)
            ' Here the open-close transaction goes on the bottom of the manager's stack, so
            ' TopTransaction returns it while no ordinary transaction is open. In the host an
            ' open-close transaction is kept outside the transaction stack and is never returned
            ' by TopTransaction.
            oManager.Stack.Insert(0, Me)
        End Sub

        Friend Overrides ReadOnly Property IsIndependent As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    Public Class IdPair
        Public ReadOnly Property Key As ObjectId
        Public ReadOnly Property Value As ObjectId

        Public Sub New(ByVal key As ObjectId, ByVal value As ObjectId)
            Me.Key = key
            Me.Value = value
        End Sub
    End Class

    ''' <summary>The source-to-copy id pairs of a clone operation.</summary>
    Public Class IdMapping
        Inherits DisposableWrapper

        Private ReadOnly Pairs As New Dictionary(Of ObjectId, IdPair)

        Default Public ReadOnly Property Item(ByVal key As ObjectId) As IdPair
            Get
                Dim p As IdPair = Nothing
                If Not Pairs.TryGetValue(key, p) Then Throw New RtException(ErrorStatus.KeyNotFound)
                Return p
            End Get
        End Property

        Public Function Contains(ByVal key As ObjectId) As Boolean
            Return Pairs.ContainsKey(key)
        End Function

        Public Sub Add(ByVal pair As IdPair)
            Pairs(pair.Key) = pair
        End Sub
    End Class

End Namespace
