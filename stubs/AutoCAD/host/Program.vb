' The start program of the AutoCAD host stand-in: it does the host's part and no more. It opens the
' drawing given (or a new one), loads the plug-in assemblies of the plug-in folder that hold an
' extension application or command methods, registers their commands and initialises them, then runs
' a WinForms message loop and reads typed commands from standard input, one a line; the prompts of a
' command read their answers from the following lines. Host commands: QUIT, SAVEAS, OPEN, NEW, CLOSE
' and the editing commands of EditCommands (COPY, MOVE, ERASE, MIRROR, INSERT, EXPLODE, -BEDIT,
' BCLOSE, -LAYER).
'
' Usage: acad.exe [plug-in folder] [drawing file]   (default folder: ../plugins next to this program)

Imports System.Collections.Concurrent
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Application

Module Program

    Private msPluginFolder As String

    <STAThread>
    Function Main(ByVal args As String()) As Integer
        msPluginFolder = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "plugins"))
        Dim sDrawing As String = Nothing
        For Each a In args
            If Directory.Exists(a) Then msPluginFolder = Path.GetFullPath(a) Else sDrawing = a
        Next
        ' The host's own program is native, so the plug-ins run where there is no managed entry
        ' assembly (My.Application.Info then names a plug-in's own folder): the session runs in an
        ' application domain of its own, entered by a callback.
        Dim oSetup As New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory,
                                               .ConfigurationFile = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile}
        Dim oDomain As AppDomain = AppDomain.CreateDomain("Host", Nothing, oSetup)
        oDomain.SetData("PluginFolder", msPluginFolder)
        oDomain.SetData("Drawing", sDrawing)
        oDomain.DoCallBack(AddressOf RunSession)
        Return CInt(oDomain.GetData("ExitCode"))
    End Function

    Private Sub RunSession()
        Dim oDomain As AppDomain = AppDomain.CurrentDomain
        msPluginFolder = CStr(oDomain.GetData("PluginFolder"))
        ' The host API assembly and the plug-ins' libraries come from the plug-in folder, so the host
        ' and the plug-ins share one AutoCAD.dll.
        AddHandler oDomain.AssemblyResolve, AddressOf ResolveFromPluginFolder
        oDomain.SetData("ExitCode", Start(CStr(oDomain.GetData("Drawing"))))
    End Sub

    ''' <summary>Kept apart from Main so that the host API types load only once the resolver is in place.</summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function Start(ByVal sDrawing As String) As Integer
        Return Session.Run(msPluginFolder, sDrawing)
    End Function

    Private Function ResolveFromPluginFolder(ByVal sender As Object, ByVal e As ResolveEventArgs) As Assembly
        Dim sFile = Path.Combine(msPluginFolder, New AssemblyName(e.Name).Name & ".dll")
        Return If(File.Exists(sFile), Assembly.LoadFrom(sFile), Nothing)
    End Function

End Module

''' <summary>One run of the host: documents, registered commands, extension applications, input.</summary>
Friend NotInheritable Class Session

    Private Sub New()
    End Sub

    ''' <summary>A registered command: its method and flags.</summary>
    Private Class CommandEntry
        Public Method As MethodInfo
        Public Flags As CommandFlags
    End Class

    Private Shared ReadOnly moCommands As New Dictionary(Of String, CommandEntry)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly moApps As New List(Of IExtensionApplication)
    Private Shared ReadOnly moInstances As New Dictionary(Of Tuple(Of Document, Type), Object)
    Private Shared ReadOnly moTyped As New BlockingCollection(Of String)
    Private Shared mbEnded, mbBusy, mbQuit As Boolean

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function Run(ByVal sPluginFolder As String, ByVal sDrawing As String) As Integer
        ' As the host: an exception out of a window's event handler is reported and the session goes on.
        AddHandler System.Windows.Forms.Application.ThreadException, AddressOf ReportWindowException
        Dim oReader As New Thread(AddressOf ReadTyped) With {.IsBackground = True}
        oReader.Start()
        CommandInput.Reader = AddressOf NextTyped

        Try
            If String.IsNullOrEmpty(sDrawing) Then
                Core.Application.DocumentManager.Add("")
            Else
                Core.Application.DocumentManager.Open(sDrawing, False)
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Console.WriteLine("Cannot open " & sDrawing & ": " & ex.Message)
            Return 1
        End Try
        Console.WriteLine("Drawing: " & Core.Application.DocumentManager.MdiActiveDocument.Name)

        ExtensionLoader.Registrar = AddressOf Register
        LoadPlugins(sPluginFolder)

        AddHandler System.Windows.Forms.Application.Idle, AddressOf OnIdle
        Dim oTimer As New System.Windows.Forms.Timer With {.Interval = 20}
        AddHandler oTimer.Tick, AddressOf OnTick
        oTimer.Start()
        Console.Write("Command: ")
        System.Windows.Forms.Application.Run()
        oTimer.Stop()
        Return 0
    End Function

    ''' <summary>An exception out of a window's event handler: printed, and the session goes on.</summary>
    Private Shared Sub ReportWindowException(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
        Console.WriteLine("; error: " & e.Exception.ToString())
    End Sub

    ''' <summary>Reads standard input on its own thread; the end of input is a QUIT.</summary>
    Private Shared Sub ReadTyped()
        Dim s = Console.In.ReadLine()
        While s IsNot Nothing
            moTyped.Add(s)
            s = Console.In.ReadLine()
        End While
        moTyped.CompleteAdding()
    End Sub

    ''' <summary>The next typed line for a prompt, keeping windows alive while waiting; Nothing at the end.</summary>
    Private Shared Function NextTyped() As String
        While True
            Dim s As String = Nothing
            If moTyped.TryTake(s, 20) Then Return s
            If moTyped.IsCompleted Then Return Nothing
            System.Windows.Forms.Application.DoEvents()
        End While
        Return Nothing
    End Function

    ' ---- plug-ins ----

    ''' <summary>Loads each assembly of the folder that holds an extension application or command methods.</summary>
    Private Shared Sub LoadPlugins(ByVal sFolder As String)
        If Not Directory.Exists(sFolder) Then
            Console.WriteLine("No plug-in folder " & sFolder)
            Return
        End If
        For Each sFile In Directory.GetFiles(sFolder, "*.dll").OrderBy(Function(f) f, StringComparer.Ordinal)
            If Path.GetFileName(sFile).Equals("AutoCAD.dll", StringComparison.OrdinalIgnoreCase) Then Continue For
            Try
                Dim oAsm = Assembly.LoadFrom(sFile)
                If LoadableTypes(oAsm).Any(Function(t) IsExtensionApp(t) OrElse CommandMethods(t).Any()) Then ExtensionLoader.Load(sFile)
            Catch ex As System.Exception
                Console.WriteLine("Plug-in " & Path.GetFileName(sFile) & " not loaded: " & Inner(ex).Message)
            End Try
        Next
    End Sub

    Private Shared Function LoadableTypes(ByVal oAsm As Assembly) As Type()
        Try
            Return oAsm.GetTypes()
        Catch ex As ReflectionTypeLoadException
            Return ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
        End Try
    End Function

    Private Shared Function IsExtensionApp(ByVal t As Type) As Boolean
        Return t.IsClass AndAlso Not t.IsAbstract AndAlso GetType(IExtensionApplication).IsAssignableFrom(t)
    End Function

    Private Shared Function CommandMethods(ByVal t As Type) As IEnumerable(Of MethodInfo)
        Try
            Return t.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance Or BindingFlags.DeclaredOnly).
                Where(AddressOf IsCommand).ToList()
        Catch ex As System.Exception
            Return New MethodInfo() {}
        End Try
    End Function

    ''' <summary>A method whose attributes can't be read (a type of a missing assembly, such as WPF's) is no command; the class's others still are.</summary>
    Private Shared Function IsCommand(ByVal m As MethodInfo) As Boolean
        Try
            Return m.IsDefined(GetType(CommandMethodAttribute), False)
        Catch ex As System.Exception
            Return False
        End Try
    End Function

    ''' <summary>Registers the assembly's commands (only the CommandClass types when it names any) and initialises its extension applications.</summary>
    Private Shared Sub Register(ByVal oAsm As Assembly)
        Dim oTypes = LoadableTypes(oAsm)
        Dim oClasses = oAsm.GetCustomAttributes(GetType(CommandClassAttribute), False).Cast(Of CommandClassAttribute)().Select(Function(a) a.Type).ToList()
        For Each t In If(oClasses.Count > 0, oClasses.ToArray(), oTypes)
            For Each m In CommandMethods(t)
                For Each a As CommandMethodAttribute In m.GetCustomAttributes(GetType(CommandMethodAttribute), False)
                    moCommands(a.GlobalName) = New CommandEntry With {.Method = m, .Flags = a.Flags}
                Next
            Next
        Next
        For Each t In oTypes.Where(AddressOf IsExtensionApp)
            Try
                Dim oApp = CType(Activator.CreateInstance(t), IExtensionApplication)
                moApps.Add(oApp)
                oApp.Initialize()
            Catch ex As System.Exception
                Console.WriteLine("Initialize of " & t.FullName & " failed: " & Inner(ex).Message)
            End Try
        Next
        Console.WriteLine("Loaded " & Path.GetFileName(oAsm.Location))
    End Sub

    Private Shared Function Inner(ByVal ex As System.Exception) As System.Exception
        While (TypeOf ex Is TargetInvocationException OrElse TypeOf ex Is TypeInitializationException) AndAlso ex.InnerException IsNot Nothing
            ex = ex.InnerException
        End While
        Return ex
    End Function

    ' ---- the command line ----

    Private Shared mbRibbonMade As Boolean

    ''' <summary>The host's idle: the ribbon is made on the first pass, then Application.Idle is raised.</summary>
    Private Shared Sub OnIdle(ByVal sender As Object, ByVal e As EventArgs)
        If Not mbRibbonMade Then
            mbRibbonMade = True
            Autodesk.Windows.ComponentManager.CreateRibbon()
        End If
        AcApp.RaiseIdle()
    End Sub

    ''' <summary>Runs the next queued or typed command line when none is running.</summary>
    Private Shared Sub OnTick(ByVal sender As Object, ByVal e As EventArgs)
        ' After QUIT the message loop ends (again, when QUIT ran inside a dialog's own loop).
        If mbEnded Then System.Windows.Forms.Application.ExitThread()
        If mbBusy OrElse mbEnded Then Return
        Dim s As String = Nothing
        ' Queued input is echoed, and typed input when it does not come from a terminal.
        Dim bEcho = True
        If CommandInput.HasPending Then
            s = CommandInput.NextLine()
        ElseIf moTyped.TryTake(s) Then
            bEcho = Console.IsInputRedirected
        ElseIf moTyped.IsCompleted Then
            s = "QUIT"
        Else
            Return
        End If
        mbBusy = True
        Try
            Execute(s, bEcho)
        Catch ex As System.Exception
            Console.WriteLine("; error: " & Inner(ex).Message)
        Finally
            mbBusy = False
        End Try
        If mbEnded Then
            System.Windows.Forms.Application.ExitThread()
        ElseIf Not CommandInput.HasPending Then
            Console.Write("Command: ")
        End If
    End Sub

    ''' <summary>Runs one command line: a host command, a registered command, or says it is unknown.</summary>
    Private Shared Sub Execute(ByVal sLine As String, ByVal bEcho As Boolean)
        If bEcho Then Console.WriteLine(If(sLine = CommandInput.CancelItem, "^C", sLine))
        If sLine = CommandInput.CancelItem OrElse sLine.Trim() = "^C" Then Return
        Dim sText = sLine.Trim()
        If sText = "" Then Return
        Dim sName = sText.Split(" "c)(0)
        Dim sRest = sText.Substring(sName.Length).Trim()
        sName = sName.TrimStart("_"c, "."c)
        Dim oDoc = Core.Application.DocumentManager.MdiActiveDocument
        Select Case sName.ToUpperInvariant()
            Case "QUIT", "EXIT"
                Quit()
            Case "SAVEAS"
                RunCommand(oDoc, "SAVEAS", CommandFlags.Modal, Sub() SaveAs(oDoc, sRest))
            Case "OPEN", "NEW"
                Dim sHost = sName.ToUpperInvariant()
                RunCommand(oDoc, sHost, CommandFlags.Session, Sub() OpenOrNew(sHost, sRest))
            Case "SELECT"
                RunCommand(oDoc, "SELECT", CommandFlags.Modal, Sub() SelectPickFirst(oDoc))
            Case "COPY", "MOVE", "ERASE", "MIRROR", "INSERT", "EXPLODE", "-BEDIT", "BCLOSE", "-LAYER"
                Dim sHost = sName.ToUpperInvariant()
                RunCommand(oDoc, sHost, CommandFlags.UsePickSet, Sub() EditCommands.Run(sHost, oDoc, sRest))
            Case "CLOSE"
                RunCommand(oDoc, "CLOSE", CommandFlags.Session, Sub() CloseDrawing(oDoc))
            Case Else
                Dim oEntry As CommandEntry = Nothing
                If Not moCommands.TryGetValue(sName, oEntry) Then
                    Console.WriteLine("Unknown command """ & sName.ToUpperInvariant() & """.  Press F1 for help.")
                    Return
                End If
                RunCommand(oDoc, sName.ToUpperInvariant(), oEntry.Flags, Sub() Invoke(oDoc, oEntry.Method))
        End Select
    End Sub

    ''' <summary>
    ''' Runs a command between CommandWillStart and CommandEnded (or CommandCancelled when a "^C" is
    ''' queued as it starts, or it fails). Commands without the Session flag run with the document locked.
    ''' </summary>
    Private Shared Sub RunCommand(ByVal oDoc As Document, ByVal sName As String, ByVal eFlags As CommandFlags, ByVal oBody As Action)
        Dim oLock As DocumentLock = Nothing
        If (eFlags And CommandFlags.Session) = 0 Then
            Try
                oLock = oDoc.LockDocument(DocumentLockMode.Write, sName, sName, False)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Console.WriteLine("*Cancel*")
                Return
            End Try
        End If
        If (eFlags And CommandFlags.UsePickSet) = 0 Then oDoc.Editor.SetImpliedSelection(New ObjectId() {})
        oDoc.msCommand = sName
        Try
            oDoc.RaiseCommandWillStart(sName)
            If CommandInput.TakeCancels() Then
                Console.WriteLine("*Cancel*")
                oDoc.RaiseCommandCancelled(sName)
                Return
            End If
            Try
                oBody()
            Catch ex As System.Exception
                ' A prompt answered with ^C has already said *Cancel*.
                If Not TypeOf ex Is OperationCanceledException Then Console.WriteLine("; error: " & Inner(ex).Message)
                oDoc.RaiseCommandCancelled(sName)
                Return
            End Try
            oDoc.RaiseCommandEnded(sName)
        Finally
            oDoc.msCommand = ""
            oLock?.Dispose()
            oDoc.Editor.RaiseQuiescent()
        End Try
    End Sub

    ''' <summary>Calls a command method; instance commands get one object per document.</summary>
    Private Shared Sub Invoke(ByVal oDoc As Document, ByVal m As MethodInfo)
        Dim oTarget As Object = Nothing
        If Not m.IsStatic Then
            Dim k = Tuple.Create(oDoc, m.DeclaringType)
            If Not moInstances.TryGetValue(k, oTarget) Then
                oTarget = Activator.CreateInstance(m.DeclaringType, True)
                moInstances(k) = oTarget
            End If
        End If
        m.Invoke(oTarget, Nothing)
    End Sub

    ''' <summary>
    ''' SELECT: the objects given stay selected (the pick-first selection), as when they are clicked
    ''' at the Command prompt; ^C leaves nothing selected.
    ''' </summary>
    Private Shared Sub SelectPickFirst(ByVal oDoc As Document)
        Dim r = oDoc.Editor.GetSelection(New Autodesk.AutoCAD.EditorInput.PromptSelectionOptions())
        If r.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then oDoc.Editor.SetImpliedSelection(r.Value.GetObjectIds())
    End Sub

    ''' <summary>SAVEAS [file]: writes the active drawing (the file name follows or is asked for).</summary>
    Private Shared Sub SaveAs(ByVal oDoc As Document, ByVal sFile As String)
        If sFile = "" Then
            Console.Write("File name: ")
            sFile = CommandInput.NextLine()
            If sFile Is Nothing OrElse sFile = CommandInput.CancelItem OrElse sFile.Trim() = "" Then Throw New Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.UserBreak, "no file name")
            Console.WriteLine(sFile)
            sFile = sFile.Trim()
        End If
        oDoc.Database.SaveAs(sFile, DwgVersion.Current)
        oDoc.Rename(Path.GetFullPath(sFile))
        Console.WriteLine("Saved " & sFile)
    End Sub

    ''' <summary>
    ''' OPEN [file]: opens a drawing; NEW [template, "." for none]: makes a new drawing. The file name
    ''' follows or is asked for; the drawing becomes the active one.
    ''' </summary>
    Private Shared Sub OpenOrNew(ByVal sName As String, ByVal sFile As String)
        If sFile = "" Then
            Console.Write(If(sName = "OPEN", "Enter name of drawing to open: ", "Enter template file name or [. (for none)] <.>: "))
            sFile = CommandInput.NextLine()
            If sFile Is Nothing OrElse sFile = CommandInput.CancelItem OrElse sFile.Trim() = "^C" Then
                Console.WriteLine("*Cancel*")
                Throw New OperationCanceledException()
            End If
            Console.WriteLine(sFile)
            sFile = sFile.Trim()
        End If
        If sName = "NEW" Then
            Core.Application.DocumentManager.Add(If(sFile = ".", "", sFile))
        Else
            Core.Application.DocumentManager.Open(sFile, False)
        End If
        Console.WriteLine("Drawing: " & Core.Application.DocumentManager.MdiActiveDocument.Name)
    End Sub

    ''' <summary>
    ''' CLOSE: closes the active drawing without saving; the next open drawing becomes active, or a
    ''' new one when it was the last (the host keeps one drawing open here).
    ''' </summary>
    Private Shared Sub CloseDrawing(ByVal oDoc As Document)
        Core.Application.DocumentManager.Close(oDoc)
        If Core.Application.DocumentManager.Count = 0 Then Core.Application.DocumentManager.Add("")
        Console.WriteLine("Drawing: " & Core.Application.DocumentManager.MdiActiveDocument.Name)
    End Sub

    ''' <summary>QUIT: closes the documents, ends each extension application (Terminate) and the session.</summary>
    Private Shared Sub Quit()
        If mbQuit Then Return
        mbQuit = True
        For Each d As Document In Core.Application.DocumentManager
            Core.Application.DocumentManager.Close(d)
        Next
        For Each oApp In Enumerable.Reverse(moApps)
            Try
                oApp.Terminate()
            Catch ex As System.Exception
                Console.WriteLine("Terminate of " & oApp.GetType().FullName & " failed: " & Inner(ex).Message)
            End Try
        Next
        mbEnded = True
    End Sub

End Class
