using System.Drawing;

namespace Zenvitor.Utils.ID3
{
    /// <summary>
    /// The tag of one audio file.
    /// </summary>
    public class ID3Tag
    {
        public string Title { get; set; }

        public string Album { get; set; }

        public string AlbumArtist { get; set; }

        public string Genre { get; set; }

        public string Performer { get; set; }

        /// <summary>
        /// 0 when none.
        /// </summary>
        public uint Year { get; set; }

        public Image[] Pictures { get; set; }

        /// <summary>
        /// Whole seconds of audio, as text ("" when unknown). Read from the file, not saved.
        /// </summary>
        public string AudioDuration { get; set; } = "";
    }
}
