' A header strip shows a left image, a right image and a background image, and its height follows
' the taller of the two side images. Each image setter calls CalculateHeight, so assigning an
' image resizes the header. On Load the height starts at 30 with AutoSize off. At design time a
' 100x30 minimum size is set; at run time the themed back color and the three header images are
' loaded from resources, and that resizes the header again. The ShouldSerialize and Reset pairs
' let the designer store only the images that are set.
Imports System.ComponentModel
Public Class HeaderControl

#Region "Properties"

  <Browsable(True)> _
  Public Property LeftImage() As Image
    Get
      Return picHeaderLeft.Image
    End Get
    Set(ByVal value As Image)
      picHeaderLeft.Image = value
      CalculateHeight()
    End Set
  End Property

  ''' <summary>
  ''' The designer writes LeftImage into generated code only when an image is set; the same pattern
  ''' is used for RightImage and BackgroundImage.
  ''' </summary>
  Public Function ShouldSerializeLeftImage() As Boolean
    Return LeftImage IsNot Nothing
  End Function

  Public Sub ResetLeftImage()
    LeftImage = Nothing
  End Sub

  <Browsable(True)> _
  Public Property RightImage() As Image
    Get
      Return picHeaderRight.Image
    End Get
    Set(ByVal value As Image)
      picHeaderRight.Image = value
      CalculateHeight()
    End Set
  End Property

  Public Function ShouldSerializeRightImage() As Boolean
    Return RightImage IsNot Nothing
  End Function

  Public Sub ResetLRightImage()
    RightImage = Nothing
  End Sub

  ''' <summary>
  ''' This matches the Reset-plus-property-name pattern the designer looks up, and forwards to
  ''' ResetLRightImage.
  ''' </summary>
  Private Sub ResetRightImage()
    ResetLRightImage()
  End Sub

  ''' <summary>
  ''' This is overridden to keep it browsable and to call CalculateHeight, although only the side
  ''' images affect the height.
  ''' </summary>
  <Browsable(True)> _
  Public Overrides Property BackgroundImage() As System.Drawing.Image
    Get
      Return MyBase.BackgroundImage
    End Get
    Set(ByVal value As System.Drawing.Image)
      MyBase.BackgroundImage = value
      CalculateHeight()
    End Set
  End Property

  Public Function ShouldSerializeBackgroundImage() As Boolean
    Return BackgroundImage IsNot Nothing
  End Function

  Public Sub ResetBackgroundImage()
    BackgroundImage = Nothing
  End Sub

#End Region

#Region "Methods"

  ''' <summary>
  ''' Any exception is swallowed, so if a resource lookup fails the rest of the setup is skipped
  ''' silently.
  ''' </summary>
  Private Sub Control_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    Try
      Me.AutoSize = False
      Me.Height = 30
      If DesignMode Then
        Me.MinimumSize = New Drawing.Size(100, 30)
      Else
        ' Each image assignment calls CalculateHeight, so at run time the final height comes from
        ' the images rather than the 30 set above.
        InitializeCompany()
      End If
    Catch ex As Exception
    End Try
  End Sub

  Private Sub InitializeCompany()
    Me.BackColor = Company.ApplicationStyleSource.Instance.WindowHeaderBackColor
    Me.LeftImage = Company.Resources.HeaderLeft
    Me.RightImage = Company.Resources.HeaderRight
    Me.BackgroundImage = Company.Resources.HeaderBackground
  End Sub

  ''' <summary>
  ''' For example, with a 40-pixel left image and a 56-pixel right image the height becomes 56; with
  ''' neither image, nothing changes.
  ''' </summary>
  Private Sub CalculateHeight()
    Dim height As Integer = 0
    If LeftImage IsNot Nothing Then
      height = Math.Max(height, LeftImage.Height)
    End If
    If RightImage IsNot Nothing Then
      height = Math.Max(height, RightImage.Height)
    End If
    ' Clears the minimum size so the image height applies exactly. With no side image, height is 0
    ' and the current height is kept.
    If height > 0 Then
      MinimumSize = Size.Empty
      Me.Height = height
    End If
  End Sub

#End Region

End Class
