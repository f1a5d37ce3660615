/*
 * Base of every page the main window shows in its content panel. The main window creates each
 * page, sets OwnerForm, adds it to the panel and calls OnInitialize once; ShowContent calls OnShow
 * with a child tab index on the page it makes visible, and the real close calls OnFormClosing on
 * every page. SafeInvokeCallback runs a callback on the page's UI thread from any thread.
 */
using System;
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.Controls
{
    public class BaseContent : UserControl
    {
        /// <summary>
        /// The main window, against which a page positions its own windows.
        /// </summary>
        public Form OwnerForm { get; set; }

        public BaseContent()
        {
            this.BackColor = System.Drawing.Color.White;
        }

        /// <summary>
        /// Called once, after the page has been added to the content panel.
        /// </summary>
        public virtual void OnInitialize()
        {
        }

        /// <summary>
        /// Called when the main window really closes (not when it goes to the tray).
        /// </summary>
        public virtual void OnFormClosing()
        {
        }

        /// <summary>
        /// Called when the page is shown with a child tab index other than -1.
        /// </summary>
        public virtual void OnShow(int childTabIndex)
        {
        }

        /// <summary>
        /// What every list of the pages shares: read-only rows, selected whole, that the user neither
        /// adds, deletes nor resizes, and no row headers.
        /// </summary>
        protected static void SetUpList(DataGridView grid)
        {
            grid.AllowUserToAddRows = false;
            grid.AllowUserToDeleteRows = false;
            grid.AllowUserToResizeRows = false;
            grid.ReadOnly = true;
            grid.RowHeadersVisible = false;
            grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
        }

        /// <summary>
        /// Runs the callback on the UI thread and waits for it.
        /// </summary>
        public void SafeInvokeCallback(MethodInvoker callback)
        {
            SafeInvokeCallback(callback, true);
        }

        /// <summary>
        /// Runs the callback inline on the UI thread. From another thread it is marshalled with
        /// Invoke when wait is true and posted with BeginInvoke otherwise. A page that is disposed
        /// or has no handle yet drops the callback.
        /// </summary>
        public void SafeInvokeCallback(MethodInvoker callback, bool wait)
        {
            if (callback == null || this.IsDisposed)
            {
                return;
            }
            try
            {
                if (!this.InvokeRequired)
                {
                    callback();
                }
                else if (wait)
                {
                    this.Invoke(callback);
                }
                else
                {
                    this.BeginInvoke(callback);
                }
            }
            catch (ObjectDisposedException)
            {
            }
            catch (InvalidOperationException)
            {
            }
        }
    }
}
