' Stand-in of the AutoCAD host's .NET API: the application object, its dialogs and main window, system
' variables, the documents (each with a database and an editor), document locks and the document and
' command events. Plain behaviour that lets the plug-in's code run; it is not the host.

Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports RtException = Autodesk.AutoCAD.Runtime.Exception

<Assembly: InternalsVisibleTo("acad")>
<Assembly: InternalsVisibleTo("HyDrawCAD.Tests")>

Namespace Autodesk.AutoCAD.ApplicationServices

    Public NotInheritable Class Application

        Private Sub New()
        End Sub

        Public Shared Function ShowModalDialog(ByVal formToShow As Form) As DialogResult
            Return formToShow.ShowDialog()
        End Function

        Public Shared Function ShowModalDialog(ByVal owner As IntPtr, ByVal formToShow As Form) As DialogResult
            Return formToShow.ShowDialog(If(owner = IntPtr.Zero, Nothing, Control.FromHandle(owner)))
        End Function

        ''' <summary>As ShowModalDialog(owner, form); the stand-in keeps no window sizes to persist.</summary>
        Public Shared Function ShowModalDialog(ByVal owner As IntPtr, ByVal formToShow As Form, ByVal persistSizeAndPosition As Boolean) As DialogResult
            Return ShowModalDialog(owner, formToShow)
        End Function

        ''' <summary>Shows the form without waiting; the start program's message loop runs it.</summary>
        Public Shared Sub ShowModelessDialog(ByVal formToShow As Form)
            formToShow.Show()
        End Sub

        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return Core.Application.DocumentManager
            End Get
        End Property

        Public Shared Function GetSystemVariable(ByVal name As String) As Object
            Return Core.Application.GetSystemVariable(name)
        End Function

        Public Shared Sub SetSystemVariable(ByVal name As String, ByVal value As Object)
            Core.Application.SetSystemVariable(name, value)
        End Sub

        ''' <summary>The host's preferences (reached late-bound: Preferences.Files.QNewTemplateFile ...).</summary>
        Public Shared ReadOnly Property Preferences As Object = New AcadPreferences

        Private Shared ReadOnly moMenus As New List(Of String)

        ''' <summary>The partial menu files loaded in this session.</summary>
        Friend Shared ReadOnly Property PartialMenus As List(Of String)
            Get
                Return moMenus
            End Get
        End Property

        ''' <summary>
        ''' Loads a partial menu file (the stand-in's plain form, see CustomizationSection): records
        ''' it and adds its tabs to the ribbon, now or when the ribbon is made.
        ''' </summary>
        Public Shared Sub LoadPartialMenu(ByVal file As String)
            If Not IO.File.Exists(file) Then Throw New RtException(ErrorStatus.FileNotFound, file)
            If moMenus.Contains(file, StringComparer.OrdinalIgnoreCase) Then Return
            moMenus.Add(file)
            If Autodesk.Windows.ComponentManager.Ribbon IsNot Nothing Then Call New Customization.CustomizationSection(file, True).AddToRibbon(Autodesk.Windows.ComponentManager.Ribbon)
        End Sub

        ''' <summary>Raised when the host's message loop becomes idle.</summary>
        Public Shared Event Idle As EventHandler
        Public Shared Event SystemVariableChanged As SystemVariableChangedEventHandler
        ''' <summary>Raised when the menu customization editor closes (the stand-in has none).</summary>
        Public Shared Event EndCustomizationMode As EventHandler

        ''' <summary>Raised when the user double-clicks in the drawing (never here: nothing is drawn).</summary>
        Public Shared Event BeginDoubleClick As BeginDoubleClickEventHandler

        Private Shared ReadOnly moContextMenus As New List(Of Autodesk.AutoCAD.Windows.ContextMenuExtension)

        ''' <summary>Adds a context menu shown for the objects of a runtime class.</summary>
        Public Shared Sub AddObjectContextMenuExtension(ByVal runtimeClass As RXClass, ByVal e As Autodesk.AutoCAD.Windows.ContextMenuExtension)
            e.RuntimeClassName = runtimeClass.DxfName
            moContextMenus.Add(e)
        End Sub

        Public Shared Sub RemoveObjectContextMenuExtension(ByVal runtimeClass As RXClass, ByVal e As Autodesk.AutoCAD.Windows.ContextMenuExtension)
            moContextMenus.Remove(e)
        End Sub

        ''' <summary>The object context menus added (the stand-in's view of its right-click menus).</summary>
        Public Shared ReadOnly Property ObjectContextMenuExtensions As IReadOnlyList(Of Autodesk.AutoCAD.Windows.ContextMenuExtension)
            Get
                Return moContextMenus.AsReadOnly()
            End Get
        End Property

        Friend Shared Sub RaiseIdle()
            RaiseEvent Idle(Nothing, EventArgs.Empty)
        End Sub

        Friend Shared Sub RaiseSystemVariableChanged(ByVal sName As String)
            RaiseEvent SystemVariableChanged(Nothing, New SystemVariableChangedEventArgs(sName))
        End Sub

    End Class

    Public Class BeginDoubleClickEventArgs
        Inherits EventArgs

        Public ReadOnly Property Location As Autodesk.AutoCAD.Geometry.Point3d

        Public Sub New(ByVal location As Autodesk.AutoCAD.Geometry.Point3d)
            Me.Location = location
        End Sub
    End Class

    Public Delegate Sub BeginDoubleClickEventHandler(ByVal sender As Object, ByVal e As BeginDoubleClickEventArgs)

    ''' <summary>The preferences object's file settings (templates, help file, support path).</summary>
    Public Class AcadPreferences
        Public ReadOnly Property Files As New AcadPreferencesFiles
    End Class

    Public Class AcadPreferencesFiles
        Public Property QNewTemplateFile As String = ""
        Public Property HelpFilePath As String = ""
    End Class

    Public Class SystemVariableChangedEventArgs
        Inherits EventArgs

        Public ReadOnly Property Name As String

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub
    End Class

    Public Delegate Sub SystemVariableChangedEventHandler(ByVal sender As Object, ByVal e As SystemVariableChangedEventArgs)

    ''' <summary>Long transactions (reference editing); the stand-in never has one open.</summary>
    Public Class LongTransactionManager
        Public Function CurrentLongTransactionFor(ByVal doc As Document) As ObjectId
            Return ObjectId.Null
        End Function
    End Class

    Public Enum DocumentLockMode
        NotLocked = 0
        Write = 1
        ProtectedAutoWrite = 2
        AutoWrite = 16
    End Enum

    Public Class CommandEventArgs
        Inherits EventArgs

        Public ReadOnly Property GlobalCommandName As String

        Public Sub New(ByVal globalCommandName As String)
            Me.GlobalCommandName = globalCommandName
        End Sub
    End Class

    Public Delegate Sub CommandEventHandler(ByVal sender As Object, ByVal e As CommandEventArgs)

    Public Class DocumentCollectionEventArgs
        Inherits EventArgs

        Public ReadOnly Property Document As Document

        Public Sub New(ByVal document As Document)
            Me.Document = document
        End Sub
    End Class

    Public Delegate Sub DocumentCollectionEventHandler(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)

    Public Class DocumentDestroyedEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub DocumentDestroyedEventHandler(ByVal sender As Object, ByVal e As DocumentDestroyedEventArgs)

    Public Class DocumentLockModeChangedEventArgs
        Inherits EventArgs

        Public ReadOnly Property GlobalCommandName As String
        Friend Property IsVetoed As Boolean

        Public Sub New(ByVal globalCommandName As String)
            Me.GlobalCommandName = If(globalCommandName, "")
        End Sub

        ''' <summary>Refuses the lock (and so the command asking for it).</summary>
        Public Sub Veto()
            IsVetoed = True
        End Sub
    End Class

    Public Delegate Sub DocumentLockModeChangedEventHandler(ByVal sender As Object, ByVal e As DocumentLockModeChangedEventArgs)

    ''' <summary>A document lock; disposing it puts back the lock mode held before.</summary>
    Public Class DocumentLock
        Inherits DisposableWrapper

        Private ReadOnly moDoc As Document
        Private ReadOnly mePrevious As DocumentLockMode

        Friend Sub New(ByVal oDoc As Document, ByVal ePrevious As DocumentLockMode)
            moDoc = oDoc
            mePrevious = ePrevious
        End Sub

        Protected Overrides Sub DeleteUnmanagedObject()
            moDoc.mLockMode = mePrevious
        End Sub
    End Class

    ''' <summary>The window of a document: a handle unique to the document.</summary>
    Public Class DocumentWindow
        Inherits Autodesk.AutoCAD.Windows.Window

        Friend Sub New(ByVal hHandle As IntPtr)
            MyBase.New(hHandle)
        End Sub
    End Class

    ''' <summary>
    ''' An open drawing: its database, editor, window, user data, lock and the command it runs. The start
    ''' program raises its command events around each command.
    ''' </summary>
    Public Class Document
        Inherits DisposableWrapper

        Private Shared miNextWindow As Integer = 1

        Private ReadOnly moDb As Database
        Private ReadOnly moEditor As Editor
        Private ReadOnly moWindow As DocumentWindow
        Private ReadOnly moUserData As New Hashtable
        Private msName As String
        Friend mLockMode As DocumentLockMode = DocumentLockMode.NotLocked
        Friend msCommand As String = ""
        Private miDbmod As Integer

        Public Event CommandWillStart As CommandEventHandler
        Public Event CommandEnded As CommandEventHandler
        Public Event CommandCancelled As CommandEventHandler
        Public Event ImpliedSelectionChanged As EventHandler

        Friend Sub New(ByVal oDb As Database, ByVal sName As String)
            moDb = oDb
            msName = sName
            moEditor = New Editor(Me)
            moWindow = New DocumentWindow(New IntPtr(&H10000 + miNextWindow))
            miNextWindow += 1
        End Sub

        Public ReadOnly Property Database As Database
            Get
                Return moDb
            End Get
        End Property

        Public ReadOnly Property Editor As Editor
            Get
                Return moEditor
            End Get
        End Property

        Public ReadOnly Property Window As DocumentWindow
            Get
                Return moWindow
            End Get
        End Property

        Public ReadOnly Property UserData As Hashtable
            Get
                Return moUserData
            End Get
        End Property

        ''' <summary>The drawing's file path (or its default name while unsaved).</summary>
        Public ReadOnly Property Name As String
            Get
                Return msName
            End Get
        End Property

        Friend Sub Rename(ByVal sName As String)
            msName = sName
        End Sub

        Public ReadOnly Property IsActive As Boolean
            Get
                Return Core.Application.DocumentManager.MdiActiveDocument Is Me
            End Get
        End Property

        ''' <summary>The global name of the command running, "" when none.</summary>
        Public ReadOnly Property CommandInProgress As String
            Get
                Return msCommand
            End Get
        End Property

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return moDb.TransactionManager
            End Get
        End Property

        Public Function LockDocument() As DocumentLock
            Return LockDocument(DocumentLockMode.Write, Nothing, Nothing, True)
        End Function

        ''' <summary>Locks the document; a handler of DocumentLockModeChanged may refuse it.</summary>
        Public Function LockDocument(ByVal lockMode As DocumentLockMode, ByVal globalCommandName As String, ByVal localCommandName As String, ByVal promptIfFails As Boolean) As DocumentLock
            If Not Core.Application.DocumentManager.RaiseLockModeChanged(globalCommandName) Then Throw New RtException(ErrorStatus.LockViolation)
            Dim oLock As New DocumentLock(Me, mLockMode)
            mLockMode = lockMode
            Return oLock
        End Function

        ''' <summary>Queues the text as typed input (space or Enter ends each item, ^C cancels).</summary>
        Public Sub SendStringToExecute(ByVal command As String, ByVal activate As Boolean, ByVal wrapUpInactiveDoc As Boolean, ByVal echoCommand As Boolean)
            If activate AndAlso Not IsActive Then Core.Application.DocumentManager.MdiActiveDocument = Me
            CommandInput.Queue(command)
        End Sub

        ''' <summary>Saves the modified flag; PopDbmod puts it back.</summary>
        Public Sub PushDbmod()
            miDbmod += 1
        End Sub

        Public Sub PopDbmod()
            If miDbmod > 0 Then miDbmod -= 1
        End Sub

        ''' <summary>
        ''' Opens the block editor on a block of the drawing (BLOCKEDITOR 1): its definition becomes
        ''' the current space, edited in place.
        ''' </summary>
        Friend Sub OpenBlockEditor(ByVal sBlock As String)
            Dim oId As ObjectId = moDb.BlockTable.Find(sBlock)
            If oId.IsNull OrElse sBlock.StartsWith("*") Then Throw New RtException(ErrorStatus.InvalidInput, "no block " & sBlock)
            moDb.EditorSpaceId = oId
            Core.Application.SetSystemVariable("BLOCKEDITOR", 1)
        End Sub

        ''' <summary>Closes the block editor (BLOCKEDITOR 0): model space is current again.</summary>
        Friend Sub CloseBlockEditor()
            moDb.EditorSpaceId = ObjectId.Null
            Core.Application.SetSystemVariable("BLOCKEDITOR", 0)
        End Sub

        Friend Sub RaiseCommandWillStart(ByVal sName As String)
            RaiseEvent CommandWillStart(Me, New CommandEventArgs(sName))
        End Sub

        Friend Sub RaiseCommandEnded(ByVal sName As String)
            RaiseEvent CommandEnded(Me, New CommandEventArgs(sName))
        End Sub

        Friend Sub RaiseCommandCancelled(ByVal sName As String)
            RaiseEvent CommandCancelled(Me, New CommandEventArgs(sName))
        End Sub

        Friend Sub RaiseImpliedSelectionChanged()
            RaiseEvent ImpliedSelectionChanged(Me, EventArgs.Empty)
        End Sub

    End Class

    ''' <summary>The open documents and the active one; opens and closes drawings with their events.</summary>
    Public Class DocumentCollection
        Implements IEnumerable

        Private ReadOnly moDocs As New List(Of Document)
        Private moActive As Document
        Private miUnnamed As Integer

        Public Event DocumentCreated As DocumentCollectionEventHandler
        Public Event DocumentToBeDestroyed As DocumentCollectionEventHandler
        Public Event DocumentDestroyed As DocumentDestroyedEventHandler
        Public Event DocumentBecameCurrent As DocumentCollectionEventHandler
        Public Event DocumentToBeDeactivated As DocumentCollectionEventHandler
        Public Event DocumentLockModeChanged As DocumentLockModeChangedEventHandler

        Public ReadOnly Property Count As Integer
            Get
                Return moDocs.Count
            End Get
        End Property

        Public Property MdiActiveDocument As Document
            Get
                Return moActive
            End Get
            Set(ByVal value As Document)
                Activate(value)
            End Set
        End Property

        Public Property CurrentDocument As Document
            Get
                Return moActive
            End Get
            Set(ByVal value As Document)
                Activate(value)
            End Set
        End Property

        Private Sub Activate(ByVal oDoc As Document)
            If oDoc Is moActive Then Return
            If oDoc IsNot Nothing AndAlso Not moDocs.Contains(oDoc) Then Throw New RtException(ErrorStatus.InvalidInput, "not an open document")
            If moActive IsNot Nothing Then RaiseEvent DocumentToBeDeactivated(Me, New DocumentCollectionEventArgs(moActive))
            moActive = oDoc
            HostApplicationServices.WorkingDatabase = oDoc?.Database
            If oDoc IsNot Nothing Then
                RaiseEvent DocumentBecameCurrent(Me, New DocumentCollectionEventArgs(oDoc))
            End If
        End Sub

        ''' <summary>Opens a drawing file of the stand-in's format (DWG or DXF) as a new active document.</summary>
        Public Function Open(ByVal fileName As String, ByVal forReadOnly As Boolean) As Document
            Dim oDb As New Database(False, False)
            DwgXml.Load(oDb, fileName, Nothing)
            Return AddDocument(oDb, IO.Path.GetFullPath(fileName))
        End Function

        ''' <summary>A new drawing (from the template file when one is given and found).</summary>
        Public Function Add(ByVal templateFileName As String) As Document
            Dim oDb As Database
            If Not String.IsNullOrEmpty(templateFileName) AndAlso IO.File.Exists(templateFileName) Then
                oDb = New Database(False, False)
                oDb.ReadDwgFile(templateFileName, IO.FileShare.Read, True, "")
            Else
                oDb = New Database(True, False)
            End If
            miUnnamed += 1
            Return AddDocument(oDb, "Drawing" & miUnnamed & ".dwg")
        End Function

        Private Function AddDocument(ByVal oDb As Database, ByVal sName As String) As Document
            Dim oDoc As New Document(oDb, sName)
            moDocs.Add(oDoc)
            ' As the host: the new drawing becomes the current (and active) one first, so that
            ' DocumentCreated finds it as MdiActiveDocument.
            Activate(oDoc)
            RaiseEvent DocumentCreated(Me, New DocumentCollectionEventArgs(oDoc))
            Return oDoc
        End Function

        ''' <summary>Closes a document (the start program's CLOSE, and each on QUIT).</summary>
        Friend Sub Close(ByVal oDoc As Document)
            RaiseEvent DocumentToBeDestroyed(Me, New DocumentCollectionEventArgs(oDoc))
            If oDoc Is moActive Then Activate(moDocs.FirstOrDefault(Function(d) d IsNot oDoc))
            moDocs.Remove(oDoc)
            RaiseEvent DocumentDestroyed(Me, New DocumentDestroyedEventArgs())
        End Sub

        ''' <summary>Announces a lock mode change; False when a handler vetoed it.</summary>
        Friend Function RaiseLockModeChanged(ByVal sCommand As String) As Boolean
            Dim e As New DocumentLockModeChangedEventArgs(sCommand)
            RaiseEvent DocumentLockModeChanged(Me, e)
            Return Not e.IsVetoed
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return moDocs.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' The typed input of the session (a stand-in part, not the host's API): lines queued by
    ''' SendStringToExecute come first, then lines read by the start program (standard input).
    ''' Commands and prompt answers are read from here; a "^C" item cancels.
    ''' </summary>
    Friend NotInheritable Class CommandInput

        Private Sub New()
        End Sub

        Friend Const CancelItem As String = ChrW(3)
        Private Shared ReadOnly moPending As New LinkedList(Of String)

        ''' <summary>Reads the next typed line; Nothing at the end of input.</summary>
        Friend Shared Property Reader As Func(Of String) = Function() Console.In.ReadLine()

        ''' <summary>Queues text: Enter or a space ends each item, each ^C is an item of its own.</summary>
        Friend Shared Sub Queue(ByVal sText As String)
            Dim sb As New Text.StringBuilder
            For Each ch In sText
                If ch = ChrW(3) Then
                    If sb.Length > 0 Then moPending.AddLast(sb.ToString()) : sb.Clear()
                    moPending.AddLast(CancelItem)
                ElseIf ch = " "c OrElse ch = vbCr OrElse ch = vbLf Then
                    moPending.AddLast(sb.ToString())
                    sb.Clear()
                Else
                    sb.Append(ch)
                End If
            Next
            If sb.Length > 0 Then moPending.AddLast(sb.ToString())
        End Sub

        Friend Shared ReadOnly Property HasPending As Boolean
            Get
                Return moPending.Count > 0
            End Get
        End Property

        ''' <summary>The next queued item, else the next typed line.</summary>
        Friend Shared Function NextLine() As String
            If moPending.Count > 0 Then
                Dim s = moPending.First.Value
                moPending.RemoveFirst()
                Return s
            End If
            Return Reader.Invoke()
        End Function

        ''' <summary>Drops queued cancel items at the head of the queue; True when there were any.</summary>
        Friend Shared Function TakeCancels() As Boolean
            Dim b = False
            While moPending.Count > 0 AndAlso moPending.First.Value = CancelItem
                moPending.RemoveFirst()
                b = True
            End While
            Return b
        End Function
    End Class

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices.Core

    Public NotInheritable Class Application

        Private Sub New()
        End Sub

        Private Shared ReadOnly oMainWindow As New Autodesk.AutoCAD.Windows.Window
        Private Shared ReadOnly moDocs As New DocumentCollection
        Private Shared ReadOnly moLongTransactions As New LongTransactionManager

        Public Shared ReadOnly Property MainWindow As Autodesk.AutoCAD.Windows.Window
            Get
                Return oMainWindow
            End Get
        End Property

        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return moDocs
            End Get
        End Property

        Public Shared ReadOnly Property LongTransactionManager As LongTransactionManager
            Get
                Return moLongTransactions
            End Get
        End Property

        ''' <summary>The session's system variables with their starting values (integers are Int16 as the host gives them).</summary>
        Private Shared ReadOnly moVars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"ACTRECPATH", IO.Path.Combine(IO.Path.GetTempPath(), "ActionRecorder")},
            {"BACKGROUNDPLOT", CShort(2)}, {"BLOCKEDITOR", CShort(0)}, {"COLORTHEME", CShort(0)},
            {"GRIDMAJOR", CShort(5)}, {"GRIDMODE", CShort(0)}, {"GRIDUNIT", New Geometry.Point2d(0.5, 0.5)},
            {"MENUNAME", IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Document).Assembly.Location), "acad")},
            {"MIRRTEXT", CShort(0)}, {"NAVVCUBEDISPLAY", CShort(3)}, {"PICKADD", CShort(2)},
            {"SNAPMODE", CShort(0)}, {"SNAPUNIT", New Geometry.Point2d(0.5, 0.5)}, {"VPCONTROL", CShort(1)}}

        ''' <summary>A system variable's value.</summary>
        Public Shared Function GetSystemVariable(ByVal name As String) As Object
            Dim o As Object = Nothing
            If Not moVars.TryGetValue(name, o) Then Throw New RtException(ErrorStatus.InvalidInput, "unknown system variable " & name)
            Return o
        End Function

        ''' <summary>Sets a system variable (the value takes the variable's type) and raises SystemVariableChanged.</summary>
        Public Shared Sub SetSystemVariable(ByVal name As String, ByVal value As Object)
            Dim oOld As Object = Nothing
            If moVars.TryGetValue(name, oOld) Then
                moVars(name) = If(oOld Is Nothing OrElse value Is Nothing, value, Convert.ChangeType(value, oOld.GetType(), Globalization.CultureInfo.InvariantCulture))
            Else
                Throw New RtException(ErrorStatus.InvalidInput, "unknown system variable " & name)
            End If
            Autodesk.AutoCAD.ApplicationServices.Application.RaiseSystemVariableChanged(name)
        End Sub

    End Class

End Namespace

Namespace Autodesk.AutoCAD.Windows

    ''' <summary>
    ''' A window of the host. The stand-in's main window is not on screen, so its handle is zero and
    ''' dialogs shown over it have no owner; a document's window has a handle unique to the document.
    ''' </summary>
    Public Class Window

        Friend mhHandle As IntPtr
        Friend mbVisible As Boolean = True

        Public Sub New()
        End Sub

        Friend Sub New(ByVal hHandle As IntPtr)
            mhHandle = hHandle
        End Sub

        Public ReadOnly Property Handle As IntPtr
            Get
                Return mhHandle
            End Get
        End Property

        Public Property Visible As Boolean
            Get
                Return GetVisible()
            End Get
            Set(ByVal value As Boolean)
                SetVisible(value)
            End Set
        End Property

        Friend Overridable Function GetVisible() As Boolean
            Return mbVisible
        End Function

        Friend Overridable Sub SetVisible(ByVal value As Boolean)
            mbVisible = value
        End Sub

        Public Property WindowState As State = State.Normal

        Public Enum State
            Normal = 0
            Maximized = 2
        End Enum
    End Class

End Namespace
