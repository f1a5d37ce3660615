/*
 * Limits music identification to registered users or to three trial uses, as counted by
 * AudioIdentify, and shows the trial warning through the main form. CanIdentify gates
 * IdentifyMusicFile, which returns null when the gate is closed or the file does not exist.
 */
using System.Windows.Forms;
using System.IO;
using Zenvitor.Utils.ID3;
using Zenvitor.CommUtilities;
using Zenvitor.MusicDownloader;
using Zenvitor.AudioIdentify;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.AudioRecorder.Controls;

namespace Zenvitor.AudioRecorder.Processors
{
    public static class MusicIdentifyProcessor
    {
        private static readonly int MaxTrialTimes = 3;

        public static bool CanIdentify
        {
            get { return RegisterMgr.IsRegistered || TrialLeftTimes > 0; }
        }

        public static int TrialLeftTimes
        {
            get
            {
                // Clamped at zero, so 5 identifications give 0 rather than -2.
                int leftTimes = MaxTrialTimes - AudioIdentify.AudioIdentify.IdentifiedCount();
                if (leftTimes >= 0)
                {
                    return leftTimes;
                }
                else
                {
                    return 0;
                }
            }
        }

        /// <summary>
        /// Identify music file, return music info
        /// </summary>
        /// <param name="filePath"></param>
        /// <param name="callerForm"></param>
        /// <returns>null if no music info find</returns>
        public static ID3Tag IdentifyMusicFile(string filePath, Form callerForm = null)
        {
            if (CanIdentify && File.Exists(filePath))
            {
                return AudioIdentify.AudioIdentify.GetTag(filePath, true);
            }
            return null;
        }

        public static bool WarnTrial(Form callerForm)
        {
            if (RegisterMgr.IsRegistered)
            {
                return true;
            }

            bool ret = false;
            // ret starts false and is replaced by the dialog result when
            // AudioRecorderForm.Instance runs the callback. The last argument tells the dialog
            // whether the trial is used up.
            SafeCallback safeCallback = () =>
            {
                ret = TrialReminderForm.WarnTrial(callerForm, true, 2, TrialLeftTimes <= 0);
            };
            AudioRecorderForm.Instance.SafeInvokeCallback(safeCallback);
            return ret;
        }
    }
}
