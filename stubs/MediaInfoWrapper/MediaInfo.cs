// Stand-in for the MediaInfoWrapper .NET library (a managed wrapper of the MediaInfo.dll native
// library) that part 007 reads file facts with. Only the members 007's MediaInfo.vb calls are here.
// The facts come from Debian's libmediainfo (package libmediainfo0v5, libmediainfo.so.0) through
// its UTF-8 "MediaInfoA_*" entry points: the wide-char ones take wchar_t, which is UTF-32 on Linux.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Text;

namespace MediaInfoWrapper
{
    /// <summary>
    /// Reads every stream of one file when constructed; nothing stays open afterwards.
    /// </summary>
    public class MediaInfo
    {
        private const string Lib = "libmediainfo.so.0";
        private const int StreamGeneral = 0, StreamVideo = 1, StreamAudio = 2, StreamText = 3;

        [DllImport(Lib)] private static extern IntPtr MediaInfoA_New();
        [DllImport(Lib)] private static extern void MediaInfoA_Delete(IntPtr handle);
        [DllImport(Lib)] private static extern UIntPtr MediaInfoA_Open(IntPtr handle, byte[] fileName);
        [DllImport(Lib)] private static extern void MediaInfoA_Close(IntPtr handle);
        [DllImport(Lib)] private static extern IntPtr MediaInfoA_Option(IntPtr handle, byte[] option, byte[] value);
        [DllImport(Lib)] private static extern IntPtr MediaInfoA_Inform(IntPtr handle, UIntPtr reserved);
        [DllImport(Lib)] private static extern UIntPtr MediaInfoA_Count_Get(IntPtr handle, int streamKind, IntPtr streamNumber);
        [DllImport(Lib)] private static extern IntPtr MediaInfoA_Get(IntPtr handle, int streamKind, UIntPtr streamNumber, byte[] parameter, int infoKind, int searchKind);

        public List<GeneralInfo> General { get; } = new List<GeneralInfo>();
        public List<StreamInfo> Video { get; } = new List<StreamInfo>();
        public List<StreamInfo> Audio { get; } = new List<StreamInfo>();
        public List<StreamInfo> Text { get; } = new List<StreamInfo>();

        public int GeneralCount { get { return General.Count; } }
        public int VideoCount { get { return Video.Count; } }
        public int AudioCount { get { return Audio.Count; } }
        public int TextCount { get { return Text.Count; } }

        public MediaInfo(string filePath)
        {
            IntPtr handle = MediaInfoA_New();
            try
            {
                MediaInfoA_Option(handle, Utf8("CharSet"), Utf8("UTF-8"));
                if (MediaInfoA_Open(handle, Utf8(filePath)) == UIntPtr.Zero)
                {
                    throw new System.IO.IOException("MediaInfo cannot open " + filePath);
                }
                // Inform() gives one block per stream, separated by blank lines, in the order
                // General, Video, Audio, Text, ...; each block goes to its stream.
                string[] blocks = Str(MediaInfoA_Inform(handle, UIntPtr.Zero)).Replace("\r", "").Split(new[] { "\n\n" }, StringSplitOptions.RemoveEmptyEntries);
                int block = 0;
                int count = Count(handle, StreamGeneral);
                for (int i = 0; i < count; i++)
                {
                    General.Add(new GeneralInfo
                    {
                        Inform = Block(blocks, ref block),
                        Format = Get(handle, StreamGeneral, i, "Format"),
                        FormatExtensions = Get(handle, StreamGeneral, i, "Format/Extensions"),
                        PlayTime = Get(handle, StreamGeneral, i, "Duration"),
                        FileSize = Get(handle, StreamGeneral, i, "FileSize"),
                    });
                }
                Fill(handle, StreamVideo, Video, blocks, ref block);
                Fill(handle, StreamAudio, Audio, blocks, ref block);
                Fill(handle, StreamText, Text, blocks, ref block);
                MediaInfoA_Close(handle);
            }
            finally
            {
                MediaInfoA_Delete(handle);
            }
        }

        private static void Fill(IntPtr handle, int kind, List<StreamInfo> list, string[] blocks, ref int block)
        {
            int count = Count(handle, kind);
            for (int i = 0; i < count; i++)
            {
                list.Add(new StreamInfo { Inform = Block(blocks, ref block) });
            }
        }

        private static string Block(string[] blocks, ref int block)
        {
            return block < blocks.Length ? blocks[block++] : string.Empty;
        }

        private static int Count(IntPtr handle, int kind)
        {
            return (int)MediaInfoA_Count_Get(handle, kind, new IntPtr(-1)).ToUInt32();
        }

        private static string Get(IntPtr handle, int kind, int number, string parameter)
        {
            // infoKind 1 = Info_Text (the value), searchKind 0 = Info_Name (look up by name).
            return Str(MediaInfoA_Get(handle, kind, new UIntPtr((uint)number), Utf8(parameter), 1, 0));
        }

        private static byte[] Utf8(string s)
        {
            return Encoding.UTF8.GetBytes(s + "\0");
        }

        private static string Str(IntPtr p)
        {
            if (p == IntPtr.Zero)
            {
                return string.Empty;
            }
            int len = 0;
            while (Marshal.ReadByte(p, len) != 0)
            {
                len++;
            }
            byte[] bytes = new byte[len];
            Marshal.Copy(p, bytes, 0, len);
            return Encoding.UTF8.GetString(bytes);
        }
    }

    /// <summary>
    /// One stream of a file: its MediaInfo text report.
    /// </summary>
    public class StreamInfo
    {
        public string Inform { get; set; } = string.Empty;
    }

    /// <summary>
    /// The General stream: container facts. PlayTime is the duration in milliseconds, FileSize in bytes.
    /// </summary>
    public class GeneralInfo : StreamInfo
    {
        public string Format { get; set; } = string.Empty;
        public string FormatExtensions { get; set; } = string.Empty;
        public string PlayTime { get; set; } = string.Empty;
        public string FileSize { get; set; } = string.Empty;
    }
}
