/*
 * Wraps a TrackItem as an IPlayItem, set once at construction.
 */
using Zenvitor.SearchMusic;

namespace Zenvitor.AudioRecorder.Data
{
    public class PlayTrackItem : IPlayItem
    {
        public TrackItem TrackItem { get; private set; }

        public PlayTrackItem(TrackItem ti)
        {
            TrackItem = ti;
        }
    }
}
