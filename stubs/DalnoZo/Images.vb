' Replaces the maker's DalnoZo library (not available): the image helpers the editor's texture
' code calls. DDS decoding is handed on to the Pfim package.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices

Public NotInheritable Class DDS

    ''' <summary>
    ''' Decodes the .dds image (DXT1/3/5 among others) that starts at the stream's position.
    ''' </summary>
    Public Shared Function LoadDDS(ByVal Input As Stream) As Bitmap
        Using Image As Pfim.IImage = Pfim.Pfim.FromStream(Input)
            Dim Bitmap As New Bitmap(Image.Width, Image.Height, If(Image.Format = Pfim.ImageFormat.Rgb24, PixelFormat.Format24bppRgb, PixelFormat.Format32bppArgb))
            Dim Data As BitmapData = Bitmap.LockBits(New Rectangle(0, 0, Image.Width, Image.Height), ImageLockMode.WriteOnly, Bitmap.PixelFormat)
            For Row As Integer = 0 To Image.Height - 1
                Marshal.Copy(Image.Data, Row * Image.Stride, Data.Scan0 + Row * Data.Stride, Math.Min(Image.Stride, Data.Stride))
            Next
            Bitmap.UnlockBits(Data)
            Return Bitmap
        End Using
    End Function
End Class

Public NotInheritable Class PNGUtil

    ''' <summary>
    ''' Writes the image read from Input to Output as a PNG.
    ''' </summary>
    Public Shared Sub Optimise(ByVal Input As Stream, ByVal Output As Stream)
        Using Picture As Image = Image.FromStream(Input)
            Picture.Save(Output, Imaging.ImageFormat.Png)
        End Using
    End Sub
End Class
