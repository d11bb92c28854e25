' Stand-in of the AutoCAD host's .NET API, namespace Autodesk.AutoCAD.Runtime: the CAD failure, the
' disposable base, runtime classes, the extension and command attributes and the extension loader.
' Plain behaviour that lets the plug-in's code run; it is not the host.

Namespace Autodesk.AutoCAD.Runtime

    ''' <summary>Why a CAD call failed.</summary>
    Public Enum ErrorStatus
        NotImplementedYet = 1
        InvalidInput = 3
        KeyNotFound = 20
        NullObjectId = 32
        WasErased = 33
        NotOpenForWrite = 36
        FileNotFound = 58
        NotInDatabase = 52
        FilerError = 90
        DuplicateRecordName = 110
        UndefinedLineType = 162
        NoActiveTransactions = 190
        UnknownHandle = 273
        InvalidIndex = 25
        LockViolation = 339
        UserBreak = 500
    End Enum

    ''' <summary>The failure that CAD calls raise.</summary>
    Public Class Exception
        Inherits System.Exception

        Public Sub New(ByVal eStatus As ErrorStatus)
            MyBase.New(eStatus.ToString())
        End Sub

        Public Sub New(ByVal eStatus As ErrorStatus, ByVal sMessage As String)
            MyBase.New(eStatus.ToString() & ": " & sMessage)
        End Sub
    End Class

    ''' <summary>Base of the wrapped host objects; Dispose ends what the object holds open.</summary>
    Public MustInherit Class DisposableWrapper
        Implements IDisposable

        Private mbDisposed As Boolean

        Public Sub Dispose() Implements IDisposable.Dispose
            If mbDisposed Then Return
            mbDisposed = True
            DeleteUnmanagedObject()
        End Sub

        ''' <summary>What the object does when disposed.</summary>
        Protected Overridable Sub DeleteUnmanagedObject()
        End Sub
    End Class

    Public MustInherit Class RXObject
        Inherits DisposableWrapper
    End Class

    ''' <summary>The runtime class of a database object: its name and DXF name.</summary>
    Public Class RXClass
        Private ReadOnly msName As String
        Private ReadOnly msDxfName As String

        Friend Sub New(ByVal sName As String, ByVal sDxfName As String)
            msName = sName
            msDxfName = sDxfName
        End Sub

        Public ReadOnly Property DxfName As String
            Get
                Return msDxfName
            End Get
        End Property

        ''' <summary>The runtime class of a managed type (its DXF name as drawing files spell it).</summary>
        Public Shared Function GetClass(ByVal oType As Type) As RXClass
            Return New RXClass("AcDb" & oType.Name, DxfNameOf(oType))
        End Function

        Friend Shared Function DxfNameOf(ByVal oType As Type) As String
            Select Case oType.Name
                Case "BlockReference" : Return "INSERT"
                Case "Polyline" : Return "LWPOLYLINE"
                Case "DBText" : Return "TEXT"
                Case "Table" : Return "ACAD_TABLE"
                Case "AttributeReference" : Return "ATTRIB"
                Case "AttributeDefinition" : Return "ATTDEF"
                Case "BlockTableRecord" : Return "BLOCK_RECORD"
                Case "DBDictionary" : Return "DICTIONARY"
                Case "LayerTableRecord" : Return "LAYER"
                Case "LinetypeTableRecord" : Return "LTYPE"
                Case "TextStyleTableRecord" : Return "STYLE"
                Case "RegAppTableRecord" : Return "APPID"
                Case "ViewportTableRecord" : Return "VPORT"
                Case "TableStyle" : Return "TABLESTYLE"
                Case "DrawOrderTable" : Return "SORTENTSTABLE"
                Case Else : Return oType.Name.ToUpperInvariant()
            End Select
        End Function

        Public Overrides Function ToString() As String
            Return msName
        End Function
    End Class

    ''' <summary>A plug-in's entry point: the host calls Initialize on load and Terminate on quit.</summary>
    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    <Flags>
    Public Enum CommandFlags
        Modal = 0
        UsePickSet = 2
        Session = 2097152
    End Enum

    ''' <summary>Marks a method as a command typed at the host's prompt.</summary>
    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public NotInheritable Class CommandMethodAttribute
        Inherits Attribute

        Public ReadOnly Property GroupName As String
        Public ReadOnly Property GlobalName As String
        Public ReadOnly Property Flags As CommandFlags

        Public Sub New(ByVal globalName As String)
            Me.New(Nothing, globalName, CommandFlags.Modal)
        End Sub

        Public Sub New(ByVal globalName As String, ByVal flags As CommandFlags)
            Me.New(Nothing, globalName, flags)
        End Sub

        Public Sub New(ByVal groupName As String, ByVal globalName As String, ByVal flags As CommandFlags)
            Me.GroupName = groupName
            Me.GlobalName = globalName
            Me.Flags = flags
        End Sub
    End Class

    ''' <summary>Names the one class of an assembly whose command methods the host registers.</summary>
    <AttributeUsage(AttributeTargets.Assembly, AllowMultiple:=True)>
    Public NotInheritable Class CommandClassAttribute
        Inherits Attribute

        Public ReadOnly Property Type As Type

        Public Sub New(ByVal type As Type)
            Me.Type = type
        End Sub
    End Class

    ''' <summary>Loads plug-in assemblies into the host: their commands and extension applications.</summary>
    Public NotInheritable Class ExtensionLoader

        Private Sub New()
        End Sub

        Private Shared ReadOnly moLoaded As New Dictionary(Of String, System.Reflection.Assembly)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>Set by the start program: registers an assembly's commands and initialises it.</summary>
        Public Shared Property Registrar As Action(Of System.Reflection.Assembly)

        Public Shared Function IsLoaded(ByVal fileName As String) As Boolean
            Return moLoaded.ContainsKey(System.IO.Path.GetFullPath(fileName))
        End Function

        ''' <summary>Loads the assembly file (once) and hands it to the host's registrar.</summary>
        Public Shared Function Load(ByVal fileName As String) As System.Reflection.Assembly
            Dim sPath = System.IO.Path.GetFullPath(fileName)
            Dim oAsm As System.Reflection.Assembly = Nothing
            If moLoaded.TryGetValue(sPath, oAsm) Then Return oAsm
            If Not System.IO.File.Exists(sPath) Then Throw New Exception(ErrorStatus.FileNotFound, sPath)
            oAsm = System.Reflection.Assembly.LoadFrom(sPath)
            moLoaded(sPath) = oAsm
            If Registrar IsNot Nothing Then Registrar.Invoke(oAsm)
            Return oAsm
        End Function
    End Class

End Namespace
