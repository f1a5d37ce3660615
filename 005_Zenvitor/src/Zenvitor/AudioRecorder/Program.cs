/*
 * The program's start. Main reads the switches (/autoStart: started with Windows, the window stays
 * hidden in the tray; /unlimited: started by the vendor's bundle, which handles registration and
 * language), leaves at once when a copy is already running, then sets up the log, the settings and
 * the licence before anything reads them, DPI awareness before the first window, the language and
 * the processors, and runs the main window. After the window closes it releases what the
 * processors hold, saves the settings and ends the process, which also ends the download manager's
 * foreground thread.
 */
using System;
using System.IO;
using System.Windows.Forms;
using log4net.Appender;
using log4net.Config;
using log4net.Layout;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Recording;
using Zenvitor.AudioRecorder.Utilities;

namespace Zenvitor.AudioRecorder
{
    public static class Program
    {
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(Program));

        /// <summary>
        /// Started by the vendor's bundle (/unlimited): the Register and Language items are hidden.
        /// </summary>
        public static bool StartedByUnlimited { get; private set; }

        /// <summary>
        /// The log of the program, which the Tools menu opens and attaches to feedback.
        /// </summary>
        public static string LogFile
        {
            get { return Path.Combine(AppConfig.UserAppDataPath, @"log\AudioRecorder.log"); }
        }

        [STAThread]
        private static void Main(string[] args)
        {
            foreach (string arg in args)
            {
                if (string.Equals(arg, "/autoStart", StringComparison.OrdinalIgnoreCase))
                {
                    App.StartedWithWindows = true;
                }
                else if (string.Equals(arg, "/unlimited", StringComparison.OrdinalIgnoreCase))
                {
                    StartedByUnlimited = true;
                }
            }

            // A second copy leaves without a window; the running one stays as it is.
            if (!SingleInstance.CreateMutex())
            {
                return;
            }

            ConfigureLog();
            AppDomain.CurrentDomain.UnhandledException += (s, e) => log.Fatal("Unhandled exception.", e.ExceptionObject as Exception);
            log.InfoFormat("{0} {1} starting, settings {2}, registered {3}.", App.Name, App.Version, AppConfig.ConfigFile, RegisterMgr.IsRegistered);

            DpiProcessor.SetDpiAware();
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            LanguageProcessor.Initilize();
            RecordEnv.InitRecorder();
            PlayerProcessor.Initialize();
            PlayerProcessor.UIPlayExecuter = AudioRecorderForm.Instance;
            DownloadProcessor.Initialize();
            // The schedule's timer runs on this thread's message loop, so it starts here.
            ScheduleTaskProcessor.Initialize();

            Application.Run(AudioRecorderForm.Instance);

            DownloadProcessor.StopAllDownloading();
            RecordEnv.Uninitialize();
            AppConfig.SaveConfigs();
            log.Info("Exit.");
            log4net.LogManager.Shutdown();
            SingleInstance.ReleaseMutex();
            Environment.Exit(0);
        }

        /// <summary>
        /// One log file, rolled over at 2 MB with three old files kept.
        /// </summary>
        private static void ConfigureLog()
        {
            var layout = new PatternLayout("%date [%thread] %-5level %logger - %message%newline");
            layout.ActivateOptions();
            var appender = new RollingFileAppender
            {
                File = LogFile,
                AppendToFile = true,
                RollingStyle = RollingFileAppender.RollingMode.Size,
                MaximumFileSize = "2MB",
                MaxSizeRollBackups = 3,
                StaticLogFileName = true,
                LockingModel = new FileAppender.MinimalLock(),
                Layout = layout,
            };
            appender.ActivateOptions();
            BasicConfigurator.Configure(appender);
        }
    }
}
