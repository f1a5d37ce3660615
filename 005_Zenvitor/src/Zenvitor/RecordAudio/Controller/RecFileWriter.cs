using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;

namespace Zenvitor.RecordAudio.Controller
{
    /// <summary>
    /// Writes the PCM of one recording into its output files, following the options: silent blocks
    /// are left out when skipping silence; a new file begins after each split interval (minutes) or,
    /// after a sound, at a silence of the split length (seconds); StopAfter ends the writing at its
    /// duration. Files after the first are named after it with _2, _3, ... Each file is written as
    /// WAV, and other formats are converted with ffmpeg when the file is closed; a file shorter than
    /// the small-file limit is deleted then.
    /// </summary>
    internal class RecFileWriter
    {
        /// <summary>
        /// A block whose samples all stay below this level (about -36 dB) counts as silence.
        /// </summary>
        private const int SilenceLevel = 500;

        private readonly RecOptions options;
        private readonly int sampleRate;
        private readonly int channels;
        private readonly string format;
        private FileStream piece;
        private string pieceWav;
        private long pieceBytes;
        private bool pieceHasSound;
        private long silenceBytes;
        private long capturedBytes;
        private long writtenBytes;

        public RecFileWriter(RecOptions options, int sampleRate, int channels)
        {
            // Paths built with '\' (the program's folders) are handed to ffmpeg too, which only
            // knows this system's separator.
            if (Path.DirectorySeparatorChar != '\\')
            {
                options.OutputFile = options.OutputFile.Replace('\\', Path.DirectorySeparatorChar);
            }
            this.options = options;
            this.sampleRate = sampleRate;
            this.channels = channels;
            this.format = Path.GetExtension(options.OutputFile).TrimStart('.').ToLower();
            Files = new List<string>();
        }

        /// <summary>
        /// Output files made so far, the one being written last.
        /// </summary>
        public List<string> Files { get; private set; }

        /// <summary>
        /// Milliseconds written into the files.
        /// </summary>
        public long Duration
        {
            get { return writtenBytes * 1000 / sampleRate / BlockAlign; }
        }

        public long Size { get; private set; }

        public bool LastFileDeleted { get; private set; }

        /// <summary>
        /// The first conversion or write error, or null.
        /// </summary>
        public string Error { get; private set; }

        public bool LimitReached
        {
            get { return options.StopType == enumRecStopType.StopAfter && capturedBytes >= BytesOf(options.StopForDuration); }
        }

        private int BlockAlign
        {
            get { return channels * 2; }
        }

        private long BytesOf(long ms)
        {
            return ms > long.MaxValue / sampleRate ? long.MaxValue : ms * sampleRate / 1000 * BlockAlign;
        }

        /// <summary>
        /// Opens the first file, so that a recording has its file from the start.
        /// </summary>
        public void Open()
        {
            OpenPiece();
        }

        public void Write(byte[] data, int count)
        {
            if (options.StopType == enumRecStopType.StopAfter)
            {
                count = (int)Math.Max(0, Math.Min(count, BytesOf(options.StopForDuration) - capturedBytes));
            }
            capturedBytes += count;
            if (count == 0) return;

            bool silent = IsSilent(data, count);
            silenceBytes = silent ? silenceBytes + count : 0;
            if (options.AudioEnableAutoSplitBySilence && silent && pieceHasSound && silenceBytes >= BytesOf(options.AudioAutoSplitSilence * 1000L))
            {
                ClosePiece();
            }
            if (silent && options.AudioEnableSkipSilence) return;
            if (piece == null)
            {
                if (silent && options.AudioEnableAutoSplitBySilence) return;
                OpenPiece();
            }
            if (options.AudioEnableAutoSplitByInterval && options.AudioAutoSplitInterval > 0 && pieceBytes >= BytesOf(options.AudioAutoSplitInterval * 60000L))
            {
                ClosePiece();
                OpenPiece();
            }
            piece.Write(data, 0, count);
            pieceBytes += count;
            pieceHasSound |= !silent;
            writtenBytes += count;
        }

        /// <summary>
        /// Closes the file being written; with delete it is thrown away.
        /// </summary>
        public void Close(bool delete)
        {
            ClosePiece(delete);
        }

        private bool IsSilent(byte[] data, int count)
        {
            for (int i = 0; i + 1 < count; i += 2)
            {
                int sample = (short)(data[i] | data[i + 1] << 8);
                if (sample > SilenceLevel || sample < -SilenceLevel) return false;
            }
            return true;
        }

        private void OpenPiece()
        {
            string output = options.OutputFile;
            if (Files.Count > 0)
            {
                output = Path.Combine(Path.GetDirectoryName(output), string.Format("{0}_{1}{2}",
                    Path.GetFileNameWithoutExtension(output), Files.Count + 1, Path.GetExtension(output)));
            }
            Files.Add(output);
            pieceWav = format == "wav" ? output : Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".wav");
            piece = new FileStream(pieceWav, FileMode.Create, FileAccess.ReadWrite, FileShare.Read);
            pieceBytes = 0;
            pieceHasSound = false;
            WriteHeader();
        }

        private void ClosePiece(bool delete = false)
        {
            if (piece == null) return;
            piece.Position = 0;
            WriteHeader();
            piece.Close();
            piece = null;

            string output = Files[Files.Count - 1];
            long ms = pieceBytes * 1000 / sampleRate / BlockAlign;
            delete |= options.AudioEnableDeleteSmallFile && ms < options.AudioDeleteSamllFileSeconds * 1000L;
            if (pieceWav != output)
            {
                if (!delete && Error == null) Error = Encode(pieceWav, output, options.AudioQuality);
                File.Delete(pieceWav);
            }
            if (delete && File.Exists(output))
            {
                File.Delete(output);
            }
            LastFileDeleted = delete;
            Size += File.Exists(output) ? new FileInfo(output).Length : 0;
            Logger.Log.i(string.Format("Rec file closed, {0}, {1} ms, deleted {2}.", output, ms, delete));
        }

        private void WriteHeader()
        {
            var w = new BinaryWriter(piece, Encoding.ASCII, true);
            w.Write(Encoding.ASCII.GetBytes("RIFF"));
            w.Write((int)(36 + pieceBytes));
            w.Write(Encoding.ASCII.GetBytes("WAVEfmt "));
            w.Write(16);
            w.Write((short)1);
            w.Write((short)channels);
            w.Write(sampleRate);
            w.Write(sampleRate * BlockAlign);
            w.Write((short)BlockAlign);
            w.Write((short)16);
            w.Write(Encoding.ASCII.GetBytes("data"));
            w.Write((int)pieceBytes);
            w.Flush();
            piece.Seek(0, SeekOrigin.End);
        }

        /// <summary>
        /// Converts the WAV with ffmpeg; the output format follows the file extension. Returns null
        /// on success, else the error.
        /// </summary>
        private static string Encode(string wav, string output, enumAudioQuality quality)
        {
            int kbps = quality == enumAudioQuality.High ? 256 : quality == enumAudioQuality.Low ? 64 : 128;
            var info = new ProcessStartInfo(Config.ffmpegName,
                string.Format("-y -loglevel error -i \"{0}\" -b:a {1}k \"{2}\"", wav, kbps, output))
            {
                UseShellExecute = false,
                CreateNoWindow = true,
                RedirectStandardError = true
            };
            try
            {
                using (Process p = Process.Start(info))
                {
                    string err = p.StandardError.ReadToEnd();
                    p.WaitForExit();
                    return p.ExitCode == 0 && File.Exists(output) ? null : "ffmpeg failed: " + err.Trim();
                }
            }
            catch (Exception ex)
            {
                return "ffmpeg failed: " + ex.Message;
            }
        }
    }
}
