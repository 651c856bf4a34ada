Option Strict On
Imports Leadtools

Namespace Global.SoltaVia.ImageProcessingLibrary

    ''' <summary>
    ''' The editor's image commands. Each one changes the pixels of the image it is given in place
    ''' and leaves it to raise Changed, so a viewer showing that image repaints.
    ''' </summary>
    Public Class CommandHelper

#Region " Options "

        Public Class HueOptions
            ''' <summary>Degrees, -180..180. Positive turns red towards green.</summary>
            Public Angle As Integer
        End Class

        Public Class AutolevelOptions
        End Class

        ''' <summary>Each value runs -1000..1000 and 0 leaves the image alone.</summary>
        Public Class ContrastBrightnessIntensityOptions
            Public Contrast As Integer
            Public Brightness As Integer
            Public Intensity As Integer
        End Class

        ''' <summary>Each value runs -100..100: the shift of that channel in that tonal range.</summary>
        Public Class ColorIntensityBalanceOptions
            Public ShadowRed As Integer
            Public ShadowGreen As Integer
            Public ShadowBlue As Integer
            Public MidToneRed As Integer
            Public MidToneGreen As Integer
            Public MidToneBlue As Integer
            Public HighLightRed As Integer
            Public HighLightGreen As Integer
            Public HighLightBlue As Integer
        End Class

        Public Class GaussianOptions
            ''' <summary>The blur's standard deviation in tenths of a pixel.</summary>
            Public Ratio As Integer
        End Class

        Public Class DuotoneOptions
            ''' <summary>The ink colour as &amp;H00BBGGRR.</summary>
            Public Color As Integer
        End Class

        Public Class ShadowEffectOptions
            ''' <summary>Percent of full brightness, 0..100, below which a channel turns black.</summary>
            Public Threshold As Integer
        End Class

        Public Class RotationOptions
            ''' <summary>Hundredths of a degree, clockwise, in quarter turns (±9000).</summary>
            Public Angle As Integer
        End Class

        Public Class FlipOptions
            ''' <summary>True mirrors left to right, False top to bottom.</summary>
            Public Horizontal As Boolean
        End Class

#End Region

#Region " Tone "

        ''' <summary>
        ''' Turns every colour around the gray axis, so grays stay gray and 120 degrees makes red
        ''' green.
        ''' </summary>
        Public Sub CommandHue(ByVal image As RasterImage, ByVal options As HueOptions)
            Dim angle As Double = options.Angle * Math.PI / 180
            Dim k As Double = (1 - Math.Cos(angle)) / 3
            Dim s As Double = Math.Sin(angle) / Math.Sqrt(3)
            Dim a As Double = Math.Cos(angle) + k
            Dim b As Double = k - s
            Dim c As Double = k + s
            Dim pixels As New PixelData(image)
            Dim p() As Byte = pixels.Bytes
            For y As Integer = 0 To pixels.Height - 1
                Dim i As Integer = y * pixels.Stride
                For x As Integer = 0 To pixels.Width - 1
                    Dim red As Integer = p(i + 2), green As Integer = p(i + 1), blue As Integer = p(i)
                    p(i + 2) = PixelData.Clamp(a * red + b * green + c * blue)
                    p(i + 1) = PixelData.Clamp(c * red + a * green + b * blue)
                    p(i) = PixelData.Clamp(b * red + c * green + a * blue)
                    i += 4
                Next
            Next
            pixels.Save()
        End Sub

        ''' <summary>
        ''' Stretches each channel so that its darkest and brightest values (the outer half percent
        ''' of pixels aside) become 0 and 255.
        ''' </summary>
        Public Sub CommandAutoColorScale(ByVal image As RasterImage, ByVal options As AutolevelOptions)
            Dim pixels As New PixelData(image)
            Dim tables(2)() As Byte
            For c As Integer = 0 To 2
                Dim histogram(255) As Integer
                For y As Integer = 0 To pixels.Height - 1
                    Dim i As Integer = y * pixels.Stride + c
                    For x As Integer = 0 To pixels.Width - 1
                        histogram(pixels.Bytes(i)) += 1
                        i += 4
                    Next
                Next
                Dim clip As Integer = pixels.Width * pixels.Height \ 200
                Dim low As Integer = 0, high As Integer = 255, sum As Integer = histogram(0)
                While low < 255 AndAlso sum <= clip
                    low += 1
                    sum += histogram(low)
                End While
                sum = histogram(255)
                While high > 0 AndAlso sum <= clip
                    high -= 1
                    sum += histogram(high)
                End While
                tables(c) = New Byte(255) {}
                For v As Integer = 0 To 255
                    tables(c)(v) = If(high > low, PixelData.Clamp((v - low) * 255.0 / (high - low)), CByte(v))
                Next
            Next
            pixels.Map(tables(2), tables(1), tables(0))
            pixels.Save()
        End Sub

        ''' <summary>
        ''' Intensity scales every value by (1000 + Intensity) / 1000, contrast then spreads the
        ''' values away from mid gray by (1000 + Contrast) / 1000, and brightness adds
        ''' Brightness / 1000 of the full range.
        ''' </summary>
        Public Sub CommandContrastBrightnessIntensity(ByVal image As RasterImage, ByVal options As ContrastBrightnessIntensityOptions)
            Dim table(255) As Byte
            For v As Integer = 0 To 255
                Dim value As Double = v * (1000 + options.Intensity) / 1000.0
                value = (value - 128) * (1000 + options.Contrast) / 1000.0 + 128
                table(v) = PixelData.Clamp(value + options.Brightness * 255 / 1000.0)
            Next
            Dim pixels As New PixelData(image)
            pixels.Map(table, table, table)
            pixels.Save()
        End Sub

        ''' <summary>
        ''' Shifts each channel by up to a quarter of the full range, weighting the shadow, mid-tone
        ''' and highlight values by how dark, middle or bright the channel's value is.
        ''' </summary>
        Public Sub CommandColorIntensityBalance(ByVal image As RasterImage, ByVal options As ColorIntensityBalanceOptions)
            With options
                Dim pixels As New PixelData(image)
                pixels.Map(BalanceTable(.ShadowRed, .MidToneRed, .HighLightRed), _
                           BalanceTable(.ShadowGreen, .MidToneGreen, .HighLightGreen), _
                           BalanceTable(.ShadowBlue, .MidToneBlue, .HighLightBlue))
                pixels.Save()
            End With
        End Sub

        Private Shared Function BalanceTable(ByVal shadow As Integer, ByVal midTone As Integer, ByVal highLight As Integer) As Byte()
            Dim table(255) As Byte
            For v As Integer = 0 To 255
                Dim t As Double = v / 255
                Dim shift As Double = (1 - t) * (1 - t) * shadow + 2 * t * (1 - t) * midTone + t * t * highLight
                table(v) = PixelData.Clamp(v + shift * 64 / 100)
            Next
            Return table
        End Function

        ''' <summary>
        ''' Values below Threshold percent of full brightness turn black and the rest are spread
        ''' over the whole range, deepening the shadows.
        ''' </summary>
        Public Sub CommandShadowEffect(ByVal image As RasterImage, ByVal options As ShadowEffectOptions)
            Dim threshold As Integer = Math.Min(254, options.Threshold * 255 \ 100)
            Dim table(255) As Byte
            For v As Integer = 0 To 255
                table(v) = PixelData.Clamp((v - threshold) * 255.0 / (255 - threshold))
            Next
            Dim pixels As New PixelData(image)
            pixels.Map(table, table, table)
            pixels.Save()
        End Sub

#End Region

#Region " Colour filters "

        ''' <summary>
        ''' Sets each pixel to its perceived brightness.
        ''' </summary>
        Public Sub CommandGrayScale(ByVal image As RasterImage)
            Dim pixels As New PixelData(image)
            Dim p() As Byte = pixels.Bytes
            For y As Integer = 0 To pixels.Height - 1
                Dim i As Integer = y * pixels.Stride
                For x As Integer = 0 To pixels.Width - 1
                    Dim gray As Byte = CByte(pixels.Luminance(i))
                    p(i) = gray
                    p(i + 1) = gray
                    p(i + 2) = gray
                    i += 4
                Next
            Next
            pixels.Save()
        End Sub

        ''' <summary>
        ''' Removes the saturation: each pixel takes the lightness halfway between its strongest and
        ''' weakest channel.
        ''' </summary>
        Public Sub CommandDesaturate(ByVal image As RasterImage)
            Dim pixels As New PixelData(image)
            Dim p() As Byte = pixels.Bytes
            For y As Integer = 0 To pixels.Height - 1
                Dim i As Integer = y * pixels.Stride
                For x As Integer = 0 To pixels.Width - 1
                    Dim max As Integer = Math.Max(p(i), Math.Max(p(i + 1), p(i + 2)))
                    Dim min As Integer = Math.Min(p(i), Math.Min(p(i + 1), p(i + 2)))
                    Dim gray As Byte = CByte((max + min + 1) \ 2)
                    p(i) = gray
                    p(i + 1) = gray
                    p(i + 2) = gray
                    i += 4
                Next
            Next
            pixels.Save()
        End Sub

        ''' <summary>
        ''' Prints the image's brightness in black and the ink colour: black stays black, white
        ''' stays white, mid gray takes the ink, and the result is mixed half and half with the gray.
        ''' </summary>
        Public Sub CommandDuotone(ByVal image As RasterImage, ByVal options As DuotoneOptions)
            Dim ink() As Integer = {(options.Color >> 16) And &HFF, (options.Color >> 8) And &HFF, options.Color And &HFF}
            Dim tables(2)() As Byte
            For c As Integer = 0 To 2
                tables(c) = New Byte(255) {}
                For v As Integer = 0 To 255
                    Dim toned As Double = If(v < 128, ink(c) * v / 128.0, ink(c) + (255 - ink(c)) * (v - 128) / 127.0)
                    tables(c)(v) = PixelData.Clamp((toned + v) / 2)
                Next
            Next
            Dim pixels As New PixelData(image)
            Dim p() As Byte = pixels.Bytes
            For y As Integer = 0 To pixels.Height - 1
                Dim i As Integer = y * pixels.Stride
                For x As Integer = 0 To pixels.Width - 1
                    Dim gray As Integer = pixels.Luminance(i)
                    For c As Integer = 0 To 2
                        p(i + c) = tables(c)(gray)
                    Next
                    i += 4
                Next
            Next
            pixels.Save()
        End Sub

        ''' <summary>
        ''' Leaves four levels in each channel.
        ''' </summary>
        Public Sub CommandPosterize(ByVal image As RasterImage)
            Dim table(255) As Byte
            For v As Integer = 0 To 255
                table(v) = CByte(Math.Round(v * 3 / 255.0) * 85)
            Next
            Dim pixels As New PixelData(image)
            pixels.Map(table, table, table)
            pixels.Save()
        End Sub

#End Region

#Region " Filters "

        ''' <summary>
        ''' A gaussian blur made of three box blurs each way, whose combined spread matches the
        ''' standard deviation of Ratio tenths of a pixel.
        ''' </summary>
        Public Sub CommandGaussian(ByVal image As RasterImage, ByVal options As GaussianOptions)
            Dim sigma As Double = options.Ratio / 10.0
            Dim radius As Integer = CInt(Math.Round((Math.Sqrt(4 * sigma * sigma + 1) - 1) / 2))
            If radius = 0 Then Return
            Dim pixels As New PixelData(image)
            For pass As Integer = 1 To 3
                pixels.Blur(True, radius, radius)
                pixels.Blur(False, radius, radius)
            Next
            pixels.Save()
        End Sub

        ''' <summary>
        ''' Scatters the pixels: each one takes the colour of a pixel picked at random a few pixels
        ''' away, so the picture looks dabbed with a brush. The same image always gives the same
        ''' result.
        ''' </summary>
        Public Sub CommandImpressionist(ByVal image As RasterImage)
            Dim pixels As New PixelData(image)
            Dim source() As Byte = CType(pixels.Bytes.Clone(), Byte())
            Dim radius As Integer = Math.Max(2, Math.Min(pixels.Width, pixels.Height) \ 150)
            Dim random As New Random(0)
            For y As Integer = 0 To pixels.Height - 1
                Dim i As Integer = y * pixels.Stride
                For x As Integer = 0 To pixels.Width - 1
                    Dim sx As Integer = Math.Min(Math.Max(x + random.Next(-radius, radius + 1), 0), pixels.Width - 1)
                    Dim sy As Integer = Math.Min(Math.Max(y + random.Next(-radius, radius + 1), 0), pixels.Height - 1)
                    Array.Copy(source, sy * pixels.Stride + sx * 4, pixels.Bytes, i, 3)
                    i += 4
                Next
            Next
            pixels.Save()
        End Sub

        ''' <summary>
        ''' A gray relief lit from the top left: flat areas turn mid gray and edges light or dark.
        ''' </summary>
        Public Sub CommandEmboss(ByVal image As RasterImage)
            Dim pixels As New PixelData(image)
            Dim w As Integer = pixels.Width, h As Integer = pixels.Height
            Dim gray(w * h - 1) As Integer
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    gray(y * w + x) = pixels.Luminance(y * pixels.Stride + x * 4)
                Next
            Next
            For y As Integer = 0 To h - 1
                Dim i As Integer = y * pixels.Stride
                For x As Integer = 0 To w - 1
                    Dim back As Integer = gray(Math.Max(y - 1, 0) * w + Math.Max(x - 1, 0))
                    Dim ahead As Integer = gray(Math.Min(y + 1, h - 1) * w + Math.Min(x + 1, w - 1))
                    Dim value As Byte = PixelData.Clamp(128 + back - ahead)
                    pixels.Bytes(i) = value
                    pixels.Bytes(i + 1) = value
                    pixels.Bytes(i + 2) = value
                    i += 4
                Next
            Next
            pixels.Save()
        End Sub

        ''' <summary>
        ''' Oil painting: each pixel takes the mean colour of the most common brightness level in the
        ''' square around it, so small details melt into flat strokes. The window's histogram slides
        ''' along each row a column at a time.
        ''' </summary>
        Public Sub CommandOlify(ByVal image As RasterImage)
            Const LEVELS As Integer = 20
            Dim pixels As New PixelData(image)
            Dim source() As Byte = CType(pixels.Bytes.Clone(), Byte())
            Dim w As Integer = pixels.Width, h As Integer = pixels.Height, stride As Integer = pixels.Stride
            Dim radius As Integer = Math.Max(2, Math.Min(w, h) \ 300)
            Dim level(w * h - 1) As Byte
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    level(y * w + x) = CByte(pixels.Luminance(y * stride + x * 4) * (LEVELS - 1) \ 255)
                Next
            Next
            For y As Integer = 0 To h - 1
                Dim count(LEVELS - 1) As Integer
                Dim sums(LEVELS * 3 - 1) As Integer
                For x As Integer = -radius To radius
                    AddColumn(pixels, source, level, count, sums, x, y, radius, 1)
                Next
                For x As Integer = 0 To w - 1
                    Dim best As Integer = 0
                    For bin As Integer = 1 To LEVELS - 1
                        If count(bin) > count(best) Then best = bin
                    Next
                    For c As Integer = 0 To 2
                        pixels.Bytes(y * stride + x * 4 + c) = CByte(sums(best * 3 + c) \ count(best))
                    Next
                    AddColumn(pixels, source, level, count, sums, x - radius, y, radius, -1)
                    AddColumn(pixels, source, level, count, sums, x + radius + 1, y, radius, 1)
                Next
            Next
            pixels.Save()
        End Sub

        ''' <summary>
        ''' Adds (sign 1) or removes (sign -1) the pixels of column x, rows y - radius to y + radius,
        ''' in the oil painting window's histogram. Positions outside the image repeat its edge.
        ''' </summary>
        Private Shared Sub AddColumn(ByVal pixels As PixelData, ByVal source() As Byte, ByVal level() As Byte, ByVal count() As Integer, ByVal sums() As Integer, ByVal x As Integer, ByVal y As Integer, ByVal radius As Integer, ByVal sign As Integer)
            x = Math.Min(Math.Max(x, 0), pixels.Width - 1)
            For row As Integer = y - radius To y + radius
                Dim cy As Integer = Math.Min(Math.Max(row, 0), pixels.Height - 1)
                Dim bin As Integer = level(cy * pixels.Width + x)
                Dim i As Integer = cy * pixels.Stride + x * 4
                count(bin) += sign
                For c As Integer = 0 To 2
                    sums(bin * 3 + c) += sign * source(i + c)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Takes out uneven lighting: the background, taken as a wide blur of the image, is
        ''' raised to white and every detail keeps its difference from it.
        ''' </summary>
        Public Sub CommandSubstractBackground(ByVal image As RasterImage)
            Dim pixels As New PixelData(image)
            Dim original() As Byte = CType(pixels.Bytes.Clone(), Byte())
            Dim radius As Integer = Math.Max(4, Math.Min(pixels.Width, pixels.Height) \ 16)
            For pass As Integer = 1 To 2
                pixels.Blur(True, radius, radius)
                pixels.Blur(False, radius, radius)
            Next
            Dim p() As Byte = pixels.Bytes
            For y As Integer = 0 To pixels.Height - 1
                Dim i As Integer = y * pixels.Stride
                For x As Integer = 0 To pixels.Width - 1
                    For c As Integer = 0 To 2
                        p(i + c) = PixelData.Clamp(255 + CInt(original(i + c)) - p(i + c))
                    Next
                    i += 4
                Next
            Next
            pixels.Save()
        End Sub

        ''' <summary>
        ''' Smears the image to the right, as if it moved sideways while the shutter was open.
        ''' </summary>
        Public Sub CommandMotionBlur(ByVal image As RasterImage)
            Dim pixels As New PixelData(image)
            pixels.Blur(True, Math.Max(4, pixels.Width \ 60), 0)
            pixels.Save()
        End Sub

#End Region

#Region " Geometry "

        Public Sub CommandRotate(ByVal image As RasterImage, ByVal options As RotationOptions)
            Dim turns As Integer = ((options.Angle \ 9000) Mod 4 + 4) Mod 4
            If turns = 0 Then Return
            Dim pixels As New PixelData(image)
            Dim w As Integer = pixels.Width, h As Integer = pixels.Height
            Dim newWidth As Integer = If(turns = 2, w, h)
            Dim turned(w * h * 4 - 1) As Byte
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    ' Where source pixel (x, y) lands after one, two or three clockwise quarter turns.
                    Dim target As Point
                    Select Case turns
                        Case 1
                            target = New Point(h - 1 - y, x)
                        Case 2
                            target = New Point(w - 1 - x, h - 1 - y)
                        Case Else
                            target = New Point(y, w - 1 - x)
                    End Select
                    Array.Copy(pixels.Bytes, y * pixels.Stride + x * 4, turned, (target.Y * newWidth + target.X) * 4, 4)
                Next
            Next
            pixels.Save(newWidth, w * h \ newWidth, turned)
        End Sub

        Public Sub CommandFlip(ByVal image As RasterImage, ByVal options As FlipOptions)
            Dim pixels As New PixelData(image)
            Dim source() As Byte = CType(pixels.Bytes.Clone(), Byte())
            Dim w As Integer = pixels.Width, h As Integer = pixels.Height
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    Dim fromX As Integer = If(options.Horizontal, w - 1 - x, x)
                    Dim fromY As Integer = If(options.Horizontal, y, h - 1 - y)
                    Array.Copy(source, fromY * pixels.Stride + fromX * 4, pixels.Bytes, y * pixels.Stride + x * 4, 4)
                Next
            Next
            pixels.Save()
        End Sub

#End Region

    End Class

End Namespace
