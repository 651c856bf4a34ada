Partial Class EditorForm
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If

            If Not (Me.CurrentImage Is Nothing) Then
                Me.CurrentImage.Dispose()
            End If

            If Not (Me.SourceImage Is Nothing) Then
                Me.SourceImage.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.HeaderControl1 = New SoltaVia.ImageEditor.HeaderControl()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.btnUndoChanges = New Telerik.WinControls.UI.RadButton()
        Me.btnOk = New Telerik.WinControls.UI.RadButton()
        Me.btnCancel = New Telerik.WinControls.UI.RadButton()
        Me.pnlLeft = New System.Windows.Forms.Panel()
        Me.toolsPageView = New Telerik.WinControls.UI.RadPageView()
        Me.pnlMiddle = New System.Windows.Forms.Panel()
        Me.pnlRight = New System.Windows.Forms.Panel()
        Me.rivMain = New SoltaVia.ImageEditor.ImageViewer()
        Me.pageFraming = New Telerik.WinControls.UI.RadPageViewPage()
        Me.pnlFraming = New System.Windows.Forms.TableLayoutPanel()
        Me.rbtnProportionalFraming = New Telerik.WinControls.UI.RadRadioButton()
        Me.rbtnFreeFraming = New Telerik.WinControls.UI.RadRadioButton()
        Me.pageRotation = New Telerik.WinControls.UI.RadPageViewPage()
        Me.pnlRotation = New System.Windows.Forms.TableLayoutPanel()
        Me.btnRotateLeft = New SoltaVia.ImageEditor.ImageButton()
        Me.btnRotateRight = New SoltaVia.ImageEditor.ImageButton()
        Me.btnFlipHorizontal = New SoltaVia.ImageEditor.ImageButton()
        Me.btnFlipVertical = New SoltaVia.ImageEditor.ImageButton()
        Me.pageContrast = New Telerik.WinControls.UI.RadPageViewPage()
        Me.pnlContrast = New System.Windows.Forms.TableLayoutPanel()
        Me.lblContrast = New System.Windows.Forms.Label()
        Me.trbContrast = New Telerik.WinControls.UI.RadTrackBar()
        Me.lblContrastValue = New System.Windows.Forms.Label()
        Me.lblBrightness = New System.Windows.Forms.Label()
        Me.trbBrightness = New Telerik.WinControls.UI.RadTrackBar()
        Me.lblBrightnessValue = New System.Windows.Forms.Label()
        Me.lblIntensity = New System.Windows.Forms.Label()
        Me.trbIntensity = New Telerik.WinControls.UI.RadTrackBar()
        Me.lblIntensityValue = New System.Windows.Forms.Label()
        Me.pnlHue = New System.Windows.Forms.TableLayoutPanel()
        Me.trbHue = New Telerik.WinControls.UI.RadTrackBar()
        Me.lblHueValue = New System.Windows.Forms.Label()
        Me.chkAutoScale = New Telerik.WinControls.UI.RadCheckBox()
        Me.pageColorFilters = New Telerik.WinControls.UI.RadPageViewPage()
        Me.pnlColorFilters = New System.Windows.Forms.TableLayoutPanel()
        Me.chkGrayScale = New Telerik.WinControls.UI.RadCheckBox()
        Me.chkSepia = New Telerik.WinControls.UI.RadCheckBox()
        Me.chkWatermark = New Telerik.WinControls.UI.RadCheckBox()
        Me.pageGaussian = New Telerik.WinControls.UI.RadPageViewPage()
        Me.pnlGaussian = New System.Windows.Forms.TableLayoutPanel()
        Me.lblGaussianRatio = New System.Windows.Forms.Label()
        Me.trbGaussian = New Telerik.WinControls.UI.RadTrackBar()
        Me.lblGaussianRatioValue = New System.Windows.Forms.Label()
        Me.pageShadowEffect = New Telerik.WinControls.UI.RadPageViewPage()
        Me.pnlShadowEffect = New System.Windows.Forms.TableLayoutPanel()
        Me.lblShadowEffectThreshold = New System.Windows.Forms.Label()
        Me.trbShadowEffect = New Telerik.WinControls.UI.RadTrackBar()
        Me.lblShadowEffectThresholdValue = New System.Windows.Forms.Label()
        Me.pageRemoveRedEye = New Telerik.WinControls.UI.RadPageViewPage()
        Me.pnlRemoveRedEye = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlRemoveRedEyeInfo = New System.Windows.Forms.Panel()
        Me.lblRemoveRedEyeInfo = New System.Windows.Forms.Label()
        Me.btnRemoveRedEye = New System.Windows.Forms.Button()
        Me.btnResetRedEye = New System.Windows.Forms.Button()
        Me.pageAdvanced = New Telerik.WinControls.UI.RadPageViewPage()
        Me.pnlAdvanced = New System.Windows.Forms.TableLayoutPanel()
        Me.chkPosterize = New Telerik.WinControls.UI.RadCheckBox()
        Me.chkImpressionist = New Telerik.WinControls.UI.RadCheckBox()
        Me.chkEmboss = New Telerik.WinControls.UI.RadCheckBox()
        Me.chkMotionBlur = New Telerik.WinControls.UI.RadCheckBox()
        Me.chkSubstractBackground = New Telerik.WinControls.UI.RadCheckBox()
        Me.lblBalanceRed = New System.Windows.Forms.Label()
        Me.trbBalanceRed = New Telerik.WinControls.UI.RadTrackBar()
        Me.shapeRed = New Telerik.WinControls.UI.RadPanel()
        Me.lblBalanceGreen = New System.Windows.Forms.Label()
        Me.trbBalanceGreen = New Telerik.WinControls.UI.RadTrackBar()
        Me.shapeGreen = New Telerik.WinControls.UI.RadPanel()
        Me.lblBalanceBlue = New System.Windows.Forms.Label()
        Me.trbBalanceBlue = New Telerik.WinControls.UI.RadTrackBar()
        Me.shapeBlue = New Telerik.WinControls.UI.RadPanel()
        Me.SuspendLayout()
        '
        'pnlTop
        '
        Me.HeaderControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTop.Controls.Add(Me.HeaderControl1)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Height = 40
        '
        'pnlBottom
        '
        Me.tlpButtons.ColumnCount = 4
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpButtons.RowCount = 1
        Me.tlpButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpButtons.Controls.Add(Me.btnUndoChanges, 0, 0)
        Me.tlpButtons.Controls.Add(Me.btnOk, 2, 0)
        Me.tlpButtons.Controls.Add(Me.btnCancel, 3, 0)
        Me.tlpButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpButtons.Padding = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.btnUndoChanges.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnOk.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.pnlBottom.Controls.Add(Me.tlpButtons)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Height = 48
        '
        'pnlLeft: the tool pages, one under another
        '
        Me.toolsPageView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.toolsPageView.Pages.Add(Me.pageFraming)
        Me.toolsPageView.Pages.Add(Me.pageRotation)
        Me.toolsPageView.Pages.Add(Me.pageContrast)
        Me.toolsPageView.Pages.Add(Me.pageColorFilters)
        Me.toolsPageView.Pages.Add(Me.pageGaussian)
        Me.toolsPageView.Pages.Add(Me.pageShadowEffect)
        Me.toolsPageView.Pages.Add(Me.pageRemoveRedEye)
        Me.toolsPageView.Pages.Add(Me.pageAdvanced)
        Me.pnlLeft.Controls.Add(Me.toolsPageView)
        Me.pnlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlLeft.Width = 300
        Me.pnlMiddle.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlMiddle.Width = 4
        '
        'pnlRight: the image
        '
        Me.rivMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRight.Controls.Add(Me.rivMain)
        Me.pnlRight.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'pageFraming
        '
        AddRow(Me.pnlFraming, Me.rbtnProportionalFraming, 26)
        AddRow(Me.pnlFraming, Me.rbtnFreeFraming, 26)
        AddPage(Me.pageFraming, Me.pnlFraming)
        '
        'pageRotation
        '
        Me.btnRotateLeft.Image = My.Resources.RotateLeft
        Me.btnRotateLeft.ImageHover = My.Resources.RotateLeft_Hover
        Me.btnRotateRight.Image = My.Resources.RotateRight
        Me.btnRotateRight.ImageHover = My.Resources.RotateRight_Hover
        Me.btnFlipHorizontal.Image = My.Resources.FlipHorizontal
        Me.btnFlipHorizontal.ImageHover = My.Resources.FlipHorizontal_Hover
        Me.btnFlipVertical.Image = My.Resources.FlipVertical
        Me.btnFlipVertical.ImageHover = My.Resources.FlipVertical_Hover
        For Each button As SoltaVia.ImageEditor.ImageButton In New SoltaVia.ImageEditor.ImageButton() {Me.btnRotateLeft, Me.btnRotateRight, Me.btnFlipHorizontal, Me.btnFlipVertical}
            button.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            button.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            button.Width = 200
            AddRow(Me.pnlRotation, button, 30)
        Next
        AddPage(Me.pageRotation, Me.pnlRotation)
        '
        'pageContrast
        '
        AddSliderRow(Me.pnlContrast, Me.lblContrast, Me.trbContrast, Me.lblContrastValue)
        AddSliderRow(Me.pnlContrast, Me.lblBrightness, Me.trbBrightness, Me.lblBrightnessValue)
        AddSliderRow(Me.pnlContrast, Me.lblIntensity, Me.trbIntensity, Me.lblIntensityValue)
        AddSliderRow(Me.pnlHue, Nothing, Me.trbHue, Me.lblHueValue)
        AddRow(Me.pnlContrast, Me.pnlHue, 45)
        AddRow(Me.pnlContrast, Me.chkAutoScale, 26)
        AddPage(Me.pageContrast, Me.pnlContrast)
        '
        'pageColorFilters
        '
        AddRow(Me.pnlColorFilters, Me.chkGrayScale, 26)
        AddRow(Me.pnlColorFilters, Me.chkSepia, 26)
        AddRow(Me.pnlColorFilters, Me.chkWatermark, 26)
        AddPage(Me.pageColorFilters, Me.pnlColorFilters)
        '
        'pageGaussian
        '
        AddSliderRow(Me.pnlGaussian, Me.lblGaussianRatio, Me.trbGaussian, Me.lblGaussianRatioValue)
        AddPage(Me.pageGaussian, Me.pnlGaussian)
        '
        'pageShadowEffect
        '
        AddSliderRow(Me.pnlShadowEffect, Me.lblShadowEffectThreshold, Me.trbShadowEffect, Me.lblShadowEffectThresholdValue)
        AddPage(Me.pageShadowEffect, Me.pnlShadowEffect)
        '
        'pageRemoveRedEye
        '
        Me.lblRemoveRedEyeInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRemoveRedEyeInfo.Controls.Add(Me.lblRemoveRedEyeInfo)
        AddRow(Me.pnlRemoveRedEye, Me.pnlRemoveRedEyeInfo, 40)
        AddRow(Me.pnlRemoveRedEye, Me.btnRemoveRedEye, 30)
        AddRow(Me.pnlRemoveRedEye, Me.btnResetRedEye, 30)
        AddPage(Me.pageRemoveRedEye, Me.pnlRemoveRedEye)
        '
        'pageAdvanced
        '
        AddRow(Me.pnlAdvanced, Me.chkPosterize, 26)
        AddRow(Me.pnlAdvanced, Me.chkImpressionist, 26)
        AddRow(Me.pnlAdvanced, Me.chkEmboss, 26)
        AddRow(Me.pnlAdvanced, Me.chkMotionBlur, 26)
        AddRow(Me.pnlAdvanced, Me.chkSubstractBackground, 26)
        Me.shapeRed.BackColor = System.Drawing.Color.Red
        Me.shapeGreen.BackColor = System.Drawing.Color.Green
        Me.shapeBlue.BackColor = System.Drawing.Color.Blue
        AddSliderRow(Me.pnlAdvanced, Me.lblBalanceRed, Me.trbBalanceRed, Me.shapeRed)
        AddSliderRow(Me.pnlAdvanced, Me.lblBalanceGreen, Me.trbBalanceGreen, Me.shapeGreen)
        AddSliderRow(Me.pnlAdvanced, Me.lblBalanceBlue, Me.trbBalanceBlue, Me.shapeBlue)
        AddPage(Me.pageAdvanced, Me.pnlAdvanced)
        '
        'EditorForm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1000, 700)
        Me.Controls.Add(Me.pnlRight)
        Me.Controls.Add(Me.pnlMiddle)
        Me.Controls.Add(Me.pnlLeft)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.pnlTop)
        Me.MinimumSize = New System.Drawing.Size(700, 500)
        Me.Name = "EditorForm"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Adds a row of the given height holding one control across the table's three columns:
    ''' label, trackbar and value.
    ''' </summary>
    Private Shared Sub AddRow(ByVal table As System.Windows.Forms.TableLayoutPanel, ByVal control As System.Windows.Forms.Control, ByVal height As Integer)
        If table.ColumnCount = 0 Then
            table.ColumnCount = 3
            table.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
            table.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            table.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
            table.Dock = System.Windows.Forms.DockStyle.Fill
            table.Margin = New System.Windows.Forms.Padding(0)
            table.Height = 0
        End If
        table.RowCount += 1
        table.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, height))
        table.Height += height
        If control Is Nothing Then Return
        If TypeOf control Is System.Windows.Forms.ButtonBase OrElse TypeOf control Is SoltaVia.ImageEditor.ImageButton Then
            control.Anchor = System.Windows.Forms.AnchorStyles.Left
            If TypeOf control Is System.Windows.Forms.CheckBox OrElse TypeOf control Is System.Windows.Forms.RadioButton Then control.AutoSize = True
        Else
            control.Dock = System.Windows.Forms.DockStyle.Fill
        End If
        table.Controls.Add(control, 0, table.RowCount - 1)
        table.SetColumnSpan(control, 3)
    End Sub

    ''' <summary>
    ''' Adds a row with the label, the trackbar and the value label (or colour swatch) beside it.
    ''' </summary>
    Private Shared Sub AddSliderRow(ByVal table As System.Windows.Forms.TableLayoutPanel, ByVal label As System.Windows.Forms.Control, ByVal trackBar As Telerik.WinControls.UI.RadTrackBar, ByVal value As System.Windows.Forms.Control)
        AddRow(table, Nothing, 45)
        Dim row As Integer = table.RowCount - 1
        If label IsNot Nothing Then
            label.Anchor = System.Windows.Forms.AnchorStyles.Left
            label.AutoSize = True
            table.Controls.Add(label, 0, row)
        End If
        trackBar.Dock = System.Windows.Forms.DockStyle.Fill
        table.Controls.Add(trackBar, 1, row)
        If TypeOf value Is System.Windows.Forms.Label Then
            value.AutoSize = True
        Else
            value.Size = New System.Drawing.Size(14, 14)
        End If
        value.Anchor = System.Windows.Forms.AnchorStyles.Left
        table.Controls.Add(value, 2, row)
    End Sub

    ''' <summary>
    ''' Puts the table under the page's header; the page is as tall as the header and the table.
    ''' </summary>
    Private Shared Sub AddPage(ByVal page As Telerik.WinControls.UI.RadPageViewPage, ByVal table As System.Windows.Forms.TableLayoutPanel)
        page.Height = page.Padding.Top + table.Height + 6
        page.Controls.Add(table)
    End Sub

    Friend WithEvents stbMain As System.Windows.Forms.StatusBar
    Friend WithEvents pnlLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlRight As System.Windows.Forms.Panel
    Friend WithEvents pnlMiddle As System.Windows.Forms.Panel
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents trbShadowEffect As Telerik.WinControls.UI.RadTrackBar
    Friend WithEvents lblShadowEffectThresholdValue As System.Windows.Forms.Label
    Friend WithEvents lblShadowEffectThreshold As System.Windows.Forms.Label
    Friend WithEvents trbGaussian As Telerik.WinControls.UI.RadTrackBar
    Friend WithEvents lblGaussianRatioValue As System.Windows.Forms.Label
    Friend WithEvents lblGaussianRatio As System.Windows.Forms.Label
    Friend WithEvents chkWatermark As Telerik.WinControls.UI.RadCheckBox
    Friend WithEvents chkSepia As Telerik.WinControls.UI.RadCheckBox
    Friend WithEvents chkGrayScale As Telerik.WinControls.UI.RadCheckBox
    Friend WithEvents trbIntensity As Telerik.WinControls.UI.RadTrackBar
    Friend WithEvents trbBrightness As Telerik.WinControls.UI.RadTrackBar
    Friend WithEvents trbContrast As Telerik.WinControls.UI.RadTrackBar
    Friend WithEvents lblBrightnessValue As System.Windows.Forms.Label
    Friend WithEvents chkAutoScale As Telerik.WinControls.UI.RadCheckBox
    Friend WithEvents lblIntensity As System.Windows.Forms.Label
    Friend WithEvents lblBrightness As System.Windows.Forms.Label
    Friend WithEvents lblContrastValue As System.Windows.Forms.Label
    Friend WithEvents lblContrast As System.Windows.Forms.Label
    Friend WithEvents imgMain As System.Windows.Forms.ImageList
    Friend WithEvents rivMain As SoltaVia.ImageEditor.ImageViewer
    Friend WithEvents imgBig As System.Windows.Forms.ImageList
    Friend WithEvents btnCancel As Telerik.WinControls.UI.RadButton
    Friend WithEvents btnOk As Telerik.WinControls.UI.RadButton
    Friend WithEvents btnRemoveRedEye As System.Windows.Forms.Button
    Friend WithEvents btnResetRedEye As System.Windows.Forms.Button
    Friend WithEvents pnlRemoveRedEyeInfo As System.Windows.Forms.Panel
    Friend WithEvents lblRemoveRedEyeInfo As System.Windows.Forms.Label
    Friend WithEvents chkPosterize As Telerik.WinControls.UI.RadCheckBox
    Friend WithEvents chkImpressionist As Telerik.WinControls.UI.RadCheckBox
    Friend WithEvents chkEmboss As Telerik.WinControls.UI.RadCheckBox
    Friend WithEvents chkMotionBlur As Telerik.WinControls.UI.RadCheckBox
    Friend WithEvents chkSubstractBackground As Telerik.WinControls.UI.RadCheckBox
    Friend WithEvents trbBalanceRed As Telerik.WinControls.UI.RadTrackBar
    Friend WithEvents trbBalanceBlue As Telerik.WinControls.UI.RadTrackBar
    Friend WithEvents trbBalanceGreen As Telerik.WinControls.UI.RadTrackBar
    Friend WithEvents lblBalanceBlue As System.Windows.Forms.Label
    Friend WithEvents lblBalanceGreen As System.Windows.Forms.Label
    Friend WithEvents lblBalanceRed As System.Windows.Forms.Label
    Friend WithEvents lblIntensityValue As System.Windows.Forms.Label
    Friend WithEvents trbHue As Telerik.WinControls.UI.RadTrackBar
    Friend WithEvents btnRotateLeft As SoltaVia.ImageEditor.ImageButton
    Friend WithEvents btnRotateRight As SoltaVia.ImageEditor.ImageButton
    Friend WithEvents btnFlipHorizontal As SoltaVia.ImageEditor.ImageButton
    Friend WithEvents btnFlipVertical As SoltaVia.ImageEditor.ImageButton
    Friend WithEvents btnUndoChanges As Telerik.WinControls.UI.RadButton
    Friend WithEvents rbtnFreeFraming As Telerik.WinControls.UI.RadRadioButton
    Friend WithEvents rbtnProportionalFraming As Telerik.WinControls.UI.RadRadioButton
    Friend WithEvents tlpButtons As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents HeaderControl1 As SoltaVia.ImageEditor.HeaderControl
    Friend WithEvents lblHueValue As System.Windows.Forms.Label
    Friend WithEvents pageFraming As Telerik.WinControls.UI.RadPageViewPage
    Friend WithEvents pnlFraming As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pageRotation As Telerik.WinControls.UI.RadPageViewPage
    Friend WithEvents pnlRotation As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pageContrast As Telerik.WinControls.UI.RadPageViewPage
    Friend WithEvents pnlContrast As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pageColorFilters As Telerik.WinControls.UI.RadPageViewPage
    Friend WithEvents pnlColorFilters As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents shapeRed As Telerik.WinControls.UI.RadPanel
    Friend WithEvents shapeBlue As Telerik.WinControls.UI.RadPanel
    Friend WithEvents shapeGreen As Telerik.WinControls.UI.RadPanel
    Friend WithEvents pageGaussian As Telerik.WinControls.UI.RadPageViewPage
    Friend WithEvents pnlGaussian As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pageShadowEffect As Telerik.WinControls.UI.RadPageViewPage
    Friend WithEvents pnlShadowEffect As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pageRemoveRedEye As Telerik.WinControls.UI.RadPageViewPage
    Friend WithEvents pnlRemoveRedEye As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pageAdvanced As Telerik.WinControls.UI.RadPageViewPage
    Friend WithEvents pnlAdvanced As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlHue As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents EllipseShape1 As Telerik.WinControls.EllipseShape
    Friend WithEvents toolsPageView As Telerik.WinControls.UI.RadPageView
End Class
