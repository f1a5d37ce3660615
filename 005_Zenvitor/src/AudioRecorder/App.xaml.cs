using System;
using System.Diagnostics;
using System.Resources;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;
using Microsoft.Phone.Controls;
using Microsoft.Phone.Shell;
using System.IO.IsolatedStorage;

namespace AudioRecorder
{
    public partial class App : Application
    {
        /// <summary>
        /// Shared storage and settings that AudioFile and others read through App.
        /// </summary>
        public static IsolatedStorageFile _storage = IsolatedStorageFile.GetUserStoreForApplication();
        public static IsolatedStorageSettings _appSettings = IsolatedStorageSettings.ApplicationSettings;
        public static bool IS_TRIAL_MODE = false;

        public PhoneApplicationFrame RootFrame { get; private set; }

        public App()
        {
            // Global handler for uncaught exceptions. 
            UnhandledException += Application_UnhandledException;

            // Show graphics profiling information while debugging.
            if (Debugger.IsAttached)
            {
                // Display the current frame rate counters.
                Application.Current.Host.Settings.EnableFrameRateCounter = true;
            }

            InitializeComponent();

            // Phone-specific initialization
            InitializePhoneApplication();

            // Creates both singletons at startup so pages can use them without building them
            // first.
            AudioFileFactory.Instance();
            CategoryManager.Instance();

            // Unobscured has nothing to undo.
            RootFrame.Obscured += new EventHandler<ObscuredEventArgs>(Obscured);
            RootFrame.Unobscured += new EventHandler(Unobscured);
        }
        private void Unobscured(object sender, EventArgs e)
        {
        }
        /// <summary>
        /// Pauses playback when the screen is covered or locked, except when the lock happens
        /// during a recording with idle detection disabled, so recording under lock continues.
        /// </summary>
        private void Obscured(object sender, ObscuredEventArgs e)
        {
            try
            {
                // The cast throws when another page is showing; the empty catch makes that a
                // silent no-op.
                MainPage main = (MainPage)((PhoneApplicationFrame)Application.Current.RootVisual).Content;
                if (null != main)
                {
                    if (!e.IsLocked
                        || PhoneApplicationService.Current.ApplicationIdleDetectionMode != IdleDetectionMode.Disabled
                        || !main.IsRecording())
                    {
                        main.PausePlayBack();
                    }
                }
            }
            catch
            {
                
            }
        }
        // Code to execute when the application is launching (eg, from Start)
        // This code will not execute when the application is reactivated
        private void Application_Launching(object sender, LaunchingEventArgs e)
        {
        }

        // Code to execute when the application is activated (brought to foreground)
        // This code will not execute when the application is first launched
        private void Application_Activated(object sender, ActivatedEventArgs e)
        {
        }

        // Code to execute when the application is deactivated (sent to background)
        // This code will not execute when the application is closing
        private void Application_Deactivated(object sender, DeactivatedEventArgs e)
        {
        }

        // Code to execute when the application is closing (eg, user hit Back)
        // This code will not execute when the application is deactivated
        private void Application_Closing(object sender, ClosingEventArgs e)
        {
        }

        // Code to execute if a navigation fails
        private void RootFrame_NavigationFailed(object sender, NavigationFailedEventArgs e)
        {
            if (Debugger.IsAttached)
            {
                // A navigation has failed; break into the debugger
                Debugger.Break();
            }
        }

        // Code to execute on Unhandled Exceptions
        private void Application_UnhandledException(object sender, ApplicationUnhandledExceptionEventArgs e)
        {
            if (Debugger.IsAttached)
            {
                // An unhandled exception has occurred; break into the debugger
                Debugger.Break();
            }
        }

        #region Phone application initialization

        // Avoid double-initialization
        private bool phoneApplicationInitialized = false;

        // Do not add any additional code to this method
        private void InitializePhoneApplication()
        {
            // InitializePhoneApplication must run only once even if called again.
            if (phoneApplicationInitialized)
                return;

            // Create the frame but don't set it as RootVisual yet; this allows the splash
            // screen to remain active until the application is ready to render.
            RootFrame = new PhoneApplicationFrame();
            // RootVisual is set on the first completed navigation, keeping the splash screen until
            // then.
            RootFrame.Navigated += CompleteInitializePhoneApplication;

            // Handle navigation failures
            RootFrame.NavigationFailed += RootFrame_NavigationFailed;

            // Ensure we don't initialize again
            phoneApplicationInitialized = true;
        }

        // Do not add any additional code to this method
        private void CompleteInitializePhoneApplication(object sender, NavigationEventArgs e)
        {
            // Set the root visual to allow the application to render
            if (RootVisual != RootFrame)
                RootVisual = RootFrame;

            // Remove this handler since it is no longer needed
            RootFrame.Navigated -= CompleteInitializePhoneApplication;
        }

        #endregion
    }
}
