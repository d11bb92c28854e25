''' <summary>
''' The files linked to a model: its documents (datasheets, manuals) and its geometries.
''' </summary>
Public Class LinkedData
    Public Property LinkedDocuments As New LinkedDocuments
    Public Property LinkedGeometries As New LinkedDocuments
End Class

''' <summary>
''' A list of linked files.
''' </summary>
Public Class LinkedDocuments : Implements IEnumerable

    Private ReadOnly oList As New List(Of LinkedDocument)

    Public Sub Add(ByVal oDocument As LinkedDocument)
        oList.Add(oDocument)
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return oList.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return oList.GetEnumerator()
    End Function

End Class

''' <summary>
''' One linked file: its name, its description and where it lies.
''' </summary>
Public Class LinkedDocument
    Public Property FileName As String = String.Empty
    Public Property Description As String = String.Empty
    Public Property FolderPath As String = String.Empty
End Class
