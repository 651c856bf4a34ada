Imports System.ComponentModel

Public Class LabelEx
    Inherits Label

#Region " Fields "

    Private m_autoSizeHeight As Boolean = True
    Private m_maxHeight As Integer = 0

#End Region 'Fields

    Public Sub New()
        MyBase.New()

        'We want to handle auto-sizing on our own.
        MyBase.AutoSize = False
        ' This stays in step with DefaultValue(True) on the shadowed property. It shows an
        ' ellipsis when MaximumHeight cuts off text.
        MyBase.AutoEllipsis = True
    End Sub

#Region " Properties "

    <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    <Browsable(True)> _
    <DefaultValue(True)> _
    Public Shadows Property AutoEllipsis() As Boolean
        Get
            Return MyBase.AutoEllipsis
        End Get
        Set(ByVal value As Boolean)
            MyBase.AutoEllipsis = value
        End Set
    End Property

    <DefaultValue("")> _
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
            ' New text changes the height it needs, so the height is fitted again.
            If Me.AutoSizeHeight Then SetAutoSizedHeight()
        End Set
    End Property

    ''' <summary>
    ''' If you enable this, it will turn off AutoSizeHeight.
    ''' </summary>
    <DefaultValue(False)> _
    Public Overrides Property AutoSize() As Boolean
        Get
            Return MyBase.AutoSize
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ' AutoSize and AutoSizeHeight exclude each other, and turning either one on
                ' turns the other off.
                Me.AutoSizeHeight = False
            End If
            MyBase.AutoSize = value
        End Set
    End Property

    Public Overrides Property Font() As System.Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            MyBase.Font = value
            ' A different font changes the line height, so the height is fitted again.
            If Me.AutoSizeHeight Then SetAutoSizedHeight()
        End Set
    End Property

    ''' <summary>
    ''' Set this to true to automatically give the label a height just tall enough to show all 
    ''' of the contents given its width.
    ''' </summary>
    <Browsable(True)> _
    <Category("Layout")> _
    <RefreshProperties(System.ComponentModel.RefreshProperties.Repaint)> _
    <DefaultValue(True)> _
    <Description("Gets or sets whether the label will automatically adjust its height to show all of its contents.")> _
    Public Overridable Property AutoSizeHeight() As Boolean
        Get
            Return Me.m_autoSizeHeight
        End Get
        Set(ByVal value As Boolean)
            ' The field is set before AutoSize is cleared. Setting AutoSize to False never
            ' touches AutoSizeHeight, so the two setters do not call each other in a loop.
            Me.m_autoSizeHeight = value
            If Me.m_autoSizeHeight Then
                Me.AutoSize = False
                SetAutoSizedHeight()
            End If
        End Set
    End Property

    <Category("Layout")> _
    <DefaultValue(0)> _
    <Browsable(True)> _
    <Description("Gets or sets the maximum height of the label, in pixels.  This limit is valid only when AutoSizeHeight is true.")> _
    Public Property MaximumHeight() As Integer
        Get
            Return m_maxHeight
        End Get
        Set(ByVal value As Integer)
            Me.m_maxHeight = value
            If Me.AutoSizeHeight Then SetAutoSizedHeight()
        End Set
    End Property

#End Region 'Properties

#Region " Methods "

    Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As BoundsSpecified)
        'If we have a dirty size, remove size from the specified value.
        Dim newSpecified As BoundsSpecified = specified
        ' With AutoSizeHeight on, the height passed in is not kept as given, because it is
        ' replaced by the fitted height further down.
        If Me.AutoSizeHeight Then newSpecified = newSpecified Xor BoundsSpecified.Height


        MyBase.SetBoundsCore(x, y, width, height, newSpecified)

        ' This runs after the base call so that the fitted height is measured against the
        ' width just applied. A narrower width wraps more lines and gives a taller label.
        If Me.AutoSizeHeight Then SetAutoSizedHeight()
    End Sub

    ''' <summary>
    ''' Calculates the total height of all the text in the label, and adjusts the 
    ''' height so there are no white spaces, but all contents are still visible.
    ''' </summary>
    Protected Overridable Sub SetAutoSizedHeight()
        Dim newHeight As Integer = CalculateTextHeight()
        ' A MaximumHeight of 0 means no cap. For example, if the text needs 80 pixels, a cap
        ' of 50 gives a height of 50, and a cap of 0 gives 80.
        If MaximumHeight >= newHeight OrElse MaximumHeight = 0 Then
            Me.Height = newHeight
        Else
            Me.Height = MaximumHeight
        End If
    End Sub

    ''' <summary>
    ''' Calculates the height for the label control.
    ''' </summary>
    Protected Overridable Function CalculateTextHeight() As Integer
        ' The current size is passed as the proposed size so that the current width limits
        ' line wrapping, and only the returned height is used.
        Return GetPreferredSize(Me.Size).Height
    End Function

    ''' <summary>
    ''' Returns the size of the control based only on font and borders.
    ''' </summary>
    Private Function GetBordersAndPadding() As Size
        Dim ret As Size = Me.Padding.Size
        If Me.UseCompatibleTextRendering Then
            ' Label_Paint does not draw the borders due to incorrect height 
            ' and width, but as of Everett we can't change it. Too many apps 
            ' have grown to depend upon the 
            ' incorrect behaviour of this control when using 
            ' TextRenderer( and now abusing it with GDI+ labels).
            If Me.BorderStyle <> BorderStyle.None Then
                ret.Height += 6
                ret.Width += 2
            Else
                ret.Height += 3
            End If
        Else
            ' With an empty client size, this returns only the non-client border size.
            ret += SizeFromClientSize(Size.Empty)
            ' if the label is sunken (has a border and padding), the preferred size is growing
            ' label_paint renders the rect by 1px on all sides
            If Me.BorderStyle = BorderStyle.Fixed3D Then
                ret += New Size(2, 2)
            End If
        End If
        Return ret
    End Function

#End Region 'Methods
End Class
