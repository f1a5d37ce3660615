/*
 * Keeps one in-memory catalog of recordings, keyed by bare file name, for the files in the
 * RecordRoot isolated-storage folder. On first use each stored file is matched against a settings
 * entry of the same name: a stored AudioFileMetaData rebuilds the AudioFile, otherwise a
 * Default-category AudioFile is made and its length read from the file. Adding and removing
 * recordings goes through here so the catalog and CategoryManager's view lists change together,
 * and the last played name is kept in application settings.
 */
using System;
using System.IO;
using System.IO.IsolatedStorage;
using System.Collections.Generic;
using System.Linq;

namespace AudioRecorder
{
    public class AudioFileFactory
    {
        private const string SETTING_LAST_MEDIA_FILE = "LAST_MEDIA_FILE";
        private const string ROOT_FOLDER = "RecordRoot";

        private static AudioFileFactory _instance = null;
        /// <summary>
        /// Created on the first call and reused afterwards; the constructor creates the folder if
        /// needed and loads the catalog.
        /// </summary>
        public static AudioFileFactory Instance()
        {
            if (_instance == null)
            {
                _instance = new AudioFileFactory();
            }
            return _instance; 
        }

        public Dictionary<string, AudioFile> AudioFileList { get; private set; }

        private AudioFileFactory()
        {
            if (!App._storage.DirectoryExists(ROOT_FOLDER))
            {
                App._storage.CreateDirectory(ROOT_FOLDER);
            }

            AudioFileList = new Dictionary<string, AudioFile>();

            LoadAudioFiles();
        }

        private void LoadAudioFiles()
        {
            // GetFileNames returns names without the folder, so each key matches both the settings
            // key for its metadata and what GetPath expects.
            string[] fileColl = App._storage.GetFileNames(GetPath("*"));

            bool isMetaDataValid = false;
            AudioFileMetaData metadata;

            foreach(string file in fileColl)
            {
                // Reset per file; it ends true when the settings hold nothing usable for this
                // name, either no entry or one that is not AudioFileMetaData.
                isMetaDataValid = false;

                // compare file list with metadata list
                if (App._appSettings.Contains(file))
                {
                    metadata = App._appSettings[file] as AudioFileMetaData;
                    if (metadata != null)
                    {
                        AudioFileList.Add(file, new AudioFile(metadata));
                    }
                    else
                    {
                        isMetaDataValid = true;
                    }
                }
                else
                {
                    isMetaDataValid = true;
                }

                // if audio file does not contain metadata
                // create metadata object to describe it
                if (isMetaDataValid)
                {
                    AudioFile newAf = new AudioFile(file, CategoryManager.CATEGORY_DEFAULT);
                    AudioFileList.Add(file, newAf);

                    // The file is already in the catalog, so one that cannot be opened still
                    // appears, just without its length updated.
                    try
                    {
                        IsolatedStorageFileStream stream = App._storage.OpenFile(GetPath(file), FileMode.Open, FileAccess.Read);
                        newAf.UpdateAudioLength(stream.Length);
                        stream.Close();
                    }
                    catch
                    {
                        // deal with unfinish files
                    }
                }
            }
        }

        public string GetPath(string fileName)
        {
            return Path.Combine(ROOT_FOLDER, fileName);
        }

        public AudioFile GetAudioFile(string fileName)
        {
            AudioFile af = null;
            AudioFileList.TryGetValue(fileName, out af);
            return af;
        }

        /// <summary>
        /// Files recorded while Show All is current go to Default, since Show All is a view over
        /// every category and not a stored one. Dictionary.Add throws if fileName is already a key,
        /// and passing false leaves the new item at the head of each list without resorting.
        /// </summary>
        public AudioFile AddNewAudioFile(string fileName)
        {
            string category = CategoryManager.Instance().GetCurrentCategory();
            if (category.CompareTo(CategoryManager.CATEGORY_ALL) == 0)
            {
                category = CategoryManager.CATEGORY_DEFAULT;
            }
            AudioFile af = new AudioFile(fileName, category);
            AudioFileList.Add(fileName, af);
            CategoryManager.Instance().AddAudioFile(af, false);
            return af;
        }

        /// <summary>
        /// Views are detached first, then the catalog entry, then the file itself through Delete.
        /// </summary>
        public void RemoveAudioFile(AudioFile af)
        {
            CategoryManager.Instance().RemoveAudioFile(af);
            AudioFileList.Remove(af.MetaData.FileName);
            af.Delete();
        }

        /// <summary>
        /// Returns null when no name was saved or the saved name is no longer in the catalog.
        /// </summary>
        public AudioFile GetLastMediaFile()
        {
            if (App._appSettings.Contains(SETTING_LAST_MEDIA_FILE))
            {
                return GetAudioFile(App._appSettings[SETTING_LAST_MEDIA_FILE] as string);
            }
            return null;
        }

        public void UpdateLastMediaFile(string name)
        {
            App._appSettings[SETTING_LAST_MEDIA_FILE] = name;
            App._appSettings.Save();
        }
    }
}
