/*
 * Turns launching at Windows sign-in on or off for the current user by writing or deleting a named
 * value under the per-user Run registry key. The value holds the executable path followed by
 * /autoStart. IsAutoRun reports only whether that value exists. Every failure is logged and
 * returned as false rather than thrown.
 */
using System;
using Microsoft.Win32;
using System.Windows.Forms;
using log4net;

namespace Zenvitor.AudioRecorder.Processors
{
    /// <summary>
    /// 配置开机自动启动
    /// </summary>
    public class AutoRunProcessor
    {
        /// <summary>
        /// Sets auto run setting.
        /// </summary>
        /// <param name="runWhenWinStart"></param>
        /// <returns></returns>
        public static bool SetAutoRun(bool runWhenWinStart)
        {
            if (!runWhenWinStart)
            {
                return DisableAutoRun();
            }

            return EnableAutoRun();
        }

        /// <summary>
        /// Gets if auto run is enabled.
        /// </summary>
        /// <returns></returns>
        public static bool IsAutoRun()
        {
            try
            {
                // Returns null when the key or the value is missing; any value counts as enabled
                // even if its path names another executable.
                object value = Registry.GetValue(REG_PATH, regKey, null);
                if (value != null) return true;
            }
            catch (Exception ex)
            {
                log.Error("Failed to get auto run value, " + ex.Message);
            }

            return false;
        }

        #region private methods

        //启用
        private static bool EnableAutoRun()
        {
            try
            {
                RegistryKey rkeyApp = Registry.CurrentUser.CreateSubKey(RUN_SUBKEY);
                // Overwrites any existing value, so enabling again rewrites the path of the
                // running executable.
                rkeyApp.SetValue(regKey, Application.ExecutablePath + " /autoStart");

                return true;
            }
            catch (Exception ex)
            {
                log.Error("Failed to enable auto run, " + ex.Message);
            }

            return false;
        }

        //不启用
        private static bool DisableAutoRun()
        {
            try
            {
                RegistryKey rkeyApp = Registry.CurrentUser.OpenSubKey(RUN_SUBKEY, true);
                // DeleteValue throws when the value does not exist, so disabling while already
                // disabled logs an error and returns false.
                rkeyApp.DeleteValue(regKey);
                return true;
            }
            catch (Exception ex)
            {
                log.Error("Failed to disable auto run, " + ex.Message);
            }

            return false;
        }

        #endregion

        /// <summary>
        /// Both fields name the same Run key: GetValue needs the full path including the hive,
        /// while OpenSubKey takes a path relative to CurrentUser.
        /// </summary>
        static readonly string REG_PATH = @"HKEY_CURRENT_USER\SOFTWARE\Microsoft\Windows\CurrentVersion\Run";
        static readonly string RUN_SUBKEY = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Run";
        static readonly string regKey = "ZenvitorStreamingAudioRecorder";

        static readonly ILog log = LogManager.GetLogger(typeof(AutoRunProcessor));
    }
}
