namespace Zenvitor.AudioEditor
{
    /// <summary>
    /// Plays the loaded file, all of it or the selection. Playback is not implemented yet: the
    /// calls are logged and the player raises no state or position change.
    /// </summary>
    public class EditorPlayer
    {
        public delegate void onStateChangedEventHandler(enumPlayerState state);
        public delegate void onPositionChangedEventHandler(long positionLong, string positionString);

        public event onStateChangedEventHandler onStateChanged;
        public event onPositionChangedEventHandler onPositionChanged;

        public void PlayAllSection()
        {
            NotAvailable("PlayAllSection");
        }

        public void PlaySelectedSection()
        {
            NotAvailable("PlaySelectedSection");
        }

        public void Pause()
        {
            NotAvailable("Pause");
        }

        public void Resume()
        {
            NotAvailable("Resume");
        }

        public void Stop()
        {
            NotAvailable("Stop");
        }

        private void NotAvailable(string operation)
        {
            Logger.Log.w("Player: " + operation + " is not available yet.");
        }
    }
}
