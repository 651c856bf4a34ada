// Stand-in for the machine's sound and video playback device: there is no such device here.
// It opens a media file and keeps the state that play and stop give it; nothing is heard or shown.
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
            FileName = fileName;
            Window = window;
            Last = this;
        }

        // The player opened last on this device.
        public static MediaPlayer Last { get; private set; }

        public string FileName { get; private set; }
        public Control Window { get; private set; }
        public Rectangle Bounds { get; set; }
        public bool Playing { get; private set; }
        public bool Repeat { get; private set; }

        public void Play(bool repeat)
        {
            Repeat = repeat;
            Playing = true;
        }

        public void Stop()
        {
            Playing = false;
        }
    }
}
