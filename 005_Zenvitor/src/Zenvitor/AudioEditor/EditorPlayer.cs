using System;
using System.IO;
using System.Threading;
using libZPlay;
using Zenvitor.AudioEditor.EventArguments;

namespace Zenvitor.AudioEditor
{
    /// <summary>
    /// Plays the editor's sound, all of it or the selection: the range is written to a temporary
    /// WAV file that a ZPlay player plays. Every 100 ms the position within the sound is reported;
    /// when the range has played the player stops by itself. Events are raised outside the lock,
    /// as their handlers may wait for the UI thread.
    /// </summary>
    public class EditorPlayer
    {
        public delegate void onStateChangedEventHandler(enumPlayerState state);
        public delegate void onPositionChangedEventHandler(long positionLong, string positionString);

        public event onStateChangedEventHandler onStateChanged;
        public event onPositionChangedEventHandler onPositionChanged;

        private readonly Editor editor;
        private readonly ZPlay zplay = new ZPlay();
        private readonly object sync = new object();
        private Timer timer;
        private string tempFile;
        private long startMs;
        private enumPlayerState playing;
        private enumPlayerState state = enumPlayerState.Stopped;

        internal EditorPlayer(Editor editor)
        {
            this.editor = editor;
        }

        public void PlayAllSection()
        {
            Play(enumPlayerState.PlayAllSection, 0, editor.Frames);
        }

        public void PlaySelectedSection()
        {
            Play(enumPlayerState.PlaySelectedSection, editor.SelBegin, editor.SelEnd);
        }

        public void Pause()
        {
            bool paused;
            lock (sync)
            {
                paused = state == playing && zplay.PausePlayback();
            }
            if (paused) SetState(enumPlayerState.Paused);
        }

        public void Resume()
        {
            bool resumed;
            lock (sync)
            {
                resumed = state == enumPlayerState.Paused && zplay.ResumePlayback();
            }
            if (resumed) SetState(playing);
        }

        public void Stop()
        {
            lock (sync)
            {
                timer?.Dispose();
                timer = null;
                zplay.Close();
                if (tempFile != null) File.Delete(tempFile);
                tempFile = null;
                if (state == enumPlayerState.Stopped) return;
                state = enumPlayerState.Stopped;
            }
            SetState(enumPlayerState.Stopped);
        }

        private void Play(enumPlayerState mode, long from, long to)
        {
            Stop();
            if (!editor.IsLoaded || to <= from) return;
            lock (sync)
            {
                tempFile = Path.Combine(Path.GetTempPath(), "ZenvitorEditor-" + Guid.NewGuid().ToString("N") + ".wav");
                editor.WriteWav(tempFile, from, to);
                if (!zplay.OpenFile(tempFile, TStreamFormat.sfAutodetect) || !zplay.StartPlayback())
                {
                    Logger.Log.e("Player: " + zplay.GetError());
                    File.Delete(tempFile);
                    tempFile = null;
                    return;
                }
                startMs = editor.ToMs(from);
                playing = state = mode;
                timer = new Timer(Tick, null, 0, 100);
            }
            SetState(mode);
        }

        private void Tick(object unused)
        {
            TStreamStatus status = new TStreamStatus();
            TStreamTime position = new TStreamTime();
            lock (sync)
            {
                if (timer == null) return;
                zplay.GetStatus(ref status);
                zplay.GetPosition(ref position);
            }
            if (!status.fPlay && !status.fPause)
            {
                Stop();
                return;
            }
            long ms = startMs + position.sec * 1000L;
            onPositionChanged?.Invoke(ms, EditorEventArgsBuilder.FormatTime(ms));
        }

        private void SetState(enumPlayerState newState)
        {
            state = newState;
            onStateChanged?.Invoke(newState);
        }
    }
}
