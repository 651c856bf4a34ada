Imports System.Drawing
Imports Leadtools
Imports SoltaVia.ImageProcessingLibrary
Imports SoltaVia.ImageProcessingLibrary.CommandHelper
Imports Xunit

Public Class CommandHelperTests

    Private ReadOnly m_cmdh As New CommandHelper()

    ''' <summary>An image of the given colours, one per pixel, row after row.</summary>
    Private Shared Function NewImage(ByVal width As Integer, ByVal ParamArray colors() As Color) As RasterImage
        Using bmp As New Bitmap(width, colors.Length \ width)
            For i As Integer = 0 To colors.Length - 1
                bmp.SetPixel(i Mod width, i \ width, colors(i))
            Next
            Return New RasterImage(bmp)
        End Using
    End Function

    ''' <summary>A 15 by 15 image of one colour with another at its centre.</summary>
    Private Shared Function Speck(ByVal spot As Color, ByVal ground As Color) As RasterImage
        Return NewImage(15, Enumerable.Range(0, 225).Select(Function(i) If(i = 112, spot, ground)).ToArray())
    End Function

    Private Shared Function Gray(ByVal value As Integer) As Color
        Return Color.FromArgb(value, value, value)
    End Function

    Private Shared Function Pixel(ByVal image As RasterImage, ByVal x As Integer, ByVal y As Integer) As Integer()
        Dim c As Color = image.Bitmap.GetPixel(x, y)
        Return New Integer() {c.R, c.G, c.B}
    End Function

    <Fact>
    Public Sub ToneAdjustmentsMoveValuesAsNamed()
        ' Contrast spreads values away from mid gray, brightness adds, intensity scales from black.
        Dim image As RasterImage = NewImage(2, Gray(100), Gray(156))
        m_cmdh.CommandContrastBrightnessIntensity(image, New ContrastBrightnessIntensityOptions With {.Contrast = 500})
        Assert.Equal({86, 170}, {Pixel(image, 0, 0)(0), Pixel(image, 1, 0)(0)})
        image = NewImage(2, Gray(0), Gray(100))
        m_cmdh.CommandContrastBrightnessIntensity(image, New ContrastBrightnessIntensityOptions With {.Brightness = 200})
        Assert.Equal({51, 151}, {Pixel(image, 0, 0)(0), Pixel(image, 1, 0)(0)})
        image = NewImage(2, Gray(0), Gray(100))
        m_cmdh.CommandContrastBrightnessIntensity(image, New ContrastBrightnessIntensityOptions With {.Intensity = 200})
        Assert.Equal({0, 120}, {Pixel(image, 0, 0)(0), Pixel(image, 1, 0)(0)})

        ' Hue turns colours around the gray axis.
        image = NewImage(2, Color.Red, Gray(90))
        m_cmdh.CommandHue(image, New HueOptions With {.Angle = 120})
        Assert.Equal({0, 255, 0}, Pixel(image, 0, 0))
        Assert.Equal({90, 90, 90}, Pixel(image, 1, 0))

        ' Colour balance moves only its own channel.
        image = NewImage(1, Gray(128))
        m_cmdh.CommandColorIntensityBalance(image, New ColorIntensityBalanceOptions With {.ShadowRed = 100, .MidToneRed = 100, .HighLightRed = 100})
        Assert.Equal({192, 128, 128}, Pixel(image, 0, 0))

        ' Auto colour scale stretches each channel to the full range.
        image = NewImage(2, Color.FromArgb(50, 60, 70), Color.FromArgb(150, 160, 170))
        m_cmdh.CommandAutoColorScale(image, New AutolevelOptions)
        Assert.Equal({0, 0, 0}, Pixel(image, 0, 0))
        Assert.Equal({255, 255, 255}, Pixel(image, 1, 0))

        ' The shadow effect blackens values under the threshold and keeps white.
        image = NewImage(3, Gray(40), Gray(128), Gray(255))
        m_cmdh.CommandShadowEffect(image, New ShadowEffectOptions With {.Threshold = 20})
        Assert.Equal({0, 96, 255}, {Pixel(image, 0, 0)(0), Pixel(image, 1, 0)(0), Pixel(image, 2, 0)(0)})
    End Sub

    <Fact>
    Public Sub ColourFiltersRecolourEachPixel()
        Dim colors() As Color = {Color.FromArgb(200, 100, 40), Color.FromArgb(30, 60, 90)}
        Dim image As RasterImage = NewImage(2, colors)
        m_cmdh.CommandGrayScale(image)
        Assert.Equal({123, 123, 123}, Pixel(image, 0, 0))
        image = NewImage(2, colors)
        m_cmdh.CommandDesaturate(image)
        Assert.Equal({120, 120, 120}, Pixel(image, 0, 0))

        ' The editor's sepia: gray first, then the duotone ink &H5DC0 (a warm brown).
        image = NewImage(3, Gray(0), Gray(128), Gray(255))
        m_cmdh.CommandDuotone(image, New DuotoneOptions With {.Color = 24000})
        Assert.Equal({0, 0, 0}, Pixel(image, 0, 0))
        Assert.Equal({160, 110, 64}, Pixel(image, 1, 0))
        Assert.Equal({255, 255, 255}, Pixel(image, 2, 0))

        image = NewImage(2, colors)
        m_cmdh.CommandPosterize(image)
        Assert.Equal({170, 85, 0}, Pixel(image, 0, 0))
        Assert.Equal({0, 85, 85}, Pixel(image, 1, 0))

        image = NewImage(2, Gray(0), Gray(255))
        Call New ImageProcessing().Watermark(image, 150)
        Assert.Equal({150, 150, 150}, Pixel(image, 0, 0))
        Assert.Equal({255, 255, 255}, Pixel(image, 1, 0))
    End Sub

    <Fact>
    Public Sub BlursSpreadAWhiteLineAsNamed()
        ' A white column on black: the gaussian spreads it both ways, the motion blur to the right only.
        Dim line As Func(Of RasterImage) = Function() NewImage(41, Enumerable.Range(0, 41 * 5).Select(Function(i) If(i Mod 41 = 20, Color.White, Color.Black)).ToArray())
        Dim image As RasterImage = line()
        m_cmdh.CommandGaussian(image, New GaussianOptions With {.Ratio = 20})
        Assert.InRange(Pixel(image, 20, 2)(0), 1, 254)
        Assert.Equal(Pixel(image, 19, 2), Pixel(image, 21, 2))
        Assert.InRange(Pixel(image, 19, 2)(0), 1, Pixel(image, 20, 2)(0) - 1)
        image = line()
        m_cmdh.CommandGaussian(image, New GaussianOptions With {.Ratio = 0})
        Assert.Equal({255, 255, 255}, Pixel(image, 20, 2))
        image = line()
        m_cmdh.CommandMotionBlur(image)
        Assert.Equal({0, 0, 0}, Pixel(image, 19, 2))
        Assert.Equal({51, 51, 51}, Pixel(image, 24, 2))
        Assert.Equal({0, 0, 0}, Pixel(image, 25, 2))
    End Sub

    <Fact>
    Public Sub StylisingFiltersKeepFlatAreasAndChangeDetail()
        ' A white speck on black: oilify paints it over, emboss lights one side and shades the
        ' other and turns flat areas mid gray, and taking out the background turns them white.
        Dim image As RasterImage = Speck(Color.White, Color.Black)
        m_cmdh.CommandOlify(image)
        Assert.Equal({0, 0, 0}, Pixel(image, 7, 7))

        ' Each pixel of the scattered image comes from at most two pixels away (red and green
        ' give its origin), and some have moved.
        image = NewImage(15, Enumerable.Range(0, 225).Select(Function(i) Color.FromArgb((i Mod 15) * 17, (i \ 15) * 17, 0)).ToArray())
        m_cmdh.CommandImpressionist(image)
        Dim moved As Integer = 0
        For y As Integer = 0 To 14
            For x As Integer = 0 To 14
                Dim dx As Integer = Pixel(image, x, y)(0) \ 17 - x, dy As Integer = Pixel(image, x, y)(1) \ 17 - y
                Assert.InRange(Math.Max(Math.Abs(dx), Math.Abs(dy)), 0, 2)
                If dx <> 0 OrElse dy <> 0 Then moved += 1
            Next
        Next
        Assert.InRange(moved, 100, 225)

        image = Speck(Color.White, Color.Black)
        m_cmdh.CommandEmboss(image)
        Assert.Equal({128, 128, 128}, Pixel(image, 1, 1))
        Assert.Equal({255, 255, 255}, Pixel(image, 8, 8))
        Assert.Equal({0, 0, 0}, Pixel(image, 6, 6))

        image = Speck(Gray(40), Gray(90))
        m_cmdh.CommandSubstractBackground(image)
        Assert.Equal({255, 255, 255}, Pixel(image, 0, 0))
        Assert.InRange(Pixel(image, 7, 7)(0), 180, 220)
    End Sub

    <Fact>
    Public Sub RedEyeRemovalChangesOnlyRedPixelsInsideTheRectangles()
        Dim image As RasterImage = NewImage(3, Color.FromArgb(200, 40, 60), Color.FromArgb(200, 40, 60), Color.FromArgb(220, 170, 150))
        Dim options As New RemoveRedEyeOptions With {.NewColor = RasterColor.FromGdiPlusColor(Color.Black), .Threshold = 150, .Lightness = 100}
        Dim result As RasterImage = New ImageProcessing().RedEyeRemove(image, {New Rectangle(1, 0, 5, 5)}, options)
        Assert.Same(image, result)
        Assert.Equal({200, 40, 60}, Pixel(image, 0, 0))
        Assert.Equal({50, 50, 50}, Pixel(image, 1, 0))
        Assert.Equal({220, 170, 150}, Pixel(image, 2, 0))
    End Sub

End Class
