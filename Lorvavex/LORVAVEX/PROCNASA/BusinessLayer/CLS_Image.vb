Namespace LORVAVEX.PROCNASA.BusinessLayer
    Public Class CLS_Image
        ''' <summary>Los bytes de la imagen en el formato dado (p. ej. los íconos de las opciones del menú, en PNG).</summary>
        Public Shared Function ConvertImageToByteArray(ByVal Image As Drawing.Image, ByVal Format As Drawing.Imaging.ImageFormat) As Byte()
            Using ms As New IO.MemoryStream
                Image.Save(ms, Format)
                Return ms.ToArray
            End Using
        End Function
    End Class
End Namespace
