/*
 * TaskIO saves scheduled tasks to scheduleTasks.xml and rebuilds them from it. Saving writes the
 * XML as text, HTML-encoding only the name, and replaces the whole file. Loading skips any task
 * with no name, no start or an unparsable start. It moves daily tasks to their next occurrence and
 * then applies the repeat and week child elements. Small helpers turn attribute text into numbers
 * and booleans, falling back to defaults.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.IO;
using System.Web;
using System.Windows;

namespace Zenvitor.AudioRecorder.ScheduleTask
{
    static class TaskIO
    {
        /// <summary>
        /// 增加或修改任务，写到配置文件里
        /// </summary>
        /*
            <?xml version="1.0" encoding="utf-8" standalone="yes" ?> 
            <Tasks> 
 
                <task name ="test" start="20130505" duration="1200" shutdown="false" />
 
                <task name ="test2" start="20130606" duration="1200" shutdown="false" >
                    <repeat enabled="true" stopManually="false" stopCount="10" />
                    <week on="0,1,2,3,4,5,6" />
                </task>
 
            </Tasks>
         */
        public static void SaveTaskListToXml(List<ScheduledTask> tasks)
        {
            // A null list leaves the existing file untouched; an empty list writes an empty Tasks
            // element.
            if (tasks == null)
                return;

            StringBuilder sb = new StringBuilder();
            sb.Append(@"<?xml version=""1.0"" encoding=""utf-8"" standalone=""yes"" ?>" + "\r\n");
            sb.Append(@"<Tasks>" + "\r\n");

            foreach (ScheduledTask task in tasks)
            {
                // Booleans are written as "True"/"False", which the reader accepts
                // case-insensitively. The start is written with DateTime.ToString() and read back
                // with DateTime.TryParse, both in the current culture.
                string baseInfo = string.Format("\t<task name=\"{0}\" start=\"{1}\" duration=\"{2}\" shutdown=\"{3}\"  daily=\"{4}\">\r\n",
                    HttpUtility.HtmlEncode(task.Name), task.StartTime.ToString(), task.Duration, task.Shutdown, task.Daily);
                sb.Append(baseInfo);

                // Only an enabled repeat is written, so a disabled one loads back with the default
                // stopCount of 10.
                if (task.RepeatEnabled)
                {
                    string repeatInfo = string.Format("\t\t<repeat enabled=\"{0}\" stopManually=\"{1}\" stopCount=\"{2}\" />\r\n",
                        task.RepeatEnabled, task.RepeatStopManually, task.RepeatStopCount);
                    sb.Append(repeatInfo);
                }

                if (task.Daily)
                {
                    string week = "";
                    foreach (int day in task.DaysOn)
                    {
                        week += string.Format("{0},", day);
                    }

                    // Days [1,3,5] are written as "1,3,5" once the trailing comma is trimmed; an
                    // empty list is written as "".
                    string weekInfo = string.Format("\t\t<week on=\"{0}\" />\r\n", week.Trim(','));
                    sb.Append(weekInfo);
                }

                sb.Append("\t</task>\r\n");
            }

            sb.Append("</Tasks>");

            File.WriteAllText(GetScheduleTaskFile(), sb.ToString(), Encoding.UTF8);
        }

        /// <summary>
        /// 从xml中读取计划任务，并创建相应的任务实例
        /// </summary>        
        public static List<ScheduledTask> ReadTaskListFormXml()
        {
            List<ScheduledTask> tasks = new List<ScheduledTask>();
            string taskFile = GetScheduleTaskFile();

            // With no file yet, the result is an empty list.
            if (!File.Exists(taskFile))
                return tasks;

            XmlDocument doc = new XmlDocument();
            // With no resolver, Load does not fetch external resources referenced by the document.
            doc.XmlResolver = null;
            doc.Load(taskFile);
            XmlNodeList taskNodes = doc.SelectNodes("/Tasks/task");
            foreach (XmlNode node in taskNodes)
            {
                // name
                if (node.Attributes["name"] == null)
                {
                    log.ErrorFormat("A task read has no name, ingoring it.");
                    continue;
                }

                string taskName = node.Attributes["name"].Value.Trim();
                // Decoding reverses the encoding applied on save. An empty name is only warned
                // about, and the task still loads.
                taskName = HttpUtility.HtmlDecode(taskName);
                if (string.IsNullOrEmpty(taskName))
                {
                    log.WarnFormat("Empty task name.");
                }

                // start time
                if (node.Attributes["start"] == null)
                {
                    log.ErrorFormat("Task named {0} has no start time, ingoring it.", taskName);
                    continue;
                }

                string startTimeStr = node.Attributes["start"].Value.Trim();
                DateTime startDate;
                if (string.IsNullOrEmpty(startTimeStr) || !DateTime.TryParse(startTimeStr, out startDate))
                {
                    log.ErrorFormat("Failed to load start time of task named {0} from str in file: {1}, ingoring it.", taskName, startTimeStr);
                    continue;
                }

                // create the schedule task instance
                bool daily = XmlAttributeValueToBoolean(node.Attributes["daily"], false);
                // Only the stored clock time is kept. It is placed on today, or tomorrow if that
                // moment has already come. Stored 08:00 at 09:30 now gives tomorrow 08:00.
                if (daily)
                {
                    // make the time is correct for today
                    DateTime today = DateTime.Now;
                    startDate = new DateTime(today.Year, DateTime.Now.Month, DateTime.Now.Day, startDate.Hour, startDate.Minute, startDate.Second);
                    if ((startDate - DateTime.Now).TotalSeconds <= 0)
                        startDate = startDate.AddDays(1);
                }

                ScheduledTask newTask = new ScheduledTask();
                newTask.Daily = daily;
                // For a one-off task whose start has passed, the StartTime setter makes it
                // Stopped.
                newTask.StartTime = startDate;
                newTask.Name = taskName;
                // A missing or non-numeric duration becomes 600 seconds, not the class default of
                // 60.
                newTask.Duration = XmlAttributeValueToInt(node.Attributes["duration"], 600);
                newTask.Shutdown = XmlAttributeValueToBoolean(node.Attributes["shutdown"], false);
                ReadChildNodes(node, ref newTask);

                tasks.Add(newTask);
            }

            return tasks;
        }

        /// <summary>
        /// Walks the task's direct children. A later repeat element overwrites an earlier one. Week
        /// values outside 0–6, non-numbers and duplicates are dropped, so "1, 3,9,x,3" gives [1,3].
        /// </summary>
        private static void ReadChildNodes(XmlNode node, ref ScheduledTask task)
        {
            if (node == null)
                return;

            XmlNode child = node.FirstChild;
            while (child != null)
            {
                if (child.Name == "repeat")
                {
                    task.RepeatEnabled = XmlAttributeValueToBoolean(child.Attributes["enabled"], false);
                    task.RepeatStopManually = XmlAttributeValueToBoolean(child.Attributes["stopManually"], false);
                    task.RepeatStopCount = XmlAttributeValueToInt(child.Attributes["stopCount"], 10);
                }
                else if (child.Name == "week")
                {
                    if (child.Attributes["on"] != null)
                    {
                        string[] days = child.Attributes["on"].Value.Trim().Split(',');
                        foreach (string day in days)
                        {
                            int d = StringToInt(day, -1);
                            if (d >= 0 && d <= 6)
                            {
                                if (!task.DaysOn.Contains(d))
                                {
                                    task.DaysOn.Add(d);
                                }
                            }
                        }
                    }
                }

                child = child.NextSibling;
            }
        }

        private static string GetScheduleTaskFile()
        {
            // The last segment of UserAppDataPath is the product version, so using its parent
            // keeps one task file across versions.
            return Path.Combine(Directory.GetParent(System.Windows.Forms.Application.UserAppDataPath).FullName, "scheduleTasks.xml");       
        }

        private static int StringToInt(string str, int defaultValue)
        {
            int ret = defaultValue;
            // int.TryParse accepts surrounding whitespace, so " 3" parses as 3.
            if (int.TryParse(str, out ret))
            {
                return ret;
            }
            else
            {
                return defaultValue;
            }
        }

        private static int XmlAttributeValueToInt(System.Xml.XmlAttribute attr,
            int defaultValue)
        {
            if (attr != null)
            {
                return StringToInt(attr.Value.Trim(), defaultValue);
            }

            return defaultValue;
        }

        /// <summary>
        /// A missing attribute gives the default, while an empty one gives false whatever the
        /// default is. Otherwise only "true" in any case counts, so "yes" is false.
        /// </summary>
        private static bool XmlAttributeValueToBoolean(System.Xml.XmlAttribute attr,
            bool defaultValue)
        {
            if (attr == null)
                return defaultValue;

            string value = attr.Value.Trim();
            if (string.IsNullOrEmpty(value))
                return false;

            return value.ToLower() == "true";
        }

        static log4net.ILog log = log4net.LogManager.GetLogger(typeof(TaskIO));
    }
}
