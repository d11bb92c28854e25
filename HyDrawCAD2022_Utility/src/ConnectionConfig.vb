Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' The connection types that connection lines are drawn with: six standard ones (Pressure, Tank,
''' Drain, Suction, Pilot, Working) and the custom lines Line1 to Line5, each with its display
''' name, the kind of connection it is (ConnectionType), its colour (an OLE colour number as text,
''' or ByLayer), its line pattern and its layer. They are read from ConnectionConfig.xml (the XML
''' of Connections) in the program's folder; without that file the standard set applies.
''' </summary>
Public Class ConnectionConfig

    Public Class ConnectionType
        Public Property InternalName As String = String.Empty
        Public Property ConnectionTypeName As String = String.Empty
        Public Property ConnectionType As String = String.Empty
        Public Property ConnectionLineColor As String = "ByLayer"
        Public Property LinePattern As String = "Continuous"
        Public Property Layer As String = String.Empty
    End Class

    Public Class Connections
        Public Property ConnectionTypes As New List(Of ConnectionType)
    End Class

    Public ReadOnly Property ConnectionLines As Connections
        Get
            Dim sFile As String = Path.Combine(CUtility.ProgramFolder, "ConnectionConfig.xml")
            If Not File.Exists(sFile) Then Return StandardConnections()
            Using oReader As New StreamReader(sFile)
                Return CType(New XmlSerializer(GetType(Connections)).Deserialize(oReader), Connections)
            End Using
        End Get
    End Property

    ''' <summary>
    ''' The standard types on the ISO layers (dashed: Drain and Pilot), the custom lines as
    ''' pressure lines.
    ''' </summary>
    Private Shared Function StandardConnections() As Connections
        Dim oConnections As New Connections
        For Each aType As String() In {
                ({"Pressure", "ISO_LIN_PRE", "Continuous"}), ({"Tank", "ISO_LIN_RES", "Continuous"}),
                ({"Drain", "ISO_LIN_DRA", "Dashed"}), ({"Suction", "ISO_LIN_RES", "Continuous"}),
                ({"Pilot", "ISO_LIN_CON", "Dashed"}), ({"Working", "ISO_LIN_WOR", "Continuous"})}
            oConnections.ConnectionTypes.Add(New ConnectionType With {.InternalName = aType(0), .ConnectionTypeName = aType(0),
                                             .ConnectionType = aType(0), .Layer = aType(1), .LinePattern = aType(2)})
        Next
        For i As Integer = 1 To 5
            oConnections.ConnectionTypes.Add(New ConnectionType With {.InternalName = "Line" & i, .ConnectionTypeName = "Line" & i,
                                             .ConnectionType = "Pressure", .Layer = "ISO_LIN_PRE"})
        Next
        Return oConnections
    End Function

End Class
