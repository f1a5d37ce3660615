/*
 * A Windows Phone page where the user enters a PC host name and starts or stops a FileCopyManager,
 * which is handed this page when it is created. The host name is restored from isolated storage
 * settings under PC_HOSTNAME when the page is built, and saved again just before each Start. The
 * connect button's caption is the only connection state: Connected and DisConnected switch it, and
 * btnConnect_Click and EndCopyToPC compare it with the two caption strings to choose Start or
 * Stop. Closing the page or pressing back stops an active session, and log lines are added newest
 * first.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Media;
using System.Windows.Media.Animation;
using Microsoft.Phone.Controls;
using System.IO.IsolatedStorage;

namespace AudioRecorder
{
    public partial class CopyToPCPage: PhoneApplicationPage
    {
        /// <summary>
        /// While the button shows this caption the page treats itself as disconnected; the help
        /// text also quotes it, so the steps name the button as it is labelled.
        /// </summary>
        private static string CONNECT_TO_PC_STR = "Connect To PC";
        private static string DISCONNECT_STR = "Disconnect...";

        /// <summary>
        /// Built once per page instance; started only by the connect button and stopped by the
        /// button, the close action or the back key.
        /// </summary>
        private FileCopyManager _fileCopyManager;

        IsolatedStorageSettings m_appSettings = IsolatedStorageSettings.ApplicationSettings;

        /// <summary>
        /// Taken from the SOURCE_PAGE_ID query parameter on each navigation and left empty when
        /// that is absent, which makes NavigateToMainPage open MainPage instead of going back.
        /// </summary>
        private string m_sourcePageId = "";

        private Brush redBrush = new SolidColorBrush(Colors.Red);


        public CopyToPCPage()
        {
            InitializeComponent();

            if (m_appSettings.Contains("PC_HOSTNAME"))
            {
                textHostName.Text = (string)m_appSettings["PC_HOSTNAME"];
            }

            _fileCopyManager = new FileCopyManager(this);
        }


        /// <summary>
        /// Once the caption reads DISCONNECT_STR, the next click and EndCopyToPC call Stop instead
        /// of Start.
        /// </summary>
        public void Connected()
        {
            btnConnect.Content = DISCONNECT_STR;
        }

        public void DisConnected()
        {
            btnConnect.Content = CONNECT_TO_PC_STR;
        }

        public void ErrorLog(string msg)
        {
            msg = "Err: " + msg + "!";
            Log(msg, true);
        }

        public void InfoLog(string msg)
        {
            Log(msg, false);
        }

        /// <summary>
        /// Prefixes the current time and inserts at index 0, so the newest entry sits at the top;
        /// for example ErrorLog("timeout") shows "&lt;time&gt;: Err: timeout!" in red.
        /// </summary>
        private void Log(string msg, bool bErr)
        {
            msg = DateTime.Now.ToLongTimeString() + ": " + msg;
            TextBlock t = new TextBlock();
            t.TextWrapping = System.Windows.TextWrapping.Wrap;
            t.Text = msg;
            t.Margin = new Thickness(5, 1, 5, 1);
            if (bErr)
                t.Foreground = redBrush;
            logList.Items.Insert(0, t);
        }

        private void PhoneApplicationPage_Loaded(object sender, RoutedEventArgs e)
        {
            // The page always opens showing the connect caption, whatever the manager was doing.
            btnConnect.Content = CONNECT_TO_PC_STR;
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
        }

        private void closeButton_Click(object sender, EventArgs e)
        {
            EndCopyToPC();
            NavigateToMainPage();
        }

        private void NavigateToMainPage()
        {
            // CompareTo returns 0 only on an exact match, so the page goes back only when the id
            // is "1247" and the back stack has an entry; in every other case it opens MainPage
            // again.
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

        private void EndCopyToPC()
        {
            // Stop is called only while the caption shows a live session, so closing an idle page
            // does nothing here.
            if (btnConnect.Content.ToString().CompareTo(DISCONNECT_STR) == 0)
            {
                _fileCopyManager.Stop();
            }
        }

        protected override void OnBackKeyPress(System.ComponentModel.CancelEventArgs e)
        {
            // The back navigation is not cancelled, so any active session is stopped as the page
            // leaves.
            base.OnBackKeyPress(e);
            EndCopyToPC();
        }

        private void btnConnect_Click(object sender, RoutedEventArgs e)
        {
            if (btnConnect.Content.ToString().CompareTo(CONNECT_TO_PC_STR) == 0)
            {
                // Saved before Start so the constructor can restore the name next time, even if
                // the connection fails.
                m_appSettings["PC_HOSTNAME"] = textHostName.Text;
                m_appSettings.Save();

                _fileCopyManager.Start();
            }
            else if (btnConnect.Content.ToString().CompareTo(DISCONNECT_STR) == 0)
            {
                // A caption matching neither string leaves the click with no effect.
                _fileCopyManager.Stop();
            }
        }

        private void textHostName_LostFocus(object sender, RoutedEventArgs e)
        {
            // Trimmed on focus loss so that spaces typed around the name are not saved with it.
            textHostName.Text = textHostName.Text.Trim();
        }

        private void btnHelp_Click(object sender, RoutedEventArgs e)
        {
            string helpTxt = ""+
"1. Download AudioRecorderCopier.exe to your PC from 'http://downloads.example/ARC.zip'" + "\n" +
"2. Run AudioRecoderCopier.exe as administrator" + "\n" +
"3. Connect Phone to PC via USB cable" + "\n" +
"4. Start AudioRecorder App on your Phone" + "\n" +
"5. Goto \"Copy to PC\" page" + "\n" +
"6. Enter your PC's hostname or IP" + "\n" +
"7. Click \"" + CONNECT_TO_PC_STR + "\"" + "\n" +
"8. Now you should be able to see recorded file list in AudiotRecorderCopier running on your PC" + "\n" +
"9. Select the file you want to download and click on download button" + "\n";

            MessageBox.Show(helpTxt, "How To Copy?", MessageBoxButton.OK);

        }

    }

}
