using System.IO;

namespace Zenvitor.AudioEditor
{
    /// <summary>
    /// Settings of the audio editor: its log file and the converter that reads and writes the
    /// audio files.
    /// </summary>
    public class Config : Zenvitor.CommUtilities.Config
    {
        public const string Version = "20170223";

        public static string LogFile
        {
            get { return Path.Combine(UserAppLogDir, "Zenvitor.AudioEditor.log"); }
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
