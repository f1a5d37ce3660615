/*
 * Keeps tracks in an ordered list, plus a dictionary that maps each track ID to its position in
 * that list. Every access goes through one lock. Appending adds a single index entry, but
 * inserting, removing or renaming a track shifts or re-keys positions, so the whole index is
 * rebuilt from the list. The most recent ID lookup is cached and then cleared on each rebuild.
 */
using System;
using System.Collections.Generic;
using System.Linq;


namespace Zenvitor.AudioRecorder.Data
{
    public class TrackList
    {
        /// <summary>
        /// Cache of the last successful ID lookup, reset to an empty ID and -1 whenever the index
        /// is rebuilt.
        /// </summary>
        private string lastQueryId = "";
        private int lastQueryIndex = -1;
        private object mutex = new object();
        /// <summary>
        /// Maps a track ID to its position in data, and must match data after every change made
        /// under the lock.
        /// </summary>
        private Dictionary<string, int> index = new Dictionary<string, int>();
        private List<ITrack> data = new List<ITrack>();

        public string Title { get; set; }

        public bool IsPreset { get; set; }

        public int Count
        {
            get
            {
                lock (mutex)
                {
                    return data.Count;
                }
            }
        }

        public bool HasTrack(string id)
        {           
            if (string.IsNullOrEmpty(id))
                return false;
            lock (mutex)
            {
                return index.ContainsKey(id);
            }
        }

        public ITrack GetTrack(string id)
        {
            if (string.IsNullOrEmpty(id))
                return null;
            // The position is looked up and the list is read under one lock, and the bounds
            // check guards against a position past the end of the list.
            lock (mutex)
            {
                int i = GetTrackIndex(id);
                if (i < 0)
                {
                    return null;
                }
                if(i < data.Count)
                    return data[i];
            }
            return null;
        }

        public ITrack GetTrack(int i)
        {
            if (i < 0)
                return null;
            lock (mutex)
            {
                return (i < data.Count) ? data[i] : null;
            }
        }

        /// <summary>
        /// Never returns null, and a null or empty ID or no matches gives an empty array. Track
        /// instances always report an empty related ID, so they never match.
        /// </summary>
        public ITrack[] GetTracksByRelatedObjID(string id)
        {
            ITrack[] result = new ITrack[0];
            if (string.IsNullOrEmpty(id))
            {
                return result;
            }
            List<ITrack> temp = new List<ITrack>();
            lock (mutex)
            {
                foreach (ITrack track in data)
                {
                    if (track != null && track.RelatedObjectID == id)
                    {
                        temp.Add(track);
                    }
                }
            }
            if (temp.Count > 0)
            {
                return temp.ToArray();
            }
            return result;
        }

        public int GetTrackIndex(string id)
        {
            if (string.IsNullOrEmpty(id))
                return -1;
            // A repeated lookup of the same ID returns the cached position without touching the
            // dictionary.
            lock (mutex)
            {
                if (id == lastQueryId)
                {
                    return lastQueryIndex; 
                }
                if(index.ContainsKey(id))
                {
                    lastQueryId = id;
                    lastQueryIndex = index[id];
                    return lastQueryIndex;
                }
            }
            return -1;
        }

        public bool AddTrack(ITrack track)
        {
            if (track != null)
            {
                lock (mutex)
                {
                    if (!index.ContainsKey(track.ID))
                    {
                        // Appending puts the track at the last position, so a single entry is
                        // enough and no rebuild is needed. A duplicate ID is rejected and returns
                        // false.
                        data.Add(track);
                        track.IDChanged += OnChildrenTrackIDChanged;                        
                        index.Add(track.ID, data.Count - 1);
                        return true;
                    }
                }
            }
            return false;
        }

        public bool InsertTrack(int i, ITrack track)
        {
            if (track == null || i < 0)
                return false;
            
            lock (mutex)
            {
                // An index equal to Count is allowed and appends the track. Every later track
                // shifts one position, so the index is rebuilt.
                if (!index.ContainsKey(track.ID) && i <= data.Count)
                {
                    data.Insert(i, track);
                    track.IDChanged += OnChildrenTrackIDChanged;
                    RefreshIndex();
                    return true;
                }
            }
            return false;
        }

        public void Remove(ITrack track)
        {
            if (track == null)
                return;
            // An unknown track gives -1, which RemoveAt ignores through its bounds check.
            lock (mutex)
            {
                RemoveAt(GetTrackIndex(track.ID));
            }
        }

        public void RemoveAt(int i)
        {
            lock (mutex)
            {
                if (i >= 0 && i < data.Count)
                {
                    if (data[i] != null)
                    {
                        // The handler is unsubscribed so that a removed track's later renames no
                        // longer rebuild this list's index.
                        data[i].IDChanged -= OnChildrenTrackIDChanged;
                    }
                    data.RemoveAt(i);
                    RefreshIndex();
                }
            }
        }

        /// <summary>
        /// Callers must hold the mutex. Null entries get no key. For example, after removing A from
        /// [A, B, C], B maps to 0 and C maps to 1.
        /// </summary>
        private void RefreshIndex()
        {
            index.Clear();
            for (int i = 0; i < data.Count; ++i)
            {
                if (data[i] != null)
                {
                    index.Add(data[i].ID, i);
                }
            }
            lastQueryId = "";
            lastQueryIndex = -1;
        }

        /// <summary>
        /// A child's ID has changed, for example through Track.Rename changing its path, so its old
        /// key is stale and the index is rebuilt.
        /// </summary>
        private void OnChildrenTrackIDChanged(object sender, EventArgs args)
        {
            lock (mutex)
            {
                RefreshIndex();
            }
        }
    }
}
