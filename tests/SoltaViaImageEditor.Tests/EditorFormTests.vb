Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports Leadtools
Imports SoltaVia.ImageEditor
Imports SoltaVia.Project.v2
Imports Telerik.WinControls.UI
Imports Xunit

''' <summary>
''' The editor's jobs, driven through its own controls. Modal loops (the dialog, message boxes)
''' are answered from a timer that clicks a button inside them.
''' </summary>
Public Class EditorFormTests

#Region " Helpers "

    ''' <summary>200 x 100: sky blue left half, green right half, a red 10 x 10 square in each.</summary>
    Private Shared Function Photo() As RasterImage
        ' Sky blue fills the whole bitmap, then green covers x 100..199, so the red squares sit at
        ' x 40..49 and x 150..159, both at y 40..49. The tests probe them at (45,45) and (155,45).
        Using bmp As New Bitmap(200, 100)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.SkyBlue)
                g.FillRectangle(Brushes.Green, 100, 0, 100, 100)
                g.FillRectangle(Brushes.Red, 40, 40, 10, 10)
                g.FillRectangle(Brushes.Red, 150, 40, 10, 10)
            End Using
            Return New RasterImage(bmp)
        End Using
    End Function

    ''' <summary>Attributes whose default frame is square.</summary>
    Private Shared Function SquareFrame() As ImageAttributes
        Dim attributes As New ImageAttributes()
        ' The framing test expects the proportional frame on the 200 x 100 photo to come out as
        ' this 100 x 100 square centred horizontally: (200 - 100) / 2 = 50, giving 50,0,100,100.
        attributes.FrameAttributes.DefaultClipRegion = New Rectangle(0, 0, 100, 100)
        Return attributes
    End Function

    ''' <summary>
    ''' Reads an instance property by name, public or not, so tests can reach the form's controls
    ''' and state. If the name is wrong, GetProperty returns Nothing and the test fails with a
    ''' NullReferenceException, not with an assertion.
    ''' </summary>
    Private Shared Function Member(Of T)(ByVal obj As Object, ByVal name As String) As T
        Return CType(obj.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(obj, Nothing), T)
    End Function

    ''' <summary>
    ''' Looks up a non-public instance method on the given type and calls it on obj. Passing
    ''' GetType(Control) reaches the protected OnMouseDown and OnClick. Because the call dispatches
    ''' virtually, the viewer's or button's own overrides run.
    ''' </summary>
    Private Shared Function Invoke(ByVal obj As Object, ByVal type As Type, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return type.GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(obj, args)
    End Function

    ''' <summary>Opens the editor without blocking, as Launcher does, and lets it load.</summary>
    Private Shared Function OpenEditor(ByVal attributes As ImageAttributes) As EditorForm
        Dim frm As New EditorForm()
        frm.ImageAttributes = attributes
        frm.SourceImage = Photo()
        ' CurrentImage has no public setter, so reflection seeds it with a clone of the source.
        ' The red-eye test depends on the two being separate images: it checks that removal shows
        ' in the current image while the source keeps its red pixels.
        GetType(EditorForm).GetProperty("CurrentImage", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(frm, frm.SourceImage.Clone(), Nothing)
        ' Show is non-modal, so the test thread keeps control. DoEvents then pumps the queued load
        ' and layout messages before any control is read.
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    Private Shared Function Current(ByVal frm As EditorForm) As RasterImage
        Return Member(Of RasterImage)(frm, "CurrentImage")
    End Function

    ''' <summary>
    ''' Clicks, from inside the next modal loop, the button with this text: on the editor, or on a
    ''' message box. The timer stops once it has clicked, or after five seconds.
    ''' </summary>
    Private Shared Function ClickLater(ByVal text As String, ByVal onEditor As Boolean) As Timer
        ' A Windows Forms timer ticks only while a message loop runs on this thread. So it fires
        ' inside the modal loop of the call that follows. At 50 ms, 100 ticks give the five-second
        ' limit. Callers read Enabled afterwards: False means the button was clicked (or the limit
        ' passed), and True means no matching button ever appeared.
        Dim timer As New Timer With {.Interval = 50}
        Dim ticks As Integer = 0
        AddHandler timer.Tick, Sub()
                                   ticks += 1
                                   If ticks = 100 Then timer.Stop()
                                   ' The open forms are copied to a list first, because clicking a
                                   ' button can close a form and change Application.OpenForms
                                   ' during the loop.
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       ' Parses as (TypeOf f Is EditorForm) <> onEditor. Forms of
                                       ' the wrong kind are skipped: only editors when onEditor is
                                       ' True, and only other forms when it is False.
                                       If TypeOf f Is EditorForm <> onEditor Then Continue For
                                       Dim button As IButtonControl = FindButton(f, text)
                                       If button IsNot Nothing Then
                                           timer.Stop()
                                           ' The timer is stopped before the click, and Return
                                           ' leaves the handler, so each timer presses at most one
                                           ' button.
                                           button.PerformClick()
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Return timer
    End Function

    Private Shared Function FindButton(ByVal parent As Control, ByVal text As String) As IButtonControl
        For Each c As Control In parent.Controls
            ' This is a depth-first search that returns the first visible button-like control.
            ' Ampersands are removed first, so "&OK" matches "OK". Children of every control are
            ' searched, including a matching button that is hidden.
            If TypeOf c Is IButtonControl AndAlso c.Text.Replace("&", "") = text AndAlso c.Visible Then Return DirectCast(c, IButtonControl)
            Dim inner As IButtonControl = FindButton(c, text)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>Presses, drags and releases the left button on the viewer, in image pixels.</summary>
    Private Shared Sub Drag(ByVal viewer As ImageViewer, ByVal from As PointF, ByVal [to] As PointF)
        Dim pts() As PointF = {from, [to]}
        ' The points are given in image pixels. The viewer's Transform maps them in place to
        ' client coordinates, which are then rounded to whole pixels for the mouse events.
        viewer.Transform.TransformPoints(pts)
        Dim a As Point = Point.Round(pts(0)), b As Point = Point.Round(pts(1))
        Invoke(viewer, GetType(Control), "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, a.X, a.Y, 0))
        ' The halfway move, using integer division, gives the viewer an intermediate position, so
        ' the drag is seen as a movement and not a jump straight to the end point.
        Invoke(viewer, GetType(Control), "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, (a.X + b.X) \ 2, (a.Y + b.Y) \ 2, 0))
        Invoke(viewer, GetType(Control), "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, b.X, b.Y, 0))
        Invoke(viewer, GetType(Control), "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, b.X, b.Y, 0))
    End Sub

    ''' <summary>A click as the user makes it: a check box toggles and raises Click.</summary>
    Private Shared Sub Click(ByVal control As Control)
        ' OnClick is called directly rather than PerformClick, so a check box goes through the
        ' same path as a user click. DoEvents lets any work queued by the click run before the
        ' test asserts.
        Invoke(control, GetType(Control), "OnClick", EventArgs.Empty)
        Application.DoEvents()
    End Sub

    Private Shared Function IsRed(ByVal c As Color) As Boolean
        ' This is a tolerant test for red. Pure red (255,0,0) passes. Sky blue (135,206,235) and
        ' green (0,128,0) fail, and so does a darkened or grey pixel.
        Return c.R > 200 AndAlso c.G < 60 AndAlso c.B < 60
    End Function

#End Region

#Region " Jobs "

    <Fact>
    Public Sub LauncherHandsBackClonesOnOkAndCancelOtherwise()
        Dim attributes As ImageAttributes = SquareFrame()
        Using launcher As New Launcher()
            launcher.SourceImage = Photo()
            launcher.ResultImage = launcher.SourceImage.Clone()
            launcher.ImageAttributes = attributes
            ' Launcher.Show is modal and returns a DialogResult, so the OK click must be armed
            ' before it is called.
            ClickLater("OK", True)
            Assert.Equal(DialogResult.OK, launcher.Show())
            Assert.Equal(New Size(200, 100), launcher.ResultImage.ImageSize)
            Assert.Same(attributes, launcher.ImageAttributes)
            ' The editor disposed its own images: the launcher's clones are still readable.
            Assert.True(IsRed(launcher.ResultImage.Bitmap.GetPixel(45, 45)))

            ' The same launcher is shown a second time, which shows it can be reused after an OK.
            ClickLater("Cancel", True)
            Assert.Equal(DialogResult.Cancel, launcher.Show())
        End Using
    End Sub

    <Fact>
    Public Sub LauncherReportsFailuresAsImageEditorException()
        ' ImageAttributes is never set here. The test shows that the resulting
        ' NullReferenceException reaches the caller wrapped in an ImageEditorException, not bare.
        Using launcher As New Launcher()
            launcher.SourceImage = Photo()
            launcher.ResultImage = Photo()
            Dim ex As ImageEditorException = Assert.Throws(Of ImageEditorException)(Function() launcher.Show())
            Assert.IsType(Of NullReferenceException)(ex.InnerException)
        End Using
    End Sub

    <Fact>
    Public Sub RotateAndFlipChangeSourceAndShownImage()
        Using frm As EditorForm = OpenEditor(SquareFrame())
            ' Rotation changes SourceImage itself as well as the viewer's image, turning 200 x 100
            ' into 100 x 200.
            Member(Of ImageButton)(frm, "btnRotateRight").PerformClick()
            Assert.Equal(New Size(100, 200), frm.SourceImage.ImageSize)
            Assert.Equal(New Size(100, 200), Member(Of ImageViewer)(frm, "rivMain").Image.ImageSize)
            ' A quarter turn clockwise takes the red square at x 40..49, y 40..49 to x 50..59, y 40..49.
            Assert.True(IsRed(frm.SourceImage.Bitmap.GetPixel(55, 45)))

            Member(Of ImageButton)(frm, "btnRotateLeft").PerformClick()
            ' Rotating left undoes the right turn. The horizontal flip then maps x to 199 - x: the
            ' left square at 40..49 moves to 150..159, and (10,10) turns from sky blue to green.
            Member(Of ImageButton)(frm, "btnFlipHorizontal").PerformClick()
            Assert.Equal(New Size(200, 100), frm.SourceImage.ImageSize)
            Assert.True(IsRed(frm.SourceImage.Bitmap.GetPixel(155, 45)))
            Assert.Equal(Color.Green.ToArgb(), frm.SourceImage.Bitmap.GetPixel(10, 10).ToArgb())

            Member(Of ImageButton)(frm, "btnFlipVertical").PerformClick()
            ' The vertical flip maps y to 99 - y, so rows 40..49 become 55 - 5 .. 59, that is
            ' 50..59, and (155,55) is red in the current image.
            Assert.True(IsRed(Current(frm).Bitmap.GetPixel(155, 55)))
        End Using
    End Sub

    <Fact>
    Public Sub RedEyeRemovalDarkensOnlyTheMarkedRectangle()
        Using frm As EditorForm = OpenEditor(SquareFrame())
            Dim viewer As ImageViewer = Member(Of ImageViewer)(frm, "rivMain")
            ' Showing the red-eye page's content is what switches the viewer into red-eye edit
            ' mode, as the next assertion confirms.
            Member(Of RadPageViewPage)(frm, "pageRemoveRedEye").IsContentVisible = True
            Assert.Equal(ImageViewer.EditModeType.RemoveRedEyes, viewer.EditMode)

            ' The drag from 36,36 to 54,54 encloses only the left square, 40..49. The right square
            ' at 150..159 stays outside every mark.
            Drag(viewer, New PointF(36, 36), New PointF(54, 54))
            Assert.Single(viewer.GetRedEyeRectangles())
            Assert.True(viewer.GetRedEyeRectangles()(0).Contains(New Rectangle(40, 40, 10, 10)))

            Member(Of Button)(frm, "btnRemoveRedEye").PerformClick()
            Assert.False(IsRed(Current(frm).Bitmap.GetPixel(45, 45)))
            Assert.True(IsRed(Current(frm).Bitmap.GetPixel(155, 45)))
            ' Unlike rotation, red-eye removal leaves SourceImage untouched and changes only the
            ' current image.
            Assert.True(IsRed(frm.SourceImage.Bitmap.GetPixel(45, 45)))

            ' Reset clears the marks and recomputes the image without removal.
            Member(Of Button)(frm, "btnResetRedEye").PerformClick()
            Assert.Empty(viewer.GetRedEyeRectangles())
            Assert.True(IsRed(Current(frm).Bitmap.GetPixel(45, 45)))
        End Using
    End Sub

    <Fact>
    Public Sub FramingIsProportionalOrFreeAndIsHandedBackOnOk()
        Dim attributes As ImageAttributes = SquareFrame()
        Using frm As EditorForm = OpenEditor(attributes)
            Dim viewer As ImageViewer = Member(Of ImageViewer)(frm, "rivMain")
            ' Checking the proportional option writes EnforceRelation into the same attributes
            ' object passed to the editor, and sets the viewer's frame to the square default
            ' centred on the image.
            Member(Of RadRadioButton)(frm, "rbtnProportionalFraming").IsChecked = True
            Assert.True(attributes.FrameAttributes.EnforceRelation)
            Assert.Equal(New Rectangle(50, 0, 100, 100), viewer.ClipRegion)

            ' Pulling the lower right corner left keeps the frame square.
            Drag(viewer, New PointF(149, 99), New PointF(120, 99))
            Dim r As Rectangle = viewer.ClipRegion
            Assert.InRange(r.Width, 60, 80)
            Assert.InRange(r.Height - r.Width, -2, 2)

            Member(Of RadRadioButton)(frm, "rbtnFreeFraming").IsChecked = True
            Assert.False(attributes.FrameAttributes.EnforceRelation)
            ' Free framing resets the frame to the whole 200 x 100 image.
            Assert.Equal(New Rectangle(0, 0, 200, 100), viewer.ClipRegion)
            ' Dragging the corner from x 199 to x 150 leaves a width of about 150, while the
            ' height stays about 100.
            Drag(viewer, New PointF(199, 99), New PointF(150, 99))
            r = viewer.ClipRegion
            Assert.InRange(r.Width, 145, 155)
            Assert.InRange(r.Height, 98, 100)

            Member(Of RadButton)(frm, "btnOk").PerformClick()
            Assert.Equal(DialogResult.OK, frm.DialogResult)
            ' OK copies the viewer's last frame into the caller's FrameAttributes.ClipRegion.
            Assert.Equal(r, attributes.FrameAttributes.ClipRegion)
        End Using
    End Sub

    <Fact>
    Public Sub UndoRemovesEffectsButKeepsRotation()
        Using frm As EditorForm = OpenEditor(SquareFrame())
            Member(Of ImageButton)(frm, "btnRotateRight").PerformClick()
            Click(Member(Of RadCheckBox)(frm, "chkGrayScale"))
            Application.DoEvents()
            Assert.True(frm.ImageAttributes.GrayScaleAttributes.Used)
            ' (55,45) is the rotated red square, and greyscale takes its red away.
            Assert.False(IsRed(Current(frm).Bitmap.GetPixel(55, 45)))

            ' Undo asks for confirmation in a form that is not the editor. Since PerformClick
            ' returns only after that question is answered, a disabled timer afterwards shows it
            ' was clicked.
            Dim answer As Timer = ClickLater("OK", False)
            Member(Of RadButton)(frm, "btnUndoChanges").PerformClick()
            Assert.False(answer.Enabled)
            Assert.False(frm.ImageAttributes.GrayScaleAttributes.Used)
            Assert.False(Member(Of RadCheckBox)(frm, "chkGrayScale").Checked)
            ' Undo clears the effects, but the image keeps its 100 x 200 rotated size and its red
            ' square at (55,45).
            Assert.Equal(New Size(100, 200), Current(frm).ImageSize)
            Assert.True(IsRed(Current(frm).Bitmap.GetPixel(55, 45)))
        End Using
    End Sub

    <Fact>
    Public Sub ClosingAsksOnlyWhenAttributesChangedAndNotAfterOk()
        ' Unchanged: no question, the dialog closes.
        Using frm As EditorForm = OpenEditor(SquareFrame())
            Dim answer As Timer = ClickLater("Cancel", False)
            frm.Close()
            ' With no attribute change, no question appears, so the timer never finds a Cancel
            ' button. It is stopped by hand so it cannot click something in a later case.
            Assert.True(answer.Enabled)
            answer.Stop()
            Assert.False(frm.Visible)
        End Using

        ' Changed: Cancel keeps the dialog open, Yes closes it with OK.
        Using frm As EditorForm = OpenEditor(SquareFrame())
            Click(Member(Of RadCheckBox)(frm, "chkSepia"))
            Application.DoEvents()
            Dim answer As Timer = ClickLater("Cancel", False)
            frm.Close()
            ' After sepia is turned on, closing asks first. Answering Cancel stops the close,
            ' leaving the form visible.
            Assert.False(answer.Enabled)
            Assert.True(frm.Visible)

            ClickLater("Yes", False)
            frm.Close()
            Assert.False(frm.Visible)
            Assert.Equal(DialogResult.OK, frm.DialogResult)
        End Using

        ' Changed and No: closes with Cancel.
        Using frm As EditorForm = OpenEditor(SquareFrame())
            Click(Member(Of RadCheckBox)(frm, "chkEmboss"))
            Application.DoEvents()
            ClickLater("No", False)
            frm.Close()
            ' Answering No closes the form but reports Cancel, so the change is discarded.
            Assert.Equal(DialogResult.Cancel, frm.DialogResult)
        End Using
    End Sub

#End Region

#Region " Rules "

    <Fact>
    Public Sub ScaleControlValueMapsBothWaysAndSnapsToTheFactor()
        Using frm As New EditorForm()
            ' Arguments are value, offset, factor, and the direction flag. ScaleControlValue is
            ' private, so it is reached through Invoke and needs no shown form.
            Dim scale As Func(Of Integer, Integer, Integer, Boolean, Integer) =
                Function(v, o, f, toValue) CInt(Invoke(frm, GetType(EditorForm), "ScaleControlValue", v, o, f, toValue))
            ' True maps to the scaled value as (v - o) * f: (70 - 50) * 10 = 200, and (0 - 50) *
            ' 10 = -500. False maps back as v / f + o: 200 / 10 + 50 = 70.
            Assert.Equal(200, scale(70, 50, 10, True))
            Assert.Equal(70, scale(200, 50, 10, False))
            Assert.Equal(-500, scale(0, 50, 10, True))
            ' 12 / 5 + 50 = 52.4 comes out as 52. Mapping 52 back gives (52 - 50) * 5 = 10, so a
            ' round trip snaps 12 to a multiple of the factor.
            Assert.Equal(52, scale(12, 50, 5, False))
            Assert.Equal(10, scale(52, 50, 5, True))
            Assert.Equal(-180, scale(-180, 0, 1, True))
        End Using
    End Sub

    <Fact>
    Public Sub ImageButtonShowsEachStatesImageAndReadableDisabledText()
        Dim normal As New Bitmap(8, 8), pressed As New Bitmap(8, 8)
        Using list As New ImageList(), button As New ImageButton() With {.Size = New Size(80, 24), .BackColor = Color.White}
            list.Images.Add(New Bitmap(8, 8))
            button.ImageList = list
            button.Image = normal
            ' A hover image from the list leaves the directly set normal image alone.
            button.ImageHoverIndex = 0
            ' Setting a hover index on the list does not replace the normal image that was set
            ' directly.
            Assert.Same(normal, button.Image)

            ' The pressed image shows while the left button is held, and not after the click.
            button.ImagePressed = pressed
            Invoke(button, GetType(Control), "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
            ' GetImage is non-public. It returns the pressed image only while the left button is
            ' down, and the normal image again after OnMouseUp.
            Assert.Same(pressed, Invoke(button, GetType(ImageButton), "GetImage"))
            Invoke(button, GetType(Control), "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
            Assert.Same(normal, Invoke(button, GetType(ImageButton), "GetImage"))

            ' Disabled text is painted in a colour other than the background.
            button.Image = Nothing
            button.ImageList = Nothing
            button.Enabled = False
            Dim painted As New List(Of Integer)
            For Each text As String In {"", "Rotate"}
                button.Text = text
                Using bmp As New Bitmap(80, 24)
                    button.DrawToBitmap(bmp, New Rectangle(0, 0, 80, 24))
                    ' This counts non-white pixels over all 80 * 24 = 1920 positions, where index
                    ' i maps to column i Mod 80 and row i \ 80.
                    painted.Add(Enumerable.Range(0, 80 * 24).Count(Function(i) bmp.GetPixel(i Mod 80, i \ 80).ToArgb() <> Color.White.ToArgb()))
                End Using
            Next
            ' The disabled button with text must paint more non-white pixels than with no text, so
            ' its text is not drawn in the white background colour.
            Assert.True(painted(1) > painted(0))
        End Using
    End Sub

    <Fact>
    Public Sub HeaderKeepsItsHeightWhenItsSideImagesAreRemoved()
        Using header As New HeaderControl()
            header.LeftImage = New Bitmap(1, 40)
            ' The header takes its height from the 40-pixel-tall left image and keeps it after
            ' both side images are cleared.
            Assert.Equal(40, header.Height)
            header.LeftImage = Nothing
            header.RightImage = Nothing
            Assert.Equal(40, header.Height)
        End Using
    End Sub

    <Fact>
    Public Sub ImageAttributesCompareByValueAndCloneDeeply()
        Dim a As ImageAttributes = SquareFrame()
        a.HueAttributes.Angle = 30
        a.HueAttributes.Used = True
        Dim b As ImageAttributes = a.Clone()
        ' Clone gives an equal but separate object: changing b's hue angle afterwards leaves a's
        ' at 30, and the two compare unequal.
        Assert.Equal(a, b)

        b.HueAttributes.Angle = 31
        Assert.Equal(30, a.HueAttributes.Angle)
        Assert.NotEqual(a, b)

        b = a.Clone()
        b.FrameAttributes.ClipRegion = New Rectangle(1, 1, 5, 5)
        Assert.NotEqual(a, b)
        ' ClipRegion is separate from DefaultClipRegion. a's stays Empty even though its default
        ' frame is set, and changing b's ClipRegion alone makes them unequal.
        Assert.Equal(Rectangle.Empty, a.FrameAttributes.ClipRegion)

        b = a.Clone()
        b.EmbossAttributes.Used = True
        Assert.NotEqual(a, b)

        ' ResetEffects clears every effect and keeps the frame.
        b.ResetEffects()
        ' ResetEffects sets each effect back to unused with zero values, and leaves the frame
        ' attributes equal to a's.
        Assert.False(b.HueAttributes.Used)
        Assert.Equal(0, b.HueAttributes.Angle)
        Assert.False(b.EmbossAttributes.Used)
        Assert.Equal(a.FrameAttributes, b.FrameAttributes)
    End Sub

#End Region

End Class
