// Stand-in for the Windows Media Player ActiveX control as wrapped by aximp (AxInterop.WMPLib,
// AxWMPLib.AxWindowsMediaPlayer): a plain control with the members Zenvitor.AudioPlayer uses. It
// plays through WMPLib.MediaEngine (no sound card: a clock over the length ffprobe reads) and raises
// PlayStateChange with the WMPLib.WMPPlayState values the real control reports.
using System.ComponentModel;
using System.Windows.Forms;
using WMPLib;

namespace AxWMPLib
{
    public class _WMPOCXEvents_PlayStateChangeEvent
    {
        public int newState;

        public _WMPOCXEvents_PlayStateChangeEvent(int newState)
        {
            this.newState = newState;
        }
    }

    public delegate void _WMPOCXEvents_PlayStateChangeEventHandler(object sender, _WMPOCXEvents_PlayStateChangeEvent e);

    public class AxWindowsMediaPlayer : Control, ISupportInitialize
    {
        private readonly MediaEngine engine;

        public AxWindowsMediaPlayer()
        {
            engine = new MediaEngine(delegate (WMPPlayState state)
            {
                PlayStateChange?.Invoke(this, new _WMPOCXEvents_PlayStateChangeEvent((int)state));
            });
        }

        /// <summary>
        /// Raised on the engine's thread.
        /// </summary>
        public event _WMPOCXEvents_PlayStateChangeEventHandler PlayStateChange;

        /// <summary>
        /// Kept as given; the stand-in has no persisted ActiveX state to restore.
        /// </summary>
        public AxHost.State OcxState { get; set; }

        /// <summary>
        /// Setting it opens the file or address and starts playing (the control's autoStart).
        /// </summary>
        public string URL
        {
            get { return engine.Url; }
            set { engine.Open(value); }
        }

        /// <summary>
        /// The version of Windows Media Player this stand-in plays the part of.
        /// </summary>
        public string versionInfo
        {
            get { return "12.0.9600.0"; }
        }

        public IWMPControls Ctlcontrols
        {
            get { return engine; }
        }

        public IWMPSettings settings
        {
            get { return engine; }
        }

        public IWMPMedia currentMedia
        {
            get { return engine; }
        }

        public IWMPError Error
        {
            get { return engine; }
        }

        public IWMPNetwork network
        {
            get { return engine; }
        }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                engine.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
