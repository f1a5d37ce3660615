/*
 * The program's settings. They live in one file, settings.ini (key=value lines, UTF-8), in the
 * user's application data folder UserAppDataPath, which is loaded on first use and written by
 * SaveConfigs. A missing key reads as its default, so a fresh machine starts with output folders
 * under the user's Music folder (see FileDirectoryProcessor). Every change of a value raises
 * PropertyChanged with the property name, and the handlers registered through
 * RegisterPropertyChangedHanler.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;
using Zenvitor.AudioRecorder.Processors;

namespace Zenvitor.AudioRecorder
{
    public static class AppConfig
    {
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(AppConfig));
        private static readonly object syncRoot = new object();
        private static Dictionary<string, string> values;
        private static event PropertyChangedEventHandler propertyChangedHandlers;

        /// <summary>
        /// Raised with the name of the property after its value changed.
        /// </summary>
        public static event Action<string> PropertyChanged;

        /// <summary>
        /// The folder of the program's settings and log, the application data folder that the
        /// libraries of the suite share.
        /// </summary>
        public static string UserAppDataPath
        {
            get { return Zenvitor.CommUtilities.Config.UserAppDataPath; }
        }

        public static string ConfigFile
        {
            get { return Path.Combine(UserAppDataPath, "settings.ini"); }
        }

        #region App
        public static string AppType { get { return Get(""); } set { Set(value); } }
        public static string AppLanguage { get { return Get(""); } set { Set(value); } }
        public static string PurchaseType { get { return Get(""); } set { Set(value); } }
        public static bool AppAudioTextVisible { get { return GetBool(true); } set { SetBool(value); } }
        public static bool AppCheckUdpateStartup { get { return GetBool(true); } set { SetBool(value); } }
        public static bool AppCloseToTray { get { return GetBool(false); } set { SetBool(value); } }
        public static bool AppExitConfirm { get { return GetBool(true); } set { SetBool(value); } }
        public static bool AppShowNewerGuide { get { return GetBool(true); } set { SetBool(value); } }
        public static int AppHideLang { get { return GetInt(0); } set { SetInt(value); } }
        /// <summary>
        /// The vendor's web site, the base of the product and purchase links.
        /// </summary>
        public static string AppWebSite { get { return Get("http://www.vendor.example/"); } set { Set(value); } }
        /// <summary>
        /// The licence service that checks a registration code.
        /// </summary>
        public static string AppLicenseService { get { return Get("http://license.vendor.example/register"); } set { Set(value); } }
        /// <summary>
        /// The update service: answers the newest version of a product (first line) and its
        /// download page (second line).
        /// </summary>
        public static string AppUpdateService { get { return Get("http://update.vendor.example/check"); } set { Set(value); } }
        /// <summary>
        /// The registration the licence service accepted (see RegisterMgr).
        /// </summary>
        public static string RegEmail { get { return Get(""); } set { Set(value); } }
        public static string RegCode { get { return Get(""); } set { Set(value); } }
        #endregion

        #region Recording
        public static string RecOutputDir { get { return Get(FileDirectoryProcessor.DefaultRecordingOutputDir); } set { Set(value); } }
        public static string RecAudioFormat { get { return Get("MP3"); } set { Set(value); } }
        /// <summary>
        /// Empty until RecordEnv fills in the recorder's defaults.
        /// </summary>
        public static string RecAudioInput { get { return Get(""); } set { Set(value); } }
        public static string RecAudioQuality { get { return Get(""); } set { Set(value); } }
        public static bool RecAutoOutputFile { get { return GetBool(true); } set { SetBool(value); } }
        public static bool RecBeepOnStart { get { return GetBool(false); } set { SetBool(value); } }
        public static bool RecSkipSilence { get { return GetBool(false); } set { SetBool(value); } }
        public static bool RecAutoSplitByInterval { get { return GetBool(false); } set { SetBool(value); } }
        public static int RecAutoSplitInterval { get { return GetInt(30); } set { SetInt(value); } }
        public static bool RecAutoSplitBySilence { get { return GetBool(false); } set { SetBool(value); } }
        public static int RecAutoSplitSilence { get { return GetInt(3); } set { SetInt(value); } }
        public static bool RecDeleteSmallFile { get { return GetBool(false); } set { SetBool(value); } }
        public static int RecDeleteSmallFileSeconds { get { return GetInt(5); } set { SetInt(value); } }
        /// <summary>
        /// Global record hotkeys, registered by AppMainForm.RegisterHotkey; "None" or "" is no hotkey.
        /// </summary>
        public static string RecHotkeyStart { get { return Get("Ctrl + Alt + R"); } set { Set(value); } }
        public static string RecHotkeyStop { get { return Get("Ctrl + Alt + S"); } set { Set(value); } }
        public static string RecHotkeyPause { get { return Get("Ctrl + Alt + P"); } set { Set(value); } }
        #endregion

        #region Download, editor, converter, text to audio
        public static string DownOutputDir { get { return Get(FileDirectoryProcessor.DefaultDownloadOutputDir); } set { Set(value); } }
        public static string DownOutputFormat { get { return Get("MP3"); } set { Set(value); } }
        public static string DownOutputQuality { get { return Get("Standard"); } set { Set(value); } }
        public static bool DownBeepOnFinish { get { return GetBool(false); } set { SetBool(value); } }
        public static int DownMaxCountSimultaneous { get { return GetInt(3); } set { SetInt(value); } }
        public static bool DownShowLogCopyTip { get { return GetBool(true); } set { SetBool(value); } }
        public static string EditorOutputDir { get { return Get(FileDirectoryProcessor.DefaultEditorOutputDir); } set { Set(value); } }
        public static string EditorOutputFormat { get { return Get("MP3"); } set { Set(value); } }
        public static string EditorOutputQuality { get { return Get("Standard"); } set { Set(value); } }
        public static bool EditorExportAskFileName { get { return GetBool(false); } set { SetBool(value); } }
        public static string ConvertOutputDir { get { return Get(FileDirectoryProcessor.DefaultConvertOutputDir); } set { Set(value); } }
        public static string TextToAudioOutputDir { get { return Get(FileDirectoryProcessor.DefaultTextToAudioOutputDir); } set { Set(value); } }
        /// <summary>
        /// 0 shows audio to text first on the AudioText page, any other value text to audio, the
        /// default, since the page holds the text-to-audio panel only.
        /// </summary>
        public static int TextToAudioShowIndex { get { return GetInt(1); } set { SetInt(value); } }
        #endregion

        /// <summary>
        /// What the player plays after a track ended by itself, chosen in the play-mode popup.
        /// </summary>
        public static PlayMode PlayMode { get { return (PlayMode)GetInt(0); } set { SetInt((int)value); } }

        public static void RegisterPropertyChangedHanler(PropertyChangedEventHandler handler)
        {
            propertyChangedHandlers += handler;
        }

        public static void UnregisterPropertyChangedHanler(PropertyChangedEventHandler handler)
        {
            propertyChangedHandlers -= handler;
        }

        /// <summary>
        /// Writes every value to the settings file. A failure is logged; the values stay in memory.
        /// </summary>
        public static void SaveConfigs()
        {
            try
            {
                var sb = new StringBuilder();
                lock (syncRoot)
                {
                    foreach (var pair in Values)
                    {
                        sb.Append(pair.Key).Append('=').Append(pair.Value.Replace("\r", "").Replace("\n", " ")).Append('\n');
                    }
                }
                Directory.CreateDirectory(UserAppDataPath);
                File.WriteAllText(ConfigFile, sb.ToString(), Encoding.UTF8);
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Failed to save configs to {0}, {1}.", ConfigFile, ex.Message);
            }
        }

        /// <summary>
        /// The stored values, read from the file on first use. Lines without '=' and lines starting
        /// with '#' are skipped.
        /// </summary>
        private static Dictionary<string, string> Values
        {
            get
            {
                lock (syncRoot)
                {
                    if (values == null)
                    {
                        values = new Dictionary<string, string>();
                        try
                        {
                            if (File.Exists(ConfigFile))
                            {
                                foreach (string line in File.ReadAllLines(ConfigFile, Encoding.UTF8))
                                {
                                    int pos = line.IndexOf('=');
                                    if (pos > 0 && !line.StartsWith("#"))
                                    {
                                        values[line.Substring(0, pos).Trim()] = line.Substring(pos + 1);
                                    }
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            log.ErrorFormat("Failed to load configs from {0}, {1}.", ConfigFile, ex.Message);
                        }
                    }
                    return values;
                }
            }
        }

        private static string Get(string defaultValue, [CallerMemberName] string name = null)
        {
            string value;
            lock (syncRoot)
            {
                return Values.TryGetValue(name, out value) ? value : defaultValue;
            }
        }

        private static bool GetBool(bool defaultValue, [CallerMemberName] string name = null)
        {
            bool value;
            return bool.TryParse(Get(null, name), out value) ? value : defaultValue;
        }

        private static int GetInt(int defaultValue, [CallerMemberName] string name = null)
        {
            int value;
            return int.TryParse(Get(null, name), NumberStyles.Integer, CultureInfo.InvariantCulture, out value) ? value : defaultValue;
        }

        private static void SetBool(bool value, [CallerMemberName] string name = null)
        {
            Set(value.ToString(), name);
        }

        private static void SetInt(int value, [CallerMemberName] string name = null)
        {
            Set(value.ToString(CultureInfo.InvariantCulture), name);
        }

        /// <summary>
        /// Stores the value; the change events are raised only when it differs from the stored one.
        /// </summary>
        private static void Set(string value, [CallerMemberName] string name = null)
        {
            value = value ?? "";
            lock (syncRoot)
            {
                string old;
                if (Values.TryGetValue(name, out old) && old == value)
                {
                    return;
                }
                Values[name] = value;
            }
            PropertyChanged?.Invoke(name);
            propertyChangedHandlers?.Invoke(null, new PropertyChangedEventArgs(name));
        }
    }
}
