Namespace Global.SoltaVia.Company

    ''' <summary>
    ''' The product's name and icon, shown in the editor's title bar and message boxes.
    ''' </summary>
    Public NotInheritable Class CompanyInfo

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property ProductName As String
            Get
                Return "SoltaVia Image Editor"
            End Get
        End Property

        Public Shared ReadOnly Property CompanyIcon As Icon
            Get
                Return SystemIcons.Application
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The fonts, colours and sizes that the company's windows share.
    ''' </summary>
    Public NotInheritable Class ApplicationStyleSource

        Public Shared ReadOnly Instance As New ApplicationStyleSource

        Private Sub New()
        End Sub

        Public ReadOnly Property DefaultFont As Font = Control.DefaultFont
        Public ReadOnly Property WizardButtonFont As New Font(Control.DefaultFont, FontStyle.Bold)
        Public ReadOnly Property ResourcesHeaderFont As New Font(Control.DefaultFont.FontFamily, 10.0!, FontStyle.Bold)
        Public ReadOnly Property WindowTextColor As Color = SystemColors.WindowText
        Public ReadOnly Property WindowBackColor As Color = SystemColors.Control
        Public ReadOnly Property WindowFooterBackColor As Color = SystemColors.ControlLight
        Public ReadOnly Property WindowHeaderBackColor As Color = SystemColors.Window
        Public ReadOnly Property WindowFooterHeight As Integer = 48
        Public ReadOnly Property WizardButtonSize As New Size(90, 28)

    End Class

    ''' <summary>
    ''' The company's header art. These are blank placeholders of the header's height.
    ''' </summary>
    Public NotInheritable Class Resources

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property HeaderLeft As Image = New Bitmap(1, 40)
        Public Shared ReadOnly Property HeaderRight As Image = New Bitmap(1, 40)
        Public Shared ReadOnly Property HeaderBackground As Image = New Bitmap(1, 40)

    End Class

End Namespace
