/*
 * The Options dialog (OptionsForm). OK saves the settings and the running program follows:
 * the next recording takes the new format, a new record hotkey is registered at once, one that can't
 * be parsed is refused, one taken by another registration is reported; "run at start-up" writes and
 * removes the Run value of the user registry (Mono's here) with /autoStart; Cancel changes nothing.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.WinAPI;

namespace Zenvitor.AudioRecorder.Tests
{
    /// <summary>
    /// Opens OptionsForm the way the program does, changes its controls by field name, presses OK
    /// or Cancel and then checks AppConfig, the config file, the registry Run value and hotkey
    /// registrations. The constructor keeps the start hotkey, the recording format and the autorun
    /// state, and Dispose writes them back and saves the config, so each test starts from the same
    /// settings. Buttons are posted, because OK may bring up a MessageBoxForm, which Message reads
    /// and closes.
    /// </summary>
    [Collection("app")]
    public class OptionsTests : IDisposable
    {
        /// <summary>
        /// A full key path, in the form Registry.GetValue takes, for the user's Run key.
        /// </summary>
        private const string RunKey = @"HKEY_CURRENT_USER\SOFTWARE\Microsoft\Windows\CurrentVersion\Run";
        private const string RunValue = "ZenvitorStreamingAudioRecorder";
        /// <summary>
        /// The Win32 modifier flags for Alt and Control, which match the "Ctrl + Alt" in the hotkey
        /// texts.
        /// </summary>
        private const uint ModAltControl = 0x1 | 0x2;
        private readonly string hotkeyStart;
        private readonly string format;
        private readonly bool autoRun;

        public OptionsTests()
        {
            Ui.Start();
            hotkeyStart = AppConfig.RecHotkeyStart;
            format = AppConfig.RecAudioFormat;
            autoRun = AutoRunProcessor.IsAutoRun();
        }

        public void Dispose()
        {
            // Restored on the UI thread and saved, so the config file on disk matches the restored
            // values as well.
            Ui.Run(() =>
            {
                AppConfig.RecHotkeyStart = hotkeyStart;
                AppConfig.RecAudioFormat = format;
                AppConfig.SaveConfigs();
            });
            // Writes the Run value back or removes it to match the state the test began with.
            AutoRunProcessor.SetAutoRun(autoRun);
        }

        /// <summary>Opens the dialog on the tab as the program does and returns it.</summary>
        private static OptionsForm Open(OptionsForm.ShowTab tab)
        {
            Ui.Post(() => OptionsForm.ShowForm(AudioRecorderForm.Instance, tab));
            return Ui.WaitForForm<OptionsForm>();
        }

        private static void Press(OptionsForm form, string button)
        {
            // Posted, so the test isn't held up when the click brings up a message box.
            Ui.Post(() => Ui.Click(Ui.Field<RoundButton2>(form, button)));
        }

        private static string Message()
        {
            // WaitClosed after the close makes sure a later Message can't pick up this same box.
            var box = Ui.WaitForForm<MessageBoxForm>();
            string text = Ui.Run(() => Ui.Field<Label>(box, "lblMessage").Text);
            Ui.Run(() => box.Close());
            Ui.WaitClosed<MessageBoxForm>();
            return text;
        }

        [Fact]
        public void NewRecordingFormatIsUsedByTheNextRecording()
        {
            var form = Open(OptionsForm.ShowTab.Record);
            Ui.Run(() =>
            {
                var combo = Ui.Field<ComboBox>(form, "cboRecFormat");
                // Picks the other format: flac if the current one is WAV, otherwise wav. The combo
                // lists lowercase names, while the config keeps them in upper case.
                combo.SelectedIndex = combo.Items.IndexOf(format == "WAV" ? "flac" : "wav");
            });
            Press(form, "btnOK");
            Ui.WaitClosed<OptionsForm>();
            string expected = format == "WAV" ? "FLAC" : "WAV";
            Assert.Equal(expected, AppConfig.RecAudioFormat);
            Assert.Contains("RecAudioFormat=" + expected, File.ReadAllLines(AppConfig.ConfigFile));

            // Starting a recording first shows TrialReminderForm, and btnEvaluate lets the
            // recording go on.
            Ui.Post(() => RecordProcessor.Start(AudioRecorderForm.Instance));
            var trial = Ui.WaitForForm<TrialReminderForm>();
            Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(trial, "btnEvaluate")));
            // Waits until recording has begun, then reads the output file the recorder was given.
            string file = Ui.WaitFor(() => RecordProcessor.IsRecording ? RecordAudio.Rec.Options.OutputFile : null);
            Ui.Run(() => RecordProcessor.Stop());
            // The file's extension follows the newly saved format, as in ".flac" for FLAC.
            Assert.Equal("." + expected.ToLower(), Path.GetExtension(file));
        }

        [Fact]
        public void RunAtStartupWritesAndRemovesTheRunValue()
        {
            // Sets the opposite of the current state first, then the state back, so both the
            // writing and the removal are checked and the registry ends where it began.
            foreach (bool on in new[] { !autoRun, autoRun })
            {
                var form = Open(OptionsForm.ShowTab.General);
                Ui.Run(() => Ui.Field<CheckBox>(form, "chkAutoRun").Checked = on);
                Press(form, "btnOK");
                Ui.WaitClosed<OptionsForm>();
                // GetValue gives null when the value is absent, so a present value means autorun
                // is on.
                string value = Registry.GetValue(RunKey, RunValue, null) as string;
                Assert.Equal(on, value != null);
                if (on)
                {
                    Assert.EndsWith(" /autoStart", value);
                }
            }
        }

        [Fact]
        public void NewHotkeyIsRegisteredAndAnUnparsableOneRefused()
        {
            var form = Open(OptionsForm.ShowTab.General);
            // Text that can't be parsed brings up a message naming it, leaves the saved hotkey
            // unchanged and keeps the dialog open, so the same form is used again below.
            Ui.Run(() => Ui.Field<TextBox>(form, "txtHotkeyStart").Text = "Ctrl + Alt + Banana");
            Press(form, "btnOK");
            Assert.Contains("Ctrl + Alt + Banana", Message());
            Assert.Equal(hotkeyStart, AppConfig.RecHotkeyStart);

            Ui.Run(() => Ui.Field<TextBox>(form, "txtHotkeyStart").Text = "Ctrl + Alt + F9");
            Press(form, "btnOK");
            Ui.WaitClosed<OptionsForm>();
            Assert.Equal("Ctrl + Alt + F9", AppConfig.RecHotkeyStart);
            // The main window holds the combination now, so another registration of it fails.
            Assert.False(User32.RegisterHotKey(new IntPtr(7), 9001, ModAltControl, (uint)Keys.F9));
        }

        [Fact]
        public void HotkeyTakenElsewhereIsReported()
        {
            // The test registers Ctrl + Alt + F11 first under a handle and id of its own, so the
            // program's registration of it must fail.
            Assert.True(User32.RegisterHotKey(new IntPtr(7), 9002, ModAltControl, (uint)Keys.F11));
            try
            {
                var form = Open(OptionsForm.ShowTab.General);
                Ui.Run(() => Ui.Field<TextBox>(form, "txtHotkeyStart").Text = "Ctrl + Alt + F11");
                Press(form, "btnOK");
                string text = Message();
                Assert.StartsWith(CommUtilities.Lang.Get("HotkeyRegisterFailed"), text);
                Assert.Contains("\" Ctrl + Alt + F11 \"", text);
                // The dialog still closes after the failure message.
                Ui.WaitClosed<OptionsForm>();
            }
            finally
            {
                // Frees the combination even when an assert fails.
                User32.UnregisterHotKey(new IntPtr(7), 9002);
            }
        }

        [Fact]
        public void CancelLeavesTheSettingsAsTheyWere()
        {
            // The whole file text, or null when there is no file, so any write at all shows up in
            // the last assert.
            string before = File.Exists(AppConfig.ConfigFile) ? File.ReadAllText(AppConfig.ConfigFile) : null;
            bool beep = AppConfig.RecBeepOnStart;
            var form = Open(OptionsForm.ShowTab.Record);
            Ui.Run(() =>
            {
                Ui.Field<CheckBox>(form, "chkRecBeepOnStart").Checked = !beep;
                Ui.Field<TextBox>(form, "txtHotkeyStart").Text = "Ctrl + Alt + F8";
                Ui.Field<CheckBox>(form, "chkAutoRun").Checked = !autoRun;
            });
            Press(form, "btnCancel");
            Ui.WaitClosed<OptionsForm>();

            Assert.Equal(beep, AppConfig.RecBeepOnStart);
            Assert.Equal(hotkeyStart, AppConfig.RecHotkeyStart);
            Assert.Equal(autoRun, AutoRunProcessor.IsAutoRun());
            Assert.Equal(before, File.Exists(AppConfig.ConfigFile) ? File.ReadAllText(AppConfig.ConfigFile) : null);
        }
    }
}
