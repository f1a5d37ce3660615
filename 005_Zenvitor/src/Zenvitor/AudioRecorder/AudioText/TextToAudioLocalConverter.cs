/*
 * Speaks the text with the local voice, the espeak-ng speech synthesizer, into a WAV file, and
 * converts that with ffmpeg when OutputFileName asks for another format (WAV when it names none).
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using log4net;

namespace Zenvitor.AudioRecorder.AudioText
{
    public class TextToAudioLocalConverter : ITextToAudioConverter
    {
        private static ILog log = LogManager.GetLogger(typeof(TextToAudioLocalConverter));
        private static readonly Lazy<string> voice = new Lazy<string>(() => FindProgram("espeak-ng"));

        private readonly string text;
        private Process process;
        private volatile bool stopped;

        public TextToAudioLocalConverter(string text)
        {
            this.text = text;
        }

        public string OutputDir { get; set; }

        public string OutputFileName { get; set; }

        /// <summary>
        /// True when the speech synthesizer is installed.
        /// </summary>
        public static bool HasValidVoice
        {
            get { return voice.Value != null; }
        }

        public string StartConvert(out bool vipCheck)
        {
            vipCheck = true;
            string ext = Path.GetExtension(OutputFileName);
            string output = CommUtilities.Utils.GetNoDuplicateName(Path.Combine(OutputDir, string.IsNullOrEmpty(ext) ? OutputFileName + ".wav" : OutputFileName));
            bool isWav = Path.GetExtension(output).Equals(".wav", StringComparison.OrdinalIgnoreCase);
            string wav = isWav ? output : Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".wav");
            try
            {
                Directory.CreateDirectory(OutputDir);
                if (Run(voice.Value, string.Format("-w \"{0}\" --stdin", wav), text)
                    && (isWav || Run(Zenvitor.AudioConverter.Config.ffmpegName, string.Format("-y -loglevel error -i \"{0}\" \"{1}\"", wav, output), null))
                    && !stopped && File.Exists(output))
                {
                    log.InfoFormat("Text converted to {0}.", output);
                    return output;
                }
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Failed to convert text to audio, {0}.", ex.Message);
            }
            finally
            {
                if (!isWav) File.Delete(wav);
            }
            // A stopped or failed conversion leaves no part of the file behind.
            if (File.Exists(output)) File.Delete(output);
            return null;
        }

        public void StopConvert()
        {
            stopped = true;
            try
            {
                process?.Kill();
            }
            catch (Exception)
            {
                // already ended
            }
        }

        /// <summary>
        /// Runs the program, writing input (UTF-8) to its standard input; true when it succeeded.
        /// </summary>
        private bool Run(string program, string arguments, string input)
        {
            if (stopped) return false;
            var info = new ProcessStartInfo(program, arguments)
            {
                UseShellExecute = false,
                CreateNoWindow = true,
                RedirectStandardInput = input != null,
                RedirectStandardError = true
            };
            using (Process p = Process.Start(info))
            {
                process = p;
                if (input != null)
                {
                    byte[] bytes = Encoding.UTF8.GetBytes(input);
                    p.StandardInput.BaseStream.Write(bytes, 0, bytes.Length);
                    p.StandardInput.Close();
                }
                string error = p.StandardError.ReadToEnd();
                p.WaitForExit();
                process = null;
                if (p.ExitCode != 0) log.ErrorFormat("{0} failed, {1}.", program, error.Trim());
                return p.ExitCode == 0;
            }
        }

        /// <summary>
        /// Full path of the program found on the PATH, or null.
        /// </summary>
        private static string FindProgram(string name)
        {
            string[] names = { name, name + ".exe" };
            return (Environment.GetEnvironmentVariable("PATH") ?? "").Split(Path.PathSeparator)
                .Where(dir => dir.Length > 0)
                .SelectMany(dir => names.Select(n => Path.Combine(dir, n)))
                .FirstOrDefault(File.Exists);
        }
    }
}
