' Stand-in of the AutoCAD host's .NET API: the members that the drawing-model libraries of part
' 006 call and the rest of the stand-in lacks. It is not the host.

Imports Autodesk.AutoCAD.Runtime
Imports RtException = Autodesk.AutoCAD.Runtime.Exception

Namespace Autodesk.AutoCAD.DatabaseServices

    Partial Public Class AttributeCollection

        ''' <summary>
        ''' Adds an attribute to the block reference (open for write), owned by it, and returns its id.
        ''' </summary>
        Public Function AppendAttribute(ByVal attribute As AttributeReference) As ObjectId
            If moOwner.Database Is Nothing Then Throw New RtException(ErrorStatus.NotInDatabase)
            moOwner.AssertWrite()
            moOwner.Database.AddObject(attribute, moOwner.ObjectId)
            moOwner.Attributes.Add(attribute.ObjectId)
            Return attribute.ObjectId
        End Function

    End Class

End Namespace
