using System.IO;
using System.Windows.Forms;
using MediaDevice;
using Xunit;

[Collection("Viewer")]
public class MediaTests
{
    static string MediaFile(string extension)
    {
        string file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + extension);
        File.WriteAllBytes(file, new byte[16]);
        return file;
    }

    [Fact]
    public void AudioAndVideoPlayOnTheDeviceUntilTheDocumentIsReplaced()
    {
        string sound = MediaFile(".wav"), movie = MediaFile(".avi");
        using (ViewerRun run = new ViewerRun())
        {
            run.Load("<audio xlink:href='" + sound + "'/>");
            Assert.True(run.Until(() => MediaPlayer.Last != null && MediaPlayer.Last.FileName == sound));
            MediaPlayer audio = MediaPlayer.Last;
            Assert.True(audio.Playing);

            run.Load("<video xlink:href='" + movie + "' x='10' y='20' width='60' height='40'/>");
            Assert.False(audio.Playing);
            MediaPlayer video = MediaPlayer.Last;
            Assert.Equal(movie, video.FileName);
            Assert.True(video.Playing && video.Repeat);
            Assert.Same(run.View, video.Window.Parent);
            Assert.Equal(new System.Drawing.Rectangle(10, 20, 60, 40), video.Window.Bounds);

            run.Load("<rect width='5' height='5'/>");
            Assert.False(video.Playing);
        }
    }

    [Fact]
    public void MidiPlaysAtOnceAndAMissingFileOpensNothing()
    {
        string midi = MediaFile(".mid");
        using (ViewerRun run = new ViewerRun())
        {
            run.Load("<audio xlink:href='" + midi + "'/>");
            MediaPlayer player = MediaPlayer.Last;
            Assert.Equal(midi, player.FileName);
            Assert.True(player.Playing);

            run.Load("<audio xlink:href='" + midi + ".missing'/><video xlink:href='" + midi + ".missing' width='10' height='10'/>");
            Assert.Same(player, MediaPlayer.Last);
            Assert.Empty(run.View.Controls);
        }
    }
}
