/*
 * Represents one download: it holds the track's tags, target path, quality, format, progress and
 * state, and forwards control to a Downloader. Each constructor sets tags, format and quality
 * first and calls SetUrl last, because SetUrl builds the Downloader from those values. The
 * Downloader's callbacks then update progress, size, state and output path here and re-raise them
 * as this object's own events. On completion, the file's real size and duration are read back and
 * the URL's outcome is reported to App.Report.
 */
using System;
using Zenvitor.MusicDownloader;
using Zenvitor.AudioRecorder.Processors;
using log4net;
using Zenvitor.SearchMusic;

namespace Zenvitor.AudioRecorder.Data
{
    public class DownTrack : FileRelatedObject, ITrack
    {
        log4net.ILog log = log4net.LogManager.GetLogger(typeof(DownTrack));

        public enum RemovingTpye { Manual, Finished, Invalid }

        /// <summary>
        /// Each event starts with an empty handler, so raising it needs no null check.
        /// </summary>
        public event EventHandler DownloadProgressChanged = delegate { };
        public event EventHandler DownloadStateChanged = delegate { };
        public event EventHandler DownloadFileInfoChanged = delegate { };
        public event EventHandler ConvertProgressChanged = delegate { };
        public event EventHandler IDChanged = delegate { };

        /// <summary>
        /// Stays null until SetUrl receives a non-blank URL; every member that uses it checks for
        /// null first.
        /// </summary>
        Downloader downloader;

        public string ID
        {
            get;
            private set;
        }

        /// <summary>
        /// Empty when there is no TrackItem, as after the url-and-file constructor.
        /// </summary>
        public string RelatedObjectID
        {
            get
            {
                if (TrackItem == null) return "";
                return TrackItem.GUID;
            }
        }

        public bool GettingUrl
        {
            get;
            set;
        }

        public string Url
        {
            get;
            private set;
        }

        public bool WaittingStart
        {
            get;
            set;
        }

        public Zenvitor.SearchMusic.TrackItem TrackItem
        {
            get;
            private set;
        }

        public enumDownloadState DownloadState
        {
            get;
            private set;
        }

        public enumDownloadQuality DownloadQuality
        {
            get;
            set;
        }

        public string DownloadFormat
        {
            get;
            set;
        }

        public double DownloadProcess
        {
            get;
            private set;
        }

        public double ConvertProcess
        {
            get;
            private set;
        }

        public double Speed
        {
            get;
            set;
        }

        public string DownloadedSizeStr
        {
            get;
            private set;
        }

        /// <summary>
        /// Held in milliseconds: the setter divides by 1000 before formatting, and GetInfoFormFile
        /// multiplies the file's seconds by 1000. For example, 215999 is shown as 215 seconds,
        /// because integer division drops the remainder.
        /// </summary>
        private long duration;
        public long Duration
        {
            get
            {
                return duration;
            }
            set
            {
                if (duration != value)
                {
                    duration = value;
                    DurationStr = TimeProcessor.SecondToFormattedTime(duration / 1000);
                }
            }
        }

        public string DurationStr
        {
            get;
            private set;
        }

        private long size;
        public long Size
        {
            get
            {
                return size;
            }
            // SizeStr is reformatted only when the value actually changes.
            set
            {
                if (size != value)
                {
                    size = value;
                    SizeStr = SizeProcessor.SizeToFormatted(size);
                }
            }
        }

        public string SizeStr
        {
            get;
            private set;
        }

        public DateTime CreateTime
        {
            get;
            set;
        }

        public string ID3Title
        {
            get;
            private set;
        }

        public string ID3Artist
        {
            get;
            private set;
        }

        public string ID3Album
        {
            get;
            private set;
        }

        public string ImageUrl
        {
            get;
            private set;
        }

        public string LogText
        {
            get
            {
                if (downloader == null) return "";
                return downloader.Logs;
            }
        }

        /// <summary>
        /// With no TrackItem, the tags that SetUrl passes to the Downloader are null and
        /// RelatedObjectID is empty.
        /// </summary>
        public DownTrack(string url, string file)
        {
            this.ID = Guid.NewGuid().ToString();
            this.DownloadState = enumDownloadState.STATE_PAUSED;
            this.DownloadQuality = GetDownloadQuality();
            this.DownloadFormat = GetDownloadFormat();
            this.CreateTime = DateTime.Now;

            this.FullPath = file;

            SetUrl(url);
        }

        public DownTrack(TrackItem item, string url = "")
        {
            this.ID = Guid.NewGuid().ToString();
            this.TrackItem = item;
            this.ImageUrl = item.ImageUrl;
            this.ID3Artist = item.ArtistName;
            this.ID3Album = item.AlbumName;
            this.ID3Title = item.TrackName;
            // TrackItem.Duration is in seconds.
            this.Duration = item.Duration * 1000;
            this.DownloadState = enumDownloadState.STATE_PAUSED;
            this.DownloadQuality = GetDownloadQuality();
            this.DownloadFormat = GetDownloadFormat();
            this.CreateTime = DateTime.Now;

            // The path is the output directory plus the track name (without the characters a file
            // name can't hold) plus the lower-cased format;
            // for example, format MP3 and name Song give Song.mp3 in AppConfig.DownOutputDir.
            this.FullPath = string.Format("{0}.{1}",
                System.IO.Path.Combine(AppConfig.DownOutputDir, item != null ? CommUtilities.Utils.RemoveInvalidChars(item.TrackName) : this.ID),
                this.DownloadFormat.ToLower());

            SetUrl(url);
        }

        /// <summary>
        /// Restores a saved task. The rebuilt TrackItem gets a new GUID each time, so
        /// RelatedObjectID is not carried over. An empty saved format falls back to the configured
        /// one.
        /// </summary>
        public DownTrack(DownloadTaskInfo dti)
        {
            this.ID = Guid.NewGuid().ToString();
            this.ImageUrl = dti.ID3CoverUrl;
            this.ID3Artist = dti.ID3Artist;
            this.ID3Album = dti.ID3Album;
            this.ID3Title = dti.ID3Title;
            this.DownloadState = dti.State;
            this.DownloadQuality = dti.Quality;
            this.DownloadFormat = string.IsNullOrEmpty(dti.Format) ? this.GetDownloadFormat() : dti.Format;
            this.CreateTime = dti.CreateTime;
            this.Duration = dti.TrackInfoDuration;
            this.FullPath = dti.OutputFile;
            this.TrackItem = new TrackItem();
            this.TrackItem.GUID = Guid.NewGuid().ToString();
            this.TrackItem.ArtistName = dti.ID3Artist;
            this.TrackItem.TrackName = dti.ID3Title;
            this.TrackItem.AlbumName = dti.ID3Album;
            this.TrackItem.Duration = dti.TrackInfoDuration / 1000;
            this.SetUrl(dti.Url);
        }

        /// <summary>
        /// Only the first non-blank URL is taken; once Url is set, later calls return at once.
        /// Format and quality are copied to the Downloader only here, so later changes to
        /// DownloadFormat or DownloadQuality do not reach it.
        /// </summary>
        public void SetUrl(string url)
        {
            if (!string.IsNullOrEmpty(this.Url) || string.IsNullOrEmpty(url) || string.IsNullOrWhiteSpace(url))
            {
                return;
            }

            this.Url = url;
            this.downloader = new Downloader(this.Url, this.ID3Title, this.ID3Artist, this.ID3Album, this.ImageUrl, this.FullPath);
            this.downloader.OutputFormat = this.DownloadFormat;
            this.downloader.OutputQuality = this.DownloadQuality;
            this.downloader.onDownloadProgressChanged += onDownloadProgressChanged;
            this.downloader.onDownloadStateChanged += onDownloadStateChanged;
            this.downloader.onDownloadVideoInfoReceived += onDownloadVideoInfoReceived;
            this.downloader.onConvertProgressChanged += onConvertProgressChanged;
        }

        /// <summary>
        /// Acts only when a Downloader exists and is Paused; exceptions are logged and not
        /// rethrown.
        /// </summary>
        public void StartDownload()
        {
            if (downloader != null && downloader.State == enumDownloadState.STATE_PAUSED)
            {
                try
                {
                    downloader.StartDownload();
                }
                catch (Exception ex)
                {
                    if (log.IsErrorEnabled) log.ErrorFormat("Failed to start downloading, {0}.", ex.Message);
                }
            }
        }

        /// <summary>
        /// Pauses only while Connecting, Downloading or Converting, but always clears WaittingStart, even when
        /// there is no Downloader.
        /// </summary>
        public void StopDownload()
        {
            if (downloader != null)
            {
                if (downloader.State == enumDownloadState.STATE_CONNECTION || downloader.State == enumDownloadState.STATE_DOWNLOADING || downloader.State == enumDownloadState.STATE_PROCESSING)
                {
                    try
                    {
                        downloader.PauseDownload();
                    }
                    catch (Exception ex)
                    {
                        if (log.IsErrorEnabled) log.ErrorFormat("Failed to stop downloading, {0}.", ex.Message);
                    }
                }
            }

            WaittingStart = false;
        }

        private void ResetState()
        {

        }

        /// <summary>
        /// The sender check ignores callbacks from any other Downloader. DownloadProcess is a
        /// fraction; for example, 2,500,000 of 5,000,000 bytes gives 0.5. DownloadedSizeStr joins
        /// both sizes as downloaded/total.
        /// </summary>
        void onDownloadProgressChanged(Downloader sender, long totalLength, long downloadedLength, double speed)
        {
            if (sender == downloader)
            {
                Size = totalLength;
                DownloadProcess = (double)downloadedLength / totalLength;
                DownloadedSizeStr = string.Format("{0}/{1}",
                       SizeProcessor.SizeToFormatted(downloadedLength),
                       SizeProcessor.SizeToFormatted(totalLength));
                Speed = speed;
                DownloadProgressChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Fields are updated before DownloadStateChanged is raised, so handlers see the new state,
        /// path and size.
        /// </summary>
        void onDownloadStateChanged(Downloader sender, DownloaderEventArgs e)
        {
            if (sender != downloader) return;

            DownloadState = e.State;
            if (DownloadState == enumDownloadState.STATE_ERROR)
            {
                // Speed is zeroed so a failed track shows no rate; the URL is reported as failed
                // only when one was set.
                Speed = 0;
                if (!string.IsNullOrEmpty(Url))
                {
                    App.Report.AddDownloadUrl(Url, false);
                }
            }
            else if (DownloadState == enumDownloadState.STATE_COMPLETED)
            {
                // The Downloader's output file may differ from the planned path; FullPath is
                // switched to it before the file is read for size and duration.
                if (e.OutputFile != this.FullPath)
                {
                    FullPath = e.OutputFile;
                    DownloadFileInfoChanged(this, EventArgs.Empty);
                }

                GetInfoFormFile();
                if (!string.IsNullOrEmpty(Url))
                {
                    App.Report.AddDownloadUrl(Url, true);
                }
            }


            DownloadStateChanged(this, EventArgs.Empty);
        }

        /// <summary>
        /// Takes the thumbnail as ImageUrl and the Downloader's output path as FullPath, which also
        /// refreshes the cached file-name parts.
        /// </summary>
        void onDownloadVideoInfoReceived(Downloader sender, DownloaderEventArgs e)
        {
            if (sender == downloader)
            {
                ImageUrl = e.ThumbnailPath;
                FullPath = e.OutputFile;
                DownloadFileInfoChanged(this, EventArgs.Empty);
            }
        }

        void onConvertProgressChanged(Downloader sender, double process)
        {
            if (sender == downloader)
            {
                ConvertProcess = process;
                ConvertProgressChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Reads size and duration from the finished file; any exception is swallowed and the
        /// earlier values stay.
        /// </summary>
        private void GetInfoFormFile()
        {
            try
            {
                var mediaInfo = Zenvitor.AudioConverter.MediaInfo.GetInfo(FullPath);
                if (mediaInfo != null)
                {
                    Size = mediaInfo.Size;
                    Duration = mediaInfo.Duration * 1000;
                }
            }
            catch
            {

            }
        }

        /// <summary>
        /// Returns the configured format if it is MP3 or appears exactly, case included, in
        /// Downloader.OutputFormats. Otherwise it rewrites the setting to MP3 and returns that.
        /// </summary>
        private string GetDownloadFormat()
        {
            if (AppConfig.DownOutputFormat == "MP3")
            {
                return AppConfig.DownOutputFormat;
            }

            var needReSet = true;
            foreach (var formatItem in Downloader.OutputFormats)
            {
                if (formatItem == AppConfig.DownOutputFormat)
                {
                    needReSet = false;
                    break;
                }
            }

            if (needReSet)
            {
                AppConfig.DownOutputFormat = "MP3";
            }

            return AppConfig.DownOutputFormat;
        }

        /// <summary>
        /// Maps the setting Standard, High or Low to the enum; any other value, including empty, is
        /// written back as Standard.
        /// </summary>
        private enumDownloadQuality GetDownloadQuality()
        {
            if (AppConfig.DownOutputQuality == "Standard")
            {
                return enumDownloadQuality.Standard;
            }
            else if (AppConfig.DownOutputQuality == "High")
            {
                return enumDownloadQuality.High;
            }
            else if (AppConfig.DownOutputQuality == "Low")
            {
                return enumDownloadQuality.Low;
            }

            AppConfig.DownOutputQuality = "Standard";
            return enumDownloadQuality.Standard;
        }
    }
}
