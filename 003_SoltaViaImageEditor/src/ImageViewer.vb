' Extends the raster image viewer with two editing modes chosen by EditMode. In the default mode
' it draws a crop frame over the image as fitted into the control. The mouse handlers hit-test the
' frame and its four corner handles, then move or resize it in control coordinates. Each change is
' mirrored into image-pixel coordinates through the ClipRegion and ClipRegionScaled setters. In
' red-eye mode the frame is hidden, and mouse presses go to an annotation container whose draw and
' edit designers create, move and resize red rectangle marks, which GetRedEyeRectangles returns.
' Resize, image and transform events recompute the fitted bounds and the container geometry so
' that both overlays stay aligned with the picture.
Imports Leadtools.WinForms

Partial Public Class ImageViewer
    Inherits RasterImageViewer

#Region "Fields"
    ' an image has been clipped this means depending on the clipping we
    ' display the image differently
    Private m_ImageBounds As Rectangle
    ''' <summary>
    ''' Only the width-to-height ratio of this rectangle is read, by the resize path in MouseMove
    ''' when EnforceRelation is on.
    ''' </summary>
    Private m_DefaultClipRegion As Rectangle
    ''' <summary>
    ''' The crop frame in image-pixel coordinates; Rectangle.Empty makes RecRegionScaled spread the
    ''' frame over the whole displayed image.
    ''' </summary>
    Private m_ClipRegion As Rectangle
    ''' <summary>
    ''' The same frame in control coordinates, inside m_ImageBounds; the two ClipRegion properties
    ''' recompute each other, so assigning through a property keeps both in step.
    ''' </summary>
    Private m_ClipRegionScaled As Rectangle
    ''' <summary>
    ''' Drag state: None when idle, Move or Resize between a left press and its release in the
    ''' default mode.
    ''' </summary>
    Private m_CaptureMode As CaptureMode
    Private m_CaptureHandle As HandleType
    ''' <summary>
    ''' Mouse position and frame snapshot taken at the press; every MouseMove measures from these,
    ''' not from the previous move, so rounding does not build up during a drag.
    ''' </summary>
    Private m_CapturePoint As Point
    Private m_CaptureRegion As Rectangle
    Private m_ImageLib As ImageProcessingLibrary.ImageProcessing
    ''' <summary>
    ''' Starts as True, so resizing keeps the DefaultClipRegion ratio unless a caller turns it off.
    ''' </summary>
    Private m_EnforceRelation As Boolean
    ''' <summary>
    ''' Set on every press and cleared on release; red-eye cursor updates run only while no button
    ''' is held.
    ''' </summary>
    Private m_bMouseDown As Boolean
    Private SelectedPen As Leadtools.Annotations.AnnPen
    Private SelectedBrush As Leadtools.Annotations.AnnBrush
    Private m_Container As Leadtools.Annotations.AnnContainer
    ''' <summary>
    ''' Tolerance, in the container's hit-test units, for picking a mark and for picking one of its
    ''' control points; both start at 2 in InitAnnotations.
    ''' </summary>
    Private m_HitTestBuffer As Integer
    Private m_ControlPointsHitTestBuffer As Integer
    ''' <summary>
    ''' One control point instance placed in every slot of the edit designer by StartEdit.
    ''' </summary>
    Private m_ControlPoint As Leadtools.Annotations.AnnRectangleControlPoint
    Private m_OriginControlPoint As Leadtools.Annotations.AnnEllipseControlPoint
    ''' <summary>
    ''' The designer that currently receives mouse input: the draw designer armed by DoObject, the
    ''' edit designer set by StartEdit, or Nothing after EndDesigner.
    ''' </summary>
    Private m_Designer As Leadtools.Annotations.AnnDesigner
    ''' <summary>
    ''' The image whose Changed event is subscribed, kept so the handler can be removed when another
    ''' image is assigned.
    ''' </summary>
    Private m_HookedImage As Leadtools.RasterImage
#End Region

    Public Sub New()
        ' Called before any other setup in the constructor.
        Support.Unlock()

        m_ClipRegion = Rectangle.Empty
        m_ClipRegionScaled = Rectangle.Empty
        m_CaptureMode = CaptureMode.None
        m_ImageLib = New ImageProcessingLibrary.ImageProcessing
        m_EnforceRelation = True
        m_EditMode = EditModeType.None
        ' Builds the red-eye template and designers before any mouse input can reach them; the
        ' container itself is created later, once an image arrives.
        InitAnnotations()
        ' MouseDown is wired here, while the other mouse events use Handles clauses.
        AddHandler Me.MouseDown, AddressOf ImageViewer_MouseDown
    End Sub

#Region "Public Members"
    Public Property EditMode() As EditModeType
        Get
            Return m_EditMode
        End Get
        Set(ByVal value As EditModeType)
            ' Repaints only on a real change; OnPaint and PostImagePaint decide by this mode
            ' whether to draw the frame or the marks.
            If m_EditMode <> value Then
                m_EditMode = value
                Me.Invalidate()
            End If

        End Set
    End Property
    Private m_EditMode As EditModeType

    <System.ComponentModel.Browsable(False)>
    Public Property DefaultClipRegion As Rectangle
        Get
            Return m_DefaultClipRegion
        End Get
        Set(ByVal Value As Rectangle)
            m_DefaultClipRegion = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property ClipRegion As Rectangle
        Get
            Return m_ClipRegion
        End Get
        Set(ByVal Value As Rectangle)
            ' Takes image-pixel coordinates. RecRegionScaled then places the on-screen frame, for
            ' example (100,50,500,250) on a 1000-wide image shown 400 wide at (0,100) becomes
            ' (40,120,200,100).
            m_ClipRegion = Value
            RecRegionScaled()
        End Set
    End Property

    Private Property ClipRegionScaled As Rectangle
        Get
            Return m_ClipRegionScaled
        End Get
        Set(ByVal Value As Rectangle)
            ' Control-coordinate setter used by the mouse handlers; RecRegion converts back, so
            ' (40,120,200,100) with the same fit gives (100,50,500,250) again.
            m_ClipRegionScaled = Value
            RecRegion()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property EnforceRelation As Boolean
        Get
            Return m_EnforceRelation
        End Get
        Set(ByVal value As Boolean)
            m_EnforceRelation = value
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Any exception from painting is caught here and dropped, so a paint never propagates one.
        Try
            MyBase.OnPaint(e)

            ' Red-eye mode shows no frame at all, only the annotation marks drawn in
            ' PostImagePaint.
            If (DesignMode = True) Or m_EditMode = EditModeType.RemoveRedEyes Then
                Exit Sub
            End If

            Dim g As Graphics = e.Graphics
            Dim brush As SolidBrush
            Dim borderPen As Pen
            Dim recClipArea As Rectangle
            ' Shading is skipped during a drag and when the frame covers the whole image; MouseUp
            ' invalidates so the shading returns after the drag ends.
            If (m_CaptureMode = CaptureMode.None) And Not (Object.Equals(m_ClipRegionScaled, m_ImageBounds)) Then
                ' The left and right bands span only the frame's height, while the top and bottom
                ' bands span the full image width, so the four bands tile the area outside the
                ' frame without overlap.
                Dim leftRect As Rectangle = Rectangle.FromLTRB(m_ImageBounds.Left, Me.ClipRegionScaled.Top, Me.ClipRegionScaled.Left, Me.ClipRegionScaled.Bottom)
                Dim rightRect As Rectangle = Rectangle.FromLTRB(Me.ClipRegionScaled.Right, Me.ClipRegionScaled.Top, m_ImageBounds.Right, Me.ClipRegionScaled.Bottom)
                Dim topRect As Rectangle = Rectangle.FromLTRB(m_ImageBounds.Left, m_ImageBounds.Top, m_ImageBounds.Right, Me.ClipRegionScaled.Top)
                Dim bottomRect As Rectangle = Rectangle.FromLTRB(m_ImageBounds.Left, Me.ClipRegionScaled.Bottom, m_ImageBounds.Right, m_ImageBounds.Bottom)
                ' Alpha 200 of 255 dims the part of the picture outside the crop while leaving it
                ' faintly visible.
                brush = New SolidBrush(Color.FromArgb(200, Color.LightGray))
                g.FillRectangle(brush, leftRect)
                g.FillRectangle(brush, rightRect)
                g.FillRectangle(brush, topRect)
                g.FillRectangle(brush, bottomRect)
                brush.Dispose()
            End If

            borderPen = New Pen(Color.Gray)
            recClipArea = Me.ClipRegionScaled
            ' Inset alignment keeps the border pixels inside the frame rectangle rather than
            ' straddling its edge.
            borderPen.Alignment = Drawing2D.PenAlignment.Inset
            g.DrawRectangle(borderPen, recClipArea)
            borderPen.Dispose()

            brush = New SolidBrush(Color.Red)

            ' The four corner squares come from GetHandleRectangle, the same rectangles HitTest
            ' uses, so what is drawn matches what can be grabbed.
            g.FillRectangle(brush, Me.GetHandleRectangle(HandleType.SizeLeftTop))
            g.FillRectangle(brush, Me.GetHandleRectangle(HandleType.SizeRightTop))
            g.FillRectangle(brush, Me.GetHandleRectangle(HandleType.SizeRightBottom))
            g.FillRectangle(brush, Me.GetHandleRectangle(HandleType.SizeLeftBottom))
            brush.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Outside red-eye mode a left press on a handle starts resizing the frame and a press inside it
    ''' starts moving it; the point and the frame are kept for MouseMove to measure from. In red-eye
    ''' mode the press goes to the current designer first; when that does not take it, the rectangle
    ''' under the mouse is edited, or else a new one is drawn.
    ''' </summary>
    Private Sub ImageViewer_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            ' Set before the mode switch, so even an ignored press stops MouseMove from changing
            ' the red-eye cursor until MouseUp.
            m_bMouseDown = True

            Select Case EditMode
                Case EditModeType.None
                    If e.Button <> MouseButtons.Left Then Exit Sub
                    ' HitTest gives handles priority over the frame interior, so a press on a
                    ' corner resizes rather than moves.
                    Dim ht As HitTestInfo = Me.HitTest(e.X, e.Y)
                    Select Case ht.Type
                        Case HitTestType.Handle
                            m_CaptureMode = CaptureMode.Resize
                            m_CaptureHandle = ht.Handle
                        Case HitTestType.Region
                            m_CaptureMode = CaptureMode.Move
                        Case Else
                            Exit Sub
                    End Select
                    m_CapturePoint = e.Location
                    m_CaptureRegion = Me.ClipRegionScaled
                    ' Capturing the mouse keeps MouseMove and MouseUp arriving when the pointer
                    ' leaves the control mid-drag.
                    Me.Capture = True
                    Me.Invalidate()
                Case EditModeType.RemoveRedEyes
                    If m_Container Is Nothing Then Exit Sub
                    ' The current designer gets the press first; when it takes the press (for
                    ' example on a control point of the mark being edited), nothing more is done.
                    If m_Designer IsNot Nothing AndAlso m_Designer.MouseDown(e) Then Exit Sub

                    Dim obj As Leadtools.Annotations.AnnObject = Me.AnnHitTest(e.X, e.Y)
                    If obj IsNot Nothing Then
                        ' A press on an existing mark selects it for editing; a press on empty
                        ' image arms the draw designer. Either way the press is then forwarded so
                        ' that the same gesture starts the move or the drawing.
                        StartEdit(obj)
                    Else
                        DoObject()
                    End If
                    m_Designer.MouseDown(e)
            End Select

        Catch ex As Exception
        End Try
    End Sub

    Private Sub ImageViewer_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Try
            Select Case EditMode
                Case EditModeType.None
                    Select Case m_CaptureMode
                        Case CaptureMode.None
                            Dim ht As HitTestInfo = Me.HitTest(e.X, e.Y)
                            UpdateFrameCursor(ht)
                        Case CaptureMode.Move
                            ' The offset is measured from the press point and applied to the
                            ' snapshot. ValidateRegion then slides the result back inside the
                            ' image without changing its size.
                            Dim incX As Integer = e.X - m_CapturePoint.X
                            Dim incY As Integer = e.Y - m_CapturePoint.Y
                            Dim r As Rectangle = m_CaptureRegion
                            r.Offset(incX, incY)
                            Me.ClipRegionScaled = Me.ValidateRegion(r)
                            Me.Invalidate()
                        Case CaptureMode.Resize
                            Dim incX As Integer = e.X - m_CapturePoint.X
                            Dim incY As Integer = e.Y - m_CapturePoint.Y
                            Dim r As Rectangle = Me.m_CaptureRegion
                            ' Minimum frame side, in control pixels, while resizing.
                            Dim min As Integer = 50

                            ' For each corner, the offset is clamped first to keep at least min
                            ' pixels between opposite edges, then to keep the dragged edges inside
                            ' m_ImageBounds; the opposite corner stays fixed. For example,
                            ' dragging the right-bottom handle of a 200-wide frame at X=40 by -180
                            ' is cut to -150, leaving width 50.
                            Select Case m_CaptureHandle
                                Case HandleType.SizeLeftTop
                                    If r.Left + incX > r.Right - min Then incX = r.Right - min - r.Left
                                    If r.Top + incY > r.Bottom - min Then incY = r.Bottom - min - r.Top
                                    If r.X + incX < m_ImageBounds.X Then incX = m_ImageBounds.X - r.X
                                    If r.Y + incY < m_ImageBounds.Y Then incY = m_ImageBounds.Y - r.Y
                                    r.X += incX
                                    r.Y += incY
                                    r.Width -= incX
                                    r.Height -= incY
                                Case HandleType.SizeLeftBottom
                                    If r.Left + incX > r.Right - min Then incX = r.Right - min - r.Left
                                    If r.Bottom + incY < r.Top + min Then incY = r.Top + min - r.Bottom
                                    If r.X + incX < m_ImageBounds.X Then incX = m_ImageBounds.X - r.X
                                    If r.Bottom + incY > m_ImageBounds.Bottom Then incY = m_ImageBounds.Bottom - r.Bottom
                                    r.X += incX
                                    r.Width -= incX
                                    r.Height += incY
                                Case HandleType.SizeRightTop
                                    If r.Right + incX < r.Left + min Then incX = r.Left + min - r.Right
                                    If r.Y + incY > r.Bottom - min Then incY = r.Bottom - min - r.Y
                                    If r.Right + incX > m_ImageBounds.Right Then incX = m_ImageBounds.Right - r.Right
                                    If r.Y + incY < m_ImageBounds.Y Then incY = m_ImageBounds.Y - r.Y
                                    r.Width += incX
                                    r.Y += incY
                                    r.Height -= incY
                                Case HandleType.SizeRightBottom
                                    If r.Right + incX < r.Left + min Then incX = r.Left + min - r.Right
                                    If r.Bottom + incY < r.Top + min Then incY = r.Top + min - r.Bottom
                                    If r.Right + incX > m_ImageBounds.Right Then incX = m_ImageBounds.Right - r.Right
                                    If r.Bottom + incY > m_ImageBounds.Bottom Then incY = m_ImageBounds.Bottom - r.Bottom
                                    r.Width += incX
                                    r.Height += incY
                            End Select

                            If EnforceRelation Then
                                ' The ratio is taken from DefaultClipRegion. When the frame is
                                ' relatively wider the height is kept and the width shrunk, and
                                ' otherwise the width is kept and the height shrunk. For example,
                                ' with 400x300 (1.333) against a 200x100 frame (2.0), w becomes
                                ' 133 and h stays 100.
                                Dim targetRatio As Single = DefaultClipRegion.Width / DefaultClipRegion.Height
                                Dim frameRatio As Single = r.Width / r.Height
                                If targetRatio <> frameRatio Then
                                    If targetRatio > frameRatio Then
                                        Dim w As Integer = r.Width
                                        Dim h As Integer = CInt(r.Width / targetRatio)
                                        Select Case m_CaptureHandle
                                            Case HandleType.SizeLeftTop
                                                ' Moving the origin by the lost width and height
                                                ' keeps the right and bottom edges where they were,
                                                ' so the corner opposite the dragged one does not
                                                ' shift.
                                                r.X += r.Width - w
                                                r.Y += r.Height - h
                                                r.Width = w
                                                r.Height = h
                                            Case HandleType.SizeLeftBottom
                                                r.X += r.Width - w
                                                r.Width = w
                                                r.Height = h

                                            Case HandleType.SizeRightTop
                                                r.Y += r.Height - h
                                                r.Width = w
                                                r.Height = h
                                            Case HandleType.SizeRightBottom
                                                r.Width = w
                                                r.Height = h
                                        End Select
                                    Else
                                        Dim w As Integer = CInt(r.Height * targetRatio)
                                        Dim h As Integer = r.Height
                                        Select Case m_CaptureHandle
                                            Case HandleType.SizeLeftTop
                                                r.X += r.Width - w
                                                r.Y += r.Height - h
                                                r.Width = w
                                                r.Height = h
                                            Case HandleType.SizeLeftBottom
                                                r.X += r.Width - w
                                                r.Width = w
                                                r.Height = h

                                            Case HandleType.SizeRightTop
                                                r.Y += r.Height - h
                                                r.Width = w
                                                r.Height = h
                                            Case HandleType.SizeRightBottom
                                                r.Width = w
                                                r.Height = h
                                        End Select
                                    End If
                                End If
                            End If

                            ' Assigning through the property also updates the image-pixel
                            ' ClipRegion via RecRegion.
                            Me.ClipRegionScaled = r
                            Me.Invalidate()
                    End Select

                Case EditModeType.RemoveRedEyes
                    Dim pt As PointF = New PointF(e.X, e.Y)
                    Dim LogicalPt As PointF = New Leadtools.Transformer(Me.Transform).PointToLogical(pt)

                    If m_Designer IsNot Nothing Then
                        ' The designer sees every move, with or without a button held, so it can
                        ' draw a mark's rubber band or drag a mark.
                        m_Designer.MouseMove(e)
                    End If

                    If Me.m_Container IsNot Nothing Then
                        Dim physicalPoint As PointF = New Leadtools.Transformer(m_Container.Transform).PointToLogical(pt)
                        Dim obj As Leadtools.Annotations.AnnObject = Me.AnnHitTest(e.X, e.Y)
                        If obj IsNot Nothing Then
                        End If


                        ' With no button held, only the cursor changes: a pointer over a control
                        ' point of the mark being edited counts as on that mark's handle.
                        If m_bMouseDown = False Then
                            Dim hitTestHandle As Boolean = False
                            If m_Designer IsNot Nothing AndAlso TypeOf (m_Designer) Is Leadtools.Annotations.AnnEditDesigner Then
                                Dim editDesigner As Leadtools.Annotations.AnnEditDesigner = CType(m_Designer, Leadtools.Annotations.AnnEditDesigner)
                                If Me.HitTestDesignerControlPoints(editDesigner, New Leadtools.Annotations.AnnPoint(e.X, e.Y)) Then
                                    hitTestHandle = True
                                    obj = editDesigner.EditObject
                                End If
                            End If

                            UpdateAnnotationCursor(obj, hitTestHandle)
                        End If
                    End If


            End Select

        Catch ex As Exception
        End Try
    End Sub

    Private Sub ImageViewer_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        Try
            m_bMouseDown = False

            Select Case EditMode
                Case EditModeType.None
                    ' Releases the capture taken in MouseDown and ends the drag; the repaint
                    ' brings back the shading that OnPaint skips while dragging.
                    Me.Capture = False
                    m_CaptureMode = CaptureMode.None
                    Me.Invalidate()
                Case EditModeType.RemoveRedEyes
                    If m_Designer IsNot Nothing Then
                        ' Completing the gesture in the designer finishes a drawn mark (raising
                        ' DrawDesigner_Draw) or an edit.
                        m_Designer.MouseUp(e)
                    End If
            End Select

        Catch ex As Exception
        End Try
    End Sub


    Private Sub ImageViewer_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' Deletion applies only in red-eye mode.
        If e.KeyValue = Keys.Delete AndAlso m_EditMode = EditModeType.RemoveRedEyes Then
            DeleteSelectedObject()
        End If

    End Sub

    Public Function HitTest(ByVal position As Point) As HitTestInfo
        ' Convenience overload for a Point.
        Return HitTest(position.X, position.Y)
    End Function

    ''' <summary>
    ''' Checks run from least to most specific, and each later match overwrites the earlier one. A
    ''' point on a corner handle, which lies inside the frame, therefore reports Handle. Where
    ''' handles overlap on a tiny frame, the last matching test (left-bottom) wins.
    ''' </summary>
    Public Function HitTest(ByVal x As Integer, ByVal y As Integer) As HitTestInfo
        Dim info As New HitTestInfo
        info.Type = HitTestType.None
        If m_ClipRegionScaled.Contains(x, y) Then
            info.Type = HitTestType.Region
        End If
        If GetHandleRectangle(HandleType.SizeLeftTop).Contains(x, y) Then
            info.Type = HitTestType.Handle
            info.Handle = HandleType.SizeLeftTop
        End If
        If GetHandleRectangle(HandleType.SizeRightTop).Contains(x, y) Then
            info.Type = HitTestType.Handle
            info.Handle = HandleType.SizeRightTop
        End If
        If GetHandleRectangle(HandleType.SizeRightBottom).Contains(x, y) Then
            info.Type = HitTestType.Handle
            info.Handle = HandleType.SizeRightBottom
        End If
        If GetHandleRectangle(HandleType.SizeLeftBottom).Contains(x, y) Then
            info.Type = HitTestType.Handle
            info.Handle = HandleType.SizeLeftBottom
        End If
        Return info
    End Function


#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Each handle is a HandleSize square placed inside the frame at its corner, so it never sticks
    ''' out past m_ImageBounds. An unrecognised value yields an empty rectangle.
    ''' </summary>
    Private Function GetHandleRectangle(ByVal handle As HandleType) As Rectangle
        Dim recHandle As Rectangle
        Select Case handle
            Case HandleType.SizeLeftTop
                recHandle = New Rectangle(Me.ClipRegionScaled.Left, Me.ClipRegionScaled.Top, HandleSize, HandleSize)
            Case HandleType.SizeRightTop
                recHandle = New Rectangle(Me.ClipRegionScaled.Right - HandleSize, Me.ClipRegionScaled.Top, HandleSize, HandleSize)
            Case HandleType.SizeRightBottom
                recHandle = New Rectangle(Me.ClipRegionScaled.Right - HandleSize, Me.ClipRegionScaled.Bottom - HandleSize, HandleSize, HandleSize)
            Case HandleType.SizeLeftBottom
                recHandle = New Rectangle(Me.ClipRegionScaled.Left, Me.ClipRegionScaled.Bottom - HandleSize, HandleSize, HandleSize)
        End Select
        Return recHandle
    End Function

    ''' <summary>
    ''' Fits the image into DisplayRectangle, keeping its aspect ratio and centring it on the spare
    ''' axis. For example, a 1000x500 image in a 400x400 display has ratio 0.5 against 1.0, so it
    ''' fills the width: (0,100,400,200).
    ''' </summary>
    Private Sub GetImageBounds()
        Dim recBounds As Rectangle
        If Not Me.Image Is Nothing Then
            Dim sizeI As Size = Me.Image.ImageSize
            Dim imageRatio As Single
            imageRatio = sizeI.Height / Me.Image.ImageSize.Width
            Dim displayRatio As Single
            displayRatio = Me.DisplayRectangle.Height / Me.DisplayRectangle.Width
            Dim bF As New RectangleF
            If displayRatio < imageRatio Then
                bF.Y = 0
                bF.Height = Me.DisplayRectangle.Height
                bF.Width = Me.DisplayRectangle.Height / imageRatio
                bF.X = (Me.DisplayRectangle.Width - bF.Width) / 2
            Else
                bF.X = 0
                bF.Width = Me.DisplayRectangle.Width
                bF.Height = Me.DisplayRectangle.Width * imageRatio
                bF.Y = (Me.DisplayRectangle.Height - bF.Height) / 2
            End If
            ' X and Y are truncated while the width and height are rounded, giving whole-pixel
            ' bounds that every other frame calculation measures against.
            recBounds.X = Fix(bF.X)
            recBounds.Y = Fix(bF.Y)
            recBounds.Width = Math.Round(bF.Width)
            recBounds.Height = Math.Round(bF.Height)
        Else
            ' Without an image the whole display area acts as the bounds.
            recBounds = Me.DisplayRectangle
        End If
        m_ImageBounds = recBounds
    End Sub

    ''' <summary>
    ''' Slides a rectangle inside m_ImageBounds while keeping its size, and floors the size at 1.
    ''' For example, bounds (0,100,400,200) turn (350,90,100,50) into (300,100,100,50). A rectangle
    ''' larger than the bounds ends up flush with the right and bottom edges.
    ''' </summary>
    Private Function ValidateRegion(ByVal r As Rectangle) As Rectangle
        Dim shift As Integer
        If r.X < m_ImageBounds.X Then
            shift = m_ImageBounds.X - r.X
            r.X += shift
        End If
        If r.Y < m_ImageBounds.Y Then
            shift = m_ImageBounds.Y - r.Y
            r.Y += shift
        End If
        If r.Right > m_ImageBounds.Right Then
            shift = m_ImageBounds.Right - r.Right
            r.X += shift
        End If
        If r.Bottom > m_ImageBounds.Bottom Then
            shift = m_ImageBounds.Bottom - r.Bottom
            r.Y += shift
        End If

        If r.Width < 1 Then
            r.Width = 1
        End If
        If r.Height < 1 Then
            r.Height = 1
        End If
        If r.Left > r.Right Or r.Top > r.Bottom Then
            Dim x As Integer = Math.Min(r.Left, r.Right)
            Dim y As Integer = Math.Min(r.Top, r.Bottom)
            r = New Rectangle(x, y, Math.Abs(r.Width), Math.Abs(r.Height))
        End If

        Return r
    End Function

    ''' <summary>
    ''' Same shifting and size floor as the one-argument overload; this one also reads Image.Width,
    ''' so it needs an image to be loaded.
    ''' </summary>
    Private Function ValidateRegion(ByVal r As Rectangle, ByVal handle As HandleType) As Rectangle
        Dim shift As Integer
        If r.X < m_ImageBounds.X Then
            shift = m_ImageBounds.X - r.X
            r.X += shift
        End If
        If r.Y < m_ImageBounds.Y Then
            shift = m_ImageBounds.Y - r.Y
            r.Y += shift
        End If
        If r.Right > m_ImageBounds.Right Then
            shift = m_ImageBounds.Right - r.Right
            r.X += shift
        End If
        If r.Bottom > m_ImageBounds.Bottom Then
            shift = m_ImageBounds.Bottom - r.Bottom
            r.Y += shift
        End If
        Dim pImage As Single = Me.Image.Width / Me.m_ImageBounds.Width
        Dim imgWidth As Integer = CInt(r.Width * pImage)
        Dim imgHeight As Integer = CInt(r.Height * pImage)
        If imgWidth < 10 Then
        End If

        If r.Width < 1 Then
            r.Width = 1
        End If
        If r.Height < 1 Then
            r.Height = 1
        End If
        If r.Left > r.Right Or r.Top > r.Bottom Then
            Dim x As Integer = Math.Min(r.Left, r.Right)
            Dim y As Integer = Math.Min(r.Top, r.Bottom)
            r = New Rectangle(x, y, Math.Abs(r.Width), Math.Abs(r.Height))
        End If
        Return r
    End Function

    Private Sub RecRegionScaled()
        ' No image or an empty ClipRegion means the frame covers the whole displayed image.
        If Me.Image Is Nothing Or Object.Equals(m_ClipRegion, Rectangle.Empty) Then
            m_ClipRegionScaled = m_ImageBounds
        Else
            ' One coefficient serves both axes, because GetImageBounds keeps the image's aspect
            ' ratio when fitting it.
            Dim coef As Single = Me.m_ImageBounds.Width / Me.Image.Width
            m_ClipRegionScaled.X = CInt(m_ClipRegion.X * coef + m_ImageBounds.X)
            m_ClipRegionScaled.Y = CInt(m_ClipRegion.Y * coef + m_ImageBounds.Y)
            m_ClipRegionScaled.Width = CInt(m_ClipRegion.Width * coef)
            m_ClipRegionScaled.Height = CInt(m_ClipRegion.Height * coef)
        End If
    End Sub

    Private Sub RecRegion()
        ' Without an image m_ClipRegion is left as it was, since there is no pixel scale to
        ' convert with.
        If Not Me.Image Is Nothing Then
            Dim coef As Single = Me.Image.Width / Me.m_ImageBounds.Width
            m_ClipRegion.X = CInt((m_ClipRegionScaled.X - m_ImageBounds.X) * coef)
            m_ClipRegion.Y = CInt((m_ClipRegionScaled.Y - m_ImageBounds.Y) * coef)
            m_ClipRegion.Width = CInt(m_ClipRegionScaled.Width * coef)
            m_ClipRegion.Height = CInt(m_ClipRegionScaled.Height * coef)
        End If
    End Sub

    ''' <summary>
    ''' Diagonal sizing cursors match the corner being hovered, and the four-way cursor marks the
    ''' movable interior.
    ''' </summary>
    Private Sub UpdateFrameCursor(ByVal ht As HitTestInfo)
        Select Case ht.Type
            Case HitTestType.None
                Me.Cursor = Cursors.Default
            Case HitTestType.Region
                Me.Cursor = Cursors.SizeAll
            Case HitTestType.Handle

                Select Case ht.Handle
                    Case HandleType.SizeLeftTop
                        Me.Cursor = Cursors.SizeNWSE
                    Case HandleType.SizeLeftBottom
                        Me.Cursor = Cursors.SizeNESW
                    Case HandleType.SizeRightTop
                        Me.Cursor = Cursors.SizeNESW
                    Case HandleType.SizeRightBottom
                        Me.Cursor = Cursors.SizeNWSE
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Cursor choice: Cross over empty image or over a mark other than the one being edited;
    ''' NoMove2D over the edited mark's body, or over any mark when nothing is being edited; SizeAll
    ''' over the edited mark's control points.
    ''' </summary>
    Private Sub UpdateAnnotationCursor(ByVal obj As Leadtools.Annotations.AnnObject, ByVal onHandle As Boolean)
        ' update mouse cursor and the focus rectangle
        If obj IsNot Nothing Then
            Dim newObjectEditing As Leadtools.Annotations.AnnObject = Nothing
            Dim editDesigner As Leadtools.Annotations.AnnEditDesigner
            If m_Designer IsNot Nothing AndAlso TypeOf (m_Designer) Is Leadtools.Annotations.AnnEditDesigner Then
                editDesigner = CType(m_Designer, Leadtools.Annotations.AnnEditDesigner)
                If editDesigner IsNot Nothing Then
                    newObjectEditing = editDesigner.EditObject
                End If
            End If
            ' The following code checks if the mouse is over the edited object
            ' or not. If there is an already edited object and we are moving
            ' the mouse over this object we should show different cursor
            ' than if the mouse is currently over other object.
            If newObjectEditing IsNot Nothing Then
                If newObjectEditing Is obj Then
                    If onHandle = True Then
                        Me.Cursor = Cursors.SizeAll
                    Else
                        Me.Cursor = Cursors.NoMove2D
                    End If
                Else
                    Me.Cursor = Cursors.Cross
                End If
            Else
                Me.Cursor = Cursors.NoMove2D
            End If
        Else
            Me.Cursor = Cursors.Cross
        End If
    End Sub

    Private Sub ImageViewer_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        ' Cancel any operation if the designer's owner lost the focus
        If m_Designer IsNot Nothing Then
            m_Designer.Cancel()
        End If
    End Sub

    Private Sub ImageViewer_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Bounds must be refitted before RecRegionScaled, which scales from m_ImageBounds; the
        ' image-pixel ClipRegion is kept, so the frame follows the picture.
        GetImageBounds()
        RecRegionScaled()
        Me.Invalidate()
    End Sub

    Private Sub ImageViewer_ImageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ImageChanged
        Me.GetImageBounds()
        RecRegionScaled()
        ' An existing container is kept and only re-sized to the new image after the current
        ' designer ends. The first image creates one.
        If m_Container IsNot Nothing Then
            EndDesigner()
            InitContainer(False)
        ElseIf Image IsNot Nothing Then
            InitContainer(True)
        End If
        Invalidate()

        ' The old image is unhooked before the new one is hooked, so only the displayed image's
        ' changes refit the frame.
        If m_HookedImage IsNot Nothing Then
            RemoveHandler m_HookedImage.Changed, AddressOf Image_Changed
        End If
        m_HookedImage = Image
        If Image IsNot Nothing Then
            AddHandler Image.Changed, AddressOf Image_Changed
        End If
    End Sub

    ''' <summary>
    ''' Pixel-level changes to the displayed image (such as a size change) refit the bounds and the
    ''' frame just as a new image does.
    ''' </summary>
    Private Sub Image_Changed(ByVal sender As Object, ByVal e As Leadtools.RasterImageChangedEventArgs)
        Me.GetImageBounds()
        Me.RecRegionScaled()
        Me.Invalidate()
    End Sub

    Private Sub ImageViewer_TransformChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TransformChanged
        If m_Container IsNot Nothing Then
            ' A cloned matrix is given to the container so marks follow zoom and scroll; the
            ' bounds are reset to the image size.
            m_Container.Transform = Me.Transform.Clone()
            m_Container.Bounds = New Leadtools.Annotations.AnnRectangle(0.0!, 0.0!, Me.ImageSize.Width, Me.ImageSize.Height)
        End If
    End Sub

    Private Sub ImageViewer_PostImagePaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.PostImagePaint
        ' Marks are painted after the image and only in red-eye mode, so they sit on top of the
        ' picture and disappear in crop mode.
        If m_Container IsNot Nothing AndAlso EditMode = EditModeType.RemoveRedEyes Then
            m_Container.Draw(e.Graphics)
        End If
    End Sub

#Region "Annotations"

    Private Sub DrawDesigner_Draw(ByVal sender As Object, ByVal e As Leadtools.Annotations.AnnDrawDesignerEventArgs)
        ' After a drawing ends or is cancelled, DoObject re-arms the draw designer for the next
        ' mark. A finished mark is then put into edit at once, so it shows as selected.
        Select Case e.OperationStatus
            Case Leadtools.Annotations.AnnDesignerOperationStatus.Canceled
                DoObject()
            Case Leadtools.Annotations.AnnDesignerOperationStatus.End
                DoObject()
                If StartEdit(e.Object) Then
                    Dim pt As Point = Me.PointToClient(System.Windows.Forms.Cursor.Position)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' The red-eye tool: a red rectangle as the template of every mark, the draw designer that
    ''' copies it on a drag and the edit designer that moves and resizes a mark.
    ''' </summary>
    Private Sub InitAnnotations()
        ' Marks use a 2-unit red outline over a red fill of alpha 48, keeping the eye area visible
        ' underneath.
        SelectedPen = New Leadtools.Annotations.AnnPen(Color.Red, 2)
        SelectedBrush = New Leadtools.Annotations.AnnBrush(Color.FromArgb(48, Color.Red))
        m_HitTestBuffer = 2
        m_ControlPointsHitTestBuffer = 2
        m_ControlPoint = New Leadtools.Annotations.AnnRectangleControlPoint()

        ' The draw designer copies this template for every new mark, so these pen and brush
        ' settings apply to all of them.
        Dim template As New Leadtools.Annotations.AnnRectangleObject()
        template.Pen = SelectedPen
        template.Brush = SelectedBrush

        Dim drawDesigner As New Leadtools.Annotations.AnnDrawDesigner()
        AddHandler drawDesigner.Draw, AddressOf DrawDesigner_Draw
        Dim editDesigner As New AnnRectangleEditDesignerEx()
        AddHandler editDesigner.Edit, AddressOf EditDesigner_Edit

        ' The template, the draw designer and the edit designer are bundled so DoObject and
        ' StartEdit can reach them through one field.
        m_RedEyesTool = New ToolItem(template, drawDesigner, editDesigner)
    End Sub

    Private Sub EditDesigner_Edit(ByVal sender As Object, ByVal e As Leadtools.Annotations.AnnEditDesignerEventArgs)
    End Sub

    ''' <summary>
    ''' Edit designer that exposes only four of the base rectangle designer's control points, the
    ''' even-numbered ones.
    ''' </summary>
    Private Class AnnRectangleEditDesignerEx
        Inherits Leadtools.Annotations.AnnRectangleEditDesigner

        ' We show only four control points
        Public Overrides ReadOnly Property ControlPointCount() As Integer
            Get
                Return 4
            End Get
        End Property

        Public Overrides Function GetControlPointsLocation() As Leadtools.Annotations.AnnPoint()
            Dim pts As Leadtools.Annotations.AnnPoint() = MyBase.GetControlPointsLocation()
            Dim result As Leadtools.Annotations.AnnPoint() = New Leadtools.Annotations.AnnPoint(3) {}

            ' The following code returns the 4 points required to draw our own control points for resizing
            result(0) = pts(0)
            ' Slots 0 to 3 take the base locations 0, 2, 4 and 6.
            result(1) = pts(2)
            result(2) = pts(4)
            result(3) = pts(6)

            Return result
        End Function

        ''' <summary>
        ''' Maps the reduced index back to the base numbering, for example slot 1 becomes base point
        ''' 2, so the base class resizes from the matching point.
        ''' </summary>
        Protected Overrides Function StartWorking(ByVal operation As Leadtools.Annotations.AnnEditDesignerOperation, ByVal controlPointIndex As Integer, ByVal clipCursor As Boolean, ByVal hittestObject As Object) As Boolean
            ' Multiply the resulting index of the orignal ControlPoints by 2 so we can use the 4 points.
            Return MyBase.StartWorking(operation, controlPointIndex * 2, clipCursor, hittestObject)
        End Function
    End Class

    ''' <summary>
    ''' Looks for a mark at a control-coordinate point in pixel units with m_HitTestBuffer
    ''' tolerance. It returns Nothing without an image, and when an image is loaded it needs
    ''' m_Container to exist.
    ''' </summary>
    Private Function AnnHitTest(ByVal x As Double, ByVal y As Double) As Leadtools.Annotations.AnnObject
        Dim obj As Leadtools.Annotations.AnnObject = Nothing
        If Image IsNot Nothing Then
            Dim pt As New Leadtools.Annotations.AnnPoint(CSng(x), CSng(y), Leadtools.Annotations.AnnUnit.Pixel)
            obj = m_Container.HitTest(pt, m_HitTestBuffer)
        End If
        Return obj
    End Function

    Private Function HitTestDesignerControlPoints(ByVal editDesigner As Leadtools.Annotations.AnnEditDesigner, ByVal testPoint As Leadtools.Annotations.AnnPoint) As Boolean
        ' This function checks if the mouse is over any control point of the designer.
        ' It's typcially called for the designer used for editing. The control points
        ' are highlighted when the mouse is over them.
        Dim objTransform As Drawing2D.Matrix = editDesigner.EditObject.PhysicalTransform
        Dim cntrlPoints As Leadtools.Annotations.AnnPoint() = editDesigner.GetControlPointsLocation()

        If cntrlPoints IsNot Nothing Then
            ' The edited mark's physical transform maps its control points to screen positions,
            ' where each is tested against the point with m_ControlPointsHitTestBuffer; the first
            ' hit returns True.
            Dim transformer As Leadtools.Annotations.AnnTransformer = _
                New Leadtools.Annotations.AnnTransformer(Me.m_Container.UnitConverter, objTransform)
            ' Convert the logical points to Physical (the control points will have the same size at any zooming)
            cntrlPoints = transformer.PointToPhysical(cntrlPoints)

            Dim i As Integer
            For i = 0 To cntrlPoints.Length - 1
                If editDesigner.ControlPoints.Item(i) IsNot Nothing _
                    AndAlso editDesigner.ControlPoints.Item(i).HitTest( _
                                        testPoint, cntrlPoints(i), m_Container.UnitConverter, m_ControlPointsHitTestBuffer) Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' A missing container is always created; an existing one is replaced only when recreate is
    ''' True and is otherwise reused with its marks.
    ''' </summary>
    Private Sub InitContainer(ByVal recreate As Boolean)
        If Me.m_Container Is Nothing Then
            Me.m_Container = New Leadtools.Annotations.AnnContainer()
        ElseIf recreate Then
            Me.m_Container = New Leadtools.Annotations.AnnContainer()
        End If

        ' Bounds cover the whole image, and the transform is cloned from the viewer so marks line
        ' up with the displayed pixels.
        Me.m_Container.Bounds = New Leadtools.Annotations.AnnRectangle(0.0!, 0.0!, Me.ImageSize.Width, Me.ImageSize.Height)
        m_Container.Transform = Me.Transform.Clone()
        Dim g As Graphics = Me.CreateGraphics()
        ' The unit converter uses the control's screen resolution; the temporary Graphics is
        ' disposed right away.
        m_Container.UnitConverter = New Leadtools.Annotations.AnnUnitConverter(g.DpiX, g.DpiY)
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Puts the given mark into the red-eye tool's edit designer and makes that designer current.
    ''' Every control point slot shares m_ControlPoint, and rotation is turned off. The result is
    ''' always True.
    ''' </summary>
    Private Function StartEdit(ByVal obj As Leadtools.Annotations.AnnObject) As Boolean
        Dim editDesigner As Leadtools.Annotations.AnnEditDesigner = Nothing
        editDesigner = m_RedEyesTool.EditDesigner
        editDesigner.EditObject = obj
        Dim i As Integer
        For i = 0 To editDesigner.ControlPoints.Count - 1
            editDesigner.ControlPoints.Item(i) = m_ControlPoint
        Next

        editDesigner.Owner = Me
        editDesigner.ClipCursor = True
        editDesigner.Container = m_Container

        ' Set the hit test buffer for the designer
        editDesigner.HitTestBuffer = m_HitTestBuffer
        ' Set the control points hit test buffer for the designer
        editDesigner.ControlPointsHitTestBuffer = m_ControlPointsHitTestBuffer
        ' Remove rotate grip
        editDesigner.Rotate = False
        ' Begin editing the object
        editDesigner.Start()

        m_Designer = editDesigner
        Return True
    End Function

    ''' <summary>
    ''' Ends the current designer so the next press starts from nothing; an edit designer is told to
    ''' finish its edit before being dropped.
    ''' </summary>
    Private Sub EndDesigner()
        ' Clear the previous designer (if any)
        If m_Designer IsNot Nothing Then
            ' End called edit designer to finish editing  
            If m_Designer.GetType() Is GetType(Leadtools.Annotations.AnnEditDesigner) Then
                CType(m_Designer, Leadtools.Annotations.AnnEditDesigner).End()
            End If
            m_Designer = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Value type holding a template object and the two designers that draw and edit copies of it.
    ''' </summary>
    Private Structure ToolItem
        Public [Object] As Leadtools.Annotations.AnnObject
        Public DrawDesigner As Leadtools.Annotations.AnnDrawDesigner
        Public EditDesigner As Leadtools.Annotations.AnnEditDesigner
        Public Sub New(ByVal obj As Leadtools.Annotations.AnnObject, ByVal newDrawDesigner As Leadtools.Annotations.AnnDrawDesigner, ByVal newEditDesigner As Leadtools.Annotations.AnnEditDesigner)
            Me.[Object] = obj
            Me.DrawDesigner = newDrawDesigner
            Me.EditDesigner = newEditDesigner
        End Sub
    End Structure

    Private m_CurrentObject As ToolItem

    Private m_RedEyesTool As ToolItem

    ''' <summary>
    ''' Discards any current designer and arms the red-eye draw designer on the container with the
    ''' template. The next press forwarded to it starts drawing a new mark.
    ''' </summary>
    Private Sub DoObject()
        ' End the current designer & create a new one based on the current tool selected
        EndDesigner()
        m_RedEyesTool.DrawDesigner.Owner = Me
        m_RedEyesTool.DrawDesigner.ClipCursor = True
        m_RedEyesTool.DrawDesigner.Container = m_Container

        ' Set the tool's object as template
        m_RedEyesTool.DrawDesigner.ObjectTemplate = m_RedEyesTool.[Object]
        m_Designer = m_RedEyesTool.DrawDesigner
    End Sub

    Private Sub DeleteSelectedObject()
        ' The edited mark is read before EndDesigner clears m_Designer; with no mark in edit
        ' nothing is removed.
        Dim selectedObj As Leadtools.Annotations.AnnObject = Nothing
        If m_Designer IsNot Nothing AndAlso TypeOf (m_Designer) Is Leadtools.Annotations.AnnEditDesigner Then
            selectedObj = CType(m_Designer, Leadtools.Annotations.AnnEditDesigner).EditObject
        End If

        EndDesigner()

        If selectedObj IsNot Nothing Then
            Dim invalidRect As Rectangle = selectedObj.InvalidRectangle
            m_Container.Objects.Remove(selectedObj)
            selectedObj.Dispose()
            ' The repaint area is enlarged by the control point size, so the handles drawn around
            ' the removed mark are erased too.
            invalidRect.Inflate(CInt(m_ControlPoint.Size.Width), CInt(m_ControlPoint.Size.Height))
            Me.Invalidate(invalidRect)
            selectedObj = Nothing
        End If

        ' The cursor goes back to the empty-image Cross, since nothing is selected any more.
        UpdateAnnotationCursor(Nothing, False)
    End Sub


    ''' <summary>
    ''' Collects every rectangle mark in the container. Each rounded bound is shifted by the mark's
    ''' own transform translation. The array is empty when there is no container or no marks.
    ''' </summary>
    Public Function GetRedEyeRectangles() As Rectangle()
        Dim res As New ArrayList
        If m_Container IsNot Nothing Then
            Dim obj As Leadtools.Annotations.AnnObject
            For Each obj In m_Container.Objects
                If TypeOf obj Is Leadtools.Annotations.AnnRectangleObject Then
                    Dim rc As Rectangle = System.Drawing.Rectangle.Round(CType(obj, Leadtools.Annotations.AnnRectangleObject).Bounds.ToRectangleF)
                    rc.Offset(CInt(obj.Transform.OffsetX), CInt(obj.Transform.OffsetY))
                    res.Add(rc)
                End If
            Next
        End If
        Return CType(res.ToArray(GetType(Rectangle)), Rectangle())
    End Function

    Public Sub DeleteRedEyeRectangles()
        ' Removes all marks at once; this needs a container, which exists only after an image has
        ' been set.
        m_Container.Objects.Clear()
    End Sub

#End Region

#End Region

#Region "Types"
    ''' <summary>
    ''' None shows the crop frame; RemoveRedEyes hides it and enables the rectangle marks.
    ''' </summary>
    Public Enum EditModeType
        None
        RemoveRedEyes
    End Enum

    Public Enum CaptureMode
        None
        Move
        Resize
    End Enum

    Public Enum HitTestType
        None
        Region
        Handle
    End Enum

    Public Enum HandleType
        ''' <summary>
        ''' Corner handles are numbered from 5; only equality comparisons use these values.
        ''' </summary>
        SizeLeftTop = 5
        SizeRightTop
        SizeLeftBottom
        SizeRightBottom
    End Enum

    ''' <summary>
    ''' Result of HitTest; Handle is meaningful only when Type is Handle.
    ''' </summary>
    Public NotInheritable Class HitTestInfo
        Public Type As HitTestType
        Public Handle As HandleType
    End Class

#End Region

#Region "Constants"
    ''' <summary>
    ''' Side, in control pixels, of each square corner handle, used both to draw it and to hit-test
    ''' it.
    ''' </summary>
    Private Const HandleSize As Integer = 7
#End Region

End Class
