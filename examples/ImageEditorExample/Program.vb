Imports Leadtools
Imports SoltaVia.ImageEditor
Imports SoltaVia.Project.v2

''' <summary>
''' Usage: ImageEditorExample.exe input-image [output.png]. Opens the editor on the image; on OK saves
''' the edited image (default: input name with "-edited.png") and prints the chosen attributes.
''' </summary>
Module Program

    ''' <summary>
    ''' Exit codes: 2 for a missing argument, 1 when the editor is not closed with OK, 0 after
    ''' saving.
    ''' </summary>
    Function Main(ByVal args() As String) As Integer
        If args.Length < 1 Then
            Console.WriteLine("Usage: ImageEditorExample input-image [output.png]")
            Return 2
        End If
        ' ChangeExtension with Nothing drops the extension, so "photos\beach.jpg" becomes
        ' "photos\beach-edited.png".
        Dim output As String = If(args.Length > 1, args(1), IO.Path.ChangeExtension(args(0), Nothing) & "-edited.png")

        Application.EnableVisualStyles()
        Dim source As RasterImage
        ' Disposing the loaded Image releases the lock Image.FromFile keeps on the input file.
        Using file As Image = Image.FromFile(args(0))
            source = New RasterImage(file)
        End Using

        ' The frame keeps the image's own proportions until the user frames it otherwise.
        Dim attributes As New ImageAttributes()
        ' For a 1200 by 800 source this gives the region (0, 0, 1200, 800), a 3:2 ratio.
        attributes.FrameAttributes.DefaultClipRegion = New Rectangle(Point.Empty, source.ImageSize)

        Using launcher As New Launcher()
            launcher.SourceImage = source
            ' ResultImage gets its own clone, so it is not the same object as SourceImage.
            launcher.ResultImage = source.Clone()
            launcher.ImageAttributes = attributes
            If launcher.Show() <> DialogResult.OK Then
                Console.WriteLine("Cancelled: nothing saved.")
                Return 1
            End If

            ' Written as PNG whatever extension the output path has.
            launcher.ResultImage.Bitmap.Save(output, Imaging.ImageFormat.Png)
            Console.WriteLine("Saved " & output & " (" & launcher.ResultImage.ImageSize.Width & "x" & launcher.ResultImage.ImageSize.Height & ")")
            PrintAttributes(launcher.ImageAttributes)
        End Using
        Return 0
    End Function

    ''' <summary>
    ''' Prints the frame, then every EffectAttributes property whose Used is set, found by
    ''' reflection over ImageAttributes.
    ''' </summary>
    Private Sub PrintAttributes(ByVal attributes As ImageAttributes)
        With attributes.FrameAttributes
            Console.WriteLine("Clip region: " & .ClipRegion.ToString() & If(.EnforceRelation, " (proportional)", " (free)"))
        End With
        ' Every effect in use, with its values.
        For Each p As Reflection.PropertyInfo In GetType(ImageAttributes).GetProperties()
            ' FrameAttributes is not an EffectAttributes, so TryCast yields Nothing and the frame
            ' is skipped here.
            Dim effect As EffectAttributes = TryCast(p.GetValue(attributes, Nothing), EffectAttributes)
            If effect IsNot Nothing AndAlso effect.Used Then
                Dim values As New List(Of String)
                For Each v As Reflection.PropertyInfo In effect.GetType().GetProperties()
                    If v.Name <> "Used" Then values.Add(v.Name & "=" & v.GetValue(effect, Nothing).ToString())
                Next
                ' Strips "Attributes" from the property name, so a used hue turned by 120 prints
                ' as "Hue Angle=120".
                Console.WriteLine(p.Name.Replace("Attributes", "") & " " & String.Join(" ", values))
            End If
        Next
    End Sub

End Module
