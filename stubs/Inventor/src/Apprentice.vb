' Stand-in of Inventor's Apprentice server (namespace Inventor, assembly Autodesk.Inventor.Interop),
' through which part 003 reads the thumbnail of an Inventor part or assembly file to preview it.
' Apprentice is a COM server that an Inventor install brings, on Windows only; it can't be had
' here. So every Open fails, as it does on a machine without Inventor, and part 003 leaves its
' preview blank. The document, its property sets, a property and the picture are interfaces, as in
' the interop assembly. Only the members that part 003 calls are here.

Imports System.Runtime.InteropServices

Namespace Inventor

    Public Class ApprenticeServerComponent

        ' REGDB_E_CLASSNOTREG: the COM class of the Apprentice server is not registered.
        Private Const ClassNotRegistered As Integer = &H80040154

        Public Function Open(ByVal FullFileName As String) As ApprenticeServerDocument
            Throw New COMException("Inventor Apprentice is not installed: " & FullFileName & " can't be opened.", ClassNotRegistered)
        End Function
    End Class

    Public Interface ApprenticeServerDocument
        ReadOnly Property PropertySets As PropertySets
    End Interface

    Public Interface PropertySets
        Default ReadOnly Property Item(ByVal Index As Object) As PropertySet
    End Interface

    Public Interface PropertySet
        Default ReadOnly Property Item(ByVal Index As Object) As [Property]
    End Interface

    Public Interface [Property]
        ReadOnly Property Value As Object
    End Interface

    ''' <summary>The picture a thumbnail property holds; part 003 passes it on to be converted.</summary>
    Public Interface IPictureDisp
    End Interface

End Namespace
