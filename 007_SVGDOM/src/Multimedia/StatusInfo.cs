/*
 * Lists the playback states playing, paused, stopped and unknown.
 */
namespace Multimedia
{
    internal enum StatusInfo
    {
        Playing,
        Paused,
        Stopped,
        Unknown
    }
}
