''' <summary>
''' The in-memory model of one schematic (a drawing or a sub-system): its components, envelopes,
''' ports, connections and system accessories. Items are found by the handle of their drawing
''' entity (their NameID and Symbol.ShapeID hold its value in decimal). The change events tell
''' listeners (the objects manager, the property palette) of edits to an item's properties.
''' </summary>
Public Class HyDSystem

    Public ReadOnly Property Components As New Items(Of Component)(Me)
    Public ReadOnly Property Envelopes As New Items(Of Envelope)(Me)
    Public ReadOnly Property Ports As New Items(Of Port)(Me)
    Public ReadOnly Property Connections As New Items(Of Connection)(Me)
    Public ReadOnly Property Accessories As New Accessories

    Public Event ObjectItemIDChanged(ByVal sender As Object, ByVal e As ObjectPropertyChangedEventArgs)
    Public Event ObjectAssemblyIDChanged(ByVal sender As Object, ByVal e As ObjectPropertyChangedEventArgs)
    Public Event ObjectBalloonTypeChanged(ByVal sender As Object, ByVal e As ObjectPropertyChangedEventArgs)
    Public Event ObjectModelDataValeChanged(ByVal sender As Object, ByVal e As ObjectPropertyChangedEventArgs)
    Public Event ObjectDesignDataValeChanged(ByVal sender As Object, ByVal e As ObjectPropertyChangedEventArgs)
    Public Event ObjectPhysicalConnectionChanged(ByVal sender As Object, ByVal e As ObjectPropertyChangedEventArgs)
    Public Event ObjectSymbolTypeChanged(ByVal sender As Object, ByVal e As ObjectPropertyChangedEventArgs)
    Public Event ObjectDisplayStateChanged(ByVal sender As Object, ByVal e As ObjectDiaplayStateChangedEventArgs)
    Public Event ObjectAccesryItemIDChanged(ByVal sender As Object, ByVal e As ObjectAccesryChangedEventArgs)
    Public Event ObjectAccesryModelDataChanged(ByVal sender As Object, ByVal e As ObjectAccesryChangedEventArgs)
    Public Event SystemAccesryItemIDChanged(ByVal sender As Object, ByVal e As AccesryPropertyChangedEventArgs)
    Public Event SystemAccesryModelDataChanged(ByVal sender As Object, ByVal e As AccesryPropertyChangedEventArgs)

    ''' <summary>
    ''' The component, envelope, port or connection of the entity with that handle value, or
    ''' Nothing.
    ''' </summary>
    Public Function GetItembyID(ByVal handleValue As Long) As Object
        Dim nameID As String = handleValue.ToString()
        For Each oItems As IItems In AllItems()
            Dim oItem As ComponentBase = oItems.Find(nameID)
            If oItem IsNot Nothing Then Return oItem
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Drops the item of the entity with that handle value from whichever collection holds it.
    ''' </summary>
    Public Sub RemoveItembyID(ByVal handleValue As Long)
        Dim nameID As String = handleValue.ToString()
        For Each oItems As IItems In AllItems()
            oItems.RemoveItembyNameID(nameID)
        Next
    End Sub

    ''' <summary>
    ''' From now on a change of the item's item ID, assembly ID, model data or design data value
    ''' raises the matching change event of this model.
    ''' </summary>
    Friend Sub Watch(ByVal oItem As ComponentBase)
        Watch(oItem, {oItem.Symbol.ItemID}, Sub(e) RaiseEvent ObjectItemIDChanged(Me, e))
        Watch(oItem, {oItem.Symbol.AssemblyID}, Sub(e) RaiseEvent ObjectAssemblyIDChanged(Me, e))
        Watch(oItem, oItem.ModelData.Cast(Of PropertySpec)(), Sub(e) RaiseEvent ObjectModelDataValeChanged(Me, e))
        Watch(oItem, oItem.DesignData.Cast(Of PropertySpec)(), Sub(e) RaiseEvent ObjectDesignDataValeChanged(Me, e))
        oItem.ModelData.Added = Sub(p) WatchAdded(oItem, p, Sub(e) RaiseEvent ObjectModelDataValeChanged(Me, e))
    End Sub

    Private Shared Sub Watch(ByVal oItem As ComponentBase, ByVal oProperties As IEnumerable(Of PropertySpec), ByVal oRaise As Action(Of ObjectPropertyChangedEventArgs))
        For Each oProperty As PropertySpec In oProperties
            oProperty.ValueChanged = Sub(p, sOld) oRaise(New ObjectPropertyChangedEventArgs With {.ObjectChanged = oItem, .PropertyChanged = p, .OldValue = sOld})
        Next
    End Sub

    Private Function AllItems() As IItems()
        Return New IItems() {Components, Envelopes, Ports, Connections}
    End Function

    ''' <summary>
    ''' A property appended to a watched item's model data (a model chosen from the library) is
    ''' watched from then on, and its value counts as changed from empty.
    ''' </summary>
    Private Shared Sub WatchAdded(ByVal oItem As ComponentBase, ByVal oProperty As PropertySpec, ByVal oRaise As Action(Of ObjectPropertyChangedEventArgs))
        Watch(oItem, {oProperty}, oRaise)
        If oProperty.Value <> String.Empty Then oProperty.ValueChanged.Invoke(oProperty, String.Empty)
    End Sub

End Class

''' <summary>
''' The look-ups HyDSystem makes over its four item collections.
''' </summary>
Friend Interface IItems
    Function Find(ByVal nameID As String) As ComponentBase
    Sub RemoveItembyNameID(ByVal nameID As String)
End Interface

''' <summary>
''' The components, envelopes, ports or connections of a HyDSystem, in the order added.
''' </summary>
Public Class Items(Of T As ComponentBase) : Implements IEnumerable, IItems

    Private ReadOnly oList As New List(Of T)
    Private ReadOnly oSystem As HyDSystem

    Friend Sub New(ByVal oSystem As HyDSystem)
        Me.oSystem = oSystem
    End Sub

    Public Sub Add(ByVal oItem As T)
        oList.Add(oItem)
        oSystem.Watch(oItem)
        oItem.OwnerSystem = oSystem
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return oList.Count
        End Get
    End Property

    ''' <summary>
    ''' The item of that NameID (the entity's handle value in decimal), or Nothing.
    ''' </summary>
    Public Function ItembyNameID(ByVal nameID As String) As T
        Return oList.FirstOrDefault(Function(i) i.NameID = nameID)
    End Function

    Public Sub RemoveItembyNameID(ByVal nameID As String) Implements IItems.RemoveItembyNameID
        oList.RemoveAll(Function(i) i.NameID = nameID)
    End Sub

    Private Function Find(ByVal nameID As String) As ComponentBase Implements IItems.Find
        Return ItembyNameID(nameID)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return oList.GetEnumerator()
    End Function

End Class

''' <summary>
''' A change of one property's value: the property (holding its new value) and its value before.
''' </summary>
Public Class PropertyValueChangedEventArgs : Inherits EventArgs
    Public Property PropertyChanged As PropertySpec
    Public Property OldValue As String
End Class

''' <summary>
''' A change of a property of a schematic object.
''' </summary>
Public Class ObjectPropertyChangedEventArgs : Inherits PropertyValueChangedEventArgs
    Public Property ObjectChanged As ComponentBase
End Class

''' <summary>
''' A change of a property of an accessory attached to a schematic object.
''' </summary>
Public Class ObjectAccesryChangedEventArgs : Inherits ObjectPropertyChangedEventArgs
    Public Property AccessryChanged As Accessory
End Class

''' <summary>
''' A change of a property of a system accessory.
''' </summary>
Public Class AccesryPropertyChangedEventArgs : Inherits PropertyValueChangedEventArgs
    Public Property AccessryChanged As Accessory
End Class

''' <summary>
''' A schematic object shown or hidden.
''' </summary>
Public Class ObjectDiaplayStateChangedEventArgs : Inherits EventArgs
    Public Property ObjectChanged As ComponentBase
End Class

Partial Public Class HyDSystem

    ''' <summary>
    ''' Tells the listeners of an edit of an item's property (the grids call it after setting the
    ''' new value): which event by the part of the item the property belongs to.
    ''' </summary>
    Friend Sub OnObjectPropertyChanged(ByVal eKind As PropertyKind, ByVal oItem As ComponentBase, ByVal oSpec As PropertySpec, ByVal sOldValue As String)
        Dim e As New ObjectPropertyChangedEventArgs With {.ObjectChanged = oItem, .PropertyChanged = oSpec, .OldValue = sOldValue}
        Select Case eKind
            Case PropertyKind.ItemID : RaiseEvent ObjectItemIDChanged(Me, e)
            Case PropertyKind.AssemblyID : RaiseEvent ObjectAssemblyIDChanged(Me, e)
            Case PropertyKind.BalloonType : RaiseEvent ObjectBalloonTypeChanged(Me, e)
            Case PropertyKind.ModelData : RaiseEvent ObjectModelDataValeChanged(Me, e)
            Case PropertyKind.DesignData : RaiseEvent ObjectDesignDataValeChanged(Me, e)
            Case PropertyKind.PhysicalConnection : RaiseEvent ObjectPhysicalConnectionChanged(Me, e)
            Case PropertyKind.SymbolType : RaiseEvent ObjectSymbolTypeChanged(Me, e)
        End Select
    End Sub

    Friend Sub OnObjectDisplayStateChanged(ByVal oItem As ComponentBase, ByVal oSpec As DisplayPropertySpec)
        RaiseEvent ObjectDisplayStateChanged(Me, New ObjectDiaplayStateChangedEventArgs With {.ObjectChanged = oItem, .PropertyChanged = oSpec})
    End Sub

    ''' <summary>
    ''' An edit of an accessory: of an item's (oItem given) or of the system's own.
    ''' </summary>
    Friend Sub OnAccessoryChanged(ByVal bItemID As Boolean, ByVal oItem As ComponentBase, ByVal oAccessory As Accessory, ByVal oSpec As PropertySpec, ByVal sOldValue As String)
        If oItem IsNot Nothing Then
            Dim e As New ObjectAccesryChangedEventArgs With {.ObjectChanged = oItem, .AccessryChanged = oAccessory, .PropertyChanged = oSpec, .OldValue = sOldValue}
            If bItemID Then RaiseEvent ObjectAccesryItemIDChanged(Me, e) Else RaiseEvent ObjectAccesryModelDataChanged(Me, e)
        Else
            Dim e As New AccesryPropertyChangedEventArgs With {.AccessryChanged = oAccessory, .PropertyChanged = oSpec, .OldValue = sOldValue}
            If bItemID Then RaiseEvent SystemAccesryItemIDChanged(Me, e) Else RaiseEvent SystemAccesryModelDataChanged(Me, e)
        End If
    End Sub

End Class

''' <summary>
''' The part of an item a property belongs to, which says which change event an edit raises.
''' </summary>
Friend Enum PropertyKind
    ItemID
    AssemblyID
    BalloonType
    ModelData
    DesignData
    PhysicalConnection
    SymbolType
End Enum
