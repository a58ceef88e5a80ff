Imports System.IO
Imports System.Windows
Imports System.Windows.Media.Imaging

''' <summary>
''' Reads and writes the pictures that the controls pass through their temporary files.
''' </summary>
Public Class ImageTools

#Region "Clipboard"

    ''' <summary>
    ''' The picture on the clipboard, read from its device-independent bitmap; Nothing where the
    ''' clipboard holds none.
    ''' </summary>
    Public Shared Function ImageFromClipboardDib() As BitmapSource
        Dim dibStream As MemoryStream = TryCast(Clipboard.GetData(DataFormats.Dib), MemoryStream)
        If dibStream Is Nothing Then Return Nothing
        Dim dib() As Byte = dibStream.ToArray()

        ' A BITMAPFILEHEADER in front of the DIB makes it a .bmp; the pixels follow the info
        ' header, the BI_BITFIELDS masks of a 40 byte header and the colour table.
        Dim headerSize As Integer = BitConverter.ToInt32(dib, 0)
        Dim bitCount As Integer = BitConverter.ToInt16(dib, 14)
        Dim compression As Integer = BitConverter.ToInt32(dib, 16)
        Dim colorsUsed As Integer = BitConverter.ToInt32(dib, 32)
        If colorsUsed = 0 AndAlso bitCount <= 8 Then colorsUsed = 1 << bitCount
        Dim maskSize As Integer = If(compression = 3 AndAlso headerSize = 40, 12, 0)

        Dim bmpStream As New MemoryStream()
        Dim writer As New BinaryWriter(bmpStream)
        writer.Write(New Byte() {AscW("B"c), AscW("M"c)})
        writer.Write(14 + dib.Length)
        writer.Write(0)
        writer.Write(14 + headerSize + maskSize + colorsUsed * 4)
        writer.Write(dib)
        writer.Flush()
        bmpStream.Position = 0

        Dim decoder As New BmpBitmapDecoder(bmpStream, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.OnLoad)
        Return decoder.Frames(0)
    End Function

#End Region

#Region "Files"

    ''' <summary>
    ''' Writes the picture as JPEG, replacing an older file of that name.
    ''' </summary>
    Public Sub SaveJpgImage(ByVal image As BitmapSource, ByVal fileName As String)
        Dim encoder As New JpegBitmapEncoder()
        encoder.Frames.Add(BitmapFrame.Create(image))
        Using stream As New FileStream(fileName, FileMode.Create)
            encoder.Save(stream)
        End Using
    End Sub

    ''' <summary>
    ''' The picture in the file, read whole at once: the file is not held open and a new read of
    ''' the same name gives its new picture.
    ''' </summary>
    Public Shared Function GetBitmapImage(ByVal fileName As String) As BitmapImage
        Dim bitmap As New BitmapImage()
        bitmap.BeginInit()
        bitmap.CacheOption = BitmapCacheOption.OnLoad
        bitmap.StreamSource = New MemoryStream(File.ReadAllBytes(fileName))
        bitmap.EndInit()
        Return bitmap
    End Function

#End Region

End Class
