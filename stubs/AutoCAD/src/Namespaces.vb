' Stand-in of the AutoCAD host's .NET API: namespaces that the plug-ins import but whose members
' they do not use. It is not the host.

Namespace Autodesk.AutoCAD.PlottingServices
    Friend Module NamespaceHolder
    End Module
End Namespace

Namespace Autodesk.AutoCAD.GraphicsInterface
    Friend Module NamespaceHolder
    End Module
End Namespace

Namespace Autodesk.AutoCAD.LayerManager
    Friend Module NamespaceHolder
    End Module
End Namespace

Namespace Autodesk.AutoCAD.Ribbon
    Friend Module NamespaceHolder
    End Module
End Namespace

Namespace Autodesk.AutoCAD.Publishing
    Friend Module NamespaceHolder
    End Module
End Namespace

Namespace Autodesk.AutoCAD.BoundaryRepresentation
    Friend Module NamespaceHolder
    End Module
End Namespace

Namespace Autodesk.AutoCAD.Windows.Data
    Friend Module NamespaceHolder
    End Module
End Namespace
