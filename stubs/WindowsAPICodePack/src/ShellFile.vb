' Stand-in of the Windows API Code Pack's shell file and its thumbnail (assembly
' Microsoft.WindowsAPICodePack.Shell), through which part 003 previews a linked CAD file. The real
' one asks the Windows shell (COM), which can't be had here. This one gives what the shell gives
' when it has no thumbnail handler of its own: for a picture, the picture; for any other file, the
' file's icon; either scaled to the extra-large thumbnail size. Only the members that part 003
' calls are here.

Imports System.IO

Namespace Microsoft.WindowsAPICodePack.Shell

    Public Class ShellFile
        Implements IDisposable

        Private ReadOnly m_Path As String

        Private Sub New(ByVal sPath As String)
            m_Path = sPath
        End Sub

        Public Shared Function FromFilePath(ByVal path As String) As ShellFile
            If Not File.Exists(path) Then Throw New FileNotFoundException("The file does not exist.", path)
            Return New ShellFile(path)
        End Function

        Public ReadOnly Property Thumbnail As ShellThumbnail
            Get
                Return New ShellThumbnail(m_Path)
            End Get
        End Property

        ''' <summary>The stand-in holds no shell object: nothing to release.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ShellThumbnail

        ' The side of the extra-large thumbnail, in pixels.
        Private Const ExtraLargeSize As Integer = 256

        Private ReadOnly m_Path As String

        Friend Sub New(ByVal sPath As String)
            m_Path = sPath
        End Sub

        ''' <summary>
        ''' A new bitmap whose longer side is 256 pixels, the aspect kept: the picture that the file
        ''' holds, or the file's icon when the file is no picture that GDI+ reads.
        ''' </summary>
        Public ReadOnly Property ExtraLargeBitmap As Bitmap
            Get
                Dim oSource As Image
                Try
                    oSource = Image.FromFile(m_Path)
                Catch ex As Exception
                    ' GDI+ tells "no picture" with OutOfMemoryException or ArgumentException.
                    oSource = Icon.ExtractAssociatedIcon(m_Path).ToBitmap()
                End Try
                Using oSource
                    Dim dScale As Double = ExtraLargeSize / Math.Max(oSource.Width, oSource.Height)
                    Return New Bitmap(oSource, Math.Max(1, CInt(oSource.Width * dScale)), Math.Max(1, CInt(oSource.Height * dScale)))
                End Using
            End Get
        End Property
    End Class

End Namespace
