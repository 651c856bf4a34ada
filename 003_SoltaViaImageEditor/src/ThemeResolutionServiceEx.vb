' Two shared helpers walk a control and all its descendants depth-first. On each Telerik control
' they find, they set EnableApplicationThemeName. Controls that do not implement
' IComponentTreeHandler are skipped but still searched for children. The first helper sets the
' flag on every tree it finds. The second sets it only where the element tree has its own
' ThemeName.
Imports Telerik.WinControls
Imports System.Windows.Forms

Public Class ThemeResolutionServiceEx

#Region "Methods"

  Public Shared Sub ApplyEnableApplicationThemeName(ByVal control As Control, ByVal value As Boolean)
    Dim treeHandler As Telerik.WinControls.IComponentTreeHandler = TryCast(control, Telerik.WinControls.IComponentTreeHandler)

    If Not treeHandler Is Nothing Then
      treeHandler.ElementTree.EnableApplicationThemeName = value
    End If

    For Each subControl As Control In control.Controls
      ' apply the specified value to each control recursively
      ApplyEnableApplicationThemeName(subControl, value)
    Next subControl
  End Sub

#End Region

#Region "Methods"

  Public Shared Sub PrioritizeControlThemeName(ByVal control As Control, ByVal value As Boolean)
    Dim treeHandler As Telerik.WinControls.IComponentTreeHandler = TryCast(control, Telerik.WinControls.IComponentTreeHandler)

    If Not treeHandler Is Nothing Then
      ' Trees with an empty or missing ThemeName keep their current setting.
      If Not String.IsNullOrEmpty(treeHandler.ElementTree.ThemeName) Then
        treeHandler.ElementTree.EnableApplicationThemeName = value
      End If
    End If

    For Each subControl As Control In control.Controls
      ' apply the specified value to each control recursively
      PrioritizeControlThemeName(subControl, value)
    Next subControl
  End Sub

#End Region

End Class
