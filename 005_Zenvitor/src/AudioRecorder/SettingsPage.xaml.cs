/*
 * A settings page that copies values from App._appSettings into sliders and check boxes and writes
 * them back on save. The maximum recording length is stored in seconds but shown in minutes, and
 * RecordLenInMin and RecordLenInSec convert between the two. Loaded sets the slider ranges and
 * check boxes, while OnNavigatedTo reads the source page id and the stored slider values. In trial
 * mode the length slider is capped at 3 minutes with a one-time purchase prompt. Save or cancel
 * then goes back or opens MainPage by the same rule as the copy page.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;
using Microsoft.Phone.Controls;

namespace AudioRecorder
{
    public partial class SettingsPage : PhoneApplicationPage
    {
        /// <summary>
        /// The trial warning appears once per page instance, even though ValueChanged fires many
        /// times while the slider is dragged.
        /// </summary>
        private bool m_trialWarningShown = false;

        private string m_sourcePageId = "";

        public SettingsPage()
        {
            InitializeComponent();
        }

        private void PhoneApplicationPage_Loaded(object sender, RoutedEventArgs e)
        {
            // grab informaiton from app settings and update the UI accordingly
            this.sliderMaxRecordLen.Maximum = RecordLenInMin(MainPage.MAX_RECORD_LEN_ALLOWED);
            // Range in minutes: the minimum of 60 seconds is 1 minute, and the maximum is
            // MainPage.MAX_RECORD_LEN_ALLOWED seconds divided by 60.
            this.sliderMaxRecordLen.Minimum = RecordLenInMin(60);

            this.sliderStepInterval.Maximum = 60;
            this.sliderStepInterval.Minimum = 1;

            // The casts expect each key to hold a bool already; the indexer throws if a key is
            // missing.
            this.checkBoxMusicHubIntNow.IsChecked = (bool)App._appSettings["MUSIC_HUB_INT_NOW"];
            this.checkBoxMusicHubIntNew.IsChecked = (bool)App._appSettings["MUSIC_HUB_INT_NEW"];
            this.checkBoxMusicHubIntRecent.IsChecked = (bool)App._appSettings["MUSIC_HUB_INT_RECENT"];
            this.checkBoxScreenLockRun.IsChecked = (bool)App._appSettings["RUN_UNDER_SCREENLOCK"];
        }

        protected override void OnNavigatedTo(System.Windows.Navigation.NavigationEventArgs e)
        {
            if (NavigationContext.QueryString.ContainsKey("SOURCE_PAGE_ID"))
            {
                m_sourcePageId = NavigationContext.QueryString["SOURCE_PAGE_ID"];
            }
            else
            {
                m_sourcePageId = "";
            }

            if (App._appSettings.Contains("MAX_RECORD_LEN"))
            {
                // Stored in seconds as a double, so a stored 1800 puts the slider at 30.
                sliderMaxRecordLen.Value = RecordLenInMin((double)App._appSettings["MAX_RECORD_LEN"]);
            }

            if (App._appSettings.Contains("STEP_INTERVAL"))
            {
                sliderStepInterval.Value = (int)App._appSettings["STEP_INTERVAL"];
            }
        }

        private void saveSettingsButton_Click(object sender, EventArgs e)
        {
            // handle the save action.  grab the values from the UI and put them in 
            // the application settings dictionary, then go back to the main page
            App._appSettings["MAX_RECORD_LEN"] = RecordLenInSec(sliderMaxRecordLen.Value);
            // The step interval is stored as an int, so any fraction on the slider is truncated.
            App._appSettings["STEP_INTERVAL"] = (int)sliderStepInterval.Value;

            // IsChecked is a nullable bool; a two-state box gives true or false, which the casts
            // in the Loaded handler read back.
            App._appSettings["MUSIC_HUB_INT_NOW"] = this.checkBoxMusicHubIntNow.IsChecked;
            App._appSettings["MUSIC_HUB_INT_NEW"] = this.checkBoxMusicHubIntNew.IsChecked;
            App._appSettings["MUSIC_HUB_INT_RECENT"] = this.checkBoxMusicHubIntRecent.IsChecked;

            // Idle detection is only ever switched off here; unchecking never turns it back on,
            // and the unchecked handler tells the user the change waits for a restart.
            if (this.checkBoxScreenLockRun.IsChecked == true &&
                Microsoft.Phone.Shell.PhoneApplicationService.Current.ApplicationIdleDetectionMode ==
                Microsoft.Phone.Shell.IdleDetectionMode.Enabled)
            {
                Microsoft.Phone.Shell.PhoneApplicationService.Current.ApplicationIdleDetectionMode =
                    Microsoft.Phone.Shell.IdleDetectionMode.Disabled;
            }

            App._appSettings["RUN_UNDER_SCREENLOCK"] = this.checkBoxScreenLockRun.IsChecked;

            // Every change is written to storage at once; cancel skips this and leaves the stored
            // values as they were.
            App._appSettings.Save();

            NavigateToMainPage();
        }

        private void cancelSettingsButton_Click(object sender, EventArgs e)
        {
            // handle the cancel action.  leave the settings untouched and go back to the main page.
            NavigateToMainPage();
        }

        private void NavigateToMainPage()
        {
            // Goes back only when the id is exactly "1247" and a back entry exists; otherwise
            // opens MainPage.
            if (m_sourcePageId.CompareTo("1247") == 0 &&
                NavigationService.CanGoBack)
            {
                NavigationService.GoBack();
            }
            else
            {
                NavigationService.Navigate(new Uri("/AudioRecorder;component/MainPage.xaml", UriKind.Relative));
            }
        }

        /// <summary>
        /// 180 seconds gives 3 minutes; the result is fractional, not rounded.
        /// </summary>
        private double RecordLenInMin(double recordLenInSec)
        {
            return recordLenInSec / 60;
        }

        private double RecordLenInSec(double recordLenInMin)
        {
            return recordLenInMin * 60;
        }

        private void sliderMaxRecordLen_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            double value = sliderMaxRecordLen.Value;

            // In trial mode a value above 180 seconds (3 minutes) is clamped. Setting the slider
            // raises ValueChanged again with the clamped value, which passes the check and updates
            // the label.
            if (CommonUI.Instance().IsTrialMode())
            {
                double maxAllowedRecordLength = RecordLenInMin(180);
                if (value > maxAllowedRecordLength)
                {
                    value = maxAllowedRecordLength;
                    if (!m_trialWarningShown)
                    {
                        m_trialWarningShown = true;
                        string msg = String.Format("Only {0} mins recording allowed in trial version. " +
                            "please buy the app to record upto {1} mins. Buy?",
                             maxAllowedRecordLength,
                             RecordLenInMin(MainPage.MAX_RECORD_LEN_ALLOWED));

                        CommonUI.Instance().ShowTrialWarning(msg);
                    }
                    sliderMaxRecordLen.Value = value;
                }
            }
            // The label shows whole minutes, truncated: 2.7 shows as 2.
            textMaxRecordLenValue.Text = ((long)value).ToString();
        }

        private void sliderStepInterval_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            // Truncated the same way, so the label always shows a whole number.
            textStepIntevalValue.Text = ((long)sliderStepInterval.Value).ToString();
        }

        private void checkBoxScreenLockRun_Unchecked(object sender, RoutedEventArgs e)
        {
            // The message appears only when idle detection is already off, meaning the setting
            // took effect in this run.
            if (Microsoft.Phone.Shell.PhoneApplicationService.Current.ApplicationIdleDetectionMode == 
                Microsoft.Phone.Shell.IdleDetectionMode.Disabled)
            {
                MessageBox.Show("'Recording under ScreenLock' setting will be disabled next time" +
                " when you restart application!", "Recorder Setting", MessageBoxButton.OK);
            }
        }
    }
}
