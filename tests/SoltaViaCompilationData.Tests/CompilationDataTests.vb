Imports System.Drawing
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports SoltaVia.Compilation.Data
Imports Xunit

Public Class CompilationDataTests

    ''' <summary>
    ''' Encodes the XML text as UTF-8 and loads it through the stream overload of Open.
    ''' </summary>
    Private Shared Function OpenText(ByVal xml As String) As CompilationProject
        Dim document As New CompilationDocument()
        Using stream As New MemoryStream(Encoding.UTF8.GetBytes(xml))
            document.Open(stream)
        End Using
        Return document.Project
    End Function

    ''' <summary>
    ''' Wraps sheet content in a project holding one item; xsi:type='Sheet' makes the serializer
    ''' create a Sheet, here with Id "s".
    ''' </summary>
    Private Shared Function ProjectWith(ByVal sheetXml As String) As String
        Return "<CompilationProject xmlns:xsi='http://www.w3.org/2001/XMLSchema-instance'><Items>" &
            "<CompilationItem xsi:type='Sheet' Id='s'>" & sheetXml & "</CompilationItem></Items></CompilationProject>"
    End Function

    ''' <summary>
    ''' Saves a project that uses every part of an ImageItem, then loads it once by path and once
    ''' from a stream and checks each value in both.
    ''' </summary>
    <Fact>
    Public Sub SaveThenOpenFromFileAndStreamKeepsTheProject()
        Dim sheet As New Sheet()
        sheet.Id = "page1"
        sheet.Size = New SizeF(210, 297)
        sheet.Background.BackColor = Color.FromArgb(128, 10, 20, 30)
        sheet.Background.SourceType = SourceType.File
        sheet.Background.ImageSource = "paper.png"
        Dim photo As New ImageItem()
        photo.Source = "a.jpg"
        photo.Border = New Border()
        photo.GeometryType = RegionGeometryType.Ellipse
        photo.Frame = New Frame()
        photo.Frame.ResourceId = 12
        photo.Mask = New Mask()
        photo.Fade = New Fade()
        photo.Fade.FadeType = FadeType.Radial
        photo.Fade.Points = New PointF() {New PointF(1, 2)}
        photo.Shadow = New DropShadowBitmapEffect()
        photo.Shadow.Color = Color.FromArgb(64, Color.Navy)
        photo.Shadow.Opacity = 0.25!
        sheet.Items.Add(photo)
        Dim clipart As New ClipartItem()
        clipart.ResourceId = 7
        sheet.Items.Add(clipart)
        Dim document As New CompilationDocument()
        document.Project = New CompilationProject()
        document.Project.Items.Add(sheet)

        ' GetTempFileName creates an empty file that Save overwrites; the Finally deletes it even
        ' when an assertion fails.
        Dim file As String = Path.GetTempFileName()
        Try
            document.Save(file)
            Dim fromFile As New CompilationDocument()
            fromFile.Open(file)
            Dim fromStream As New CompilationDocument()
            Using stream As New FileStream(file, FileMode.Open, FileAccess.Read)
                fromStream.Open(stream)
                ' Open must leave the caller's stream open; the Using block here owns and disposes
                ' it.
                Assert.True(stream.CanRead)
            End Using

            For Each loaded As CompilationDocument In {fromFile, fromStream}
                Dim s As Sheet = Assert.IsType(Of Sheet)(Assert.Single(loaded.Project.Items))
                Assert.Equal("page1", s.Id)
                Assert.Equal(New SizeF(210, 297), s.Size)
                ' Colours are compared through ToArgb because Color equality also compares whether
                ' a colour is named, which a colour read back need not match.
                Assert.Equal(Color.FromArgb(128, 10, 20, 30).ToArgb(), s.Background.BackColor.ToArgb())
                Assert.Equal(SourceType.File, s.Background.SourceType)
                Assert.Equal("paper.png", s.Background.ImageSource)
                Dim p As ImageItem = Assert.IsType(Of ImageItem)(s.Items(0))
                Assert.Equal("a.jpg", p.Source)
                Assert.NotNull(p.Border)
                Assert.Equal(RegionGeometryType.Ellipse, p.GeometryType)
                Assert.Equal(12, p.Frame.ResourceId)
                Assert.NotNull(p.Mask)
                Assert.Equal(FadeType.Radial, p.Fade.FadeType)
                Assert.Equal(New PointF(1, 2), Assert.Single(p.Fade.Points))
                Assert.Equal(Color.FromArgb(64, Color.Navy).ToArgb(), p.Shadow.Color.ToArgb())
                Assert.Equal(0.25!, p.Shadow.Opacity)
                Assert.Equal(7, Assert.IsType(Of ClipartItem)(s.Items(1)).ResourceId)
            Next
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub BackgroundOmitsResourceIdZeroAndReadsItsChildrenLeniently()
        Dim writer As New StringWriter()
        ' Serializes a default Background on its own and checks that a ResourceId of 0 writes no
        ' element.
        Dim serializer As New XmlSerializer(GetType(Background))
        serializer.Serialize(writer, New Background())
        Assert.DoesNotContain("ResourceId", writer.ToString())

        ' Any order, an unknown SourceType name, an unknown element with children and an empty
        ' element; the sheet's items after the Background still load.
        Dim project As CompilationProject = OpenText(ProjectWith(
            "<Background><Crypted>true</Crypted><Extra>x<BackColor>Red</BackColor></Extra>" &
            "<SourceType>Removed</SourceType><ImageSource /><ResourceId>5</ResourceId>" &
            "<BackColor>#80102030</BackColor></Background>" &
            "<Items><SheetItem xsi:type='ClipartItem'><ResourceId>3</ResourceId></SheetItem></Items>"))

        ' BackColor comes from the direct child #80102030, not the Red nested in the unknown Extra
        ' element; the unknown SourceType name Removed falls back to Embedded, and the empty
        ' ImageSource reads as an empty string.
        Dim sheet As Sheet = CType(project.Items(0), Sheet)
        Assert.True(sheet.Background.Crypted)
        ' &H80102030 splits into alpha &H80, red &H10, green &H20 and blue &H30.
        Assert.Equal(&H80102030, sheet.Background.BackColor.ToArgb())
        Assert.Equal(SourceType.Embedded, sheet.Background.SourceType)
        Assert.Equal(String.Empty, sheet.Background.ImageSource)
        Assert.Equal(5, sheet.Background.ResourceId)
        ' The ClipartItem after Background still loads, so skipping unknown content inside
        ' Background does not swallow the sheet's Items.
        Assert.Equal(3, CType(Assert.Single(sheet.Items), ClipartItem).ResourceId)
    End Sub

    <Fact>
    Public Sub DropShadowReadsChildrenInAnyOrderAndRejectsNonXsdFloats()
        Dim item As String = "<Items><SheetItem xsi:type='ImageItem'><Shadow>{0}</Shadow>" &
            "<GeometryType>Ellipse</GeometryType></SheetItem></Items>"
        Dim project As CompilationProject = OpenText(ProjectWith(String.Format(item,
            "<Softness>3</Softness><Old><Opacity>9</Opacity></Old><Distance /><Color>#400000FF</Color><Opacity>0.5</Opacity>")))

        Dim photo As ImageItem = CType(CType(project.Items(0), Sheet).Items(0), ImageItem)
        ' The Opacity of 9 inside the unknown Old element is ignored; the empty Distance element
        ' gives 2 and the absent Direction gives 315, the values expected when none is read.
        Assert.Equal(3.0!, photo.Shadow.Softness)
        Assert.Equal(0.5!, photo.Shadow.Opacity)
        Assert.Equal(2.0!, photo.Shadow.Distance)
        Assert.Equal(315.0!, photo.Shadow.Direction)
        ' #400000FF is alpha &H40 with pure blue.
        Assert.Equal(&H400000FF, photo.Shadow.Color.ToArgb())
        ' GeometryType comes after Shadow and is still read.
        Assert.Equal(RegionGeometryType.Ellipse, photo.GeometryType)

        ' "0,7" uses a comma, which xsd:float does not allow; XmlSerializer reports the resulting
        ' XmlException wrapped in an InvalidOperationException.
        Dim e As Exception = Assert.Throws(Of InvalidOperationException)(
            Sub() OpenText(ProjectWith(String.Format(item, "<Opacity>0,7</Opacity>"))))
        Assert.IsType(Of XmlException)(e.InnerException)
    End Sub

End Class
