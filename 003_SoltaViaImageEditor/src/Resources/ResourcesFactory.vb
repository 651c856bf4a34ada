Namespace Global.SoltaVia.Resources

    ''' <summary>
    ''' Where the editor reads its texts (Strings.resx) and its images (My.Resources).
    ''' </summary>
    Public NotInheritable Class ResourcesFactory

        ''' <summary>
        ''' Looks up Strings.resx by its manifest name in the assembly that declares this class; the
        ''' one manager is shared by every caller.
        ''' </summary>
        Private Shared ReadOnly m_StringResourceManager As New System.Resources.ResourceManager("SoltaVia.ImageEditor.Strings", GetType(ResourcesFactory).Assembly)

        ''' <summary>
        ''' A private constructor, so the class is used only through its shared members.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property StringResourceManager As System.Resources.ResourceManager
            Get
                Return m_StringResourceManager
            End Get
        End Property

        Public Shared ReadOnly Property ImagesResourceManager As System.Resources.ResourceManager
            Get
                ' Hands out the project's own My.Resources manager instead of creating one.
                Return Global.SoltaVia.ImageEditor.My.Resources.ResourceManager
            End Get
        End Property

    End Class

End Namespace
