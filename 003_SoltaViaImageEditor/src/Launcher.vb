' The editor dialog is wrapped for callers. They set the images, the attributes and the two Allow
' flags, then call Show, which copies them into a new maximized EditorForm and runs it modally.
' Only an OK result copies the form's images (as clones) and its attributes back into the
' properties. Any other result returns Cancel and leaves the properties unchanged. Dispose
' releases whatever images the properties hold, including images the caller assigned.
Imports Leadtools
Imports System.ComponentModel

Public Class Launcher
  Implements IDisposable

#Region "Private fields"

  Private m_SourceImage As RasterImage
  Private m_ResultImage As RasterImage
  Private m_ImageAttributes As Project.v2.ImageAttributes

#End Region

#Region "Public Properties"

  Public Property SourceImage As RasterImage
    Get
      Return m_SourceImage
    End Get
    Set(ByVal value As RasterImage)
      m_SourceImage = value
    End Set
  End Property

  Public Property ResultImage As RasterImage
    Get
      Return m_ResultImage
    End Get
    Set(ByVal value As RasterImage)
      m_ResultImage = value
    End Set
  End Property

  Public Property ImageAttributes As Project.v2.ImageAttributes
    Get
      Return m_ImageAttributes
    End Get
    Set(ByVal value As Project.v2.ImageAttributes)
      m_ImageAttributes = value
    End Set
  End Property

  ''' <summary>
  ''' DefaultValue only informs the designer; the constructor is what actually sets both flags to
  ''' True.
  ''' </summary>
  <DefaultValue(True)>
  Public Property AllowRegionAdjustment As Boolean

  <DefaultValue(True)>
  Public Property AllowEnhancement As Boolean


#End Region

#Region "Constructor"

  ''' <summary>
  ''' The raster library is unlocked before any image work.
  ''' </summary>
  Public Sub New()
    Support.Unlock()
    AllowRegionAdjustment = True
    AllowEnhancement = True
  End Sub

#End Region

#Region "Public Functions"

  Public Function Show(Optional ByVal parent As Form = Nothing) As DialogResult
    Try
      Dim frm As New EditorForm
      frm.WindowState = FormWindowState.Maximized
      frm.StartPosition = FormStartPosition.CenterParent
      frm.ImageAttributes = Me.ImageAttributes
      frm.SourceImage = Me.SourceImage
      frm.CurrentImage = Me.ResultImage
      frm.AllowRegionAdjustment = AllowRegionAdjustment
      frm.AllowEnhancement = AllowEnhancement
      Dim result As DialogResult
      If parent Is Nothing Then
        result = frm.ShowDialog()
      Else
        result = frm.ShowDialog(parent)
      End If

      If result = Windows.Forms.DialogResult.OK Then
        ' Clones keep the results independent of the form, which is disposed next.
        Me.m_ResultImage = frm.CurrentImage.Clone
        Me.m_SourceImage = frm.SourceImage.Clone
        Me.m_ImageAttributes = frm.ImageAttributes
        frm.Dispose()
        Return Windows.Forms.DialogResult.OK
      End If
      frm.Dispose()
      ' Every result other than OK is reported as Cancel.
      Return Windows.Forms.DialogResult.Cancel
    Catch ex As Exception
      ' Any failure, including ones from cloning, is rethrown as ImageEditorException with the
      ' original exception kept as the inner exception.
      Throw New ImageEditorException("ImageEditor exception: " & ex.Message, ex)
    End Try
  End Function

#End Region

#Region "IDisposable implementation"

  ''' <summary>
  ''' Only the two images are released; ImageAttributes is left untouched.
  ''' </summary>
  Public Sub Dispose() Implements System.IDisposable.Dispose
    If Me.m_SourceImage IsNot Nothing Then
      Me.m_SourceImage.Dispose()
    End If
    If Me.m_ResultImage IsNot Nothing Then
      Me.m_ResultImage.Dispose()
    End If
  End Sub

#End Region

End Class
