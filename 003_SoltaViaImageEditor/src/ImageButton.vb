' Implements a Windows Forms push button that paints its own image and text, and switches between
' a normal, hover and pressed image as mouse and keyboard input change its state. Each image comes
' either from an explicit Image property or from a shared ImageList, chosen by index or by key
' through small indexer objects. On every paint the button's current properties are copied into a
' fresh LayoutOptions, whose GetLayout call divides the client rectangle into border, face, field,
' image and text rectangles. A replaceable renderer then draws the chosen image and the text into
' those rectangles. Nested helper classes supply the alignment arithmetic, text format flags,
' disabled-image colour matrices and HLS colour maths that the layout and drawing depend on.
Imports System
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Collections.Specialized


''' <summary>
''' Mouse, keyboard, ellipsis and default-button state are kept as bit flags in _state. Every visual
''' change calls Invalidate, and OnPaint then works out the layout and the image again from the
''' current properties instead of keeping a cached result.
''' </summary>
Public Class ImageButton
    Inherits Control
    Implements IButtonControl
#Region "ToolTip"
    ''' <summary>
    ''' These style bits make the control double-buffered, repaint it fully on resize, let it take
    ''' focus, and allow a transparent BackColor. DisabledColor depends on the transparent case when
    ''' it walks up to a parent to find a visible colour.
    ''' </summary>
    Public Sub New()
        SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable Or ControlStyles.SupportsTransparentBackColor, True)
    End Sub

    ''' <summary>
    ''' The tooltip is the only resource this class owns. It is released only on an explicit
    ''' dispose, and the field is then cleared, so a second Dispose does nothing more.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso _textToolTip IsNot Nothing Then
            _textToolTip.Dispose()
            _textToolTip = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' A newly created button is 75 by 23 pixels until layout or the user resizes it.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultSize() As Size
        Get
            Return New Size(75, 23)
        End Get
    End Property

    ''' <summary>
    ''' Created lazily the first time AutoEllipsis is switched on. OnMouseEnter shows it when the
    ''' last paint found that the text does not fit, and OnMouseLeave hides it.
    ''' </summary>
    Private _textToolTip As ToolTip
    ''' <summary>
    ''' Control hides AutoSize from the designer, and these attributes expose and persist it again.
    ''' Turning it on switches AutoEllipsis off, because a button that grows to fit its text has
    ''' nothing to truncate. PerformLayout then lets the parent resize the button through
    ''' GetPreferredSize.
    ''' </summary>
    <BrowsableAttribute(True), EditorBrowsable(EditorBrowsableState.Always), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible)> _
    Public Overrides Property AutoSize() As Boolean
        Get
            Return MyBase.AutoSize
        End Get
        Set(ByVal value As Boolean)
            MyBase.AutoSize = value
            If value Then
                AutoEllipsis = False
            End If
            PerformLayout()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating whether the button should automatically
    ''' size itself to fit the text or respect the SizeMode property setting.
    ''' </summary>
    ''' <value>
    ''' AutoSizeMode.GrowOnly to ensure that the control is always large enough to fit
    ''' the text. AutoSizeMode.GrowAndShrink to fit the button to the text and
    ''' respect the MinimumSize and MaximumSize properties. The default is
    ''' AutoSizeMode.GrowOnly.
    ''' </value>
    <Category("Layout"), Localizable(True), DefaultValue(AutoSizeMode.GrowOnly), BrowsableAttribute(True)> _
    Public Property AutoSizeMode() As AutoSizeMode
        Get

            ' GetAutoSizeMode and SetAutoSizeMode are Control's protected accessors. This property
            ' only exposes them, and the setter skips the call when the mode is already the
            ' requested one.
            Return GetAutoSizeMode()
        End Get
        Set(ByVal value As AutoSizeMode)
            If GetAutoSizeMode() <> value Then
                SetAutoSizeMode(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Recomputed on every paint while AutoEllipsis is on: it is True when the client area is
    ''' smaller than the preferred size. CreateStringFormat and CreateTextFormatFlags receive it as
    ''' their ellipsis switch, so it decides both whether the text is trimmed and whether the
    ''' tooltip appears on hover.
    ''' </summary>
    Private _ShowToolTip As Boolean = False
    Friend Property ShowToolTip As Boolean
        Get
            Return _ShowToolTip
        End Get
        Set(ByVal value As Boolean)
            _ShowToolTip = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as bit 32 of _state. Turning it on also creates the tooltip, so later hover events
    ''' have one to show. Turning it off keeps the tooltip, and the next paint sets ShowToolTip to
    ''' False.
    ''' </summary>
    <Browsable(True), Category("Behavior"), DefaultValue(False), EditorBrowsable(EditorBrowsableState.Always)> _
    Public Property AutoEllipsis() As Boolean
        Get
            Return GetFlag(32)
        End Get
        Set(ByVal value As Boolean)
            If (AutoEllipsis <> value) Then
                SetFlag(32, value)
                If (value AndAlso _textToolTip Is Nothing) Then
                    _textToolTip = New ToolTip()
                End If
                Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the first opaque background found by walking from this control up through its
    ''' parents. Example: a transparent button on a transparent panel, on a form with a white
    ''' BackColor, yields white. If every ancestor is transparent, or there is no parent, the result
    ''' is SystemColors.Control. The renderer derives disabled text colour from this value.
    ''' </summary>
    Friend ReadOnly Property DisabledColor() As Color
        Get
            Dim backgroundColor As Color = BackColor
            If backgroundColor.A = 0 Then
                Dim control As Control = Parent
                While backgroundColor.A = 0
                    If control Is Nothing Then
                        Return SystemColors.Control

                    End If

                    backgroundColor = control.BackColor
                    control = control.Parent

                End While
            End If

            Return backgroundColor

        End Get
    End Property
#End Region

    ''' <summary>
    ''' CommonLayoutOptions reads this at the start of every layout pass. The setter does not
    ''' invalidate, so a change shows on the next repaint.
    ''' </summary>
    Private _TextImageRelation As TextImageRelation = TextImageRelation.ImageBeforeText
    <Category("Appearance"), DefaultValue(TextImageRelation.ImageBeforeText)> _
        Public Property TextImageRelation() As TextImageRelation
        Get
            Return _TextImageRelation
        End Get
        Set(ByVal value As TextImageRelation)
            _TextImageRelation = value
        End Set
    End Property

    ''' <summary>
    ''' Aligns the image inside the region LayoutTextAndImage gives it. Through ImageAlignToRelation
    ''' it also decides whether the image claims its preferred side when image and text share the
    ''' field.
    ''' </summary>
    Private _imageAlign As ContentAlignment = ContentAlignment.MiddleCenter
    <Category("Appearance"), Localizable(True), DefaultValue(ContentAlignment.MiddleCenter)> _
    Public Property ImageAlign() As ContentAlignment
        Get
            Return (_imageAlign)
        End Get
        Set(ByVal value As ContentAlignment)
            If (value <> ImageAlign) Then
                _imageAlign = value
                Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Aligns the text inside its region. Through TextAlignToRelation it can make the text, rather
    ''' than the image, claim its preferred side of the field when the image alignment expresses no
    ''' preference.
    ''' </summary>
    Private _textAlign As ContentAlignment = ContentAlignment.MiddleCenter
    <Category("Appearance"), Localizable(True), DefaultValue(ContentAlignment.MiddleCenter)> _
    Public Overridable Property TextAlign() As ContentAlignment
        Get
            Return (_textAlign)
        End Get
        Set(ByVal value As ContentAlignment)
            If (value <> _textAlign) Then
                _textAlign = value
                Invalidate()
            End If
        End Set
    End Property

#Region "Text"
    ''' <summary>
    ''' Builds a new GDI+ StringFormat on each call for the compatible-rendering path, so the caller
    ''' must dispose it. ShowToolTip is passed as the ellipsis switch, which adds character trimming
    ''' and a line limit.
    ''' </summary>
    Friend Overridable Function CreateStringFormat() As StringFormat
        Return ControlPaintHelper.CreateStringFormat(Me, TextAlign, ShowToolTip, UseMnemonic, ShowKeyboardCues)
    End Function

    ''' <summary>
    ''' Returns GDI flags for TextRenderer. Unlike CreateStringFormat, the alignment is mirrored by
    ''' RtlTranslateContent first, so with RightToLeft on a TopLeft alignment produces right-aligned
    ''' flags.
    ''' </summary>
    Friend Overridable Function CreateTextFormatFlags() As TextFormatFlags
        Return ControlPaintHelper.CreateTextFormatFlags(Me, RtlTranslateContent(TextAlign), ShowToolTip, UseMnemonic, ShowKeyboardCues)
    End Function

    ''' <summary>
    ''' True makes both painting and measuring use GDI+ (Graphics.DrawString and MeasureString);
    ''' False makes both use GDI through TextRenderer. Because each path measures with the same
    ''' engine it draws with, the preferred size matches the drawn text.
    ''' </summary>
    Private _useCompatibleTextRendering As Boolean = False
    <Category("Behavior"), DefaultValue(False)> _
    Public Property UseCompatibleTextRendering() As Boolean
        Get
            Return _useCompatibleTextRendering
        End Get
        Set(ByVal value As Boolean)
            _useCompatibleTextRendering = value
        End Set
    End Property
#End Region


#Region "ImageList"
    ''' <summary>
    ''' The shared source for the normal, hover and pressed images. All three indexers read this
    ''' field through their owner, so replacing the list retargets every one of them. The setter
    ''' raises ImageListChanged but does not request a repaint.
    ''' </summary>
    Private _ImageList As ImageList
    <Category("Appearance"), RefreshProperties(RefreshProperties.Repaint), DefaultValue(CType(Nothing, String))> _
    Public Property ImageList() As ImageList
        Get
            Return _ImageList
        End Get
        Set(ByVal value As ImageList)
            _ImageList = value
            OnImageListChanged(EventArgs.Empty)
        End Set
    End Property

    Public Event ImageListChanged As ImageListChangedEventHandler

    ''' <summary>
    ''' Override point for subclasses; calling the base raises ImageListChanged with this button as
    ''' sender.
    ''' </summary>
    Protected Overridable Sub OnImageListChanged(ByVal e As EventArgs)
        RaiseEvent ImageListChanged(Me, e)
    End Sub
#End Region


#Region "Image Indexer"
    ''' <summary>
    ''' Holds the index or key that selects the normal image from the list. The property creates it
    ''' on first read, so ImageIndex, ImageKey and Image always get an instance unless Nothing is
    ''' assigned explicitly.
    ''' </summary>
    Private _imageIndexer As ImageButtonImageIndexer


    Friend Property ImageIndexer() As ImageButtonImageIndexer
        Get
            If (_imageIndexer Is Nothing) Then
                _imageIndexer = New ImageButtonImageIndexer(Me)
            End If
            Return _imageIndexer
        End Get
        Set(ByVal Value As ImageButtonImageIndexer)
            _imageIndexer = Value
        End Set
    End Property


#Region "Image Index"
    ''' <summary>
    ''' The getter clamps a stored index past the end of the list to the last image. Example: index
    ''' 5 in a three-image list reads back as 2. With no ImageList set, the raw stored index is
    ''' returned.
    ''' </summary>
    <TypeConverter(GetType(ImageIndexConverter)), Category("Appearance"), Localizable(True), RefreshProperties(RefreshProperties.Repaint), DefaultValue(-1), _
        Editor("System.Windows.Forms.Design.ImageIndexEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))> _
Public Property ImageIndex() As Integer
        Get
            If (ImageIndexer Is Nothing) Then
                Return -1
            End If
            Dim index As Integer = ImageIndexer.Index
            If (ImageList IsNot Nothing AndAlso index >= ImageList.Images.Count) Then
                Return (ImageList.Images.Count - 1)
            End If
            Return index
        End Get


        Set(ByVal Value As Integer)
            ' A real index clears _image, because the Image getter only consults the list while
            ' _image is Nothing. Setting the indexer's Index also clears any key and puts the
            ' indexer into integer mode.
            If (ImageIndex <> Value) Then
                If (value <> -1) Then
                    _image = Nothing
                End If
                ImageIndexer.Index = Value
                Invalidate()
            End If
            ' ImageIndexChanged is raised even when the value did not change, including when the
            ' Image setter resets the index to -1.
            OnImageIndexChanged(EventArgs.Empty)
        End Set
    End Property

    Public Event ImageIndexChanged As ImageIndexChangedEventHandler

    Protected Overridable Sub OnImageIndexChanged(ByVal e As EventArgs)
        RaiseEvent ImageIndexChanged(Me, e)
    End Sub
#End Region

    Public Event ImageKeyChanged As ImageKeyChangedEventHandler

#Region "Image Key"
    ''' <summary>
    ''' Selecting by key puts the indexer into key mode and resets its index to -1. The key is
    ''' looked up in the list each time the image is read, so a key the list does not contain yields
    ''' no list image.
    ''' </summary>
    <TypeConverter(GetType(ImageKeyConverter)), Category("Appearance"), Localizable(True), RefreshProperties(RefreshProperties.Repaint), Editor("System.Windows.Forms.Design.ImageIndexEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor)), DefaultValue("")> _
    Public Property ImageKey() As String
        Get
            If (ImageIndexer IsNot Nothing) Then
                Return ImageIndexer.Key
            End If
            Return Nothing
        End Get
        Set(ByVal value As String)
            ' Any key change, including a change to the empty string, drops the explicit image so
            ' that the list lookup takes effect.
            If (ImageKey <> value) Then
                _image = Nothing
                ImageIndexer.Key = value
                Invalidate()
            End If
            OnImageKeyChanged(EventArgs.Empty)

        End Set
    End Property

    ''' <summary>
    ''' Override point; the base raises ImageKeyChanged after every assignment to ImageKey, whether
    ''' or not the key changed.
    ''' </summary>
    Protected Overridable Sub OnImageKeyChanged(ByVal e As EventArgs)
        RaiseEvent ImageKeyChanged(Me, e)
    End Sub
#End Region
#End Region


#Region "Image"
    ''' <summary>
    ''' The explicit image always wins. Without one, the indexer's ActualIndex selects from
    ''' ImageList, clamped to the last entry. Example: three images and index 7 give image 2. An
    ''' empty list clamps the index to -1, so the getter falls through and returns Nothing.
    ''' </summary>
    Private _image As Image = Nothing
    <Category("Appearance"), Description("Image"), Localizable(True)> _
    Public Property Image() As Image
        Get
            If (_image Is Nothing AndAlso ImageList IsNot Nothing) Then
                Dim index As Integer = ImageIndexer.ActualIndex
                If (index >= ImageList.Images.Count) Then
                    index = ImageList.Images.Count - 1
                End If
                If (index >= 0) Then
                    Return ImageList.Images(index)
                End If
            End If
            Return _image
        End Get
        Set(ByVal Value As Image)
            ' The new value is compared with the getter's result, so assigning the object already
            ' shown, even one taken from the list, does nothing. A non-null image resets
            ' ImageIndex to -1. Assigning Nothing keeps the index, so the list image shows again.
            If Not (Image Is Value) Then
                _image = Value
                If (value IsNot Nothing) Then
                    ImageIndex = -1
                End If
                Invalidate()
            End If
        End Set
    End Property

    Public Event ImageChanged As ImageChangedEventHandler

    ''' <summary>
    ''' Override point for subclasses; the base raises ImageChanged with this button as sender.
    ''' </summary>
    Protected Overridable Sub OnImageChanged(ByVal e As EventArgs)
        RaiseEvent ImageChanged(Me, e)
    End Sub
#End Region


#Region "ImageHover"
    ''' <summary>
    ''' Selects the hover image from the shared list by index or key. It is created on first read,
    ''' in the same way as the normal image's indexer.
    ''' </summary>
    Private _imageHoverIndexer As ImageButtonImageIndexer

    Friend Property ImageHoverIndexer() As ImageButtonImageIndexer
        Get
            If (_imageHoverIndexer Is Nothing) Then
                _imageHoverIndexer = New ImageButtonImageIndexer(Me)
            End If
            Return _imageHoverIndexer
        End Get
        Set(ByVal Value As ImageButtonImageIndexer)
            _imageHoverIndexer = Value
        End Set
    End Property

#Region "Image HoverIndex"
    ''' <summary>
    ''' Uses the same clamping rule as ImageIndex. Values below -1 are rejected with
    ''' ArgumentOutOfRangeException; its message is filled with the property name, the offending
    ''' value and the lower bound -1, in that order.
    ''' </summary>
    <TypeConverter(GetType(ImageIndexConverter)), DefaultValue(-1), Category("Appearance"), Localizable(True), RefreshProperties(RefreshProperties.Repaint), _
        Editor("System.Windows.Forms.Design.ImageIndexEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property ImageHoverIndex() As Integer
        Get
            If (ImageHoverIndexer Is Nothing) Then
                Return -1
            End If
            Dim index As Integer = ImageHoverIndexer.Index
            If (ImageList IsNot Nothing AndAlso index >= ImageList.Images.Count) Then
                Return (ImageList.Images.Count - 1)
            End If
            Return index
        End Get
        Set(ByVal Value As Integer)
            If (Value < -1) Then
                Throw New ArgumentOutOfRangeException("ImageHoverIndex", String.Format("Value of '{1}' is not valid for '{0}'. '{0}' must be greater than or equal to {2}.", "ImageHoverIndex", Value.ToString(System.Globalization.CultureInfo.CurrentCulture), -(1).ToString(System.Globalization.CultureInfo.CurrentCulture)))
            End If
            ' A real index clears the explicit hover image so that the list entry is used. Unlike
            ' ImageIndex, this setter raises no change event.
            If (ImageHoverIndex <> Value) Then
                If (Value <> -1) Then
                    _imageHover = Nothing
                End If
                ImageHoverIndexer.Index = Value
                Invalidate()
            End If
        End Set
    End Property
#End Region


#Region "Image HoverKey"
    ''' <summary>
    ''' A key selects the hover image from the list by name, and the indexer resets its index to -1
    ''' while a key is in use.
    ''' </summary>
    <TypeConverter(GetType(ImageKeyConverter)), DefaultValue(""), Category("Appearance"), Localizable(True), RefreshProperties(RefreshProperties.Repaint), _
            Editor("System.Windows.Forms.Design.ImageIndexEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))> _
Public Property ImageHoverKey() As String
        Get
            If (ImageHoverIndexer IsNot Nothing) Then
                Return ImageHoverIndexer.Key
            End If
            Return Nothing
        End Get
        Set(ByVal Value As String)
            ' Any key change drops the explicit hover image, so the list lookup decides what is
            ' shown while the pointer is over the button.
            If (ImageHoverKey <> Value) Then
                _imageHover = Nothing
                ImageHoverIndexer.Key = Value
                Invalidate()
            End If
        End Set
    End Property
#End Region
#End Region


#Region "ImageHover"
    ''' <summary>
    ''' GetImage shows this while the pointer is over the button and no pressed image applies. It is
    ''' resolved the same way as Image: the explicit image first, then the list.
    ''' </summary>
    Private _imageHover As Image
    <Category("Appearance"), Description("Hover image"), Localizable(True)> _
    Public Property ImageHover() As Image
        Get
            If (_imageHover Is Nothing AndAlso ImageList IsNot Nothing) Then
                Dim index As Integer = ImageHoverIndexer.ActualIndex
                If (index >= ImageList.Images.Count) Then
                    index = ImageList.Images.Count - 1
                End If
                If (index >= 0) Then
                    Return ImageList.Images(index)
                End If
            End If
            Return _imageHover
        End Get
        Set(ByVal Value As Image)
            ' A non-null hover image resets the hover index to -1. Assigning Nothing keeps the
            ' index, so the list's hover entry returns.
            If Not (ImageHover Is Value) Then
                _imageHover = Value
                If (Value IsNot Nothing) Then
                    ImageHoverIndex = -1
                End If
                Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Designer serialization calls a method named ShouldSerialize plus the property name. Here
    ''' ImageHover is persisted only when an explicit image was assigned, so a list image chosen by
    ''' index or key is not written out as a bitmap.
    ''' </summary>
    Private Function ShouldSerializeImageHover() As Boolean
        Return _imageHover IsNot Nothing

    End Function
#End Region


#Region "ImagePressed"

    ''' <summary>
    ''' Selects the pressed image from the shared list. It is created on first read, like the other
    ''' two indexers.
    ''' </summary>
    Private _imagePressedIndexer As ImageButtonImageIndexer

    Friend Property ImagePressedIndexer() As ImageButtonImageIndexer
        Get
            If (_imagePressedIndexer Is Nothing) Then
                _imagePressedIndexer = New ImageButtonImageIndexer(Me)
            End If
            Return _imagePressedIndexer
        End Get
        Set(ByVal Value As ImageButtonImageIndexer)
            _imagePressedIndexer = Value
        End Set
    End Property

#Region "ImagePressedIndex"
    ''' <summary>
    ''' Uses the same clamping rule as ImageIndex. Unlike ImageHoverIndex, this setter does not
    ''' check for values below -1, and it raises no change event.
    ''' </summary>
    <DefaultValue(-1), TypeConverter(GetType(ImageIndexConverter)), Category("Appearance"), Localizable(True), RefreshProperties(RefreshProperties.Repaint), _
        Editor("System.Windows.Forms.Design.ImageIndexEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property ImagePressedIndex() As Integer
        Get
            If (ImagePressedIndexer Is Nothing) Then
                Return -1
            End If
            Dim index As Integer = ImagePressedIndexer.Index
            If (ImageList IsNot Nothing AndAlso index >= ImageList.Images.Count) Then
                Return (ImageList.Images.Count - 1)
            End If
            Return index
        End Get
        Set(ByVal Value As Integer)
            ' A real index clears the explicit pressed image, so the Image-style getter falls back
            ' to the list entry.
            If (ImagePressedIndex <> Value) Then
                If (value <> -1) Then
                    _imagePressed = Nothing
                End If
                ImagePressedIndexer.Index = Value
                Invalidate()
            End If
        End Set
    End Property
#End Region

#Region "ImagePressedKey"
    <Category("Appearance"), TypeConverter(GetType(ImageKeyConverter)), Localizable(True), RefreshProperties(RefreshProperties.Repaint), DefaultValue(""), _
        Editor("System.Windows.Forms.Design.ImageIndexEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property ImagePressedKey() As String
        Get
            If ImagePressedIndexer IsNot Nothing Then
                Return ImagePressedIndexer.Key
            End If
            Return Nothing
        End Get
        Set(ByVal Value As String)
            ' Any key change drops the explicit pressed image, so the key lookup into ImageList
            ' takes effect.
            If ImagePressedKey <> Value Then
                _imagePressed = Nothing
                ImagePressedIndexer.Key = Value
                Invalidate()
            End If
        End Set
    End Property
#End Region

#End Region


#Region "ImagePressed"
    ''' <summary>
    ''' GetImage shows this while a left-button press is in progress. It is resolved as Image is:
    ''' the explicit image first, then the list entry chosen by index or key.
    ''' </summary>
    Private _imagePressed As Image
    <Localizable(True), Category("Appearance"), Description("Pressed image")> _
    Public Property ImagePressed() As Image
        Get
            If (_imagePressed Is Nothing AndAlso ImageList IsNot Nothing) Then
                Dim index As Integer = ImagePressedIndexer.ActualIndex
                If (index >= ImageList.Images.Count) Then
                    index = ImageList.Images.Count - 1
                End If
                If (index >= 0) Then
                    Return ImageList.Images(index)
                End If
            End If
            Return _imagePressed
        End Get
        Set(ByVal Value As Image)
            ' A non-null pressed image resets the pressed index to -1. Assigning Nothing keeps the
            ' index, so the list entry comes back.
            If Not (ImagePressed Is Value) Then
                _imagePressed = Value
                If (value IsNot Nothing) Then
                    ImagePressedIndex = -1
                End If
                Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Persists ImagePressed in the designer only when an explicit image was assigned, not when the
    ''' image comes from the list.
    ''' </summary>
    Private Function ShouldSerializeImagePressed() As Boolean
        Return _imagePressed IsNot Nothing
    End Function
#End Region


#Region "State"

    ''' <summary>
    ''' Bit flags: 1 means the pointer is over the button, 2 means it is held down with release
    ''' still inside the button, 4 means a left-button press is in progress, 32 is AutoEllipsis and
    ''' 64 is the default-button flag. Keeping all state in one integer lets GetFlag and SetFlag
    ''' serve every case.
    ''' </summary>
    Private _state As Integer

    ''' <summary>
    ''' True only when every bit of flag is set. Each caller in this class passes a single bit.
    ''' </summary>
    Private Function GetFlag(ByVal flag As Integer) As Boolean
        Return (_state And flag) = flag
    End Function

    ''' <summary>
    ''' ORs the bits in, or masks them out. Example: with _state 5 (over plus pressed), SetFlag(4,
    ''' False) leaves 1.
    ''' </summary>
    Private Sub SetFlag(ByVal flag As Integer, ByVal value As Boolean)
        If value Then
            _state = (_state Or flag)
        Else
            _state = (_state And Not flag)
        End If
    End Sub

    ''' <summary>
    ''' Set on mouse enter and cleared on mouse leave or when the button is disabled. GetImage uses
    ''' it to pick the hover image.
    ''' </summary>
    Friend ReadOnly Property MouseIsOver() As Boolean
        Get
            Return GetFlag(&H1)
        End Get
    End Property

    ''' <summary>
    ''' Bit 2 is set by a left press or by Space/Enter key down. It is cleared while a held mouse is
    ''' outside the client area, so it shows whether releasing now would be inside the button.
    ''' </summary>
    Friend ReadOnly Property MouseIsDown() As Boolean
        Get
            Return GetFlag(&H2)
        End Get
    End Property

    ''' <summary>
    ''' Bit 4 stays set for the whole left press, even while the pointer is dragged outside.
    ''' GetImage chooses the pressed image from this bit, so that image remains while dragging.
    ''' </summary>
    Friend ReadOnly Property MouseIsPressed() As Boolean
        Get
            Return GetFlag(&H4)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The order matters. The image is drawn first. ShowToolTip is updated next, because the text
    ''' format flags read it. The text comes after that, and the focus rectangle is drawn last, on
    ''' top. Every InternalLayout rectangle read reruns the layout from the current properties, so
    ''' there is no layout cache to invalidate.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' Advances an animated image, such as a GIF, to its current frame when it has been
        ' registered with ImageAnimator.
        ImageAnimator.UpdateFrames(Image)
        ' Picks the pressed, hover or normal image from the flags; see GetImage.
        Dim img As Image = GetImage()
        If (img IsNot Nothing) Then
            ' ImageRectangle is the layout's image bounds clipped to the field. The default
            ' renderer scales the image into exactly that rectangle.
            Renderer.DrawImage(e.Graphics, Me, img, InternalLayout.ImageRectangle)
        End If

        If (AutoEllipsis) Then
            Dim clientRect As Rectangle = ClientRectangle
            ' Measured with the current client size as the constraint. Preferred-size measuring
            ' turns word wrap off, so text that would only fit by wrapping counts as not fitting.
            ' That switches on the ellipsis and the hover tooltip.
            Dim preferredSize As Size = GetPreferredSize(New Size(clientRect.Width, clientRect.Height))
            ShowToolTip = clientRect.Width < preferredSize.Width OrElse clientRect.Height < preferredSize.Height
        Else
            ShowToolTip = False
        End If

        If UseCompatibleTextRendering Then
            Dim textRect As Rectangle = InternalLayout.TextRectangle
            ' The layout's StringFormat getter builds a new object on every read, so this one is
            ' disposed after the single draw.
            Using sf As StringFormat = InternalLayout.StringFormat
                Renderer.DrawText(e.Graphics, Me, Text, textRect, ForeColor, Font, sf)
            End Using

        Else
            ' GDI path. TextFormat comes from the options of the layout pass that the
            ' TextRectangle read just ran.
            Renderer.DrawText(e.Graphics, Me, Text, InternalLayout.TextRectangle, ForeColor, Font, InternalLayout.TextFormat)


        End If


        ' Paint the focus rectangle manually if the button is focused.
        If (Focused AndAlso ShowFocusCues) Then
            ' The focus cue is drawn around the whole client rectangle, not around the focus
            ' rectangle the layout computes.
            ControlPaint.DrawFocusRectangle(e.Graphics, ClientRectangle)

        End If
        MyBase.OnPaint(e)
    End Sub

#Region "Renderer"
    ''' <summary>
    ''' Created on first read of Renderer; see that property.
    ''' </summary>
    Private _renderer As ImageButtonRenderer

    ''' <summary>
    ''' Created on first use as FlatImageButtonRenderer, which adds nothing to the base drawing. It
    ''' is hidden from the designer, so renderers are assigned in code. Assigning one does not
    ''' request a repaint; it is used from the next paint onward.
    ''' </summary>
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Property Renderer() As ImageButtonRenderer
        Get
            If (_renderer Is Nothing) Then
                _renderer = New FlatImageButtonRenderer()
            End If
            Return _renderer
        End Get
        Set(ByVal Value As ImageButtonRenderer)
            If Not (_renderer Is Value) Then
                _renderer = Value
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Draws the image at its own size, positioned by CalcImageRenderBounds. When the button is
    ''' disabled, ControlPaint.DrawImageDisabled paints a grayed version against BackColor instead.
    ''' </summary>
    Protected Sub DrawImage(ByVal g As Graphics, ByVal image As Image, ByVal r As Rectangle, ByVal align As ContentAlignment)

        Dim bounds As Rectangle = CalcImageRenderBounds(image, r, align)
        If (Not Enabled) Then
            ControlPaint.DrawImageDisabled(g, image, bounds.X, bounds.Y, BackColor)
        Else
            g.DrawImage(image, bounds.X, bounds.Y, image.Width, image.Height)
        End If
    End Sub

#Region "InternalLayout"
    ''' <summary>
    ''' Created once per button by the InternalLayout property and then reused for the button's
    ''' lifetime.
    ''' </summary>
    Private _internalLayout As ImageButtonInternalLayout = Nothing

    ''' <summary>
    ''' The layout object is kept, but it stores no rectangles between calls: each read of its
    ''' LayoutData runs a fresh layout pass.
    ''' </summary>
    Friend ReadOnly Property InternalLayout() As ImageButtonInternalLayout
        Get
            If (_internalLayout Is Nothing) Then
                _internalLayout = CreateInternalLayout()
            End If
            Return _internalLayout
        End Get
    End Property

    ''' <summary>
    ''' Subclasses can override this factory to supply their own layout type; the property calls it
    ''' only once.
    ''' </summary>
    Friend Overridable Function CreateInternalLayout() As ImageButtonInternalLayout
        Return New ImageButtonInternalLayout(Me)
    End Function
#End Region


    ''' <summary>
    ''' everettButtonCompat chooses between two modes. Without it, drawing is clipped to the
    ''' intersection of the current clip, the area 4 pixels in from each edge, and the image bounds,
    ''' and the saved clip is restored in Finally even if drawing throws. With it, the bounds grow
    ''' by one pixel and start one pixel past imageStart, and no clip is set.
    ''' </summary>
    Private Sub DrawImageCore(ByVal graphics As Graphics, ByVal image As Image, ByVal imageBounds As Rectangle, ByVal imageStart As Point, ByVal layout As LayoutData)
        Dim saveClip As Region = graphics.Clip
        If Not layout.options.everettButtonCompat Then
            ' we need to paint inside the button
            Dim BUTTON_BORDER_SIZE As Integer = 4
            ' For a 75x23 button this inner rectangle is (4, 4, 67, 15).
            Dim buttonInside As New Rectangle(BUTTON_BORDER_SIZE, BUTTON_BORDER_SIZE, Width - (2 * BUTTON_BORDER_SIZE), Height - (2 * BUTTON_BORDER_SIZE))
            ' The current clip is cloned so the intersections do not change the region that is
            ' restored afterwards.
            Dim newClip As Region = saveClip.Clone
            newClip.Intersect(buttonInside)
            newClip.Intersect(imageBounds)
            graphics.Clip = newClip

        Else
            ' for compatibility with Everett, we need to paint darn close to the edge of the button, overwriting the border (even when it's flat style). 
            ' In the case of flat, the next compensated because there's a decoration there.
            imageBounds.Width += 1
            imageBounds.Height += 1
            imageBounds.X = imageStart.X + 1
            imageBounds.Y = imageStart.Y + 1
        End If

        Try

            If Not Enabled Then
                ' A disabled button gets the grayscale copy from ControlPaintHelper, drawn
                ' unscaled at the bounds' location.
                ControlPaintHelper.DrawImageDisabled(graphics, image, imageBounds, BackColor, True)
            Else
                graphics.DrawImage(image, imageBounds.X, imageBounds.Y, image.Width, image.Height)
            End If
        Finally
            If Not layout.options.everettButtonCompat Then
                graphics.Clip = saveClip
            End If
        End Try
    End Sub


#Region "Image"

    ''' <summary>
    ''' Priority: the pressed image while a left press is in progress, then the hover image while
    ''' the pointer is over, then the normal image. Each step falls through when it finds Nothing,
    ''' so a button with only Image set shows that image in every state.
    ''' </summary>
    Private Function GetImage() As Image

        Dim img As Image = Nothing
        If (MouseIsPressed) Then
            img = ImagePressed
        End If
        If (img Is Nothing AndAlso MouseIsOver) Then
            img = ImageHover
        End If
        If (img Is Nothing) Then
            img = Image

        End If

        Return img
    End Function


#End Region

#Region "ImageRender"
    ''' <summary>
    ''' Places an image of its own size inside r with a 2-pixel inset at the left and top and a
    ''' 4-pixel inset at the right and bottom. Example: a 16x16 image in (0, 0, 75, 23) lands at (2,
    ''' 2) for TopLeft, at (30, 4) for MiddleCenter and at (55, 3) for BottomRight.
    ''' </summary>
    Protected Function CalcImageRenderBounds(ByVal image As Image, ByVal r As Rectangle, ByVal align As ContentAlignment) As Rectangle

        Dim imageSize As Size = image.Size

        ' Figure out the image rectangle based on the alignment
        Dim adjustedX As Integer = r.X + 2
        Dim adjustedY As Integer = r.Y + 2

        ' Horizontal alignment
        If (align And ControlPaintHelper.AnyRightAlign) <> 0 Then
            ' Example: width 75 and image width 16 give x = 75 - 4 - 16 = 55.
            adjustedX = r.X + r.Width - 4 - imageSize.Width

        ElseIf (align And ControlPaintHelper.AnyCenterAlign) <> 0 Then
            ' VB's / produces a Double, and the conversion to Integer rounds halves to even, so
            ' (75 - 16) / 2 = 29.5 becomes 30.
            adjustedX = CType((r.X + (r.Width - imageSize.Width) / 2), Integer)
        End If

        ' Vertical alignment
        If (align And ControlPaintHelper.AnyBottomAlign) <> 0 Then
            ' Example: height 23 and image height 16 give y = 23 - 4 - 16 = 3.
            adjustedY = r.Y + r.Height - 4 - imageSize.Height

        ElseIf (align And ControlPaintHelper.AnyTopAlign) <> 0 Then
            ' Nothing to do; we already are correctly aligned
            adjustedY = r.Y + 2

        Else
            ' MiddleAlign
            adjustedY = CType((r.Y + (r.Height - imageSize.Height) / 2), Integer)
        End If

        ' The size is always the image's own size; only the position depends on the alignment.
        Return New Rectangle(adjustedX, adjustedY, imageSize.Width, imageSize.Height)
    End Function
#End Region


#Region "GetPreferredSize"
''' <summary>
''' A zero constraint on either axis means unbounded. Padding is removed before the internal layout
''' measures and added back afterwards, so the layout sees only the content area. Example: Padding
''' of 3 on every side adds 6 to each dimension of the result.
''' </summary>
Public Overrides Function GetPreferredSize(ByVal constrainingSize As System.Drawing.Size) As System.Drawing.Size
    ' The parent's layout engine passes 0 for an axis that has no limit, and Integer.MaxValue
    ' stands in for that limit here.
    constrainingSize = LayoutUtils.ConvertZeroToUnbounded(constrainingSize)


    Dim internalBorder As Integer = 0

    Dim oldResize As Boolean = False

    Dim oldOptions As LayoutOptions

    Dim useNewLayout As Boolean = True

    oldOptions = InternalLayout.LayoutData.options

    oldOptions.borderSize = internalBorder + (If(useNewLayout, 1, 0))
    oldOptions.paddingSize = (If(useNewLayout, 1, 2))
    oldOptions.focusOddEvenFixup = False
    oldOptions.textOffset = Not oldResize
    oldOptions.shadowedText = SystemInformation.HighContrast
    Dim constrainingSizeExcludingPadding As Size = constrainingSize - Me.Padding.Size
    Dim buttonPreferredSize As Size = Me.InternalLayout.GetPreferredSize(constrainingSizeExcludingPadding)

    ' Adding Padding back restores the outer size. With zero padding, the value from the internal
    ' layout is returned unchanged.
    Return buttonPreferredSize + Me.Padding.Size

End Function

    ''' <summary>
    ''' Sums the image and text along the axis they share and takes the larger of the two on the
    ''' other axis, then adds a 2-pixel border. Example: ImageBeforeText with a 16x16 image and text
    ''' measuring 40x13 gives 56 by 16, which becomes 58x18.
    ''' </summary>
    Private Function GetPreferredSizeCore(ByVal proposedSize As Size) As Size

        ' Subtract Border and Padding from proposedSize
        Dim borderPaddingSize As Integer = 0
        borderPaddingSize += (2)

        Dim internalBorderAndPadding As New Size(borderPaddingSize, borderPaddingSize)

        ' The border is removed first, so the text is measured against the space actually left
        ' inside it.
        proposedSize -= internalBorderAndPadding

        ' Subtract Image from proposedSize  
        Dim imagePaddingSize As Integer = 0 ' Consistent padding is built into the preferred size of the image, so there's no need to add padding.
        Dim imagePadding As Size = New Size(imagePaddingSize * 2, imagePaddingSize * 2)
        Dim imageSize As Size
        

        ' Uses the resolved normal image, explicit or from the list. The hover and pressed images
        ' do not affect the measured size.
        imageSize = If(Image Is Nothing, Size.Empty, Image.Size)


        ' Only if there's ever an image should we include the padding.
        If (imageSize <> Size.Empty) Then
            imageSize = imageSize + imagePadding
        End If

        proposedSize -= imagePadding

        ' True for the side-by-side relations, where widths add and heights are compared. The
        ' other relations stack vertically.
        Dim stackedLayout As Boolean = (TextImageRelation And (TextImageRelation.ImageBeforeText Or TextImageRelation.TextBeforeImage)) <> 0

        If (stackedLayout) Then
            ' Side by side, the image's width is taken from the text's available width before the
            ' text is measured.
            proposedSize.Width -= imageSize.Width
        Else
            ' Stacked, the image's height is taken from the text's available height before the
            ' text is measured.
            proposedSize.Height -= imageSize.Height

        End If

        ' Get text size if there is any text
        Dim textSize As Size = Size.Empty

        ' Empty or missing text measures as Size.Empty, so a button with only an image is sized by
        ' the image alone.
        If (Not String.IsNullOrEmpty(Me.Text)) Then
            Try

                textSize = GetTextSize(proposedSize) + imagePadding

            Finally

            End Try
        End If

        ' Figure out the final size
        If (stackedLayout) Then
            ' Side by side: widths add and the taller of the two sets the height.
            proposedSize.Width = imageSize.Width + textSize.Width
            proposedSize.Height = Math.Max(imageSize.Height, textSize.Height)
        Else
            ' Stacked: heights add and the wider of the two sets the width.
            proposedSize.Width = Math.Max(imageSize.Width, textSize.Width)
            proposedSize.Height = imageSize.Height + textSize.Height
        End If

        proposedSize += internalBorderAndPadding
        Return proposedSize
    End Function


    ''' <summary>
    ''' Measures Text with the same engine that paints it, so measured and drawn widths agree.
    ''' </summary>
    Protected Overridable Function GetTextSize(ByVal proposedSize As Size) As Size
        Dim textDoesNotHaveTrailingSpace As Boolean = False
        If textDoesNotHaveTrailingSpace Then
            proposedSize = New Size(proposedSize.Width, proposedSize.Height)

        End If
        Dim textSize As Size = Size.Empty
        ' GDI+ path: a temporary Graphics and StringFormat are created and disposed around the
        ' measurement. Size.Ceiling rounds fractional widths up, so the text is not clipped by a
        ' partial pixel.
        If UseCompatibleTextRendering Then
            Using g As Graphics = Me.CreateGraphics()
                Using f As StringFormat = CreateStringFormat()
                    textSize = Size.Ceiling(g.MeasureString(Me.Text, Me.Font, New SizeF(proposedSize.Width, proposedSize.Height), f))
                End Using
            End Using
        Else
            If Not String.IsNullOrEmpty(Me.Text) Then
                ' The GDI flags include WordBreak, so text wider than the proposed width is
                ' measured as wrapped lines.
                textSize = TextRenderer.MeasureText(Me.Text, Me.Font, proposedSize, CreateTextFormatFlags())
            End If

        End If

        If textDoesNotHaveTrailingSpace Then
            textSize = New Size(textSize.Width, textSize.Height)
        End If

        Return textSize

    End Function

    ''' <summary>
    ''' A zero in MaximumSize means no limit on that axis. The minimum is applied after the maximum,
    ''' so it wins when the two conflict. Example: proposed 200x10 with MaximumSize 150x0 and
    ''' MinimumSize 0x23 gives 150x23.
    ''' </summary>
    Protected Function ApplySizeConstraints(ByVal proposedSize As Size) As Size
        Dim min As Size = MinimumSize
        Dim max As Size = MaximumSize

        ' With neither limit set, the proposed size is returned untouched.
        If max <> Size.Empty OrElse _
            min <> Size.Empty Then

            If max.Width = 0 Then
                max.Width = Integer.MaxValue
            End If
            If max.Height = 0 Then
                max.Height = Integer.MaxValue
            End If


            proposedSize.Width = Math.Min(proposedSize.Width, max.Width)
            proposedSize.Height = Math.Min(proposedSize.Height, max.Height)
            proposedSize.Width = Math.Max(proposedSize.Width, min.Width)
            proposedSize.Height = Math.Max(proposedSize.Height, min.Height)
        End If

        Return proposedSize
    End Function
#End Region

#Region "Implement IButtonControl"
    ''' <summary>
    ''' Part of IButtonControl. This class only stores the value and raises DialogResultChanged; it
    ''' does not pass the value to a form itself.
    ''' </summary>
    Public Property DialogResult() As System.Windows.Forms.DialogResult Implements System.Windows.Forms.IButtonControl.DialogResult
        Get
            Return _DialogResult
        End Get
        Set(ByVal value As DialogResult)
            _DialogResult = value
            OnDialogResultChanged(EventArgs.Empty)
        End Set
    End Property
    Private _DialogResult As DialogResult
    Public Event DialogResultChanged As DialogResultChangedEventHandler
    ''' <summary>
    ''' Override point; the base raises DialogResultChanged after every assignment, even of the same
    ''' value.
    ''' </summary>
    Protected Overridable Sub OnDialogResultChanged(ByVal e As EventArgs)
        RaiseEvent DialogResultChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Bit 64 of _state. The layout reads it through CommonLayoutOptions to reserve an extra border
    ''' pixel. A repaint is requested only after a window handle exists, because before that there
    ''' is nothing to repaint.
    ''' </summary>
    Protected Friend Property IsDefault() As Boolean
        Get
            Return GetFlag(64)
        End Get
        Set(ByVal value As Boolean)
            If GetFlag(64) <> value Then
                SetFlag(64, value)
                If IsHandleCreated Then
                    Invalidate()
                End If

            End If

        End Set
    End Property

    ''' <summary>
    ''' IButtonControl calls this when the button becomes or stops being the form's default button;
    ''' it only updates IsDefault.
    ''' </summary>
    Public Sub NotifyDefault(ByVal value As Boolean) Implements System.Windows.Forms.IButtonControl.NotifyDefault
        IsDefault = value
    End Sub

    ''' <summary>
    ''' Raises Click through OnClick. ProcessMnemonic reaches the click through this method; the
    ''' Enter/Space key path calls OnClick directly.
    ''' </summary>
    Public Sub PerformClick() Implements System.Windows.Forms.IButtonControl.PerformClick
        OnClick(EventArgs.Empty)
    End Sub
#End Region

    ''' <summary>
    ''' When True, an '&amp;' in Text marks an Alt-key shortcut and is hidden or underlined when
    ''' drawn. When False, the text formats are built to show '&amp;' literally.
    ''' </summary>
    <Category("Appearance"), DefaultValue(True)> _
   Public Property UseMnemonic() As Boolean
        Get
            Return _useMnemonic
        End Get
        Set(ByVal value As Boolean)
            _useMnemonic = value
            Invalidate()
        End Set
    End Property
    Private _useMnemonic As Boolean = True

    ''' <summary>
    ''' The UIPermission LinkDemand requires the immediate caller to hold the all-windows UI
    ''' permission under code access security.
    ''' </summary>
    <System.Security.Permissions.UIPermission(System.Security.Permissions.SecurityAction.LinkDemand, Window:=System.Security.Permissions.UIPermissionWindow.AllWindows)> _
    Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
        ' Control.IsMnemonic matches charCode against the character after a single '&' in Text.
        ' Example: with "&Open", pressing Alt+O clicks the button and reports the key as handled.
        If UseMnemonic AndAlso Control.IsMnemonic(charCode, Me.Text) Then
            PerformClick()
            Return True
        End If
        Return MyBase.ProcessMnemonic(charCode)
    End Function


    ''' <summary>
    ''' Removes each '&amp;' and keeps the character after it. "&amp;Save" becomes "Save", "Fish
    ''' &amp;&amp; Chips" becomes "Fish &amp; Chips", and a trailing "&amp;" disappears. The result
    ''' is the text shown in the hover tooltip.
    ''' </summary>
    Private Function TextWithoutMnemonics(ByVal text As String) As String
        If text Is Nothing Then
            Return text
        End If

        Dim index As Integer = text.IndexOf("&"c)
        If index = -1 Then
            Return text
        Else
            ' Everything before the first '&' is copied as a whole, and the loop then starts on
            ' that '&'.
            Dim result As New System.Text.StringBuilder(text.Substring(0, index))
            While index < text.Length
                If (text.Chars(index) = "&"c) Then

                    ' Skipping past the '&' means the next character is copied literally, even
                    ' when that character is another '&'.
                    index += 1
                End If

                If index < text.Length Then
                    result.Append(text.Chars(index))
                End If
                index += 1
            End While
            Return result.ToString()
        End If

    End Function


#Region "Inherited Events"
    ''' <summary>
    ''' A text change affects layout and ellipsis state, so the whole control is repainted.
    ''' </summary>
    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
        Invalidate()
    End Sub

    ''' <summary>
    ''' A new font changes the measured text size, and therefore the layout.
    ''' </summary>
    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        MyBase.OnFontChanged(e)
        Invalidate()

    End Sub

    Protected Overrides Sub OnForeColorChanged(ByVal e As EventArgs)
        MyBase.OnForeColorChanged(e)
        Invalidate()
    End Sub

    ''' <summary>
    ''' Background changes affect the disabled image blend and the disabled text colour.
    ''' </summary>
    Protected Overrides Sub OnBackColorChanged(ByVal e As EventArgs)

        MyBase.OnBackColorChanged(e)

        Invalidate()

    End Sub

    ''' <summary>
    ''' Bits 1 and 2 are cleared only when the button becomes disabled; enabling it leaves the flags
    ''' as they are.
    ''' </summary>
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)

        MyBase.OnEnabledChanged(e)

        ' Disabled affects both Hover and Pressed - clear
        ' both state bits.
        If Not Enabled Then

            SetFlag(2, False)
            SetFlag(1, False)
            Invalidate()

        End If
    End Sub

    ''' <summary>
    ''' Marks the pointer as over and repaints for the hover image. The tooltip is shown only
    ''' outside the designer, and only when the last paint found the text truncated.
    ''' </summary>
    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)

        SetFlag(1, True)
        Invalidate()

        If Not DesignMode AndAlso AutoEllipsis AndAlso ShowToolTip AndAlso _textToolTip IsNot Nothing Then
            ' The tooltip shows the text without mnemonic ampersands, the way the user reads it.
            _textToolTip.Show(TextWithoutMnemonics(Text), Me)
        End If
        MyBase.OnMouseEnter(e)
    End Sub

    ''' <summary>
    ''' Clears the over bit and hides the tooltip, then repaints so the normal image replaces the
    ''' hover image.
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        SetFlag(1, False)
        If _textToolTip IsNot Nothing Then
            _textToolTip.Hide(Me)

        End If
        Invalidate()
        GC.Collect()
        MyBase.OnMouseLeave(e)
    End Sub


    ''' <summary>
    ''' Runs only while a mouse button is held and a left press is in progress (bit 4). Bit 2 then
    ''' follows whether the pointer is inside the client area, and a repaint is requested only when
    ''' bit 2 actually changes.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button <> Windows.Forms.MouseButtons.None Then
            If GetFlag(4) Then
                If Not ClientRectangle.Contains(e.X, e.Y) Then
                    If GetFlag(2) Then
                        SetFlag(2, False)
                        Invalidate()
                    End If
                Else

                    If Not GetFlag(2) Then
                        SetFlag(2, True)
                        Invalidate()
                    End If
                End If
            End If
        End If
        MyBase.OnMouseMove(e)
    End Sub

    ''' <summary>
    ''' Only the left button starts a press: bit 2 (held inside) and bit 4 (press in progress) are
    ''' both set, and the pressed image appears on the repaint.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        If (e.Button = MouseButtons.Left) Then
            SetFlag(2, True)
            SetFlag(4, True)
            Invalidate()

        End If
        MyBase.OnMouseDown(e)
    End Sub

    ''' <summary>
    ''' Releasing the left button ends the press, whether or not the pointer is still inside.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        If (e.Button = MouseButtons.Left) Then
            SetFlag(2, False)
            SetFlag(4, False)
            Invalidate()
        End If
        MyBase.OnMouseUp(e)
    End Sub

    ''' <summary>
    ''' Space or Enter arms a keyboard click by setting bit 2 and marks the key handled. No repaint
    ''' is requested, and the pressed image is not used, because bit 4 is not set.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        If (e.KeyData = Keys.Space Or e.KeyData = Keys.Enter) Then
            If (Not GetFlag(2)) Then
                SetFlag(2, True)
            End If
            e.Handled = True
        End If

        MyBase.OnKeyDown(e)
    End Sub

    ''' <summary>
    ''' Releasing any key while bit 2 is set clears both press bits. The click is raised only when
    ''' the released key is Enter or Space.
    ''' </summary>
    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)

        If (GetFlag(2)) Then

            SetFlag(4, False)
            SetFlag(2, False)

            If (e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Space) Then
                OnClick(EventArgs.Empty)
            End If

            e.Handled = True
        End If
        MyBase.OnKeyUp(e)
    End Sub

    ''' <summary>
    ''' Repaints so the focus rectangle appears.
    ''' </summary>
    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        MyBase.OnGotFocus(e)
        Invalidate()
    End Sub

    ''' <summary>
    ''' Clearing bit 2 disarms a keyboard press, so a later key-up reaching this button does not
    ''' click.
    ''' </summary>
    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        MyBase.OnLostFocus(e)
        SetFlag(2, False)
        Invalidate()
    End Sub
#End Region

#Region "Renderer"
    ''' <summary>
    ''' The default renderer. It adds nothing, so all drawing uses the base class behaviour.
    ''' </summary>
    Public Class FlatImageButtonRenderer
        Inherits ImageButtonRenderer

    End Class

    ''' <summary>
    ''' Base class for drawing the button's image and text. Each Draw method first passes the call
    ''' to RendererOverride when a subclass returns one, so one renderer can forward everything to
    ''' another instance. Otherwise it draws with the disabled-state handling below.
    ''' </summary>
    Public MustInherit Class ImageButtonRenderer
        ''' <summary>
        ''' Shared by all renderers; built on the first read of DisabledImageColorMatrix.
        ''' </summary>
        Private Shared _disabledImageColorMatrix As System.Drawing.Imaging.ColorMatrix

        ''' <summary>
        ''' Created on the first use of the Events property.
        ''' </summary>
        Private _events As System.ComponentModel.EventHandlerList
        Private _isAutoGenerated As Boolean

        ''' <summary>
        ''' Built once, as the product of the luminosity matrix and mtx from MultiplyColorMatrix.
        ''' With that argument order, a pixel goes through mtx first and then through the luminosity
        ''' matrix.
        ''' </summary>
        Private Shared ReadOnly Property DisabledImageColorMatrix() As Drawing.Imaging.ColorMatrix
            Get
                If (_disabledImageColorMatrix Is Nothing) Then

                    ' constants
                    Const empty As Single = 0.0F
                    Const identity As Single = 1.0F

                    ' Grayscale algorithm: (percentages of full saturation for each color)
                    '	min(100, (Red * 38% + Green * 38% + Blue * 38%) + 15%) = Gray
                    Dim grayscale As Single() = New Single(4) {0.2125F, 0.2125F, 0.2125F, empty, empty}
                    Dim scale As Single() = New Single(4) {0.2577F, 0.2577F, 0.2577F, empty, empty}
                    Dim shift As Single() = New Single(4) {0.0361F, 0.0361F, 0.0361F, empty, empty}
                    Dim opacity As Single() = New Single(4) {empty, empty, empty, identity, empty}
                    Dim adjustWarm As Single() = New Single(4) {0.38F, 0.38F, 0.38F, empty, identity}
                    ' The five arrays become the rows of a 5x5 matrix, the shape ColorMatrix
                    ' requires: four channel rows plus a translation row.
                    Dim mtx As Single()() = {grayscale, scale, shift, opacity, adjustWarm}

                    ' Grayscale matrix - to compute the luminosity
                    Dim luminosityMatrix As Single()() = {New Single() {identity, empty, empty, empty, empty}, New Single() {empty, identity, empty, empty, empty}, New Single() {empty, empty, identity, empty, empty}, New Single() {empty, empty, empty, 0.7F, empty}, New Single() {empty, empty, empty, empty, empty}}

                    ' Overall matrix to apply...
                    _disabledImageColorMatrix = ControlPaintHelper.MultiplyColorMatrix(luminosityMatrix, mtx)
                End If

                Return _disabledImageColorMatrix
            End Get
        End Property

        ''' <summary>
        ''' Created on first access, so a renderer that never registers a handler never allocates
        ''' the list.
        ''' </summary>
        Private ReadOnly Property Events() As System.ComponentModel.EventHandlerList
            Get
                If _events Is Nothing Then
                    _events = New System.ComponentModel.EventHandlerList()
                End If
                Return _events
            End Get
        End Property

        ''' <summary>
        ''' Set only through the Friend constructor; the parameterless constructor leaves it False.
        ''' </summary>
        Friend ReadOnly Property IsAutoGenerated() As Boolean
            Get
                Return _isAutoGenerated
            End Get
        End Property

        Protected Sub New()
        End Sub

        Friend Sub New(ByVal isAutoGenerated As Boolean)
            Me._isAutoGenerated = isAutoGenerated
        End Sub

        ''' <summary>
        ''' Nothing in the base class. A subclass that returns another renderer here has every
        ''' DrawImage and DrawText call forwarded to that renderer.
        ''' </summary>
        Friend Overridable ReadOnly Property RendererOverride() As ImageButtonRenderer
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Stores a handler in the lazily created list under the given key. The Demand attribute
        ''' requires every caller on the stack to hold the all-windows UI permission.
        ''' </summary>
        <Security.Permissions.UIPermission(Security.Permissions.SecurityAction.Demand, Window:=Security.Permissions.UIPermissionWindow.AllWindows)> _
        Private Sub [AddHandler](ByVal key As Object, ByVal value As [Delegate])
            Events.AddHandler(key, value)
        End Sub

        <Security.Permissions.UIPermission(Security.Permissions.SecurityAction.Demand, Window:=Security.Permissions.UIPermissionWindow.AllWindows)> _
        Private Sub [RemoveHandler](ByVal key As Object, ByVal value As [Delegate])
            Events.RemoveHandler(key, value)
        End Sub

        ''' <summary>
        ''' Returns a new bitmap that the caller owns and must dispose. The source is drawn pixel
        ''' for pixel through the shared disabled colour matrix into a bitmap of the same size.
        ''' </summary>
        Public Overloads Shared Function CreateDisabledImage(ByVal normalImage As Image) As Image
            Dim disabledImageAttr As System.Drawing.Imaging.ImageAttributes = New System.Drawing.Imaging.ImageAttributes
            disabledImageAttr.ClearColorKey()
            ' The colour matrix turns each drawn pixel into its disabled tone while the source is
            ' copied.
            disabledImageAttr.SetColorMatrix(DisabledImageColorMatrix)

            ' create new disabled Image
            Dim imageSize As Size = normalImage.Size
            ' The new bitmap uses Bitmap's default pixel format, not the source image's format.
            Dim disabledImage As Bitmap = New Bitmap(imageSize.Width, imageSize.Height)
            Dim disabledImageGraphics As Graphics = Graphics.FromImage(disabledImage)
            disabledImageGraphics.DrawImage(normalImage, New Rectangle(0, 0, imageSize.Width, imageSize.Height), 0, 0, imageSize.Width, imageSize.Height, GraphicsUnit.Pixel, disabledImageAttr)

            ' cleanup
            disabledImageGraphics.Dispose()

            Return disabledImage
        End Function

        ''' <summary>
        ''' Draws nothing when the rectangle is empty or there is no image. For a disabled button,
        ''' ToolStripRenderer.CreateDisabledImage makes a grayed copy, which is disposed right after
        ''' drawing; the caller's image is never disposed. The image is scaled to fill
        ''' imageRectangle.
        ''' </summary>
        Public Overridable Sub DrawImage(ByVal g As System.Drawing.Graphics, ByVal button As ImageButton, ByVal image As System.Drawing.Image, ByVal imageRectangle As System.Drawing.Rectangle)
            If RendererOverride IsNot Nothing Then
                RendererOverride.DrawImage(g, button, image, imageRectangle)
                Return
            End If

            If (imageRectangle <> Rectangle.Empty) AndAlso (image IsNot Nothing) Then
                Dim needToDisposeImage As Boolean = False

                If (Not button.Enabled) Then
                    image = ToolStripRenderer.CreateDisabledImage(image)
                    needToDisposeImage = True
                End If

                g.DrawImage(image, imageRectangle)

                ' Cleanup any copy of our original image that we might have made
                If needToDisposeImage Then
                    image.Dispose()
                End If
            End If

        End Sub

        ''' <summary>
        ''' The GDI text path. A disabled button's colour is recomputed against its background, and
        ''' the text is drawn with TextRenderer using the given format flags.
        ''' </summary>
        Public Overridable Sub DrawText(ByVal g As Graphics, ByVal button As ImageButton, ByVal text As String, ByVal textRectangle As Rectangle, ByVal textColor As Color, ByVal textFont As Font, ByVal textFormat As TextFormatFlags)
            If RendererOverride IsNot Nothing Then
                RendererOverride.DrawText(g, button, text, textRectangle, textColor, textFont, textFormat)
                Return
            End If

            Dim direction As ToolStripTextDirection = ToolStripTextDirection.Horizontal
            ' A disabled button derives its colour from DisabledColor unless that is empty, in which
            ' case the colour is derived from BackColor.
            If Not Button.Enabled Then
                If button.DisabledColor.IsEmpty Then

                    If button.BackColor = Color.Transparent Then
                        textColor = SystemColors.GrayText
                    End If
                    ' DisabledTextColor returns SystemColors.ControlDark unless the background is
                    ' darker than SystemColors.Control, and in that case returns a darkened
                    ' version of the background.
                    textColor = ControlPaintHelper.DisabledTextColor(Button.BackColor)

                Else
                    ' Uses the first opaque ancestor's colour, so a transparent button gets
                    ' disabled text that stands out against what is actually behind it.
                    textColor = ControlPaintHelper.DisabledTextColor(Button.DisabledColor)
                End If
            End If
            ' When the direction is not horizontal, the text is drawn into a bitmap with its width
            ' and height swapped. The bitmap is then rotated 90 or 270 degrees and stretched into
            ' textRectangle.
            If direction <> ToolStripTextDirection.Horizontal AndAlso textRectangle.Width > 0 AndAlso textRectangle.Height > 0 Then
                Dim flippedSize As Size = LayoutUtils.FlipSize(textRectangle.Size)
                Using tempBmp As New Bitmap(flippedSize.Width, flippedSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppPArgb)
                    Using tempG As Graphics = Graphics.FromImage(tempBmp)
                        tempG.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
                        TextRenderer.DrawText(tempG, text, textFont, New Rectangle(Point.Empty, flippedSize), textColor, textFormat)
                        tempBmp.RotateFlip(If(direction = ToolStripTextDirection.Vertical90, RotateFlipType.Rotate90FlipNone, RotateFlipType.Rotate270FlipNone))
                        g.DrawImage(tempBmp, textRectangle)
                    End Using
                End Using
            Else
                TextRenderer.DrawText(g, text, textFont, textRectangle, textColor, textFormat)

            End If
        End Sub

        ''' <summary>
        ''' The GDI+ text path, used when UseCompatibleTextRendering is on. Unlike the GDI overload,
        ''' a non-empty DisabledColor is used as the text colour directly, and disabled text goes
        ''' through ControlPaint.DrawStringDisabled instead of a plain brush.
        ''' </summary>
        Public Overridable Sub DrawText(ByVal g As Graphics, ByVal button As ImageButton, ByVal text As String, ByVal textRectangle As Rectangle, ByVal textColor As Color, ByVal textFont As Font, ByVal format As StringFormat)
            If RendererOverride IsNot Nothing Then
                RendererOverride.DrawText(g, button, text, textRectangle, textColor, textFont, format)
                Return
            End If

            Dim direction As ToolStripTextDirection = ToolStripTextDirection.Horizontal
            If Not Button.Enabled Then
                If button.DisabledColor.IsEmpty Then

                    If button.BackColor = Color.Transparent Then
                        textColor = SystemColors.GrayText
                    End If
                    textColor = ControlPaintHelper.DisabledTextColor(Button.BackColor)

                Else
                    textColor = Button.DisabledColor
                End If
            End If
            If direction <> ToolStripTextDirection.Horizontal AndAlso textRectangle.Width > 0 AndAlso textRectangle.Height > 0 Then
                Dim flippedSize As Size = LayoutUtils.FlipSize(textRectangle.Size)
                Using tempBmp As New Bitmap(flippedSize.Width, flippedSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppPArgb)
                    Using tempG As Graphics = Graphics.FromImage(tempBmp)
                        tempG.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
                        If Button.Enabled Then
                            ' A solid brush is created for this one draw and disposed straight
                            ' afterwards.
                            Using b As Brush = New SolidBrush(textColor)
                                g.DrawString(text, textFont, b, New Rectangle(Point.Empty, flippedSize), format)
                            End Using
                        Else
                            ControlPaint.DrawStringDisabled(g, text, textFont, textColor, New Rectangle(Point.Empty, flippedSize), format)
                        End If
                        tempBmp.RotateFlip(If(direction = ToolStripTextDirection.Vertical90, RotateFlipType.Rotate90FlipNone, RotateFlipType.Rotate270FlipNone))
                        g.DrawImage(tempBmp, textRectangle)
                    End Using
                End Using
            Else
                ' Horizontal path: enabled text uses an ordinary brush, and disabled text uses
                ' ControlPaint.DrawStringDisabled with the computed colour.
                If button.Enabled Then
                    Using b As Brush = New SolidBrush(textColor)
                        g.DrawString(text, textFont, b, textRectangle, format)
                    End Using
                Else
                    ControlPaint.DrawStringDisabled(g, text, textFont, textColor, textRectangle, format)

                End If
            End If
        End Sub


    End Class

#End Region


#Region "Layout"
    Partial Friend Class ImageButtonInternalLayout


        Private Const BORDER_HEIGHT As Integer = 3
        Private Const BORDER_WIDTH As Integer = 2

        ''' <summary>
        ''' The button whose properties every layout pass reads. The constructor rejects Nothing.
        ''' </summary>
        Private _owner As ImageButton
        ''' <summary>
        ''' Replaced on every LayoutData read. It holds the rectangles of the most recent pass.
        ''' </summary>
        Private _layoutData As LayoutData
        ''' <summary>
        ''' The options of the latest pass. TextFormat, StringFormat and GetPreferredSize read them,
        ''' and fall back to fresh options when no pass has run yet.
        ''' </summary>
        Private _currentLayoutOptions As ImageButtonLayoutOptions
        ''' <summary>
        ''' The value most recently returned by GetPreferredSize.
        ''' </summary>
        Private _lastPreferredSize As Size = LayoutUtils.InvalidSize

        Protected Overridable ReadOnly Property Owner() As ImageButton
            Get
                Return _owner
            End Get
        End Property

        ''' <summary>
        ''' Always reruns the layout before returning, so each read reflects the owner's properties
        ''' at that moment. Reading several rectangles during one paint repeats the whole pass for
        ''' each read.
        ''' </summary>
        Friend ReadOnly Property LayoutData() As LayoutData
            Get
                EnsureLayout()
                Return _layoutData

            End Get
        End Property

        ''' <summary>
        ''' The field: the face inside the inner padding, minus any check strip.
        ''' </summary>
        Public Overridable ReadOnly Property ContentRectangle() As Rectangle
            Get
                Return LayoutData.field

            End Get
        End Property

        ''' <summary>
        ''' imageBounds can extend past the field, for example a 32x32 image in a 75x23 button.
        ''' Intersecting with the field trims it to the part inside the border and padding.
        ''' </summary>
        Public Overridable ReadOnly Property ImageRectangle() As Rectangle
            Get
                Dim displayRectangle As Rectangle = LayoutData.imageBounds
                displayRectangle.Intersect(LayoutData.field)
                Return displayRectangle

            End Get
        End Property

        ' the rectangle the text will be rendered into.
        Public Overridable ReadOnly Property TextRectangle() As Rectangle
            Get
                ' Trims the text bounds to the field, so text never draws over the border area.
                Dim displayRectangle As Rectangle = LayoutData.textBounds
                displayRectangle.Intersect(LayoutData.field)
                Return displayRectangle

            End Get
        End Property

        ''' <summary>
        ''' The GDI flags from the latest pass, which include the ellipsis flag when ShowToolTip was
        ''' set.
        ''' </summary>
        Public Overridable ReadOnly Property TextFormat() As TextFormatFlags
            Get
                If _currentLayoutOptions IsNot Nothing Then
                    Return _currentLayoutOptions.gdiTextFormatFlags

                End If
                Return CommonLayoutOptions().gdiTextFormatFlags

            End Get
        End Property

        ''' <summary>
        ''' The options' getter builds a new StringFormat on every read, so the caller owns the
        ''' result and must dispose it.
        ''' </summary>
        Public Overridable ReadOnly Property StringFormat() As StringFormat
            Get
                If _currentLayoutOptions IsNot Nothing Then
                    Return _currentLayoutOptions.StringFormat

                End If
                Return CommonLayoutOptions().StringFormat

            End Get
        End Property

        ''' <summary>
        ''' The last preferred size starts out as InvalidSize; a null owner is rejected before it is
        ''' stored.
        ''' </summary>
        Public Sub New(ByVal owner As ImageButton)
            _lastPreferredSize = LayoutUtils.InvalidSize
            If owner Is Nothing Then
                Throw New ArgumentNullException("owner")
            End If
            Me._owner = owner

        End Sub

        ''' <summary>
        ''' Fresh options for one layout pass, read from the owner's current properties. The button
        ''' has no check mark, so the check takes no room.
        ''' </summary>
        Friend Function CommonLayoutOptions() As ImageButtonLayoutOptions
            ' Example: for a 75x23 button with no Padding, client is (0, 0, 75, 23). GetLayout
            ' then insets it by borderSize 1 and paddingSize 1.
            Dim options As New ImageButtonLayoutOptions(_owner)
            options.client = LayoutUtils.DeflateRect(_owner.ClientRectangle, _owner.Padding)
            options.padding = _owner.Padding
            options.borderSize = 1
            options.paddingSize = 1
            ' When the button is the default button, this adds one pixel to the border in
            ' GetLayout and two to each dimension in GetPreferredSizeCore.
            options.growBorderBy1PxWhenDefault = True
            options.isDefault = _owner.IsDefault
            ' Makes the focus rectangle follow the field rather than hugging the text and image.
            options.maxFocus = True
            options.font = _owner.Font
            options.text = _owner.Text
            ' The size of the resolved normal image. The hover and pressed images are laid out in
            ' the normal image's space.
            options.imageSize = If(_owner.Image Is Nothing, Size.Empty, _owner.Image.Size)
            options.imageAlign = _owner.ImageAlign
            options.textAlign = _owner.TextAlign
            options.textImageRelation = _owner.TextImageRelation
            options.layoutRTL = _owner.RightToLeft = RightToLeft.Yes
            options.useCompatibleTextRendering = _owner.UseCompatibleTextRendering
            ' Disabled text is flagged as shadowed.
            options.shadowedText = Not _owner.Enabled
            ' The options' StringFormat setter copies the alignment, trimming, hotkey and flag
            ' fields. The object itself is not stored.
            options.StringFormat = _owner.CreateStringFormat()
            options.gdiTextFormatFlags = _owner.CreateTextFormatFlags()
            Return options
        End Function

        Private Function GetLayoutData() As LayoutData
            ' Fresh options are stored before GetLayout, so TextFormat and StringFormat afterwards
            ' describe the same pass as the returned rectangles.
            _currentLayoutOptions = CommonLayoutOptions()
            Return _currentLayoutOptions.GetLayout()
        End Function

        ''' <summary>
        ''' Runs a full layout pass on every call and always reports True.
        ''' </summary>
        Private Function EnsureLayout() As Boolean

            PerformLayout()

            Return True

        End Function


        Friend Sub PerformLayout()
            _layoutData = GetLayoutData()

        End Sub


        ''' <summary>
        ''' TranslateAlignmentForGDI supplies the vertical flag and TranslateLineAlignmentForGDI the
        ''' horizontal one. Example: BottomRight with right-to-left gives RightToLeft Or Bottom Or
        ''' Right.
        ''' </summary>
        Friend Shared Function ContentAlignToTextFormat(ByVal alignment As ContentAlignment, ByVal rightToLeft As Boolean) As TextFormatFlags
            Const defaultAlign As TextFormatFlags = TextFormatFlags.Default
            Dim flags As TextFormatFlags = defaultAlign
            If rightToLeft Then
                flags = flags Or TextFormatFlags.RightToLeft
            End If
            flags = flags Or ControlPaintHelper.TranslateAlignmentForGDI(alignment)

            Return flags Or ControlPaintHelper.TranslateLineAlignmentForGDI(alignment)
        End Function


        ''' <summary>
        ''' EnsureLayout runs first, so _currentLayoutOptions reflects the current properties. The
        ''' measuring itself is done by the options' GetPreferredSizeCore.
        ''' </summary>
        Public Overridable Function GetPreferredSize(ByVal constrainingSize As Size) As Size

            EnsureLayout()
            If _owner IsNot Nothing Then
                _lastPreferredSize = _currentLayoutOptions.GetPreferredSizeCore(constrainingSize)
                Return _lastPreferredSize


            End If

            Return Size.Empty
        End Function

        ''' <summary>
        ''' Layout options for this button. The two size fields start out as
        ''' LayoutUtils.InvalidSize.
        ''' </summary>
        Friend Class ImageButtonLayoutOptions
            Inherits LayoutOptions
            Public Sub New(ByVal control As ImageButton)
                MyBase.New(control)

            End Sub

            Private _cachedProposedConstraints As Size = LayoutUtils.InvalidSize
            Private _cachedSize As Size = LayoutUtils.InvalidSize
        End Class

        ''' <summary>
        ''' A snapshot of the button's AutoSize and Size taken at construction.
        ''' </summary>
        Private Class ImageButtonLayoutData
            Private _autoSize As Boolean

            '  the last size of the button
            Private _size As Size
            Public Sub New(ByVal imageButton As ImageButton)
                _autoSize = imageButton.AutoSize
                _size = imageButton.Size
            End Sub

            '  whether the layout is current, given the states and values
            '  of various properties on the button.
            Public Function IsCurrent(ByVal imageButton As ImageButton) As Boolean
                ' A missing button never counts as current.
                If imageButton Is Nothing Then
                    Return False

                End If

                ' The snapshot is stale as soon as the button's size or its AutoSize setting
                ' differs from the values captured.
                If Not (imageButton.Size = _size) OrElse imageButton.AutoSize <> _autoSize Then
                    Return False

                End If
                Return True
            End Function


        End Class

    End Class

    ''' <summary>
    ''' The output of one GetLayout pass. The rectangles nest: client (after Padding), face (after
    ''' the border), field (after paddingSize and any check strip), then imageBounds and textBounds
    ''' inside the field. focus is derived from either the field or the text and image bounds, and
    ''' imageStart keeps the unclipped image position for the everettButtonCompat drawing path.
    ''' </summary>
    Friend Class LayoutData
        Friend checkArea As Rectangle
        Friend checkBounds As Rectangle
        Friend client As Rectangle
        Friend face As Rectangle
        Friend field As Rectangle
        Friend focus As Rectangle
        Friend imageBounds As Rectangle
        Friend imageStart As Point

        ''' <summary>
        ''' Points back to the options that produced this layout. Drawing code reads
        ''' everettButtonCompat from here.
        ''' </summary>
        Friend options As LayoutOptions
        Friend textBounds As Rectangle


        Friend Sub New(ByVal options As LayoutOptions)
            Me.options = options
        End Sub
    End Class

    Partial Friend Class LayoutOptions
        ''' <summary>
        ''' Two bits per axis: 1 when the check shares space with the image and text, 2 when image
        ''' and text share space. The values equal the masks combineCheck and combineImageText, so a
        ''' BitVector32's Data converts straight to this enum.
        ''' </summary>
        Private Enum Composition
            NoneCombined = 0
            CheckCombined = 1
            TextImageCombined = 2
            AllCombined = 3

        End Enum


        ''' <summary>
        ''' BitVector32.CreateMask() returns 1, and CreateMask(1) returns 2, matching CheckCombined
        ''' and TextImageCombined.
        ''' </summary>
        Private Shared ReadOnly combineCheck As Integer = BitVector32.CreateMask()
        Private Shared ReadOnly combineImageText As Integer = BitVector32.CreateMask(combineCheck)
        ''' <summary>
        ''' Indexed by ContentAlignmentToIndex: 0 to 2 is the top row, 4 to 6 the middle row and 8
        ''' to 10 the bottom row, each read from left to right. Each entry names the sides an image
        ''' with that alignment prefers relative to the text. MiddleCenter (5) prefers none, and 3
        ''' and 7 are never produced. Example: TopLeft gives ImageAboveText Or ImageBeforeText.
        ''' </summary>
        Private Shared ReadOnly _imageAlignToRelation As TextImageRelation() = New TextImageRelation() {System.Windows.Forms.TextImageRelation.ImageAboveText Or System.Windows.Forms.TextImageRelation.ImageBeforeText, System.Windows.Forms.TextImageRelation.ImageAboveText, System.Windows.Forms.TextImageRelation.ImageAboveText Or System.Windows.Forms.TextImageRelation.TextBeforeImage, 0, System.Windows.Forms.TextImageRelation.ImageBeforeText, 0, System.Windows.Forms.TextImageRelation.TextBeforeImage, 0, System.Windows.Forms.TextImageRelation.TextAboveImage Or System.Windows.Forms.TextImageRelation.ImageBeforeText, System.Windows.Forms.TextImageRelation.TextAboveImage, System.Windows.Forms.TextImageRelation.TextAboveImage Or System.Windows.Forms.TextImageRelation.TextBeforeImage}

        ''' <summary>
        ''' The control whose CreateGraphics is used for GDI+ text measurement.
        ''' </summary>
        Private control As Control

        Friend borderSize As Integer
        Friend checkAlign As ContentAlignment
        Friend checkPaddingSize As Integer
        Friend checkSize As Integer
        Friend client As Rectangle
        Private disableWordWrapping As Boolean

        ''' <summary>
        ''' Defaults to True. GetLayout therefore enlarges centred images by a pixel and records
        ''' imageStart, and DrawImageCore skips clipping.
        ''' </summary>
        Friend everettButtonCompat As Boolean = True
        Friend focusOddEvenFixup As Boolean
        Friend font As Font
        Friend gdipAlignment As StringAlignment
        Friend gdipFormatFlags As StringFormatFlags
        Friend gdipHotkeyPrefix As System.Drawing.Text.HotkeyPrefix
        Friend gdipLineAlignment As StringAlignment
        Friend gdipTrimming As StringTrimming
        ''' <summary>
        ''' The starting value is replaced by CommonLayoutOptions with the owner's own flags.
        ''' </summary>
        Friend gdiTextFormatFlags As TextFormatFlags = TextFormatFlags.TextBoxControl Or TextFormatFlags.WordBreak

        Friend growBorderBy1PxWhenDefault As Boolean
        Friend hintTextUp As Boolean
        Friend imageAlign As ContentAlignment
        Friend imageSize As Size
        Friend isDefault As Boolean
        Friend layoutRTL As Boolean
        Friend maxFocus As Boolean
        Friend padding As Padding
        Friend paddingSize As Integer
        Friend shadowedText As Boolean
        Friend text As String
        Friend textAlign As ContentAlignment
        ''' <summary>
        ''' The gap kept inside the field on every side before the image and text are placed. It is
        ''' doubled into textImagePadding when measuring.
        ''' </summary>
        Friend textImageInset As Integer = 2 ' used to be "2*buttonBorderSize" for normal controls, 
        Friend textImageRelation As TextImageRelation
        ''' <summary>
        ''' When True, the text is nudged one pixel right and one pixel down after layout.
        ''' </summary>
        Friend textOffset As Boolean
        Friend useCompatibleTextRendering As Boolean
        Friend verticalText As Boolean


        Public Sub New(ByVal control As Control)
            Me.control = control

        End Sub

        ''' <summary>
        ''' Joins the check, image and text extents on each axis according to that axis's
        ''' composition; xCompose does the arithmetic.
        ''' </summary>
        Private Function Compose(ByVal checkSize As Size, ByVal imageSize As Size, ByVal textSize As Size) As Size
            Dim horz As Composition = GetHorizontalComposition()
            Dim vert As Composition = GetVerticalComposition()

            Return New Size(xCompose(horz, checkSize.Width, imageSize.Width, textSize.Width), xCompose(vert, checkSize.Height, imageSize.Height, textSize.Height))
        End Function

        ''' <summary>
        ''' The inverse of Compose: it returns how much of proposedSize is left for the text once
        ''' the check and image have taken their share.
        ''' </summary>
        Private Function Decompose(ByVal checkSize As Size, ByVal imageSize As Size, ByVal proposedSize As Size) As Size
            Dim horz As Composition = GetHorizontalComposition()
            Dim vert As Composition = GetVerticalComposition()
            Return New Size(xDecompose(horz, checkSize.Width, imageSize.Width, proposedSize.Width), xDecompose(vert, checkSize.Height, imageSize.Height, proposedSize.Height))
        End Function

        ''' <summary>
        ''' The check is kept separate horizontally only when it sits beside the field (not
        ''' MiddleCenter, TopCenter or BottomCenter). Image and text stay separate when the relation
        ''' is side by side. Example: ImageBeforeText with checkAlign 0 yields NoneCombined, so the
        ''' widths add.
        ''' </summary>
        Private Function GetHorizontalComposition() As Composition
            Dim v As New BitVector32()
            v(combineCheck) = Not (checkAlign <> ContentAlignment.MiddleCenter AndAlso LayoutUtils.IsHorizontalAlignment(checkAlign))
            v(combineImageText) = Not LayoutUtils.IsHorizontalRelation(textImageRelation)
            Return CType(v.Data, Composition)
        End Function

        ''' <summary>
        ''' Example for a non-default button with ImageBeforeText, a 16x16 image and text measuring
        ''' 20x13. The border is 6, the image counts as 20x20 while measuring, and the text becomes
        ''' 24x17 with its inset. Widths add (16 + 24 = 40), heights take the larger (17), and the
        ''' border gives 46x23.
        ''' </summary>
        Friend Function GetPreferredSizeCore(ByVal proposedSize As Size) As Size
            ' The border and inner padding count on both sides: 1*2 + 1*2 = 4, and then 6 once the
            ' default-button allowance is added.
            Dim internalBorder As Integer = borderSize * 2 + paddingSize * 2

            If growBorderBy1PxWhenDefault Then
                ' this is to compensate for the spacing that windows leaves off for the default button
                internalBorder += 2
            End If

            Dim internalBorderAndPadding As New Size(internalBorder, internalBorder)

            ' adjust preferred size to account for fixed-size border and padding. 

            proposedSize -= internalBorderAndPadding

            ' figure out the size of the check.
            Dim checkDimension As Integer = FullCheckSize
            ' The check area is one pixel wider than it is tall. A zero check size takes no room.
            Dim checkArea As Size = If(checkDimension > 0, New Size(checkDimension + 1, checkDimension), Size.Empty)


            ' Now compute the size of the Image/Text block.

            Dim textImagePadding As Size = New Size(textImageInset * 2, textImageInset * 2)

            ' An image gets textImageInset on every side. An absent image adds nothing, so
            ' text-only buttons are not padded for it.
            Dim realImageSize As Size = If(imageSize <> Size.Empty, imageSize + textImagePadding, Size.Empty)

            proposedSize -= textImagePadding

            ' continue to account for checkbox.
            proposedSize = Decompose(checkArea, realImageSize, proposedSize)

            ' get the size of the text.
            Dim textSize As Size = Size.Empty

            If Not String.IsNullOrEmpty(text) Then

                Try
                    ' Word wrapping is off only while measuring, so the preferred width is the
                    ' single-line width. Finally turns it back on even if measuring throws,
                    ' because StringFormat and TextFormatFlags read this field during painting
                    ' too.
                    disableWordWrapping = True


                    ' The text also gets the inset on every side. Example: text measuring 20x13
                    ' becomes 24x17.
                    textSize = GetTextSize(proposedSize) + textImagePadding
                Finally
                    disableWordWrapping = False

                End Try
            End If

            ' push the text and image together.
            Return Compose(checkArea, imageSize, textSize) + internalBorderAndPadding

        End Function


        ''' <summary>
        ''' For vertical text, the constraint is swapped before measuring and the result is swapped
        ''' back. Both engines measure against the same proposed size.
        ''' </summary>
        Protected Overridable Function GetTextSize(ByVal proposedSize As Size) As Size

            proposedSize = LayoutUtils.FlipSizeIf(verticalText, proposedSize)

            Dim textSize As Size = Size.Empty

            If useCompatibleTextRendering Then
                Using g As Graphics = control.CreateGraphics()
                    ' The options' StringFormat getter returns a new object, which is disposed
                    ' after this measurement.
                    Using format As StringFormat = StringFormat
                        textSize = Size.Ceiling(g.MeasureString(text, font, New SizeF(proposedSize.Width, proposedSize.Height), format))
                    End Using
                End Using
            Else
                If Not String.IsNullOrEmpty(text) Then
                    ' TextFormatFlags drops WordBreak while preferred-size measurement is running,
                    ' so this call measures a single line there.
                    textSize = TextRenderer.MeasureText(text, font, proposedSize, Me.TextFormatFlags)

                End If
            End If

            Return LayoutUtils.FlipSizeIf(verticalText, textSize)
        End Function

        Private Function GetVerticalComposition() As Composition
            Dim v As New BitVector32()

            ' The check is kept separate vertically only when it is centred above or below
            ' (TopCenter or BottomCenter). Image and text stay separate for the above/below
            ' relations. Example: ImageBeforeText yields AllCombined, so the heights are compared
            ' rather than added.
            v(combineCheck) = Not ((checkAlign <> ContentAlignment.MiddleCenter) AndAlso LayoutUtils.IsVerticalAlignment(checkAlign))
            v(combineImageText) = Not LayoutUtils.IsVerticalRelation(textImageRelation)

            Return CType(v.Data, Composition)
        End Function

        ''' <summary>
        ''' Example: TopRight maps to index 2, which is ImageAboveText Or TextBeforeImage.
        ''' </summary>
        Private Shared Function ImageAlignToRelation(ByVal alignment As ContentAlignment) As TextImageRelation
            Return _imageAlignToRelation(LayoutUtils.ContentAlignmentToIndex(alignment))
        End Function

        '   Layout Entry Point
        Friend Function GetLayout() As LayoutData
            ' Order matters: the face comes from the client rectangle and border,
            ' CalcCheckmarkRectangle then derives the field, LayoutTextAndImage fills the image
            ' and text bounds, and the focus rectangle is built last from those results.
            Dim layout As New LayoutData(Me)
            layout.client = client


            ' layout is easiest normalizing on a client rectangle at 0, 0, no
            ' padding

            ' client rectangle with border surrounded by padding.
            Dim fullBorder As Integer = FullBorderSize
            ' Example: client (0, 0, 75, 23) with a 1-pixel border gives a face of (1, 1, 73, 21).
            layout.face = Rectangle.Inflate(layout.client, -fullBorder, -fullBorder)


            ' For this button the field becomes the face inset by paddingSize, for example (2, 2,
            ' 71, 19).
            CalcCheckmarkRectangle(layout)


            LayoutTextAndImage(layout)

            ' Example: field (2, 2, 71, 19) shrinks to (3, 3, 69, 17) and is then grown by
            ' Padding, which leaves it unchanged for zero padding.
            If maxFocus Then
                layout.focus = layout.field
                layout.focus.Inflate(-1, -1)
                layout.focus = LayoutUtils.InflateRect(layout.focus, padding)

            Else
                ' Otherwise the focus hugs the text: one pixel out on the left, right and top, and
                ' two below. It is joined with the image bounds when there is an image.
                Dim textFocus As Rectangle = New Rectangle(layout.textBounds.X - 1, layout.textBounds.Y - 1, layout.textBounds.Width + 2, layout.textBounds.Height + 3)
                If imageSize <> Size.Empty Then
                    ' focus is the both w/the added padding
                    layout.focus = Rectangle.Union(textFocus, layout.imageBounds)
                Else
                    layout.focus = textFocus
                End If
            End If

            ' An even height or width is reduced by one and shifted a pixel, so the focus
            ' rectangle always has odd sides. Example: height 18 at Y 3 becomes height 17 at Y 4.
            If focusOddEvenFixup Then
                'this code is here to make things match up with Everett. 
                ' It needs to be carefully qualified to make sure it doesn't bite us.
                If layout.focus.Height Mod 2 = 0 Then
                    layout.focus.Y += 1
                    layout.focus.Height -= 1
                End If
                If layout.focus.Width Mod 2 = 0 Then
                    layout.focus.X += 1
                    layout.focus.Width -= 1
                End If
            End If

            Return layout
        End Function

        ''' <summary>
        ''' The field is the face inside paddingSize. A check mark, when there is one, takes a strip
        ''' one pixel wider than itself off the side of the field that checkAlign names, and is aligned
        ''' within that strip.
        ''' </summary>
        Friend Sub CalcCheckmarkRectangle(ByVal layout As LayoutData)
            ' With the options from CommonLayoutOptions, checkSize and checkPaddingSize are 0, so
            ' this is 0 and the method returns just after setting the field.
            Dim checkSizeFull As Integer = FullCheckSize
            Dim align As ContentAlignment = RtlTranslateContent(checkAlign)
            ' The field is computed before the early return, so it is set even when there is no
            ' check mark.
            layout.field = Rectangle.Inflate(layout.face, -paddingSize, -paddingSize)
            layout.checkBounds = New Rectangle(layout.field.Location, New Size(checkSizeFull, checkSizeFull))
            ' checkBounds is left as an empty rectangle at the field's top-left corner.
            If checkSizeFull = 0 Then Exit Sub

            Dim strip As Integer = checkSizeFull + 1
            Dim field As Rectangle = layout.field
            ' Example: a full check size of 13 aligned MiddleLeft in field (2, 2, 71, 19) takes
            ' the strip (2, 2, 14, 19) and leaves the field as (16, 2, 57, 19).
            If LayoutUtils.IsHorizontalAlignment(align) Then
                ' Beside the field, unless the check is centred above or below it.
                If (align And ControlPaintHelper.AnyRightAlign) <> 0 Then
                    layout.checkArea = New Rectangle(field.Right - strip, field.Y, strip, field.Height)
                    layout.field.Width -= strip
                Else
                    layout.checkArea = New Rectangle(field.X, field.Y, strip, field.Height)
                    layout.field.X += strip
                    layout.field.Width -= strip
                End If
            ElseIf (align And ControlPaintHelper.AnyBottomAlign) <> 0 Then
                ' Centred below: the strip runs along the bottom edge, and the field loses that
                ' height.
                layout.checkArea = New Rectangle(field.X, field.Bottom - strip, field.Width, strip)
                layout.field.Height -= strip
            Else
                ' Centred above: the strip runs along the top edge, and the field moves down by
                ' its height.
                layout.checkArea = New Rectangle(field.X, field.Y, field.Width, strip)
                layout.field.Y += strip
                layout.field.Height -= strip
            End If
            ' The check is aligned at its own size inside its strip.
            layout.checkBounds = LayoutUtils.Align(New Size(checkSize, checkSize), layout.checkArea, align)
        End Sub

        ' out: textBounds imageBounds in: clientSize, padding, checkSize, imageSize,
        ' etc.
        Friend Sub LayoutTextAndImage(ByVal layout As LayoutData)
            ' Right-to-left mirrors both alignments and swaps the before/after relations, so all
            ' the arithmetic below works in left-to-right terms.
            Dim imageAlign As ContentAlignment = RtlTranslateContent(Me.imageAlign)
            Dim textAlign As ContentAlignment = RtlTranslateContent(Me.textAlign)
            Dim relation As TextImageRelation = RtlTranslateRelation(textImageRelation)

            ' this is what LayoutsCommon does.
            Dim paddedClientRectangle As Rectangle = Rectangle.Inflate(layout.field, -(textImageInset), -textImageInset)

            ' A default button gets back the extra border pixel taken in GetLayout, so its padded
            ' area matches a normal button's. Example: field (3, 3, 69, 17) insets to (5, 5, 65,
            ' 13), and then inflates to (4, 4, 67, 15).
            If OnePixExtraBorder Then
                paddedClientRectangle.Inflate(1, 1)

            End If


            '// Early-out - if we have no text/no image/image only, then layout
            '// is really simple.
            If imageSize = Size.Empty OrElse ((text Is Nothing) OrElse (text.Length = 0)) OrElse relation = TextImageRelation.Overlay Then

                ' With no image, no text, or Overlay, the text and image are aligned independently
                ' inside the same padded rectangle and may overlap.
                Dim textSize As Size = GetTextSize(paddedClientRectangle.Size)
                Dim displayImageSize As Size = imageSize
                ' Example: a 16x16 image centred in (4, 4, 67, 15) is placed as 17x17 at (29, 3),
                ' and the renderer stretches it into that rectangle.
                If layout.options.everettButtonCompat AndAlso imageSize <> Size.Empty Then
                    ' compensate for the fact that everett did had odd size buttons (e.g. 13x281), so an icon (16x16) would
                    ' draw at (-1,-1) so the center of the image would be off center.  (So, a 16x16 icon in a 12x12 button
                    ' would appear at (-2,-2) but be center aligned to be at (-1,-1)

                    displayImageSize = New Size(displayImageSize.Width + 1, displayImageSize.Height + 1)
                End If
                ' Align keeps the given size even when it is larger than the container, which is
                ' why the example above starts at Y 3.
                layout.imageBounds = LayoutUtils.Align(displayImageSize, paddedClientRectangle, imageAlign)
                layout.textBounds = LayoutUtils.Align(textSize, paddedClientRectangle, textAlign)
            Else
                ' // Compute where, on a single axis, the boundary between the image and 
                ' // the text should lay. Since we've handled the overlap case
                ' // already, the boundary should be a line segment.

                ' a) Subtract the image from the content area, to find out
                ' how much space is left for text once the image is positioned
                ' e.g. which part of the content area does it occupy
                Dim remainingForText As Size = LayoutUtils.SubAlignedRegion(paddedClientRectangle.Size, imageSize, relation)

                ' b) Join that with the text size...
                ' c) Then, align the result of that within the content area. 

                Dim textSize As Size = GetTextSize(remainingForText)

                ' Example for ImageBeforeText in (4, 4, 67, 15) with a 16x16 image: the text is
                ' measured against 51x15, say as 30x13, and the combined block is 46 wide by 16
                ' tall.
                Dim combinedTextImageArea As Size = LayoutUtils.AddAlignedRegion(textSize, imageSize, relation)

                Dim paddedClientAlignedRegion As Rectangle = paddedClientRectangle
                ' The region grows to at least the combined block, so centring never gives a
                ' negative offset. In the example it becomes 67 by 16.
                paddedClientAlignedRegion.Size = LayoutUtils.UnionSizes(paddedClientAlignedRegion.Size, combinedTextImageArea)

                ' With the bounding box of the image/text within the content area, we can talk about the relative
                ' positioning of text to image - it's specified to tell us how the image will "hug" the text, 
                ' and after the layout, it tells us what boundary is set between text and image. 
                Dim alignedTextImageBlock As Rectangle = LayoutUtils.Align(combinedTextImageArea, paddedClientAlignedRegion, ContentAlignment.MiddleCenter)


                ' True when the image's alignment points toward its own side of the relation; for
                ' example a MiddleLeft image under ImageBeforeText. A MiddleCenter alignment never
                ' prefers a side.
                Dim preferImageAlignment As Boolean = (ImageAlignToRelation(imageAlign) And relation) <> 0
                Dim preferTextAlignment As Boolean = (TextAlignToRelation(textAlign) And relation) <> 0
                If preferImageAlignment Then


                    ' The image takes its exact size from its preferred side of the whole region,
                    ' and the text gets the rest.
                    LayoutUtils.SplitRegion(paddedClientAlignedRegion, imageSize, relation, layout.imageBounds, layout.textBounds)

                ElseIf preferTextAlignment Then
                    ' The text takes its size from its side, using the opposite relation, and the
                    ' image gets the remainder.
                    LayoutUtils.SplitRegion(paddedClientAlignedRegion, textSize, LayoutUtils.GetOppositeTextImageRelation(relation), layout.textBounds, layout.imageBounds)

                Else
                    ' With no preference, the block is split inside the centred block. Example:
                    ' the block starts at (14, 4) because (67 - 46) / 2 = 10.5 rounds to 10, so
                    ' the image gets (14, 4, 16, 16) and the text gets (30, 4, 30, 16).
                    LayoutUtils.SplitRegion(alignedTextImageBlock, imageSize, relation, layout.imageBounds, layout.textBounds)

                    ' Each part is then stretched to the outer edge on its own side. Example: the
                    ' image gets (4, 4, 26, 16) and the text gets (30, 4, 41, 16), meeting at the
                    ' original boundary.
                    LayoutUtils.ExpandRegionsToFillBounds(paddedClientAlignedRegion, relation, layout.imageBounds, layout.textBounds)
                End If

                ' the above did all of the division, but didn't align the contents within the block
                layout.imageBounds = LayoutUtils.Align(imageSize, layout.imageBounds, imageAlign)
                ' Example: the image is centred at (9, 4, 16, 16). The text lands at (36, 6, 30,
                ' 13), since 5.5 and 1.5 round to 6 and 2.
                layout.textBounds = LayoutUtils.Align(textSize, layout.textBounds, textAlign)
            End If

            ' this part's important - if there's some kind of boundary, the image cannot cross it.
            ' Note that in the previous code, the layout assigns a LayoutRegion to each of image & text,
            ' but the rectangle may only take some of that space.

            ' make sure layoutbounds don't overlap... we do this to make sure that if
            ' the text is vertically aligned, then it doesn't overlap the image.
            ' this is only an interesting problem when TextAlign != MiddleCenter.
            ' Note that there's no attempt to make sure that overlap doesn't occur 
            ' horizontally.
            Select Case relation
                ' Side by side: the text is clamped vertically to the field and pulled toward the
                ' field's centre. Example: text (36, 6, 30, 13) in field (2, 2, 71, 19) becomes Y
                ' 5 and height 14.
                Case TextImageRelation.ImageBeforeText, TextImageRelation.TextBeforeImage

                    Dim bottom As Integer = Math.Min(layout.textBounds.Bottom, layout.field.Bottom) ' stay inside the field
                    ' The field's vertical centre position for this text height, or the current Y
                    ' if that is already higher.
                    Dim centerAlign As Integer = CType(Math.Min(layout.textBounds.Y, layout.field.Y + ((layout.field.Height - layout.textBounds.Height) / 2)), Integer) ' coalesce towards center

                    ' we never stray above the top of the field
                    layout.textBounds.Y = Math.Max(centerAlign, layout.field.Y)
                    ' The height is recomputed so the text's bottom edge stays where it was, or
                    ' moves up to the field's bottom.
                    layout.textBounds.Height = bottom - layout.textBounds.Y
            End Select

            ' Stacked: the text is clamped horizontally to the field and pulled toward the field's
            ' horizontal centre in the same way.
            If relation = TextImageRelation.TextAboveImage OrElse relation = TextImageRelation.ImageAboveText Then
                ' this code should probably be present also for laying out images in relation to image & text,
                ' but that's a breaking change for controls (CheckBox, RadioButton) that might use it. 
                ' In theory, that's a good thing, as it would put checkboxes, radio buttons in nicer locations, 
                ' but it can push off the text, drawing over other content that it shouldn't.
                Dim right As Integer = Math.Min(layout.textBounds.Right, layout.field.Right)


                ' The smaller of the current X and the centred X, which is then kept from going
                ' left of the field.
                Dim center As Integer = CType(Math.Min(layout.textBounds.X, layout.field.X + ((layout.field.Width - layout.textBounds.Width) / 2)), Integer)

                layout.textBounds.X = Math.Max(center, layout.field.X)
                ' The width is recomputed so the right edge stays where it was, or moves in to the
                ' field's right edge.
                layout.textBounds.Width = right - layout.textBounds.X
            End If

            ' if the image stacks beside the text and they are too big
            ' then the image takes precedence.
            If relation = TextImageRelation.ImageBeforeText Then


                ' When the image sits before the text, its width is cut to the space the text
                ' leaves, and the text starts at the image's right edge. Example: 67 - 30 = 37
                ' leaves the 16-pixel image whole, and the text moves to X 9 + 16 = 25.
                If layout.imageBounds.Size.Width <> 0 Then


                    ' if the text spills on to the full client width - then we shouldn't
                    ' do the width adjustment.
                    layout.imageBounds.Width = Math.Max(0, Math.Min(paddedClientRectangle.Width - layout.textBounds.Width, layout.imageBounds.Width))
                    ' there's overlap and it's before text - then push text over a bit.
                    layout.textBounds.X = layout.imageBounds.X + layout.imageBounds.Width

                End If

            End If

            ' The vertical equivalent: an image above the text is cut to the height the text
            ' leaves, and the text starts just below it.
            If relation = TextImageRelation.ImageAboveText Then


                ' Skipped when the image bounds have zero height, so a missing image never pushes
                ' the text down.
                If layout.imageBounds.Size.Height <> 0 Then


                    ' if the text spills on to the full client height - then we shouldn't
                    ' do the height adjustment.
                    layout.imageBounds.Height = Math.Max(0, Math.Min(paddedClientRectangle.Height - layout.textBounds.Height, layout.imageBounds.Height))
                    ' there's overlap and it's above text - then push text down a bit.
                    layout.textBounds.Y = layout.imageBounds.Y + layout.imageBounds.Height

                End If

            End If

            ' make sure that nothing protrudes the edges.
            layout.textBounds = Rectangle.Intersect(layout.textBounds, layout.field)

            ' When set, the text is raised one pixel.
            If hintTextUp Then
                '  this is what everett did for default push buttons
                layout.textBounds.Y -= 1
            End If

            ' When set, the text is shifted one pixel right and one pixel down.
            If textOffset Then
                layout.textBounds.Offset(1, 1)
            End If

            ' imageStart records the image position before clipping, and DrawImageCore draws from
            ' it when everettButtonCompat is on.
            If layout.options.everettButtonCompat Then
                ' this code is here to replicate Everett button layout w/image. Everett didn't clip the image rectangle. GDI+ merrily draws outside.
                layout.imageStart = layout.imageBounds.Location
                ' Clipping to the field keeps the image bounds inside the border. Example: (9, 4,
                ' 16, 16) already fits inside (2, 2, 71, 19) and is unchanged.
                layout.imageBounds = Rectangle.Intersect(layout.imageBounds, layout.field)

            Else
                ' Without the compatibility flag, and without visual styles, the text moves one
                ' pixel right.
                If Not Application.RenderWithVisualStyles Then

                    layout.textBounds.X += 1
                End If
            End If

            Dim textBottom As Integer

            ' The GDI path clamps the text to the padded area, and the GDI+ path clamps it to the
            ' larger field. In the running example the text ends as (25, 5, 30, 14).
            If Not useCompatibleTextRendering Then
                textBottom = Math.Min(layout.textBounds.Bottom, paddedClientRectangle.Bottom)
                layout.textBounds.Y = Math.Max(layout.textBounds.Y, paddedClientRectangle.Y)
            Else
                textBottom = Math.Min(layout.textBounds.Bottom, layout.field.Bottom)
                layout.textBounds.Y = Math.Max(layout.textBounds.Y, layout.field.Y)
            End If

            ' The height is recomputed so the clamped top and bottom edges stay consistent.
            layout.textBounds.Height = textBottom - layout.textBounds.Y
        End Sub

        ''' <summary>
        ''' Only the left and right variants swap, for example TopLeft with TopRight. The centre
        ''' alignments come back unchanged.
        ''' </summary>
        Friend Function RtlTranslateContent(ByVal align As ContentAlignment) As ContentAlignment
            If layoutRTL Then
                Dim RtlFlipTable As ContentAlignment()()

                RtlFlipTable = New ContentAlignment(2)() {New ContentAlignment() {ContentAlignment.TopLeft, ContentAlignment.TopRight}, New ContentAlignment() {ContentAlignment.MiddleLeft, ContentAlignment.MiddleRight}, New ContentAlignment() {ContentAlignment.BottomLeft, ContentAlignment.BottomRight}}

                For i As Integer = 0 To RtlFlipTable.Length - 1
                    If RtlFlipTable(i)(0) = align Then
                        Return RtlFlipTable(i)(1)
                    ElseIf RtlFlipTable(i)(1) = align Then
                        Return RtlFlipTable(i)(0)

                    End If
                Next
            End If

            Return align

        End Function

        ''' <summary>
        ''' Only the before/after relations swap. Above/below and Overlay pass through unchanged.
        ''' </summary>
        Private Function RtlTranslateRelation(ByVal relation As TextImageRelation) As TextImageRelation
            If layoutRTL Then
                Select Case (relation)
                    Case TextImageRelation.ImageBeforeText

                        Return TextImageRelation.TextBeforeImage

                    Case TextImageRelation.TextBeforeImage
                        ' NOTE: This does not handle TextImageRelationImageAboveText and TextAboveImage.
                        ' This line is important - assume rtl means "Text on the left" and not "mirror image of above".
                        Return TextImageRelation.ImageBeforeText

                End Select
            End If

            Return relation

        End Function

        ''' <summary>
        ''' Example: image TopLeft prefers ImageAboveText Or ImageBeforeText, so text TopLeft
        ''' prefers TextAboveImage Or TextBeforeImage.
        ''' </summary>
        Private Shared Function TextAlignToRelation(ByVal alignment As ContentAlignment) As TextImageRelation
            Return LayoutUtils.GetOppositeTextImageRelation(ImageAlignToRelation(alignment))
        End Function

        ''' <summary>
        ''' Example with check 13, image 16 and text 40: NoneCombined gives 69, CheckCombined gives
        ''' max(13, 56) = 56, TextImageCombined gives 40 + 13 = 53, and AllCombined gives 40.
        ''' </summary>
        Private Function xCompose(ByVal composition As Composition, ByVal checkSize As Integer, ByVal imageSize As Integer, ByVal textSize As Integer) As Integer
            Select Case composition
                Case Composition.NoneCombined

                    Return checkSize + imageSize + textSize
                Case Composition.CheckCombined

                    Return Math.Max(checkSize, imageSize + textSize)
                Case Composition.TextImageCombined

                    Return Math.Max(imageSize, textSize) + checkSize
                Case Composition.AllCombined

                    Return Math.Max(Math.Max(checkSize, imageSize), textSize)
            End Select
            ' Returned only when composition is none of the four enum values.
            Return -7107
        End Function

        ''' <summary>
        ''' Example with proposed 100, check 13 and image 16: NoneCombined leaves 71, CheckCombined
        ''' leaves 84, TextImageCombined leaves 87, and AllCombined leaves the full 100.
        ''' </summary>
        Private Function xDecompose(ByVal composition As Composition, ByVal checkSize As Integer, ByVal imageSize As Integer, ByVal proposedSize As Integer) As Integer
            Select Case composition
                Case Composition.NoneCombined

                    Return proposedSize - (checkSize + imageSize)

                Case Composition.CheckCombined
                    Return proposedSize - imageSize
                Case Composition.TextImageCombined
                    Return proposedSize - checkSize
                Case Composition.AllCombined
                    Return proposedSize
            End Select
            ' Returned only when composition is none of the four enum values.
            Return -7109
        End Function

        ' the border size, compensated if we're dealing with a default button that needs an extra pixel
        Private ReadOnly Property FullBorderSize() As Integer
            Get
                ' A default button with growBorderBy1PxWhenDefault set gets one extra border
                ' pixel.
                If OnePixExtraBorder Then
                    borderSize += 1
                End If
                Return borderSize
            End Get
        End Property

        Private ReadOnly Property FullCheckSize() As Integer
            Get
                ' The check's own size plus its padding. Both are 0 in the options this button
                ' builds.
                Return checkSize + checkPaddingSize
            End Get
        End Property

        Private ReadOnly Property OnePixExtraBorder() As Boolean
            Get
                ' True only for the default button, and only when the options allow the extra
                ' pixel.
                Return (growBorderBy1PxWhenDefault AndAlso isDefault)

            End Get
        End Property

        ''' <summary>
        ''' Each read returns a new object built from the gdip fields, so the caller must dispose
        ''' it. While preferred-size measurement runs, NoWrap is added.
        ''' </summary>
        Public Property StringFormat() As StringFormat
            Get
                Dim format As New StringFormat()
                format.FormatFlags = gdipFormatFlags
                format.Trimming = gdipTrimming
                format.HotkeyPrefix = gdipHotkeyPrefix
                format.Alignment = gdipAlignment
                format.LineAlignment = gdipLineAlignment

                If disableWordWrapping Then
                    format.FormatFlags = format.FormatFlags Or StringFormatFlags.NoWrap

                End If
                Return format

            End Get
            Set(ByVal value As StringFormat)
                ' Only the five formatting fields are copied, so the caller keeps ownership of
                ' value.
                gdipFormatFlags = value.FormatFlags

                gdipTrimming = value.Trimming

                gdipHotkeyPrefix = value.HotkeyPrefix

                gdipAlignment = value.Alignment

                gdipLineAlignment = value.LineAlignment
            End Set
        End Property

        ''' <summary>
        ''' While preferred-size measurement runs, WordBreak is removed, so the text is measured on
        ''' one line.
        ''' </summary>
        Public ReadOnly Property TextFormatFlags() As TextFormatFlags
            Get
                If (disableWordWrapping) Then
                    Return gdiTextFormatFlags And Not (System.Windows.Forms.TextFormatFlags.WordBreak)
                Else
                    Return gdiTextFormatFlags
                End If
            End Get
        End Property

    End Class


    ''' <summary>
    ''' Stateless rectangle and size helpers used by the layout pass. Every method returns a changed
    ''' copy, since Rectangle and Size are value types.
    ''' </summary>
    Friend Class LayoutUtils
        Public Shared ReadOnly InvalidSize As Size

        ' get a rectangle by chopping sides off of another rectangle
        ' PERF: keep this logic in sync with rect.Inflate(-padding.Size) 
        Public Shared Function DeflateRect(ByVal rect As Rectangle, ByVal padding As Padding) As Rectangle
            ' Example: (0, 0, 75, 23) with a Padding of 3 on every side gives (3, 3, 69, 17).
            rect.X += padding.Left
            rect.Y += padding.Top

            rect.Width -= padding.Horizontal
            rect.Height -= padding.Vertical

            Return rect
        End Function

        ''' <summary>
        ''' Swaps width and height, so 20x13 becomes 13x20; used for vertical text.
        ''' </summary>
        Public Shared Function FlipSize(ByVal size As Size) As Size
            Dim width As Integer = size.Width
            size.Width = size.Height
            size.Height = width
            Return size
        End Function

        Public Shared Function FlipSizeIf(ByVal condition As Boolean, ByVal size As Size) As Size
            If False = condition Then
                Return size
            End If
            Return FlipSize(size)

        End Function

        Public Shared Function IsVerticalAlignment(ByVal align As ContentAlignment) As Boolean

            ' Only TopCenter and BottomCenter count as vertical, meaning a check centred above or
            ' below. Everything else, MiddleCenter included, counts as horizontal.
            Return (align And (ContentAlignment.TopCenter Or ContentAlignment.BottomCenter)) <> 0
        End Function

        Public Shared Function IsHorizontalAlignment(ByVal align As ContentAlignment) As Boolean
            Return Not IsVerticalAlignment(align)
        End Function

        Public Shared Function IsHorizontalRelation(ByVal relation As TextImageRelation) As Boolean
            ' The side-by-side relations. Overlay, which is zero, is neither horizontal nor
            ' vertical.
            Return (relation And (TextImageRelation.TextBeforeImage Or TextImageRelation.ImageBeforeText)) <> 0
        End Function

        Public Shared Function IsVerticalRelation(ByVal relation As TextImageRelation) As Boolean
            Return (relation And (TextImageRelation.TextAboveImage Or TextImageRelation.ImageAboveText)) <> 0
        End Function

        ' Turns a ContentAlignment value into an index 
        ' that is more easily computed for purposes of computing layout.
        Public Shared Function ContentAlignmentToIndex(ByVal alignment As ContentAlignment) As Integer
            ' ContentAlignment uses one 4-bit group per row. Example: MiddleCenter (32) gives
            ' middleRow 2, so the index is 4 Or 2 minus 1, which is 5. BottomRight (1024) gives
            ' bottomRow 3 after the 4-to-3 mapping, so the index is 8 Or 3 minus 1, which is 10.
            Dim topRow As Integer = xContentAlignmentToIndex(CInt(alignment) And &HF)
            Dim middleRow As Integer = xContentAlignmentToIndex((CInt(alignment) >> 4) And &HF)
            Dim bottomRow As Integer = xContentAlignmentToIndex((CInt(alignment) >> 8) And &HF)

            ' The row offset (0, 4 or 8) is ORed with the column (1 to 3) from whichever group is
            ' non-zero.
            Dim index As Integer = (If(middleRow <> 0, 4, 0)) Or (If(bottomRow <> 0, 8, 0)) Or topRow Or middleRow Or bottomRow
            index -= 1
            Return index
        End Function

        Private Shared Function xContentAlignmentToIndex(ByVal threeBitFlag As Integer) As Byte
            ' Maps 4 -> 3, all other values are kept
            If 4 = threeBitFlag Then
                ' A right column (bit value 4) becomes column 3, so the left, centre and right
                ' columns are numbered 1, 2 and 3.
                Return 3
            Else
                Return CByte(threeBitFlag)
            End If

        End Function


        ' get a rectangle by adding padding to the sides of another rectangle
        Public Shared Function InflateRect(ByVal rect As Rectangle, ByVal padding As Padding) As Rectangle
            ' Example: (3, 3, 69, 17) with a Padding of 3 on every side gives back (0, 0, 75, 23).
            rect.X -= padding.Left
            rect.Y -= padding.Top
            rect.Width += padding.Horizontal
            rect.Height += padding.Vertical

            Return rect
        End Function

        ''' <summary>
        ''' The result always has alignThis's size, even when that is larger than the container, in
        ''' which case the offset becomes negative. Example: 30x13 MiddleCenter in (30, 4, 41, 16)
        ''' gives (36, 6, 30, 13).
        ''' </summary>
        Public Shared Function Align(ByVal alignThis As Size, ByVal withinThis As Rectangle, ByVal alignContent As ContentAlignment) As Rectangle
            Return VAlign(alignThis, HAlign(alignThis, withinThis, alignContent), alignContent)
        End Function

        Public Shared Function Align(ByVal alignThis As Size, ByVal withinThis As Rectangle, ByVal anchorStyles As AnchorStyles) As Rectangle
            Return VAlign(alignThis, HAlign(alignThis, withinThis, anchorStyles), anchorStyles)
        End Function

        Private Shared Function HAlign(ByVal alignThis As Size, ByVal withinThis As Rectangle, ByVal align As ContentAlignment) As Rectangle
            ' Right alignments put the right edges together; centre alignments split the leftover
            ' space, rounding halves to even; left alignments keep X.
            If (align And (ContentAlignment.TopRight Or ContentAlignment.MiddleRight Or ContentAlignment.BottomRight)) <> 0 Then
                withinThis.X += (withinThis.Width - alignThis.Width)
            ElseIf (align And (ContentAlignment.TopCenter Or ContentAlignment.MiddleCenter Or ContentAlignment.BottomCenter)) <> 0 Then
                ' || to center in remaining space
                withinThis.X += CType(((withinThis.Width - alignThis.Width) / 2), Integer)

            End If

            ' The width is replaced last, because the offsets above need the container's original
            ' width.
            withinThis.Width = alignThis.Width
            Return withinThis
        End Function

        Public Shared Function HAlign(ByVal alignThis As Size, ByVal withinThis As Rectangle, ByVal anchorStyles As AnchorStyles) As Rectangle
            ' The Right anchor aligns to the right. Anchoring to neither Left nor Right centres.
            ' Left alone keeps X.
            If (anchorStyles And AnchorStyles.Right) <> 0 Then
                withinThis.X += (withinThis.Width - alignThis.Width)
            ElseIf anchorStyles = AnchorStyles.None OrElse (anchorStyles And (AnchorStyles.Left Or AnchorStyles.Right)) = 0 Then
                ' || to center in remaining space
                withinThis.X += CType(((withinThis.Width - alignThis.Width) / 2), Integer)
            End If

            withinThis.Width = alignThis.Width
            Return withinThis
        End Function


        Public Shared Function VAlign(ByVal alignThis As Size, ByVal withinThis As Rectangle, ByVal align As ContentAlignment) As Rectangle
            ' Bottom alignments put the bottom edges together, middle alignments split the
            ' leftover height, and top alignments keep Y.
            If (align And (ContentAlignment.BottomLeft Or ContentAlignment.BottomCenter Or ContentAlignment.BottomRight)) <> 0 Then
                withinThis.Y += (withinThis.Height - alignThis.Height)
            ElseIf (align And (ContentAlignment.MiddleLeft Or ContentAlignment.MiddleCenter Or ContentAlignment.MiddleRight)) <> 0 Then
                ' || to center in remaining space
                withinThis.Y += CType(((withinThis.Height - alignThis.Height) / 2), Integer)

            End If

            ' The height is replaced after the offset, which needs the original container height.
            withinThis.Height = alignThis.Height

            Return withinThis
        End Function

        Public Shared Function VAlign(ByVal alignThis As Size, ByVal withinThis As Rectangle, ByVal anchorStyles As AnchorStyles) As Rectangle
            ' The Bottom anchor aligns to the bottom. Anchoring to neither Top nor Bottom centres.
            ' Top alone keeps Y.
            If (anchorStyles And AnchorStyles.Bottom) <> 0 Then
                withinThis.Y += (withinThis.Height - alignThis.Height)
            ElseIf anchorStyles = AnchorStyles.None OrElse (anchorStyles And (AnchorStyles.Top Or AnchorStyles.Bottom)) = 0 Then
                ' || to center in remaining space
                withinThis.Y += CType(((withinThis.Height - alignThis.Height) / 2), Integer)
            End If

            withinThis.Height = alignThis.Height

            Return withinThis
        End Function

        ' returns the opposite
        Public Shared Function GetOppositeTextImageRelation(ByVal relation As TextImageRelation) As TextImageRelation
            ' Relies on TextImageRelation's bits matching AnchorStyles: ImageAboveText is Top,
            ' TextAboveImage is Bottom, ImageBeforeText is Left and TextBeforeImage is Right.
            ' Example: ImageBeforeText maps to Left, whose opposite Right reads back as
            ' TextBeforeImage.
            Return CType(GetOppositeAnchor(CType(relation, AnchorStyles)), TextImageRelation)
        End Function

        Private Shared Function GetOppositeAnchor(ByVal anchor As AnchorStyles) As AnchorStyles
            Dim result As AnchorStyles = AnchorStyles.None

            If anchor = AnchorStyles.None Then
                Return result
            Else
                ' Checks the four single bits 1, 2, 4 and 8 in turn and adds each one's opposite,
                ' so combined values map bit by bit. Example: Top Or Left becomes Bottom Or Right.
                Dim bitPlace As Integer = 1
                While bitPlace <= 8
                    Select Case CInt(anchor) And bitPlace
                        Case AnchorStyles.Top
                            result = result Or AnchorStyles.Bottom
                        Case AnchorStyles.Bottom
                            result = result Or AnchorStyles.Top
                        Case AnchorStyles.Left
                            result = result Or AnchorStyles.Right
                        Case AnchorStyles.Right

                            result = result Or AnchorStyles.Left
                    End Select
                    bitPlace <<= 1
                End While

            End If
            Return result
        End Function

        Public Shared Function AddAlignedRegion(ByVal textSize As Size, ByVal imageSize As Size, ByVal relation As TextImageRelation) As Size
            ' Example: text 30x13 and image 16x16 side by side make 46x16. Stacked they would make
            ' 30x29.
            Return AddAlignedRegionCore(textSize, imageSize, IsVerticalRelation(relation))
        End Function

        Public Shared Function AddAlignedRegionCore(ByVal currentSize As Size, ByVal contentSize As Size, ByVal vertical As Boolean) As Size
            If vertical Then
                currentSize.Width = Math.Max(currentSize.Width, contentSize.Width)
                currentSize.Height += contentSize.Height
                Return currentSize
            End If

            currentSize.Width += contentSize.Width
            currentSize.Height = Math.Max(currentSize.Height, contentSize.Height)
            Return currentSize
        End Function

        ' removes contentSize from currentSize, arranging content according to 'relation'.
        ' if relation is 'horizontal' then width of conentSize is removed from width of currentSize
        ' If relation is 'vertical' then hieght of contentSize is removed from height of currentSize
        Public Shared Function SubAlignedRegion(ByVal currentSize As Size, ByVal contentSize As Size, ByVal relation As TextImageRelation) As Size
            ' Example: the padded area 67x15 minus a 16x16 image placed beside the text leaves
            ' 51x15 for the text.
            Return SubAlignedRegionCore(currentSize, contentSize, IsVerticalRelation(relation))
        End Function

        Public Shared Function SubAlignedRegionCore(ByVal currentSize As Size, ByVal contentSize As Size, ByVal vertical As Boolean) As Size
            If vertical Then
                currentSize.Height -= contentSize.Height
                Return currentSize
            End If

            currentSize.Width -= contentSize.Width
            Return currentSize
        End Function

        ' given a rectangle, divide it into two maximal rectangles along an axis. 
        ' the first region is assigned the specified size allong the proper axis
        ' and the whole extent along the other axis.
        Public Shared Sub SplitRegion(ByVal bounds As Rectangle, ByVal specifiedContent As Size, ByVal region1Align As AnchorStyles, ByRef region1 As Rectangle, ByRef region2 As Rectangle)
            ' The relation arrives as an AnchorStyles value through the bit match noted above, so
            ' ImageBeforeText splits from the left. Example: (14, 4, 46, 16) with a 16-wide image
            ' gives (14, 4, 16, 16) and (30, 4, 30, 16). Any other value leaves both regions equal
            ' to bounds.
            region1 = bounds
            region2 = bounds

            Select Case region1Align
                Case AnchorStyles.Top
                    region1.Height = specifiedContent.Height
                    region2.Y += specifiedContent.Height
                    region2.Height -= specifiedContent.Height
                Case AnchorStyles.Bottom
                    region1.Y += (bounds.Height - specifiedContent.Height)
                    region1.Height = specifiedContent.Height
                    region2.Height -= specifiedContent.Height
                Case AnchorStyles.Left
                    region1.Width = specifiedContent.Width
                    region2.X += specifiedContent.Width
                    region2.Width -= specifiedContent.Width
                Case AnchorStyles.Right
                    region1.X += (bounds.Width - specifiedContent.Width)
                    region1.Width = specifiedContent.Width
                    region2.Width -= specifiedContent.Width
            End Select

        End Sub

        Public Shared Function UnionSizes(ByVal a As Size, ByVal b As Size) As Size
            ' The larger width and the larger height, each taken separately.
            Return New Size(Math.Max(a.Width, b.Width), Math.Max(a.Height, b.Height))
        End Function

        ''' <summary>
        ''' Moves each region's outer edge out to the bounds while their shared edge stays fixed.
        ''' Example with Left: (14, 4, 16, 16) and (30, 4, 30, 16) in (4, 4, 67, 16) become (4, 4,
        ''' 26, 16) and (30, 4, 41, 16).
        ''' </summary>
        Public Shared Sub ExpandRegionsToFillBounds(ByVal bounds As Rectangle, ByVal region1Align As AnchorStyles, ByRef region1 As Rectangle, ByRef region2 As Rectangle)
            Select Case region1Align
                Case AnchorStyles.Top

                    region1 = SubstituteSpecifiedBounds(bounds, region1, AnchorStyles.Bottom)
                    region2 = SubstituteSpecifiedBounds(bounds, region2, AnchorStyles.Top)
                Case AnchorStyles.Bottom

                    region1 = SubstituteSpecifiedBounds(bounds, region1, AnchorStyles.Top)
                    region2 = SubstituteSpecifiedBounds(bounds, region2, AnchorStyles.Bottom)


                Case AnchorStyles.Left

                    region1 = SubstituteSpecifiedBounds(bounds, region1, AnchorStyles.Right)

                    region2 = SubstituteSpecifiedBounds(bounds, region2, AnchorStyles.Left)
                Case AnchorStyles.Right

                    region1 = SubstituteSpecifiedBounds(bounds, region1, AnchorStyles.Left)

                    region2 = SubstituteSpecifiedBounds(bounds, region2, AnchorStyles.Right)

            End Select
        End Sub

        ' given an anchor specification and a preferred size, create a new rectangle that is the same as bounds 
        ' on non-specified axes, but is the same as preferredSize on specified axes
        Private Shared Function SubstituteSpecifiedBounds(ByVal originalBounds As Rectangle, ByVal substitutionBounds As Rectangle, ByVal specified As AnchorStyles) As Rectangle
            ' Each edge named in specified comes from substitutionBounds; every other edge comes
            ' from originalBounds.
            Dim left As Integer = If((specified And AnchorStyles.Left) <> 0, substitutionBounds.Left, originalBounds.Left)
            Dim top As Integer = If((specified And AnchorStyles.Top) <> 0, substitutionBounds.Top, originalBounds.Top)
            Dim right As Integer = If((specified And AnchorStyles.Right) <> 0, substitutionBounds.Right, originalBounds.Right)
            Dim bottom As Integer = If((specified And AnchorStyles.Bottom) <> 0, substitutionBounds.Bottom, originalBounds.Bottom)

            Return Rectangle.FromLTRB(left, top, right, bottom)
        End Function

        Public Shared Function ConvertZeroToUnbounded(ByVal size As Size) As Size
            ' Zero means unbounded on that axis, and Integer.MaxValue stands in for no limit.
            If size.Width = 0 Then
                size.Width = Integer.MaxValue
            End If

            If size.Height = 0 Then
                size.Height = Integer.MaxValue
            End If

            Return size


        End Function

    End Class

    ''' <summary>
    ''' Holds either an integer index or a string key into an ImageList, never both. Setting one
    ''' resets the other and switches _useIntegerIndex, and ActualIndex resolves whichever one is
    ''' active.
    ''' </summary>
    Friend Class Indexer

        Private _imageList As ImageList
        Private _index As Integer = -1
        Private _key As String = String.Empty
        Private _useIntegerIndex As Boolean = True

        Public Overridable ReadOnly Property ActualIndex() As Integer
            Get
                ' In integer mode the stored index is returned as it is, without checking it
                ' against the list.
                If UseIntegerIndex Then
                    Return Index
                End If
                If ImageList IsNot Nothing Then
                    ' In key mode the key is looked up on every read, which returns -1 when the
                    ' list has no such key.
                    Return ImageList.Images.IndexOfKey(Key)
                End If
                Return -1
            End Get
        End Property

        Public Overridable Property ImageList() As ImageList
            Get
                Return Me._imageList
            End Get
            Set(ByVal Value As ImageList)
                Me._imageList = Value
            End Set
        End Property

        Public Overridable Property Index() As Integer
            Get
                Return (_index)
            End Get
            Set(ByVal Value As Integer)
                ' Setting an index clears the key and switches the indexer to integer mode.
                _key = String.Empty
                _index = Value
                _useIntegerIndex = True
            End Set
        End Property

        Public Overridable Property Key() As String
            Get
                Return (_key)
            End Get
            Set(ByVal Value As String)
                _index = -1
                ' Nothing is stored as the empty string, so Key never returns Nothing.
                _key = If(Value Is Nothing, String.Empty, Value)
                _useIntegerIndex = False
            End Set
        End Property

        Protected Property UseIntegerIndex() As Boolean
            Get
                Return _useIntegerIndex
            End Get
            Set(ByVal Value As Boolean)
                _useIntegerIndex = Value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Reads its ImageList from the owning button, so all three of the button's indexers follow the
    ''' button's current list.
    ''' </summary>
    Friend Class ImageButtonImageIndexer
        Inherits Indexer

        Private _owner As ImageButton

        Public Sub New(ByVal owner As ImageButton)
            _owner = owner
        End Sub

        ''' <summary>
        ''' In integer mode, an index past the end is clamped to the last image. Example: three
        ''' images and index 9 give 2. This branch reads ImageList.Images with no null check, so
        ''' callers check ImageList first, as the Image getters do.
        ''' </summary>
        Public Overrides ReadOnly Property ActualIndex() As Integer
            Get
                If UseIntegerIndex Then
                    If Index >= ImageList.Images.Count Then
                        Return (ImageList.Images.Count - 1)
                    End If
                    Return (Index)
                End If
                If ImageList IsNot Nothing Then
                    Return ImageList.Images.IndexOfKey(Key)
                End If
                Return -1
            End Get
        End Property

        ''' <summary>
        ''' Always returns the owner's list. Assignments are ignored, so the list can only be
        ''' changed through the button.
        ''' </summary>
        Public Overrides Property ImageList() As ImageList
            Get
                If _owner IsNot Nothing Then
                    Return _owner.ImageList
                End If
                Return Nothing
            End Get
            Set(ByVal Value As ImageList)
                ' do nothing
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Shared helpers for text formats, alignment translation, disabled colours and images, and
    ''' colour maths, used by the button, its renderer and its layout.
    ''' </summary>
    Friend Class ControlPaintHelper
        ''' <summary>
        ''' ThreadStatic gives each thread its own lazily built ImageAttributes, so threads do not
        ''' share this GDI+ object.
        ''' </summary>
        <ThreadStatic()> _
        Private Shared disabledImageAttr As ImageAttributes
        Private Shared ReadOnly anyBottom As ContentAlignment = ContentAlignment.BottomLeft Or ContentAlignment.BottomCenter Or ContentAlignment.BottomRight
        Private Shared ReadOnly anyCenter As ContentAlignment = ContentAlignment.TopCenter Or ContentAlignment.MiddleCenter Or ContentAlignment.BottomCenter
        Private Shared ReadOnly anyMiddle As ContentAlignment = ContentAlignment.MiddleLeft Or ContentAlignment.MiddleCenter Or ContentAlignment.MiddleRight
        Private Shared ReadOnly anyRight As ContentAlignment = ContentAlignment.TopRight Or ContentAlignment.MiddleRight Or ContentAlignment.BottomRight
        Public Shared ReadOnly AnyBottomAlign As ContentAlignment = ContentAlignment.BottomLeft Or ContentAlignment.BottomCenter Or ContentAlignment.BottomRight
        Public Shared ReadOnly AnyCenterAlign As ContentAlignment = ContentAlignment.TopCenter Or ContentAlignment.MiddleCenter Or ContentAlignment.BottomCenter
        Public Shared ReadOnly AnyLeftAlign As ContentAlignment = ContentAlignment.TopLeft Or ContentAlignment.MiddleLeft Or ContentAlignment.BottomLeft
        Public Shared ReadOnly AnyMiddleAlign As ContentAlignment = ContentAlignment.MiddleLeft Or ContentAlignment.MiddleCenter Or ContentAlignment.MiddleRight
        Public Shared ReadOnly AnyRightAlign As ContentAlignment = ContentAlignment.TopRight Or ContentAlignment.MiddleRight Or ContentAlignment.BottomRight
        Public Shared ReadOnly AnyTopAlign As ContentAlignment = ContentAlignment.TopLeft Or ContentAlignment.TopCenter Or ContentAlignment.TopRight

        ''' <summary>
        ''' The horizontal part of an alignment as a StringAlignment. Example: MiddleRight gives
        ''' Far, TopCenter gives Center, and any Left alignment gives Near.
        ''' </summary>
        Friend Shared Function TranslateAlignment(ByVal align As ContentAlignment) As StringAlignment
            If (align And ControlPaintHelper.anyRight) <> 0 Then
                Return StringAlignment.Far
            ElseIf (align And ControlPaintHelper.anyCenter) <> 0 Then
                Return StringAlignment.Center
            End If
            Return StringAlignment.Near
        End Function

        ''' <summary>
        ''' The vertical part as a StringAlignment. Example: BottomLeft gives Far, MiddleRight gives
        ''' Center, and any Top alignment gives Near.
        ''' </summary>
        Friend Shared Function TranslateLineAlignment(ByVal align As ContentAlignment) As StringAlignment
            If (align And ControlPaintHelper.anyBottom) <> 0 Then
                Return StringAlignment.Far
            ElseIf (align And ControlPaintHelper.anyMiddle) <> 0 Then
                Return StringAlignment.Center


            End If
            Return StringAlignment.Near
        End Function

        Friend Shared Function StringFormatForAlignment(ByVal align As ContentAlignment) As StringFormat
            Dim format As New StringFormat()
            format.Alignment = ControlPaintHelper.TranslateAlignment(align)
            format.LineAlignment = ControlPaintHelper.TranslateLineAlignment(align)
            Return format



        End Function

        ''' <summary>
        ''' Builds the format in layers: alignment, then right-to-left direction, then ellipsis
        ''' trimming with a line limit, then how '&amp;' is handled, and finally measuring of
        ''' trailing spaces when the control auto-sizes.
        ''' </summary>
        Friend Shared Function CreateStringFormat(ByVal ctl As Control, ByVal textAlign As ContentAlignment, ByVal showEllipsis As Boolean, ByVal useMnemonic As Boolean, ByVal showKeyboardCues As Boolean) As StringFormat
            Dim stringFormat As StringFormat = ControlPaintHelper.StringFormatForAlignment(textAlign)
            If ctl.RightToLeft = RightToLeft.Yes Then
                stringFormat.FormatFlags = stringFormat.FormatFlags Or StringFormatFlags.DirectionRightToLeft

            End If
            If showEllipsis Then
                stringFormat.Trimming = StringTrimming.EllipsisCharacter
                stringFormat.FormatFlags = stringFormat.FormatFlags Or StringFormatFlags.LineLimit

            End If
            ' Without mnemonics '&' is drawn literally. With them, the underline is shown or
            ' hidden according to the keyboard-cue setting.
            If Not useMnemonic Then
                stringFormat.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.None
            ElseIf showKeyboardCues Then
                stringFormat.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show
            Else
                stringFormat.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Hide

            End If
            If ctl.AutoSize Then
                stringFormat.FormatFlags = stringFormat.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces

            End If
            Return stringFormat
        End Function

        ''' <summary>
        ''' Example: MiddleCenter with no ellipsis and mnemonics shown gives VerticalCenter,
        ''' HorizontalCenter, WordBreak and TextBoxControl.
        ''' </summary>
        Friend Shared Function CreateTextFormatFlags(ByVal ctl As Control, ByVal textAlign As ContentAlignment, ByVal showEllipsis As Boolean, ByVal useMnemonic As Boolean, ByVal showKeyboardCues As Boolean) As TextFormatFlags
            Dim flags As TextFormatFlags = ControlPaintHelper.TextFormatFlagsForAlignmentGDI(textAlign) Or TextFormatFlags.WordBreak Or TextFormatFlags.TextBoxControl
            If showEllipsis Then
                flags = flags Or TextFormatFlags.EndEllipsis

            End If
            If ctl.RightToLeft = RightToLeft.Yes Then
                flags = flags Or TextFormatFlags.RightToLeft

            End If
            ' NoPrefix returns at once, so HidePrefix is added only while mnemonics are in use and
            ' keyboard cues are hidden.
            If Not useMnemonic Then
                Return flags Or TextFormatFlags.NoPrefix
            ElseIf Not showKeyboardCues Then
                flags = flags Or TextFormatFlags.HidePrefix
            End If
            Return flags
        End Function

        Friend Shared Function TextFormatFlagsForAlignmentGDI(ByVal align As ContentAlignment) As TextFormatFlags
            Const defaultAlign As TextFormatFlags = TextFormatFlags.Default
            Dim flags As TextFormatFlags = defaultAlign
            flags = flags Or ControlPaintHelper.TranslateAlignmentForGDI(align)
            Return flags Or ControlPaintHelper.TranslateLineAlignmentForGDI(align)
        End Function

        ''' <summary>
        ''' Despite its name, this returns the vertical flag: Bottom, VerticalCenter or Top.
        ''' </summary>
        Friend Shared Function TranslateAlignmentForGDI(ByVal align As ContentAlignment) As TextFormatFlags
            If (align And ControlPaintHelper.anyBottom) <> 0 Then
                Return TextFormatFlags.Bottom
            ElseIf (align And ControlPaintHelper.anyMiddle) <> 0 Then
                Return TextFormatFlags.VerticalCenter

            End If
            Return TextFormatFlags.Top
        End Function

        ''' <summary>
        ''' Returns the horizontal flag: Right, HorizontalCenter or Left.
        ''' </summary>
        Friend Shared Function TranslateLineAlignmentForGDI(ByVal align As ContentAlignment) As TextFormatFlags
            If (align And ControlPaintHelper.anyRight) <> 0 Then
                Return TextFormatFlags.Right
            ElseIf (align And ControlPaintHelper.anyCenter) <> 0 Then
                Return TextFormatFlags.HorizontalCenter

            End If
            Return TextFormatFlags.Left
        End Function

        ''' <summary>
        ''' Against a background darker than SystemColors.Control, the text uses a darkened version
        ''' of that background; otherwise SystemColors.ControlDark.
        ''' </summary>
        Friend Shared Function DisabledTextColor(ByVal backColor As Color) As Color
            Dim foreColor As Color = SystemColors.ControlDark

            If ControlPaintHelper.IsDarker(backColor, SystemColors.Control) Then
                foreColor = ControlPaint.Dark(backColor)

            End If
            Return foreColor
        End Function


        ''' <summary>
        ''' Compares the HLS luminosity values, on a scale of 0 to 240; equal luminosity does not
        ''' count as darker.
        ''' </summary>
        Friend Shared Function IsDarker(ByVal c1 As Color, ByVal c2 As Color) As Boolean
            Dim hls1 As New HLSColor(c1)
            Dim hls2 As New HLSColor(c2)

            Return hls1.Luminosity < hls2.Luminosity
        End Function


        ''' <summary>
        ''' Both arguments are required. With unscaledImage, a grayed copy is drawn into a temporary
        ''' bitmap of the image's size and placed unscaled at the bounds' location, and the bitmap
        ''' is disposed after use. Otherwise the image is drawn grayed and scaled into imageBounds.
        ''' </summary>
        Friend Shared Sub DrawImageDisabled(ByVal graphics As Graphics, ByVal image As Image, ByVal imageBounds As Rectangle, ByVal background As Color, ByVal unscaledImage As Boolean)
            If graphics Is Nothing Then
                Throw New ArgumentNullException("graphics")
            End If
            If image Is Nothing Then
                Throw New ArgumentNullException("image")
            End If
            Dim sz As Size = image.Size
            ' The attributes are built on this thread's first call and reused afterwards.
            If disabledImageAttr Is Nothing Then

                Dim mtx As Single()() = {New Single() {0.2125F, 0.2125F, 0.2125F, 0.0F, 0.0F}, New Single() {0.2577F, 0.2577F, 0.2577F, 0.0F, 0.0F}, New Single() {0.0361F, 0.0361F, 0.0361F, 0.0F, 0.0F}, New Single() {0.0F, 0.0F, 0.0F, 1.0F, 0.0F}, New Single() {0.38F, 0.38F, 0.38F, 0.0F, 1.0F}}

                Dim cm As New ColorMatrix(mtx)

                disabledImageAttr = New ImageAttributes()
                disabledImageAttr.ClearColorKey()
                disabledImageAttr.SetColorMatrix(cm)
            End If
            If unscaledImage Then
                Dim temp As New Bitmap(image.Width, image.Height)
                Using tempGraphics As Graphics = Graphics.FromImage(temp)


                    tempGraphics.DrawImage(image, New Rectangle(0, 0, sz.Width, sz.Height), 0, 0, sz.Width, sz.Height, GraphicsUnit.Pixel, disabledImageAttr)
                End Using

                Using temp
                    graphics.DrawImageUnscaled(temp, imageBounds)
                End Using
            Else
                graphics.DrawImage(image, imageBounds, 0, 0, sz.Width, sz.Height, GraphicsUnit.Pixel, disabledImageAttr)

            End If
        End Sub


        ''' <summary>
        ''' Computes matrix2 times matrix1: entry (j, k) is row j of matrix2 dotted with column k of
        ''' matrix1. Both inputs must be 5x5 jagged arrays, the size ColorMatrix requires.
        ''' </summary>
        Friend Shared Function MultiplyColorMatrix(ByVal matrix1 As Single()(), ByVal matrix2 As Single()()) As ColorMatrix
            Const MATRIX_ORDER As Integer = 5
            Dim product As Single()() = New Single(MATRIX_ORDER - 1)() {}

            For i As Integer = 0 To MATRIX_ORDER - 1
                product(i) = New Single(MATRIX_ORDER - 1) {}
            Next

            Dim vector As Single() = New Single(MATRIX_ORDER - 1) {}

            For k As Integer = 0 To MATRIX_ORDER - 1
                For m As Integer = 0 To MATRIX_ORDER - 1
                    ' Column k of matrix1 is copied once and reused against every row of matrix2.
                    vector(m) = matrix1(m)(k)
                Next

                For j As Integer = 0 To MATRIX_ORDER - 1
                    Dim column As Single() = matrix2(j)

                    Dim sum As Single = 0.0F

                    For i As Integer = 0 To MATRIX_ORDER - 1
                        sum += column(i) * vector(i)
                    Next

                    product(j)(k) = sum
                Next
            Next

            Return New ColorMatrix(product)
        End Function

        ''' <summary>
        ''' Hue, luminosity and saturation on a scale of 0 to 240 (HLSMax), computed from RGB with
        ''' integer-rounded arithmetic.
        ''' </summary>
        Private Structure HLSColor
            Private Const ShadowAdj As Integer = -333
            Private Const HilightAdj As Integer = 500
            Private Const WatermarkAdj As Integer = -50
            Private Const Range As Integer = 240
            Private Const HLSMax As Integer = Range
            Private Const RGBMax As Integer = 255
            ''' <summary>
            ''' Works out to 160, the hue given to grays, which have no hue of their own.
            ''' </summary>
            Private Const Undefined As Integer = (HLSMax * 2) \ 3

            Private _hue As Integer
            Private _saturation As Integer
            Private _luminosity As Integer
            Private _isSystemColors_Control As Boolean

            Public Sub New(ByVal color As Color)
                ' Remembers whether the colour is the known SystemColors.Control, so Darker and
                ' Lighter can return the system shades for it.
                _isSystemColors_Control = (color.ToKnownColor() = SystemColors.Control.ToKnownColor())
                Dim r As Integer = color.R
                Dim [g] As Integer = color.G
                Dim b As Integer = color.B
                Dim cmax As Integer = Math.Max(Math.Max(r, [g]), b)
                Dim cmin As Integer = Math.Min(Math.Min(r, [g]), b)
                Dim sum As Integer = cmax + cmin
                ' Example: white gives (510 * 240 + 255) / 510 = 240.5, which rounds to 240
                ' because halves round to even. Black gives 0.5, which rounds to 0.
                _luminosity = CInt((CDbl(sum) * HLSMax + RGBMax) / (2 * RGBMax))
                Dim dif As Integer = cmax - cmin

                ' Equal channels mean a gray: saturation 0 and the Undefined hue.
                If dif = 0 Then
                    _saturation = 0
                    _hue = Undefined
                Else
                    ' saturation
                    If Luminosity <= (HLSMax \ 2) Then
                        ' Example: pure red has a sum of 255 and luminosity 120, so the saturation
                        ' is 61327.5 / 255 = 240.5, which rounds to 240.
                        _saturation = CInt((dif * HLSMax + (sum / 2)) / sum)
                    Else
                        ' Above half luminosity the saturation is measured against the distance
                        ' from white (2 * 255 - sum), not from black.
                        _saturation = CInt((dif * HLSMax + ((2 * RGBMax - sum) / 2)) / (2 * RGBMax - sum))

                    End If
                    ' hue
                    Dim Rdelta As Integer = CInt(((cmax - r) * (HLSMax \ 6) + (dif / 2)) / dif)
                    ' Each delta measures how far a channel falls below the maximum, in sixths of
                    ' the hue circle.
                    Dim Gdelta As Integer = CInt(((cmax - [g]) * (HLSMax \ 6) + (dif / 2)) / dif)
                    Dim Bdelta As Integer = CInt(((cmax - b) * (HLSMax \ 6) + (dif / 2)) / dif)

                    ' The hue sector follows the largest channel. Example: pure red has delta 0
                    ' for red and 40 for green and blue, so the hue is 40 - 40 = 0.
                    If r = cmax Then
                        _hue = Bdelta - Gdelta
                    ElseIf [g] = cmax Then
                        _hue = HLSMax \ 3 + Rdelta - Bdelta
                    Else
                        _hue = (2 * HLSMax) \ 3 + Gdelta - Rdelta

                    End If


                    ' Results outside 0 to 240 are wrapped back once in either direction.
                    If _hue < 0 Then
                        _hue += HLSMax

                    End If
                    If _hue > HLSMax Then
                        _hue -= HLSMax

                    End If
                End If
            End Sub

            Public ReadOnly Property Luminosity() As Integer
                Get
                    Return _luminosity
                End Get
            End Property

            ''' <summary>
            ''' For SystemColors.Control, 0 and 1 return ControlDark and ControlDarkDark, and other
            ''' values blend between those two. Any other colour gets a shadowed luminosity scaled
            ''' by percDarker.
            ''' </summary>
            Public Function Darker(ByVal percDarker As Single) As Color
                If _isSystemColors_Control Then
                    Select Case percDarker
                        Case 0
                            Return SystemColors.ControlDark
                        Case 1
                            Return SystemColors.ControlDarkDark
                        Case Else
                            ' fall through to the real code below - can happen on > 256 color displays
                            Dim ctlDark As Color = SystemColors.ControlDark
                            Dim ctlDarkDark As Color = SystemColors.ControlDarkDark
                            ' we can't call Darker on these values, it would just give us back the same color.
                            ' We want to darken the systemcolor - so that we can handle all colors correctly.
                            Dim redDelta As Byte = ctlDark.R - ctlDarkDark.R
                            Dim greenDelta As Byte = ctlDark.G - ctlDarkDark.G
                            Dim blueDelta As Byte = ctlDark.B - ctlDarkDark.B
                            Return Color.FromArgb(ctlDark.R - CByte(redDelta * percDarker), ctlDark.G - CByte(greenDelta * percDarker), ctlDark.B - CByte(blueDelta * percDarker))
                    End Select
                End If
                Dim oldLum As Integer = 0
                ' Example: luminosity 120 with ShadowAdj scaled gives 120 * 667 / 1000 = 80.04,
                ' which rounds to 80. Darker(0.5) then uses a luminosity of 40.
                Dim newLum As Integer = Me.NewLuma(ShadowAdj, True)

                Return ColorFromHLS(_hue, newLum - CInt((newLum - oldLum) * percDarker), _saturation)

            End Function

            ''' <summary>
            ''' Two values are equal only when hue, saturation, luminosity and the system-control
            ''' flag all match.
            ''' </summary>
            Public Overrides Function Equals(ByVal o As [Object]) As Boolean
                If Not TypeOf o Is HLSColor Then
                    Return False
                End If

                Dim hls As HLSColor = DirectCast(o, HLSColor)

                Return _hue = hls._hue AndAlso _saturation = hls._saturation AndAlso _luminosity = hls._luminosity AndAlso _isSystemColors_Control = hls._isSystemColors_Control
            End Function

            Public Shared Operator =(ByVal a As HLSColor, ByVal b As HLSColor) As Boolean
                Return a.Equals(b)
            End Operator

            Public Shared Operator <>(ByVal a As HLSColor, ByVal b As HLSColor) As Boolean
                Return Not a.Equals(b)
            End Operator

            ''' <summary>
            ''' The components are shifted and ORed, so equal values always give equal hash codes.
            ''' </summary>
            Public Overrides Function GetHashCode() As Integer
                Return (_hue << 6) Or (_saturation << 2) Or Luminosity
            End Function

            ''' <summary>
            ''' For SystemColors.Control, 0 and 1 return ControlLight and ControlLightLight. Any
            ''' other colour moves from its own luminosity toward a highlighted luminosity by
            ''' percLighter.
            ''' </summary>
            Public Function Lighter(ByVal percLighter As Single) As Color
                If _isSystemColors_Control Then

                    Select Case percLighter
                        Case 0
                            Return SystemColors.ControlLight
                        Case 1
                            Return SystemColors.ControlLightLight
                        Case Else
                            Dim ctlLight As Color = SystemColors.ControlLight
                            Dim ctlLightLight As Color = SystemColors.ControlLightLight


                            Dim redDelta As Byte = ctlLight.R - ctlLightLight.R
                            Dim greenDelta As Byte = ctlLight.G - ctlLightLight.G
                            Dim blueDelta As Byte = ctlLight.B - ctlLightLight.B
                            Return Color.FromArgb(ctlLight.R - CByte(redDelta * percLighter), ctlLight.G - CByte(greenDelta * percLighter), ctlLight.B - CByte(blueDelta * percLighter))
                    End Select
                End If
                Dim oldLum As Integer = Luminosity
                ' Example: luminosity 120 with HilightAdj scaled gives (120 * 500 + 241 * 500) /
                ' 1000 = 180.5, which rounds to 180. Lighter(0.5) then uses a luminosity of 150.
                Dim newLum As Integer = NewLuma(HilightAdj, True)
                Return ColorFromHLS(_hue, oldLum + CInt((newLum - oldLum) * percLighter), _saturation)
            End Function


            Private Function NewLuma(ByVal n As Integer, ByVal scale As Boolean) As Integer
                Return NewLuma(_luminosity, n, scale)
            End Function

            ''' <summary>
            ''' n is in thousandths. Scaled and positive, it moves the luminosity toward HLSMax + 1;
            ''' scaled and negative, it multiplies the luminosity by (1000 + n) / 1000. Unscaled, it
            ''' adds n * 240 / 1000 and clamps the result to the range 0 to 240.
            ''' </summary>
            Private Function NewLuma(ByVal luminosity As Integer, ByVal n As Integer, ByVal scale As Boolean) As Integer
                If n = 0 Then
                    Return luminosity
                End If
                If scale Then
                    If n > 0 Then
                        Return CInt((luminosity * (1000 - n) + (HLSMax + 1) * n) / 1000)
                    End If
                    Return CInt((luminosity * (n + 1000)) / 1000)
                End If
                Dim newLum As Integer = luminosity

                newLum += CInt((n * HLSMax) / 1000)

                If newLum < 0 Then
                    newLum = 0
                End If
                If newLum > HLSMax Then
                    newLum = HLSMax
                End If
                Return newLum
            End Function


            ''' <summary>
            ''' Converts back to RGB on the 0 to 255 scale. Grays map luminosity straight to a
            ''' channel value. Colours use the two intermediate values magic1 and magic2, which
            ''' HueToRGB blends for each channel, one third of the hue circle apart.
            ''' </summary>
            Private Function ColorFromHLS(ByVal hue As Integer, ByVal luminosity As Integer, ByVal saturation As Integer) As Color
                Dim r As Byte
                Dim g As Byte
                Dim b As Byte
                Dim magic1 As Integer
                Dim magic2 As Integer

                If saturation = 0 Then
                    ' Achromatic case
                    r = CByte((luminosity * RGBMax) / HLSMax)
                    ' Example: luminosity 120 with no saturation gives 120 * 255 / 240 = 127.5,
                    ' which rounds to 128 for all three channels.
                    [g] = r
                    b = r
                Else
                    ' Chromatic case
                    ' Set up magic numbers

                    If luminosity <= (HLSMax \ 2) Then
                        ' Up to half luminosity, magic2 scales the luminosity up by the
                        ' saturation. Above half, it adds the saturation and removes their
                        ' product, so magic2 never passes the top of the scale.
                        magic2 = CInt((luminosity * (HLSMax + saturation) + (HLSMax \ 2)) / HLSMax)
                    Else
                        magic2 = CInt(luminosity + saturation - ((luminosity * saturation) + (HLSMax \ 2)) / HLSMax)
                    End If
                    ' magic1 mirrors magic2 around the luminosity, and the two bound each
                    ' channel's range.
                    magic1 = 2 * luminosity - magic2
                    ' get RGB, change units from HLSMax to RGBMax
                    r = CByte(((HueToRGB(magic1, magic2, hue + (HLSMax \ 3)) * RGBMax) + (HLSMax \ 2)) / HLSMax)
                    [g] = CByte(((HueToRGB(magic1, magic2, hue) * RGBMax) + (HLSMax \ 2)) / HLSMax)
                    b = CByte(((HueToRGB(magic1, magic2, hue - (HLSMax \ 3)) * RGBMax) + (HLSMax \ 2)) / HLSMax)

                End If
                Return Color.FromArgb(r, [g], b)
            End Function

            ''' <summary>
            ''' The hue is first wrapped back into 0 to 240. The first sixth ramps from n1 to n2,
            ''' the range up to half holds n2, the range up to two thirds ramps back down, and the
            ''' rest holds n1.
            ''' </summary>
            Private Function HueToRGB(ByVal n1 As Integer, ByVal n2 As Integer, ByVal hue As Integer) As Integer
                ' range check: note values passed add/subtract thirds of range

                If hue < 0 Then
                    hue += HLSMax
                End If

                If hue > HLSMax Then
                    hue -= HLSMax
                End If
                ' return r,g, or b value from this tridrant
                If hue < (HLSMax \ 6) Then
                    Return CInt(n1 + ((n2 - n1) * hue + (HLSMax \ 12)) / (HLSMax \ 6))
                End If
                If hue < (HLSMax \ 2) Then
                    Return n2
                End If
                If hue < (HLSMax * 2 \ 3) Then
                    Return CInt(n1 + ((n2 - n1) * ((HLSMax * 2 \ 3) - hue) + (HLSMax \ 12)) / (HLSMax \ 6))
                End If
                Return n1

            End Function
        End Structure
    End Class

#End Region

    ''' <summary>
    ''' Each event in this class uses one of these delegates, all with the same sender and EventArgs
    ''' shape as EventHandler, and raises it through its overridable On method.
    ''' </summary>
    Public Delegate Sub DialogResultChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub ImageChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub ImageIndexChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub ImageKeyChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub ImageListChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

End Class
