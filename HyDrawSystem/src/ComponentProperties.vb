''' <summary>
''' A component of the schematic as the catalogue dialogs read it: its internal properties
''' (component type, symbol and library name), design data, model data and application.
''' </summary>
Partial Public Class Component
    Public Property InternalProperties As New InternalProperties
    Public Property DesignData As New DesignData
    Public Property ModelData As New ModelData
    Public Property Application As String = String.Empty
End Class

''' <summary>
''' The design properties of a component (the values it is designed for).
''' </summary>
Partial Public Class DesignData : Inherits Properties
End Class

''' <summary>
''' The internal properties of a component (ComponentType, SymbolName, LibraryName, ...).
''' </summary>
Partial Public Class InternalProperties : Inherits Properties
End Class
