/*
 * Holds a track ID together with a URL. Both are set only by the constructor and exposed through
 * properties with private setters, so the pair does not change once created.
 */
using Zenvitor.MusicDownloader;
using Zenvitor.SearchMusic;

namespace Zenvitor.AudioRecorder.Data
{
    public class TrackItemWithUrl
    {
        /// <summary>
        /// Id of the track
        /// </summary>        
        public string ID { get; private set; }

        /// <summary>
        /// Url of download from
        /// </summary>
        public string Url { get; private set; }
        
        /// <summary>
        /// Constructor
        /// </summary>
        public TrackItemWithUrl(string id, string url)
        {
            this.ID = id;
            this.Url = url;
        }
    }
}
