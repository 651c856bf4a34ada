Option Strict On
Imports Leadtools

Namespace Global.SoltaVia.ImageProcessingLibrary

    Public Class RemoveRedEyeOptions
        ''' <summary>The colour a red pixel is turned towards; black keeps only its shading.</summary>
        Public NewColor As RasterColor
        ''' <summary>A pixel counts as red when its red exceeds this percentage of its stronger
        ''' other channel.</summary>
        Public Threshold As Integer
        ''' <summary>Percent of the pixel's own shading kept in the new colour.</summary>
        Public Lightness As Integer
    End Class

    ''' <summary>
    ''' Image operations beside CommandHelper's. Both change the image they are given in place.
    ''' </summary>
    Public Class ImageProcessing

        ''' <summary>
        ''' Washes the image out towards white, as for a faint picture behind text: each channel
        ''' moves level / 255 of the way to white.
        ''' </summary>
        Public Sub Watermark(ByVal image As RasterImage, ByVal level As Integer)
            Dim table(255) As Byte
            For v As Integer = 0 To 255
                table(v) = PixelData.Clamp(v + (255 - v) * level / 255.0)
            Next
            Dim pixels As New PixelData(image)
            pixels.Map(table, table, table)
            pixels.Save()
        End Sub

        ''' <summary>
        ''' Inside each rectangle (image pixels), every red pixel takes the new colour, lit by the
        ''' pixel's green and blue, which still carry its shading and highlights. Other pixels and
        ''' everything outside the rectangles stay. Returns the same image.
        ''' </summary>
        Public Function RedEyeRemove(ByVal image As RasterImage, ByVal rectangles() As Rectangle, ByVal options As RemoveRedEyeOptions) As RasterImage
            Dim pixels As New PixelData(image)
            Dim p() As Byte = pixels.Bytes
            Dim color() As Integer = {options.NewColor.B, options.NewColor.G, options.NewColor.R}
            For Each area As Rectangle In rectangles
                area.Intersect(New Rectangle(0, 0, pixels.Width, pixels.Height))
                For y As Integer = area.Top To area.Bottom - 1
                    For x As Integer = area.Left To area.Right - 1
                        Dim i As Integer = y * pixels.Stride + x * 4
                        If p(i + 2) * 100 > options.Threshold * Math.Max(p(i), p(i + 1)) Then
                            Dim shade As Double = (CInt(p(i)) + p(i + 1)) / 2 * options.Lightness / 100 / 255
                            For c As Integer = 0 To 2
                                p(i + c) = PixelData.Clamp(color(c) + (255 - color(c)) * shade)
                            Next
                        End If
                    Next
                Next
            Next
            pixels.Save()
            Return image
        End Function

    End Class

End Namespace
