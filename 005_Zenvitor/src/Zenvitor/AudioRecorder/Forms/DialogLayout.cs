/*
 * The parts that the tool dialogs built in code (converter, CD ripper, ID3 identifier, options) lay
 * out alike: a button of their button rows, a row of controls side by side, the button row at the
 * bottom, and the panel of format, quality, output folder, progress and status above it.
 */
using System;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    internal static class DialogLayout
    {
        public static RoundButton2 NewButton(string name, EventHandler click)
        {
            var button = new RoundButton2() { Name = name, AutoWidth = false, Size = DpiProcessor.GetScaledSize(112, 28) };
            button.Click += click;
            return button;
        }

        public static FlowLayoutPanel NewRow(params Control[] controls)
        {
            var row = new FlowLayoutPanel() { AutoSize = true, WrapContents = false };
            row.Controls.AddRange(controls);
            return row;
        }

        /// <summary>
        /// The row at the bottom of the dialog; the first button stands rightmost.
        /// </summary>
        public static FlowLayoutPanel NewButtonRow(params Control[] buttons)
        {
            var row = new FlowLayoutPanel()
            {
                Dock = DockStyle.Bottom,
                FlowDirection = FlowDirection.RightToLeft,
                Height = DpiProcessor.GetScaledValue(48, ScaleXY.Y),
                Padding = DpiProcessor.GetScaledPadding(8, 8, 8, 8),
            };
            row.Controls.AddRange(buttons);
            return row;
        }

        /// <summary>
        /// Format and quality, the output folder with its two buttons, the progress bar and the status
        /// line, one below the other at the bottom of the dialog.
        /// </summary>
        public static FlowLayoutPanel NewOutputPanel(ComboBox format, ComboBox quality, TextBox outputDir, Button browse, Button openFolder, ProgressBar progress, Label status)
        {
            var panel = new FlowLayoutPanel()
            {
                Dock = DockStyle.Bottom,
                FlowDirection = FlowDirection.TopDown,
                WrapContents = false,
                AutoSize = true,
                Padding = DpiProcessor.GetScaledPadding(8, 4, 8, 4),
            };
            panel.Controls.Add(NewRow(new Label() { AutoSize = true, Text = Lang.Get("Format") }, format,
                                      new Label() { AutoSize = true, Text = Lang.Get("Quality") }, quality));
            panel.Controls.Add(NewRow(new Label() { AutoSize = true, Text = Lang.Get("OutputDirectory") }, outputDir, browse, openFolder));
            panel.Controls.Add(progress);
            panel.Controls.Add(status);
            return panel;
        }
    }
}
