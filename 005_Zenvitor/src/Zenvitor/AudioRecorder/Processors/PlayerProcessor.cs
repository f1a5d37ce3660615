/*
 * Routes play and stop requests for local files, searched tracks and radio stations to the shared
 * Player, and tracks which single item is current. Play(IPlayItem) dispatches by runtime type to
 * one of three overloads. Each overload stops the player, records its item through SetPlayingItem,
 * then starts playback: a file plays at once from its path, while a track item or station first
 * has its playable URL resolved on a background thread. All player calls go through CallUiStop and
 * CallUiPlay, which hand the call to UIPlayExecuter when one is set and call Player directly
 * otherwise. Initialize calls Player.Init and hooks the state callback, which clears the current
 * item when playback stops or ends, or plays the item AppConfig.PlayMode names after a track that
 * ended by itself. The state is static and shared between the caller's thread and
 * the worker threads, so the track lookup rechecks the current item before it plays anything.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Threading;

using Zenvitor.AudioRecorder.Data;
using Zenvitor.AudioRecorder.Controls;

using log4net;

using Zenvitor.AudioPlayer;
using Zenvitor.MusicDownloader;
using Zenvitor.SearchMusic;
using Zenvitor.Radio;

namespace Zenvitor.AudioRecorder.Processors
{
    /// <summary>
    /// What plays after a track ended by itself: the next item and nothing after the last, the
    /// first again after the last, the same item again, or another item at random.
    /// </summary>
    public enum PlayMode
    {
        InOrder,
        RepeatAll,
        RepeatOne,
        Shuffle,
    }

    /// <summary>
    /// Static, so there is one current item, one set of flags and one set of events for the whole
    /// process.
    /// </summary>
    public static class PlayerProcessor
    {
        #region variables

        private static ILog log = LogManager.GetLogger(typeof(PlayerProcessor)); 

        #endregion


        #region player playing fields

        /// <summary>
        /// Occure when player perparing value changed
        /// </summary>
        public static event EventHandler PreparingChanged = delegate { };
        /// <summary>
        /// Occure when player ingorePlayingProcess value changed
        /// </summary>
        public static event EventHandler IngorePlayingProcessChanged = delegate { };
        /// <summary>
        /// Occure when playing item changed
        /// </summary>
        public static event EventHandler PlayingItemChanged = delegate { };

        /// <summary>
        /// Backing field for Preparing. Play(TrackItem) sets it true when a searched track is
        /// chosen, and FindTrackPlayableEntry clears it when that item's lookup ends while the item
        /// is still current. SetPlayingItem also clears it when the track item slot changes.
        /// </summary>
        private static bool preparing = false;
        /// <summary>
        /// Backing field for IngorePlayingProcess. SetPlayingItem sets it false when the file or
        /// track item slot changes, and, when the station slot changes, true only if a station is
        /// now current.
        /// </summary>
        private static bool ingorePlayingProcess = false;
        /// <summary>
        /// If playing for prepare
        /// </summary>
        public static bool Preparing
        {
            get { return PlayerProcessor.preparing; }
            set
            {
                // The event fires only on a real change, so assigning the same value twice raises
                // nothing.
                if (preparing != value)
                {
                    preparing = value;
                    // Sender is null because the class is static, so handlers must read the
                    // Preparing property rather than the sender.
                    PreparingChanged(null, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// If ingore playing caller's process
        /// </summary>
        public static bool IngorePlayingProcess
        {
            get { return PlayerProcessor.ingorePlayingProcess; }
            set
            {
                if (ingorePlayingProcess != value)
                {
                    ingorePlayingProcess = value;
                    IngorePlayingProcessChanged(null, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Cache for GetBrowingFilter; an empty string means the filter has not been built yet.
        /// </summary>
        private static string browseFileFilter = "";

        /// <summary>
        /// True while CallUiStop runs, so the callback can tell a stop from the end of a track.
        /// </summary>
        private static bool stopping = false;

        /// <summary>
        /// The state the player reported last before the one being handled.
        /// </summary>
        private static enumPlayerState lastState = enumPlayerState.STATE_NONE;

        private static Random random = new Random();

        #endregion

        #region player playing item

        /// <summary>
        /// Track being played
        /// </summary>
        public static Track PlayingTrack { get; private set; }

        /// <summary>
        /// Track item in song list
        /// </summary>
        public static TrackItem PlayingTrackItem { get; private set; }

        /// <summary>
        /// Radio station being played
        /// </summary>
        public static StationInfo PlayingStation { get; private set; }
        
        #endregion

        #region ui play executer

        /// <summary>
        /// UI play execuer, used to create play call
        /// </summary>
        public static ISafeInvokable UIPlayExecuter { get; set; }

        /// <summary>
        /// The list the current item was played from, which the player bar walks with previous and
        /// next; null when the item came from nowhere in particular.
        /// </summary>
        public static IPlayItemHolder PlayItemHolder { get; set; }

        #endregion


        #region player methods

        /// <summary>
        /// Iniitalize dependent resource
        /// </summary>
        public static void Initialize()
        {
            // Each call to Initialize attaches onPlayStateChanged again with +=, so calling it
            // twice would run the callback twice per state change.
            Player.Init();
            Player.onPlayStateChanged += new Player.onPlayStateChangedEventHandler(onPlayStateChanged);            
        }

        /// <summary>
        /// Play
        /// Can play track (file only), track item and radio station
        /// </summary>
        /// <param name="playItem">Playing item</param>
        public static void Play(IPlayItem playItem)
        {
            // Dispatches on the runtime type. A null item, or one of any other type, matches no
            // branch and is ignored.
            if (playItem is Track)
            {
                Play(playItem as Track);
            }
            else if (playItem is PlayTrackItem)
            {
                PlayTrackItem pti = playItem as PlayTrackItem;
                if (pti != null)
                {
                    // Unwraps the wrapper so that the TrackItem overload does the work.
                    Play(pti.TrackItem);
                }
            }
            else if(playItem is PlayStationInfo)
            {
                PlayStationInfo pi = playItem as PlayStationInfo;
                if (pi != null)
                {
                    Play(pi.StationInfo);
                }
            }
        }

        /// <summary>
        /// Play file
        /// </summary>
        /// <param name="track"></param>
        public static void Play(Track track)
        {
            if (track == null)
            {
                return;
            }

            // A track that fails CanOperate is logged and skipped. Because this check comes before
            // the stop, whatever is already playing keeps playing.
            if (!track.CanOperate)
            {
                log.WarnFormat("Can't play track not can operate, {0}.", track.FullPath);
                return;
            }

            // The stop takes the same route as play, so when UIPlayExecuter is set, both calls
            // reach Player through it.
            CallUiStop();

            SetPlayingItem(track, null, null);
            // A local file needs no lookup, so it plays at once from its full path.
            CallUiPlay(track.FullPath);
        }

        /// <summary>
        /// Play track item
        /// </summary>
        /// <param name="trackItem"></param>
        public static void Play(TrackItem trackItem)
        {
            if (trackItem != null)
            { 
                // 1 find the YouTube playback url, then play it
                CallUiStop(); // If null, stop will do nothing

                // The item is recorded before the lookup starts so that FindTrackPlayableEntry can
                // compare GUIDs and tell whether another item has been picked since.
                SetPlayingItem(null, trackItem, null);
                Preparing = true;

                // The URL lookup runs on a new thread so that this method returns at once.
                new Thread(() =>
                {
                    // find the fastest url
                    FindTrackPlayableEntry(trackItem);
                }).Start();
            }
        }

        /// <summary>
        /// Play station
        /// </summary>
        /// <param name="station"></param>
        public static void Play(StationInfo station)
        {
            if (station == null)
            {
                return;
            }

            // 1 find the lastest url, then play it
            CallUiStop(); // If null, stop will do nothing

            // A station becoming current sets IngorePlayingProcess to true inside SetPlayingItem.
            SetPlayingItem(null, null, station);

            // finding the url takes time, use thread
            new Thread(() =>
            {
                string url = RadioStation.GetPlaybackableUrl(station);
                // When no URL is found, nothing plays, but the station stays recorded as the
                // current item.
                if (!string.IsNullOrEmpty(url) && PlayingStation == station)
                {
                    // Called from the worker thread. Without a UIPlayExecuter, Player is called
                    // from that worker thread.
                    CallUiPlay(url);
                }
            }).Start();
        }

        /// <summary>
        /// Play the last one in play item
        /// </summary>
        public static void PlayLast()
        {
            // SetPlayingItem always assigns all three slots, so at most one of them is non-null
            // and this chain just picks that one. After a Stopped or PlayEnded callback all three
            // are null, and the method does nothing.
            if (PlayingTrack != null)
            {
                Play(PlayingTrack);
            }
            else if(PlayingTrackItem != null)
            {
                Play(PlayingTrackItem);
            }
            else if(PlayingStation != null)
            {
                Play(PlayingStation);
            }
        }

        /// <summary>
        /// Stop
        /// </summary>
        public static void Stop()
        {
            // Clearing the current item is left to onPlayStateChanged, which does it when the
            // player reports Stopped.
            CallUiStop();
        }

        /// <summary>
        /// Browes files to play
        /// </summary>
        public static List<string> BrowseFile()
        {
            List<string> files = new List<string>();

            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                // With multiple selection the list can hold several paths. It is empty when the
                // dialog is cancelled.
                dlg.Multiselect = true;
                // The filter is built on the first call and cached in browseFileFilter.
                dlg.Filter = GetBrowingFilter();

                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    foreach (string file in dlg.FileNames)
                    {
                        files.Add(file);
                    }
                }
            }

            return files;
        }

        #endregion

        #region play state callback

        // Player state changed callback
        private static void onPlayStateChanged(enumPlayerState state, enumPlayerErrorCode errCode, string errDesc)
        {
            // A stop that follows playing and isn't CallUiStop's is the end of the track.
            bool ended = !stopping && lastState == enumPlayerState.STATE_PLAYING;
            lastState = state;
            // Any other state leaves the current item unchanged.
            switch (state)
            {
                case enumPlayerState.STATE_STOPPED:
                case enumPlayerState.STATE_NONE:
                    IPlayItem next = ended ? GetNextPlayItem() : null;
                    if (next != null)
                    {
                        Play(next);
                        break;
                    }
                    // reset the playing current item when is playing finished
                    SetPlayingItem(null, null, null);
                    break;
            }
        }

        /// <summary>
        /// The item of PlayItemHolder that follows the ended track as AppConfig.PlayMode says, or
        /// null when the track isn't the holder's current item or nothing follows it.
        /// </summary>
        private static IPlayItem GetNextPlayItem()
        {
            IPlayItemHolder holder = PlayItemHolder;
            if (holder == null || PlayingTrack == null || holder.CurrentPlayItem != (IPlayItem)PlayingTrack)
            {
                return null;
            }
            IPlayItem[] items = holder.PlayItems;
            switch (AppConfig.PlayMode)
            {
                case PlayMode.RepeatAll:
                    return holder.NextPlayItem ?? items.FirstOrDefault();
                case PlayMode.RepeatOne:
                    return holder.CurrentPlayItem;
                case PlayMode.Shuffle:
                    // Any item but the current one; a list of one plays it again.
                    if (items.Length < 2)
                    {
                        return holder.CurrentPlayItem;
                    }
                    int current = Array.IndexOf(items, holder.CurrentPlayItem);
                    int i = random.Next(items.Length - 1);
                    return items[i >= current ? i + 1 : i];
                default:
                    return holder.NextPlayItem;
            }
        }
        #endregion 


        #region inner process
        /// <summary>
        /// Track find the fastest url from YouTube
        /// </summary>
        /// <param name="track">Track item to find</param>
        private static void FindTrackPlayableEntry(TrackItem track)
        {
            if (track == null)
            {
                return;
            }

            // A blocking search for a playable entry, run on the worker thread started by
            // Play(TrackItem).
            YouTubeMusicEntry entry = Music.GetPlayableEntry(track, 10000);

            // item changed
            if (PlayingTrackItem == null || PlayingTrackItem.GUID != track.GUID)
            {
                log.WarnFormat("Track playable entry found; playing item is null or changed.");
                return;
            }

            // can't find entry
            if (entry == null)
            {
                if (PlayingTrackItem != null)
                {
                    log.InfoFormat("Track playable entry not found, playing item is {0}.", PlayingTrackItem.TrackName);
                    // Clears Preparing and drops the current item, so listeners see that nothing
                    // is about to play.
                    Preparing = false;
                    SetPlayingItem(null, null, null);
                }
                return;
            }

            // update video entry info in hudge
            string youTubeUrl = entry.Url;
            // The found URL is written onto the shared TrackItem object, so anything else holding
            // that object sees it.
            track.URL = youTubeUrl;

            // The second slow step derives direct playback URLs from the entry's URL, passing
            // Player.GetWMPVersion() as it stands.
            string[] playerbackUrls = Downloader.GetYouTubePlaybackableUrl(youTubeUrl, Player.GetWMPVersion(), true);
            // A video with none of the format ids listed there still has the audio-only stream the
            // search found for it.
            if ((playerbackUrls == null || playerbackUrls.Length == 0) && !string.IsNullOrEmpty(entry.PlaybackUrl))
            {
                playerbackUrls = new string[] { entry.PlaybackUrl };
            }

            // item changed
            if (PlayingTrackItem == null || PlayingTrackItem.GUID != track.GUID)
            {
                log.WarnFormat("Track youtube playback url found; playing item is null or changed.");
                return;
            }

            // Cleared even when no URLs came back. In that case nothing plays, but the item stays
            // current.
            Preparing = false;

            if (playerbackUrls != null && playerbackUrls.Length > 0)
            {
                // The array overload hands every candidate URL to Player.PlayUrls.
                CallUiPlay(playerbackUrls);
            } 
        }

        /// <summary>
        /// Set playing item
        /// </summary>
        /// <param name="track">Track item</param>
        /// <param name="station">Radio station</param>
        private static void SetPlayingItem(Track track, TrackItem titem, StationInfo station)
        {
            // Each slot is compared by reference and replaced, and changed records whether any
            // slot differed, so PlayingItemChanged fires at most once per call.
            bool changed = false;
            if (PlayingTrack != track)
            {
                PlayingTrack = track;
                IngorePlayingProcess = false;

                changed = true;
            }

            if (PlayingTrackItem != titem)
            {
                PlayingTrackItem = titem;
                IngorePlayingProcess = false;
                Preparing = false;

                changed = true;
            }

            if (PlayingStation != station)
            {
                PlayingStation = station;
                IngorePlayingProcess = station != null; /// station is not avaiable process caller

                changed = true;
            }

            // fire event
            if (changed)
            {
                // No details are passed with the event; handlers read PlayingTrack,
                // PlayingTrackItem and PlayingStation for the new state.
                PlayingItemChanged(null, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Stop in Player thread
        /// </summary>
        private static void CallUiStop()
        {
            stopping = true;
            // Without an executer, Player is called directly on the current thread.
            if (UIPlayExecuter == null)
            {
                try
                {
                    Player.Stop();
                }
                catch (Exception e)
                {
                    // The error is logged and swallowed, so a failing stop does not keep the
                    // caller from the play request that follows.
                    log.ErrorFormat("Error in stopping player, {0}.", e.Message);
                }
            }
            else
            {
                SafeCallback callback = delegate()
                {
                    try
                    {
                        Player.Stop();
                    }
                    catch (Exception e)
                    {
                        log.ErrorFormat("Error in stopping player, {0}.", e.Message);
                    }
                };

                // The try/catch sits inside the callback, so an exception is caught on whichever
                // thread runs it.
                UIPlayExecuter.SafeInvokeCallback(callback); // safe call in UI thread
            }
            stopping = false;
        }

        /// <summary>
        /// Play specified urls in Player thread
        /// </summary>
        /// <param name="urls">urls to play</param>
        private static void CallUiPlay(string[] urls)
        {
            // A null or empty list returns without touching the player.
            if (urls == null || urls.Length == 0)
            {
                return;
            }

            if (UIPlayExecuter == null)
            {
                try
                {
                    Player.PlayUrls(urls);
                }
                catch (Exception e)
                {
                    log.ErrorFormat("Error in starting play player, {0}.", e.Message);
                }
            }
            else
            {
                SafeCallback callback = delegate()
                {
                    try
                    {
                        Player.PlayUrls(urls);
                    }
                    catch (Exception e)
                    {
                        log.ErrorFormat("Error in starting play player, {0}.", e.Message);
                    }
                };

                // The callback captures urls, so it plays the same array the caller passed in.
                UIPlayExecuter.SafeInvokeCallback(callback); // safe call in UI thread     
            }

        }

        /// <summary>
        /// Play specified url in Player thread
        /// </summary>
        /// <param name="url">Url to play</param>
        private static void CallUiPlay(string url)
        {
            // Reached from the station worker thread. Without an executer, Player.Play runs on
            // that thread.
            if (UIPlayExecuter == null)
            {
                try
                {
                    Player.Play(url);
                }
                catch (Exception e)
                {
                    // The URL is logged with the message to show which source failed.
                    log.ErrorFormat("Error in starting play player, {0}, {1}.", e.Message, url);
                }
            }
            else
            {
                SafeCallback callback = delegate()
                {
                    try
                    {
                        Player.Play(url);
                    }
                    catch (Exception e)
                    {
                        log.ErrorFormat("Error in starting play player, {0}, {1}.", e.Message, url);
                    }
                };

                UIPlayExecuter.SafeInvokeCallback(callback); // safe call in UI thread     
            }
        }

        /// <summary>
        /// If playing the same track
        /// </summary>
        /// <param name="track"></param>
        private static bool PlayingSame(Track track)
        {
            // Compares by reference only, so a different Track object for the same file counts as
            // different.
            if (track == null)
            {
                return false;
            }

            return (track == PlayingTrack);
        }

        /// <summary>
        /// If playing the same track item
        /// </summary>
        /// <param name="ti"></param>
        private static bool PlayingSame(TrackItem ti)
        {
            // Counts as the same only while a lookup is preparing or the player is in a state
            // other than Stopped or PlayEnded. An item left current after playback ended is not
            // treated as the same.
            if (ti != null && PlayingTrackItem == ti)
            {
                if (Preparing)
                {
                    return true;
                }

                if (Player.Status != enumPlayerState.STATE_STOPPED &&
                    Player.Status != enumPlayerState.STATE_NONE)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// If playing the same station
        /// </summary>
        /// <param name="si"></param>
        /// <returns></returns>
        private static bool PlayingSame(StationInfo si)
        {
            // Same rule as for track items, applied to the current station.
            if (si != null && PlayingStation == si)
            {
                if (Preparing)
                {
                    return true;
                }

                if (Player.Status != enumPlayerState.STATE_STOPPED &&
                    Player.Status != enumPlayerState.STATE_NONE)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Gets the file format browing
        /// </summary>
        private static string GetBrowingFilter()
        {
            // Once built from Player.SupportFormats, the filter is cached and every later call
            // returns it.
            if (!string.IsNullOrEmpty(browseFileFilter))
                return browseFileFilter;

            StringBuilder filter = new StringBuilder();

            // all supports
            filter.Append("All supported formats");

            string[] exts = Player.SupportFormats;
            // With no formats, only the bare label is returned and nothing is cached, so the next
            // call asks Player again.
            if (exts == null || exts.Length == 0)
                return filter.ToString();

            filter.Append("|");
            // Example: formats MP3 and Wav give "All supported formats|*.mp3;*.wav". A semicolon
            // goes between patterns only, never after the last one.
            for (int i = 0; i < exts.Length; i++)
            {
                filter.Append("*.");
                filter.Append(exts[i].ToLower());
                if (i != exts.Length - 1)
                {
                    filter.Append(";");
                }
            }

            // cache
            browseFileFilter = filter.ToString();

            return browseFileFilter;
        }
        #endregion        
    }
}
