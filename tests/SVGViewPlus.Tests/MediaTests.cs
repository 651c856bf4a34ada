/*
 * Checks that audio and video elements start playing when a document loads and stop when it is
 * replaced or redrawn, and that a missing file opens nothing. The players are reached by
 * reflection: Sound reads a static field of the audio element type, Video reads an instance field
 * of the element with a given id, and Member and Status read properties of whichever player comes
 * back. The tests look at player status and the video window's place, not at sound or picture.
 */
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using SVGVIEW;
using Xunit;

[Collection("Viewer")]
public class MediaTests
{
    /// <summary>
    /// Covers static and instance members, public or not, so one set serves every field and
    /// property lookup here.
    /// </summary>
    const BindingFlags Inside = BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Static | BindingFlags.Instance;

    static string MediaFile(string extension)
    {
        string file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + extension);
        File.WriteAllBytes(file, new byte[16]);
        return file;
    }

    // The Multimedia.SoundFile that <audio> played last.
    static object Sound
    {
        // A static field holds one value across documents, so tests compare it before and after a
        // load to spot a new player.
        get { return typeof(SVGViewControl).Assembly.GetType("SVGDOM.CSVGAudioElement").GetField("Sound", Inside).GetValue(null); }
    }

    // The Multimedia.VideoFile of the <video> with this id, or null.
    static object Video(ViewerRun run, string id)
    {
        object element = run.View.Document.getElementById(id);
        // Null when the element opened no player.
        return element.GetType().GetField("_video", Inside).GetValue(element);
    }

    static object Member(object media, string name)
    {
        return media.GetType().GetProperty(name, Inside).GetValue(media, null);
    }

    static string Status(object media)
    {
        return Member(media, "Status").ToString();
    }

    [Fact]
    public void AudioAndVideoPlayOnTheDeviceUntilTheDocumentIsReplaced()
    {
        string sound = MediaFile(".wav"), movie = MediaFile(".avi");
        using (ViewerRun run = new ViewerRun())
        {
            object before = Sound;
            run.Load("<audio xlink:href='" + sound + "'/>");
            // Waits for the new player to report Playing; the MIDI test expects it at once.
            Assert.True(run.Until(() => Sound != before && Status(Sound) == "Playing"));
            object audio = Sound;

            // Loading a new document must stop the earlier audio player.
            run.Load("<video id='v' xlink:href='" + movie + "' x='10' y='20' width='60' height='40'/>");
            Assert.Equal("Stopped", Status(audio));
            object video = Video(run, "v");
            Assert.Equal("Playing", Status(video));
            Assert.True((bool)Member(video, "Repeat"));
            // The video gets a single child window placed at its x, y, width and height.
            Control window = (Control)Assert.Single(run.View.Controls);
            Assert.Equal(new Rectangle(10, 20, 60, 40), window.Bounds);

            // A redraw resets the video: the old player stops, a new one plays in a single window.
            run.View.Document.rootElement.forceRedraw();
            Assert.Equal("Stopped", Status(video));
            video = Video(run, "v");
            Assert.Equal("Playing", Status(video));
            Assert.Single(run.View.Controls);

            // Replacing the document stops the current video player as well.
            run.Load("<rect width='5' height='5'/>");
            Assert.Equal("Stopped", Status(video));
        }
    }

    [Fact]
    public void MidiPlaysAtOnceAndAMissingFileOpensNothing()
    {
        string midi = MediaFile(".mid");
        using (ViewerRun run = new ViewerRun())
        {
            object before = Sound;
            run.Load("<audio xlink:href='" + midi + "'/>");
            object sound = Sound;
            Assert.NotSame(before, sound);
            Assert.Equal("Playing", Status(sound));

            // With both files missing, Sound keeps the earlier player, the video has none and no
            // window is added.
            run.Load("<audio xlink:href='" + midi + ".missing'/><video id='v' xlink:href='" + midi + ".missing' width='10' height='10'/>");
            Assert.Same(sound, Sound);
            Assert.Null(Video(run, "v"));
            Assert.Empty(run.View.Controls);
        }
    }
}
