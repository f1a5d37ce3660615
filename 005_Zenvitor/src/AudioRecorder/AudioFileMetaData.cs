using System.Runtime.Serialization;

namespace AudioRecorder
{
    /// <summary>
    /// Stored in isolated storage settings keyed by file name, so the DataMember fields form the
    /// saved format.
    /// </summary>
    [DataContract]
    public class AudioFileMetaData
    {
        [DataMember]
        public string FileName;
        [DataMember]
        public string TagName;
        [DataMember]
        public long FileTime;
        [DataMember]
        public long Size;   // in KB
        [DataMember]
        public long Duration;   // in ms
        /// <summary>
        /// Field default "Default" keeps records read without a Category element in the default
        /// category.
        /// </summary>
        [DataMember]
        public string Category = "Default";

        public AudioFileMetaData(string name, long lFileTime, long lSize, long lDuration, string category)
        {
            FileName = name;
            TagName = ""; // indicate no tag
            FileTime = lFileTime;
            Duration = lDuration;
            Category = category;
            UpdateFileSize(lSize);
        }
        public void UpdateFileSize(long lSize) // in Bytes
        {
            // Bytes to whole KB, rounded down: 1500 bytes gives 1; 0 bytes stays 0.
            this.Size = lSize / 1024;

            // Any non-empty file below 1024 bytes shows as 1 KB rather than 0.
            if (Size == 0 && lSize > 0) // show at least 1KB
            {
                Size = 1;
            }
        }
    }
    #region V1.1 support code
    /// <summary>
    /// Same fields as AudioFileMetaData without Category, for reading records in the older saved
    /// format.
    /// </summary>
    [DataContract]
    public class AudioFileMetaData11
    {
        // This is in line with AudioFileMetaData
        // except that the Category element is removed.
        // This code used when there is a file metadata type
        // change (across versions), to support app upgrade.
        [DataMember]
        public string FileName;
        [DataMember]
        public string TagName;
        [DataMember]
        public long FileTime;
        [DataMember]
        public long Size;   // in KB
        [DataMember]
        public long Duration;   // in ms

        /// <summary>
        /// The category argument is ignored because this type has no Category field.
        /// </summary>
        public AudioFileMetaData11(string name, long lFileTime, long lSize, long lDuration, string category)
        {
            FileName = name;
            TagName = ""; // indicate no tag
            FileTime = lFileTime;
            Duration = lDuration;
            UpdateFileSize(lSize);
        }
        public void UpdateFileSize(long lSize) // in Bytes
        {
            this.Size = lSize / 1024;

            if (Size == 0 && lSize > 0) // show at least 1KB
            {
                Size = 1;
            }
        }
    }
    #endregion
}
