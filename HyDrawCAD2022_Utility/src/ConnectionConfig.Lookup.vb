''' <summary>Looking up the connection types by internal name and by display name (part 007's ribbon).</summary>
Partial Public Class ConnectionConfig

    Partial Public Class Connections

        ''' <summary>The connection type of an internal name (any case); an unknown name throws.</summary>
        Public ReadOnly Property ConnectionType(ByVal InternalName As String) As ConnectionConfig.ConnectionType
            Get
                Dim oType = ConnectionTypes.FirstOrDefault(Function(t) String.Equals(t.InternalName, InternalName, StringComparison.OrdinalIgnoreCase))
                If oType Is Nothing Then Throw New ArgumentException("No connection type " & InternalName, NameOf(InternalName))
                Return oType
            End Get
        End Property

        ''' <summary>The internal name of the type with that display name (any case); Nothing when none has it.</summary>
        Public Function InternalNameByName(ByVal Name As String) As String
            Dim oType = ConnectionTypes.FirstOrDefault(Function(t) String.Equals(t.ConnectionTypeName, Name, StringComparison.OrdinalIgnoreCase))
            Return oType?.InternalName
        End Function

    End Class

End Class
