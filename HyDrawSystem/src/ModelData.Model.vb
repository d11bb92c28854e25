''' <summary>
''' What the drawing model (HyDSystem) needs of the property and accessory types: the design data
''' and internal properties of an item, an accessory's item ID, accessories by NameID.
''' </summary>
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

    Private msValue As String = String.Empty

    ''' <summary>
    ''' Told of each change of Value, with the property and its value before (set by the HyDSystem
    ''' that holds the property's object, which raises its change event).
    ''' </summary>
    Friend Property ValueChanged As Action(Of PropertySpec, String)

    Private Sub SetValue(ByVal sValue As String)
        Dim sOld As String = msValue
        msValue = sValue
        If sOld <> sValue AndAlso ValueChanged IsNot Nothing Then ValueChanged.Invoke(Me, sOld)
    End Sub

End Class

Partial Public Class Accessory

    ''' <summary>
    ''' The accessory's identity within its owner (a symbol or the system).
    ''' </summary>
    Public Property ItemID As New PropertySpec With {.InternalName = "ItemID", .Name = "Item ID"}

End Class

Partial Public Class Accessories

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
