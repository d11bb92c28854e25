Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' The connections of a drawing. Connection is a member of this module, so that where a file
''' imports both this namespace and HyDrawSystem, Connection names HyDrawSystem's type (a type of
''' an imported namespace comes before a member of a module), while HyDrawCAD_Connections.Connection
''' names this one.
''' </summary>
Public Module ConnectionsManager

    ''' <summary>
    ''' The connections of the drawing, read afresh.
    ''' </summary>
    Public Function GetAllConnections(ByVal oDocument As Document) As Connections
        Dim oConnections As New Connections(oDocument)
        oConnections.ReadConnections()
        Return oConnections
    End Function

    ''' <summary>
    ''' A connection line of the drawing and what its ends meet (Connections.ReadConnections): a
    ''' port of a symbol (the symbol's block reference and the PORT block reference at that end) or
    ''' another connection line; and the points where it jumps over the lines it crosses, two a jump.
    ''' </summary>
    Public Class Connection

        Public Property ObjectId As ObjectId
        Public Property StartConnectedToSymbolID As ObjectId
        Public Property StartConnectedToPortID As ObjectId
        Public Property EndConnectedToSymbolID As ObjectId
        Public Property EndConnectedToPortID As ObjectId
        Public Property isStartContsToConnection As Boolean
        Public Property isEndContsToConnection As Boolean
        Public Property JumperPoints As New Point2dCollection

        Public Function isStartContsToSymbol() As Boolean
            Return Not StartConnectedToSymbolID.IsNull
        End Function

        Public Function isEndContsToSymbol() As Boolean
            Return Not EndConnectedToSymbolID.IsNull
        End Function

    End Class

End Module
