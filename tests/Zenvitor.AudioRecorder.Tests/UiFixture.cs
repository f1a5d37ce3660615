/*
 * The program under test, started once per test run the way Program.Main starts it, on one STA
 * thread with a WinForms message loop. Tests run actions on that thread (Ui.Run), post the ones that
 * open modal dialogs (Ui.Post) and wait for windows to appear (Ui.WaitForForm). Before anything of
 * the program runs, the settings, app-data and music folders are moved to a temporary folder of this
 * run (XDG_* variables, which Mono reads for the special folders), the stand-in server
 * (stubs/server/server.py) is started on a free port as the web proxy, and a stand-in xdg-open on
 * PATH records the addresses the program opens in Ui.OpenedFile instead of starting a browser.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Runtime.ExceptionServices;
using System.Threading;
using System.Windows.Forms;
using Xunit;
using Xunit.Abstractions;

[assembly: TestCollectionOrderer("Zenvitor.AudioRecorder.Tests.ExitLastOrderer", "Zenvitor.AudioRecorder.Tests")]

namespace Zenvitor.AudioRecorder.Tests
{
    public static class Ui
    {
        private static readonly object sync = new object();
        private static Control marshal;
        private static Exception posted;

        /// <summary>The temporary folder of this run (settings, app data, music, opened addresses).</summary>
        public static string Root { get; private set; }

        /// <summary>The addresses the program handed to xdg-open, one a line.</summary>
        public static string OpenedFile { get { return Path.Combine(Root, "opened.txt"); } }

        /// <summary>The stand-in server's address, e.g. http://127.0.0.1:PORT/.</summary>
        public static string ServerUrl { get; private set; }

        /// <summary>The stand-in server's folder; what its services store goes to ServerData.</summary>
        public static string ServerData { get { return Path.Combine(Root, "server"); } }

        /// <summary>
        /// Starts the program once: the folders, the server, the UI thread, Program.Initialize and
        /// the main window shown as Application.Run shows it.
        /// </summary>
        public static void Start()
        {
            lock (sync)
            {
                if (marshal != null)
                {
                    Settle();
                    return;
                }
                Root = Path.Combine(Path.GetTempPath(), "zenvitor-apptests-" + Process.GetCurrentProcess().Id);
                Directory.CreateDirectory(Root);
                Directory.CreateDirectory(ServerData);
                Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Root, "config"));
                Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Root, "data"));
                Environment.SetEnvironmentVariable("XDG_MUSIC_DIR", Path.Combine(Root, "Music"));
                string bin = Path.Combine(Root, "bin");
                Directory.CreateDirectory(bin);
                string opener = Path.Combine(bin, "xdg-open");
                File.WriteAllText(opener, "#!/bin/sh\necho \"$1\" >> '" + OpenedFile + "'\n");
                Process.Start("chmod", "+x " + opener).WaitForExit();
                Environment.SetEnvironmentVariable("PATH", bin + ":" + Environment.GetEnvironmentVariable("PATH"));
                StartServer();
                AppDomain.CurrentDomain.ProcessExit += (s, e) => Cleanup();

                var ready = new ManualResetEventSlim();
                var thread = new Thread(() =>
                {
                    marshal = new Control();
                    marshal.CreateControl();
                    IntPtr handle = marshal.Handle;
                    Application.ThreadException += (s, e) => posted = e.Exception;
                    ready.Set();
                    Application.Run();
                })
                { IsBackground = true, Name = "UI" };
                thread.SetApartmentState(ApartmentState.STA);
                thread.Start();
                ready.Wait();
            }
            Run(() =>
            {
                Program.Initialize();
                // The update check at start is the update test's job.
                AppConfig.AppCheckUdpateStartup = false;
            });
            Post(() => AudioRecorderForm.Instance.Show());
            // A fresh settings file: the first-run guide shows once; a click closes it.
            var guide = WaitForForm<Forms.MaskForm>();
            GuideShown = true;
            Run(() => Click(guide));
            WaitClosed<Forms.MaskForm>();
            WaitFor(() => AudioRecorderForm.Instance.Visible ? AudioRecorderForm.Instance : null);
        }

        /// <summary>Whether the first-run guide showed when the program started.</summary>
        public static bool GuideShown { get; private set; }

        public static void Run(Action action)
        {
            Run<object>(() => { action(); return null; });
        }

        public static T Run<T>(Func<T> func)
        {
            Exception error = null;
            T result = default(T);
            marshal.Invoke((MethodInvoker)(() =>
            {
                try
                {
                    result = func();
                }
                catch (Exception ex)
                {
                    error = ex;
                }
            }));
            if (error != null)
            {
                ExceptionDispatchInfo.Capture(error).Throw();
            }
            return result;
        }

        /// <summary>Runs the action later on the UI thread, for actions that open a modal dialog.</summary>
        public static void Post(Action action)
        {
            Interlocked.Increment(ref pending);
            marshal.BeginInvoke((MethodInvoker)(() =>
            {
                try
                {
                    action();
                }
                catch (Exception ex)
                {
                    posted = ex;
                }
                finally
                {
                    Interlocked.Decrement(ref pending);
                }
            }));
        }

        /// <summary>Posted actions that have not returned yet, e.g. a dialog's modal loop.</summary>
        private static int pending;

        /// <summary>
        /// Before a test: the dialogs an earlier test left open are closed, every posted action has
        /// returned and no modal loop is still winding down (a dialog stays Modal, and Mono keeps the
        /// other windows disabled, until its ShowDialog returns; a disabled window ignores Close).
        /// </summary>
        private static void Settle()
        {
            var watch = Stopwatch.StartNew();
            while (watch.ElapsedMilliseconds < 15000)
            {
                bool busy = Run(() =>
                {
                    Form[] modal = Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToArray();
                    foreach (Form form in modal.Where(f => f.Visible))
                    {
                        form.Close();
                    }
                    return modal.Length > 0 || !AudioRecorderForm.Instance.Enabled;
                });
                if (!busy && pending == 0)
                {
                    break;
                }
                Thread.Sleep(100);
            }
            posted = null;
        }

        /// <summary>Polls func on the UI thread until it gives something, for at most the timeout.</summary>
        public static T WaitFor<T>(Func<T> func, int timeoutMs = 15000) where T : class
        {
            var watch = Stopwatch.StartNew();
            while (true)
            {
                if (posted != null)
                {
                    var ex = posted;
                    posted = null;
                    ExceptionDispatchInfo.Capture(ex).Throw();
                }
                T result = Run(func);
                if (result != null)
                {
                    return result;
                }
                if (watch.ElapsedMilliseconds > timeoutMs)
                {
                    throw new TimeoutException("Waited in vain for " + typeof(T).Name);
                }
                Thread.Sleep(100);
            }
        }

        /// <summary>The first visible open form of the type.</summary>
        public static TForm WaitForForm<TForm>(int timeoutMs = 15000) where TForm : Form
        {
            return WaitFor(() => Application.OpenForms.OfType<TForm>().FirstOrDefault(f => f.Visible), timeoutMs);
        }

        /// <summary>
        /// Waits until no form of the type is visible or still modal (its ShowDialog not yet returned,
        /// the other windows still disabled) and, for a form shown once at a time, until its ShowForm
        /// has returned (showingInstance cleared): until then a new ShowForm only brings the closing
        /// one to the front.
        /// </summary>
        public static void WaitClosed<TForm>(int timeoutMs = 15000) where TForm : Form
        {
            var showing = typeof(TForm).GetField("showingInstance", System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic);
            WaitFor(() => Application.OpenForms.OfType<TForm>().Any(f => f.Visible || f.Modal) || (showing != null && showing.GetValue(null) != null) ? null : "closed", timeoutMs);
        }

        /// <summary>A private field of the program's object, e.g. a control of a form.</summary>
        public static T Field<T>(object owner, string name)
        {
            var field = owner.GetType().GetField(name, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Public);
            return (T)field.GetValue(owner);
        }

        /// <summary>Raises the control's Click event as a mouse click does.</summary>
        public static void Click(Control control)
        {
            typeof(Control).GetMethod("OnClick", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                .Invoke(control, new object[] { EventArgs.Empty });
        }

        /// <summary>The addresses opened so far.</summary>
        public static string[] Opened()
        {
            return File.Exists(OpenedFile) ? File.ReadAllLines(OpenedFile) : new string[0];
        }

        private static Process server;

        private static void StartServer()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            ServerUrl = string.Format("http://{0}:{1}/", IPAddress.Loopback, port);
            var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!Directory.Exists(Path.Combine(dir.FullName, "stubs", "server")))
            {
                dir = dir.Parent;
            }
            // The server ends with this process: the shell stops it when its input closes.
            var psi = new ProcessStartInfo("sh", "-c \"python3 '" + Path.Combine(dir.FullName, "stubs", "server", "server.py") + "' & read x; kill $!\"")
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
                RedirectStandardInput = true,
            };
            psi.EnvironmentVariables["ZENVITOR_STUB_PORT"] = port.ToString();
            psi.EnvironmentVariables["ZENVITOR_STUB_DATA"] = ServerData;
            server = Process.Start(psi);
            // The server prints its address once it listens.
            if (server.StandardOutput.ReadLine() == null)
            {
                throw new InvalidOperationException("The stand-in server did not start");
            }
            WebRequest.DefaultWebProxy = new WebProxy(ServerUrl);
            Environment.SetEnvironmentVariable("http_proxy", ServerUrl);
            Environment.SetEnvironmentVariable("ZENVITOR_SERVER", ServerUrl.TrimEnd('/'));
        }

        private static void Cleanup()
        {
            try
            {
                server.StandardInput.Close();
                server.WaitForExit(5000);
            }
            catch
            {
            }
        }
    }

    /// <summary>The UI tests share the one program; they run one after another.</summary>
    [CollectionDefinition("app", DisableParallelization = true)]
    public class AppCollection
    {
    }

    /// <summary>The test that ends the program (collection "exit") runs after all others.</summary>
    [CollectionDefinition("exit", DisableParallelization = true)]
    public class ExitCollection
    {
    }

    public class ExitLastOrderer : ITestCollectionOrderer
    {
        public IEnumerable<ITestCollection> OrderTestCollections(IEnumerable<ITestCollection> collections)
        {
            return collections.OrderBy(c => c.DisplayName == "exit" ? 1 : 0).ThenBy(c => c.DisplayName, StringComparer.Ordinal);
        }
    }
}
