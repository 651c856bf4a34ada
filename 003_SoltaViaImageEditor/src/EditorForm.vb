' Implements an image editing dialog that re-renders a picture from an untouched source image
' every time a setting changes. Each slider, checkbox or button writes into an ImageAttributes
' object. Run then clones SourceImage, applies every enabled filter in a fixed order and shows the
' clone in the rivMain viewer, and RefreshControls pushes the attribute values back onto the
' controls. Rotation and flipping are sent to SourceImage as well as to the displayed image, while
' framing is kept as clip regions on the viewer and copied into the frame attributes. The caller
' must set SourceImage and ImageAttributes before the form loads. On closing, the attributes are
' compared with a clone taken when they were assigned, to decide whether to ask about unsaved
' changes.
Option Strict On
Option Explicit On 
Option Infer Off
Imports SoltaVia.Project.v2
Imports SoltaVia.ImageProcessingLibrary
Imports SoltaVia.ImageProcessingLibrary.CommandHelper
Imports SoltaVia.Company
Imports Leadtools
Imports Leadtools.WinForms
Imports Telerik.WinControls

Partial Public Class EditorForm


#Region " Constants "

    ''' <summary>
    ''' Each OFFSET/FACTOR pair converts between a 0..100 trackbar position and an attribute value
    ''' through ScaleControlValue as value = (position - OFFSET) * FACTOR. For contrast, position 70
    ''' gives (70 - 50) * 10 = 200, so the full range is -500..500.
    ''' </summary>
    Private Const CONTRAST_OFFSET As Integer = 50
    Private Const CONTRAST_FACTOR As Integer = 10

    ''' <summary>
    ''' Brightness spans (0 - 50) * 5 = -250 to (100 - 50) * 5 = 250, and position 50 maps to 0.
    ''' </summary>
    Private Const BRIGHTNESS_OFFSET As Integer = 50
    Private Const BRIGHTNESS_FACTOR As Integer = 5

    ''' <summary>
    ''' Intensity uses the same -250..250 range as brightness, with position 50 mapping to 0.
    ''' </summary>
    Private Const INTENSITY_OFFSET As Integer = 50
    Private Const INTENSITY_FACTOR As Integer = 5

    ''' <summary>
    ''' Offset 0 and factor 1 make the hue conversion an identity, so the trackbar position from
    ''' -180 to 180 is the angle itself.
    ''' </summary>
    Private Const HUE_OFFSET As Integer = 0
    Private Const HUE_FACTOR As Integer = 1

    ''' <summary>
    ''' With no offset, the Gaussian ratio runs from 0 to 200 in steps of 2. Position 0 gives ratio
    ''' 0, which GaussianImage treats as switched off.
    ''' </summary>
    Private Const GAUSSIAN_OFFSET As Integer = 0
    Private Const GAUSSIAN_FACTOR As Integer = 2

    ''' <summary>
    ''' The shadow threshold equals the trackbar position, 0..100, and 0 switches the effect off in
    ''' ShadowEffectImage.
    ''' </summary>
    Private Const SHADOWEFFECT_OFFSET As Integer = 0
    Private Const SHADOWEFFECT_FACTOR As Integer = 1

    ''' <summary>
    ''' Each colour channel spans (0 - 50) * 2 = -100 to (100 - 50) * 2 = 100, centred on position
    ''' 50.
    ''' </summary>
    Private Const COLOR_BALANCE_OFFSET As Integer = 50
    Private Const COLOR_BALANCE_FACTOR As Integer = 2

#End Region

#Region "Member Variables "

    ''' <summary>
    ''' Stays true until btnOk_Click clears it. While it is true, closing compares the attributes
    ''' with the backup and may prompt to save.
    ''' </summary>
    Private m_QueryClosing As Boolean = True
    ''' <summary>
    ''' All filter, rotation and flip commands issued by this form go through this helper.
    ''' </summary>
    Private WithEvents m_cmdh As New ImageProcessingLibrary.CommandHelper()
    ''' <summary>
    ''' Used for the two operations not sent through m_cmdh: the watermark and red-eye removal.
    ''' </summary>
    Private m_ip As New ImageProcessing()
    Private m_Attributes As New ImageAttributes
    ''' <summary>
    ''' A clone is stored here whenever ImageAttributes is assigned. It is the baseline that
    ''' frmEditor_Closing compares against to detect unsaved changes.
    ''' </summary>
    Private m_AttributesBackup As New ImageAttributes
    ''' <summary>
    ''' Once set by btnRemoveRedEye, every later Run repeats red-eye removal with the rectangles
    ''' currently marked on the viewer, until btnResetRedEye clears it.
    ''' </summary>
    Private m_RemoveRedEye As Boolean
    ''' <summary>
    ''' Read by RefreshControls to decide whether the framing page is present in the tools page
    ''' view.
    ''' </summary>
    Private m_AllowRegionAdjustment As Boolean
    ''' <summary>
    ''' The default clip region captured at load. Rotation and undo always refit from this original
    ''' rectangle rather than from the previous result, so each refit uses the same aspect ratio.
    ''' </summary>
    Private m_DefaultClipRegion As Rectangle
    ''' <summary>
    ''' The unedited base image. Every Run starts from a fresh clone of it, and rotations and flips
    ''' are sent to it directly.
    ''' </summary>
    Private m_SourceImage As RasterImage
    ''' <summary>
    ''' The rendered clone shown in rivMain. It is replaced on each Run or undo, and the old one is
    ''' disposed unless it is the source itself.
    ''' </summary>
    Private m_CurrentImage As RasterImage
#End Region

#Region "Constructors "

    Public Sub New()
        InitializeComponent()
        Me.Initialize()
        Me.Text = CompanyInfo.ProductName
        Me.Icon = CompanyInfo.CompanyIcon

        ThemeResolutionServiceEx.PrioritizeControlThemeName(Me, False)

        ' Page content starts hidden here. Form_Load later makes every page visible except the
        ' red-eye page.
        For Each page As Telerik.WinControls.UI.RadPageViewPage In toolsPageView.Pages
            page.IsContentVisible = False
        Next
	End Sub

#End Region

#Region "Properties "

    ''' <summary>
    ''' Assigning the attributes also stores a clone as the unsaved-changes baseline, so the caller
    ''' must assign them before editing starts; assigning Nothing fails on the Clone call. The
    ''' getter returns the live object that all the editing methods modify.
    ''' </summary>
    Public Property ImageAttributes() As ImageAttributes
        Get
            Return m_Attributes
        End Get
        Set(ByVal Value As ImageAttributes)
            m_Attributes = Value
            m_AttributesBackup = Value.Clone()
        End Set
    End Property

    ''' <summary>
    ''' Must be set before Run or undo, because both clone it without checking for Nothing.
    ''' </summary>
    Public Property SourceImage() As RasterImage
        Get
            Return m_SourceImage
        End Get
        Set(ByVal value As RasterImage)
            m_SourceImage = value
        End Set
    End Property

    ''' <summary>
    ''' Form_Load shows this image, if set, before any Run has happened. After the first Run it
    ''' holds the latest rendered clone.
    ''' </summary>
    Friend Property CurrentImage() As RasterImage
        Get
            Return m_CurrentImage
        End Get
        Set(ByVal value As RasterImage)
            m_CurrentImage = value
        End Set
    End Property


    ''' <summary>
    ''' Read by RefreshControls to add or remove the framing page on every refresh.
    ''' </summary>
    Public Property AllowRegionAdjustment() As Boolean
        Get
            Return m_AllowRegionAdjustment
        End Get
        Set(ByVal value As Boolean)
            m_AllowRegionAdjustment = value
        End Set
    End Property

    Private _AllowEnhancement As Boolean
    ''' <summary>
    ''' Read only in Form_Load. When false, the auto-scale checkbox is hidden and the contrast page
    ''' is shortened by 20 pixels.
    ''' </summary>
    Public Property AllowEnhancement() As Boolean
        Get
            Return _AllowEnhancement
        End Get
        Set(ByVal Value As Boolean)
            _AllowEnhancement = Value
        End Set
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Viewer setup runs before the control ranges are set, and both happen inside the constructor,
    ''' ahead of Form_Load.
    ''' </summary>
    Private Sub Initialize()
        Me.InitializeRasterImageViewer()
        Me.InitializeControls()
    End Sub

    ''' <summary>
    ''' Converts in both directions between a trackbar position and an attribute value. Control to
    ''' value is (value - offset) * factor. Value to control is value / factor + offset, computed in
    ''' floating point and then rounded by CInt with banker's rounding. For contrast, 25 gives 2.5 +
    ''' 50 = 52.5, which rounds to 52, and converting back gives 20 rather than 25.
    ''' </summary>
    Private Function ScaleControlValue(ByVal value As Integer, ByVal offset As Integer, ByVal factor As Integer, ByVal controlToValue As Boolean) As Integer
        If controlToValue Then
            Return (value - offset) * factor
        Else
            Return CInt(value / factor + offset)
        End If
    End Function

    ''' <summary>
    ''' FitAlways scales each image to fit the viewer. Red-eye marking is enabled separately through
    ''' EditMode when the red-eye page expands.
    ''' </summary>
    Private Sub InitializeRasterImageViewer()
        Me.rivMain.InteractiveMode = RasterViewerInteractiveMode.None
        Me.rivMain.SizeMode = RasterPaintSizeMode.FitAlways
    End Sub

    Private Sub InitializeControls()
      
        ' All trackbars except hue use positions 0..100 to match their OFFSET/FACTOR pairs, with
        ' ticks and large change every 10 positions.
        With Me.trbContrast
            .Maximum = 100
            .Minimum = 0
            .SmallTickFrequency = CONTRAST_FACTOR
            .LargeChange = CONTRAST_FACTOR
            .LargeTickFrequency = CONTRAST_FACTOR
        End With

        With Me.trbBrightness
            .Maximum = 100
            .Minimum = 0
            .SmallTickFrequency = CONTRAST_FACTOR
            .LargeChange = CONTRAST_FACTOR
            .LargeTickFrequency = CONTRAST_FACTOR
        End With

        With Me.trbIntensity
            .Maximum = 100
            .Minimum = 0
            .SmallTickFrequency = CONTRAST_FACTOR
            .LargeChange = CONTRAST_FACTOR
            .LargeTickFrequency = CONTRAST_FACTOR
        End With

        ' Hue runs from -180 to 180 directly, with ticks every 36 positions, which gives ten
        ' intervals.
        With Me.trbHue
            .Maximum = 180
            .Minimum = -180
            .SmallTickFrequency = 36
            .LargeChange = CONTRAST_FACTOR
            .LargeTickFrequency = 36
        End With

        With Me.trbGaussian
            .Maximum = 100
            .Minimum = 0
            .SmallTickFrequency = CONTRAST_FACTOR
            .LargeChange = CONTRAST_FACTOR
            .LargeTickFrequency = CONTRAST_FACTOR
        End With
        With Me.trbShadowEffect
            .Maximum = 100
            .Minimum = 0
            .SmallTickFrequency = CONTRAST_FACTOR
            .LargeChange = CONTRAST_FACTOR
            .LargeTickFrequency = CONTRAST_FACTOR
        End With

        With Me.trbBalanceRed
            .Maximum = 100
            .Minimum = 0
            .SmallTickFrequency = CONTRAST_FACTOR
            .LargeChange = CONTRAST_FACTOR
            .LargeTickFrequency = CONTRAST_FACTOR
        End With
        With Me.trbBalanceGreen
            .Maximum = 100
            .Minimum = 0
            .SmallTickFrequency = CONTRAST_FACTOR
            .LargeChange = CONTRAST_FACTOR
            .LargeTickFrequency = CONTRAST_FACTOR
        End With
        With Me.trbBalanceBlue
            .Maximum = 100
            .Minimum = 0
            .SmallTickFrequency = CONTRAST_FACTOR
            .LargeChange = CONTRAST_FACTOR
            .LargeTickFrequency = CONTRAST_FACTOR
        End With
    End Sub

    ''' <summary>
    ''' Pushes the current attribute values back onto the controls after load, after each Run and
    ''' after undo, converting each value to a position with ScaleControlValue. The value labels are
    ''' set from the attribute values, and the MouseUp handlers read those labels back, so the
    ''' labels must stay in step with the attributes.
    ''' </summary>
    Private Sub RefreshControls()
        ' The Contains checks stop the framing page from being added twice or removed when it is
        ' absent.
        If AllowRegionAdjustment AndAlso Not Me.toolsPageView.Controls.Contains(pageFraming) Then
            Me.toolsPageView.Controls.Add(pageFraming)
        ElseIf Not AllowRegionAdjustment AndAlso Me.toolsPageView.Controls.Contains(Me.pageFraming) Then
            Me.toolsPageView.Controls.Remove(Me.pageFraming)
        End If

        Me.rbtnFreeFraming.IsChecked = Not ImageAttributes.FrameAttributes.EnforceRelation
        Me.rbtnProportionalFraming.IsChecked = ImageAttributes.FrameAttributes.EnforceRelation

        ' Example: a brightness of 100 gives 100 / 5 + 50 = 70 on the trackbar.
        Me.trbBrightness.Value = ScaleControlValue(ImageAttributes.ContrastBrightnessIntensityAttributes.Brightness, BRIGHTNESS_OFFSET, BRIGHTNESS_FACTOR, False)
        Me.trbIntensity.Value = ScaleControlValue(ImageAttributes.ContrastBrightnessIntensityAttributes.Intensity, INTENSITY_OFFSET, INTENSITY_FACTOR, False)
        Me.trbContrast.Value = ScaleControlValue(ImageAttributes.ContrastBrightnessIntensityAttributes.Contrast, CONTRAST_OFFSET, CONTRAST_FACTOR, False)

        Me.lblContrastValue.Text = ImageAttributes.ContrastBrightnessIntensityAttributes.Contrast.ToString
        Me.lblBrightnessValue.Text = ImageAttributes.ContrastBrightnessIntensityAttributes.Brightness.ToString
        Me.lblIntensityValue.Text = ImageAttributes.ContrastBrightnessIntensityAttributes.Intensity.ToString


        ' A red value of -100 gives -100 / 2 + 50 = 0, which is the trackbar minimum.
        Me.trbBalanceRed.Value = ScaleControlValue(ImageAttributes.ColorIntensityBalanceAttributes.Red, COLOR_BALANCE_OFFSET, COLOR_BALANCE_FACTOR, False)
        Me.trbBalanceGreen.Value = ScaleControlValue(ImageAttributes.ColorIntensityBalanceAttributes.Green, COLOR_BALANCE_OFFSET, COLOR_BALANCE_FACTOR, False)
        Me.trbBalanceBlue.Value = ScaleControlValue(ImageAttributes.ColorIntensityBalanceAttributes.Blue, COLOR_BALANCE_OFFSET, COLOR_BALANCE_FACTOR, False)

        Me.chkAutoScale.Checked = ImageAttributes.AutoColorScaleAttributes.Used
        Me.chkGrayScale.Checked = ImageAttributes.GrayScaleAttributes.Used
        Me.chkSepia.Checked = ImageAttributes.SepiaAttributes.Used
        Me.chkWatermark.Checked = ImageAttributes.WatermarkAttributes.Used

        ' A Gaussian ratio of 60 gives position 60 / 2 + 0 = 30.
        Me.trbGaussian.Value = ScaleControlValue(ImageAttributes.GaussianAttributes.Ratio, GAUSSIAN_OFFSET, GAUSSIAN_FACTOR, False)
        Me.lblGaussianRatioValue.Text = ImageAttributes.GaussianAttributes.Ratio.ToString

        Me.trbShadowEffect.Value = ScaleControlValue(ImageAttributes.ShadowEffectAttributes.Threshold, SHADOWEFFECT_OFFSET, SHADOWEFFECT_FACTOR, False)
        Me.lblShadowEffectThresholdValue.Text = ImageAttributes.ShadowEffectAttributes.Threshold.ToString

        Me.chkPosterize.Checked = ImageAttributes.PosterizeAttributes.Used

        ' Hue needs no conversion because its offset is 0 and its factor is 1, so the angle is
        ' used as the position directly.
        Me.trbHue.Value = ImageAttributes.HueAttributes.Angle
        Me.lblHueValue.Text = Me.ScaleControlValue(ImageAttributes.HueAttributes.Angle, HUE_OFFSET, HUE_FACTOR, True).ToString

        Me.chkImpressionist.Checked = ImageAttributes.ImpressionistAttributes.Used
        Me.chkEmboss.Checked = ImageAttributes.EmbossAttributes.Used
        Me.chkMotionBlur.Checked = ImageAttributes.MotionBlurAttributes.Used
        Me.chkSubstractBackground.Checked = ImageAttributes.SubstractBackgroundAttributes.Used

    End Sub

    ''' <summary>
    ''' Renders from scratch: a new clone of SourceImage receives every enabled effect, so filter
    ''' results never stack from one edit to the next. The clone is shown before the previous one is
    ''' disposed, and the source is never disposed here.
    ''' </summary>
    Friend Sub Run()
        Dim previous As RasterImage = CurrentImage
        CurrentImage = SourceImage.Clone()
        Run(CurrentImage, ImageAttributes)
        Me.rivMain.Image = CurrentImage
        ' The identity check keeps SourceImage alive if CurrentImage still refers to the same
        ' object.
        If previous IsNot Nothing AndAlso previous IsNot SourceImage Then previous.Dispose()
        Me.RefreshControls()
        ' The previous clone is disposed once the viewer shows the new one. The forced collection
        ' reclaims what is left before the next edit.
        System.GC.Collect()
    End Sub

    ''' <summary>
    ''' Applies the enabled effects to image in a fixed order: hue, auto colour scale,
    ''' contrast/brightness/intensity, colour balance, Gaussian, sepia, grayscale, shadow,
    ''' watermark, posterize, impressionist, emboss, oilify, background subtraction, motion blur,
    ''' and finally red-eye removal. Reordering changes the output, because the steps act on the
    ''' same image one after another. An exception is shown in a message box and not rethrown, so
    ''' Run() still puts the clone on the viewer. The wait cursor is restored in every case.
    ''' </summary>
    Friend Sub Run(ByVal image As RasterImage, ByVal attributes As ImageAttributes)
        Try
            Me.Cursor = Cursors.WaitCursor
            With attributes

                If .HueAttributes.Used Then
                    Dim options As New HueOptions
                    options.Angle = .HueAttributes.Angle
                    m_cmdh.CommandHue(image, options)
                End If

                If .AutoColorScaleAttributes.Used Then
                    Dim options As New AutolevelOptions
                    m_cmdh.CommandAutoColorScale(image, options)
                End If

                If .ContrastBrightnessIntensityAttributes.Used Then
                    Dim options As New ContrastBrightnessIntensityOptions
                    options.Contrast = .ContrastBrightnessIntensityAttributes.Contrast
                    options.Brightness = .ContrastBrightnessIntensityAttributes.Brightness
                    options.Intensity = .ContrastBrightnessIntensityAttributes.Intensity
                    m_cmdh.CommandContrastBrightnessIntensity(image, options)
                End If

                ' Colour balance is skipped while grayscale is on. The same red, green and blue
                ' values are used for mid-tones, shadows and highlights alike.
                If .ColorIntensityBalanceAttributes.Used AndAlso Not .GrayScaleAttributes.Used Then
                    Dim options As New ColorIntensityBalanceOptions

                    options.MidToneRed = .ColorIntensityBalanceAttributes.Red
                    options.MidToneGreen = .ColorIntensityBalanceAttributes.Green
                    options.MidToneBlue = .ColorIntensityBalanceAttributes.Blue

                    options.ShadowRed = .ColorIntensityBalanceAttributes.Red
                    options.ShadowGreen = .ColorIntensityBalanceAttributes.Green
                    options.ShadowBlue = .ColorIntensityBalanceAttributes.Blue

                    options.HighLightRed = .ColorIntensityBalanceAttributes.Red
                    options.HighLightGreen = .ColorIntensityBalanceAttributes.Green
                    options.HighLightBlue = .ColorIntensityBalanceAttributes.Blue
                    m_cmdh.CommandColorIntensityBalance(image, options)
                End If

                If .GaussianAttributes.Used Then
                    Dim options As New GaussianOptions
                    options.Ratio = .GaussianAttributes.Ratio
                    m_cmdh.CommandGaussian(image, options)
                End If

                ' Sepia is built as a grayscale conversion followed by a duotone pass with a fixed
                ' colour value.
                If .SepiaAttributes.Used Then
                    m_cmdh.CommandGrayScale(image)
                    Dim options As New DuotoneOptions
                    options.Color = 24000
                    m_cmdh.CommandDuotone(image, options)
                End If

                If .GrayScaleAttributes.Used Then
                    m_cmdh.CommandDesaturate(image)
                End If
                If .ShadowEffectAttributes.Used Then
                    Dim options As New ShadowEffectOptions
                    options.Threshold = .ShadowEffectAttributes.Threshold
                    m_cmdh.CommandShadowEffect(image, options)
                End If

                If .WatermarkAttributes.Used Then
                    m_ip.Watermark(image, 150)
                End If

                If .PosterizeAttributes.Used Then
                    m_cmdh.CommandPosterize(image)
                End If

                If .ImpressionistAttributes.Used Then
                    m_cmdh.CommandImpressionist(image)
                End If

                If .EmbossAttributes.Used Then
                    m_cmdh.CommandEmboss(image)
                End If

                If .OilifyAttributes.Used Then
                    m_cmdh.CommandOlify(image)
                End If

                If .SubstractBackgroundAttributes.Used Then
                    m_cmdh.CommandSubstractBackground(image)
                End If

                If .MotionBlurAttributes.Used Then
                    m_cmdh.CommandMotionBlur(image)
                End If

            End With
            ' Uses whatever red-eye rectangles are marked on the viewer at the time of this Run.
            ' The flag stays set between runs.
            If m_RemoveRedEye Then
                Dim rectangles() As Rectangle = Me.rivMain.GetRedEyeRectangles
                Dim options As New RemoveRedEyeOptions
                options.NewColor = RasterColor.FromGdiPlusColor(Color.Black)
                options.Threshold = 150
                options.Lightness = 100
                image = m_ip.RedEyeRemove(image, rectangles, options)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Rotation is not stored in the attributes. The same command goes to SourceImage and to the
    ''' image on the viewer, so the next Run, which clones SourceImage, starts from an image with
    ''' the orientation that is shown.
    ''' </summary>
    Private Sub RotateImage(ByVal Angle As Integer)
        Me.Cursor = Cursors.WaitCursor

        Dim options As New RotationOptions
        options.Angle = Angle
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' TRANSFER THE RESULT TO THE RASTER IMAGE VIEWER...
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        m_cmdh.CommandRotate(Me.SourceImage, options)
        m_cmdh.CommandRotate(Me.rivMain.Image, options)

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' As with rotation, the flip goes to both SourceImage and the displayed image and is not
    ''' recorded in the attributes.
    ''' </summary>
    Private Sub FlipImage(ByVal Horizontal As Boolean)
        Me.Cursor = Cursors.WaitCursor

        Dim options As New FlipOptions
        options.Horizontal = Horizontal

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' TRANSFER THE RESULT TO THE RASTER IMAGE VIEWER...
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        m_cmdh.CommandFlip(Me.SourceImage, options)
        m_cmdh.CommandFlip(Me.rivMain.Image, options)
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Stores all three values together, marks them as used and re-renders. The MouseUp handlers
    ''' pass the two unchanged values from their labels.
    ''' </summary>
    Private Sub ContrastBrightnessIntensity(ByVal Contrast As Integer, ByVal Brightness As Integer, ByVal Intensity As Integer)
        Me.ImageAttributes.ContrastBrightnessIntensityAttributes.Contrast = Contrast
        Me.ImageAttributes.ContrastBrightnessIntensityAttributes.Brightness = Brightness
        Me.ImageAttributes.ContrastBrightnessIntensityAttributes.Intensity = Intensity
        Me.ImageAttributes.ContrastBrightnessIntensityAttributes.Used = True

        Me.Run()
    End Sub

    ''' <summary>
    ''' Marks hue as used even at angle 0, so Run still issues a hue command with angle 0.
    ''' </summary>
    Private Sub ChangeHue(ByVal Angle As Integer)
        Me.ImageAttributes.HueAttributes.Angle = Angle
        Me.ImageAttributes.HueAttributes.Used = True
        Me.Run()
    End Sub

    ''' <summary>
    ''' The values arrive already converted to -100..100 by the MouseUp handlers.
    ''' </summary>
    Private Sub BalanceColorIntensity(ByVal Red As Integer, _
                                      ByVal Green As Integer, _
                                      ByVal Blue As Integer)
        Me.ImageAttributes.ColorIntensityBalanceAttributes.Red = Red
        Me.ImageAttributes.ColorIntensityBalanceAttributes.Green = Green
        Me.ImageAttributes.ColorIntensityBalanceAttributes.Blue = Blue
        Me.ImageAttributes.ColorIntensityBalanceAttributes.Used = True
        Me.Run()
    End Sub

    ''' <summary>
    ''' Turning auto colour scale on zeroes contrast, brightness and intensity and switches them
    ''' off, so RefreshControls then puts those trackbars at position 50 and their labels at 0.
    ''' Turning it off leaves those values as they were.
    ''' </summary>
    Private Sub AutolevelImage()
        Me.ImageAttributes.AutoColorScaleAttributes.Used = Me.chkAutoScale.Checked

        If Me.ImageAttributes.AutoColorScaleAttributes.Used Then
            Me.ImageAttributes.ContrastBrightnessIntensityAttributes.Brightness = 0
            Me.ImageAttributes.ContrastBrightnessIntensityAttributes.Contrast = 0
            Me.ImageAttributes.ContrastBrightnessIntensityAttributes.Intensity = 0
            Me.ImageAttributes.ContrastBrightnessIntensityAttributes.Used = False
        End If

        Me.Run()
    End Sub

    ''' <summary>
    ''' Each checkbox effect from here on copies the Checked state into its Used flag and
    ''' re-renders. All of them are called through BeginInvoke from the Click handlers.
    ''' </summary>
    Private Sub Posterize()
        Me.ImageAttributes.PosterizeAttributes.Used = Me.chkPosterize.Checked
        Me.Run()
    End Sub

    Private Sub Impressionist()
        Me.ImageAttributes.ImpressionistAttributes.Used = Me.chkImpressionist.Checked
        Me.Run()
    End Sub

    Private Sub Emboss()
        Me.ImageAttributes.EmbossAttributes.Used = Me.chkEmboss.Checked
        Me.Run()
    End Sub

    Private Sub SubstractBackground()
        Me.ImageAttributes.SubstractBackgroundAttributes.Used = Me.chkSubstractBackground.Checked
        Me.Run()
    End Sub

    Private Sub MotionBlur()
        Me.ImageAttributes.MotionBlurAttributes.Used = Me.chkMotionBlur.Checked
        Me.Run()
    End Sub

    Private Sub Watermark()
        Me.ImageAttributes.WatermarkAttributes.Used = Me.chkWatermark.Checked
        Me.Run()
    End Sub

    ''' <summary>
    ''' The ratio is taken from the label text written by trbGaussian_Scroll, not from the trackbar.
    ''' A ratio of 0 switches the filter off.
    ''' </summary>
    Private Sub GaussianImage()
        Me.ImageAttributes.GaussianAttributes.Ratio = CInt(Me.lblGaussianRatioValue.Text)
        Me.ImageAttributes.GaussianAttributes.Used = (Me.ImageAttributes.GaussianAttributes.Ratio <> 0)
        Me.Run()
    End Sub

    ''' <summary>
    ''' Follows the same pattern as GaussianImage: the threshold comes from the label, and 0 means
    ''' off.
    ''' </summary>
    Private Sub ShadowEffectImage()
        Me.ImageAttributes.ShadowEffectAttributes.Threshold = CInt(Me.lblShadowEffectThresholdValue.Text)
        Me.ImageAttributes.ShadowEffectAttributes.Used = (Me.ImageAttributes.ShadowEffectAttributes.Threshold <> 0)
        Me.Run()
    End Sub

    Private Sub GrayScale()
        Me.ImageAttributes.GrayScaleAttributes.Used = Me.chkGrayScale.Checked
        Me.Run()
    End Sub

    Private Sub SepiaEffect()
        Me.ImageAttributes.SepiaAttributes.Used = Me.chkSepia.Checked
        Me.Run()
    End Sub

    ''' <summary>
    ''' Only the flag changes here. The marked rectangles stay on the viewer until btnResetRedEye
    ''' deletes them.
    ''' </summary>
    Private Sub RemoveRedEye(ByVal remove As Boolean)
        m_RemoveRedEye = remove
        Me.Run()
    End Sub

    ''' <summary>
    ''' Returns the largest rectangle with the aspect ratio of bounds that fits inside imageSize,
    ''' centred. Example: an image of 400 x 300 (ratio 1.33) with bounds 100 x 100 (ratio 1) is
    ''' wider, so height = 300, width = 300, x = (400 - 300) / 2 = 50 and y = 0. A 300 x 400 image
    ''' takes the other branch and gives x = 0, y = 50, width = 300, height = 300. Only the ratio of
    ''' bounds matters, not its position or size.
    ''' </summary>
    Private Function GetRegion(ByVal imageSize As Size, ByVal bounds As Rectangle) As Rectangle
        ' Zero sizes are not checked. The / operator works in floating point, so a zero height
        ' gives an infinite or NaN ratio instead of a DivideByZeroException.
        Dim imageRatio As Single = CSng(imageSize.Width / imageSize.Height)
        Dim regionRatio As Single = CSng(bounds.Width / bounds.Height)

        Dim newHeight, newWidth, newX, newY As Integer

        If imageRatio > regionRatio Then
            newHeight = imageSize.Height
            newWidth = CInt(newHeight * regionRatio)
            newX = CInt((imageSize.Width - newWidth) / 2)
            newY = 0
        Else
            newWidth = imageSize.Width
            newHeight = CInt(newWidth / regionRatio)
            newX = 0
            newY = CInt((imageSize.Height - newHeight) / 2)
        End If

        Return New Rectangle(newX, newY, newWidth, newHeight)
    End Function

#End Region

#Region " Event Member Functions "

    ''' <summary>
    ''' Applies the application style, shows every tools page except red-eye, then loads the viewer
    ''' with CurrentImage and the frame attributes. Any failure is wrapped in an
    ''' ImageEditorException and rethrown, and the cursor is reset in every case.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Cursor = Cursors.WaitCursor
        Try

            InitializeLanguage()
            Me.Font = ApplicationStyleSource.Instance.DefaultFont
            Me.ForeColor = ApplicationStyleSource.Instance.WindowTextColor
            Me.BackColor = ApplicationStyleSource.Instance.WindowBackColor

            pnlBottom.Height = ApplicationStyleSource.Instance.WindowFooterHeight

            pnlBottom.BackColor = ApplicationStyleSource.Instance.WindowFooterBackColor

            btnUndoChanges.MinimumSize = ApplicationStyleSource.Instance.WizardButtonSize
            btnUndoChanges.Font = ApplicationStyleSource.Instance.WizardButtonFont
            btnUndoChanges.ThemeName = "WizardButton"
            btnUndoChanges.AutoSize = True
            btnUndoChanges.Padding = New Padding(7)

            btnOk.Size = ApplicationStyleSource.Instance.WizardButtonSize
            btnOk.Font = ApplicationStyleSource.Instance.WizardButtonFont
            btnOk.ThemeName = "WizardButton"

            btnCancel.Size = ApplicationStyleSource.Instance.WizardButtonSize
            btnCancel.Font = ApplicationStyleSource.Instance.WizardButtonFont
            btnCancel.ThemeName = "WizardCancelButton"

            ThemeResolutionServiceEx.PrioritizeControlThemeName(Me, False)

            ' The page view is placed in initialization and its layout is suspended, so the font
            ' and visibility changes below are applied as one batch.
            DirectCast(Me.toolsPageView, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.toolsPageView.SuspendLayout()
            DirectCast(Me.toolsPageView.GetChildAt(0), Telerik.WinControls.UI.RadPageViewExplorerBarElement).Font = ApplicationStyleSource.Instance.ResourcesHeaderFont
            For Each page As Telerik.WinControls.UI.RadPageViewPage In Me.toolsPageView.Pages

                page.Font = ApplicationStyleSource.Instance.DefaultFont
                page.ForeColor = ApplicationStyleSource.Instance.WindowTextColor
            Next

            ' Red-eye content stays collapsed, so the viewer starts outside red-eye mode.
            ' Expanding that page switches EditMode through toolsPageView_PageExpanded.
            For Each page As Telerik.WinControls.UI.RadPageViewPage In Me.toolsPageView.Pages
                If page Is Me.pageRemoveRedEye Then
                    page.IsContentVisible = False
                Else
                    page.IsContentVisible = True
                End If

            Next

            Me.toolsPageView.ResumeLayout(False)
            DirectCast(Me.toolsPageView, System.ComponentModel.ISupportInitialize).EndInit()

            Me.pnlRight.BackColor = SystemColors.AppWorkspace
            Me.rivMain.BackColor = SystemColors.AppWorkspace

            ' The loaded default clip region is kept as the fixed reference for later refits in
            ' rotation and undo.
            m_DefaultClipRegion = ImageAttributes.FrameAttributes.DefaultClipRegion
            Me.rivMain.BeginUpdate()
            ' A CurrentImage set before load is shown as it is. Form_Load does not call Run, so
            ' the viewer keeps showing that image until the first edit re-renders from
            ' SourceImage.
            If (Not CurrentImage Is Nothing) Then Me.rivMain.Image = Me.CurrentImage
            Me.rivMain.DefaultClipRegion = ImageAttributes.FrameAttributes.DefaultClipRegion
            Me.rivMain.ClipRegion = ImageAttributes.FrameAttributes.ClipRegion
            Me.rivMain.EnforceRelation = ImageAttributes.FrameAttributes.EnforceRelation

            Me.chkAutoScale.Visible = AllowEnhancement
            If Not AllowEnhancement Then
                With Me.pageContrast
                    .Height -= 20
                End With

            End If
            Me.RefreshControls()
            Me.rivMain.EndUpdate()

            Me.rivMain.DefaultClipRegion = ImageAttributes.FrameAttributes.DefaultClipRegion
            Me.rivMain.ClipRegion = ImageAttributes.FrameAttributes.ClipRegion
            Me.rivMain.EnforceRelation = ImageAttributes.FrameAttributes.EnforceRelation
        Catch ex As Exception
            Throw New ImageEditorException("Image cannot be loaded", ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Resource keys are looked up only at run time, so the designer keeps its design-time texts.
    ''' </summary>
    Private Sub InitializeLanguage()
        If DesignMode Then
            Exit Sub
        End If
        btnOk.Text = App.StringResource.GetString("ImageEditor.EditorForm.btnOk.Text")
        btnCancel.Text = App.StringResource.GetString("ImageEditor.EditorForm.btnCancel.Text")

        pageFraming.Text = App.StringResource.GetString("ImageEditor.EditorForm.paneFraming.Text")
        rbtnProportionalFraming.Text = App.StringResource.GetString("ImageEditor.EditorForm.tbbEnforceRelation.Text")
        rbtnFreeFraming.Text = App.StringResource.GetString("ImageEditor.EditorForm.tbbFreeRelation.Text")

        pageRotation.Text = App.StringResource.GetString("ImageEditor.EditorForm.paneRotation.Text")
        btnRotateLeft.Text = App.StringResource.GetString("ImageEditor.EditorForm.tlbbRotateLeft.Text")
        btnRotateRight.Text = App.StringResource.GetString("ImageEditor.EditorForm.tlbbRotateRight.Text")
        btnFlipHorizontal.Text = App.StringResource.GetString("ImageEditor.EditorForm.tlbbFlipHorizontal.Text")
        btnFlipVertical.Text = App.StringResource.GetString("ImageEditor.EditorForm.tlbbFlipVertical.Text")

        pageContrast.Text = App.StringResource.GetString("ImageEditor.EditorForm.paneContrast.Text")
        lblIntensity.Text = App.StringResource.GetString("ImageEditor.EditorForm.lblIntensity.Text")
        lblBrightness.Text = App.StringResource.GetString("ImageEditor.EditorForm.lblBrightness.Text")
        lblContrast.Text = App.StringResource.GetString("ImageEditor.EditorForm.lblContrast.Text")
        chkAutoScale.Text = App.StringResource.GetString("ImageEditor.EditorForm.chkAutoScale.Text")

        pageColorFilters.Text = App.StringResource.GetString("ImageEditor.EditorForm.paneColorFilters.Text")
        chkGrayScale.Text = App.StringResource.GetString("ImageEditor.EditorForm.chkGrayScale.Text")
        chkSepia.Text = App.StringResource.GetString("ImageEditor.EditorForm.chkSepia.Text")
        chkWatermark.Text = App.StringResource.GetString("ImageEditor.EditorForm.chkWatermark.Text")

        pageGaussian.Text = App.StringResource.GetString("ImageEditor.EditorForm.paneGaussian.Text")
        lblGaussianRatio.Text = App.StringResource.GetString("ImageEditor.EditorForm.lblGaussianRatio.Text")

        pageShadowEffect.Text = App.StringResource.GetString("ImageEditor.EditorForm.paneShadowEffect.Text")
        lblShadowEffectThreshold.Text = App.StringResource.GetString("ImageEditor.EditorForm.lblShadowEffectThreshold.Text")

        pageRemoveRedEye.Text = App.StringResource.GetString("ImageEditor.EditorForm.paneRemoveRedEye.Text")
        lblRemoveRedEyeInfo.Text = App.StringResource.GetString("ImageEditor.EditorForm.lblRemoveRedEyeInfo.Text")
        btnRemoveRedEye.Text = App.StringResource.GetString("ImageEditor.EditorForm.btnRemoveRedEye.Text")
        btnResetRedEye.Text = App.StringResource.GetString("ImageEditor.EditorForm.btnResetRedEye.Text")

        pageAdvanced.Text = App.StringResource.GetString("ImageEditor.EditorForm.paneAdvanced.Text")
        chkPosterize.Text = App.StringResource.GetString("ImageEditor.EditorForm.chkPosterize.Text")
        chkImpressionist.Text = App.StringResource.GetString("ImageEditor.EditorForm.chkImpressionist.Text")
        chkEmboss.Text = App.StringResource.GetString("ImageEditor.EditorForm.chkEmboss.Text")
        chkMotionBlur.Text = App.StringResource.GetString("ImageEditor.EditorForm.chkMotionBlur.Text")
        chkSubstractBackground.Text = App.StringResource.GetString("ImageEditor.EditorForm.chkSubstractBackground.Text")
        lblBalanceRed.Text = App.StringResource.GetString("ImageEditor.EditorForm.lblBalanceRed.Text")
        lblBalanceGreen.Text = App.StringResource.GetString("ImageEditor.EditorForm.lblBalanceGreen.Text")
        lblBalanceBlue.Text = App.StringResource.GetString("ImageEditor.EditorForm.lblBalanceBlue.Text")

        btnUndoChanges.Text = App.StringResource.GetString("ImageEditor.EditorForm.tlbbRestore.Text")
    End Sub

    ''' <summary>
    ''' The viewer's clip region is copied into the attributes first, so a changed frame counts as
    ''' an unsaved change in the comparison that follows. Errors are shown and the close still goes
    ''' ahead.
    ''' </summary>
    Private Sub frmEditor_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            ImageAttributes.FrameAttributes.ClipRegion = Me.rivMain.ClipRegion

            'check if there are unsaved changes...
            If m_QueryClosing Then m_QueryClosing = Not ImageAttributes.Equals(m_AttributesBackup)

            If m_QueryClosing Then
                Dim result As DialogResult
                Dim message As String = App.StringResource.GetString("ImageEditor.QuerySaveChanges")

                result = MessageBox.Show(message, Me.Text, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                ' Yes closes with OK and No closes with Cancel. The Cancel answer sets e.Cancel,
                ' so the form stays open.
                Select Case result
                    Case DialogResult.Yes
                        Me.DialogResult = DialogResult.OK
                    Case DialogResult.No
                        'undo changes!
                        Me.DialogResult = DialogResult.Cancel
                    Case DialogResult.Cancel
                        e.Cancel = True
                        Exit Sub
                End Select
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Clearing m_QueryClosing skips the prompt in frmEditor_Closing, so OK always ends with
    ''' DialogResult.OK.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Me.m_QueryClosing = False

        ImageAttributes.FrameAttributes.ClipRegion = Me.rivMain.ClipRegion

        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Setting DialogResult closes the form, and frmEditor_Closing still asks about unsaved
    ''' changes; answering Yes there turns the result into OK.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Passes -9000 to RotateImage, the opposite sign of the right turn, then refits the frame. The
    ''' default clip region is recomputed from the load-time region against the rotated size, and
    ''' the viewer takes either that region when EnforceRelation is on or the whole image otherwise.
    ''' </summary>
    Private Sub btnRotateLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRotateLeft.Click
        Me.RotateImage(-9000)
        ImageAttributes.FrameAttributes.DefaultClipRegion = GetRegion(rivMain.Image.ImageSize, m_DefaultClipRegion)

        If ImageAttributes.FrameAttributes.EnforceRelation Then
            rivMain.ClipRegion = ImageAttributes.FrameAttributes.DefaultClipRegion
        Else
            Me.rivMain.ClipRegion = New Rectangle(0, 0, Me.rivMain.Image.ImageSize.Width, Me.rivMain.Image.ImageSize.Height)
        End If

        'coordinatesize issue workaround:
        Me.rivMain.Invalidate()
    End Sub

    ''' <summary>
    ''' Mirrors btnRotateLeft_Click with +9000 and the same refit of the frame.
    ''' </summary>
    Private Sub btnRotateRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRotateRight.Click
        Me.RotateImage(9000)
        ImageAttributes.FrameAttributes.DefaultClipRegion = GetRegion(rivMain.Image.ImageSize, m_DefaultClipRegion)

        If ImageAttributes.FrameAttributes.EnforceRelation Then
            rivMain.ClipRegion = ImageAttributes.FrameAttributes.DefaultClipRegion
        Else
            Me.rivMain.ClipRegion = New Rectangle(0, 0, Me.rivMain.Image.ImageSize.Width, Me.rivMain.Image.ImageSize.Height)
        End If

        'coordinatesize issue workaround:
        Me.rivMain.Invalidate()
    End Sub

    ''' <summary>
    ''' Flips do not refit the frame, because a flip leaves the image size unchanged.
    ''' </summary>
    Private Sub btnFlipHorizontal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFlipHorizontal.Click
        Me.FlipImage(True)
    End Sub

    Private Sub btnFlipVertical_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFlipVertical.Click
        Me.FlipImage(False)
    End Sub

    ''' <summary>
    ''' Shared by both framing radio buttons. ToggleStateChanged also fires for the button being
    ''' turned off, so only the checked sender acts. Proportional framing fits a region with the
    ''' default clip region's aspect ratio into the image, while free framing selects the whole
    ''' image.
    ''' </summary>
    Private Sub FreeFraming_ToggleStateChanged(sender As Object, e As EventArgs) Handles rbtnFreeFraming.ToggleStateChanged, rbtnProportionalFraming.ToggleStateChanged
        Dim rbtn As Telerik.WinControls.UI.RadRadioButton = DirectCast(sender, Telerik.WinControls.UI.RadRadioButton)

        If (rbtn.IsChecked) Then
            ImageAttributes.FrameAttributes.EnforceRelation = Me.rbtnProportionalFraming.IsChecked
            Me.rivMain.EnforceRelation = ImageAttributes.FrameAttributes.EnforceRelation

            If ImageAttributes.FrameAttributes.EnforceRelation Then
                Me.rivMain.ClipRegion = GetRegion(rivMain.Image.ImageSize, ImageAttributes.FrameAttributes.DefaultClipRegion)
            Else
                rivMain.ClipRegion = New Rectangle(0, 0, rivMain.Image.ImageSize.Width, rivMain.Image.ImageSize.Height)
            End If

            'coordinatesize issue workaround:
            Me.rivMain.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' After confirmation, shows a new clone of SourceImage, resets the effects and refits the
    ''' frame from the load-time clip region. Rotation and flipping are not recorded in the
    ''' attributes, so this reset does not touch orientation.
    ''' </summary>
    Private Sub btnUndoChanges_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUndoChanges.Click
        Dim message As String = SoltaVia.Resources.ResourcesFactory.StringResourceManager.GetString("QueryRestoreImageEffects")
        If MessageBox.Show(message, CompanyInfo.ProductName, MessageBoxButtons.OKCancel) = DialogResult.OK Then
            Dim previous As RasterImage = Me.CurrentImage
            Me.CurrentImage = Me.SourceImage.Clone
            Me.rivMain.Image = Me.CurrentImage
            ' Dispose the old clone only after the viewer holds the new one, and never dispose the
            ' source.
            If previous IsNot Nothing AndAlso previous IsNot Me.SourceImage Then previous.Dispose()


            Me.ImageAttributes.ResetEffects()

            Me.ImageAttributes.FrameAttributes.DefaultClipRegion = GetRegion(rivMain.Image.ImageSize, m_DefaultClipRegion)
            Me.ImageAttributes.FrameAttributes.ClipRegion = ImageAttributes.FrameAttributes.DefaultClipRegion

            Me.rivMain.BeginUpdate()

            Me.rivMain.DefaultClipRegion = ImageAttributes.FrameAttributes.DefaultClipRegion
            Me.rivMain.ClipRegion = ImageAttributes.FrameAttributes.ClipRegion
            Me.rivMain.EnforceRelation = ImageAttributes.FrameAttributes.EnforceRelation

            Me.rivMain.EndUpdate()
            Me.RefreshControls()
        End If

    End Sub

    ''' <summary>
    ''' Scroll handlers only update the value label. The image is rendered on MouseUp, which reads
    ''' the label back. Example: position 70 shows (70 - 50) * 10 = 200.
    ''' </summary>
    Private Sub trbContrast_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trbContrast.Scroll
        Me.lblContrastValue.Text = ScaleControlValue(CInt(Me.trbContrast.Value), CONTRAST_OFFSET, CONTRAST_FACTOR, True).ToString
    End Sub

    Private Sub trbBrightness_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trbBrightness.Scroll
        Me.lblBrightnessValue.Text = ScaleControlValue(CInt(Me.trbBrightness.Value), BRIGHTNESS_OFFSET, BRIGHTNESS_FACTOR, True).ToString
    End Sub

    Private Sub trbIntensity_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trbIntensity.Scroll
        Me.lblIntensityValue.Text = ScaleControlValue(CInt(Me.trbIntensity.Value), INTENSITY_OFFSET, INTENSITY_FACTOR, True).ToString
    End Sub

    Private Sub trbHue_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trbHue.Scroll
        Me.lblHueValue.Text = Me.ScaleControlValue(CInt(Me.trbHue.Value), HUE_OFFSET, HUE_FACTOR, True).ToString
    End Sub

    'workaround
    Private Sub chkAutoScale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoScale.Click
        ' BeginInvoke queues AutolevelImage on the message loop, so it runs after this Click
        ' handler returns and reads Checked at that later point. Each checkbox handler below does
        ' the same.
        Me.BeginInvoke(CType(AddressOf Me.AutolevelImage, MethodInvoker))
    End Sub
    '/workaround
    Private Sub chkGrayScale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkGrayScale.Click
        Me.BeginInvoke(CType(AddressOf Me.GrayScale, MethodInvoker))
    End Sub

    Private Sub chkSepia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSepia.Click
        Me.BeginInvoke(CType(AddressOf Me.SepiaEffect, MethodInvoker))
    End Sub

    Private Sub chkWatermark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkWatermark.Click
        Me.BeginInvoke(CType(AddressOf Me.Watermark, MethodInvoker))
    End Sub

    Private Sub chkPosterize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPosterize.Click
        Me.BeginInvoke(CType(AddressOf Me.Posterize, MethodInvoker))
    End Sub

    Private Sub chkImpressionist_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkImpressionist.Click
        Me.BeginInvoke(CType(AddressOf Me.Impressionist, MethodInvoker))
    End Sub

    Private Sub chkEmboss_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEmboss.Click
        Me.BeginInvoke(CType(AddressOf Me.Emboss, MethodInvoker))
    End Sub

    Private Sub chkMotionBlur_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMotionBlur.Click
        Me.BeginInvoke(CType(AddressOf Me.MotionBlur, MethodInvoker))
    End Sub

    Private Sub chkSubstractBackground_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSubstractBackground.Click
        Me.BeginInvoke(CType(AddressOf Me.SubstractBackground, MethodInvoker))
    End Sub

    ''' <summary>
    ''' Example: position 30 shows a ratio of (30 - 0) * 2 = 60.
    ''' </summary>
    Private Sub trbGaussian_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trbGaussian.Scroll
        Me.lblGaussianRatioValue.Text = Me.ScaleControlValue(CInt(Me.trbGaussian.Value), GAUSSIAN_OFFSET, GAUSSIAN_FACTOR, True).ToString
    End Sub

    Private Sub trbShadowEffect_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trbShadowEffect.Scroll
        Me.lblShadowEffectThresholdValue.Text = Me.ScaleControlValue(CInt(Me.trbShadowEffect.Value), SHADOWEFFECT_OFFSET, SHADOWEFFECT_FACTOR, True).ToString
    End Sub


    ''' <summary>
    ''' Each of the three trackbars re-applies all three values taken from the labels, so moving one
    ''' keeps the other two.
    ''' </summary>
    Private Sub trbContrast_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trbContrast.MouseUp
        ContrastBrightnessIntensity(CInt(lblContrastValue.Text), CInt(lblBrightnessValue.Text), CInt(lblIntensityValue.Text))
    End Sub

    Private Sub trbBrightness_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trbBrightness.MouseUp
        ContrastBrightnessIntensity(CInt(lblContrastValue.Text), CInt(lblBrightnessValue.Text), CInt(lblIntensityValue.Text))
    End Sub

    Private Sub trbIntensity_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trbIntensity.MouseUp
        ContrastBrightnessIntensity(CInt(lblContrastValue.Text), CInt(lblBrightnessValue.Text), CInt(lblIntensityValue.Text))
    End Sub

    ''' <summary>
    ''' The label holds the angle itself, because the hue conversion is an identity.
    ''' </summary>
    Private Sub trbHue_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trbHue.MouseUp
        ChangeHue(CInt(lblHueValue.Text))
    End Sub

    Private Sub trbShadowEffect_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trbShadowEffect.MouseUp
        Me.ShadowEffectImage()
    End Sub
    Private Sub trbGaussian_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trbGaussian.MouseUp
        Me.GaussianImage()
    End Sub

    ''' <summary>
    ''' Colour balance reads the three trackbar positions directly instead of labels. Position 75
    ''' gives (75 - 50) * 2 = 50.
    ''' </summary>
    Private Sub trbBalanceRed_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trbBalanceRed.MouseUp
        Me.BalanceColorIntensity(Me.ScaleControlValue(CInt(trbBalanceRed.Value), COLOR_BALANCE_OFFSET, COLOR_BALANCE_FACTOR, True), _
                                 Me.ScaleControlValue(CInt(trbBalanceGreen.Value), COLOR_BALANCE_OFFSET, COLOR_BALANCE_FACTOR, True), _
                                 Me.ScaleControlValue(CInt(trbBalanceBlue.Value), COLOR_BALANCE_OFFSET, COLOR_BALANCE_FACTOR, True))
    End Sub

    Private Sub trbBalanceGreen_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trbBalanceGreen.MouseUp
        Me.BalanceColorIntensity(Me.ScaleControlValue(CInt(trbBalanceRed.Value), COLOR_BALANCE_OFFSET, COLOR_BALANCE_FACTOR, True), _
                                 Me.ScaleControlValue(CInt(trbBalanceGreen.Value), COLOR_BALANCE_OFFSET, COLOR_BALANCE_FACTOR, True), _
                                 Me.ScaleControlValue(CInt(trbBalanceBlue.Value), COLOR_BALANCE_OFFSET, COLOR_BALANCE_FACTOR, True))
    End Sub

    Private Sub trbBalanceBlue_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trbBalanceBlue.MouseUp
        Me.BalanceColorIntensity(Me.ScaleControlValue(CInt(trbBalanceRed.Value), COLOR_BALANCE_OFFSET, COLOR_BALANCE_FACTOR, True), _
                                 Me.ScaleControlValue(CInt(trbBalanceGreen.Value), COLOR_BALANCE_OFFSET, COLOR_BALANCE_FACTOR, True), _
                                 Me.ScaleControlValue(CInt(trbBalanceBlue.Value), COLOR_BALANCE_OFFSET, COLOR_BALANCE_FACTOR, True))
    End Sub

    Private Sub btnRemoveRedEye_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveRedEye.Click
        Me.RemoveRedEye(True)
    End Sub

    ''' <summary>
    ''' Clears the marked rectangles. A re-render happens only if removal was active, and the flag
    ''' is turned off first.
    ''' </summary>
    Private Sub btnResetRedEye_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnResetRedEye.Click
        Me.rivMain.DeleteRedEyeRectangles()
        If Me.m_RemoveRedEye Then
            Me.RemoveRedEye(False)
        End If
    End Sub

    ''' <summary>
    ''' Expanding the red-eye page puts the viewer into red-eye marking mode, and collapsing it
    ''' returns to none. Other pages leave EditMode alone.
    ''' </summary>
    Private Sub toolsPageView_PageExpanded(sender As Object, e As Telerik.WinControls.UI.RadPageViewEventArgs) Handles toolsPageView.PageExpanded
        If e.Page Is pageRemoveRedEye Then
            If Not (Me.rivMain Is Nothing) Then Me.rivMain.EditMode = ImageViewer.EditModeType.RemoveRedEyes
        End If
    End Sub
    Private Sub toolsPageView_PageCollapsed(sender As Object, e As Telerik.WinControls.UI.RadPageViewEventArgs) Handles toolsPageView.PageCollapsed
        If e.Page Is pageRemoveRedEye Then
            If Not (Me.rivMain Is Nothing) Then Me.rivMain.EditMode = ImageViewer.EditModeType.None
        End If
    End Sub
#End Region

End Class
