Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawSystem

''' <summary>
''' What the parts list (part 001) asks of a symbol besides the palette's members: whether its
''' accessories go into the parts list (internal property IncludedAccessoriesinPartsList, "False"
''' or "0" to leave out; a symbol without it is included), whether it is a hose, writing a value
''' edited in the list to a section of the symbol, and showing a symbol's display properties.
''' </summary>
Partial Public Class SymbolProperty

    Public Function IsAccessoryIncludedinPartList(ByVal oEntity As Entity) As Boolean
        Dim sValue As String = GetInternal(oEntity.ObjectId, "IncludedAccessoriesinPartsList")
        Return Not (String.Equals(sValue, "False", StringComparison.OrdinalIgnoreCase) OrElse sValue = "0")
    End Function

    ''' <summary>
    ''' True for a symbol of the Hose group or of component type Hose.
    ''' </summary>
    Public Function IsHose(ByVal oEntity As Entity) As Boolean
        Return IsGroup(oEntity.ObjectId, "Hose") OrElse String.Equals(GetComponentType(oEntity), "Hose", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Writes the property's value to the symbol's section (ModelData or DesignData).
    ''' </summary>
    Public Sub UpadatePropertyValueByInternalName(ByVal oEntity As Entity, ByVal oProperty As PropertySpec, ByVal sSection As String)
        SetProperty(oEntity.ObjectId, sSection, oProperty)
    End Sub

    ''' <summary>
    ''' Shows the symbol's display properties with the values it now holds.
    ''' </summary>
    Public Sub UpdateAllDisplayPropertyValue(ByVal SymbolID As ObjectId)
        Dim oItem As New Component
        ReadData(SymbolID, oItem)
        UpdateAllDisplayPropertyValue(oItem, SymbolID)
    End Sub

End Class
