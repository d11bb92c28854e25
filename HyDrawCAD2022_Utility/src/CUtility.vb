''' <summary>
''' The program's shared utility: product facts, settings and paths that the parts read.
''' </summary>
Public Class CUtility

    ''' <summary>
    ''' The release of the product, shown in window captions.
    ''' </summary>
    Public ReadOnly Property ReleaseYear As String
        Get
            Return "2022"
        End Get
    End Property

End Class
