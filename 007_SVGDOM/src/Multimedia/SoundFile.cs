/*
 * Wraps one MediaPlayer opened on the file with no window, and keeps the Stopped or Playing status
 * itself. The status changes only in Play and Stop, after the player call returns, so it is not
 * updated when playback ends on its own.
 */
using MediaDevice;

namespace Multimedia
{
    /// <summary>
    /// A sound file played on the machine's playback device.
    /// </summary>
    internal class SoundFile
    {
        private MediaPlayer _player;
        private StatusInfo _status = StatusInfo.Stopped;

        public SoundFile(string fileName)
        {
            _player = new MediaPlayer(fileName, null);
        }

        public StatusInfo Status
        {
            get { return _status; }
        }

        public void Play()
        {
            // Passes false where VideoFile passes its Repeat flag.
            _player.Play(false);
            _status = StatusInfo.Playing;
        }

        public void Stop()
        {
            _player.Stop();
            _status = StatusInfo.Stopped;
        }
    }
}
