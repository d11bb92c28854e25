''' <summary>
''' A component of the schematic as the catalogue dialogs read it: beside its properties
''' (ComponentBase), the application it is for.
''' </summary>
Partial Public Class Component
    Public Property Application As String = String.Empty
End Class
