/*
 * Collects feedback in a dialog built in code and posts it as form fields. The constructor fixes
 * the program details, AddLogFile gathers log paths, and StartFeedback builds the dialog, whose
 * send button calls Send with the typed address and message. Send adds system details when asked
 * and the last 32 KB of each existing log. It reports success whenever the upload throws nothing,
 * and the dialog stays open after a failure.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace Zenvitor.CommUtilities
{
    /// <summary>
    /// The type field carries the member's name, so the one member sends the text "OnlineAccess".
    /// </summary>
    public enum enumFeedbackType
    {
        OnlineAccess
    }

    /// <summary>
    /// Feedback to the maker: a plain dialog where the user writes a message, which is POSTed
    /// (form fields, with the tail of each attached log) to <see cref="ServerUrl"/>. The service
    /// behind that address is reached through the project's local stand-in server.
    /// </summary>
    public class Feedback
    {
        /// <summary>
        /// Address of the feedback service: $ZENVITOR_SERVER + "/feedback", else http://localhost:8765/feedback.
        /// </summary>
        public static string ServerUrl { get; set; } =
            (Environment.GetEnvironmentVariable("ZENVITOR_SERVER") ?? "http://localhost:8765").TrimEnd('/') + "/feedback";

        /// <summary>
        /// How much of the end of each log Send reads: 32 * 1024 = 32768 bytes.
        /// </summary>
        private const int LogTailBytes = 32 * 1024;
        private readonly string m_appName, m_version, m_language, m_appType;
        private readonly bool m_includeSystemInfo;
        /// <summary>
        /// Log paths in the order they were added; AddLogFile skips empty paths and any path
        /// already listed.
        /// </summary>
        private readonly List<string> m_logFiles = new List<string>();

        /// <summary>
        /// The four strings become the app, version, language and apptype fields of every post, and
        /// includeSystemInfo decides whether Send adds the system field.
        /// </summary>
        public Feedback(string appName, string version, string language, string appType, bool includeSystemInfo)
        {
            m_appName = appName;
            m_version = version;
            m_language = language;
            m_appType = appType;
            m_includeSystemInfo = includeSystemInfo;
        }

        public string Contact { get; set; }

        public IWin32Window ParentWindow { get; set; }

        public string UrlSupport { get; set; }

        public string UrlForum { get; set; }

        public bool Topmost { get; set; }

        public enumFeedbackType FeedbackType { get; set; }

        public Icon LogoIcon { get; set; }

        public void AddLogFile(string file)
        {
            if (!string.IsNullOrEmpty(file) && !m_logFiles.Contains(file))
            {
                m_logFiles.Add(file);
            }
        }

        /// <summary>
        /// Shows the dialog (modal to ParentWindow when modal is set).
        /// </summary>
        public void StartFeedback(bool modal)
        {
            // A new form is built on each call, so two calls open two separate dialogs.
            var form = new Form
            {
                Text = Lang.Get("Feedback"),
                Icon = LogoIcon,
                ShowIcon = LogoIcon != null,
                TopMost = Topmost,
                ClientSize = new Size(440, 300),
                StartPosition = ParentWindow != null ? FormStartPosition.CenterParent : FormStartPosition.CenterScreen,
                FormBorderStyle = FormBorderStyle.FixedDialog,
                MaximizeBox = false,
                MinimizeBox = false
            };
            var lblContact = new Label { Text = Lang.Get("EmailAddress"), Location = new Point(10, 12), AutoSize = true };
            var txtContact = new TextBox { Text = Contact ?? "", Location = new Point(10, 32), Width = 420 };
            var txtMessage = new TextBox { Multiline = true, ScrollBars = ScrollBars.Vertical, Location = new Point(10, 62), Size = new Size(420, 190) };
            // Each link shows only when its address is set, and clicking it opens that address.
            var lnkSupport = new LinkLabel { Text = Lang.Get("Support"), Location = new Point(10, 266), AutoSize = true, Visible = !string.IsNullOrEmpty(UrlSupport) };
            var lnkForum = new LinkLabel { Text = Lang.Get("Forum"), Location = new Point(90, 266), AutoSize = true, Visible = !string.IsNullOrEmpty(UrlForum) };
            // The send button has no DialogResult of its own, so a failed send leaves the dialog
            // open and the user can try again.
            var btnSend = new Button { Text = Lang.Get("OK"), Location = new Point(270, 262) };
            var btnCancel = new Button { Text = Lang.Get("Cancel"), Location = new Point(355, 262), DialogResult = DialogResult.Cancel };
            lnkSupport.LinkClicked += (s, e) => OpenUrl(UrlSupport);
            lnkForum.LinkClicked += (s, e) => OpenUrl(UrlForum);
            btnSend.Click += (s, e) =>
            {
                if (Send(txtContact.Text, txtMessage.Text))
                {
                    MessageBox.Show(form, Lang.Get("ThankYou"), form.Text);
                    // In the modal case this ends ShowDialog, which then leaves the using block
                    // and disposes the form.
                    form.DialogResult = DialogResult.OK;
                }
                else
                {
                    MessageBox.Show(form, Lang.Get("Failed"), form.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            };
            form.Controls.AddRange(new Control[] { lblContact, txtContact, txtMessage, lnkSupport, lnkForum, btnSend, btnCancel });
            form.AcceptButton = btnSend;
            form.CancelButton = btnCancel;
            // The modal form is disposed by the using block once it closes; the modeless one
            // disposes itself when closed, since nothing else keeps it.
            if (modal)
            {
                using (form)
                {
                    form.ShowDialog(ParentWindow);
                }
            }
            else
            {
                form.FormClosed += (s, e) => form.Dispose();
                form.Show(ParentWindow);
            }
        }

        /// <summary>
        /// POSTs the message with the program's details and the attached logs; true when the server accepted it.
        /// </summary>
        public bool Send(string contact, string message)
        {
            var values = new NameValueCollection
            {
                { "app", m_appName }, { "version", m_version }, { "language", m_language }, { "apptype", m_appType },
                { "type", FeedbackType.ToString() }, { "contact", contact ?? "" }, { "message", message ?? "" }
            };
            if (m_includeSystemInfo)
            {
                values.Add("system", Environment.OSVersion + "; CLR " + Environment.Version);
            }
            // Paths that no longer exist are skipped, and each remaining log goes under the
            // repeated key "log" as its file name, a line break and its tail.
            foreach (string file in m_logFiles.Where(File.Exists))
            {
                values.Add("log", Path.GetFileName(file) + "\n" + ReadTail(file));
            }
            try
            {
                // Any exception, such as no server listening at ServerUrl or a timeout, makes Send
                // return false; the response body is never read.
                using (var client = new XWebClient { Timeout = 15000 })
                {
                    client.UploadValues(ServerUrl, "POST", values);
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// FileShare.ReadWrite lets a log that is still open for writing be read.
        /// </summary>
        private static string ReadTail(string file)
        {
            using (var stream = new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                // Starts 32768 bytes before the end: a 100000 byte log is read from offset 67232,
                // and a 10000 byte log from offset 0.
                stream.Seek(Math.Max(0, stream.Length - LogTailBytes), SeekOrigin.Begin);
                using (var reader = new StreamReader(stream, Encoding.UTF8))
                {
                    return reader.ReadToEnd();
                }
            }
        }

        /// <summary>
        /// Launch failures are swallowed, so a link that cannot be opened simply does nothing.
        /// </summary>
        private static void OpenUrl(string url)
        {
            try
            {
                // Mono's shell execute does not reach xdg-open, so it is called directly there.
                if (Environment.OSVersion.Platform == PlatformID.Unix)
                {
                    // The URL is wrapped in quotes so it reaches xdg-open as one argument.
                    System.Diagnostics.Process.Start("xdg-open", "\"" + url + "\"");
                }
                else
                {
                    System.Diagnostics.Process.Start(url);
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
