''' <summary>
''' Application exception whose three constructors pass an optional message and inner cause to
''' ApplicationException.
''' </summary>
Public Class ImageEditorException
    Inherits ApplicationException

    Public Sub New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub
End Class
