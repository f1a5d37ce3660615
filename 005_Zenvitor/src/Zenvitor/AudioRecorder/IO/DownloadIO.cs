/*
 * Persists two download lists across sessions. Finished tracks are written as hand-built XML to
 * data\list-downloaded.xml and read back with XmlDocument, keeping path, date, duration and size.
 * Pending DownTracks are converted to DownloadTaskInfo records and stored through DownloadTask,
 * which also loads them back. The public methods never throw: they log failures through log4net,
 * so a load can return an empty or partly filled list and a failed save leaves nothing for the
 * caller to see.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Data;
using System.Web;
using System.Xml;
using Zenvitor.MusicDownloader;
using log4net;

namespace Zenvitor.AudioRecorder.IO
{
    public static class DownloadIO
    {
        static ILog log = LogManager.GetLogger(typeof(DownloadIO));

        /// <summary>
        /// A null list is a no-op. Entries are kept through an as-cast, so anything that is not a
        /// Track is silently skipped.
        /// </summary>
        public static void SaveCompletedItems(TrackList completedList)
        {
            if (completedList == null)
            {
                return;
            }

            try
            {
                List<Track> items = new List<Track>();
                for (var i = 0; i < completedList.Count; ++i)
                {
                    Track track = completedList.GetTrack(i) as Track;
                    if (track != null)
                    {
                        items.Add(track);
                    }
                }

                // File.WriteAllText throws if the data folder does not exist. That exception ends
                // up in the catch below and is only logged.
                SaveCompletedItemsToXml(items, GetCompletedXmlFilePath());
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Failed to save download completed to file, {0}.", ex.Message);
            }
        }

        /// <summary>
        /// The list is filled in place, so items read before an exception stay in the returned
        /// list.
        /// </summary>
        public static List<Track> LoadCompletedItems()
        {
            List<Track> loadedItems = new List<Track>();

            try
            {
                LoadCompletedItemsFromXml(loadedItems, GetCompletedXmlFilePath());
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Failed to load download completed from file, {0}.", ex.Message);
            }

            return loadedItems;
        }

        public static void SaveDownloadingItems(TrackList downloadingList)
        {
            if (downloadingList == null)
            {
                return;
            }

            try
            {
                List<DownTrack> items = new List<DownTrack>();
                for (var i = 0; i < downloadingList.Count; ++i)
                {
                    // Same filtering as for completed items: entries that are not DownTrack are
                    // dropped rather than saved.
                    DownTrack track = downloadingList.GetTrack(i) as DownTrack;
                    if (track != null)
                    {
                        items.Add(track);
                    }
                }

                SaveDownloadingItemsToXml(items);
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Failed to save downloading items to file, {0}.", ex.Message);
            }
        }

        public static List<DownTrack> LoadDwonloadingItems()
        {
            List<DownTrack> loadedItems = new List<DownTrack>();

            try
            {
                LoadDownloadingItemsFromXml(loadedItems);
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Failed to load downloading items from file, {0}.", ex.Message);
            }

            return loadedItems;
        }

        #region completed items util

        private static void SaveCompletedItemsToXml(List<Track> items, string xmlFilePath)
        {
            if (items == null || string.IsNullOrEmpty(xmlFilePath))
            {
                return;
            }

            StringBuilder sb = new StringBuilder();
            sb.Append("<?xml version=\"1.0\" encoding=\"utf-8\" standalone=\"yes\" ?>\r\n");
            sb.Append("<Zenvitor>\r\n");
            
            // save all items
            foreach (var item in items)
            {
                if (item == null)
                {
                    continue;
                }
                // The path is HTML-encoded so that quotes or ampersands in file names cannot break
                // the attribute. Date, duration and size are written with their default string
                // form.
                sb.Append(string.Format("\t<item path=\"{0}\" date=\"{1}\" duration=\"{2}\" size=\"{3}\" />\r\n", HttpUtility.HtmlEncode(item.FullPath), item.DateAdded, item.Duration, item.Size));
            }
            
            sb.Append("</Zenvitor>");

            // save completed items
            Directory.CreateDirectory(Path.GetDirectoryName(xmlFilePath));
            File.WriteAllText(xmlFilePath, sb.ToString(), Encoding.UTF8);
        }

        private static void LoadCompletedItemsFromXml(List<Track> items, string xmlFilePath)
        {
            if (items == null || !File.Exists(xmlFilePath))
            {
                return;
            }

            XmlDocument xDoc = new XmlDocument();
            // With no resolver, loading does not fetch external DTDs or entities referenced by the
            // file.
            xDoc.XmlResolver = null;
            xDoc.Load(xmlFilePath);

            XmlNodeList itemNodeLs = xDoc.SelectNodes("/Zenvitor/item");

            foreach (XmlNode node in itemNodeLs)
            {
                // Entries without a path, or whose path is blank after trimming and decoding, are
                // logged and skipped. A missing date becomes an empty string.
                if (node.Attributes["path"] == null)
                {
                    log.ErrorFormat("A task read has no file path, ingoring it.");
                    continue;
                }
                string filePath = node.Attributes["path"].Value.Trim();
                filePath = HttpUtility.HtmlDecode(filePath);
                if (string.IsNullOrEmpty(filePath))
                {
                    log.ErrorFormat("Empty task name.");
                    continue;
                }

                string dateAdded = node.Attributes["date"] != null ? node.Attributes["date"].Value.ToString() : "";

                int duration = 0;
                if (node.Attributes["duration"] != null)
                {
                    // TryParse sets duration to 0 when the text is not an integer, so a malformed
                    // attribute yields 0 rather than aborting the load. The same holds for size
                    // below.
                    int.TryParse(node.Attributes["duration"].Value.Trim(), out duration);
                }

                int size = 0;
                if (node.Attributes["size"] != null)
                {
                    int.TryParse(node.Attributes["size"].Value.Trim(), out size);
                }

                Track track = new Track(filePath);
                track.Duration = duration;
                track.DateAdded = dateAdded;
                track.Size = size;
                items.Add(track);
            }
        }
        #endregion

        private static void SaveDownloadingItemsToXml(List<DownTrack> items)
        {
            if (items == null)
            {
                return;
            }

            List<DownloadTaskInfo> taskInfos = new List<DownloadTaskInfo>();

            foreach (var item in items)
            {
                if (item == null)
                {
                    continue;
                }

                DownloadTaskInfo info = new DownloadTaskInfo();
                info.ID3Artist = item.ID3Artist;
                info.ID3Title = item.ID3Title;
                info.ID3Album = item.ID3Album;
                info.ID3CoverUrl = item.ImageUrl;
                info.Format = item.DownloadFormat;
                info.TrackInfoDuration = (int)item.Duration;
                info.Url = item.Url;
                info.Size = item.Size;
                info.OutputFile = item.FullPath;
                info.Quality = item.DownloadQuality;
                info.CreateTime = item.CreateTime;

                taskInfos.Add(info);
            }

            string err = "";
 
            DownloadTask.ClearTask();

            // SaveTask reports failure through its return value and err rather than by throwing,
            // so that case is logged here instead of in the caller's catch.
            if(!DownloadTask.SaveTask(taskInfos.ToArray(), ref err))
            {
                log.ErrorFormat("Download task failed to save, {0}.", err);
            }
        }

        private static void LoadDownloadingItemsFromXml(List<DownTrack> items)
        {
            if (items == null)
            {
                return;
            }
            
            DownloadTaskInfo[] taskInfos = DownloadTask.LoadTask();
            // A null result is treated as an empty saved list. Null entries inside the array are
            // skipped below.
            if (taskInfos == null)
            {
                log.Debug("Nothing loaded by download task.");
                return;
            }

            foreach (var taskInfo in taskInfos)
            {
                if (taskInfo == null)
                {
                    continue;
                }
                
                items.Add(new DownTrack(taskInfo));
            }
        }

        private static string GetDownloadingXmlFilePath()
        {
            // The parent of UserAppDataPath drops its version folder, so the saved lists stay at
            // the same location across application versions.
            return Path.Combine(Directory.GetParent(Application.UserAppDataPath).FullName, "data\\list-downloading.xml");
        }

        private static string GetCompletedXmlFilePath()
        {
            return Path.Combine(Directory.GetParent(Application.UserAppDataPath).FullName, "data", "list-downloaded.xml");
        }
    }
}
