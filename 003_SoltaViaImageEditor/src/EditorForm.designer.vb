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
