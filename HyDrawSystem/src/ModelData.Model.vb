''' <summary>
''' What the drawing model (HyDSystem) needs of the property and accessory types: look-ups by
''' internal name or position, and an accessory's identity, item ID and component code.
''' </summary>
Partial Public Class Properties

    ''' <summary>
    ''' True when a property of that internal name is in the collection (any case).
    ''' </summary>
    Public Function PropertyExists(ByVal internalName As String) As Boolean
        Return Item(internalName) IsNot Nothing
    End Function

End Class

''' <summary>
''' The design data of a component (pressures, sizes and other values of the circuit design).
''' </summary>
Public Class DesignData : Inherits Properties
End Class

''' <summary>
''' The program's own properties of a schematic object (component type and code, component group,
''' whether it goes into the parts list, ...).
''' </summary>
Public Class InternalProperties : Inherits Properties
End Class

Partial Public Class PropertySpec

    ''' <summary>
    ''' The value may not be edited (e.g. an accessory ID that the numbering has cleared).
    ''' </summary>
    Public Property IsReadonly As Boolean

End Class

Partial Public Class Accessory

    ''' <summary>
    ''' The accessory's identity within its owner (a symbol or the system).
    ''' </summary>
    Public Property NameID As String = String.Empty
    Public Property ItemID As New PropertySpec With {.InternalName = "ItemID", .Name = "Item ID"}
    Public Property ComponentCode As String = String.Empty

End Class

Partial Public Class Accessories

    Public ReadOnly Property Count As Integer
        Get
            Return oList.Count
        End Get
    End Property

    ''' <summary>
    ''' The accessory at a position (from 0).
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As Accessory
        Get
            Return oList(index)
        End Get
    End Property

    ''' <summary>
    ''' The accessory of that NameID, or Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal nameID As String) As Accessory
        Get
            Return oList.FirstOrDefault(Function(a) a.NameID = nameID)
        End Get
    End Property

    Public Sub RemoveAll()
        oList.Clear()
    End Sub

End Class
