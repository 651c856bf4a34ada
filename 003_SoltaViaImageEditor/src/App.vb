''' <summary>
''' Exposes the string and image resource managers as shared read-only properties, each fetched from
''' Resources.ResourcesFactory on every access.
''' </summary>
Public Class App

#Region "Public Properties"

  Public Shared ReadOnly Property StringResource As System.Resources.ResourceManager
    Get
      Return Resources.ResourcesFactory.StringResourceManager
    End Get
  End Property


  Public Shared ReadOnly Property ImagesResource As System.Resources.ResourceManager
    Get
      Return Resources.ResourcesFactory.ImagesResourceManager
    End Get
  End Property

#End Region

End Class
