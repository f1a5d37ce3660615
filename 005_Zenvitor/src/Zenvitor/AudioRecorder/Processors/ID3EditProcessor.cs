/*
 * Builds, once, the open-file filter for audio files whose tags can be edited, and shows open-file
 * dialogs for audio and image files. The static constructor turns Tag.SupportedAudioFormats into a
 * filter made of a label from Lang followed by, for mp3 and wav, "(*.mp3;*.wav)|*.mp3;*.wav". It
 * falls back to mp3 alone when the list is null or empty. Both browse methods return the chosen
 * path, or an empty string when the dialog is cancelled.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Zenvitor.Utils.ID3;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Processors
{
    public static class ID3EditProcessor
    {
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(ID3EditProcessor));
        private static string id3SupportedFilesFilter = "";
        private static List<string> supportedFormats = new List<string>();

        static ID3EditProcessor()
        {
            // The label is read when the class is first used and is not refreshed afterwards.
            string filter = Lang.Get("AllSupportedFormats", false);

            string[] supportedArray = Tag.SupportedAudioFormats;
            if (supportedArray == null || supportedArray.Length == 0)
            {
                log.Warn("ID3 tag supported format is null or empty, using mp3.");
                filter += "(*.mp3)|*.mp3";
                supportedFormats.Add("mp3");
            }
            else
            {
                string formatString = "";
                // Formats are lower-cased and joined with ';' with no trailing separator. The same
                // lower-case names also fill supportedFormats.
                for (int i = 0; i < supportedArray.Length; i++)
                {
                    string format = supportedArray[i].ToLower();
                    formatString += "*." + format;
                    if (i != supportedArray.Length - 1)
                    {
                        formatString += ";";
                    }
                    supportedFormats.Add(format);
                }
                filter += "(" + formatString + ")|" + formatString;
            }
            id3SupportedFilesFilter = filter;
        }

        /// <summary>
        /// Is the format supported by the ID3 editor
        /// </summary>
        /// <param name="format"></param>
        /// <returns></returns>
        public static bool IsSupportedFormat(string format)
        {
            if (string.IsNullOrEmpty(format) || id3SupportedFilesFilter == null)
            {
                return false;
            }
            // Matches by looking up the lower-cased format, without a leading '.', in supportedFormats,
            // so "mp3" and "MP3" both match.
            return supportedFormats.Contains(format.ToLower().TrimStart('.'));
        }

        /// <summary>
        /// Show OpenFileDialog to open a audio file
        /// </summary>
        public static string BrowseAudioFile(Form callerForm)
        {
            // The using block disposes the dialog on every path. callerForm becomes the dialog's
            // owner, so the dialog stays modal to that window.
            using (OpenFileDialog openFileDialog = new OpenFileDialog())
            {
                openFileDialog.Multiselect = false;
                openFileDialog.Filter = id3SupportedFilesFilter;
                if (openFileDialog.ShowDialog(callerForm) == DialogResult.OK)
                {
                    return openFileDialog.FileName;
                }
            }
            return "";
        }

        /// <summary>
        /// Show OpenFileDialog to choose audio files; empty when cancelled
        /// </summary>
        public static string[] BrowseAudioFiles(Form callerForm)
        {
            using (OpenFileDialog openFileDialog = new OpenFileDialog())
            {
                openFileDialog.Multiselect = true;
                openFileDialog.Filter = id3SupportedFilesFilter;
                if (openFileDialog.ShowDialog(callerForm) == DialogResult.OK)
                {
                    return openFileDialog.FileNames;
                }
            }
            return new string[0];
        }

        /// <summary>
        /// Show OpenFileDialog to open a image file
        /// </summary>
        public static string BrowseImageFile(Form callerForm)
        {
            using (OpenFileDialog openFileDialog = new OpenFileDialog())
            {
                openFileDialog.Multiselect = false;
                openFileDialog.Filter = Lang.Get("AllSupportedFormats", false) + "(*.jpg;*.jpeg;*.jpe;*.png;*.bmp;*.gif;*.tiff;*.tif;*.ico)|*.jpg;*.jpeg;*.jpe;*.png;*.bmp;*.gif;*.tiff;*.tif;*.ico";
                if (openFileDialog.ShowDialog(callerForm) == DialogResult.OK)
                {
                    return openFileDialog.FileName;
                }
            }
            return "";
        }
    }
}
