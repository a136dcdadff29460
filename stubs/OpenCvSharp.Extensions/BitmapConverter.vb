' Stand-in for OpenCvSharp4.Extensions' BitmapConverter: the Mat encodes itself as BMP, which a
' Bitmap reads.
Namespace OpenCvSharp.Extensions
    Public Module BitmapConverter
        Public Function ToBitmap(src As Mat) As System.Drawing.Bitmap
            Return New System.Drawing.Bitmap(New IO.MemoryStream(src.ToBytes(".bmp")))
        End Function
    End Module
End Namespace
