/*
 * The CD burner dialog, opened from the Tools menu. The program has no burning engine: the dialog
 * says so and links to the help on burning a disc with the system's player (Url.CDHelp).
 */
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Utilities;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public class CDBurnerForm : PopupFrameForm
    {
        public CDBurnerForm()
        {
            var lblNoEngine = new Label() { Name = "lblNoEngine", AutoSize = true, Text = Lang.Get("CDBurnerNoEngine"), MaximumSize = new Size(DpiProcessor.GetScaledValue(400, ScaleXY.X), 0) };
            var lnkHelp = new LinkLabel() { Name = "lnkHelp", AutoSize = true, Text = Lang.Get("CDBurnerHelp") };
            lnkHelp.LinkClicked += (s, e) => FileManager.OpenUrl(Url.CDHelp);
            var btnClose = new RoundButton2() { Name = "btnClose", AutoWidth = false, Size = DpiProcessor.GetScaledSize(112, 28), CustomText = Lang.Get("Close") };
            btnClose.Click += (s, e) => Close();
            var flow = new FlowLayoutPanel()
            {
                Dock = DockStyle.Fill,
                FlowDirection = FlowDirection.TopDown,
                Padding = DpiProcessor.GetScaledPadding(16, 16, 16, 16),
            };
            flow.Controls.AddRange(new Control[] { lblNoEngine, lnkHelp, btnClose });

            this.Controls.Add(flow);
            this.ClientSize = DpiProcessor.GetScaledSize(440, 200);
            this.StartPosition = FormStartPosition.CenterParent;
            this.Name = "CDBurnerForm";
            this.Text = Lang.Get("CDBurner");
        }
    }
}
