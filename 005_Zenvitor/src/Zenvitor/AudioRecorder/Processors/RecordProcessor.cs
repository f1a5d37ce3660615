/*
 * Starts, stops, pauses and resumes a single recording through the static Rec API, and mirrors its
 * state in IsRecording and RecordingFile. Start(Form) first passes the trial reminder and checks
 * the output folder. Start(Record) then refuses a second recording, configures Rec.Options through
 * SetRecOptions (output path first, then device and split settings, then stop limits) and calls
 * Rec.Start. The static constructor subscribes to Rec's start, stop and error events, and their
 * handlers keep the two properties in step when a recording ends on its own. For unregistered
 * copies, SetRecStopType always forces a StopAfter limit of at most 180000.
 */
using System;
using System.IO;

using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Recording;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.CommUtilities;

using log4net;
using Zenvitor.RecordAudio;
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.Processors
{
    /// <summary>
    /// Record processor
    /// </summary>
    public static class RecordProcessor
    {
        private static ILog log;

        /// <summary>
        /// If record running
        /// </summary>
        public static bool IsRecording { get; private set; } 

        /// <summary>
        /// Recording file be writting to, null if recording stopped
        /// </summary>
        public static string RecordingFile { get; private set; }  

        /// <summary>
        /// playlist recording to, if null then output to OutputPath
        /// </summary>
        public static DataGridViewPlayList RecordingPlaylist { get; set; }

        /// <summary>
        /// Runs once before the class is first used, so the Rec handlers are attached exactly once
        /// per process.
        /// </summary>
        static RecordProcessor()
        {
            log = LogManager.GetLogger(typeof(RecordProcessor));
            
            // bind rec event
            Rec.onStart += new Rec.onStartEventHandler(OnRecStart);
            Rec.onStopped += new Rec.onStoppedEventHandler(OnRecStopped);
            Rec.onError += new Rec.onErrorEventHandler(OnRecError);
        }

        #region start/stop/pause/resume

        /// <summary>
        /// Start record which output dir is using default record extract
        /// </summary>
        /// <returns>True  Success, False  failed, for record is running or another file or resume playback</returns>
        public static bool Start(Form callerForm = null)
        {
            // warn trial
            if (!WarnTrial(callerForm))
            {
                log.WarnFormat("Warning trial before recording not passed.");
                return false;
            }

            // The folder is checked before SetRecOutput runs. On failure the user gets an error
            // box and the options form opens on the record tab, and nothing is started.
            if (!Directory.Exists(AppConfig.RecOutputDir))
            {
                log.ErrorFormat("Rec output dir not exist, {0}.", AppConfig.RecOutputDir);

                MessageBoxForm.Show(callerForm, string.Format("{0}\n{1}", Lang.Get("OutputDirNotExists", false), AppConfig.RecOutputDir), Lang.Get("Error", false), MessageBoxButtons.OK, MessageBoxIcon.Error);

                OptionsForm.ShowForm(callerForm, OptionsForm.ShowTab.Record);

                return false;
            }

            // Only FileFormat is set, so OutputFile is left for SetRecOutput to choose.
            return Start(new Record() { FileFormat = AppConfig.RecAudioFormat });
        }

        /// <summary>
        /// Start record, won't give feedback
        /// </summary>
        public static void Start2()
        {
            // The cast picks the Form overload, because a bare null would match both Start
            // overloads. The result is discarded.
            Start((Form)null);
        }

        /// <summary>
        /// Start record
        /// </summary>
        /// <param name="record">record options, if null default options will be used</param>
        /// <returns>True for success, False for failed, for record is running or another file or resume playback</returns>
        public static bool Start(Record record)
        {
            if(record == null)
            {
                return false;
            }

            // check if can start
            if (IsRecording) // attention: for root branch of program, you should also warn user somewhere
            {
                // OnRecStopped clears IsRecording, so a recording that ended by itself no longer
                // blocks a new start once that event has run.
                log.Info("A recording is running, can't start another.");
                return false;
            }

            try
            {
                // set api options
                if (!SetRecOptions(record))
                {
                    // Also reached when the user cancels the save dialog.
                    log.Info("Failed to set rec options.");
                    return false;
                }

                // start & check results
                enumErrorCode errCode = Rec.Start();
                if (errCode == enumErrorCode.NoneError)
                {
                    // Set here at once rather than waiting for OnRecStart, so a second Start
                    // before that event arrives is refused.
                    IsRecording = true;
                    return true;
                }                

                log.ErrorFormat("Failed to start recording, {0}.", errCode.ToString());
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Error in starting recording, {0}.", ex.Message);
            }

            return false;
        }

        /// <summary>
        /// Stop record
        /// </summary>
        public static void Stop()
        {
            // check if can stop
            if (!IsRecording)
            {
                return;
            }

            // Covers the case where Rec has stopped on its own but OnRecStopped has not yet
            // cleared the flag: the local state is reset, and Rec.Stop is still called afterwards.
            if (Rec.Status == enumRecState.Stopped && IsRecording)
            {
                // this will occured when record stop by it self
                log.Warn("Rec is stopped but recording.");
               
                // reset
                RecordingFile = ""; 
                IsRecording = false;
            }

            // Errors are only logged. On this path IsRecording is cleared later by OnRecStopped,
            // not here.
            try
            {
                // stop record
                Rec.Stop(false);
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Failed to stop recording, {0}.", ex.Message);
            }
        }

        /// <summary>
        /// Pause record
        /// </summary>
        public static void Pause()
        {
            // Neither Pause nor Resume checks IsRecording; each passes straight to Rec and logs
            // any exception.
            try
            {
                // pause record
                Rec.Pause();
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Failed to pause recording, {0}.", ex.Message);
            }
        }

        /// <summary>
        /// Resume record
        /// </summary>
        public static void Resume()
        {
            try
            {
                // resume record
                Rec.Resume();
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Failed to resume recording, {0}.", ex.Message);
            }
        }

        /// <summary>
        /// Pause or resume record
        /// </summary>
        public static void PauseOrResume()
        {
            // Toggles on Rec.Status: recording pauses, paused resumes, and any other status does
            // nothing. Nothing happens at all when no recording is running.
            if (IsRecording)
            {
                if (Rec.Status == enumRecState.Rec)
                {
                    Pause();
                }
                else if (Rec.Status == enumRecState.Paused)
                {
                    Resume();
                }
            }
        }

        #endregion

        #region inner process

        /// <summary>
        /// Sets the output path first, so a cancelled save dialog ends the setup before any other
        /// option is written.
        /// </summary>
        private static bool SetRecOptions(Record record)
        {
            // 1., set output path
            bool canceled = false;
            // The only caller, Start(Record), never passes null, but a null record would pass an
            // empty path, which makes SetRecOutput generate one.
            if (!SetRecOutput(record != null ? record.OutputFile : "", ref canceled))
            {
                // canceled only changes the log message; both failure cases return false.
                if (canceled)
                {
                    log.Warn("Rec output canceled form manaul setting.");
                }

                return false;
            }

            // 2. set other options
            try
            {
                Rec.Options.PlaySoundTip = AppConfig.RecBeepOnStart;
                Rec.Options.AudioSystemDevice = RecordEnv.UsingSystemSoundDevice;
                Rec.Options.AudioMicrophoneDevice = RecordEnv.UsingMicrophoneDevice;
                Rec.Options.AudioQuality = RecordEnv.UsingAudioQuality;
                Rec.Options.AudioInput = RecordEnv.UsingAudioInput;

                Rec.Options.AudioFormat = (record == null ? RecordEnv.UsingAudioFormat : record.FileFormat);

                // These stop settings are overwritten by SetRecStopType below.
                Rec.Options.StopType = (record == null ? enumRecStopType.NoStop : record.StopType);
                Rec.Options.StopForDuration = (record == null ? long.MaxValue : record.StopDuration);

                // new added
                Rec.Options.AudioEnableSkipSilence = AppConfig.RecSkipSilence;

                Rec.Options.AudioEnableAutoSplitByInterval = AppConfig.RecAutoSplitByInterval;
                Rec.Options.AudioAutoSplitInterval = AppConfig.RecAutoSplitInterval;

                Rec.Options.AudioEnableAutoSplitBySilence = AppConfig.RecAutoSplitBySilence;
                Rec.Options.AudioAutoSplitSilence = AppConfig.RecAutoSplitSilence;

                Rec.Options.AudioEnableDeleteSmallFile = AppConfig.RecDeleteSmallFile;
                Rec.Options.AudioDeleteSamllFileSeconds = AppConfig.RecDeleteSmallFileSeconds;

                // Must stay after the stop settings above, so the registration rule has the final
                // say on StopType and StopForDuration.
                SetRecStopType(record);

                return true;
            }
            catch(Exception ex)
            {
                log.ErrorFormat("Error in setting rec options, {0}.", ex.Message);
            }

            return false;
        }

        /// <summary>
        /// Set stop type
        /// </summary>
        private static void SetRecStopType(Record record)
        {
            // read stop type from register
            bool isReg = RegisterMgr.IsRegistered;

            // read stop type from passed in, since appconfig is variable, we can't read it
            if (record != null)
            {
                // For a registered copy, the record's own stop settings pass through unchanged.
                if (isReg)
                {
                    Rec.Options.StopType = record.StopType;
                    Rec.Options.StopForDuration = record.StopDuration;
                }
                else // reset it by register
                {
                    // For an unregistered copy, the stop type is always StopAfter and the duration
                    // is capped at 180000. Example: 300000 becomes 180000, while 60000 stays
                    // 60000.
                    Rec.Options.StopType = enumRecStopType.StopAfter;
                    Rec.Options.StopForDuration = record.StopDuration < 180000 ? record.StopDuration : 180000;
                }

                return;
            }

            // reset it by register
            Rec.Options.StopType = isReg ? enumRecStopType.NoStop : enumRecStopType.StopAfter;
            // With no record, a registered copy gets NoStop with long.MaxValue, and an
            // unregistered copy stops after 180000.
            Rec.Options.StopForDuration = isReg ? long.MaxValue : 180000;
        }

        #endregion


        #region event fire

        /// <summary>
        /// When recording started
        /// </summary>
        /// <param name="outputFile">Output file</param>
        private static void OnRecStart(string outputFile)
        {
            // Confirms the flag set in Start and records the file name that Rec actually used.
            IsRecording = true;
            RecordingFile = outputFile;
        }

        /// <summary>
        /// When recording errored
        /// </summary>
        /// <param name="erroCode">Error code</param>
        /// <param name="message">Error message</param>
        private static void OnRecError(enumErrorCode erroCode, string message)
        {
            // Only the file name is cleared; IsRecording keeps its value.
            RecordingFile = "";

            log.ErrorFormat("Rec errored, {0}, {1}.", erroCode.ToString(), message);
        }

        /// <summary>
        /// When recording stopped
        /// </summary>
        /// <param name="stopType">Stop type</param>
        /// <param name="outputFile">Output file</param>
        /// <param name="fileDeleted">If file is deleted</param>
        /// <param name="duration">Record duration</param>
        /// <param name="size">File size</param>
        private static void OnRecStopped(enumRecStopType stopType, string outputFile, bool fileDeleted, long duration, long size)
        {
            RecordingFile = ""; // reset
            // Runs on every stop, including a time-limited one, so IsRecording becomes false and
            // Start can run again.
            IsRecording = false;

            log.InfoFormat("Rec stopped, type: {0}, file: {1}, deleted: {2}.", stopType.ToString(), outputFile, fileDeleted.ToString());

            // With a playlist to record to, the new file joins the library's recorded playlist.
            if (RecordingPlaylist != null && !fileDeleted && File.Exists(outputFile))
            {
                Zenvitor.AudioLibrary.Library.AppendFiles(new string[] { outputFile });
            }
        }

        #endregion

        #region inner recording output

        /// <summary>
        /// Set rec output according to rec output actured options
        /// </summary>
        /// <param name="specifiedFilePath">file path specified by user, check existance and set it</param>
        /// <param name="canceled">if user canceled manual set file</param>
        private static bool SetRecOutput(string specifiedFilePath, ref bool canceled)
        {
            // 1. choosing outputfile
            if (string.IsNullOrEmpty(specifiedFilePath))
            {
                // With no path given, the name comes either from the date-time rule inside
                // RecOutputDir or from a save dialog.
                try
                {
                    // auto generate
                    if (AppConfig.RecAutoOutputFile)
                    {
                        // The extension is the configured format in lower case, for example MP3
                        // gives ".mp3".
                        string fn = string.Format("{0}.{1}", FileNameProcessor.GenerateFileName(FileNameRule.Datetime), AppConfig.RecAudioFormat.ToLower());
                        specifiedFilePath = Path.Combine(AppConfig.RecOutputDir, fn);
                    }
                    else
                    {
                        specifiedFilePath = GetManualChoosedFileName(AppConfig.RecAudioFormat, ref canceled);
                    }
                }
                catch (Exception ex)
                {
                    log.ErrorFormat("Error in setting rec output files, {0}.", ex.Message);

                    return false;
                }
            }

            // A cancelled dialog returns an empty string, which ends here with false.
            if (string.IsNullOrEmpty(specifiedFilePath))
            {
                return false;
            }

            // 2. outfile should be OK, then apply it
            string outputDir, outputFileName;
            FileDirectoryProcessor.GetFileDirAndName(specifiedFilePath, out outputDir, out outputFileName);
            // If the chosen folder is missing, only the file name is kept and placed in the
            // default recording folder.
            if (Directory.Exists(outputDir))
            {
                Rec.Options.OutputFile = specifiedFilePath;

                return true;
            }
            log.WarnFormat("Directory of specified output path not exists, try using default, {0}.", specifiedFilePath);

            // try default
            try
            {
                // The default folder's existence is not checked here.
                Rec.Options.OutputFile = Path.Combine(FileDirectoryProcessor.DefaultRecordingOutputDir, outputFileName);

                return true;
            }
            catch (Exception ex1)
            {
                log.ErrorFormat("Failed to set output path for default, {0}.", ex1.Message);
            }

            return false;
        }

        /// <summary>
        /// Get manual choosed file name to save
        /// </summary>
        /// <param name="format">Output format</param>
        /// <param name="canceled">is user canceled</param>
        /// <returns>Full path</returns>
        public static string GetManualChoosedFileName(string format, ref bool canceled)
        {
            using (SaveFileDialog saveFileDialog = new SaveFileDialog())
            {
                // configuration
                saveFileDialog.RestoreDirectory = true;
                // OverwritePrompt asks before replacing an existing file. With CheckPathExists
                // off, any typed path gets through, and SetRecOutput checks the folder afterwards.
                saveFileDialog.OverwritePrompt = true;
                saveFileDialog.CheckPathExists = false;
                saveFileDialog.AddExtension = true;

                saveFileDialog.FileName = FileNameProcessor.GenerateFileName(FileNameRule.Datetime);
                // Example: format WAV gives "WAV|*.wav". A null or empty format falls back to
                // "MP3|*.mp3".
                saveFileDialog.Filter = (string.IsNullOrEmpty(format)) ? "MP3|*.mp3" : String.Format("{0}|*.{1}", format, format.ToLower());

                // show dialog to save, if ok, set file path to the api
                if (saveFileDialog.ShowDialog() == DialogResult.OK)
                {
                    canceled = false;

                    return saveFileDialog.FileName;
                }
                else
                {
                    // Any result other than OK counts as a cancel and yields an empty path.
                    canceled = true;

                    return "";
                }
            }
        }

        #endregion


        #region Trial process

        /// <summary>
        /// Warn trial work
        /// </summary>
        /// <param name="callerForm">ownership form of warning form</param>
        private static bool WarnTrial(Form callerForm)
        {
            // Registered copies skip the reminder.
            if (RegisterMgr.IsRegistered)
            {
                return true;
            }

            bool ret = false;
            // ret stays false unless the callback has already run by the time SafeInvokeCallback
            // returns.
            SafeCallback callback = delegate ()
            {
                ret = TrialReminderForm.WarnTrial(callerForm, true, 1, false);
            };

            AudioRecorderForm.Instance.SafeInvokeCallback(callback);

            return ret;
        }

        #endregion
    }
}
