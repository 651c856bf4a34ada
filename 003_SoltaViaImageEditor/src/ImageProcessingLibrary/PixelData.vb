Option Strict On
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports Leadtools

Namespace Global.SoltaVia.ImageProcessingLibrary

    ''' <summary>
    ''' The pixels of a RasterImage copied into one byte array: rows of 32bpp ARGB pixels, each
    ''' stored blue, green, red, alpha. Save copies them back and lets the image raise Changed.
    ''' </summary>
    Friend NotInheritable Class PixelData

#Region " Fields "

        Public ReadOnly Width As Integer
        Public ReadOnly Height As Integer
        Public ReadOnly Stride As Integer
        Public ReadOnly Bytes() As Byte
        Private ReadOnly m_Image As RasterImage

#End Region

        Public Sub New(ByVal image As RasterImage)
            m_Image = image
            Width = image.Bitmap.Width
            Height = image.Bitmap.Height
            Dim data As BitmapData = image.Bitmap.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
            Try
                Stride = data.Stride
                Bytes = New Byte(Stride * Height - 1) {}
                Marshal.Copy(data.Scan0, Bytes, 0, Bytes.Length)
            Finally
                image.Bitmap.UnlockBits(data)
            End Try
        End Sub

#Region " Methods "

        Public Sub Save()
            Save(m_Image.Bitmap, Bytes)
        End Sub

        ''' <summary>
        ''' Gives the image new pixels of another size, in rows of width * 4 bytes.
        ''' </summary>
        Public Sub Save(ByVal width As Integer, ByVal height As Integer, ByVal pixels() As Byte)
            Save(New Bitmap(width, height, PixelFormat.Format32bppArgb), pixels)
        End Sub

        Private Sub Save(ByVal bmp As Bitmap, ByVal pixels() As Byte)
            Dim data As BitmapData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
            Try
                Marshal.Copy(pixels, 0, data.Scan0, pixels.Length)
            Finally
                bmp.UnlockBits(data)
            End Try
            m_Image.Bitmap = bmp
        End Sub

        ''' <summary>
        ''' Replaces each colour channel through its own 256-entry table. Alpha is kept.
        ''' </summary>
        Public Sub Map(ByVal red() As Byte, ByVal green() As Byte, ByVal blue() As Byte)
            For y As Integer = 0 To Height - 1
                Dim i As Integer = y * Stride
                For x As Integer = 0 To Width - 1
                    Bytes(i) = blue(Bytes(i))
                    Bytes(i + 1) = green(Bytes(i + 1))
                    Bytes(i + 2) = red(Bytes(i + 2))
                    i += 4
                Next
            Next
        End Sub

        ''' <summary>
        ''' Averages each colour channel over a window of pixels along every row (horizontal) or
        ''' every column, from <paramref name="before"/> pixels back to <paramref name="after"/>
        ''' pixels ahead. Edge pixels repeat beyond the border. A running sum keeps the cost the
        ''' same for any window.
        ''' </summary>
        Public Sub Blur(ByVal horizontal As Boolean, ByVal before As Integer, ByVal after As Integer)
            Dim source() As Byte = CType(Bytes.Clone(), Byte())
            Dim length As Integer = If(horizontal, Width, Height)
            Dim lines As Integer = If(horizontal, Height, Width)
            Dim stepSize As Integer = If(horizontal, 4, Stride)
            Dim lineSize As Integer = If(horizontal, Stride, 4)
            Dim count As Integer = before + after + 1
            For line As Integer = 0 To lines - 1
                For c As Integer = 0 To 2
                    Dim start As Integer = line * lineSize + c
                    Dim sum As Integer = 0
                    For k As Integer = -before To after
                        sum += source(start + Math.Min(Math.Max(k, 0), length - 1) * stepSize)
                    Next
                    For i As Integer = 0 To length - 1
                        Bytes(start + i * stepSize) = CByte((sum + count \ 2) \ count)
                        sum += CInt(source(start + Math.Min(i + after + 1, length - 1) * stepSize)) - source(start + Math.Max(i - before, 0) * stepSize)
                    Next
                Next
            Next
        End Sub

        Public Shared Function Clamp(ByVal value As Double) As Byte
            Return CByte(Math.Max(0, Math.Min(255, Math.Round(value))))
        End Function

        ''' <summary>
        ''' Perceived brightness 0..255 of the pixel at byte offset i.
        ''' </summary>
        Public Function Luminance(ByVal i As Integer) As Integer
            Return (Bytes(i + 2) * 299 + Bytes(i + 1) * 587 + Bytes(i) * 114 + 500) \ 1000
        End Function

#End Region

    End Class

End Namespace
