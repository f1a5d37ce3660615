/*
 * The main window's own jobs, each through the real forms and menu items: the first-run
 * guide, the tray icon, closing, the language menu, the help links, feedback, the update check,
 * registration, account and buy; the tray's Exit is last (collection "exit").
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Tests
{
    /// <summary>
    /// Drives the main window's jobs through its real menu items, buttons and dialogs, and shares
    /// the "app" collection with the other window tests. Before each test the constructor starts
    /// the UI thread and shows the form, so AudioRecorderForm.Instance, read through Main, is the
    /// window under test. Private controls are reached by their field names through Ui.Field. A
    /// click that opens a modal dialog is posted with Ui.Post, and the dialog is then found with
    /// WaitForForm or WaitFor; Run waits for its own result. AppConfig values are static and later
    /// tests see them, so a test that changes one sets it back.
    /// </summary>
    [Collection("app")]
    public class MainWindowTests
    {
        /// <summary>
        /// Runs before each test in the class, so every test begins with the UI thread up and the
        /// main window shown, even after a test that hid it.
        /// </summary>
        public MainWindowTests()
        {
            Ui.Start();
            Ui.Run(() => AudioRecorderForm.ShowForm());
        }

        /// <summary>
        /// Read anew on each use, so a test always sees the instance that ShowForm left in place.
        /// </summary>
        private static AudioRecorderForm Main
        {
            get { return AudioRecorderForm.Instance; }
        }

        /// <summary>
        /// Menu and tray items are private fields of the form, looked up by field name, so a
        /// renamed field fails here rather than at the click.
        /// </summary>
        private static ToolStripMenuItem Item(string name)
        {
            return Ui.Field<ToolStripMenuItem>(Main, name);
        }

        /// <summary>A message box of WinForms (Mono's MessageBox) or of the program (MessageBoxForm): its text, then closed.</summary>
        private static string CloseMessage()
        {
            // Takes the first visible form that is either the program's MessageBoxForm or a nested
            // type of MessageBox, which is how the framework's own message box form is told apart
            // from other forms.
            var box = Ui.WaitFor(() => Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Visible &&
                (f is MessageBoxForm || f.GetType().DeclaringType == typeof(MessageBox))));
            return Ui.Run(() =>
            {
                // Each kind keeps its text in a different private field: a Label for the program's
                // box and a plain string for the framework's.
                string text = box is MessageBoxForm ? Ui.Field<Label>(box, "lblMessage").Text : Ui.Field<string>(box, "msgbox_text");
                // Closing the box lets the posted action that showed it return, so the next step
                // of the test can go on.
                box.Close();
                return text;
            });
        }

        private static bool Opened(string url)
        {
            // WaitFor ends on a non-null result, so an address found in Ui.Opened maps to "yes"
            // and a missing one to null, with 5000 as the limit.
            return Ui.WaitFor(() => Ui.Opened().Contains(url) ? "yes" : null, 5000) != null;
        }

        /// <summary>
        /// Ui.GuideShown records that the guide came up at start. The setting must then be false
        /// both in memory and as a Key=Value line in the saved config file.
        /// </summary>
        [Fact]
        public void FirstRunShowsTheGuideOnceThenSavesItOff()
        {
            Assert.True(Ui.GuideShown);
            Assert.False(AppConfig.AppShowNewerGuide);
            Assert.Contains("AppShowNewerGuide=False", File.ReadAllLines(AppConfig.ConfigFile));
        }

        [Fact]
        public void TrayShowAndDoubleClickBringTheWindowBack()
        {
            // Hides the window first, so the show item has something to undo.
            Ui.Run(() => AudioRecorderForm.HideForm());
            Ui.Run(() => Item("nimiShowMain").PerformClick());
            Assert.True(Ui.Run(() => Main.Visible));

            Ui.Run(() => AudioRecorderForm.HideForm());
            var icon = Ui.Field<NotifyIcon>(Main, "notifyIcon");
            // NotifyIcon has no public way to raise a double-click, so its protected
            // OnMouseDoubleClick is called by reflection with a left-button event of two clicks.
            Ui.Run(() => typeof(NotifyIcon).GetMethod("OnMouseDoubleClick", BindingFlags.Instance | BindingFlags.NonPublic)
                .Invoke(icon, new object[] { new MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0) }));
            Assert.True(Ui.Run(() => Main.Visible));
        }

        [Fact]
        public void TrayOptionsAndAboutOpenTheirDialogs()
        {
            // Posted, because the item opens a dialog; WaitClosed then makes sure it is gone, so
            // the next WaitForForm can't find the old one.
            Ui.Post(() => Item("nimiOptions").PerformClick());
            var options = Ui.WaitForForm<OptionsForm>();
            Ui.Run(() => options.Close());
            Ui.WaitClosed<OptionsForm>();

            Ui.Post(() => Item("nimiAbout").PerformClick());
            var about = Ui.WaitForForm<AboutForm>();
            // The About dialog must show the running App.Version in lblVersion.
            Assert.Equal(App.Version, Ui.Run(() => Ui.Field<Label>(about, "lblVersion").Text));
            Ui.Run(() => Ui.Click(Ui.Field<Control>(about, "btnOK")));
            Ui.WaitClosed<AboutForm>();
        }

        [Fact]
        public void CloseAsksCancelKeepsOpenAndTheChoiceIsRemembered()
        {
            // Asking on close and not going to the tray make the close bring up CloseActionForm.
            AppConfig.AppExitConfirm = true;
            AppConfig.AppCloseToTray = false;
            // Posted, because the dialog is shown from inside Close and Run would wait on it.
            Ui.Post(() => Main.Close());
            var dialog = Ui.WaitForForm<CloseActionForm>();
            // Cancel drops the choices made in the dialog.
            Ui.Run(() =>
            {
                Ui.Field<RadioButton>(dialog, "radioMinimize").Checked = true;
                Ui.Field<CheckBox>(dialog, "chkDoNoShow").Checked = true;
                Ui.Click(Ui.Field<Control>(dialog, "btnCancel"));
            });
            Ui.WaitClosed<CloseActionForm>();
            // The window is still shown and not disposed, so Cancel stopped the close.
            Assert.True(Ui.Run(() => Main.Visible && !Main.IsDisposed));
            Assert.False(AppConfig.AppCloseToTray);
            Assert.True(AppConfig.AppExitConfirm);

            // "Minimize to tray" and "don't ask again": this close hides, later ones go to the tray unasked.
            Ui.Post(() => Main.Close());
            dialog = Ui.WaitForForm<CloseActionForm>();
            Ui.Run(() =>
            {
                Ui.Field<RadioButton>(dialog, "radioMinimize").Checked = true;
                Ui.Field<CheckBox>(dialog, "chkDoNoShow").Checked = true;
                Ui.Click(Ui.Field<Control>(dialog, "btnOK"));
            });
            // The close goes on once the dialog's loop has ended.
            Ui.WaitFor(() => Main.Visible ? null : "hidden");
            // The tray icon stays visible while the window is hidden, so the user can reach the
            // window again.
            Assert.True(Ui.Run(() => Ui.Field<NotifyIcon>(Main, "notifyIcon").Visible));
            // OK with both choices saved them: later closes go to the tray and no longer ask.
            Assert.True(AppConfig.AppCloseToTray);
            Assert.False(AppConfig.AppExitConfirm);

            Ui.Run(() => Item("nimiShowMain").PerformClick());
            // With AppCloseToTray set and AppExitConfirm cleared, this close hides the window at
            // once: it is neither visible nor disposed, and no CloseActionForm comes up.
            Ui.Run(() => Main.Close());
            Assert.False(Ui.Run(() => Main.Visible || Main.IsDisposed));
            Assert.Empty(Ui.Run(() => Application.OpenForms.OfType<CloseActionForm>().ToArray()));
            // Shows the window again and puts the two settings back for the tests that follow.
            Ui.Run(() => Item("nimiShowMain").PerformClick());
            AppConfig.AppExitConfirm = true;
            AppConfig.AppCloseToTray = false;
        }

        [Fact]
        public void LanguageMenuSwitchesTheTextsOfTheWindowAndOpenDialogs()
        {
            // Each item of the language menu carries its LangInfo in Tag, and its LanguageName is
            // what is compared.
            var menu = Ui.Field<ToolStripMenuItemEx>(Main, "tsmiLang");
            string[] names = Ui.Run(() => menu.DropDownItems.OfType<ToolStripMenuItem>().Select(i => ((LangInfo)i.Tag).LanguageName).ToArray());
            // Sorted before the comparison, so the order of the menu items doesn't matter.
            Assert.Equal(new[] { "English", "French" }, names.OrderBy(n => n).ToArray());
            var record = Ui.Field<NavigationItem>(Main, "niRecord");
            // "Record" is the English text the switch must replace and the switch back must
            // restore.
            Assert.Equal("Record", Ui.Run(() => record.CustomText));

            // A dialog closed before the switch doesn't keep the open one from hearing of it.
            Ui.Post(() => AboutForm.ShowForm(Main));
            var closed = Ui.WaitForForm<AboutForm>();
            Ui.Run(() => closed.Close());
            Ui.WaitClosed<AboutForm>();
            // This second About dialog stays open through the switch and must get the new texts.
            Ui.Post(() => AboutForm.ShowForm(Main));
            var about = Ui.WaitForForm<AboutForm>();
            try
            {
                // Clicking French has to change the navigation item, the open dialog's title and
                // the saved AppLanguage.
                Ui.Run(() => menu.DropDownItems.OfType<ToolStripMenuItem>().Single(i => ((LangInfo)i.Tag).LanguageName == "French").PerformClick());
                Assert.Equal("Enregistrer", Ui.Run(() => record.CustomText));
                Assert.Equal("À propos", Ui.Run(() => about.Text));
                Assert.Equal("French", AppConfig.AppLanguage);
            }
            finally
            {
                // Closes the dialog and switches back to English even when an assert fails, so
                // later tests that compare texts find English.
                Ui.Run(() => about.Close());
                Ui.Run(() => menu.DropDownItems.OfType<ToolStripMenuItem>().Single(i => ((LangInfo)i.Tag).LanguageName == "English").PerformClick());
            }
            // Switching back restores the English text on the window.
            Assert.Equal("Record", Ui.Run(() => record.CustomText));
        }

        [Fact]
        public void HelpItemsOpenTheirAddresses()
        {
            // The three clicks run in one call; Opened then waits for each address in turn.
            Ui.Run(() =>
            {
                Item("tsmiFAQ").PerformClick();
                Item("tsmiForum").PerformClick();
                Item("tsmiSupport").PerformClick();
            });
            Assert.True(Opened(Url.HowToUse));
            Assert.True(Opened(Url.Forum));
            Assert.True(Opened(Url.Support));
        }

        [Fact]
        public void FeedbackIsSentToTheService()
        {
            // The Guid makes the message unique, so a match in the store can only come from this
            // send.
            string message = "Feedback test " + Guid.NewGuid();
            Ui.Post(() => Item("tsmiFeedback").PerformClick());
            // The feedback dialog is found by its localized title among the visible forms.
            var dialog = Ui.WaitFor(() => Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Visible && f.Text == Lang.Get("Feedback")));
            // Counted before the click, so a Support address opened by an earlier test doesn't
            // satisfy the wait.
            int support = Ui.Opened().Count(u => u == Url.Support);
            // LinkLabel raises LinkClicked only from its protected OnLinkClicked, called here by
            // reflection with a null link.
            Ui.Run(() => typeof(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.Instance | BindingFlags.NonPublic)
                .Invoke(dialog.Controls.OfType<LinkLabel>().Single(l => l.Text == Lang.Get("Support")), new object[] { new LinkLabelLinkClickedEventArgs(null) }));
            Ui.WaitFor(() => Ui.Opened().Count(u => u == Url.Support) > support ? "opened" : null, 5000);
            Ui.Post(() =>
            {
                // The first TextBox is taken as the address field and the only multiline one as
                // the message.
                var boxes = dialog.Controls.OfType<TextBox>().ToArray();
                boxes[0].Text = "user@example.org";
                boxes.Single(b => b.Multiline).Text = message;
                dialog.Controls.OfType<Button>().Single(b => b.Text == Lang.Get("OK")).PerformClick();
            });
            // The thank-you box comes up after the send and is read, then closed.
            Assert.Equal(Lang.Get("ThankYou"), CloseMessage());
            // The store under Ui.ServerData holds what the service received, which must include
            // the message, the address and the version.
            string stored = File.ReadAllText(Path.Combine(Ui.ServerData, "feedback.jsonl"));
            Assert.Contains(message, stored);
            Assert.Contains("user@example.org", stored);
            Assert.Contains(App.Version, stored);
        }

        [Fact]
        public void CheckForUpdateTellsOfTheNewerVersion()
        {
            Ui.Post(() => Item("tsmiCheckUpdate").PerformClick());
            Assert.Equal(string.Format(Lang.Get("NewVersionAvailable"), "4.3.9.0"), CloseMessage());
        }

        [Fact]
        public void CheckForUpdateTellsWhenTheServiceFails()
        {
            // Saves the update address and points the check at a path with no service; finally
            // puts the address back even when the assert fails.
            string service = AppConfig.AppUpdateService;
            AppConfig.AppUpdateService = "http://update.vendor.example/no-such-service";
            try
            {
                Ui.Post(() => Item("tsmiCheckUpdate").PerformClick());
                // A failed request must end in the CheckUpdateFailed message.
                Assert.Equal(Lang.Get("CheckUpdateFailed"), CloseMessage());
            }
            finally
            {
                AppConfig.AppUpdateService = service;
            }
        }

        [Fact]
        public void RegisterChecksTheFieldsAndTheLicenceServiceRefuses()
        {
            Ui.Post(() => Item("tsmiRegister").PerformClick());
            var form = Ui.WaitForForm<RegisterForm>();
            var email = Ui.Field<TextBox>(form, "txtEmail");
            var code = Ui.Field<TextBox>(form, "txtCode");
            var register = Ui.Field<Control>(form, "btnRegister");
            try
            {
                // Register is disabled before anything is typed.
                Assert.False(Ui.Run(() => register.Enabled));
                // An address of blanks only with a code present must be refused as an invalid
                // email.
                Ui.Run(() => { email.Text = "   "; code.Text = "ABCD-1234"; });
                Ui.Post(() => Ui.Click(register));
                // The InvalidEmail text holds a [#NewLine#] marker, which the shown box turns into
                // a newline.
                Assert.Equal(Lang.Get("InvalidEmail").Replace("[#NewLine#]", "\n"), CloseMessage());

                // A valid address with a blank code must be refused as an invalid code.
                Ui.Run(() => { email.Text = "user@example.org"; code.Text = "  "; });
                Ui.Post(() => Ui.Click(register));
                Assert.Equal(Lang.Get("InvalidCode"), CloseMessage());

                // A code that is present but refused gives the same InvalidCode text; the form
                // stays open, nothing is registered and RegCode stays empty.
                Ui.Run(() => code.Text = "ABCD-1234-EFGH");
                Ui.Post(() => Ui.Click(register));
                Assert.Equal(Lang.Get("InvalidCode"), CloseMessage());
                Assert.True(Ui.Run(() => form.Visible));
                Assert.False(RegisterMgr.IsRegistered);
                Assert.Equal("", AppConfig.RegCode);
            }
            finally
            {
                // Closes the form even when an assert fails, so later tests don't find it open.
                Ui.Run(() => form.Close());
            }
        }

        [Fact]
        public void BuyAndAccountButtonsReachTheStoreNotSignedIn()
        {
            var buy = Ui.Field<ImageTextButton>(Main, "btnBuy");
            // Buy is shown while the program isn't registered.
            Assert.True(Ui.Run(() => buy.Visible));
            // Clicking Buy must open the purchase address.
            Ui.Run(() => Ui.Click(buy));
            Assert.True(Opened(Url.Purchase));

            // Both handlers are private and are called by reflection under their names as they
            // stand.
            foreach (string handler in new[] { "OnAccountBuutonClicked", "OnMessageButtonClicked" })
            {
                Ui.Run(() => typeof(AudioRecorderForm).GetMethod(handler, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(Main, null));
            }
            // Neither handler signs in or activates the account, and Buy stays shown.
            Assert.False(Account.IsLogged);
            Assert.False(Account.IsActived);
            Assert.True(Ui.Run(() => buy.Visible));
        }
    }

    /// <summary>
    /// Kept in its own "exit" collection, because it disposes the main window that the "app" tests
    /// use.
    /// </summary>
    [Collection("exit")]
    public class ExitTests
    {
        [Fact]
        public void TrayExitClosesTheWindowAndSavesTheSettings()
        {
            Ui.Start();
            Ui.Run(() => AudioRecorderForm.ShowForm());
            // Flips a setting, so the saved file has to change to match the new value.
            AppConfig.DownBeepOnFinish = !AppConfig.DownBeepOnFinish;
            bool beep = AppConfig.DownBeepOnFinish;
            var main = AudioRecorderForm.Instance;
            var icon = Ui.Field<NotifyIcon>(main, "notifyIcon");

            // The tray's Exit must dispose the window and hide the icon.
            Ui.Run(() => Ui.Field<ToolStripMenuItem>(main, "nimiExit").PerformClick());
            Assert.True(Ui.Run(() => main.IsDisposed));
            // A hidden icon leaves no tray entry behind after exit.
            Assert.False(icon.Visible);
            // Hidden host windows (the CD recorder's, a tip's background) end with the process, which Main exits.
            Assert.Empty(Ui.Run(() => Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToArray()));

            // What Main does once the window's loop has ended.
            Ui.Run(() => Program.Uninitialize());
            // After Uninitialize nothing is recording, and the flipped value has been written to
            // the config file.
            Assert.False(RecordProcessor.IsRecording);
            Assert.Contains("DownBeepOnFinish=" + beep, File.ReadAllLines(AppConfig.ConfigFile));
        }
    }
}
