/*
 * Scheduled recording. The Task dialog (ScheduleForm) over ScheduleTaskProcessor, whose
 * timer the start runs on the UI thread; due tasks record through RecordProcessor into the
 * recording folder, repeat as set, move on a day when daily, and ask SystemOperation to shut down
 * when finished (the native stand-in only writes the request down). Tasks persist in
 * scheduleTasks.xml (TaskIO).
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Xunit;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.ScheduleTask;
using Zenvitor.RecordAudio;

namespace Zenvitor.AudioRecorder.Tests
{
    /// <summary>
    /// Each test gets its own recording folder and an eight-character id appended to every task
    /// name. This lets FilesOf and Dispose tell this test's tasks and files apart from others the
    /// processor holds. Dispose removes those tasks, waits for any recording to end and restores
    /// the folder and format. Tests add tasks a couple of seconds ahead with Soon and poll the
    /// task's Status and RecordProcessor.IsRecording until the run ends. They then check the files,
    /// the next start time, the shutdown log or the tasks reloaded by LoadTasks. The last test
    /// drives the dialog's controls and buttons directly.
    /// </summary>
    [Collection("app")]
    public class ScheduleTests : IDisposable
    {
        private readonly string folder;
        /// <summary>
        /// Added after a space to task names and used in the folder name, so each test's tasks and
        /// files are its own.
        /// </summary>
        private readonly string id = Guid.NewGuid().ToString("N").Substring(0, 8);

        public ScheduleTests()
        {
            Ui.Start();
            folder = Path.Combine(Ui.Root, "sched-" + id);
            Directory.CreateDirectory(folder);
            AppConfig.RecOutputDir = folder;
            AppConfig.RecAudioFormat = "WAV";
            AppConfig.RecAudioQuality = "Standard";
        }

        public void Dispose()
        {
            // Only tasks whose names end in this test's id are removed, each on the UI thread.
            foreach (var task in ScheduleTaskProcessor.TaskList.Where(t => t.Name.EndsWith(id)))
            {
                Ui.Run(() => ScheduleTaskProcessor.RemoveTask(task.Name));
            }
            // Waits after the removals, so the next test does not begin while a task's recording
            // is still running.
            Ui.WaitFor(() => RecordProcessor.IsRecording ? null : "stopped");
            AppConfig.RecOutputDir = FileDirectoryProcessor.DefaultRecordingOutputDir;
            AppConfig.RecAudioFormat = "MP3";
        }

        private ScheduledTask Task(string name, DateTime start, int duration, bool daily = false)
        {
            // Duration is in seconds: a duration of 1 gives the one-second file checked in the
            // first test.
            var task = new ScheduledTask() { Name = name + " " + id, Daily = daily, Duration = duration };
            if (daily)
            {
                // Daily tasks here are on for all seven days, 0 to 6, the DayOfWeek values.
                task.DaysOn.AddRange(Enumerable.Range(0, 7));
            }
            task.StartTime = start;
            return task;
        }

        /// <summary>A whole second a little ahead, so the one-second timer meets it.</summary>
        private static DateTime Soon(int seconds)
        {
            DateTime now = DateTime.Now.AddSeconds(seconds);
            // Dropping the milliseconds makes, for example, 10:00:03.700 plus 2 s into 10:00:05, a
            // whole second, which IsStartTime matches throughout that second.
            return new DateTime(now.Year, now.Month, now.Day, now.Hour, now.Minute, now.Second);
        }

        private string[] FilesOf(ScheduledTask task)
        {
            // Recorded files start with the task name and an underscore. Sorting by name sorts
            // them by time, since the date and time follow.
            return Directory.GetFiles(folder, task.Name + "_*.wav").OrderBy(f => f).ToArray();
        }

        [Fact]
        public void DueTaskRecordsFilesNamedAfterItAndRepeatsAsSet()
        {
            // Starts in about 2 s, records 1 s and repeats with a stop count of 2, so two files
            // are expected.
            var task = Task("News", Soon(2), 1);
            task.RepeatEnabled = true;
            task.RepeatStopCount = 2;
            Assert.True(Ui.Run(() => ScheduleTaskProcessor.AddTask(task)));
            // The open dialog shows the task recording, then done, as the processor tells it.
            var form = Open();
            // The dialog is opened after AddTask, and each poll reads the task's status column.
            Ui.WaitFor(() => Status(form, task) == PlaybackTests.Lang("ScheduleStatusRunning") ? "running" : null, 6000);
            // The folder is read only after the last repeat ends and the recorder is idle.
            Ui.WaitFor(() => task.Status == ScheduledTask.TaskStatus.Stopped && !RecordProcessor.IsRecording ? "done" : null);
            Ui.WaitFor(() => Status(form, task) == PlaybackTests.Lang("ScheduleStatusStopped") ? "shown" : null);
            Ui.Run(() => form.Close());
            Ui.WaitClosed<ScheduleForm>();

            string[] files = FilesOf(task);
            Assert.Equal(2, files.Length);
            // The task name, an underscore, the date and time, then .wav.
            Assert.Matches(@"^News " + id + @"_\d{8}_\d{6}\.wav$", Path.GetFileName(files[0]));
            // One second of 44.1 kHz 16-bit stereo and the WAV header.
            Assert.Equal(176444, new FileInfo(files[0]).Length);
        }

        [Fact]
        public void DailyTaskMovesToTheNextDayAfterItRan()
        {
            // Kept so the moved start time can be compared with it.
            DateTime start = Soon(2);
            var task = Task("Daily", start, 1, true);
            Ui.Run(() => ScheduleTaskProcessor.AddTask(task));
            Ui.WaitFor(() => task.Status == ScheduledTask.TaskStatus.Running ? "running" : null, 6000);
            // The task goes back to Waiting, not Stopped, because a daily task waits for its next
            // day.
            Ui.WaitFor(() => task.Status == ScheduledTask.TaskStatus.Waiting && !RecordProcessor.IsRecording ? "waiting" : null);

            // Moved by exactly one day, since every day is on.
            Assert.Equal(start.AddDays(1), task.StartTime);
            Assert.Single(FilesOf(task));
        }

        [Fact]
        public void RemovedTaskDoesNotRun()
        {
            var task = Task("Removed", Soon(2), 1);
            Ui.Run(() => ScheduleTaskProcessor.AddTask(task));
            Ui.Run(() => ScheduleTaskProcessor.RemoveTask(task.Name));
            // The task is removed before its start; 3.5 s covers the 2 s lead and a tick of the
            // timer.
            Thread.Sleep(3500);

            Assert.False(ScheduleTaskProcessor.TaskExist(task.Name));
            // Status stays Waiting because the task never entered Running.
            Assert.Equal(ScheduledTask.TaskStatus.Waiting, task.Status);
            Assert.Empty(FilesOf(task));
        }

        [Fact]
        public void StopEndsARunningTask()
        {
            // A 30 s task that is stopped after about 1 s of recording.
            var task = Task("Stopped", Soon(2), 30);
            Ui.Run(() => ScheduleTaskProcessor.AddTask(task));
            Ui.WaitFor(() => task.Status == ScheduledTask.TaskStatus.Running ? "running" : null, 6000);
            Thread.Sleep(1000);

            var form = Open();
            Select(form, task.Name);
            // Stop is clicked with the running task selected in the list.
            Ui.Run(() => Ui.Field<Button>(form, "btnStop").PerformClick());
            Ui.WaitFor(() => !RecordProcessor.IsRecording ? "stopped" : null);
            Ui.Run(() => form.Close());

            Assert.Equal(ScheduledTask.TaskStatus.Stopped, task.Status);
            // 44 bytes is a bare WAV header, and 5 × 176400 allows up to 5 s of 44.1 kHz 16-bit
            // stereo, far below the 30 s set.
            Assert.InRange(new FileInfo(FilesOf(task).Single()).Length, 44, 5 * 176400);
        }

        [Fact]
        public void ShutDownWhenFinishedOnlyRecordsTheRequest()
        {
            string log = Path.Combine(Ui.Root, "power-" + id + ".log");
            // The variable names the file the shutdown request is written to; the id keeps it
            // apart from other runs.
            Environment.SetEnvironmentVariable("ZENVITOR_POWER_LOG", log);
            var task = Task("Shutdown", Soon(2), 1);
            task.Shutdown = true;
            Ui.Run(() => ScheduleTaskProcessor.AddTask(task));
            Ui.WaitFor(() => task.Status == ScheduledTask.TaskStatus.Running ? "running" : null, 6000);
            // The file appears only once the request is made, after the 1 s recording.
            Ui.WaitFor(() => File.Exists(log) ? "asked" : null);

            // Exactly one request line, with these flags and this reason, is written.
            Assert.Equal(new[] { "ExitWindowsEx flags=1 reason=0" }, File.ReadAllLines(log));
            Assert.Equal(ScheduledTask.TaskStatus.Stopped, task.Status);
        }

        [Fact]
        public void TasksAreReadBackAfterARestart()
        {
            // A daily task on days 1 and 3 only, tomorrow at 07:00 for 90 s, repeating until
            // stopped by hand, with shutdown when finished.
            var daily = Task("Morning", DateTime.Today.AddDays(1).AddHours(7), 90, true);
            daily.DaysOn.Clear();
            daily.DaysOn.AddRange(new[] { 1, 3 });
            daily.RepeatEnabled = true;
            daily.RepeatStopManually = true;
            daily.Shutdown = true;
            // The markup characters in the name check that the file stores the name and reads it
            // back intact.
            var once = Task("Evening <&>", DateTime.Today.AddDays(2).AddHours(20).AddMinutes(15), 600);
            once.RepeatEnabled = true;
            once.RepeatStopCount = 4;
            Ui.Run(() => ScheduleTaskProcessor.AddTask(daily));
            Ui.Run(() => ScheduleTaskProcessor.AddTask(once));

            // The start reads the file afresh.
            Ui.Run(() => ScheduleTaskProcessor.LoadTasks());
            var d = ScheduleTaskProcessor.GetTask(daily.Name);
            var o = ScheduleTaskProcessor.GetTask(once.Name);
            // A different object shows the values were read from the file and are not the instance
            // added before.
            Assert.NotSame(daily, d);
            Assert.Equal(daily.StartTime, d.StartTime);
            // The flags are compared as an array in the order Daily, RepeatEnabled,
            // RepeatStopManually, Shutdown.
            Assert.Equal(new[] { true, true, true, true }, new[] { d.Daily, d.RepeatEnabled, d.RepeatStopManually, d.Shutdown });
            Assert.Equal(new[] { 1, 3 }, d.DaysOn);
            Assert.Equal(90, d.Duration);
            Assert.Equal(once.StartTime, o.StartTime);
            Assert.Equal(new[] { false, true, false, false }, new[] { o.Daily, o.RepeatEnabled, o.RepeatStopManually, o.Shutdown });
            Assert.Equal(4, o.RepeatStopCount);
            Assert.Equal(600, o.Duration);
        }

        [Fact]
        public void ReadingDropsPastOneOffTasksAndMovesDailyTasksToTheirNextTime()
        {
            DateTime hourAgo = DateTime.Now.AddHours(-1);
            // Cut to whole seconds so that the start time read back can be compared exactly.
            hourAgo = hourAgo.AddTicks(-(hourAgo.Ticks % TimeSpan.TicksPerSecond));
            // A one-off task a day and an hour in the past, which loading drops.
            var past = Task("Past", hourAgo.AddDays(-1), 60);
            // A daily task started three days and an hour ago. Loading moves it to hourAgo plus
            // one day, 23 h from now, the next time that hour comes.
            var daily = Task("Every day", hourAgo.AddDays(-3), 60, true);
            Ui.Run(() => ScheduleTaskProcessor.AddTask(past));
            Ui.Run(() => ScheduleTaskProcessor.AddTask(daily));

            Ui.Run(() => ScheduleTaskProcessor.LoadTasks());
            Assert.False(ScheduleTaskProcessor.TaskExist(past.Name));
            Assert.Equal(hourAgo.AddDays(1), ScheduleTaskProcessor.GetTask(daily.Name).StartTime);
        }

        [Fact]
        public void StartTimeAndNextTimeRules()
        {
            // A fixed Monday at 08:00.
            DateTime monday = new DateTime(2030, 1, 7, 8, 0, 0);
            var once = new ScheduledTask() { StartTime = monday };
            Assert.True(once.IsStartTime(monday));
            // IsStartTime matches from the start time up to, but not including, one second later:
            // +900 ms matches, while +1 s and -100 ms do not.
            Assert.True(once.IsStartTime(monday.AddMilliseconds(900)));
            Assert.False(once.IsStartTime(monday.AddSeconds(1)));
            Assert.False(once.IsStartTime(monday.AddMilliseconds(-100)));
            Assert.Equal(ScheduledTask.TaskStatus.Waiting, once.Status);
            // Once its start has passed, a one-off task is Outdate and reports Stopped.
            once.StartTime = DateTime.Now.AddSeconds(-1);
            Assert.True(once.Outdate);
            Assert.Equal(ScheduledTask.TaskStatus.Stopped, once.Status);

            // A daily task matches its days at its time of day, whatever the date.
            var daily = new ScheduledTask() { Daily = true, StartTime = monday.AddDays(-70) };
            daily.DaysOn.Add((int)DayOfWeek.Monday);
            // A daily task is not Outdate, even 70 days after its start.
            Assert.False(daily.Outdate);
            Assert.True(daily.IsStartTime(monday.AddDays(7)));
            Assert.False(daily.IsStartTime(monday.AddDays(1)));
            // The update moves the start by one day, from 70 to 69 days back, not to the next
            // matching Monday.
            daily.UpdateStartTimeForDaily();
            Assert.Equal(monday.AddDays(-69), daily.StartTime);
        }

        private static ScheduleForm Open()
        {
            // Posted, so the test thread can go on and wait for the form to appear.
            Ui.Post(() => ScheduleForm.ShowForm(AudioRecorderForm.Instance));
            return Ui.WaitForForm<ScheduleForm>();
        }

        private static void Select(ScheduleForm form, string name)
        {
            Ui.Run(() =>
            {
                var list = Ui.Field<ListView>(form, "lvTasks");
                // Items are matched on Text, the task name; Single throws if the name is missing
                // or listed twice.
                list.Items.Cast<ListViewItem>().Single(i => i.Text == name).Selected = true;
            });
        }

        private static string Status(ScheduleForm form, ScheduledTask task)
        {
            // Subitem 6 is the column that shows the task's status text.
            return Ui.Run(() => Ui.Field<ListView>(form, "lvTasks").Items.Cast<ListViewItem>().Single(i => i.Text == task.Name).SubItems[6].Text);
        }

        [Fact]
        public void FormAddsEditsAndRemovesTasksAndRefusesBadInput()
        {
            var form = Open();
            var name = Ui.Field<TextBox>(form, "txtName");
            var start = Ui.Field<DateTimePicker>(form, "dtpStart");
            var message = Ui.Field<Label>(form, "lblMessage");
            int count = ScheduleTaskProcessor.TaskList.Count;

            // With the name still empty, Add shows ScheduleNameEmpty.
            Ui.Run(() => Ui.Field<Button>(form, "btnAdd").PerformClick());
            Assert.Equal(Zenvitor.CommUtilities.Lang.Get("ScheduleNameEmpty"), Ui.Run(() => message.Text));

            Ui.Run(() =>
            {
                name.Text = "Form " + form.GetHashCode() + " x";
                start.Value = DateTime.Now.AddMinutes(-5);
                Ui.Field<Button>(form, "btnAdd").PerformClick();
            });
            // A start 5 minutes in the past is refused, and the count shows nothing was added.
            Assert.Equal(Zenvitor.CommUtilities.Lang.Get("ScheduleTimePassed"), Ui.Run(() => message.Text));
            Assert.Equal(count, ScheduleTaskProcessor.TaskList.Count);

            string taskName = "Form " + id;
            DateTime at = DateTime.Now.AddHours(3);
            Ui.Run(() =>
            {
                name.Text = taskName;
                start.Value = at;
                // Duration 45 with shutdown on. Daily stays off because its radio button is not
                // touched.
                Ui.Field<NumericUpDown>(form, "nudDuration").Value = 45;
                Ui.Field<CheckBox>(form, "chkShutdown").Checked = true;
                Ui.Field<Button>(form, "btnAdd").PerformClick();
            });
            // An empty message means the task was added.
            Assert.Equal("", Ui.Run(() => message.Text));
            var task = ScheduleTaskProcessor.GetTask(taskName);
            Assert.Equal(45, task.Duration);
            Assert.True(task.Shutdown);
            Assert.False(task.Daily);
            // The stored start drops the picker's fraction of a second.
            Assert.Equal(at.AddTicks(-(at.Ticks % TimeSpan.TicksPerSecond)), task.StartTime);

            // What is typed stays while the dialog shows the states, for Edit and for Add.
            Select(form, taskName);
            Ui.Run(() =>
            {
                Ui.Field<RadioButton>(form, "rbDaily").Checked = true;
                Ui.Field<NumericUpDown>(form, "nudDuration").Value = 120;
            });
            // The pause lets the dialog update while the edits are still unsaved.
            Thread.Sleep(1500);
            Ui.Run(() => Ui.Field<Button>(form, "btnEdit").PerformClick());
            task = ScheduleTaskProcessor.GetTask(taskName);
            Assert.Equal(120, task.Duration);
            Assert.True(task.Daily);
            // Switching to daily in the dialog turns on all seven days.
            Assert.Equal(7, task.DaysOn.Count);

            Select(form, taskName);
            Ui.Run(() => name.Text = "Copy " + taskName);
            Thread.Sleep(1500);
            // Add with a task selected and a new name makes a copy with the duration of 120 set by
            // the edit above.
            Ui.Run(() => Ui.Field<Button>(form, "btnAdd").PerformClick());
            Assert.Equal(120, ScheduleTaskProcessor.GetTask("Copy " + taskName).Duration);

            Select(form, taskName);
            // Remove acts on the selected task.
            Ui.Run(() => Ui.Field<Button>(form, "btnRemove").PerformClick());
            Assert.False(ScheduleTaskProcessor.TaskExist(taskName));
            Ui.Run(() => form.Close());
            Ui.WaitClosed<ScheduleForm>();
        }
    }
}
