/*
 * Plays one file through a MediaPlayer that draws into the given panel, and keeps its own copy of
 * the picture rectangle and its own Stopped or Playing status. Each of Left, Top, Width and Height
 * changes one field of that copy and sends the whole rectangle to the player, so setting them one
 * after another sends each partly built rectangle in turn.
 */
using System.Drawing;
using System.Windows.Forms;
using MediaDevice;

namespace Multimedia
{
    /// <summary>
    /// A video file played on the machine's playback device into a panel; Left, Top, Width and
    /// Height place the picture in that panel.
    /// </summary>
    internal class VideoFile
    {
        private MediaPlayer _player;
        private StatusInfo _status = StatusInfo.Stopped;
        /// <summary>
        /// Starts as an empty rectangle, and the player is given no bounds from here until one of
        /// the four setters runs.
        /// </summary>
        private Rectangle _bounds;

        public VideoFile(string fileName, Panel window)
        {
            _player = new MediaPlayer(fileName, window);
        }

        public bool Repeat { get; set; }

        public int Left
        {
            get { return _bounds.X; }
            set { _bounds.X = value; _player.Bounds = _bounds; }
        }

        public int Top
        {
            get { return _bounds.Y; }
            set { _bounds.Y = value; _player.Bounds = _bounds; }
        }

        public int Width
        {
            get { return _bounds.Width; }
            set { _bounds.Width = value; _player.Bounds = _bounds; }
        }

        public int Height
        {
            get { return _bounds.Height; }
            set { _bounds.Height = value; _player.Bounds = _bounds; }
        }

        public StatusInfo Status
        {
            get { return _status; }
        }

        public void Play()
        {
            // Repeat is read only here, so changing it takes effect at the next Play.
            _player.Play(Repeat);
            _status = StatusInfo.Playing;
        }

        public void Stop()
        {
            _player.Stop();
            _status = StatusInfo.Stopped;
        }
    }
}
