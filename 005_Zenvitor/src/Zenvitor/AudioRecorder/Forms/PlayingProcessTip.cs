/*
 * Shows a small borderless pop-up with one line of text, such as a playback position, centred over
 * a background image. Each redraw composes the whole window into a bitmap and passes it to
 * UpdateLayeredWindow. Callers change the text with SetProcessText, which redraws only when the
 * text differs, and place the pop-up with SetLocation. OnLoad sets the size and the text band from
 * DPI-scaled values, so textRect stays empty until the form has loaded.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.BaseForms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;

namespace Zenvitor.AudioRecorder.Forms
{
    /// <summary>
    /// Tip form while playing or seeking.
    /// </summary>
    public class PlayingProcessTip : LayeredForm
    {
        /// <summary>
        /// Starts empty, so setting empty text first draws nothing; empty or null text later draws
        /// only the background.
        /// </summary>
        private string processText = "";
        private Rectangle textRect;
        private Brush textBrush = new SolidBrush(ResMgr.Table.ContentForeColor);
        /// <summary>
        /// NoWrap and NoClip keep the text on one line and let long text run past textRect instead
        /// of being cut off; the constructor centres it both ways.
        /// </summary>
        private StringFormat strFormat = new StringFormat(StringFormatFlags.NoWrap | StringFormatFlags.NoClip);
        
        private System.ComponentModel.IContainer components;

        public PlayingProcessTip()
        {
            InitializeComponent();
            strFormat.Alignment = StringAlignment.Center;
            strFormat.LineAlignment = StringAlignment.Center;
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            this.Size = DpiProcessor.GetScaledSize(56, 26);
            // The text band covers the full width but only the top 20 scaled pixels, so the text
            // is centred in that band and the rest of the background stays clear.
            textRect = new Rectangle(0, 0, this.Width, DpiProcessor.GetScaledValue(20, ScaleXY.Y));
        }

        public void SetProcessText(string text)
        {
            // Unchanged text skips the redraw, so a repeated position string does not rebuild the
            // bitmap.
            if (processText != text)
            {
                this.processText = text;
                Draw();
            }
        }

        public void SetLocation(Point bottomCenter)
        {
            // Centres the form horizontally with its bottom edge on the point; with width 56 and
            // height 26, point (300, 500) gives location (272, 474).
            this.Location = new Point(bottomCenter.X - this.Width / 2, bottomCenter.Y - this.Height);
        }

        private void Draw()
        {
            using (Bitmap bmp = new Bitmap(this.Width, this.Height))
            {
                using (Graphics graph = Graphics.FromImage(bmp))
                {
                    //背景
                    graph.DrawImage(ResMgr.Table.PlayerTimeBackground, 0, 0, this.Width, this.Height);

                    if (!string.IsNullOrEmpty(processText))
                    {
                        graph.DrawString(processText, Fonts.Font11, textBrush, textRect, strFormat);
                    }
                }

                UpdateLayeredWindow(bmp);
            }
        }

        /// <summary>
        /// 释放所有正在使用的资源。
        /// </summary>
        /// <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            if (disposing)
            {
                textBrush.Dispose();
                strFormat.Dispose();
            }
            base.Dispose(disposing);
        }

        #region 组件设计器生成的代码

        /// <summary>
        /// 设计器支持所需的方法 - 不要
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // PlayingProcessTip
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(284, 262);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "PlayingProcessTip";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Text = "PlayingProcessTip";
            this.ResumeLayout(false);
        }

        #endregion
    }
}
