Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.IO
Imports SoltaVia.Compilation.Data
Imports SoltaVia.Compilation.Serialization

''' <summary>
''' Given a file that does not exist, builds a small compilation, saves it and opens it again;
''' given an existing compilation file, opens it. Either way prints what was read.
''' </summary>
Module Program

    ''' <summary>
    ''' Exit code 2 means a wrong argument count and 0 success; exceptions from Save or Open are not
    ''' caught and end the program.
    ''' </summary>
    Function Main(ByVal args As String()) As Integer
        If args.Length <> 1 Then
            Console.Error.WriteLine("usage: CompilationDataExample <compilation.xml>")
            Return 2
        End If

        Dim document As New CompilationDocument()
        ' An existing file is never overwritten. When the file is missing, the project built here
        ' is saved, and the Open below replaces it with what was read back, so the printout shows
        ' what survived the round trip.
        If Not File.Exists(args(0)) Then
            document.Project = BuildProject()
            document.Save(args(0))
            Console.WriteLine("Saved " & args(0))
        End If

        document.Open(args(0))
        Console.WriteLine("Opened " & args(0))
        Print(document.Project)
        Return 0
    End Function

    ''' <summary>
    ''' Builds one sheet holding an ImageItem and a ClipartItem, with every optional part of the
    ''' ImageItem filled so that Print has a line to show for each.
    ''' </summary>
    Private Function BuildProject() As CompilationProject
        Dim project As New CompilationProject()
        project.ApplicationVersion = "1.0"

        Dim sheet As New Sheet()
        sheet.Id = "sheet1"
        sheet.Size = New SizeF(210, 297)
        sheet.ResolutionX = 300
        sheet.ResolutionY = 300
        ' Alpha 128 makes the background half transparent; Print writes it out again through
        ' XmlCustomFormatter.FromColor.
        sheet.Background.BackColor = Color.FromArgb(128, 255, 240, 200)
        sheet.Background.SourceType = SourceType.File
        sheet.Background.ImageSource = "paper.png"

        Dim photo As New ImageItem()
        photo.Source = "holiday.jpg"
        photo.GeometryType = RegionGeometryType.Ellipse
        photo.Border = New Border()
        photo.Frame = New Frame()
        photo.Frame.ResourceId = 12
        photo.Frame.Size = New SizeF(100, 80)
        photo.Frame.ContainerBounds = New RectangleF(10, 10, 80, 60)
        photo.Mask = New Mask()
        photo.Mask.SourceType = SourceType.File
        photo.Mask.ImageSource = "oval.png"
        photo.Fade = New Fade()
        photo.Fade.FadeType = FadeType.Radial
        ' Factors and Positions each hold one entry for the same two places; Print shows only the
        ' factors, here as "0 1".
        photo.Fade.Points = New PointF() {New PointF(0, 0), New PointF(1, 1)}
        photo.Fade.Blend = New Blend()
        photo.Fade.Blend.Factors = New Single() {0, 1}
        photo.Fade.Blend.Positions = New Single() {0, 1}
        photo.Shadow = New DropShadowBitmapEffect()
        photo.Shadow.Color = Color.DarkBlue
        photo.Shadow.Opacity = 0.5!
        sheet.Items.Add(photo)

        Dim clipart As New ClipartItem()
        clipart.ResourceId = 7
        clipart.Crypted = True
        clipart.PreserveAspect = True
        sheet.Items.Add(clipart)

        project.Items.Add(sheet)
        Return project
    End Function

    Private Sub Print(ByVal project As CompilationProject)
        ' BuildProject does not set CompilerVersion, so this prints whatever the project or the
        ' file supplies.
        Console.WriteLine("Project version {0}, application {1}, {2} item(s)", project.CompilerVersion, project.ApplicationVersion, project.Items.Count)
        For Each item As CompilationItem In project.Items
            Console.WriteLine("{0} {1}: size {2}, resolution {3}x{4}", item.GetType().Name, item.Id, item.Size, item.ResolutionX, item.ResolutionY)
            Dim sheet As Sheet = TryCast(item, Sheet)
            ' Items that are not sheets get only the common line above.
            If sheet Is Nothing Then Continue For

            Dim bg As Background = sheet.Background
            ' The check lets a sheet without a Background print without failing.
            If bg IsNot Nothing Then
                Console.WriteLine("  Background: color {0}, {1} '{2}', resource {3}, crypted {4}", XmlCustomFormatter.FromColor(bg.BackColor), bg.SourceType, bg.ImageSource, bg.ResourceId, bg.Crypted)
            End If
            For Each sheetItem As SheetItem In sheet.Items
                ' Only ImageItem and ClipartItem are printed; any other sheet item type is passed
                ' over.
                If TypeOf sheetItem Is ImageItem Then
                    Dim photo As ImageItem = CType(sheetItem, ImageItem)
                    Console.WriteLine("  ImageItem '{0}', geometry {1}, border {2}", photo.Source, photo.GeometryType, photo.Border IsNot Nothing)
                    If photo.Frame IsNot Nothing Then Console.WriteLine("    Frame: {0} resource {1} '{2}', size {3}, bounds {4}", photo.Frame.SourceType, photo.Frame.ResourceId, photo.Frame.ImageSource, photo.Frame.Size, photo.Frame.ContainerBounds)
                    If photo.Mask IsNot Nothing Then Console.WriteLine("    Mask: {0} resource {1} '{2}'", photo.Mask.SourceType, photo.Mask.ResourceId, photo.Mask.ImageSource)
                    ' A missing Points array counts as 0 points and a missing Blend prints "none";
                    ' otherwise the factors are joined with spaces, "0 1" for the project built
                    ' above.
                    If photo.Fade IsNot Nothing Then Console.WriteLine("    Fade: {0}, {1} point(s), blend {2}", photo.Fade.FadeType, If(photo.Fade.Points Is Nothing, 0, photo.Fade.Points.Length), If(photo.Fade.Blend Is Nothing, "none", String.Join(" ", photo.Fade.Blend.Factors)))
                    ' BuildProject sets none of Direction, Distance or Softness, so these show the
                    ' values the DropShadowBitmapEffect or the file supplies.
                    If photo.Shadow IsNot Nothing Then Console.WriteLine("    Shadow: color {0}, direction {1}, distance {2}, opacity {3}, softness {4}", XmlCustomFormatter.FromColor(photo.Shadow.Color), photo.Shadow.Direction, photo.Shadow.Distance, photo.Shadow.Opacity, photo.Shadow.Softness)
                ElseIf TypeOf sheetItem Is ClipartItem Then
                    Dim clipart As ClipartItem = CType(sheetItem, ClipartItem)
                    Console.WriteLine("  ClipartItem: {0} resource {1} '{2}', crypted {3}, preserve aspect {4}", clipart.SourceType, clipart.ResourceId, clipart.ImageSource, clipart.Crypted, clipart.PreserveAspect)
                End If
            Next
        Next
    End Sub

End Module
