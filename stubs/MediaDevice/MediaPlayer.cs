// Stand-in for the machine's sound and video playback device: there is no such device here.
// It opens a media file and takes play and stop; nothing is heard or shown.
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace MediaDevice
{
    public class MediaPlayer
    {
        public MediaPlayer(string fileName, Control window)
        {
            if (!File.Exists(fileName))
                throw new FileNotFoundException("Media file not found.", fileName);
        }

        public Rectangle Bounds { get; set; }

        public void Play(bool repeat)
        {
        }

        public void Stop()
        {
        }
    }
}
