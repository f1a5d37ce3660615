/*
 * Wraps a StationInfo as an IPlayItem; the value is fixed at construction.
 */
using Zenvitor.Radio;

namespace Zenvitor.AudioRecorder.Data
{
    public class PlayStationInfo : IPlayItem
    {
        public StationInfo StationInfo { get; private set; }

        public PlayStationInfo(StationInfo si)
        {
            StationInfo = si;
        }
    }
}
