/*
 * Base of the small popups the main window opens above its record and player buttons. A popup
 * stacks titled groups of choices from the top down and sizes itself to them, so ShowAt can place
 * it; a click on a choice applies it through the group's callback and closes the popup.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.BaseForms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;

namespace Zenvitor.AudioRecorder.Forms
{
    public class ChoicePopupForm : NoActiveShadowedForm
    {
        private readonly int padding = DpiProcessor.GetScaledValue(12, ScaleXY.X);
        private int nextTop;
        private int maxRight;

        public ChoicePopupForm()
        {
            this.BackColor = Color.White;
            this.ForeColor = ResMgr.Table.ContentForeColor;
            this.Font = Fonts.Font12;
            this.ShowInTaskbar = false;
            this.nextTop = this.padding;
            this.maxRight = DpiProcessor.GetScaledValue(160, ScaleXY.X);
            FitSize();
        }

        /// <summary>
        /// Adds a bold group title.
        /// </summary>
        protected void AddTitle(string text)
        {
            var label = new Label() { AutoSize = true, Text = text, Font = Fonts.Font12Bold };
            label.Size = label.PreferredSize;
            AddRow(label);
        }

        /// <summary>
        /// Adds one group of choices, the one at selectedIndex checked (-1 for none). A click calls
        /// apply with the index of the choice and closes the popup.
        /// </summary>
        protected void AddChoices(string[] texts, int selectedIndex, Action<int> apply)
        {
            var group = new Panel();
            int top = 0;
            int width = 0;
            for (int i = 0; i < texts.Length; i++)
            {
                int index = i;
                var radio = new RadioButton()
                {
                    AutoSize = true,
                    Text = texts[i],
                    Checked = i == selectedIndex,
                    Location = new Point(0, top),
                    Cursor = Cursors.Hand,
                };
                radio.Click += (s, e) =>
                {
                    apply(index);
                    DoClose();
                };
                group.Controls.Add(radio);
                width = Math.Max(width, radio.PreferredSize.Width);
                top += radio.PreferredSize.Height + DpiProcessor.GetScaledValue(2, ScaleXY.Y);
            }
            group.Size = new Size(width + DpiProcessor.GetScaledValue(8, ScaleXY.X), top);
            AddRow(group);
        }

        private void AddRow(Control control)
        {
            control.Location = new Point(this.padding, this.nextTop);
            this.Controls.Add(control);
            this.nextTop = control.Bottom + this.padding / 2;
            this.maxRight = Math.Max(this.maxRight, control.Right);
            FitSize();
        }

        private void FitSize()
        {
            this.ClientSize = new Size(this.maxRight + this.padding, this.nextTop + this.padding / 2);
        }
    }
}
