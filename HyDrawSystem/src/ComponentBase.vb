''' <summary>
''' What every schematic object of the model has: the drawing entity it stands for (Symbol), its
''' catalogue model (ModelData), design values (DesignData), the program's own properties
''' (InternalProperties) and its accessories. NameID is the entity's handle value in decimal.
''' </summary>
Public MustInherit Class ComponentBase

    Public Property Symbol As New Symbol
    Public Property ModelData As New ModelData
    Public Property DesignData As New DesignData
    Public Property InternalProperties As New InternalProperties
    Public Property Accessories As New Accessories

    Public Property NameID As String = String.Empty

    ''' <summary>
    ''' The value of the internal property ComponentType (e.g. "Valve", "Port", "Hose").
    ''' </summary>
    Public ReadOnly Property ComponentType As String
        Get
            Return InternalValue("ComponentType")
        End Get
    End Property

    ''' <summary>
    ''' The value of the internal property ComponentCode (the code that groups item numbers).
    ''' </summary>
    Public ReadOnly Property ComponentCode As String
        Get
            Return InternalValue("ComponentCode")
        End Get
    End Property

    Private Function InternalValue(ByVal internalName As String) As String
        Dim oProp As PropertySpec = InternalProperties.Item(internalName)
        Return If(oProp Is Nothing, String.Empty, oProp.Value)
    End Function

End Class

''' <summary>
''' A symbol of the schematic (valve, pump, hose, ...).
''' </summary>
Public Class Component : Inherits ComponentBase
End Class

''' <summary>
''' An envelope: a frame round several symbols that forms one assembly, with its display texts.
''' </summary>
Public Class Envelope : Inherits ComponentBase
End Class

''' <summary>
''' A port symbol (a connection point of the schematic).
''' </summary>
Public Class Port : Inherits ComponentBase
End Class

''' <summary>
''' A connection line or a connector symbol.
''' </summary>
Public Class Connection : Inherits ComponentBase
End Class

''' <summary>
''' The drawing side of a schematic object: the entity's handle value in decimal (ShapeID), the
''' item ID shown in its ITEM# attribute or display text, and the assembly ID of the envelope or
''' sub-system it belongs to.
''' </summary>
Public Class Symbol
    Public Property ShapeID As String = String.Empty
    Public Property ItemID As New PropertySpec With {.InternalName = "ItemID", .Name = "Item ID"}
    Public Property AssemblyID As New PropertySpec With {.InternalName = "AssemblyID", .Name = "Assembly ID"}
End Class
