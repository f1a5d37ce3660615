/*
 * The scheduled recording dialog, opened from the Tools menu. ShowForm opens one at a time. For now
 * it shows its title only; the scheduled-recording job fills it with the task list kept by
 * ScheduleTaskProcessor.
 */
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public class ScheduleForm : PopupFrameForm
    {
        private static ScheduleForm showingInstance = null;

        /// <summary>
        /// Opens the dialog modal to owner when owner is shown, else centred on the screen. A
        /// second call while it is open brings it to the front.
        /// </summary>
        public static void ShowForm(Form owner)
        {
            if (showingInstance != null)
            {
                showingInstance.BringToFront();
                return;
            }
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
                    showingInstance.ShowDialog(owner);
                }
            }
            finally
            {
                showingInstance.Dispose();
                showingInstance = null;
            }
        }

        public ScheduleForm()
        {
            this.ClientSize = DpiProcessor.GetScaledSize(640, 420);
            this.StartPosition = FormStartPosition.CenterParent;
            this.Name = "ScheduleForm";
            this.Text = Lang.Get("ScheduleTaskTitle");
        }
    }
}
