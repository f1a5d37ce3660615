/*
 * Counts how often the parts of the program are used (pages opened, editor imports and exports,
 * starts, downloads by site), in behavior.ini (key=count lines) in AppConfig.UserAppDataPath.
 * Nothing is sent anywhere.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Zenvitor.AudioRecorder
{
    public static class BehaviorData
    {
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(BehaviorData));
        private static readonly object syncRoot = new object();
        private static Dictionary<string, int> counts;

        private static string DataFile
        {
            get { return Path.Combine(AppConfig.UserAppDataPath, "behavior.ini"); }
        }

        public static void AddUsed(string key)
        {
            AddCount(key, 1);
        }

        public static void AddCount(string key, int count)
        {
            lock (syncRoot)
            {
                try
                {
                    if (counts == null)
                    {
                        counts = new Dictionary<string, int>();
                        if (File.Exists(DataFile))
                        {
                            foreach (string line in File.ReadAllLines(DataFile))
                            {
                                string[] parts = line.Split('=');
                                int n;
                                if (parts.Length == 2 && int.TryParse(parts[1], out n))
                                {
                                    counts[parts[0]] = n;
                                }
                            }
                        }
                    }
                    int old;
                    counts.TryGetValue(key, out old);
                    counts[key] = old + count;
                    File.WriteAllLines(DataFile, counts.Select(pair => pair.Key + "=" + pair.Value));
                }
                catch (Exception ex)
                {
                    log.ErrorFormat("Failed to count {0}, {1}.", key, ex.Message);
                }
            }
        }
    }

    /// <summary>
    /// Counts downloads by site and result (App.Report), e.g. "download_www.example.com_ok".
    /// </summary>
    public class DownloadReport
    {
        public void AddDownloadUrl(string url, bool ok)
        {
            Uri uri;
            string site = Uri.TryCreate(url, UriKind.Absolute, out uri) ? uri.Host : "unknown";
            BehaviorData.AddCount(string.Format("download_{0}_{1}", site, ok ? "ok" : "failed"), 1);
        }
    }
}
