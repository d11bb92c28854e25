Imports HyDrawSystem

''' <summary>
''' Tests on the model's items that several parts of the objects manager share.
''' </summary>
Public Class CommonFunctions

    ''' <summary>
    ''' True for a hose: a component whose type or component group is Hose (any case).
    ''' </summary>
    Public Shared Function IsHoseTypeComponent(ByVal oComponent As ComponentBase) As Boolean
        Dim oGroup As PropertySpec = oComponent.InternalProperties.Item("ComponentGroup")
        Return String.Equals(oComponent.ComponentType, "Hose", StringComparison.OrdinalIgnoreCase) OrElse
            (oGroup IsNot Nothing AndAlso String.Equals(oGroup.Value, "Hose", StringComparison.OrdinalIgnoreCase))
    End Function

End Class
