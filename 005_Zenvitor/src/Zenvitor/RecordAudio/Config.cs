using System.IO;

namespace Zenvitor.RecordAudio
{
    /// <summary>
    /// Settings of the recording engine: its log file and the converter it hands finished
    /// recordings to.
    /// </summary>
    public class Config : Zenvitor.CommUtilities.Config
    {
        public const string Version = "20170223";

        public static string LogFile
        {
            get { return Path.Combine(UserAppLogDir, "Zenvitor.RecordAudio.log"); }
        }

        /// <summary>
        /// ffmpeg program name: Windows finds ffmpeg.exe beside the program, Mono on the PATH.
        /// </summary>
        public static string ffmpegName
        {
            get { return "ffmpeg"; }
        }
    }
}
