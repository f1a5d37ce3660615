/*
 * The program's start. Main reads the switches (/autoStart: started with Windows, the window stays
 * hidden in the tray; /unlimited: started by the vendor's bundle, which handles registration and
 * language), leaves at once when a copy is already running, then sets up the log, the settings and
 * the licence before anything reads them, DPI awareness before the first window, the language and
 * the processors (the download queue of the last session comes back paused), and runs the main
 * window. After the window closes it releases what the processors hold, saves the download queue
 * and the settings and ends the process.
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

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Zenvitor.AudioRecorder.Tests")]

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
            get { return Path.Combine(AppConfig.UserAppDataPath, "log", "AudioRecorder.log"); }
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

            Initialize();
            Application.Run(AudioRecorderForm.Instance);
            Uninitialize();
            SingleInstance.ReleaseMutex();
            Environment.Exit(0);
        }

        /// <summary>
        /// Everything before the main window runs, on the thread that will run it: the log, the
        /// settings and licence, DPI, the language and the processors.
        /// </summary>
        public static void Initialize()
        {
            ConfigureLog();
            AppDomain.CurrentDomain.UnhandledException += (s, e) => log.Fatal("Unhandled exception.", e.ExceptionObject as Exception);
            log.InfoFormat("{0} {1} starting, settings {2}, registered {3}.", App.Name, App.Version, AppConfig.ConfigFile, RegisterMgr.IsRegistered);

            DpiProcessor.SetDpiAware();
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            LanguageProcessor.Initilize();
            RecordEnv.InitRecorder();
            // The start script names the video helper (the stand-in) when it runs with the stand-ins.
            string videoHelper = Environment.GetEnvironmentVariable("ZENVITOR_VIDEO_HELPER");
            if (!string.IsNullOrEmpty(videoHelper))
            {
                Zenvitor.MusicDownloader.Config.VideoHelperFile = videoHelper;
            }
            PlayerProcessor.Initialize();
            PlayerProcessor.UIPlayExecuter = AudioRecorderForm.Instance;
            DownloadProcessor.Initialize();
            // The queue of the last session comes back paused.
            foreach (var track in IO.DownloadIO.LoadDwonloadingItems())
            {
                DownloadProcessor.AddToDownload(track, false);
            }
            // The schedule's timer runs on this thread's message loop, so it starts here.
            ScheduleTaskProcessor.Initialize();
        }

        /// <summary>
        /// After the main window has closed: stops the downloads and the recorder and saves the
        /// settings.
        /// </summary>
        public static void Uninitialize()
        {
            DownloadProcessor.StopAllDownloading();
            IO.DownloadIO.SaveDownloadingItems(DownloadProcessor.DownloadingList);
            RecordEnv.Uninitialize();
            AppConfig.SaveConfigs();
            log.Info("Exit.");
            log4net.LogManager.Shutdown();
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
