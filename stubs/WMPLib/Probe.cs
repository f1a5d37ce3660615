// Part of the stand-ins for the Windows Media Player control and libZPlay (which compiles this file too):
// where they would open a file or address, ffprobe (Debian's ffmpeg) reads it and tells whether it holds
// audio and how long it lasts.
using System;
using System.Diagnostics;
using System.Globalization;

namespace WMPLib
{
    internal static class Probe
    {
        /// <summary>
        /// True when the file or address holds an audio stream; seconds is its length, 0 for a live
        /// stream without one. False with ffprobe's message otherwise.
        /// </summary>
        internal static bool Audio(string source, out double seconds, out string error)
        {
            seconds = 0;
            Uri uri;
            if (Uri.TryCreate(source, UriKind.Absolute, out uri) && uri.IsFile)
            {
                source = uri.LocalPath;
            }

            ProcessStartInfo psi = new ProcessStartInfo("ffprobe",
                "-v error -select_streams a -show_entries stream=codec_type:format=duration -of default=nw=1:nk=1 \"" + source + "\"");
            psi.UseShellExecute = false;
            psi.RedirectStandardOutput = true;
            psi.RedirectStandardError = true;
            psi.CreateNoWindow = true;
            using (Process p = Process.Start(psi))
            {
                var stderr = p.StandardError.ReadToEndAsync();
                string[] lines = p.StandardOutput.ReadToEnd().Split(new[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries);
                p.WaitForExit();
                error = stderr.Result.Trim();
                bool audio = Array.IndexOf(lines, "audio") >= 0;
                foreach (string line in lines)
                {
                    double.TryParse(line, NumberStyles.Float, CultureInfo.InvariantCulture, out seconds);
                    if (seconds > 0)
                    {
                        break;
                    }
                }
                if (p.ExitCode == 0 && !audio)
                {
                    error = "No audio stream: " + source;
                }
                return p.ExitCode == 0 && audio;
            }
        }
    }
}
