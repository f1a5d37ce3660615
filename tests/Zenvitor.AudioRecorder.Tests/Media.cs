/*
 * The tests' own use of ffmpeg and ffprobe: making sound files and reading their length back.
 */
using System.Diagnostics;
using System.Globalization;

namespace Zenvitor.AudioRecorder.Tests
{
    public static class Media
    {
        /// <summary>Runs the program to its end and gives what it printed.</summary>
        public static string Run(string program, string arguments)
        {
            var psi = new ProcessStartInfo(program, arguments) { UseShellExecute = false, RedirectStandardOutput = true };
            using (Process p = Process.Start(psi))
            {
                string output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return output;
            }
        }

        /// <summary>The length of a sound file in seconds, as ffprobe reads it.</summary>
        public static double Seconds(string file)
        {
            return double.Parse(Run("ffprobe", "-v error -show_entries format=duration -of csv=p=0 \"" + file + "\"").Trim(), CultureInfo.InvariantCulture);
        }
    }
}
