/*
 * Models one audio file on disk and can rename that file. A track can be built from a playlist
 * entry, from media info, from a download or from a bare path, and every constructor chains to the
 * path constructor. Its ID is its full path, so renaming changes the ID. When that happens,
 * IDChanged fires so that any TrackList holding the track can rebuild its index. Duration is kept
 * in milliseconds, and the Duration and Size setters refresh their display strings only when the
 * value actually changes.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Zenvitor.AudioConverter;
using Zenvitor.Utils.ID3;
using Zenvitor.AudioLibrary;
using Zenvitor.AudioRecorder.Processors;
using log4net;
using Zenvitor.CommUtilities;


namespace Zenvitor.AudioRecorder.Data
{
    public class Track : FileRelatedObject, ITrack, IPlayItem
    {
        private static ILog slog = LogManager.GetLogger("S_Track");
        private long duration;
        private long size;

        /// <summary>
        /// Returns an empty list rather than null when the playlist yields nothing, and skips null
        /// entries in the array.
        /// </summary>
        public static List<Track> LoadFromLibPlaylist(string playlistName)
        {
            List<Track> list = new List<Track>();
            AudioInfo[] tracksInPlaylist = Library.GetFilesFromPlaylist(playlistName);
            if (tracksInPlaylist != null)
            {
                foreach (AudioInfo info in tracksInPlaylist)
                {
                    if (info != null)
                    {
                        list.Add(new Track(info));
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// The file is moved on disk first and the in-memory path is updated only after the move
        /// succeeds. A failed move therefore leaves the track pointing at the file that still
        /// exists. The method only ever sets targetFileExist to true, so the caller must start it
        /// as false.
        /// </summary>
        public static bool RenameTrack(Track track, string newFileName, ref bool targetFileExist)
        {
            if (track == null || string.IsNullOrEmpty(newFileName))
            {
                return false;
            }
            // An unchanged name counts as success without touching the disk or targetFileExist.
            if (track.FileName == newFileName)
            {
                //do not have to change.
                return true;
            }
            slog.InfoFormat("Renaming track, {0}, {1}.", track.FullPath, newFileName);
            // The new name is kept in the same directory as the old one, so this renames the file
            // but never moves it elsewhere.
            string newFullPath = Path.Combine(track.Directory, newFileName);
            if (File.Exists(newFullPath))
            {
                targetFileExist = true;
                slog.ErrorFormat("Failed to rename {0} to {1}, file exists.", track.FullPath, newFileName);
                return false;
            }
            try
            {
                FileInfo lib = new FileInfo(track.FullPath);
                lib.MoveTo(newFullPath);
            }
            catch (Exception ex)
            {
                slog.ErrorFormat("Failed to rename {0} to {1}, {2}.", track.FullPath, newFileName, ex.Message);
                return false;
            }
            // This changes the track's ID and raises IDChanged, which lets any TrackList holding
            // it re-key its index.
            track.Rename(newFileName);
            return true;
        }
        
        public string ID
        {
            get
            {
                return FullPath;
            }
        }

        public string RelatedObjectID
        {
            get
            {
                return "";
            }
        }
        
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
                    // The stored value is in milliseconds, so the formatter gets whole seconds.
                    // For example, 185000 becomes 185.
                    DurationStr = TimeProcessor.SecondToFormattedTime(duration / 1000);
                }
            }
        }

        public string DurationStr { get; private set; }
        
        public long Size
        {
            get
            {
                return size;
            }
            set
            {
                if (size != value)
                {
                    size = value;
                    SizeStr = SizeProcessor.SizeToFormatted(size);
                }
            }
        }

        public string SizeStr { get; private set; }
        
        public string DateAdded { get; set; }

        public bool CreateByDownload { get; private set; }

        public string ImageUrl { get; private set; }

        public string Artist { get; set; }

        public string Album { get; set; }

        public string Year { get; set; }

        public TrackStatus Status { get; set; }

        public bool CanIdentify { get; set; }

        public bool CanOperate { get; set; }

        public string StatusStr
        {
            get
            {
                // None and Done both show as an empty string, and any value not listed falls back
                // to the enum's name.
                switch (Status)
                {
                    case TrackStatus.Failed:
                        return Lang.Get("Failed", false);
                    case TrackStatus.Identifying:
                        return Lang.Get("Identifying", false);
                    case TrackStatus.None:
                        return "";
                    case TrackStatus.Paused:
                        return Lang.Get("RecordStatusPaused", false);
                    case TrackStatus.Recording:
                        return Lang.Get("RecordStatusRecording", false);
                    case TrackStatus.Done:
                        return "";
                    default:
                        return Status.ToString();
                }
            }
        }

        public ID3Tag ID3
        {
            get;
            set;
        }

        /// <summary>
        /// Starting with an empty delegate means Invoke in Rename always has a target, even when
        /// nobody has subscribed.
        /// </summary>
        private event EventHandler idChanged = delegate { };
        public event EventHandler IDChanged
        {
            add
            {
                idChanged += value;
            }
            remove
            {
                idChanged -= value;
            }
        }

        public bool FileExists
        {
            get
            {
                // This checks the disk on every read, so the result can change between calls.
                return File.Exists(this.FullPath);
            }
        }
    
        public Track(string fullPath): base()
        {
            this.FullPath = fullPath;
            // Every other constructor chains here, so all tracks start out both identifiable and
            // operable.
            CanIdentify = true;
            CanOperate = true;
        }


        public Track(AudioInfo info) : this(info.FileName)
        {
            // AudioInfo gives whole seconds, which are scaled to the milliseconds that Duration
            // stores. For example, 185 becomes 185000.
            Duration = info.Duration * 1000;
            Size = info.Size;
            DateAdded = info.CreatTime;
            ID3 = info.Tag;
            if (info.Tag != null)
            {
                // A year of 0 becomes an empty string, and missing artist or album become empty
                // too. When there is no tag at all, these fields stay unset.
                Year = info.Tag.Year != 0 ? info.Tag.Year.ToString() : "";
                Artist = info.Tag.AlbumArtist != null ? info.Tag.AlbumArtist : "";
                Album = info.Tag.Album != null ? info.Tag.Album : "";
            }
        }

        public Track(MediaInfo info) : this(info.FileName)
        {
            Duration = info.Duration * 1000;
            Size = info.Size;
        }

        /// <summary>
        /// The download's duration is copied without scaling, so it is taken to be in milliseconds
        /// already. This is the only constructor that marks a track as created by download, and it
        /// stamps the current date in short, culture-dependent form.
        /// </summary>
        public Track(DownTrack dtrack) : this(dtrack.FullPath)
        {
            Duration = dtrack.Duration;
            Size = dtrack.Size;
            DateAdded = DateTime.Now.ToShortDateString();
            CreateByDownload = true;
            ImageUrl = dtrack.ImageUrl;
        }

        public void Rename(string newFileName)
        {
            if (string.IsNullOrEmpty(newFileName) || newFileName == FileName)
            {
                return;
            }
            // The old path is kept so that if building the new path or an IDChanged handler
            // throws, the track reverts to its old ID. Handlers that ran before the exception have
            // already seen the new ID.
            string oldPath = FullPath;           
            try
            {
                FullPath = Path.Combine(Directory, newFileName);
                idChanged.Invoke(this, EventArgs.Empty);
            }
            catch
            {
                FullPath = oldPath;
            }
        }

        /// <summary>
        /// Any exception is swallowed, so a failure partway through can leave size and duration
        /// updated but tag fields unchanged.
        /// </summary>
        public void GetInfoFormFile(bool getId3)
        {
            try
            {
                MediaInfo info = MediaInfo.GetInfo(FullPath);
                if (info != null)
                {
                    this.Size = info.Size;
                    Duration = info.Duration * 1000;
                }
                if (getId3)
                {
                    // Unlike the AudioInfo constructor, this copies artist and album as the tag
                    // gives them, which may be null.
                    ID3 = Tag.GetTag(FullPath, false);
                    if (ID3 != null)
                    {
                        Artist = ID3.AlbumArtist;
                        Album = ID3.Album;
                        Year = ID3.Year != 0 ? ID3.Year.ToString() : "";
                    }
                }
            }
            catch
            {
            }
        }
    }
}
