/*
 * Singleton that records microphone audio into a PCM WAV file in isolated storage. The constructor
 * sets a 200 ms microphone buffer, allocates a byte array of that size and hooks BufferReady,
 * which appends each buffer to the open file stream. Start creates a sequentially named file,
 * reserves the 44-byte header and starts the microphone; Pause and Resume stop and restart the
 * microphone on the same file. Stop writes the header with the final sizes, passes the length to
 * the AudioFile and closes the stream. The file sequence number persists in the app settings.
 */
using System;
using System.Windows;
using System.IO.IsolatedStorage;
using System.IO;
using System.Text;
using Microsoft.Xna.Framework.Audio;


namespace AudioRecorder
{
    public class Recorder
    {
        /// <summary>
        /// Milliseconds of audio in each microphone buffer, which is also how often BufferReady
        /// fires.
        /// </summary>
        public const int RECORD_SAMPLE_INTERVAL = 200;
        /// <summary>
        /// Size of the header WriteWaveHeader writes: 12 bytes of RIFF header, 24 of format chunk
        /// and 8 of data chunk header.
        /// </summary>
        public const int WAVE_HEADER_LEN = 44;

        private const string SETTING_FILE_SEQ = "FILE_SEQ";

        private static Recorder _instance = null;
        
        private Microphone m_microphone = Microphone.Default;
        private byte[] m_rawBuffer;

        private IsolatedStorageFileStream m_recordFile = null;

        public static Recorder Instance()
        {
            if (_instance == null)
            {
                _instance = new Recorder();
            }
            return _instance;
        }


        private Recorder()
        {
            // BufferDuration is set first so GetSampleSizeInBytes sizes the buffer for exactly one
            // event; at 16000 Hz, 16-bit mono, 200 ms gives 6400 bytes.
            m_microphone.BufferDuration = TimeSpan.FromMilliseconds(RECORD_SAMPLE_INTERVAL);

            this.SampleSize = m_microphone.GetSampleSizeInBytes(m_microphone.BufferDuration);
            m_rawBuffer = new byte[SampleSize];

            m_microphone.BufferReady += new EventHandler<EventArgs>(Microphone_BufferReady);

            // Seeded with 0 only the first time, so numbering carries on across app runs.
            if (!App._appSettings.Contains(SETTING_FILE_SEQ))
            {
                App._appSettings.Add(SETTING_FILE_SEQ, 0);
            }
        }

        private void Microphone_BufferReady(object sender, EventArgs e)
        {
            // Buffers are always drained, but while no file is open (before Start or after Stop)
            // the data is dropped.
            m_microphone.GetData(m_rawBuffer);
            if (m_rawBuffer.Length > 0 && m_recordFile != null)
            {
                m_recordFile.Write(m_rawBuffer, 0, m_rawBuffer.Length);
            }
        }
       
        public long SampleSize
        {
            get;
            private set;
        }

        public int SampleRate
        {
            get
            {
                return m_microphone.SampleRate;
            }
        }

        public MicrophoneState State
        {
            get
            {
                return m_microphone.State;
            }
        }

        public AudioFile RecordedFile
        {
            get;
            private set;
        }

        private string GetNewFileName()
        {
            int seq;
            string fileName;
            do
            {
                // Each candidate is saved before the existence check, so a number is not reused
                // even if the app exits mid-loop; with the stored value at 41 the name is AU00042,
                // and AU00043 is tried if that file exists.
                seq = (int)App._appSettings[SETTING_FILE_SEQ] + 1;
                App._appSettings[SETTING_FILE_SEQ] = seq;

                // keep saveing valid sequence
                App._appSettings.Save();

                fileName = "AU" +String.Format("{0:00000}", seq);
            }
            while (App._storage.FileExists(AudioFileFactory.Instance().GetPath(fileName)));

            return fileName;
        }

        private void CreateNewRecordFile()
        {
            // Closes any stream still open before replacing it.
            if (m_recordFile != null)
            {
                m_recordFile.Close();
            }

            string newFileName = GetNewFileName();

            this.RecordedFile = AudioFileFactory.Instance().AddNewAudioFile(newFileName);

            m_recordFile = new IsolatedStorageFileStream(
                        AudioFileFactory.Instance().GetPath(newFileName), FileMode.Create, App._storage);

            AudioFileFactory.Instance().UpdateLastMediaFile(newFileName);

            // Set the length and position of the file
            m_recordFile.SetLength(WAVE_HEADER_LEN);
            // The header bytes are reserved now and filled in only at Stop, when the data size is
            // known; samples are appended after them.
            m_recordFile.Seek(WAVE_HEADER_LEN, SeekOrigin.Begin);
        }

        private void WriteWaveHeader(IsolatedStorageFileStream rc)
        {
            // Write out the WAVE header
            rc.Seek(0, System.IO.SeekOrigin.Begin);

            // RIFF header
            Encoding enc = System.Text.Encoding.UTF8;
            rc.Write(enc.GetBytes("RIFF"), 0, 4);
            // The RIFF size is the whole length minus 8 for the "RIFF" tag and this field.
            rc.Write(BitConverter.GetBytes((int)rc.Length - 8), 0, 4);
            rc.Write(enc.GetBytes("WAVE"), 0, 4);

            // FORMAT CHUNK
            rc.Write(enc.GetBytes("fmt "), 0, 4);
            rc.Write(BitConverter.GetBytes(16), 0, 4); // Format chunk length.
            rc.Write(BitConverter.GetBytes((short)1), 0, 2); // PCM
            rc.Write(BitConverter.GetBytes((short)1), 0, 2); // Mono
            rc.Write(BitConverter.GetBytes((int)m_microphone.SampleRate), 0, 4);
            // Byte rate is sample rate times 2 bytes per 16-bit mono sample, e.g. 16000 Hz gives
            // 32000.
            rc.Write(BitConverter.GetBytes((int)(m_microphone.SampleRate * 2)), 0, 4); // Avg bytes / second
            rc.Write(BitConverter.GetBytes((short)2), 0, 2);  // Block align
            rc.Write(BitConverter.GetBytes((short)16), 0, 2); // Bits / sample

            // DATA CHUNK
            rc.Write(enc.GetBytes("data"), 0, 4);
            // The data size leaves out the 44 header bytes: a 6444-byte file gets 6400 here and
            // 6436 in the RIFF field.
            rc.Write(BitConverter.GetBytes((int)rc.Length - WAVE_HEADER_LEN), 0, 4);
        }

        public void ResetFileSequence()
        {
            // The next GetNewFileName starts again from 1, still skipping names whose files exist.
            App._appSettings[SETTING_FILE_SEQ] = 0;
            App._appSettings.Save();

        }

        public void Start()
        {
            // The file must be open before the microphone starts, or the first buffers would be
            // dropped by the null check in Microphone_BufferReady.
            CreateNewRecordFile();
            m_microphone.Start();
        }

        public void Resume()
        {
            m_microphone.Start();
        }

        /// <summary>
        /// Keeps the stream open for Resume; the flush pushes samples written so far to storage.
        /// </summary>
        public void Pause()
        {
            m_microphone.Stop();
            m_recordFile.Flush();  
        }

        public void Stop()
        {
            m_microphone.Stop();
            // The microphone stops first so the lengths are final; WriteWaveHeader seeks to 0 and
            // overwrites the reserved bytes.
            WriteWaveHeader(m_recordFile);
            m_recordFile.Flush();
            if (m_recordFile.Length > 0)
            {
                // The length passed on includes the 44 header bytes.
                this.RecordedFile.UpdateAudioLength(m_recordFile.Length);
            }

            // reset file stream
            m_recordFile.Close();
            // Setting it to null makes later BufferReady data be dropped and tells
            // CreateNewRecordFile that no stream is open.
            m_recordFile = null;
        }
    }
}
