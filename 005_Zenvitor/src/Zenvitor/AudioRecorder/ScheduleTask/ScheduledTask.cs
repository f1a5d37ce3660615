/*
 * ScheduledTask describes one timed recording, either one-off or tied to chosen weekdays.
 * IsStartTime checks a given clock time against the start time using a one-second window. Start
 * builds a Record, subscribes to the static Rec events and starts recording through
 * RecordProcessor. Each stop or error event from the recorder counts one attempt. It then either
 * starts recording again or calls Stop, which unsubscribes, moves a daily task forward a day and
 * may shut the computer down. Status changes raise PropertyChanged.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.ComponentModel;
using Zenvitor.AudioRecorder.Recording;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Controls;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Utilities;
using System.Diagnostics;
using System.Threading;

namespace Zenvitor.AudioRecorder.ScheduleTask
{
    /// <summary>
    /// A fresh task is Waiting with StartTime at DateTime.MaxValue, so it is not outdated until
    /// StartTime is assigned.
    /// </summary>
    public class ScheduledTask : INotifyPropertyChanged
    {
        /// <summary>
        /// The empty delegate lets Status raise the event without a null check when nobody has
        /// subscribed.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged = delegate { };

        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        public TaskStatus Status
        {
            get { return status; }
            // The setter is private, so only the task's own lifecycle moves Status, and the event
            // fires only on a real change.
            private set
            {
                if (status != value)
                {
                    status = value;
                    PropertyChanged(this, new PropertyChangedEventArgs("Status"));
                }
            }
        }

        public DateTime StartTime
        {
            get { return startTime; }
            // Any assignment recomputes Status and overwrites whatever it was, Running included. A
            // one-off time that has already passed gives Stopped; anything else gives Waiting.
            set
            {
                startTime = value;
                Status = Outdate ? TaskStatus.Stopped : TaskStatus.Waiting;
            }
        }
        /// <summary>
        /// Duration is in seconds; CreateRecord turns it into milliseconds, so 60 becomes 60000.
        /// </summary>
        public int Duration
        {
            get { return duration; }
            set { duration = value; }
        }
        public bool Shutdown
        {
            get { return shutdown; }
            set { shutdown = value; }
        }
        public bool Daily
        {
            get { return daily; }
            set { daily = value; }
        }
        public bool RepeatEnabled
        {
            get { return repeatEnabled; }
            set { repeatEnabled = value; }
        }
        public bool RepeatStopManually
        {
            get { return repeatStopManually; }
            set { repeatStopManually = value; }
        }
        /// <summary>
        /// This is the total number of recordings when repeat is on. With 3, the stop handler
        /// restarts after counts 1 and 2 and calls Stop(Finished) when the count reaches 3.
        /// </summary>
        public int RepeatStopCount
        {
            get { return repeatStopCount; }
            set { repeatStopCount = value; }
        }
        public int RepeatedCount
        {
            get { return repeatedCount; }
            private set { repeatedCount = value; }
        }
        /// <summary>
        /// Holds values of DayOfWeek cast to int (0 is Sunday, 6 is Saturday). The list is returned
        /// directly, so callers fill it in place.
        /// </summary>
        public List<int> DaysOn
        {
            get { return daysOn; }
        }

        /// <summary>
        /// Start logs this text. For daily tasks every day is followed by ", ", including the last
        /// one.
        /// </summary>
        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("Name:");
            sb.Append(Name);
            sb.Append(", Start time:");
            sb.Append(StartTime.ToString());
            sb.Append(", Duration:");
            sb.Append(Duration);
            sb.Append(", Shutdown:");
            sb.Append(Shutdown ? "Yes" : "No");

            sb.Append(", Daily:");
            if (Daily)
            {
                sb.Append("Yes, Days:");
                foreach (int day in DaysOn)
                {
                    sb.Append(day);
                    sb.Append(", ");
                }
            }
            else
            {
                sb.Append("No, ");
            }

            sb.Append("Repeat:");
            if (RepeatEnabled)
            {
                sb.Append("Yes, Stop:");
                if (RepeatStopManually)
                {
                    sb.Append("manually");
                }
                else
                {
                    sb.Append(RepeatStopCount);
                }
            }
            else
            {
                sb.Append("No");
            }

            return sb.ToString();
        }

        /// <summary>
        /// A daily task is never outdated. A one-off task counts as outdated from the exact start
        /// moment onward, so assigning the current time gives Stopped.
        /// </summary>
        public bool Outdate
        {
            get
            {
                return !Daily && DateTime.Now >= StartTime;
            }
        }

        /// <summary>
        /// The result is true only while 0 &lt;= elapsed &lt; 1 second. With a start of 08:00:00,
        /// 08:00:00.6 matches and 08:00:01.0 does not, so a caller must check at least once a
        /// second. Daily tasks compare only weekday and time of day and ignore StartTime's date.
        /// </summary>
        public bool IsStartTime(DateTime curTime)
        {
            double dist;

            if (Daily)
            {
                if (DaysOn.Contains((int)curTime.DayOfWeek))
                {
                    dist = curTime.TimeOfDay.TotalSeconds - StartTime.TimeOfDay.TotalSeconds;
                    if (dist >= 0 && dist < 1)
                    {
                        log.DebugFormat("Task {0} daily start time reached, {1}, {2}, {3}.", 
                            Name, startTime, curTime.DayOfWeek.ToString(), curTime);
                        return true;
                    }
                }
            }
            else
            {
                dist = (curTime - StartTime).TotalSeconds;
                if (dist >= 0 && dist < 1)
                {
                    log.DebugFormat("Task {0} start time reached, {1}.", Name, startTime);
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Events are bound before recording starts so the handlers receive what the recorder
        /// raises once it runs. On failure they are unbound again and the task ends Stopped.
        /// </summary>
        public void Start()
        {
            if (Status == TaskStatus.Running)
                return;

            log.InfoFormat("Schedule task starting, details is {0}.", ToString());

            RepeatedCount = 0;

            // 绑定录音模块事件
            BindRecEvents();

            // 创建录音对象
            CreateRecord();

            // 开始录音
            if (!RecordProcessor.Start(record))
            {
                Status = TaskStatus.Stopped;
                UnbindRecEvents();

                log.ErrorFormat("Task {0} failed to start, start recordign failed.", Name);
                return;
            }

            // 更新状态
            Status = TaskStatus.Running;

            log.DebugFormat("Task {0} started.", Name);
        }

        /// <summary>
        /// Only a task that is not Stopped or Waiting gets past the guard. A daily task goes back
        /// to Waiting with StartTime a day later; a one-off task ends Stopped. OnTaskStopped then
        /// releases the recorder.
        /// </summary>
        public void Stop(TaskStopReason reason)
        {
            if (Status == TaskStatus.Stopped || Status == TaskStatus.Waiting)
            {
                log.ErrorFormat("Trying Stop task {0} while {1} status, {2}.", 
                    Name, Status.ToString(), reason.ToString());
                return;
            }

            // 更新状态
            if (Daily)
            {
                Status = TaskStatus.Waiting;
                UpdateStartTimeForDaily();
            }
            else
            {
                Status = TaskStatus.Stopped;
            }

            RepeatedCount = 0;

            log.DebugFormat("Task {0} stoped, {1}.", Name, reason.ToString());

            OnTaskStopped(reason);
        }

        /// <summary>
        /// The recorder is stopped only if it is still recording. Shutdown happens only for
        /// Finished, so an error, a deletion or a manual stop never turns the computer off.
        /// </summary>
        private void OnTaskStopped(TaskStopReason reason)
        {
            log.DebugFormat("{0}: OnTaskStopped {1}.", Name, reason.ToString());

            // 停止录音，如果存在
            if (Zenvitor.RecordAudio.Rec.Status == Zenvitor.RecordAudio.enumRecState.Rec)
            {
                RecordProcessor.Stop();
            }

            // 解绑录音模块事件
            UnbindRecEvents();

            // 关闭计算机
            if (Shutdown && reason == TaskStopReason.Finished)
            {
                ShutdownComputer();
            }
        }

        /// <summary>
        /// Adds exactly 24 hours: a Monday 08:00 start becomes Tuesday 08:00. Through the StartTime
        /// setter it also resets Status to Waiting.
        /// </summary>
        public void UpdateStartTimeForDaily()
        {
            if (Daily)
            {
                this.StartTime += new TimeSpan(24, 0, 0);
            }
        }

        /// <summary>
        /// The Rec events are static and shared by every task, so each task subscribes its own
        /// handlers. Every stop path has to unbind them, or a finished task would keep reacting to
        /// later recordings.
        /// </summary>
        private void BindRecEvents()
        {
            Zenvitor.RecordAudio.Rec.onStart += new Zenvitor.RecordAudio.Rec.onStartEventHandler(OnRecStart);
            Zenvitor.RecordAudio.Rec.onError += new Zenvitor.RecordAudio.Rec.onErrorEventHandler(OnRecError);
            Zenvitor.RecordAudio.Rec.onStopped += new Zenvitor.RecordAudio.Rec.onStoppedEventHandler(OnRecStopped);

            log.DebugFormat("{0}: Rec events binded.", Name);
        }

        private void UnbindRecEvents()
        {
            // A new delegate still removes the earlier subscription because delegate equality
            // compares target and method.
            Zenvitor.RecordAudio.Rec.onStart -= new Zenvitor.RecordAudio.Rec.onStartEventHandler(OnRecStart);
            Zenvitor.RecordAudio.Rec.onError -= new Zenvitor.RecordAudio.Rec.onErrorEventHandler(OnRecError);
            Zenvitor.RecordAudio.Rec.onStopped -= new Zenvitor.RecordAudio.Rec.onStoppedEventHandler(OnRecStopped);

            log.DebugFormat("{0}: Rec events unbinded...", Name);
        }

        /// <summary>
        /// The privilege-based API is tried first. If it reports failure, shutdown.exe runs with -s
        /// -f -t 0, meaning shut down, force programs closed and wait zero seconds. Any exception
        /// is only logged.
        /// </summary>
        private void ShutdownComputer()
        {
            try
            {
                // Xp系统的关机方式不再支持，使用原来的方式；VISTA及以上版本使用SE_SHUTDOWN_NAME提示权限的方式
                if (!SystemOperation.ShutDown())
                {
                    Process shutdown = new Process();

                    shutdown.StartInfo.FileName = "shutdown";
                    shutdown.StartInfo.Arguments = " -s -f -t 0"; //like "shutdown -s -t 60"
                    shutdown.StartInfo.CreateNoWindow = true;
                    shutdown.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
                    shutdown.Start();
                    shutdown.WaitForExit();
                }
            }
            catch (Exception e)
            {
                log.ErrorFormat("{0}: Error while shuting down, {1}.", Name, e.Message);
            }
        }

        private void OnRecStart(string sessionID)
        {
            log.InfoFormat("Task {0}: OnRecStart:{1}, {2} times.", Name, sessionID, RepeatedCount);
        }

        /// <summary>
        /// An error counts as an attempt. If repeats remain, the same Record, with the same output
        /// file, is started again; otherwise the task stops with ErrorOccurred.
        /// </summary>
        private void OnRecError(Zenvitor.RecordAudio.enumErrorCode erroCode, string message)
        {
            log.ErrorFormat("Task {0}: OnRecError: {1}, {2}, {3} times, {4} total.",
                Name, erroCode.ToString(), message, RepeatedCount, RepeatStopCount);

            RepeatedCount++;
            if (RepeatEnabled && RepeatedCount < RepeatStopCount)
            {
                if (RecordProcessor.Start(record))
                    return;
            }

            Stop(TaskStopReason.ErrorOccurred);
        }

        /// <summary>
        /// A completed recording counts as an attempt. The restart runs on a new thread so this
        /// handler returns to the recorder first. With repeat off, the first completion finishes
        /// the task.
        /// </summary>
        private void OnRecStopped(Zenvitor.RecordAudio.enumRecStopType stopType, string outputFile, 
            bool fileDeleted, long duration, long size)
        {
            log.InfoFormat("Task {0}: OnRecCompleted: {1}, {2} times done, {3} total.", 
                Name, outputFile, RepeatedCount, RepeatStopCount);

            RepeatedCount++;

            if (RepeatEnabled && (RepeatStopManually || RepeatedCount < RepeatStopCount))
            {
                new Thread(new ThreadStart(() =>
                {
                    RepeateStartRecording();
                })).Start();
            }
            else
            {
                Stop(TaskStopReason.Finished);
            }
        }

        /// <summary>
        /// Runs on the UI thread via UiInvoke. It waits at most 10 × 100 ms, pumping messages, for
        /// the recorder to leave its active states, then starts anyway with a fresh time-stamped
        /// file name. A failed start stops the task with ErrorOccurred.
        /// </summary>
        private void RepeateStartRecording()
        {
            SafeCallback sc = new SafeCallback(() =>
            {
                int pendingCount = 0;
                while (pendingCount < 10
                    && (RecordProcessor.IsRecording || (Zenvitor.RecordAudio.Rec.Status != Zenvitor.RecordAudio.enumRecState.Stopped && Zenvitor.RecordAudio.Rec.Status != Zenvitor.RecordAudio.enumRecState.Error)))
                {
                    log.WarnFormat("Task {0}: Pending for reapeat starting, cur rec status is {1}, process record {2}.",
                        Name, Zenvitor.RecordAudio.Rec.Status.ToString(), RecordProcessor.IsRecording.ToString());
                    pendingCount++;

                    Thread.Sleep(100);
                    Application.DoEvents();
                }

                record.OutputFile = GetTaskRecordOutputFileName(record.FileFormat);
                if (!RecordProcessor.Start(record))
                {
                    Stop(TaskStopReason.ErrorOccurred);
                }
            });

            ScheduleTaskProcessor.UiInvoke(sc);
        }

        /// <summary>
        /// Builds RecOutputDir\&lt;name&gt;_&lt;datetime&gt;.&lt;format&gt;, with disallowed
        /// characters removed from the name and the format lower-cased. A task "News" with format
        /// "MP3" gives News_&lt;stamp&gt;.mp3. Any exception yields "".
        /// </summary>
        private string GetTaskRecordOutputFileName(string fileFormat = "")
        {
            try
            {
                return System.IO.Path.Combine(AppConfig.RecOutputDir,
                    string.Format("{0}_{1}.{2}", FileNameProcessor.RemoveErrorChars(Name),
                    FileNameProcessor.GenerateFileName(FileNameRule.Datetime), fileFormat.ToLower()));
            }
            catch (Exception e)
            {
                log.ErrorFormat("Failed to create file name for task, {0}, {1}, {2}.", Name, fileFormat, e.Message);
            }

            return "";
        }

        /// <summary>
        /// Each Record cuts itself off after Duration, so OnRecStopped marks the end of one timed
        /// recording.
        /// </summary>
        private void CreateRecord()
        {
            record = new Record();
            record.StopType = Zenvitor.RecordAudio.enumRecStopType.StopAfter;
            record.StopDuration = Duration * 1000;
            record.FileFormat = AppConfig.RecAudioFormat;
            record.OutputFile = GetTaskRecordOutputFileName(record.FileFormat);
        }

        public enum TaskStatus
        {
            Stopped,
            Running,
            Waiting,
            Pending,
        }

        public enum TaskStopReason
        {
            Finished,   // Normally finished.
            Deleted,    // Deleted by user.
            Manual,     // Stop by user.
            ErrorOccurred, // Error occurred.
        }

        log4net.ILog log = log4net.LogManager.GetLogger(typeof(ScheduledTask));
        /// <summary>
        /// Created by Start and reused by every repeat of the same run.
        /// </summary>
        Record record;
        
        string name = "";                       // 任务名
        TaskStatus status = TaskStatus.Waiting; // 任务状态
        DateTime startTime = DateTime.MaxValue; // 开始时间
        int duration = 60;                      // 持续时间(秒)
        bool shutdown;                          // 录音完毕是否关机
        bool daily;                             // 是否每天录音
        bool repeatEnabled;                     // 是否允许重复录音
        bool repeatStopManually;                // 录音是否需要手动停止
        /// <summary>
        /// The default of 10 applies until the caller or TaskIO sets another value.
        /// </summary>
        int repeatStopCount = 10;               // 重复录音结束次数
        int repeatedCount;                      // 重复录音次数
        List<int> daysOn = new List<int>();     // 每天哪几天录音
    }
}
