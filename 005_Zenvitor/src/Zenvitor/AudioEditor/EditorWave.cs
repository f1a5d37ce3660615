using System;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioEditor.EventArguments;

namespace Zenvitor.AudioEditor
{
    /// <summary>
    /// The waveform box: the visible range drawn into the PictureBox as one lane per channel
    /// (the lowest and highest sample of each pixel column) with the selection over it; in the top
    /// margin a bar showing where the visible range lies in the whole sound, in the bottom margin
    /// the begin and end times of the range. A drag with the left button selects.
    /// </summary>
    public partial class Editor
    {
        private static readonly Color WaveColor = Color.FromArgb(80, 220, 120);
        private static readonly Color SelectionColor = Color.FromArgb(110, 120, 160, 255);
        private static readonly Color BarColor = Color.FromArgb(60, 60, 60);
        private static readonly Color RangeColor = Color.FromArgb(150, 150, 150);

        private PictureBox wave;
        private long anchor = -1;

        private void BindWave(PictureBox wave)
        {
            this.wave = wave;
            if (wave == null) return;
            wave.Dock = DockStyle.Fill;
            wave.Visible = wave.Enabled = true;
            wave.SizeChanged += (s, e) => Redraw();
            wave.MouseDown += OnWaveMouseDown;
            wave.MouseMove += OnWaveMouseMove;
            wave.MouseUp += OnWaveMouseUp;
        }

        private void OnWaveMouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Left || !IsLoaded) return;
            anchor = FrameAt(e.X);
            Select(anchor, anchor);
            SelectionChanged(false);
        }

        private void OnWaveMouseMove(object sender, MouseEventArgs e)
        {
            if (anchor < 0 || e.Button != MouseButtons.Left) return;
            Select(anchor, FrameAt(e.X));
            SelectionChanged(false);
        }

        private void OnWaveMouseUp(object sender, MouseEventArgs e)
        {
            if (anchor < 0) return;
            Select(anchor, FrameAt(e.X));
            anchor = -1;
            SelectionChanged(true);
        }

        private long FrameAt(int x)
        {
            int last = Math.Max(1, wave.ClientSize.Width - 1);
            return Math.Max(0, Math.Min(Frames, viewBegin + (viewEnd - viewBegin) * x / last));
        }

        /// <summary>
        /// Draws anew into the box's image, on the box's thread.
        /// </summary>
        private void Redraw()
        {
            if (wave == null || wave.IsDisposed) return;
            if (wave.InvokeRequired)
            {
                wave.BeginInvoke((MethodInvoker)Redraw);
                return;
            }
            int width = wave.ClientSize.Width, height = wave.ClientSize.Height;
            if (width <= 0 || height <= 0) return;
            Bitmap bitmap = new Bitmap(width, height);
            using (Graphics g = Graphics.FromImage(bitmap))
            {
                Draw(g, width, height);
            }
            Image old = wave.Image;
            wave.Image = bitmap;
            old?.Dispose();
        }

        private void Draw(Graphics g, int width, int height)
        {
            g.Clear(wave.BackColor);
            short[] pcm = samples;
            int c = channels;
            long total = pcm == null ? 0 : pcm.Length / c;
            if (total == 0) return;
            int top = ScrollbarTopMargin, bottom = height - ScrollbarBottomMargin;
            long begin = viewBegin, length = Math.Max(1, viewEnd - viewBegin);
            Func<long, int> x = frame => (int)((frame - begin) * width / length);

            using (Brush bar = new SolidBrush(BarColor), range = new SolidBrush(RangeColor))
            {
                g.FillRectangle(bar, 0, 0, width, top);
                int rangeLeft = (int)(begin * width / total);
                g.FillRectangle(range, rangeLeft, 2, Math.Max(2, (int)(viewEnd * width / total) - rangeLeft), Math.Max(1, top - 4));
            }
            using (Brush selection = new SolidBrush(SelectionColor))
            using (Pen pen = new Pen(WaveColor))
            {
                int lane = (bottom - top) / c;
                for (int ch = 0; ch < c; ch++)
                {
                    int middle = top + lane * ch + lane / 2;
                    for (int column = 0; column < width; column++)
                    {
                        long from = begin + length * column / width;
                        long to = Math.Min(total, Math.Max(from + 1, begin + length * (column + 1) / width));
                        long step = Math.Max(1, (to - from) / 256);
                        int min = 0, max = 0;
                        for (long f = from; f < to; f += step)
                        {
                            int v = pcm[f * c + ch];
                            min = Math.Min(min, v);
                            max = Math.Max(max, v);
                        }
                        g.DrawLine(pen, column, middle - max * lane / 65536, column, middle - min * lane / 65536);
                    }
                }
                int left = Math.Max(0, x(selBegin)), right = Math.Min(width, x(selEnd));
                g.FillRectangle(selection, left, top, Math.Max(1, right - left), bottom - top);
            }
            using (Brush text = new SolidBrush(RangeColor))
            {
                string end = EditorEventArgsBuilder.FormatTime(ToMs(viewEnd));
                g.DrawString(EditorEventArgsBuilder.FormatTime(ToMs(begin)), wave.Font, text, 2, bottom);
                g.DrawString(end, wave.Font, text, width - g.MeasureString(end, wave.Font).Width - 2, bottom);
            }
        }
    }
}
