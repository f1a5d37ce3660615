/*
 * Runs the download queue. AddToDownload puts a DownTrack into a shared list and, on the first
 * call, starts one manager thread that polls the list every 500 ms with no exit. On each pass,
 * under the list lock, it counts active downloads, starts a lookup thread for waiting tracks that
 * have no URL, starts waiting tracks up to MaxDownloadingCount, and collects finished and invalid
 * tracks, which it removes after releasing the lock. The lookup never sets a track's Url itself;
 * it raises OnUpdatingUrl or OnPlayableEntryNotFound with the track's GUID.
 */
using System;
using System.Collections.Generic;
using Zenvitor.AudioRecorder.Data;
using log4net;
using Zenvitor.SearchMusic;
using System.Threading;

namespace Zenvitor.AudioRecorder.Processors
{
    /// <summary>
    /// Implements function of Downloader.
    /// </summary>
    public static class DownloadProcessor
    {
        /// <summary>
        /// Empty delegates let the events be raised without null checks; lookup events are raised
        /// on lookup threads and removal events on the manager thread or the caller's thread.
        /// </summary>
        static EventHandler onAddingToDownload = delegate { };
        static EventHandler onRemovingFromDownload = delegate { };
        static EventHandler onUpdatingUrl = delegate { };
        static EventHandler onPlayableEntryNotFound = delegate { };

        /// <summary>
        /// Raised on adding to download.
        /// </summary>
        public static event EventHandler OnAddingToDownload { add { onAddingToDownload += value; } remove { onAddingToDownload -= value; } }
        /// <summary>
        /// Raised on removing from download.
        /// </summary>
        public static event EventHandler OnRemovingFromDownload { add { onRemovingFromDownload += value; } remove { onRemovingFromDownload -= value; } }
        /// <summary>
        /// Raised on updating url.
        /// </summary>
        public static event EventHandler OnUpdatingUrl { add { onUpdatingUrl += value; } remove { onUpdatingUrl -= value; } }
        /// <summary>
        /// Raised on no playable entry found.
        /// </summary>
        public static event EventHandler OnPlayableEntryNotFound { add { onPlayableEntryNotFound += value; } remove { onPlayableEntryNotFound -= value; } }

        static bool initialized = false;
        static ILog log = LogManager.GetLogger(typeof(DownloadProcessor));

        /// <summary>
        /// Gets or sets the down track list.
        /// </summary>
        public static TrackList DownloadingList { get; set; }

        /// <summary>
        /// Every read and change of this list here is done while holding downloadListMutex.
        /// </summary>
        static TrackList downloadList = new TrackList();
        static object downloadListMutex = new object();
        /// <summary>
        /// Read once at type initialisation: an unregistered copy allows one download at a time, a
        /// registered one uses the configured limit.
        /// </summary>
        static readonly int MaxDownloadingCount = RegisterMgr.IsRegistered ? AppConfig.DownMaxCountSimultaneous : 1;

        static Thread listMgrThd = null;

        /// <summary>
        /// Initializes this processor.
        /// </summary>
        public static void Initialize()
        {
            // Calls after a success do nothing; a failure leaves initialized false, so a later
            // call tries again.
            if (initialized)
            {
                return;
            }
            // The page and the save at exit read the queue through this.
            DownloadingList = downloadList;
            onUpdatingUrl -= SetFoundUrl;
            onUpdatingUrl += SetFoundUrl;

            try
            {
                Zenvitor.MusicDownloader.Downloader.Init();

                Zenvitor.MusicDownloader.Downloader.OutputFolder = AppConfig.DownOutputDir;
                Zenvitor.MusicDownloader.Downloader.PlaySoundWhenDownloadCompleted = AppConfig.DownBeepOnFinish;
                // Only the beep setting is followed later; the output folder is read once here.
                AppConfig.RegisterPropertyChangedHanler(OnAppConfigChanged);

                initialized = true;
            }
            catch (Exception ex)
            {
                initialized = false;
                log.DebugFormat("Failed to initialize Downloader, {0}.", ex.Message);
            }
        }

        /// <summary>
        /// Adds a track to download.
        /// </summary>
        /// <param name="track"></param>
        /// <param name="autoStart"></param>
        public static void AddToDownload(DownTrack track, bool autoStart)
        {
            if (track == null) { return; }

            // With autoStart false the track is added but never looked up or started until
            // WaittingStart is set.
            track.WaittingStart = autoStart;

            // Raised on the caller's thread before the track is in the list.
            onAddingToDownload(track, EventArgs.Empty);

            lock (downloadListMutex)
            {
                downloadList.AddTrack(track);
            }

            // The first add starts the manager thread; later adds reuse it.
            if (listMgrThd == null)
            {
                listMgrThd = new Thread(ListMgrProc);
                // The manager loops for ever, so it must not keep the process alive after exit.
                listMgrThd.IsBackground = true;
                listMgrThd.Start();
            }
        }

        /// <summary>
        /// Remove a down track from download.
        /// </summary>
        /// <param name="dtrack"></param>
        public static void RemoveFromDownload(DownTrack dtrack, DownTrack.RemovingTpye rtype)
        {
            if (dtrack == null) { return; }

            log.InfoFormat("Removing down track, {0}, {1}.", dtrack.FullPath, rtype.ToString());

            // Raised before the track leaves the list; the download is stopped after the lock is
            // released.
            onRemovingFromDownload(dtrack, EventArgs.Empty);

            lock (downloadListMutex)
            {
                downloadList.Remove(dtrack);
            }

            dtrack.StopDownload();
        }

        /// <summary>
        /// Stops all downloads.
        /// </summary>
        public static void StopAllDownloading()
        {
            lock (downloadListMutex)
            {
                // Only stops downloads; tracks stay in the list with their flags unchanged.
                for (int i = 0; i < downloadList.Count; i++)
                {
                    DownTrack track = downloadList.GetTrack(i) as DownTrack;
                    if (track != null)
                    {
                        track.StopDownload();
                    }
                }
            }
        }

        /// <summary>
        /// 下载列表管理器
        /// </summary>
        private static void ListMgrProc()
        {
            int downloadingCount = 0;

            var invalidTracks = new List<DownTrack>();
            var finishedTracks = new List<DownTrack>();

            while (true)
            {
                // Reset each pass because PollingTrackList only adds to these.
                downloadingCount = 0;
                invalidTracks.Clear();
                finishedTracks.Clear();

                lock (downloadListMutex)
                {
                    PollingTrackList(ref downloadingCount, invalidTracks, finishedTracks);
                }

                // Removal happens after the lock is released, so removal events are not raised
                // while this thread holds the list lock.
                if (invalidTracks.Count > 0)
                {
                    //failed
                    foreach (DownTrack track in invalidTracks)
                    {
                        RemoveFromDownload(track, DownTrack.RemovingTpye.Invalid);
                    }
                }

                if (finishedTracks.Count > 0)
                {
                    //finished
                    foreach (DownTrack track in finishedTracks)
                    {
                        RemoveFromDownload(track, DownTrack.RemovingTpye.Finished);
                    }
                }

                // Example: with a limit of 3 and 1 active download counted by the poll, including
                // any it just started, up to 2 more are started.
                if (downloadingCount < MaxDownloadingCount)
                {
                    //start waiting tracks
                    lock (downloadListMutex)
                    {
                        // Taken as a separate lock, so the list may have changed since the poll.
                        StartTrackDowloadingInList(MaxDownloadingCount - downloadingCount);
                    }
                }

                Thread.Sleep(500);
            }
        }

        /// <summary>
        /// Poll all tracks.
        /// </summary>
        /// <param name="downloadingCount"></param>
        /// <param name="invalidTracks"></param>
        /// <param name="finishedTracks"></param>
        private static void PollingTrackList(ref int downloadingCount, List<DownTrack> invalidTracks, List<DownTrack> finishedTracks)
        {
            // Running downloads are counted first, so a waiting track ahead of them in the list
            // can't start beyond the limit. A paused track holds no slot.
            for (int i = 0; i < downloadList.Count; i++)
            {
                DownTrack track = downloadList.GetTrack(i) as DownTrack;
                if (track != null && !track.GettingUrl && !track.WaittingStart
                    && (track.DownloadState == MusicDownloader.enumDownloadState.STATE_DOWNLOADING
                    || track.DownloadState == MusicDownloader.enumDownloadState.STATE_CONNECTION))
                {
                    downloadingCount++;
                }
            }

            for (int i = 0; i < downloadList.Count; i++)
            {
                DownTrack dtrack = downloadList.GetTrack(i) as DownTrack;

                // Tracks whose lookup is running are skipped and are not counted as downloading.
                if (dtrack == null || dtrack.GettingUrl) { continue; }

                // A waiting track without a URL gets one lookup thread; GettingUrl is set before
                // the thread starts so later passes skip the track until the lookup clears it.
                if (dtrack.WaittingStart
                    && string.IsNullOrEmpty(dtrack.Url))
                {
                    //no entry found
                    if (dtrack.TrackItem != null)
                    {
                        dtrack.GettingUrl = true;

                        Thread thd = new Thread(() =>
                        {
                            FindPlayableEntry(dtrack);
                        });
                        thd.Start();
                    }
                    else
                    {
                        //track info invalid
                        invalidTracks.Add(dtrack);
                    }
                }
                else if (dtrack.WaittingStart && downloadingCount < MaxDownloadingCount)
                {
                    //start download
                    dtrack.StartDownload();
                    // Counted at once so later tracks in the same pass see the new total; with a
                    // limit of 2 and one active, only the next waiting track starts.
                    dtrack.WaittingStart = false;
                    downloadingCount++;
                }
                else if (dtrack.DownloadState == MusicDownloader.enumDownloadState.STATE_COMPLETED)
                {
                    //finished
                    finishedTracks.Add(dtrack);
                }
            }
        }

        private static void StartTrackDowloadingInList(int numCanStart)
        {
            int numStarted = 0;

            for (int i = 0; i < downloadList.Count; i++)
            {
                DownTrack track = downloadList.GetTrack(i) as DownTrack;
                // A track starts only if it is still waiting, has no lookup running and is in the
                // Waiting state.
                if (track != null && track.WaittingStart
                    && !track.GettingUrl
                    && track.DownloadState == MusicDownloader.enumDownloadState.STATE_PAUSED)
                {
                    track.StartDownload();
                    track.WaittingStart = false;
                    numStarted++;
                }

                // Stops once the requested number of tracks has started.
                if (numStarted >= numCanStart) { break; }
            }
        }

        private static void FindPlayableEntry(DownTrack dtrack)
        {
            if (dtrack == null || dtrack.TrackItem == null) { return; }

            // Artist name, track name and duration are the only inputs to the lookup.
            TrackItem item = dtrack.TrackItem;

            YouTubeMusicEntry entry = Music.GetPlayableEntry(item.ArtistName, item.TrackName, item.Duration, 10 * 1000);
            if (entry == null)
            {
                log.ErrorFormat("Palyable entry is not found, {0}, {1}.", item.GUID, item.TrackName);
                // Clearing the flag while Url is still empty means the next pass starts another
                // lookup, so a track is looked up again on every pass until a URL arrives or the
                // track is removed.
                dtrack.GettingUrl = false;
                // The sender is a new TrackItemWithUrl holding the GUID and an empty URL, not the
                // DownTrack.
                onPlayableEntryNotFound(new TrackItemWithUrl(item.GUID, ""), EventArgs.Empty);
            }
            else
            {
                if (string.IsNullOrEmpty(entry.Url))
                {
                    // No event is raised for an empty URL; the track is looked up again on the
                    // next pass.
                    dtrack.GettingUrl = false;
                    log.ErrorFormat("Palyable entry is empty url, {0}, {1}.", item.GUID, item.TrackName);
                    return;
                }

                log.InfoFormat("Playable entry found, {0}, {1}, {2}.", item.GUID, item.TrackName, entry.Url);

                // Raised before GettingUrl is cleared, so a handler that sets the track's Url in
                // the same call makes the next pass start the download instead of another lookup.
                onUpdatingUrl(new TrackItemWithUrl(item.GUID, entry.Url), EventArgs.Empty);

                dtrack.GettingUrl = false;
            }
        }

        /// <summary>
        /// Hands a looked-up URL to the tracks of that TrackItem, so the next pass starts them.
        /// </summary>
        static void SetFoundUrl(object sender, EventArgs e)
        {
            TrackItemWithUrl found = sender as TrackItemWithUrl;
            foreach (ITrack track in downloadList.GetTracksByRelatedObjID(found.ID))
            {
                ((DownTrack)track).SetUrl(found.Url);
            }
        }

        static void OnAppConfigChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // Only the beep setting is applied; other configuration changes are ignored here.
            if (e.PropertyName == "DownBeepOnFinish")
            {
                Zenvitor.MusicDownloader.Downloader.PlaySoundWhenDownloadCompleted = AppConfig.DownBeepOnFinish;
            }
        }
    }
}
