/*
 * The scheduled recording dialog, opened from the Tools menu. ShowForm opens one at a time. It lists
 * the tasks of ScheduleTaskProcessor and, below, the fields of one task: name, start time, once or
 * daily, duration in seconds, repeat (a number of times or until stopped) and shutting down when
 * finished. Selecting a task fills the fields; Add adds the fields as a new task, Edit replaces
 * the selected task with them, Remove deletes it and Stop ends its run. The fields are checked
 * before a task is added or changed (a name, unique, and a future start for a one-off task), and
 * a refusal is shown under them. While it is open the dialog observes ScheduleTaskProcessor and
 * updates each row's status in place when the processor reports a change.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.ScheduleTask;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    /// <summary>
    /// Links the list and the fields through each ListViewItem's Tag, which holds the ScheduledTask
    /// the row was built from. Add and Edit both pass through CreateTaskFromFields, which validates
    /// the fields and moves a past daily start forward; ScheduleTaskProcessor then changes its
    /// list, and RefreshList rebuilds the rows. Observation begins in the constructor and ends in
    /// OnFormClosed. Notifications rewrite only the status cells, reading each row's Tag, instead
    /// of rebuilding the list. showingInstance keeps ShowForm to one dialog at a time.
    /// </summary>
    public class ScheduleForm : PopupFrameForm, ScheduleTaskProcessor.IScheduleTaskNotifyObserver
    {
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(ScheduleForm));
        private static ScheduleForm showingInstance = null;

        private ListView lvTasks;
        private TextBox txtName;
        private DateTimePicker dtpStart;
        private RadioButton rbOnce;
        private RadioButton rbDaily;
        private NumericUpDown nudDuration;
        private CheckBox chkRepeat;
        private NumericUpDown nudRepeatCount;
        private CheckBox chkStopManually;
        private CheckBox chkShutdown;
        private Label lblMessage;
        private Button btnAdd;
        private Button btnEdit;
        private Button btnRemove;
        private Button btnStop;

        /// <summary>
        /// Opens the dialog modal to owner when owner is shown, else centred on the screen. A
        /// second call while it is open brings it to the front.
        /// </summary>
        public static void ShowForm(Form owner)
        {
            // A call made while the modal dialog is open only raises it.
            if (showingInstance != null)
            {
                showingInstance.BringToFront();
                return;
            }
            // Created outside the try, so a constructor failure reaches the caller and the field
            // stays null.
            showingInstance = new ScheduleForm();
            try
            {
                if (owner == null || !owner.Visible || owner.WindowState == FormWindowState.Minimized)
                {
                    showingInstance.StartPosition = FormStartPosition.CenterScreen;
                    showingInstance.ShowDialog();
                }
                else
                {
                    // In this branch StartPosition keeps the CenterParent value set in the
                    // constructor.
                    showingInstance.ShowDialog(owner);
                }
            }
            finally
            {
                // Runs even if ShowDialog throws, so a later ShowForm never sees a disposed
                // instance.
                showingInstance.Dispose();
                showingInstance = null;
            }
        }

        public ScheduleForm()
        {
            InitializeComponent();
            this.ClientSize = DpiProcessor.GetScaledSize(720, 520);
            this.StartPosition = FormStartPosition.CenterParent;
            this.Name = "ScheduleForm";
            this.Text = Lang.Get("ScheduleTaskTitle");
            ClearFields();
            RefreshList();
            // Attached last, after the list is filled, because notifications rewrite list rows.
            ScheduleTaskProcessor.AttacthObserver(this);
        }

        #region events

        private void lvTasks_SelectedIndexChanged(object sender, EventArgs e)
        {
            ScheduledTask task = SelectedTask;
            // Deselecting leaves the fields as they are. Moving from one row to another can also
            // raise this event with no selected row.
            if (task == null)
            {
                return;
            }
            this.txtName.Text = task.Name;
            this.dtpStart.Value = task.StartTime;
            this.rbDaily.Checked = task.Daily;
            this.rbOnce.Checked = !task.Daily;
            // Clamped because NumericUpDown.Value throws outside Minimum..Maximum; for example, a
            // stored duration of 0 shows as 1.
            this.nudDuration.Value = Math.Max(this.nudDuration.Minimum, Math.Min(this.nudDuration.Maximum, task.Duration));
            this.chkRepeat.Checked = task.RepeatEnabled;
            this.nudRepeatCount.Value = Math.Max(this.nudRepeatCount.Minimum, Math.Min(this.nudRepeatCount.Maximum, task.RepeatStopCount));
            this.chkStopManually.Checked = task.RepeatStopManually;
            this.chkShutdown.Checked = task.Shutdown;
            // Clears any refusal left over from an earlier Add or Edit.
            this.lblMessage.Text = "";
        }

        private void btnAdd_Click(object sender, EventArgs e)
        {
            // Passing null as keepName means any name that already exists is refused. The list is
            // refreshed only when AddTask reports success.
            ScheduledTask task = CreateTaskFromFields(null);
            if (task != null && ScheduleTaskProcessor.AddTask(task))
            {
                log.InfoFormat("Task added from the form, {0}.", task);
                RefreshList();
            }
        }

        /// <summary>
        /// The selected task is removed (which stops it) and the fields are added in its place.
        /// </summary>
        private void btnEdit_Click(object sender, EventArgs e)
        {
            ScheduledTask old = SelectedTask;
            if (old == null)
            {
                return;
            }
            // Passing the old name lets the task keep its name without failing the unique-name
            // check. A new name is still checked against all tasks.
            ScheduledTask task = CreateTaskFromFields(old.Name);
            if (task != null)
            {
                // Removing first frees the name, so adding a task under the same name can succeed.
                ScheduleTaskProcessor.RemoveTask(old.Name);
                ScheduleTaskProcessor.AddTask(task);
                log.InfoFormat("Task {0} changed, {1}.", old.Name, task);
                RefreshList();
            }
        }

        private void btnRemove_Click(object sender, EventArgs e)
        {
            ScheduledTask task = SelectedTask;
            if (task != null)
            {
                ScheduleTaskProcessor.RemoveTask(task.Name);
                // Resets the fields so they no longer describe the deleted task.
                ClearFields();
                RefreshList();
            }
        }

        private void btnStop_Click(object sender, EventArgs e)
        {
            ScheduledTask task = SelectedTask;
            if (task != null)
            {
                ScheduleTaskProcessor.StopTask(task.Name);
                // Rebuilt so the Status column shows the task's new state.
                RefreshList();
            }
        }

        /// <summary>
        /// Handles both boxes. Manual stop applies only with repeat on, and the count only when
        /// repeat is on and manual stop is off. Example: repeat on with manual stop on disables the
        /// count.
        /// </summary>
        private void chkRepeat_CheckedChanged(object sender, EventArgs e)
        {
            this.chkStopManually.Enabled = this.chkRepeat.Checked;
            this.nudRepeatCount.Enabled = this.chkRepeat.Checked && !this.chkStopManually.Checked;
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            // Ends the observation begun in the constructor, before the base close handling runs.
            ScheduleTaskProcessor.DetacthObserver(this);
            base.OnFormClosed(e);
        }

        /// <summary>
        /// A task started, ended or came nearer: the status column of every row is written again
        /// on the dialog's thread, leaving the selection and the fields as they are.
        /// </summary>
        public void OnScheduleTaskNotify(bool running, bool coming, string taskName, int countDown)
        {
            // The arguments are unused. Each row's status is read from the task object in its Tag,
            // which leaves the selection and the fields untouched.
            SafeInvokeCallback(() =>
            {
                foreach (ListViewItem item in this.lvTasks.Items)
                {
                    // Index 6 is the seventh column, Status, in the column order of RefreshList
                    // and InitializeComponent.
                    item.SubItems[6].Text = Lang.Get("ScheduleStatus" + ((ScheduledTask)item.Tag).Status.ToString());
                }
            });
        }

        #endregion

        #region tasks

        private ScheduledTask SelectedTask
        {
            get
            {
                // MultiSelect is off, so at most one row is selected. The result is null when no
                // row is selected or when the row's Tag is not a task.
                return this.lvTasks.SelectedItems.Count > 0 ? this.lvTasks.SelectedItems[0].Tag as ScheduledTask : null;
            }
        }

        /// <summary>
        /// A task from the fields, or null with the reason shown when the fields are refused.
        /// keepName is the name of the task being edited, which may keep its name.
        /// </summary>
        private ScheduledTask CreateTaskFromFields(string keepName)
        {
            string name = this.txtName.Text.Trim();
            DateTime start = this.dtpStart.Value;
            // Drops milliseconds so the start falls on a whole second; for example, 10:15:30.742
            // becomes 10:15:30.
            start = new DateTime(start.Year, start.Month, start.Day, start.Hour, start.Minute, start.Second);
            string error = null;
            // The checks run in order, and only the first failing one is reported.
            if (name.Length == 0)
            {
                error = Lang.Get("ScheduleNameEmpty");
            }
            else if (name != keepName && ScheduleTaskProcessor.TaskExist(name))
            {
                error = Lang.Get("ScheduleNameExists");
            }
            else if (this.rbOnce.Checked && start <= DateTime.Now)
            {
                error = Lang.Get("ScheduleTimePassed");
            }
            // Emptied on success, so an earlier refusal disappears.
            this.lblMessage.Text = error ?? "";
            if (error != null)
            {
                log.InfoFormat("Task fields refused, {0}.", error);
                return null;
            }

            ScheduledTask task = new ScheduledTask();
            task.Name = name;
            task.Daily = this.rbDaily.Checked;
            if (task.Daily)
            {
                // Every day of the week; IsStartTime looks the day up in DaysOn.
                task.DaysOn.AddRange(Enumerable.Range(0, 7));
                // A past daily start takes today's date, then tomorrow's if today's time has also
                // passed. Example: at 14:00, a picked 09:30 two days ago becomes tomorrow at
                // 09:30, while a picked 16:00 becomes today at 16:00.
                if (start <= DateTime.Now)
                {
                    start = DateTime.Today.Add(start.TimeOfDay);
                    if (start <= DateTime.Now) start = start.AddDays(1);
                }
            }
            task.StartTime = start;
            task.Duration = (int)this.nudDuration.Value;
            task.RepeatEnabled = this.chkRepeat.Checked;
            task.RepeatStopManually = this.chkStopManually.Checked;
            // The count is stored even when repeat is off or manual stop is on; RefreshList shows
            // it only when neither applies.
            task.RepeatStopCount = (int)this.nudRepeatCount.Value;
            task.Shutdown = this.chkShutdown.Checked;
            return task;
        }

        private void ClearFields()
        {
            this.txtName.Text = "";
            // One minute ahead, so a one-off task added at once passes the future-start check.
            this.dtpStart.Value = DateTime.Now.AddMinutes(1);
            this.rbOnce.Checked = true;
            this.nudDuration.Value = 60;
            this.chkRepeat.Checked = false;
            this.nudRepeatCount.Value = 2;
            this.chkStopManually.Checked = false;
            this.chkShutdown.Checked = false;
            // Called directly because setting Checked to the value it already has raises no
            // CheckedChanged, which would leave the enabled states stale.
            chkRepeat_CheckedChanged(null, EventArgs.Empty);
        }

        /// <summary>
        /// Rebuilds the rows from the processor's list, keeping the selection.
        /// </summary>
        private void RefreshList()
        {
            // The name is captured before Clear, because clearing the items loses the selection;
            // rows are reselected by name.
            string selected = SelectedTask != null ? SelectedTask.Name : null;
            this.lvTasks.BeginUpdate();
            this.lvTasks.Items.Clear();
            // Sorted by start time, so the row order can differ from the processor's own order.
            foreach (ScheduledTask task in ScheduleTaskProcessor.TaskList.OrderBy(t => t.StartTime))
            {
                var item = new ListViewItem(new string[]
                {
                    task.Name,
                    task.StartTime.ToString(task.Daily ? "HH:mm:ss" : "yyyy-MM-dd HH:mm:ss"),
                    Lang.Get(task.Daily ? "ScheduleDaily" : "ScheduleOnce"),
                    TimeProcessor.SecondToFormattedTimeNoDay(task.Duration),
                    !task.RepeatEnabled ? "1" : task.RepeatStopManually ? Lang.Get("ScheduleStopManually") : task.RepeatStopCount.ToString(),
                    Lang.Get(task.Shutdown ? "Yes" : "No"),
                    Lang.Get("ScheduleStatus" + task.Status.ToString()),
                });
                item.Tag = task;
                // Reselection works by name, so it survives the rebuild that follows Edit when the
                // name is kept.
                item.Selected = task.Name == selected;
                this.lvTasks.Items.Add(item);
            }
            this.lvTasks.EndUpdate();
        }

        #endregion

        #region Designer controls

        /// <summary>
        /// Docked controls are laid out in reverse order of adding: the buttons, added last, take
        /// the bottom edge, the fields sit above them and the list fills the rest.
        /// </summary>
        private void InitializeComponent()
        {
            this.lvTasks = new ListView();
            this.txtName = new TextBox();
            this.dtpStart = new DateTimePicker();
            this.rbOnce = new RadioButton();
            this.rbDaily = new RadioButton();
            this.nudDuration = new NumericUpDown();
            this.chkRepeat = new CheckBox();
            this.nudRepeatCount = new NumericUpDown();
            this.chkStopManually = new CheckBox();
            this.chkShutdown = new CheckBox();
            this.lblMessage = new Label();
            this.btnAdd = new Button();
            this.btnEdit = new Button();
            this.btnRemove = new Button();
            this.btnStop = new Button();
            this.SuspendLayout();

            this.lvTasks.Name = "lvTasks";
            this.lvTasks.View = View.Details;
            this.lvTasks.FullRowSelect = true;
            this.lvTasks.MultiSelect = false;
            this.lvTasks.HideSelection = false;
            this.lvTasks.Dock = DockStyle.Fill;
            foreach (string key in new string[] { "ScheduleTaskName", "ScheduleStartTime", "ScheduleRepeatMode", "Duration", "ScheduleRepeat", "ScheduleShutdownShort", "Status" })
            {
                this.lvTasks.Columns.Add(Lang.Get(key), DpiProcessor.GetScaledValue(key == "ScheduleStartTime" ? 140 : 90, ScaleXY.X));
            }
            this.lvTasks.SelectedIndexChanged += new EventHandler(this.lvTasks_SelectedIndexChanged);

            this.txtName.Name = "txtName";
            this.txtName.Width = DpiProcessor.GetScaledValue(220, ScaleXY.X);
            this.dtpStart.Name = "dtpStart";
            this.dtpStart.Format = DateTimePickerFormat.Custom;
            this.dtpStart.CustomFormat = "yyyy-MM-dd HH:mm:ss";
            this.dtpStart.Width = DpiProcessor.GetScaledValue(180, ScaleXY.X);
            this.rbOnce.Name = "rbOnce";
            this.rbOnce.Text = Lang.Get("ScheduleOnce");
            this.rbOnce.AutoSize = true;
            this.rbDaily.Name = "rbDaily";
            this.rbDaily.Text = Lang.Get("ScheduleDaily");
            this.rbDaily.AutoSize = true;
            this.nudDuration.Name = "nudDuration";
            this.nudDuration.Minimum = 1;
            this.nudDuration.Maximum = 24 * 3600;
            this.chkRepeat.Name = "chkRepeat";
            this.chkRepeat.Text = Lang.Get("ScheduleRepeat");
            this.chkRepeat.AutoSize = true;
            this.chkRepeat.CheckedChanged += new EventHandler(this.chkRepeat_CheckedChanged);
            this.nudRepeatCount.Name = "nudRepeatCount";
            this.nudRepeatCount.Minimum = 1;
            this.nudRepeatCount.Maximum = 1000;
            this.chkStopManually.Name = "chkStopManually";
            this.chkStopManually.Text = Lang.Get("ScheduleStopManually");
            this.chkStopManually.AutoSize = true;
            this.chkStopManually.CheckedChanged += new EventHandler(this.chkRepeat_CheckedChanged);
            this.chkShutdown.Name = "chkShutdown";
            this.chkShutdown.Text = Lang.Get("ScheduleShutdown");
            this.chkShutdown.AutoSize = true;
            this.lblMessage.Name = "lblMessage";
            this.lblMessage.ForeColor = Color.Red;
            this.lblMessage.AutoSize = true;

            var buttons = new FlowLayoutPanel() { Dock = DockStyle.Bottom, AutoSize = true, Padding = DpiProcessor.GetScaledPadding(new Padding(8)) };
            foreach (var pair in new Tuple<Button, string, EventHandler>[]
            {
                Tuple.Create(this.btnAdd, "Add", new EventHandler(this.btnAdd_Click)),
                Tuple.Create(this.btnEdit, "Edit", new EventHandler(this.btnEdit_Click)),
                Tuple.Create(this.btnRemove, "Remove", new EventHandler(this.btnRemove_Click)),
                Tuple.Create(this.btnStop, "Stop", new EventHandler(this.btnStop_Click)),
            })
            {
                pair.Item1.Name = "btn" + pair.Item2;
                pair.Item1.Text = Lang.Get(pair.Item2);
                pair.Item1.AutoSize = true;
                pair.Item1.Click += pair.Item3;
                buttons.Controls.Add(pair.Item1);
            }
            buttons.Controls.Add(this.lblMessage);

            var fields = new TableLayoutPanel() { Dock = DockStyle.Bottom, AutoSize = true, ColumnCount = 2, Padding = DpiProcessor.GetScaledPadding(new Padding(8)) };
            AddField(fields, "ScheduleTaskName", this.txtName);
            AddField(fields, "ScheduleStartTime", this.dtpStart);
            AddField(fields, "ScheduleRepeatMode", Row(this.rbOnce, this.rbDaily));
            AddField(fields, "ScheduleDurationSeconds", this.nudDuration);
            AddField(fields, "ScheduleRepeat", Row(this.chkRepeat, this.nudRepeatCount, new Label() { Text = Lang.Get("ScheduleTimes"), AutoSize = true }, this.chkStopManually));
            AddField(fields, "", this.chkShutdown);

            this.Controls.Add(this.lvTasks);
            this.Controls.Add(fields);
            this.Controls.Add(buttons);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private static void AddField(TableLayoutPanel table, string labelKey, Control control)
        {
            // With ColumnCount 2, the label and the control fill one row of the table. An empty
            // key gives a blank label, so the shutdown box sits in the control column.
            table.Controls.Add(new Label() { Text = labelKey.Length > 0 ? Lang.Get(labelKey) : "", AutoSize = true, Anchor = AnchorStyles.Left });
            table.Controls.Add(control);
        }

        private static FlowLayoutPanel Row(params Control[] controls)
        {
            // The margin is removed so a row of controls lines up with the single controls in the
            // same column.
            var row = new FlowLayoutPanel() { AutoSize = true, WrapContents = false, Margin = Padding.Empty };
            row.Controls.AddRange(controls);
            return row;
        }

        #endregion
    }
}
