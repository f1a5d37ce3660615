/*
 * Runs a phone audio recorder page. The app-bar buttons move one MEDIA_STATUS value between
 * recording, playing, paused and stopped, and each handler checks that value before it calls the
 * Recorder singleton or the XNA sound instance. Three DispatcherTimers share the millisecond
 * position m_lMediaTick: Media_Tick advances the clock and progress bar, PlayBack_Tick notices
 * when playback ends, and PlayStepMonitor_Tick restarts playback after forward or rewind steps.
 * Settings get defaults on construction, and finished recordings and plays can be published to the
 * phone's media history, while category, tag and deletion work goes through CategoryManager and
 * AudioFileFactory.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;
using Microsoft.Phone.Controls;
using System.Threading;
using Microsoft.Xna.Framework.Audio;
using System.Windows.Media;

using System.Windows.Threading;
using System.IO;
using System.IO.IsolatedStorage;
using System.Collections.Generic;
using Microsoft.Phone.Shell;
using System.ComponentModel;
using Microsoft.Devices;
using System.Windows.Resources;



namespace AudioRecorder
{
    public partial class MainPage : PhoneApplicationPage
    {
        public static double MAX_RECORD_LEN_ALLOWED = (double)3600;
        /// <summary>
        /// Number of stored recordings at which RecordButton_Click refuses to start another
        /// recording in trial mode; with 3 files already in AudioFileFactory's list, a fourth is
        /// blocked.
        /// </summary>
        private const int TRIAL_MAX_RECORDINGS = 3;

        /*
         *  Setting keys 
         */
        public const string SETTING_MAX_RECORD_LEN = "MAX_RECORD_LEN";
        /// <summary>
        /// The step setting holds an int count of seconds and is read back with an (int) unboxing
        /// cast, just as MAX_RECORD_LEN is read with a (double) cast, so each must keep the type it
        /// was first stored with.
        /// </summary>
        public const string SETTING_STEP_INTERVAL = "STEP_INTERVAL";
        /// <summary>
        /// The three music-hub switches gate UpdateMediaHistory per history type through
        /// IsMediaHubIntEnabled; InitializeAudioStore seeds NOW as true and NEW and RECENT as
        /// false.
        /// </summary>
        public const string SETTING_MUSIC_HUB_INT_NEW = "MUSIC_HUB_INT_NEW";
        public const string SETTING_MUSIC_HUB_INT_NOW = "MUSIC_HUB_INT_NOW";
        public const string SETTING_MUSIC_HUB_INT_RECENT = "MUSIC_HUB_INT_RECENT";
        /// <summary>
        /// When true, SetupAudioStore turns off application idle detection; when false it tries to
        /// turn it back on.
        /// </summary>
        public const string SETTING_SCREENLOCK_RUN = "RUN_UNDER_SCREENLOCK";
        public const string SETTING_PC_HOSTNAME = "PC_HOSTNAME";

        /// <summary>
        /// This key and value are appended as a query string to every page URI the menu handlers
        /// navigate to.
        /// </summary>
        public const string NAVIGATION_MAIN_PAGE_KEY = "SOURCE_PAGE_ID";
        public const string NAVIGATION_MAIN_PAGE_VALUE = "1247";

        public const double MIN_RECORD_LEN_ALLOWED = (double)60;
        /// <summary>
        /// Default for the max-length setting in seconds, used only when the setting does not exist
        /// yet; in trial mode TRIAL_MAX_RECORD_LEN is seeded instead.
        /// </summary>
        private const double DEFAULT_MAX_RECORD_LEN = (double)600;       //600 Seconds - 10 Min
        public const double TRIAL_MAX_RECORD_LEN = (double)180;      //180 Seconds - 3 Min limit on recording in trial mode
        /// <summary>
        /// Media_Tick turns the clock red once fewer than this many whole seconds of the allowed
        /// length remain; with a 600-second limit that happens at second 581.
        /// </summary>
        private const double WARNING_REC_LIMIT = (double)20;            //Time in seconds. Indicate last X seconds of recording time.
        /// <summary>
        /// Period of m_mediaClock and m_playStepMonitor; Media_Tick adds it to m_lMediaTick and to
        /// the progress bar on each tick, so both count in milliseconds.
        /// </summary>
        private const long MEDIA_TICK_INTERVAL = (long)100;             //Time in milliseconds
        /// <summary>
        /// Key under which the file name is stored in a media history item's PlayerContext, and
        /// which OnNavigatedTo looks for in the query string to learn which file to open.
        /// </summary>
        private const string MEDIA_HUB_KEY = "AudioRecorder_Key";
        /// <summary>
        /// Divisor in the byte-offset formula of PlayStepMonitor_Tick.
        /// </summary>
        private const int BYTES_PER_SAMPLE = 2;
        

        /// <summary>
        /// Single state value for the page; the paused states keep the recorder or sound instance
        /// alive for resuming, and CanNotNavigateAway treats both active and both paused states as
        /// busy.
        /// </summary>
        private enum MEDIA_STATUS  { 
            RECORDING, RECORDING_PAUSED, RECORDING_STOPPED, 
            PLAYING, START_PLAYING, PLAYING_PAUSED, PLAYING_STOPPED
        }

        /// <summary>
        /// Values are used as indexes into _appBarRecorderButtons, so their order must match the
        /// array built in the constructor.
        /// </summary>
        private enum APP_BUTTON_ID { 
            APP_RECO_BUTTON=0, APP_PLAY_BUTTON, APP_PAUS_BUTTON, APP_STOP_BUTTON 
        };


        /* Wave Header Definations */
        private static byte[] RIFF_HEADER = { 0x52, 0x49, 0x46, 0x46 };
        private static byte[] FORMAT_WAVE = { 0x57, 0x41, 0x56, 0x45 };
        private static byte[] FORMAT_TAG = { 0x66, 0x6D, 0x74, 0x20 };
        private static byte[] AUDIO_FORMAT = { 0x01, 0x00 };
        private static byte[] SUBCHUNK_ID = { 0x64, 0x61, 0x74, 0x61 };
 

        /* Wave Header Definations Ends */
        
        private MEDIA_STATUS m_currentStatus = MEDIA_STATUS.RECORDING_STOPPED;
        /// <summary>
        /// Playback instance; PlaySelectedAudio replaces it whenever it finds data, and pause and
        /// resume act on it in place.
        /// </summary>
        private SoundEffectInstance m_soundInstance = null;
        /// <summary>
        /// Polls every 30 ms for the end of playback; it is stopped whenever the sound is paused or
        /// stopped on purpose, so PlayBack_Tick does not mistake that for completion.
        /// </summary>
        private DispatcherTimer m_playMonitor;
        /// <summary>
        /// Runs only after a forward or rewind step, counting m_playStepCounter up to 500 ms before
        /// it restarts playback at the new position.
        /// </summary>
        private DispatcherTimer m_playStepMonitor;
        private long m_playStepCounter;
        /// <summary>
        /// True between a step and the restart of playback; it lets PlayBackAudioRecording resume a
        /// step made while paused through the step monitor instead of from the start.
        /// </summary>
        private bool m_playStepActive;
        /// <summary>
        /// Item the tag-name prompt is editing, set when the prompt opens and read when OK is
        /// pressed.
        /// </summary>
        public AudioFileViewModel SetTagNameContextViewItem { get; private set; }
        /// <summary>
        /// Base action text; each second Media_Tick appends zero to two extra dots to it.
        /// </summary>
        private string m_mediaState = "";
        /// <summary>
        /// File the play button acts on; it is left unchanged while playing or paused, so a list or
        /// pivot change cannot swap the file under the sound instance.
        /// </summary>
        private AudioFile _currentAudioFile = null;
        /// <summary>
        /// Current recording or playback position in milliseconds, reset to 0 on a fresh start and
        /// moved by steps.
        /// </summary>
        private long m_lMediaTick;
        private DispatcherTimer m_mediaClock;
        /// <summary>
        /// While the end-of-recording warning shows, m_clockBrush holds the clock's previous
        /// foreground so StopMedia can restore it.
        /// </summary>
        private bool m_warningStarted;
        private Brush m_clockBrush;
        /// <summary>
        /// Kept so the previous effect can be disposed when PlaySelectedAudio builds a new one.
        /// </summary>
        private SoundEffect m_soundEffect = null;

        /// <summary>
        /// Items the set-category dialog will move; the context menu, the details button or the
        /// multi-select bar fills it before calling OpenSetCategoryDialog.
        /// </summary>
        public List<AudioFileViewModel> _setCategoryItems = new List<AudioFileViewModel>();

        Brush redBrush = new SolidColorBrush(System.Windows.Media.Colors.Red);
        Brush greenBrush = new SolidColorBrush(System.Windows.Media.Colors.Green);

        /// <summary>
        /// File name passed in by OnNavigatedTo; SetupAudioStore plays it and then clears it.
        /// </summary>
        private string m_mediaHistoryFileName = "";


        /// <summary>
        /// Both arrays are built once and swapped into ApplicationBar.Buttons; SetButtonStatus
        /// always changes the recorder set, even while the manage set is showing.
        /// </summary>
        ApplicationBarIconButton[] _appBarRecorderButtons;
        ApplicationBarIconButton[] _appBarManageButtons;

        /// <summary>
        /// Chooses which media history call UpdateMediaHistory makes and which setting gates it.
        /// </summary>
        enum MEDIA_HISTORY_TYPE { NOW_PLAYING, RECENT_PLAY, NEW_PLAY };


        
        
        /// <summary>
        /// Builds both button sets, binds the pivot and the category list to CategoryManager's view
        /// lists, and starts the audio pump timer before InitializeAudioStore seeds settings and
        /// timers.
        /// </summary>
        public MainPage()
        {
            InitializeComponent();

            _appBarRecorderButtons = new ApplicationBarIconButton[4];
            // The first button's text, "record" here and "delete" below, is how the
            // SwitchTo*AppBar methods tell which set is showing, so these labels must stay
            // distinct.
            _appBarRecorderButtons[0] = CreateAppBarButton("/Images/appbar.transport.record.rest.png", "record", RecordButton_Click, true);
            _appBarRecorderButtons[1] = CreateAppBarButton("/Images/appbar.transport.play.rest.png", "play", PlayButton_Click, false);
            _appBarRecorderButtons[2] = CreateAppBarButton("/Images/appbar.transport.pause.rest.png", "pause", PauseButton_Click, false);
            _appBarRecorderButtons[3] = CreateAppBarButton("/Images/appbar.transport.stop.rest.png", "stop", StopButton_Click, false);

            _appBarManageButtons = new ApplicationBarIconButton[4];
            _appBarManageButtons[0] = CreateAppBarButton("/Images/delete.png", "delete", DeleteMarked_Click, true);
            _appBarManageButtons[1] = CreateAppBarButton("/Images/folder.png", "category", CategoryMarked_Click, true);
            _appBarManageButtons[2] = CreateAppBarButton("/Images/check.png", "select all", MarkAll_Click, true);
            _appBarManageButtons[3] = CreateAppBarButton("/Images/cancel.png", "done", DoneEditingMarked_Click, true);

            

            pivotView.ItemsSource = CategoryManager.Instance().AudioCategoryViewList;

            // Calls FrameworkDispatcher.Update every 30 ms, which XNA audio used from a
            // Silverlight page needs to be pumped; this timer runs for the page's whole life.
            DispatcherTimer dt = new DispatcherTimer();
            dt.Interval = TimeSpan.FromMilliseconds(30);
            dt.Tick += new EventHandler(DT_Tick);
            dt.Start();

            this.categoryListBox.ItemsSource = CategoryManager.Instance().CategoryEditViewList;

            InitializeAudioStore();

        }



        private ApplicationBarIconButton CreateAppBarButton(string iconFile, string text, EventHandler handler, bool enabled)
        {
            ApplicationBarIconButton button = new ApplicationBarIconButton(new Uri(iconFile, UriKind.Relative));
            button.Text = text;
            button.Click += handler;
            button.IsEnabled = enabled;

            return button;
        }


        /// <summary>
        /// Runs once from the constructor. Each setting is added only when its key is missing, so
        /// values the user has changed survive; the state starts as RECORDING_STOPPED and the
        /// timers are created but not started.
        /// </summary>
        private void InitializeAudioStore()
        {
            m_currentStatus = MEDIA_STATUS.RECORDING_STOPPED;

            //Read in app settings...

            //Max Recording Len...

            //if new setting - add it and save.
            if (!App._appSettings.Contains(SETTING_MAX_RECORD_LEN))
            {
                // Trial mode is checked only when the key is first created, so the stored
                // 180-second value stays until the user changes it.
                if (CommonUI.Instance().IsTrialMode() == true)
                {
                    App._appSettings.Add(SETTING_MAX_RECORD_LEN, TRIAL_MAX_RECORD_LEN);
                }
                else 
                {
                    App._appSettings.Add(SETTING_MAX_RECORD_LEN, DEFAULT_MAX_RECORD_LEN);
                }
            }

            if (!App._appSettings.Contains(SETTING_MUSIC_HUB_INT_NEW))
            {
                App._appSettings.Add(SETTING_MUSIC_HUB_INT_NEW, false);
            }

            if (!App._appSettings.Contains(SETTING_MUSIC_HUB_INT_NOW))
            {
                App._appSettings.Add(SETTING_MUSIC_HUB_INT_NOW, true);
            }

            if (!App._appSettings.Contains(SETTING_MUSIC_HUB_INT_RECENT))
            {
                App._appSettings.Add(SETTING_MUSIC_HUB_INT_RECENT, false);
            }

            if (!App._appSettings.Contains(SETTING_SCREENLOCK_RUN))
            {
                App._appSettings.Add(SETTING_SCREENLOCK_RUN, false);
            }

            if (!App._appSettings.Contains(SETTING_STEP_INTERVAL))
            {
                App._appSettings.Add(SETTING_STEP_INTERVAL, 1);
            }



            // Saved once, after all missing defaults have been added.
            App._appSettings.Save();

           
            //Init Timers....

            m_mediaClock = new DispatcherTimer();
            // Media_Tick drives the clock, the progress bar and the recording limit.
            m_mediaClock.Interval = TimeSpan.FromMilliseconds(MEDIA_TICK_INTERVAL);
            m_mediaClock.Tick += new EventHandler(Media_Tick);

            m_playMonitor = new DispatcherTimer();
            m_playMonitor.Interval = TimeSpan.FromMilliseconds(30);
            m_playMonitor.Tick += new EventHandler(PlayBack_Tick);

            m_playStepMonitor= new DispatcherTimer();
            m_playStepMonitor.Interval = TimeSpan.FromMilliseconds(MEDIA_TICK_INTERVAL);
            m_playStepMonitor.Tick += new EventHandler(PlayStepMonitor_Tick);
            //Init Progress Bar...
            mediaProgressBar.Value = 0;
            // A maximum of 1 keeps the bar empty until UpdateStatusBar sets a real range.
            mediaProgressBar.Maximum = 1;
            mediaProgressBar.Minimum = 0;

            
            // Restores the pivot that CategoryManager holds as current and shows the recorder
            // button set.
            pivotView.SelectedItem = CategoryManager.Instance().GetCurrentPivotViewModel();
            SwitchToRecordAppBar();
            
            
        }


        /// <summary>
        /// Called from the page's Loaded handler and always returns true. It sets idle detection
        /// from the screenlock setting, then either plays the file passed from the media hub or
        /// preselects the last played file.
        /// </summary>
        private bool SetupAudioStore()
        {
            
            _currentAudioFile = null;

            //check if screen locking enabled, disable it if recording mode is on.
            if ((bool)App._appSettings[MainPage.SETTING_SCREENLOCK_RUN])
            {
                if (PhoneApplicationService.Current.ApplicationIdleDetectionMode == IdleDetectionMode.Enabled)
                {
                    // An InvalidOperationException from the setter is swallowed, leaving the mode
                    // as it was.
                    try
                    {
                        PhoneApplicationService.Current.ApplicationIdleDetectionMode = IdleDetectionMode.Disabled;
                    }
                    catch (InvalidOperationException)
                    { }
                }
            }
            else
            {
                if (PhoneApplicationService.Current.ApplicationIdleDetectionMode == IdleDetectionMode.Disabled)
                {
                    try
                    {
                        PhoneApplicationService.Current.ApplicationIdleDetectionMode = IdleDetectionMode.Enabled;
                    }
                    catch (InvalidOperationException)
                    {   }
                }
            }

            // Reads the mode back rather than the setting, so the warning text reflects the mode
            // actually in effect even if the change above failed.
            if (PhoneApplicationService.Current.ApplicationIdleDetectionMode == IdleDetectionMode.Disabled)
            {
                textWarning.Text = "Recording under ScreenLock is enabled!";
            }
            else
            {
                textWarning.Text = "";
            }


            // A media-hub launch takes priority over the last-file default; the name is checked
            // against storage first, so a file that no longer exists falls through to the else
            // branch.
            if (m_mediaHistoryFileName.Length > 0 && App._storage.FileExists(AudioFileFactory.Instance().GetPath(m_mediaHistoryFileName)))
            {
                AudioFile audio = AudioFileFactory.Instance().GetAudioFile(m_mediaHistoryFileName);
                if (audio != null)
                {
                    string currentCategory = CategoryManager.Instance().GetCurrentCategory();
                    // The pivot is switched only when the file is in another category and the
                    // current view is not "Show All", which this code treats as listing every
                    // category.
                    if (currentCategory.CompareTo(audio.ViewItem.Category) != 0 //another category
                        && currentCategory.CompareTo("Show All") != 0)
                    {
                        pivotView.SelectedItem = CategoryManager.Instance().UpdateCurrentCategory(audio.ViewItem.Category);   //switch to that category first
                    }
                    CategoryManager.Instance().SelectItem(audio.ViewItem);
                    SetButtonStatus(APP_BUTTON_ID.APP_PLAY_BUTTON, true);
                    PlayBackAudioRecording();
                }

                // Cleared so a later Loaded does not start the same file again.
                m_mediaHistoryFileName = "";

            }
            else 
            {


                // Without a hub launch, the last played file is only preselected, not played, and
                // only when the current pivot shows its category.
                AudioFile audio = AudioFileFactory.Instance().GetLastMediaFile();

                if (audio != null)
                {
                    string currentCategory = CategoryManager.Instance().GetCurrentCategory();
                    if (currentCategory.CompareTo(audio.ViewItem.Category) == 0
                        || currentCategory.CompareTo("Show All") == 0)
                    {
                        CategoryManager.Instance().SelectItem(audio.ViewItem);
                        SetButtonStatus(APP_BUTTON_ID.APP_PLAY_BUTTON, true);
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Exceptions from the update are swallowed so they never reach the dispatcher.
        /// </summary>
        private void DT_Tick(object sender, EventArgs e)
        {
            try
            {
                FrameworkDispatcher.Update();
            }
            catch { }
        }
        
        
        //This is to check when the playback finishes, so as to update the UI
        private void PlayBack_Tick(object sender, EventArgs e)
        {
            // Only PLAYING is checked: during a step the sound is stopped but this timer is
            // stopped too, and paused states must not be reported as finished.
            if (m_currentStatus == MEDIA_STATUS.PLAYING )
            {
                if(m_soundInstance == null || (m_soundInstance != null && m_soundInstance.State == SoundState.Stopped))
                    StopMedia(true);
            }
        }


        /// <summary>
        /// Caps the duration at 5 seconds, and zero or negative means no vibration; VibratePhone(9)
        /// vibrates for 5 seconds.
        /// </summary>
        private void VibratePhone(int sec)
        {
            if (sec <= 0)
                return;

            if (sec > 5)
                sec = 5;

            VibrateController.Default.Start(TimeSpan.FromSeconds(sec));
        }


        //bResume : Not a new recording/playing - Resume the paused one.
        private void UpdateStatusBar(bool bResume = false)
        {
            // With bResume set, the reset of tick, range and clock text is skipped so a resumed
            // session keeps its position.
            switch (m_currentStatus)
            {
                case MEDIA_STATUS.RECORDING:
                    if (!bResume)
                    {
                        m_lMediaTick = 0;
                        // Recording sets the bar range in milliseconds of the max-length setting,
                        // so 600 seconds gives 600000; playback below uses the file's Duration in
                        // the same units as m_lMediaTick.
                        mediaProgressBar.Maximum = (double)(App._appSettings[MainPage.SETTING_MAX_RECORD_LEN]) * (double)1000;
                        mediaProgressBar.Foreground = redBrush;
                        mediaProgressBar.Value = 0;
                        textMediaClock.Text = "000:00";
                    }
                    // Step buttons are hidden while recording, because StepPlayBack acts only on
                    // playback.
                    buttonPlayFwd.Visibility = Visibility.Collapsed;
                    buttonPlayRewind.Visibility = Visibility.Collapsed;

                    m_playStepActive = false;

                    m_mediaState = "Recording.";
                    textAction.Text = m_mediaState;
                    m_mediaClock.Start();
                    //dont let screen getting locked while recording.
                    PhoneApplicationService.Current.UserIdleDetectionMode = IdleDetectionMode.Disabled;
                    break;
                case MEDIA_STATUS.RECORDING_PAUSED:
                    m_mediaClock.Stop();
                    textAction.Text = "Recording Paused!";
                    // A paused recording still keeps the screen from locking, unlike paused
                    // playback below.
                    PhoneApplicationService.Current.UserIdleDetectionMode = IdleDetectionMode.Disabled;
                    break;
                case MEDIA_STATUS.RECORDING_STOPPED:
                    m_mediaClock.Stop();
                    textAction.Text = "Recording Stopped...";
                    PhoneApplicationService.Current.UserIdleDetectionMode = IdleDetectionMode.Enabled;
                    break;
                case MEDIA_STATUS.PLAYING:
                case MEDIA_STATUS.START_PLAYING:
                    if (!bResume)
                    {
                        m_lMediaTick = 0;
                        mediaProgressBar.Maximum = _currentAudioFile.MetaData.Duration;
                        mediaProgressBar.Foreground = greenBrush;
                        mediaProgressBar.Value = 0;
                        textMediaClock.Text = "000:00";

                    }
                    buttonPlayFwd.Visibility = Visibility.Visible;
                    buttonPlayRewind.Visibility = Visibility.Visible;
                    m_mediaState = "Playing " + _currentAudioFile.ViewItem.DisplayName + ".";
                    textAction.Text = m_mediaState;
                    m_mediaClock.Start();
                    PhoneApplicationService.Current.UserIdleDetectionMode = IdleDetectionMode.Disabled;
                    break;
                case MEDIA_STATUS.PLAYING_PAUSED:
                    m_mediaClock.Stop();
                    // The playing, paused and stopped playback branches read _currentAudioFile's
                    // name, so it must be set in every playback state.
                    textAction.Text = "Paused " + _currentAudioFile.ViewItem.DisplayName + "...";
                    PhoneApplicationService.Current.UserIdleDetectionMode = IdleDetectionMode.Enabled;
                    break;
                case MEDIA_STATUS.PLAYING_STOPPED:
                    buttonPlayFwd.Visibility = Visibility.Collapsed;
                    buttonPlayRewind.Visibility = Visibility.Collapsed;
                    m_playStepActive = false;

                    m_mediaClock.Stop();
                    textAction.Text = "Stopped " + _currentAudioFile.ViewItem.DisplayName + "...";
                    PhoneApplicationService.Current.UserIdleDetectionMode = IdleDetectionMode.Enabled;
                    break;
            }

        }

        /// <summary>
        /// Only an active recording counts; RECORDING_PAUSED returns false.
        /// </summary>
        public bool IsRecording()
        {
            return m_currentStatus == MEDIA_STATUS.RECORDING;
        }

        //mediaTickInMilli : Current position of recording or playback tick.
        private long UpdateMediaTime(long mediaTickInMilli )
        {
            // Truncates to whole seconds and formats them as three-digit minutes and two-digit
            // seconds: 125400 ms gives 125 seconds and "002:05". Returns the whole seconds for
            // Media_Tick's checks.
            long lTick = mediaTickInMilli / 1000;
            string strMin = string.Format("{0:000}", lTick / 60);        //000 Display upto 999minutes of recording.
            string strSec = string.Format("{0:00}", lTick % 60) ;
            textMediaClock.Text = strMin + ":" + strSec;
            return lTick;
        }

        private void Media_Tick(object sender, EventArgs e)
        {
            // Each tick adds 100 ms; the text and limit checks run only when the total is a
            // multiple of 1000, which is every tenth tick.
            m_lMediaTick += MEDIA_TICK_INTERVAL;
            if (m_lMediaTick % (MEDIA_TICK_INTERVAL * 10) == 0)
            {
                long lTick = UpdateMediaTime(m_lMediaTick);
                
                //String for media action display text - Usage Recording, Playing of any media
                int cnt = (int)(lTick % 3);
                // The dots cycle 0, 1, 2 with the second count; at 7 seconds the base text gets
                // one extra dot.
                textAction.Text = m_mediaState + new String('.', cnt);

                //if recording, check for max recording allowed in the settings..

                if (m_currentStatus == MEDIA_STATUS.RECORDING)
                {
                    // The unboxing cast requires the setting to be stored as a double.
                    double tmpMaxRecord = (double)(App._appSettings[MainPage.SETTING_MAX_RECORD_LEN]);

                    //enable warning 
                    long lRemaining = (long)(tmpMaxRecord - lTick);
                    // With a 600-second limit, at second 581 lRemaining is 19 and the clock turns
                    // red; at second 600 it is 0, and the recording stops with a 2-second
                    // vibration.
                    if (lRemaining < WARNING_REC_LIMIT)
                    {
                        if (lRemaining <= 0)
                        {
                            StopMedia(false);

                            //vibrate phone to intimate user...
                            VibratePhone(2);
                        }

                        // The original brush is saved only once, so later warning ticks do not
                        // overwrite it with red.
                        if (!m_warningStarted)
                        {
                            m_clockBrush = textMediaClock.Foreground;
                            textMediaClock.Foreground = redBrush;
                            m_warningStarted = true;
                        }
                    }
                }
            }

            // The bar moves on every tick, not only on whole seconds, so it advances in 100 ms
            // steps.
            mediaProgressBar.Value += MEDIA_TICK_INTERVAL;

        }
        
        
        /// <summary>
        /// Refused in trial mode once three recordings exist. Otherwise it starts a new recording,
        /// or resumes one when the state is RECORDING_PAUSED, and a paused playback is stopped
        /// first.
        /// </summary>
        private void RecordButton_Click(object sender, EventArgs e)
        {

            if (CommonUI.Instance().IsTrialMode() && AudioFileFactory.Instance().AudioFileList.Count >= TRIAL_MAX_RECORDINGS)
            {
                CommonUI.Instance().ShowTrialWarning("Limited recordings allowed in trial version. Either delete and re-record or please buy the app for full use. Buy?");
                return;
            }

            // Record and play stay disabled while recording; pause and stop are enabled at the end
            // of the method.
            SetButtonStatus(APP_BUTTON_ID.APP_RECO_BUTTON, false);
            SetButtonStatus(APP_BUTTON_ID.APP_PLAY_BUTTON, false);

            bool bResume = false;

            if (m_currentStatus == MEDIA_STATUS.PLAYING_PAUSED)
            {
                m_soundInstance.Stop();
                //Recording after Playing a recording
            }

            else if (m_currentStatus == MEDIA_STATUS.RECORDING_PAUSED)
            {
                bResume = true;
            }

            m_currentStatus = MEDIA_STATUS.RECORDING;


            // Pivot switching stays disabled for the whole recording, and StopMedia enables it
            // again.
            CategoryManager.Instance().PivotViewEnable(false);

            if (!bResume)
            {
                VibratePhone(1);

                // The 1.3-second sleep outlasts the 1-second vibration started just before, so
                // Recorder.Start runs after the vibration ends; it blocks the UI thread for that
                // time.
                Thread.Sleep(1300);
                
                Recorder.Instance().Start();
            }

            else
            {
                Recorder.Instance().Resume();
            }



            UpdateStatusBar(bResume);
            SetButtonStatus(APP_BUTTON_ID.APP_PAUS_BUTTON, true);
            SetButtonStatus(APP_BUTTON_ID.APP_STOP_BUTTON, true);

        }

        private void PlayButton_Click(object sender, EventArgs e)
        {
            PlayBackAudioRecording();
        }

        /// <summary>
        /// Tries three cases in order: a step restart while paused, a paused sound instance, and a
        /// fresh play from the start of _currentAudioFile.
        /// </summary>
        private void PlayBackAudioRecording()
        {
            SetButtonStatus(APP_BUTTON_ID.APP_RECO_BUTTON, false);
            SetButtonStatus(APP_BUTTON_ID.APP_PLAY_BUTTON, false);
            SetButtonStatus(APP_BUTTON_ID.APP_PAUS_BUTTON, true);
            SetButtonStatus(APP_BUTTON_ID.APP_STOP_BUTTON, true);

            // A step made while paused leaves the sound stopped and m_playStepActive set; resuming
            // hands over to the step monitor, which after 500 ms plays from m_lMediaTick instead
            // of the beginning.
            if (m_currentStatus == MEDIA_STATUS.PLAYING_PAUSED
                && m_soundInstance != null
                && m_soundInstance.State == SoundState.Stopped
                && m_playStepActive)
            {
                m_currentStatus = MEDIA_STATUS.PLAYING;
                m_playStepMonitor.Start();
            }
            else 
            {
                // A resume keeps the position and the progress range, so UpdateStatusBar is passed
                // true.
                if (m_soundInstance != null && m_soundInstance.State == SoundState.Paused)
                {
                    m_currentStatus = MEDIA_STATUS.PLAYING;
                    m_playMonitor.Start();       //DUR              
                    m_soundInstance.Resume();
                    UpdateStatusBar(true);
                }
                else
                {
                    // With no file selected the method returns without changing the media state.
                    if (_currentAudioFile == null)
                        return;
                    PlaySelectedAudio(0);
                    m_currentStatus = MEDIA_STATUS.PLAYING;
                    UpdateStatusBar();
                    m_playMonitor.Start();       //DUR
                    // Stores the file as last played, which SetupAudioStore preselects next time,
                    // and publishes it as now playing if that hub setting is on.
                    AudioFileFactory.Instance().UpdateLastMediaFile(_currentAudioFile.MetaData.FileName);
                    UpdateMediaHistory(MEDIA_HISTORY_TYPE.NOW_PLAYING, _currentAudioFile.MetaData.FileName);
                }



            }



           
        }


        /// <summary>
        /// lPosition is a byte offset into the sample data. The rest of the file is read in 30 KB
        /// chunks into memory and played as a mono SoundEffect at the recorder's sample rate.
        /// </summary>
        private void PlaySelectedAudio(long lPosition)
        {
            if (_currentAudioFile == null)
                return;

            byte[] buffer = new byte[30 * 1024];
            MemoryStream memoryStream = new MemoryStream();
            // The seek below skips the first 44 bytes, the size of a canonical PCM WAV header,
            // plus lPosition, so only raw samples reach SoundEffect.
            IsolatedStorageFileStream isfs = new IsolatedStorageFileStream(AudioFileFactory.Instance().GetPath(_currentAudioFile.MetaData.FileName), System.IO.FileMode.Open, App._storage);

            //Jump to appropriate position
            isfs.Seek(lPosition + 44, SeekOrigin.Begin);

            // The loop bound is the full file length, so at least as many chunks are read as
            // remain after the seek; reads at the end return 0 and add nothing.
            for (int i = 0; i < isfs.Length; i += 30 * 1024)
            {
                int count = isfs.Read(buffer, 0, 30 * 1024);
                memoryStream.Write(buffer, 0, count);
            }

            isfs.Close();

            
            // A position at or past the end gives no data: the current instance is stopped and
            // none is created, so PlayBack_Tick then reports completion.
            if ( memoryStream.Length == 0)
            {
                if (m_soundInstance != null)
                    m_soundInstance.Stop();

                return;
            }

            // The old instance is disposed before its effect, and each call creates a new effect
            // that replaces the old one.
            if (m_soundInstance != null)
            {
                m_soundInstance.Dispose();
                m_soundInstance = null;
            }
            if (m_soundEffect != null)
                m_soundEffect.Dispose();

            SoundEffect soundEffect = new SoundEffect(memoryStream.ToArray(), Recorder.Instance().SampleRate, AudioChannels.Mono);
            m_soundEffect = soundEffect;

            m_soundInstance = soundEffect.CreateInstance();
            m_soundInstance.Play();
    
        }


        /// <summary>
        /// Maps each history type to its setting key; a missing key counts as disabled.
        /// </summary>
        private bool IsMediaHubIntEnabled(MEDIA_HISTORY_TYPE historyType) 
        {
            string settingKey = "";
            switch (historyType) 
            {
                case MEDIA_HISTORY_TYPE.NEW_PLAY:
                    settingKey = MainPage.SETTING_MUSIC_HUB_INT_NEW;
                    break;
                case MEDIA_HISTORY_TYPE.NOW_PLAYING:
                    settingKey = MainPage.SETTING_MUSIC_HUB_INT_NOW;
                    break;
                case MEDIA_HISTORY_TYPE.RECENT_PLAY:
                    settingKey = MainPage.SETTING_MUSIC_HUB_INT_RECENT;
                    break;
                default:
                    return false;

            }

            return (App._appSettings.Contains(settingKey)
                && (bool)App._appSettings[settingKey]);
                
        }


        /// <summary>
        /// Does nothing when the matching hub setting is off or the tile image resource is missing.
        /// NEW_PLAY and RECENT_PLAY use the same tile image.
        /// </summary>
        private void UpdateMediaHistory(MEDIA_HISTORY_TYPE historyType, string mediaFileName)
        {
            string tileImage;
            if (!IsMediaHubIntEnabled(historyType))
                return;

            switch(historyType)
            {
                case MEDIA_HISTORY_TYPE.NEW_PLAY:
                    tileImage = "Images/RecentTile.jpg";
                    break;
                case MEDIA_HISTORY_TYPE.NOW_PLAYING:
                    tileImage = "Images/NowPlayingTile.jpg";
                    break;
                case MEDIA_HISTORY_TYPE.RECENT_PLAY:
                    tileImage = "Images/RecentTile.jpg";
                    break;
                default: 
                    return;
            }

            MediaHistoryItem mediaHistory = new MediaHistoryItem();
            Uri uri = new Uri(tileImage, UriKind.Relative);

            StreamResourceInfo sri = Application.GetResourceStream(uri);

            if (sri != null)
            {
                mediaHistory.ImageStream = sri.Stream;
            }
            else 
            {
                return;
            }

            mediaHistory.Source = "";

            // The title comes from the file's display name, so AudioFileFactory must still know
            // the file when this runs.
            mediaHistory.Title = AudioFileFactory.Instance().GetAudioFile(mediaFileName).ViewItem.DisplayName;
            
            // OnNavigatedTo looks for this same key when the page is opened from the hub entry.
            mediaHistory.PlayerContext[MainPage.MEDIA_HUB_KEY] = mediaFileName;

            // Any exception from MediaHistory is swallowed, so a failed hub update never
            // interrupts recording or playback.
            try
            {
                switch(historyType)
                {
                    case MEDIA_HISTORY_TYPE.NEW_PLAY:
                        MediaHistory.Instance.WriteAcquiredItem(mediaHistory);
                        break;
                    case MEDIA_HISTORY_TYPE.NOW_PLAYING:
                        MediaHistory.Instance.NowPlaying = mediaHistory;
                        break;
                    case MEDIA_HISTORY_TYPE.RECENT_PLAY:
                        MediaHistory.Instance.WriteRecentPlay(mediaHistory);
                        break;
                    default: 
                        return;
                }
            }
            catch 
            {
            }
        }

        private void PauseButton_Click(object sender, EventArgs e)
        {
            PausePlayBack();
        }

        /// <summary>
        /// Public, and acts only while RECORDING or PLAYING; in any other state it returns without
        /// touching the buttons. The recorder's own state, not m_currentStatus, decides which side
        /// gets paused.
        /// </summary>
        public void PausePlayBack ()
        {
            if (m_currentStatus == MEDIA_STATUS.RECORDING)
            {
                // Play stays disabled for a paused recording, because the record button resumes
                // it; for paused playback, play is the resume control.
                SetButtonStatus(APP_BUTTON_ID.APP_PLAY_BUTTON, false);
            }
            else if (m_currentStatus == MEDIA_STATUS.PLAYING)
            {
                SetButtonStatus(APP_BUTTON_ID.APP_PLAY_BUTTON, true);
            }
            else
            {
                return;
            }


            if (Recorder.Instance().State == MicrophoneState.Started)
            {
                Recorder.Instance().Pause();
                m_currentStatus = MEDIA_STATUS.RECORDING_PAUSED;
                UpdateStatusBar();
            }

            else if (m_soundInstance != null)
            {
                // During a step delay the instance is already stopped, so only the state changes;
                // PlayStepMonitor_Tick then finds PLAYING_PAUSED and stops the media.
                if (m_soundInstance.State == SoundState.Playing)
                {
                    m_playMonitor.Stop();       //DUR

                    m_soundInstance.Pause();
                }

                m_currentStatus = MEDIA_STATUS.PLAYING_PAUSED;
                UpdateStatusBar();
            }

            SetButtonStatus(APP_BUTTON_ID.APP_RECO_BUTTON, true);
            SetButtonStatus(APP_BUTTON_ID.APP_PAUS_BUTTON, false);
            SetButtonStatus(APP_BUTTON_ID.APP_STOP_BUTTON, true);

        }

        private void StopButton_Click(object sender, EventArgs e)
        {
            StopMedia(false);
        }

        //bPlayCompleted :  true - playback stopped due to Completion of Playback
        private void StopMedia(bool bPlayCompleted)
        {
            // Shared end point for the stop button, the recording limit, playback completion,
            // deletion and leaving the page. It works from any state; stopped states only get
            // their buttons reset.
            if (m_warningStarted)
                textMediaClock.Foreground = m_clockBrush;
            m_warningStarted = false;
            //enable detailed pane management
            CategoryManager.Instance().PivotViewEnable(true);

            if (m_soundInstance != null && m_soundInstance.State != SoundState.Stopped)
            {
                m_soundInstance.Stop();
            }

            if (m_currentStatus == MEDIA_STATUS.RECORDING || m_currentStatus == MEDIA_STATUS.RECORDING_PAUSED)
            {
                
                Recorder.Instance().Stop();
                m_currentStatus = MEDIA_STATUS.RECORDING_STOPPED;
                UpdateStatusBar();

                // A recording with a Duration of 0 is neither selected nor published, and play is
                // disabled.
                if (Recorder.Instance().RecordedFile.MetaData.Duration > 0)
                {
                    //updates listbox.
                    CategoryManager.Instance().SelectItem(Recorder.Instance().RecordedFile.ViewItem);
                    SetButtonStatus(APP_BUTTON_ID.APP_PLAY_BUTTON, true);
                    UpdateMediaHistory(MEDIA_HISTORY_TYPE.NEW_PLAY, Recorder.Instance().RecordedFile.MetaData.FileName);
                }
                else
                {
                    CategoryManager.Instance().SelectItem(null);
                    SetButtonStatus(APP_BUTTON_ID.APP_PLAY_BUTTON, false);
                }
            }

            // This check follows the recording block, but both cannot match in one call, because
            // that block sets RECORDING_STOPPED.
            if (m_currentStatus == MEDIA_STATUS.PLAYING || m_currentStatus == MEDIA_STATUS.PLAYING_PAUSED)
            {
                m_playMonitor.Stop();       //DUR

                m_currentStatus = MEDIA_STATUS.PLAYING_STOPPED;

                if (bPlayCompleted == true)
                {
                    // On natural completion the bar is filled, so it shows the end even if the 100
                    // ms tick count lags behind Duration.
                    mediaProgressBar.Value = mediaProgressBar.Maximum;
                }

                UpdateStatusBar();
                UpdateMediaHistory(MEDIA_HISTORY_TYPE.RECENT_PLAY, _currentAudioFile.MetaData.FileName);                
                SetButtonStatus(APP_BUTTON_ID.APP_PLAY_BUTTON, true);

            }

            SetButtonStatus(APP_BUTTON_ID.APP_RECO_BUTTON, true);
            SetButtonStatus(APP_BUTTON_ID.APP_PAUS_BUTTON, false);
            SetButtonStatus(APP_BUTTON_ID.APP_STOP_BUTTON, false);
        }


        /// <summary>
        /// Only the recorder button set is addressed, by its APP_BUTTON_ID index.
        /// </summary>
        private void SetButtonStatus(APP_BUTTON_ID id, bool bStatus)
        {


            _appBarRecorderButtons[(int)id].IsEnabled = bStatus;
            
        }

        /// <summary>
        /// Closes the detail panes of both the previous and the new item. While playing or paused,
        /// the list selection may change but _currentAudioFile keeps pointing at the file being
        /// played.
        /// </summary>
        private void FileListBox_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            AudioFileViewModel selectedFileViewItem = CategoryManager.Instance().GetCurrentPivotViewModel().SelectedItem; 

            //unselect the previously selected item ....
            if (_currentAudioFile != null)
                _currentAudioFile.ViewItem.ShowDetails = false;

            
            if (selectedFileViewItem == null)
            {
                _currentAudioFile = null;
                SetButtonStatus(APP_BUTTON_ID.APP_PLAY_BUTTON, false);
                return;
            }

            //hide the details pane ...
            selectedFileViewItem.ShowDetails = false;

            if (m_currentStatus == MEDIA_STATUS.PLAYING || m_currentStatus == MEDIA_STATUS.PLAYING_PAUSED)
                return;
            
            _currentAudioFile = selectedFileViewItem.AudioFileInstance;
            // Play is enabled only from a stopped state, so it stays disabled during a paused
            // recording.
            if (m_currentStatus == MEDIA_STATUS.RECORDING_STOPPED || m_currentStatus == MEDIA_STATUS.PLAYING_STOPPED)
            {
                SetButtonStatus(APP_BUTTON_ID.APP_PLAY_BUTTON, true);
            }

        }



        /// <summary>
        /// Dispatches on the menu item's Name; items whose DataContext is not an AudioFileViewModel
        /// are ignored.
        /// </summary>
        private void FileListContextMenu_Click(object sender, RoutedEventArgs e)
        {
            MenuItem item = (sender as MenuItem);
            AudioFileViewModel selectedFileView = (sender as MenuItem).DataContext as AudioFileViewModel;
            
            //Check whether the selected option is from  the menu.
            if (selectedFileView == null)
            {
                return;
            }

            //Tag cilcked...
            if (item.Name == "SetTag")
            {

                PopupTagNamePrompt(selectedFileView);
                

            }

            else if (item.Name == "ClearTag")
            {
                // Clearing a tag sets an empty display name and saves the app settings right away.
                selectedFileView.DisplayName = "";
                App._appSettings.Save();
                return;
            }

            else if (item.Name == "SetCategory")
            {
                _setCategoryItems.Clear();

                _setCategoryItems.Add(selectedFileView);

                OpenSetCategoryDialog();

            }

            else if (item.Name == "Delete")
            {
                DeleteAudioFile(selectedFileView);
            }

        }



        private void PhoneApplicationPage_Loaded(object sender, RoutedEventArgs e)
        {
            SetupAudioStore();
        }


        /// <summary>
        /// A file name passed under MEDIA_HUB_KEY is kept for SetupAudioStore and removed from the
        /// query string once read.
        /// </summary>
        protected override void OnNavigatedTo(NavigationEventArgs e)
        {
            base.OnNavigatedTo(e);

            if (NavigationContext.QueryString.ContainsKey(MEDIA_HUB_KEY))
            {
                m_mediaHistoryFileName = NavigationContext.QueryString[MEDIA_HUB_KEY];

                NavigationContext.QueryString.Remove(MEDIA_HUB_KEY);
            }
        }

        /// <summary>
        /// Leaving the page while recording, playing or paused stops the media first; settings are
        /// saved in every case.
        /// </summary>
        protected override void OnNavigatedFrom(NavigationEventArgs e)
        {
            base.OnNavigatedFrom(e); //Save all settings...

            if (m_currentStatus == MEDIA_STATUS.RECORDING 
                || m_currentStatus == MEDIA_STATUS.RECORDING_PAUSED 
                || m_currentStatus == MEDIA_STATUS.PLAYING
                || m_currentStatus == MEDIA_STATUS.PLAYING_PAUSED)
            {
                StopMedia(false);
            }

            App._appSettings.Save();
        }

        /// <summary>
        /// Back closes an open tag prompt or category dialog instead of leaving the page; one press
        /// can close both.
        /// </summary>
        protected override void OnBackKeyPress(CancelEventArgs e)
        {
            base.OnBackKeyPress(e);

            if (TagNameInputPrompt.IsOpen)
            {
                CloseTagNamePrompt();
                e.Cancel = true;
            }

            if (SetCategoryDialog.Visibility == Visibility.Visible)
            {
                CloseSetCategoryDialog();
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Only one prompt at a time: a request made while it is open is ignored. The main screen
        /// is disabled while the prompt is up.
        /// </summary>
        private void PopupTagNamePrompt(AudioFileViewModel audioFileView)
        {
            //if already open, delay opening another instance.
            if (TagNameInputPrompt.IsOpen == true)
            {
                return;
            }

            textTagNameHeader.Text = "Set Tag: " + audioFileView.AudioFileInstance.MetaData.FileName;
            textTagNameInput.Text = audioFileView.DisplayName;

            SetTagNameContextViewItem = audioFileView;
            MainScreenEnable(false);
            TagNameInputPrompt.IsOpen = true;

        }

        private void CloseTagNamePrompt()
        {
            TagNameInputPrompt.IsOpen = false;
            MainScreenEnable(true);
        }

        /// <summary>
        /// Trims the input, so an entry of only spaces becomes an empty display name, like
        /// ClearTag.
        /// </summary>
        private void buttonOkTagName_Click(object sender, RoutedEventArgs e)
        {
            SetTagNameContextViewItem.DisplayName = textTagNameInput.Text.Trim();
            CloseTagNamePrompt();
        
        }

        private void buttonCancelTagName_Click(object sender, RoutedEventArgs e)
        {
            CloseTagNamePrompt();
        }

        /// <summary>
        /// After confirmation, stops playback only when the deleted file is the one playing;
        /// otherwise the playing file is selected again. Outside playback the selection is cleared
        /// and play is disabled.
        /// </summary>
        private void DeleteAudioFile(AudioFileViewModel selectedFileView)
        {

            MessageBoxResult delResult = MessageBox.Show("Confirm Delete?", "Delete Recording", MessageBoxButton.OKCancel);
            if (delResult == MessageBoxResult.Cancel)
                return;

            string deleteFileName = selectedFileView.AudioFileInstance.MetaData.FileName;

            //if delete file is not current file itself..

            if (m_currentStatus == MEDIA_STATUS.PLAYING || m_currentStatus == MEDIA_STATUS.PLAYING_PAUSED)
            {

                if (_currentAudioFile.MetaData.FileName.CompareTo(deleteFileName) == 0)
                {
                    StopMedia(false);
                    SetButtonStatus(APP_BUTTON_ID.APP_PLAY_BUTTON, false);

                    CategoryManager.Instance().SelectItem(null);
                }
                else
                {
                    CategoryManager.Instance().SelectItem(_currentAudioFile.ViewItem);
                }
            }
            else
            {
                SetButtonStatus(APP_BUTTON_ID.APP_PLAY_BUTTON, false);
                CategoryManager.Instance().SelectItem(null);
            }

            // The file is removed only after selection and playback are settled; then the name
            // sequence resets if no files remain.
            AudioFileFactory.Instance().RemoveAudioFile(selectedFileView.AudioFileInstance);

            ResetSequence();

            textAction.Text = "Deleted " + selectedFileView.DisplayName + "...";
        }




        /// <summary>
        /// Counts 100 ms ticks since the last step; after five, at 500 ms, it stops itself and
        /// restarts playback at m_lMediaTick, unless playback was paused meanwhile, in which case
        /// the media is stopped.
        /// </summary>
        private void PlayStepMonitor_Tick(object sender, EventArgs e)
        {
            m_playStepCounter += MEDIA_TICK_INTERVAL;

            if (m_playStepCounter >= 500)
            {

                m_playStepActive = false;

                m_playStepMonitor.Stop();

                //If user has paused the playback, dont resume it...
                if (m_currentStatus != MEDIA_STATUS.PLAYING)
                {
                    StopMedia(false);
                    return;
                }

                //calculate sample to skip...
                long lSampleSkip = Recorder.Instance().SampleSize * m_lMediaTick / (100 * BYTES_PER_SAMPLE);
                // The skip is SampleSize * ms / 200 bytes; for a SampleSize of 3200 at 5000 ms
                // that is 3200 * 5000 / 200 = 80000. A negative result is raised to 0.
                if (lSampleSkip < 0)
                    lSampleSkip = 0;

                PlaySelectedAudio(lSampleSkip);
                m_currentStatus = MEDIA_STATUS.PLAYING;
                m_mediaClock.Start();
                m_playMonitor.Start();       //DUR

            }
             

        }

        private void buttonPlayRewind_Click(object sender, RoutedEventArgs e)
        {
            StepPlayBack(false);
        }

        private void buttonPlayFwd_Click(object sender, RoutedEventArgs e)
        {
             StepPlayBack(true);
        }

        /// <summary>
        /// Moves m_lMediaTick by the step setting in seconds: with a step of 1 at 4200 ms, forward
        /// gives 5200 and rewind 3200. Each call restarts the step monitor and its counter, so
        /// rapid taps add up and playback resumes 500 ms after the last one.
        /// </summary>
        private void StepPlayBack(bool bFwd)
        {
          
            m_playStepActive = false;

            m_playStepMonitor.Stop();

            // Only playback can be stepped; any pending step is cancelled above even when this
            // returns.
            if (!(m_currentStatus == MEDIA_STATUS.PLAYING 
                || m_currentStatus == MEDIA_STATUS.PLAYING_PAUSED))
            {
                return;
            }

            m_playStepActive = true;

            

            long lDuration = _currentAudioFile.MetaData.Duration;


            if (bFwd)
            {
                m_lMediaTick += (int)App._appSettings[MainPage.SETTING_STEP_INTERVAL] * 1000;
            }
            else 
            {
                m_lMediaTick -= (int)App._appSettings[MainPage.SETTING_STEP_INTERVAL] * 1000;
            }


            // Stepping to or past the end sets the position to Duration and pauses a playing file
            // instead of restarting it.
            if (m_lMediaTick >= lDuration)
            {
                //Do NOT want to proceed, we are at the end of the file.
                m_lMediaTick = lDuration;
                mediaProgressBar.Value = m_lMediaTick;

                //if we were playing, it is as if playback completed...
                if (m_currentStatus == MEDIA_STATUS.PLAYING )
                    PausePlayBack();

                return;
            }
            else 
            {
                // The clock and the end monitor are stopped before the sound, so PlayBack_Tick
                // does not read the stopped sound as completion.
                m_mediaClock.Stop();
                m_playMonitor.Stop();


                if (m_soundInstance != null)
                {
                    m_soundInstance.Stop();
                }
                

                // Rewinding below the start lands on 0.
                if (m_lMediaTick <= 0)
                {
                    m_lMediaTick = 0;
                }

                mediaProgressBar.Value = m_lMediaTick;

                UpdateMediaTime(m_lMediaTick);

                m_playStepCounter = 0;

                //If user has paused the playback, dont procees aheadwith playback...
                if (m_currentStatus != MEDIA_STATUS.PLAYING)
                {
                    return;
                }

                // Reached only while playing; a step made while paused returns above with
                // m_playStepActive still set, so the next play press goes through the step path.
                m_playStepMonitor.Start();

                


            }
        }

        /// <summary>
        /// Selects the item so the player targets it, then opens its details pane.
        /// </summary>
        private void fileDetailsShowButton_Click(object sender, RoutedEventArgs e)
        {
            Button button = sender as Button;
            AudioFileViewModel audioFileItem = button.DataContext as AudioFileViewModel;

            //to make sure main player UI also selects this item ....

            CategoryManager.Instance().SelectItem(audioFileItem);

            audioFileItem.ShowDetails = true;
        }

        private void fileDetailsHideButton_Click(object sender, RoutedEventArgs e)
        {
            Button button = sender as Button;
            AudioFileViewModel audioFileItem = button.DataContext as AudioFileViewModel;
            
            //to make sure main player UI also selects this item ....

            CategoryManager.Instance().SelectItem(audioFileItem);

            audioFileItem.ShowDetails = false;
        }

        /// <summary>
        /// Any pivot change leaves multi-select mode and makes the new pivot current; outside
        /// playback, that pivot's selected item becomes the file to play, or no file if none is
        /// selected.
        /// </summary>
        private void pivotView_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SwitchToRecordAppBar();
            CategoryPivotViewModel currentPivot = CategoryManager.Instance().UpdateCurrentCategory((pivotView.SelectedItem as CategoryPivotViewModel).Name);
            AudioFileViewModel selectedFileView = currentPivot.SelectedItem;

            if (m_currentStatus == MEDIA_STATUS.PLAYING || m_currentStatus == MEDIA_STATUS.PLAYING_PAUSED)
                return;

            if (selectedFileView == null)
            {
                _currentAudioFile = null;
                return;
            }

            _currentAudioFile = selectedFileView.AudioFileInstance;
        }

        /// <summary>
        /// Targets only the item whose details button was pressed.
        /// </summary>
        private void btSetCategory_Click(object sender, RoutedEventArgs e)
        {
            this._setCategoryItems.Clear();

            _setCategoryItems.Add((sender as Button).DataContext as AudioFileViewModel);

            OpenSetCategoryDialog();
            
        }

        private void btEditTagName_Click(object sender, RoutedEventArgs e)
        {
            PopupTagNamePrompt((sender as Button).DataContext as AudioFileViewModel);
        }

        private void btDeleteFile_Click(object sender, RoutedEventArgs e)
        {
            DeleteAudioFile((sender as Button).DataContext as AudioFileViewModel);
        }

        /// <summary>
        /// Moves each collected item whose category differs into the chosen one by removing it from
        /// CategoryManager, changing its Category and adding it back; items already in that
        /// category are skipped. With nothing selected in the list, the dialog just closes.
        /// </summary>
        private void buttonOkCategory_Click(object sender, RoutedEventArgs e)
        {
            if (categoryListBox.SelectedItem != null)
            {
                string selectedCategory = (categoryListBox.SelectedItem as CategoryEditViewModel).Name;

                foreach (AudioFileViewModel entity in _setCategoryItems)
                {
                    if (selectedCategory.CompareTo(entity.Category) != 0)
                    {
                        CategoryManager.Instance().RemoveAudioFile(entity.AudioFileInstance);
                        entity.Category = selectedCategory;

                        if (CategoryManager.Instance().GetCurrentCategory().CompareTo("Show All") != 0)
                        {
                            //probably ensures that this wont show in the current list...
                            entity.ShowCheckBox(false);
                        }
                        CategoryManager.Instance().AddAudioFile(entity.AudioFileInstance, true);


                    }
                }
            }

            CloseSetCategoryDialog();
        }

        private void buttonCancelCategory_Click(object sender, RoutedEventArgs e)
        {
            CloseSetCategoryDialog();
        }

        /// <summary>
        /// Does nothing for an empty item list or a dialog that is already visible; otherwise it
        /// preselects the first item's current category.
        /// </summary>
        private void OpenSetCategoryDialog()
        {
            if (_setCategoryItems.Count == 0) return;
            
            if (SetCategoryDialog.Visibility == Visibility.Collapsed)
            {
                //select the first item - the one we right clicked on
                categoryListBox.SelectedItem = CategoryManager.Instance().GetEditViewModel(_setCategoryItems[0].Category);
                MainScreenEnable(false);
                SetCategoryDialog.Visibility = Visibility.Visible;
            }
        }

        private void CloseSetCategoryDialog()
        {
            SetCategoryDialog.Visibility = Visibility.Collapsed;
            MainScreenEnable(true);
        }

        /// <summary>
        /// Blocks input to the content and hides the application bar while a prompt or dialog is
        /// up.
        /// </summary>
        private void MainScreenEnable(bool bEnable)
        {
            ContentPanel.IsHitTestVisible = bEnable;
            ApplicationBar.IsVisible = bEnable;
        }


        /// <summary>
        /// True in each active or paused state; the menu navigation handlers then return without
        /// navigating.
        /// </summary>
        private bool CanNotNavigateAway()
        {
            return (m_currentStatus == MEDIA_STATUS.RECORDING
                || m_currentStatus == MEDIA_STATUS.RECORDING_PAUSED
                || m_currentStatus == MEDIA_STATUS.PLAYING
                || m_currentStatus == MEDIA_STATUS.PLAYING_PAUSED);
        }

        private void appBarSettingsMenuItem_Click(object sender, EventArgs e)
        {
            if (CanNotNavigateAway()) return;
            this.NavigationService.Navigate(new System.Uri(string.Format(@"/AudioRecorder;component/Pages/SettingsPage.xaml?{0}={1}",
                NAVIGATION_MAIN_PAGE_KEY,
                NAVIGATION_MAIN_PAGE_VALUE),UriKind.Relative));
        }

        /// <summary>
        /// Also blocked in trial mode, with a purchase prompt.
        /// </summary>
        private void appBarCopyToPCMenuItem_Click(object sender, EventArgs e)
        {
            if (CanNotNavigateAway()) return;

            if (CommonUI.Instance().IsTrialMode())
            {
                CommonUI.Instance().ShowTrialWarning("This feature is supported only in full version. Please Buy this app?");
                return;
            }

            this.NavigationService.Navigate(new System.Uri(string.Format(@"/AudioRecorder;component/Pages/CopyToPCPage.xaml?{0}={1}", 
                NAVIGATION_MAIN_PAGE_KEY, 
                NAVIGATION_MAIN_PAGE_VALUE), UriKind.Relative));
        }

        private void appBarEditCategotyMenuItem_Click(object sender, EventArgs e)
        {
            if (CanNotNavigateAway()) return;

            this.NavigationService.Navigate(new System.Uri(string.Format(@"/AudioRecorder;component/Pages/EditCategoryPage.xaml?{0}={1}",
                NAVIGATION_MAIN_PAGE_KEY,
                NAVIGATION_MAIN_PAGE_VALUE), UriKind.Relative));
            

        }

        private void appBarMultiEditMenuItem_Click(object sender, EventArgs e)
        {
            if (CanNotNavigateAway()) return;

            SwitchToManageAppBar();
        }

        //If no files present, reset sequence to 1.
        private void ResetSequence()
        {
            if (AudioFileFactory.Instance().AudioFileList.Count == 0)
            {
                Recorder.Instance().ResetFileSequence();
            }
        }


        /// <summary>
        /// Collects marked files from the current pivot only, asks once for all of them, clears the
        /// selection, removes each, then resets the sequence if the store is empty.
        /// </summary>
        private void DeleteMarked_Click(object sender, EventArgs eventargs)
        {
            CategoryPivotViewModel currentPivot = CategoryManager.Instance().GetCurrentPivotViewModel();
            List<AudioFile> deleteList = new List<AudioFile>();
            string lastname = "";
            foreach (AudioFileViewModel aFile in currentPivot.AudioFileViewList)
            {
                if (aFile.SelectedInMultiMode)
                {
                    deleteList.Add(aFile.AudioFileInstance);
                    lastname = aFile.DisplayName;
                }
            }
            if (deleteList.Count == 0)
                return;

            {
                MessageBoxResult delResult = MessageBox.Show("Confirm Delete?", "Delete marked files", MessageBoxButton.OKCancel);
                if (delResult == MessageBoxResult.Cancel)
                    return;



                SetButtonStatus(APP_BUTTON_ID.APP_PLAY_BUTTON, false);
                CategoryManager.Instance().SelectItem(null);
                foreach (AudioFile aFile in deleteList)
                {
                    AudioFileFactory.Instance().RemoveAudioFile(aFile);
                }
 

                ResetSequence();

                // With one file the status shows its display name; with more it shows the count,
                // such as "3 files deleted...".
                if (deleteList.Count > 1)
                {
                    textAction.Text = deleteList.Count.ToString() + " files deleted...";
                }
                else
                {
                    textAction.Text = "Deleted: " + lastname + "...";
                }



            }
        }

        /// <summary>
        /// Gathers the current pivot's marked items as targets for the category dialog; if none are
        /// marked, no dialog opens.
        /// </summary>
        private void CategoryMarked_Click(object sender, EventArgs eventargs)
        {
            CategoryPivotViewModel currentPivot = CategoryManager.Instance().GetCurrentPivotViewModel();
            this._setCategoryItems.Clear();

            foreach (AudioFileViewModel aFile in currentPivot.AudioFileViewList)
            {
                if (aFile.SelectedInMultiMode)
                {
                    _setCategoryItems.Add(aFile);
                }
            }
            if (_setCategoryItems.Count == 0)
                return;

            SetButtonStatus(APP_BUTTON_ID.APP_PLAY_BUTTON, false);
            CategoryManager.Instance().SelectItem(null);

            this.OpenSetCategoryDialog();
        }

        /// <summary>
        /// Marks every item in the current pivot only.
        /// </summary>
        private void MarkAll_Click(object sender, EventArgs e)
        {
            CategoryManager.Instance().GetCurrentPivotViewModel().SetAllMarks(true);
        }

        private void DoneEditingMarked_Click(object sender, EventArgs e)
        {
            SwitchToRecordAppBar();
        }


        /// <summary>
        /// The first button's text shows which set is up, so this does nothing while the recorder
        /// set is showing. Leaving manage mode hides the check boxes; the bar is hidden while its
        /// buttons are swapped, and the menu is enabled again.
        /// </summary>
        private void SwitchToRecordAppBar()
        {
            if (ApplicationBar.Buttons.Count > 0 
                && (ApplicationBar.Buttons[0] as ApplicationBarIconButton).Text.CompareTo("record") == 0)
            {
                return;
            }



            CategoryManager.Instance().GetCurrentPivotViewModel().ShowCheckBoxForMultiSelect(false);

            ApplicationBar.IsVisible = false;

            ApplicationBar.Buttons.Clear();

            for (int i = 0; i < 4; i++)
            {
                ApplicationBar.Buttons.Add(_appBarRecorderButtons[i]);
            }

            this.ApplicationBar.IsMenuEnabled = true;
            ApplicationBar.IsVisible = true;
        }

        /// <summary>
        /// Entering manage mode clears old marks before showing the check boxes, so each
        /// multi-select starts empty; the menu is disabled while the manage set is showing.
        /// </summary>
        private void SwitchToManageAppBar()
        {
            if (ApplicationBar.Buttons.Count > 0
                && (ApplicationBar.Buttons[0] as ApplicationBarIconButton).Text.CompareTo("delete") == 0)
            {
                return;
            }



            CategoryPivotViewModel currentPivot = CategoryManager.Instance().GetCurrentPivotViewModel();
            currentPivot.SetAllMarks(false);
            currentPivot.ShowCheckBoxForMultiSelect(true);

            ApplicationBar.IsVisible = false;

            ApplicationBar.Buttons.Clear();

            for (int i = 0; i < 4; i++)
            {
                ApplicationBar.Buttons.Add(_appBarManageButtons[i]);
            }

            this.ApplicationBar.IsMenuEnabled = false;
            ApplicationBar.IsVisible = true;
        }

    }
}
