/*
 * The settings dialog: a General tab (update check at start, exit confirmation, close to tray, run
 * at Windows start, the record hotkeys, which the main window registers again when they change) and
 * a Record tab (output folder, format, quality, input, the recorder options and the download
 * folder), each control loaded from AppConfig. OK writes
 * them back, sets the Windows start entry through AutoRunProcessor and saves the settings; Cancel
 * leaves everything as it was. ShowForm opens one dialog at a time on the asked tab.
 * LoadItemsWithFix fills a combo box from a list and returns the stored value corrected to an entry
 * of that list; the export and video dialogs use it too.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using log4net;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Recording;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    /// <summary>
    /// Builds the controls, writes their translated texts, then copies the stored values into them,
    /// in that order, since each later step writes to controls the earlier one creates. The arrays
    /// recFormats, recQualities and recInputs are kept from loading, so btnOK_Click can turn each
    /// combo's selected index back into the string to store. The static showingInstance links
    /// ShowForm calls: it is set while the modal dialog runs and cleared in finally, whether the
    /// dialog closed or threw. btnOK_Click checks every field before it writes any of them, so a
    /// refused OK leaves AppConfig untouched.
    /// </summary>
    public class OptionsForm : PopupFrameForm
    {
        /// <summary>
        /// The values double as tab indexes: General is 0 and Record 1, matching the order in which
        /// InitializeComponent adds the pages. ShowForm and btnOK_Click cast them straight to
        /// SelectedIndex, so reordering either side selects the wrong tab.
        /// </summary>
        public enum ShowTab
        {
            General,
            Record,
        }

        private static ILog log = LogManager.GetLogger(typeof(OptionsForm));
        /// <summary>
        /// Non-null only while ShowForm's ShowDialog call is running. A nested ShowForm call during
        /// that time reuses it instead of opening a second dialog.
        /// </summary>
        private static OptionsForm showingInstance = null;

        private TabControl tabs;
        private CheckBox chkCheckUpdate;
        private CheckBox chkExitConfirm;
        private CheckBox chkCloseToTray;
        private CheckBox chkAutoRun;
        private TextBox txtHotkeyStart;
        private TextBox txtHotkeyStop;
        private TextBox txtHotkeyPause;
        private TextBox txtRecOutputDir;
        private ComboBox cboRecFormat;
        private ComboBox cboRecQuality;
        private ComboBox cboRecInput;
        private TextBox txtDownOutputDir;
        private CheckBox chkRecAutoOutputFile;
        private CheckBox chkRecBeepOnStart;
        private CheckBox chkRecSkipSilence;
        private CheckBox chkRecSplitByInterval;
        private NumericUpDown nudRecSplitInterval;
        private CheckBox chkRecSplitBySilence;
        private NumericUpDown nudRecSplitSilence;
        private CheckBox chkRecDeleteSmallFile;
        private NumericUpDown nudRecDeleteSmallFile;
        private RoundButton2 btnOK;
        private RoundButton2 btnCancel;

        /// <summary>
        /// Index i of each combo is entry i of its array, because LoadItemsWithFix adds the items
        /// in array order with no display texts.
        /// </summary>
        private string[] recFormats;
        private string[] recQualities;
        private string[] recInputs;

        /// <summary>
        /// Opens the dialog on the given tab, modal to owner when owner is shown, else centred on
        /// the screen. A second call while it is open brings it to the front.
        /// </summary>
        public static void ShowForm(Form owner, ShowTab tab = ShowTab.General)
        {
            // A call made while the modal dialog is still up only switches its tab and raises it.
            // The caller's owner and tab placement are then not applied again.
            if (showingInstance != null)
            {
                showingInstance.tabs.SelectedIndex = (int)tab;
                showingInstance.BringToFront();
                return;
            }
            // Construction is inside the try, so a failure while building or loading the controls
            // is logged instead of thrown.
            try
            {
                showingInstance = new OptionsForm();
                showingInstance.tabs.SelectedIndex = (int)tab;
                // A hidden or minimised owner gives no useful parent position, so the dialog is
                // centred on the screen and shown without an owner.
                if (owner == null || !owner.Visible || owner.WindowState == FormWindowState.Minimized)
                {
                    showingInstance.StartPosition = FormStartPosition.CenterScreen;
                    showingInstance.ShowDialog();
                }
                else
                {
                    showingInstance.StartPosition = FormStartPosition.CenterParent;
                    showingInstance.ShowDialog(owner);
                }
            }
            catch (Exception ex)
            {
                // Only the message is logged and the exception is swallowed, so the caller learns
                // nothing of the failure.
                log.ErrorFormat("Failed to show options, {0}.", ex.Message);
            }
            finally
            {
                // The null check covers a constructor that threw before the field was assigned.
                // Clearing the field lets the next ShowForm build a fresh dialog that reloads from
                // AppConfig.
                if (showingInstance != null)
                {
                    showingInstance.Dispose();
                    showingInstance = null;
                }
            }
        }

        /// <summary>
        /// Fills combo with items (or with displayTexts, index for index, when given) and returns
        /// the entry that matches current (strings ignore case), else the one that matches fallback,
        /// else the first; an empty list returns fallback. With select, that entry is selected.
        /// </summary>
        public static T LoadItemsWithFix<T>(ref ComboBox combo, T[] items, T current, T fallback, string[] displayTexts, bool select)
        {
            // Cleared even when the list is empty, so the combo never keeps entries from an
            // earlier load.
            combo.Items.Clear();
            if (items == null || items.Length == 0)
            {
                // With no entries the combo is left empty and unselected, and the fallback is
                // returned even though it matches nothing.
                return fallback;
            }
            for (int i = 0; i < items.Length; i++)
            {
                // Entries past the end of a shorter displayTexts array fall back to
                // Convert.ToString of the item.
                combo.Items.Add(displayTexts != null && i < displayTexts.Length ? displayTexts[i] : Convert.ToString(items[i]));
            }
            // Example: with items {"MP3","WAV"}, current "wav" matches index 1. Current "OGG" with
            // fallback "MP3" gives 0, and neither matching also gives 0.
            int index = IndexOfItem(items, current);
            if (index < 0)
            {
                index = IndexOfItem(items, fallback);
            }
            if (index < 0)
            {
                index = 0;
            }
            if (select)
            {
                combo.SelectedIndex = index;
            }
            // The corrected value is returned even when select is false, so a caller can repair a
            // stored setting without touching the selection.
            return items[index];
        }

        /// <summary>
        /// Returns the first matching index, or -1 when nothing matches.
        /// </summary>
        private static int IndexOfItem<T>(T[] items, T value)
        {
            for (int i = 0; i < items.Length; i++)
            {
                // The type test is made on the entry, so a null entry goes through
                // EqualityComparer and matches only a null value. A string entry never matches a
                // null value.
                bool same = items[i] is string
                    ? string.Equals(items[i] as string, value as string, StringComparison.OrdinalIgnoreCase)
                    : EqualityComparer<T>.Default.Equals(items[i], value);
                if (same)
                {
                    return i;
                }
            }
            return -1;
        }

        /// <summary>
        /// The order is required: OnLanguageChanged and LoadConfigs both write to controls that
        /// InitializeComponent creates.
        /// </summary>
        public OptionsForm()
        {
            InitializeComponent();
            OnLanguageChanged();
            LoadConfigs();
        }

        private void LoadConfigs()
        {
            chkCheckUpdate.Checked = AppConfig.AppCheckUdpateStartup;
            chkExitConfirm.Checked = AppConfig.AppExitConfirm;
            chkCloseToTray.Checked = AppConfig.AppCloseToTray;
            // Queried from AutoRunProcessor each time rather than from AppConfig, so the box shows
            // what AutoRunProcessor reports now.
            chkAutoRun.Checked = AutoRunProcessor.IsAutoRun();
            txtHotkeyStart.Text = AppConfig.RecHotkeyStart;
            txtHotkeyStop.Text = AppConfig.RecHotkeyStop;
            txtHotkeyPause.Text = AppConfig.RecHotkeyPause;

            txtRecOutputDir.Text = AppConfig.RecOutputDir;
            recFormats = RecordEnv.AudioFormats;
            // The returned, corrected value is discarded here; only the selection changes.
            // AppConfig.RecAudioFormat is rewritten only when OK is pressed. A stored format
            // missing from the list selects MP3 if it is listed, else the first entry.
            LoadItemsWithFix<string>(ref cboRecFormat, recFormats, AppConfig.RecAudioFormat, "MP3", null, true);
            recQualities = RecordEnv.AudioQualities;
            // The fallback is the quality RecordEnv reports in use, so an unknown stored quality
            // selects that one.
            LoadItemsWithFix<string>(ref cboRecQuality, recQualities, AppConfig.RecAudioQuality, RecordEnv.UsingAudioQuality.ToString(), null, true);
            recInputs = RecordEnv.AudioInputs;
            // Matched against the input RecordEnv reports in use, not against
            // AppConfig.RecAudioInput. A missing match normally ends on the first entry.
            LoadItemsWithFix<string>(ref cboRecInput, recInputs, RecordEnv.UsingAudioInput.ToString(), "", null, true);
            txtDownOutputDir.Text = AppConfig.DownOutputDir;
            chkRecAutoOutputFile.Checked = AppConfig.RecAutoOutputFile;
            chkRecBeepOnStart.Checked = AppConfig.RecBeepOnStart;
            chkRecSkipSilence.Checked = AppConfig.RecSkipSilence;
            chkRecSplitByInterval.Checked = AppConfig.RecAutoSplitByInterval;
            // NumericUpDown.Value throws ArgumentOutOfRangeException for values outside
            // Minimum..Maximum, so every stored number goes through Clamp first.
            nudRecSplitInterval.Value = Clamp(nudRecSplitInterval, AppConfig.RecAutoSplitInterval);
            chkRecSplitBySilence.Checked = AppConfig.RecAutoSplitBySilence;
            nudRecSplitSilence.Value = Clamp(nudRecSplitSilence, AppConfig.RecAutoSplitSilence);
            chkRecDeleteSmallFile.Checked = AppConfig.RecDeleteSmallFile;
            nudRecDeleteSmallFile.Value = Clamp(nudRecDeleteSmallFile, AppConfig.RecDeleteSmallFileSeconds);
        }

        private static decimal Clamp(NumericUpDown nud, int value)
        {
            // Example: for a range of 1..60, a value of 120 gives 60 and a value of 0 gives 1.
            return Math.Max(nud.Minimum, Math.Min(nud.Maximum, value));
        }

        /// <summary>
        /// A missing output folder keeps the dialog open on the Record tab, a hotkey that can't be
        /// parsed on the General tab; nothing is stored then. Hotkeys that the main window fails to
        /// register with the new settings are reported as HotkeyProcessor names them.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            // The text is trimmed once, so the folder that is checked is exactly the folder that
            // is stored.
            string outputDir = txtRecOutputDir.Text.Trim();
            string downOutputDir = txtDownOutputDir.Text.Trim();
            // The folders are checked in order, so only the first missing one is reported.
            foreach (string dir in new[] { outputDir, downOutputDir })
            {
                if (!Directory.Exists(dir))
                {
                    // Switches to the tab that holds the folder fields before the message appears.
                    tabs.SelectedIndex = (int)ShowTab.Record;
                    MessageBoxForm.Show(this, string.Format("{0}\n{1}", Lang.Get("OutputDirNotExists"), dir), Lang.Get("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
            }
            foreach (TextBox hotkey in new[] { txtHotkeyStart, txtHotkeyStop, txtHotkeyPause })
            {
                string key = hotkey.Text.Trim();
                // An empty box and "None" are accepted as no hotkey. Anything else must parse to a
                // key other than Keys.None, or the dialog stays on the General tab.
                if (key != "" && key != "None" && HotkeyProcessor.GetHotkeyFromString(key) == Keys.None)
                {
                    tabs.SelectedIndex = (int)ShowTab.General;
                    MessageBoxForm.Show(this, string.Format("{0}\n{1}", Lang.Get("HotkeyInvalid"), key), Lang.Get("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
            }
            // A snapshot taken before any hotkey is written. It is compared after the write, so
            // the registration warning only appears when the hotkey text changed.
            string oldHotkeys = AppConfig.RecHotkeyStart + AppConfig.RecHotkeyStop + AppConfig.RecHotkeyPause;

            AppConfig.AppCheckUdpateStartup = chkCheckUpdate.Checked;
            AppConfig.AppExitConfirm = chkExitConfirm.Checked;
            AppConfig.AppCloseToTray = chkCloseToTray.Checked;
            // SetAutoRun is called only when the box differs from the current state, so an
            // unchanged box leaves the start entry alone.
            if (chkAutoRun.Checked != AutoRunProcessor.IsAutoRun())
            {
                AutoRunProcessor.SetAutoRun(chkAutoRun.Checked);
            }
            AppConfig.RecHotkeyStart = txtHotkeyStart.Text.Trim();
            AppConfig.RecHotkeyStop = txtHotkeyStop.Text.Trim();
            AppConfig.RecHotkeyPause = txtHotkeyPause.Text.Trim();
            bool hotkeysChanged = oldHotkeys != AppConfig.RecHotkeyStart + AppConfig.RecHotkeyStop + AppConfig.RecHotkeyPause;

            AppConfig.RecOutputDir = outputDir;
            // Guards a combo with no selection, for example an empty list from RecordEnv. The
            // stored format is kept in that case.
            if (cboRecFormat.SelectedIndex >= 0 && cboRecFormat.SelectedIndex < recFormats.Length)
            {
                // Stored upper-cased, the same way RecFormatForm stores it.
                AppConfig.RecAudioFormat = recFormats[cboRecFormat.SelectedIndex].ToUpper();
            }
            if (cboRecQuality.SelectedIndex >= 0 && cboRecQuality.SelectedIndex < recQualities.Length)
            {
                AppConfig.RecAudioQuality = recQualities[cboRecQuality.SelectedIndex];
            }
            if (cboRecInput.SelectedIndex >= 0 && cboRecInput.SelectedIndex < recInputs.Length)
            {
                AppConfig.RecAudioInput = recInputs[cboRecInput.SelectedIndex];
            }
            AppConfig.RecAutoOutputFile = chkRecAutoOutputFile.Checked;
            AppConfig.RecBeepOnStart = chkRecBeepOnStart.Checked;
            AppConfig.RecSkipSilence = chkRecSkipSilence.Checked;
            AppConfig.RecAutoSplitByInterval = chkRecSplitByInterval.Checked;
            AppConfig.RecAutoSplitInterval = (int)nudRecSplitInterval.Value;
            AppConfig.RecAutoSplitBySilence = chkRecSplitBySilence.Checked;
            AppConfig.RecAutoSplitSilence = (int)nudRecSplitSilence.Value;
            AppConfig.RecDeleteSmallFile = chkRecDeleteSmallFile.Checked;
            AppConfig.RecDeleteSmallFileSeconds = (int)nudRecDeleteSmallFile.Value;
            AppConfig.DownOutputDir = downOutputDir;
            // Saved once, after every field has been written.
            AppConfig.SaveConfigs();

            // An empty name list means every hotkey registered. The warning is a notice only; the
            // settings stay saved.
            if (hotkeysChanged && HotkeyProcessor.GetFailedKeyNames() != "")
            {
                MessageBoxForm.Show(this, string.Format("{0}\n{1}", Lang.Get("HotkeyRegisterFailed"), HotkeyProcessor.GetFailedKeyNames()), Lang.Get("Error"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }

            // Setting DialogResult closes the modal dialog, and ShowForm's finally block then
            // disposes it.
            DialogResult = DialogResult.OK;
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
        }

        private void btnBrowse_Click(object sender, EventArgs e)
        {
            BrowseFolder(txtRecOutputDir);
        }

        private void btnDownBrowse_Click(object sender, EventArgs e)
        {
            BrowseFolder(txtDownOutputDir);
        }

        /// <summary>
        /// Shared by both browse buttons. The box's text changes only on OK with a non-empty path,
        /// so Cancel keeps whatever was typed.
        /// </summary>
        private void BrowseFolder(TextBox box)
        {
            using (FolderBrowserDialog dialog = new FolderBrowserDialog())
            {
                dialog.Description = Lang.Get("SelectFolder");
                dialog.ShowNewFolderButton = true;
                // The box's text is passed to the dialog as the start folder only when that folder
                // exists.
                if (Directory.Exists(box.Text))
                {
                    dialog.SelectedPath = box.Text;
                }
                if (dialog.ShowDialog(this) == DialogResult.OK && !string.IsNullOrEmpty(dialog.SelectedPath))
                {
                    box.Text = dialog.SelectedPath;
                }
            }
        }

        private void OnLanguageChanged()
        {
            Text = Lang.Get("Settings");
            // Pages are addressed by index, which assumes the General-then-Record order used in
            // InitializeComponent.
            tabs.TabPages[0].Text = Lang.Get("General");
            tabs.TabPages[1].Text = Lang.Get("Record");
            chkCheckUpdate.Text = Lang.Get("CheckUpdateOnStartup");
            chkExitConfirm.Text = Lang.Get("ExitConfirm");
            chkCloseToTray.Text = Lang.Get("CloseActionMinimizeToSystemTray");
            chkAutoRun.Text = Lang.Get("RunAtWindowsStartup");
            chkRecAutoOutputFile.Text = Lang.Get("RecAutoOutputFile");
            chkRecBeepOnStart.Text = Lang.Get("RecBeepOnStart");
            chkRecSkipSilence.Text = Lang.Get("RecSkipSilence");
            chkRecSplitByInterval.Text = Lang.Get("RecAutoSplitByInterval");
            chkRecSplitBySilence.Text = Lang.Get("RecAutoSplitBySilence");
            chkRecDeleteSmallFile.Text = Lang.Get("RecDeleteSmallFile");
            btnOK.CustomText = Lang.Get("OK");
            btnCancel.CustomText = Lang.Get("Cancel");
        }

        #region Designer controls

        /// <summary>
        /// Each tab is a top-down flow of rows; a row with a value is a left-to-right flow.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.tabs = new TabControl() { Dock = DockStyle.Fill, Name = "tabs" };
            this.chkCheckUpdate = NewCheckBox("chkCheckUpdate");
            this.chkExitConfirm = NewCheckBox("chkExitConfirm");
            this.chkCloseToTray = NewCheckBox("chkCloseToTray");
            this.chkAutoRun = NewCheckBox("chkAutoRun");
            this.txtHotkeyStart = new TextBox() { Name = "txtHotkeyStart", Width = DpiProcessor.GetScaledValue(160, ScaleXY.X) };
            this.txtHotkeyStop = new TextBox() { Name = "txtHotkeyStop", Width = DpiProcessor.GetScaledValue(160, ScaleXY.X) };
            this.txtHotkeyPause = new TextBox() { Name = "txtHotkeyPause", Width = DpiProcessor.GetScaledValue(160, ScaleXY.X) };
            this.txtRecOutputDir = new TextBox() { Name = "txtRecOutputDir", Width = DpiProcessor.GetScaledValue(300, ScaleXY.X) };
            var btnBrowse = new Button() { Name = "btnBrowse", AutoSize = true, Text = Lang.Get("ChooseFolder") };
            btnBrowse.Click += new EventHandler(this.btnBrowse_Click);
            this.cboRecFormat = new ComboBox() { Name = "cboRecFormat", DropDownStyle = ComboBoxStyle.DropDownList };
            this.cboRecQuality = new ComboBox() { Name = "cboRecQuality", DropDownStyle = ComboBoxStyle.DropDownList };
            this.cboRecInput = new ComboBox() { Name = "cboRecInput", DropDownStyle = ComboBoxStyle.DropDownList };
            this.txtDownOutputDir = new TextBox() { Name = "txtDownOutputDir", Width = DpiProcessor.GetScaledValue(300, ScaleXY.X) };
            var btnDownBrowse = new Button() { Name = "btnDownBrowse", AutoSize = true, Text = Lang.Get("ChooseFolder") };
            btnDownBrowse.Click += new EventHandler(this.btnDownBrowse_Click);
            this.chkRecAutoOutputFile = NewCheckBox("chkRecAutoOutputFile");
            this.chkRecBeepOnStart = NewCheckBox("chkRecBeepOnStart");
            this.chkRecSkipSilence = NewCheckBox("chkRecSkipSilence");
            this.chkRecSplitByInterval = NewCheckBox("chkRecSplitByInterval");
            this.nudRecSplitInterval = new NumericUpDown() { Name = "nudRecSplitInterval", Minimum = 1, Maximum = 999 };
            this.chkRecSplitBySilence = NewCheckBox("chkRecSplitBySilence");
            this.nudRecSplitSilence = new NumericUpDown() { Name = "nudRecSplitSilence", Minimum = 1, Maximum = 60 };
            this.chkRecDeleteSmallFile = NewCheckBox("chkRecDeleteSmallFile");
            this.nudRecDeleteSmallFile = new NumericUpDown() { Name = "nudRecDeleteSmallFile", Minimum = 1, Maximum = 3600 };

            this.tabs.TabPages.Add(NewPage("tabGeneral",
                this.chkCheckUpdate, this.chkExitConfirm, this.chkCloseToTray, this.chkAutoRun,
                new Label() { AutoSize = true, Text = Lang.Get("Hotkeys") },
                DialogLayout.NewRow(NewLabel(Lang.Get("Start")), this.txtHotkeyStart),
                DialogLayout.NewRow(NewLabel(Lang.Get("Stop")), this.txtHotkeyStop),
                DialogLayout.NewRow(NewLabel(Lang.Get("Pause")), this.txtHotkeyPause)));
            this.tabs.TabPages.Add(NewPage("tabRecord",
                new Label() { AutoSize = true, Text = Lang.Get("OutputDirectory") },
                DialogLayout.NewRow(this.txtRecOutputDir, btnBrowse),
                DialogLayout.NewRow(new Label() { AutoSize = true, Text = Lang.Get("Format") }, this.cboRecFormat,
                       new Label() { AutoSize = true, Text = Lang.Get("AudioQuality") }, this.cboRecQuality),
                DialogLayout.NewRow(new Label() { AutoSize = true, Text = Lang.Get("Input") }, this.cboRecInput),
                this.chkRecAutoOutputFile, this.chkRecBeepOnStart, this.chkRecSkipSilence,
                DialogLayout.NewRow(this.chkRecSplitByInterval, this.nudRecSplitInterval),
                DialogLayout.NewRow(this.chkRecSplitBySilence, this.nudRecSplitSilence),
                DialogLayout.NewRow(this.chkRecDeleteSmallFile, this.nudRecDeleteSmallFile),
                new Label() { AutoSize = true, Text = Lang.Get("DownloadOutputDirectory") },
                DialogLayout.NewRow(this.txtDownOutputDir, btnDownBrowse)));

            this.btnOK = new RoundButton2() { Name = "btnOK", AutoWidth = false, Size = DpiProcessor.GetScaledSize(112, 28) };
            this.btnOK.ColorStyle = RoundButton2.ColorStyles.Blue;
            this.btnOK.Click += new EventHandler(this.btnOK_Click);
            this.btnCancel = new RoundButton2() { Name = "btnCancel", AutoWidth = false, Size = DpiProcessor.GetScaledSize(112, 28) };
            this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
            var buttons = new FlowLayoutPanel()
            {
                Dock = DockStyle.Bottom,
                FlowDirection = FlowDirection.RightToLeft,
                Height = DpiProcessor.GetScaledValue(48, ScaleXY.Y),
                Padding = DpiProcessor.GetScaledPadding(8, 8, 8, 8),
            };
            buttons.Controls.Add(this.btnCancel);
            buttons.Controls.Add(this.btnOK);

            this.Controls.Add(this.tabs);
            this.Controls.Add(buttons);
            this.ClientSize = DpiProcessor.GetScaledSize(560, 460);
            this.Name = "OptionsForm";
            this.ResumeLayout(false);
        }

        private static CheckBox NewCheckBox(string name)
        {
            // AutoSize lets a translated text of any length fit.
            return new CheckBox() { Name = name, AutoSize = true };
        }

        private static Label NewLabel(string text)
        {
            // Not autosized, but a fixed scaled width of 80, so the hotkey boxes after these
            // labels start in one column.
            return new Label() { AutoSize = false, Text = text, Width = DpiProcessor.GetScaledValue(80, ScaleXY.X), TextAlign = ContentAlignment.MiddleLeft };
        }

        private static TabPage NewPage(string name, params Control[] rows)
        {
            // WrapContents false keeps every row in a single column, and AutoScroll adds a
            // scrollbar when the rows are taller than the page.
            var flow = new FlowLayoutPanel()
            {
                Dock = DockStyle.Fill,
                FlowDirection = FlowDirection.TopDown,
                WrapContents = false,
                AutoScroll = true,
                Padding = DpiProcessor.GetScaledPadding(12, 12, 12, 12),
            };
            // The rows are added in argument order, which is also their top-to-bottom display
            // order.
            flow.Controls.AddRange(rows);
            var page = new TabPage() { Name = name, BackColor = Color.White };
            page.Controls.Add(flow);
            return page;
        }

        #endregion
    }
}
