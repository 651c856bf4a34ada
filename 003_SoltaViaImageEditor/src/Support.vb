''' <summary>
''' This class adds support for unlocking the license
''' </summary>
Public NotInheritable Class Support

  Private Sub New()
  End Sub

  ''' <summary>
  ''' Called from every Launcher constructor, so each new launcher unlocks again.
  ''' </summary>
  Public Shared Sub Unlock()
    Leadtools.RasterSupport.Unlock(CType(0, Leadtools.RasterSupportType), "YOUR-LICENSE-KEY")
  End Sub

End Class
