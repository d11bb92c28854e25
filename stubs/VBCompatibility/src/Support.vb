' Stand-in of the VB6 compatibility library's picture conversion
' (Microsoft.VisualBasic.Compatibility.VB6.Support.IPictureDispToImage), which part 003 uses on an
' Inventor thumbnail. The library is part of the .NET Framework on Windows but not of Mono, and the
' OLE pictures it converts come from COM. This one converts an OLE bitmap picture through its GDI
' handle, which Mono's System.Drawing takes as well; other picture types are refused. Only the
' member that part 003 calls is here.

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        ' The OLE picture type of a bitmap (PICTYPE_BITMAP).
        Private Const PictureTypeBitmap As Integer = 1

        ''' <summary>
        ''' The image of an OLE picture (read late-bound: its Type and its Handle, an HBITMAP);
        ''' Nothing for Nothing.
        ''' </summary>
        Public Function IPictureDispToImage(ByVal pict As Object) As Image
            If pict Is Nothing Then Return Nothing
            If CInt(pict.Type) <> PictureTypeBitmap Then
                Throw New ArgumentException("Only bitmap pictures are converted here.", NameOf(pict))
            End If
            Return Image.FromHbitmap(New IntPtr(CLng(pict.Handle)))
        End Function

    End Module

End Namespace
