/*
 * Holds the options for one recording: how and when it stops, the output file and the file format.
 */
using Zenvitor.RecordAudio;

namespace Zenvitor.AudioRecorder.Recording
{
    public class Record
    {
        public enumRecStopType StopType
        {
            get;
            set;
        }

        public string OutputFile
        {
            get;
            set;
        }

        public long StopDuration
        {
            get;
            set;
        }

        public string FileFormat
        {
            get;
            set;
        }

        /// <summary>
        /// Defaults are stop type Default, StopDuration at long.MaxValue and format MP3; OutputFile
        /// stays null until set.
        /// </summary>
        public Record()
        {
            this.StopType = enumRecStopType.NoStop;
            this.StopDuration = long.MaxValue;
            FileFormat = "MP3";
        }
    }
}
