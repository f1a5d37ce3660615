/*
 * Keeps the recording jobs in a name-keyed dictionary guarded by one lock, loads them from and
 * saves them to XML through TaskIO, and drives them with a one-second Windows Forms timer.
 * Initialize must run first: it loads the saved list and then starts the timer. Each tick scans
 * the jobs, asks UiCaller to start one that is due, and works out what to report: a running job,
 * the countdown to the nearest waiting job, or nothing. That state is held in CurNotifyArgs, whose
 * setter passes it to attached observers only when it changes, so listeners hear once per change
 * rather than once per tick.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using Zenvitor.AudioRecorder.Controls;

namespace Zenvitor.AudioRecorder.Processors
{
    public static class ScheduleTaskProcessor
    {
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(ScheduleTaskProcessor));

        public static ISafeInvokable UiCaller { get; set; }

        /// <summary>
        /// Routes a callback through UiCaller; while UiCaller is null the callback is silently
        /// dropped, so due jobs are not started until a caller is set.
        /// </summary>
        public static void UiInvoke(SafeCallback cb)
        {
            if (UiCaller != null)
            {
                UiCaller.SafeInvokeCallback(cb);
            }
        }

        /// <summary>
        /// Loads before starting the timer so the first tick already sees the saved jobs; calling
        /// it again reloads the list, but RunTasks keeps the timer that already exists.
        /// </summary>
        public static void Initialize()
        {
            log.Debug("Task processor initializing...");

            LoadTasks();

            RunTasks();
        }

        /// <summary>
        /// Returns a fresh copy taken under the lock, so callers can enumerate or change the
        /// returned list without touching the shared dictionary; the job objects themselves are
        /// shared, not copied.
        /// </summary>
        public static List<ScheduleTask.ScheduledTask> TaskList
        {
            get
            {
                List<ScheduleTask.ScheduledTask> list = new List<ScheduleTask.ScheduledTask>();

                lock (taskListMutexObj)
                {
                    list.AddRange(taskList.Values);
                }

                return list;
            }
        }

        /// <summary>
        /// True when at least one stored job is not Outdate; an empty list gives false.
        /// </summary>
        public static bool HasTask()
        {
            lock (taskListMutexObj)
            {
                foreach (ScheduleTask.ScheduledTask task in taskList.Values)
                {
                    if (!task.Outdate)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// ReadTaskListFromFile takes the same lock again; a C# lock is reentrant on the same
        /// thread, so the nesting does not block.
        /// </summary>
        public static void LoadTasks()
        {
            lock (taskListMutexObj)
            {
                ReadTaskListFromFile();
            }
        }

        public static void SaveTasks()
        {
            lock (taskListMutexObj)
            {
                SaveTaskListToFile();
            }
        }

        /// <summary>
        /// Names are unique keys: a null job or a name already present returns false and changes
        /// nothing. The save runs after the lock is released, and a failed save is only logged, so
        /// true means the job is in memory, not necessarily on disk.
        /// </summary>
        public static bool AddTask(ScheduleTask.ScheduledTask task)
        {
            if (task == null) return false;

            lock (taskListMutexObj)
            {
                if (taskList.ContainsKey(task.Name))
                {
                    return false;
                }

                taskList.Add(task.Name, task);

                log.DebugFormat("Task added, {0}.", task.Name);
            }

            SaveTaskListToFile();

            return true;
        }

        /// <summary>
        /// Stops the job with reason Deleted before dropping it, then saves. An unknown name is
        /// still logged and saved. When the list becomes empty the reported state is reset at once
        /// instead of waiting for the next tick.
        /// </summary>
        public static void RemoveTask(string taskName)
        {
            if (String.IsNullOrEmpty(taskName))
            {
                return;
            }

            bool taskEmpty = false;

            lock (taskListMutexObj)
            {
                if (taskList.ContainsKey(taskName) && taskList[taskName] != null)
                {
                    taskList[taskName].Stop(Zenvitor.AudioRecorder.ScheduleTask.ScheduledTask.TaskStopReason.Deleted);
                }

                taskList.Remove(taskName);

                log.DebugFormat("Task removed, {0}.", taskName);

                taskEmpty = (taskList.Count == 0);
            }

            SaveTaskListToFile();

            if (taskEmpty)
            {
                CurNotifyArgs = ScheduleTaskProcessor.NotifyArgs.Empty;
            }
        }

        /// <summary>
        /// Stops the job with reason Manual but keeps it in the list; empty or unknown names are
        /// ignored.
        /// </summary>
        public static void StopTask(string taskName)
        {
            if (String.IsNullOrEmpty(taskName))
            {
                return;
            }

            lock (taskListMutexObj)
            {
                if (taskList.ContainsKey(taskName) && taskList[taskName] != null)
                {
                    taskList[taskName].Stop(Zenvitor.AudioRecorder.ScheduleTask.ScheduledTask.TaskStopReason.Manual);
                }
            }
        }

        public static ScheduleTask.ScheduledTask GetTask(string taskName)
        {
            if (String.IsNullOrEmpty(taskName))
            {
                return null;
            }

            lock (taskListMutexObj)
            {
                if (taskList.ContainsKey(taskName))
                {
                    return taskList[taskName];
                }
            }

            return null;
        }

        /// <summary>
        /// Empty names, unknown names and null entries all report Stopped, so a missing job looks
        /// the same as a stopped one.
        /// </summary>
        public static ScheduleTask.ScheduledTask.TaskStatus GetTaskStatus(string taskName)
        {
            if (String.IsNullOrEmpty(taskName))
            {
                return ScheduleTask.ScheduledTask.TaskStatus.Stopped;
            }

            lock (taskListMutexObj)
            {
                if (taskList.ContainsKey(taskName) && taskList[taskName] != null)
                {
                    return taskList[taskName].Status;
                }
            }

            return ScheduleTask.ScheduledTask.TaskStatus.Stopped;
        }

        /// <summary>
        /// Unlike the other lookups there is no empty-name check; a null name reaches
        /// Dictionary.ContainsKey, which throws ArgumentNullException, so callers must pass a
        /// non-null name.
        /// </summary>
        public static bool TaskExist(string taskName)
        {
            lock (taskListMutexObj)
            {
                return taskList.ContainsKey(taskName);
            }
        }

        /// <summary>
        /// Only the first call creates the timer. A Windows Forms timer raises Tick on the thread
        /// that created it and needs that thread's message loop, so Initialize belongs on the UI
        /// thread.
        /// </summary>
        private static void RunTasks()
        {
            if (timmer != null)
            {
                return;
            }

            timmer = new Timer();
            // Twice a second: a tick interval a little over a second could step over a task's
            // one-second start window (IsStartTime).
            timmer.Interval = 500;
            timmer.Tick += (param0, param1) => OnTick();
            timmer.Start();
        }

        /// <summary>
        /// A running job takes precedence over waiting ones in the report; among Waiting jobs not
        /// yet due, the one with the earliest StartTime becomes comingTask. If several jobs are
        /// running or due in one pass, only the last one enumerated is kept.
        /// </summary>
        private static void OnTick()
        {
            DateTime timeMin = DateTime.MaxValue;
            DateTime timeNow = DateTime.Now;

            ScheduleTask.ScheduledTask startingTask = null;
            ScheduleTask.ScheduledTask runningTask = null;
            ScheduleTask.ScheduledTask comingTask = null;

            lock (taskListMutexObj)
            {
                foreach (ScheduleTask.ScheduledTask task in taskList.Values)
                {
                    if (task == null)
                    {
                        continue;
                    }

                    // Jobs that are not Waiting are left out of scheduling; only Running ones are
                    // remembered for the report.
                    if (task.Status != ScheduleTask.ScheduledTask.TaskStatus.Waiting)
                    {
                        if (task.Status == ScheduleTask.ScheduledTask.TaskStatus.Running)
                        {
                            runningTask = task;
                        }

                        continue;
                    }
                
                    // A due job is left out of the countdown search, since it is about to be started.
                    if (task.IsStartTime(timeNow))
                    {
                        startingTask = task;
                        continue;
                    }

                    if (timeMin > task.StartTime)
                    {
                        timeMin = task.StartTime;
                        comingTask = task;
                    }
                }
            }

            if (runningTask != null)
            {
                CurNotifyArgs = new NotifyArgs(true, false, 0, runningTask.Name);
            }
            else if (comingTask != null)
            {
                // Truncated to whole seconds: a start 5.7 s away reports 5. A negative span, where
                // the start time has passed without IsStartTime matching, leaves the previous
                // state unchanged.
                int span = (int)(timeMin - timeNow).TotalSeconds;
                if (span >= 0)
                {
                    CurNotifyArgs = new NotifyArgs(false, true, span, comingTask.Name);
                }
            }
            else
            {
                // Nothing is running and nothing is waiting.
                CurNotifyArgs = ScheduleTaskProcessor.NotifyArgs.Empty;
            }
            
            // The report above is built from the statuses seen during this scan, before the start
            // is requested.
            if (startingTask != null)
            {
                log.DebugFormat("Task {0} starting...", startingTask.Name);

                // The start goes through UiInvoke, so it runs wherever UiCaller dispatches it.
                SafeCallback cb = () =>
                              {
                                  startingTask.Start();
                              };

                UiInvoke(cb);
            }
        }

        /// <summary>
        /// Values are copied and written under the lock; any exception is
        /// logged and swallowed, leaving the in-memory list as it is.
        /// </summary>
        private static void SaveTaskListToFile()
        {
            try
            {
                List<ScheduleTask.ScheduledTask> list = new List<ScheduleTask.ScheduledTask>();

                lock (taskListMutexObj)
                {
                    list.AddRange(taskList.Values);

                    ScheduleTask.TaskIO.SaveTaskListToXml(list);
                }
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Error while saving tasks to xml file, {0}.", ex.Message);
            }
        }

        /// <summary>
        /// Builds the replacement dictionary outside the lock and swaps it in under the lock.
        /// Outdated jobs are dropped, so they disappear from the file at the next save; for a
        /// duplicate name the first one read wins. A null result or an exception leaves the current
        /// list unchanged.
        /// </summary>
        private static void ReadTaskListFromFile()
        {
            try
            {
                List<ScheduleTask.ScheduledTask> readList = ScheduleTask.TaskIO.ReadTaskListFormXml();

                if (readList != null)
                {
                    Dictionary<string, ScheduleTask.ScheduledTask> newList = new Dictionary<string, ScheduleTask.ScheduledTask>();
                    foreach (ScheduleTask.ScheduledTask task in readList)
                    {
                        if (task != null)
                        {
                            if (task.Outdate)
                            {
                                log.InfoFormat("Task {0} outdate, delete it.", task.Name);
                                continue;
                            }

                            if (newList.ContainsKey(task.Name))
                            {
                                log.ErrorFormat("Same name task read from file, {0}.", task.Name);
                                continue;
                            }

                            newList.Add(task.Name, task);
                        }
                    }

                    lock (taskListMutexObj)
                    {
                        taskList.Clear();
                        taskList = newList;
                    }
                }
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Error while reading task form file, {0}.", ex.Message);
            }
        }
        
        /// <summary>
        /// Snapshot of what observers were last told; compared with Euqals so that an unchanged
        /// state is not sent again.
        /// </summary>
        private struct NotifyArgs
        {
            public bool HasRunningTask;
            public bool HasComingTask;
            public int CountDown;
            public string TaskName;

            public NotifyArgs(bool running, bool coming, int cd, string name)
            {
                HasRunningTask = running;
                HasComingTask = coming;
                CountDown = cd;
                TaskName = name;
            }

            public static NotifyArgs Empty
            {
                get
                {
                    return new NotifyArgs() 
                    { HasRunningTask = false, HasComingTask = false, CountDown = 0, TaskName = "" };
                }
            }

            /// <summary>
            /// CountDown only counts when HasComingTask is set. Two coming states for the same job
            /// at 12 and 11 differ, so a countdown notifies every second, while two running states
            /// for the same job are always equal.
            /// </summary>
            public bool Euqals(NotifyArgs obj)
            {
                if (TaskName != obj.TaskName)
                {
                    return false;
                }

                if (HasRunningTask != obj.HasRunningTask)
                {
                    return false;
                }

                if (HasComingTask != obj.HasComingTask)
                {
                    return false;
                }

                if (HasComingTask)
                {
                    return CountDown == obj.CountDown;
                }

                return true;
            }
        }

        /// <summary>
        /// Guards taskList and its replacement in ReadTaskListFromFile.
        /// </summary>
        private static object taskListMutexObj = new object();
        private static Dictionary<string, ScheduleTask.ScheduledTask> taskList = new Dictionary<string, Zenvitor.AudioRecorder.ScheduleTask.ScheduledTask>();

        private static Timer timmer = null;

        /// <summary>
        /// Receives running, coming, task name and countdown in seconds, on whichever thread set
        /// the state: the timer's thread or a RemoveTask caller.
        /// </summary>
        public interface IScheduleTaskNotifyObserver
        {
            void OnScheduleTaskNotify(bool running, bool coming, string taskName, int countDown);
        }

        private static object notifyObsvMutexObj = new object();

        private static List<IScheduleTaskNotifyObserver> notifyObservers = new List<IScheduleTaskNotifyObserver>();

        private static NotifyArgs curNotifyArgs = NotifyArgs.Empty;

        /// <summary>
        /// The setter is the only path to Notify; assigning an equal value does nothing.
        /// </summary>
        private static NotifyArgs CurNotifyArgs
        {
            get { return curNotifyArgs; }
            set
            {
                if (!curNotifyArgs.Euqals(value))
                {
                    curNotifyArgs = value;

                    Notify(curNotifyArgs);
                }
            }
        }

        /// <summary>
        /// The same observer may be added twice and is then called twice per change;
        /// DetacthObserver removes one occurrence per call.
        /// </summary>
        public static void AttacthObserver(IScheduleTaskNotifyObserver observer)
        {
            lock (notifyObsvMutexObj)
            {
                notifyObservers.Add(observer);
            }
        }

        public static void DetacthObserver(IScheduleTaskNotifyObserver observer)
        {
            lock (notifyObsvMutexObj)
            {
                notifyObservers.Remove(observer);
            }
        }

        /// <summary>
        /// Observers are copied under the lock and called outside it, so an observer may attach or
        /// detach during its own callback without deadlock; null entries are skipped.
        /// </summary>
        private static void Notify(NotifyArgs args)
        {
            List<IScheduleTaskNotifyObserver> obsvList = new List<IScheduleTaskNotifyObserver>();
            lock (notifyObsvMutexObj)
            {
                obsvList.AddRange(notifyObservers);
            }

            foreach (IScheduleTaskNotifyObserver observer in obsvList)
            {
                if (observer != null)
                {
                    observer.OnScheduleTaskNotify
                    (
                        args.HasRunningTask,
                        args.HasComingTask,
                        args.TaskName,
                        args.CountDown
                    );
                }
            }
        }
    }
}
