/*
 * Creates, loads, deletes and resizes one recording. Its metadata is stored in the application
 * settings under the file name, and its view model is built from this object for list binding.
 * UpdateAudioLength turns a byte count into a size and duration, raises a notification through the
 * view model, and saves the settings.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace AudioRecorder
{
    public class AudioFile
    {
        public AudioFileMetaData MetaData { get; private set; }

        public AudioFileViewModel ViewItem { get; private set; }

        public AudioFile(String fileName, string category)
        {
            // A new file starts with a size of 1 byte, which UpdateFileSize turns into 1 KB. The
            // duration starts at 0.
            MetaData = new AudioFileMetaData(fileName, DateTime.Now.ToFileTime(), 1, 0, category);
            this.ViewItem = new AudioFileViewModel(this);

            // Removing the key first lets Add replace an entry with the same file name instead of
            // throwing on a duplicate key.
            App._appSettings.Remove(fileName);
            App._appSettings.Add(fileName, MetaData);
            App._appSettings.Save();
        }
        public AudioFile(AudioFileMetaData metaData)
        {
            MetaData = metaData;
            ViewItem = new AudioFileViewModel(this);
        }

        public void Delete()
        {
            if (App._storage.FileExists(AudioFileFactory.Instance().GetPath(MetaData.FileName)))
            {
                App._storage.DeleteFile(AudioFileFactory.Instance().GetPath(MetaData.FileName));
            }
            if (App._appSettings.Contains(MetaData.FileName))
            {
                App._appSettings.Remove(MetaData.FileName);
            }
            App._appSettings.Save();
        }
        public void UpdateAudioLength(long fileSize)
        {
            MetaData.UpdateFileSize(fileSize);

            // Integer arithmetic: with SampleSize S, a file of 44 + 3S bytes gives (3S * 200) / S
            // = 600.
            MetaData.Duration = (fileSize - 44) * 200 / Recorder.Instance().SampleSize;
            if (MetaData.Duration < 0) // to protect against recording which is < 200ms in length
            {
                MetaData.Duration = 0;
            }

            ViewItem.FileSizeChanged();

            // For files made by the first constructor, the stored settings entry is this same
            // MetaData object, so Save writes the new size and duration.
            App._appSettings.Save();
        }
    }
}
