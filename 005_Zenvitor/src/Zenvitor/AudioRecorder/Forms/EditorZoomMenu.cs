/*
 * Builds the editor's zoom popup: zoom to selection and zoom to full wave, then a separator, then
 * zoom in and zoom out. Clicks are raised as EditorMenuCode values through RaiseMenuItemClick, and
 * EnableItem and Reset let the editor switch items on and off. The constructor has to create the
 * controls before it registers them, loads their icons and sets translated captions. Sizing comes
 * after the captions are set.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public class EditorZoomMenu : EditorMenuBase
    {
        private System.ComponentModel.IContainer components;
        private MainMenuItem mmiZoomToSelection;
        private MainMenuItem mmiZoomToFullWave;
        private MainMenuSeperator seperator1;
        private MainMenuItem mmiZoomIn;
        private MainMenuItem mmiZoomOut;

        public EditorZoomMenu()
        {
            InitializeComponent();

            RegisterControls();

            LoadVisualStyles();

            OnLanguageChanged();
        }

        /// <summary>
        /// Only the four zoom codes are handled; any other code leaves every item unchanged.
        /// </summary>
        public override void EnableItem(EditorMenuCode emCode, bool enabled)
        {
            switch (emCode)
            {
                case EditorMenuCode.ZOOM_TO_SELECT:
                    this.mmiZoomToSelection.Enabled = enabled;
                    break;

                case EditorMenuCode.ZOOM_TO_FULL_WAVE:
                    this.mmiZoomToFullWave.Enabled = enabled;
                    break;

                case EditorMenuCode.ZOOM_IN:
                    this.mmiZoomIn.Enabled = enabled;
                    break;

                case EditorMenuCode.ZOOM_OUT:
                    this.mmiZoomOut.Enabled = enabled;
                    break;
            }
        }

        public override void Reset()
        {
            base.Reset();

            // After the base reset, every zoom item is disabled, so none can be picked until
            // EnableItem turns it on again.
            this.mmiZoomToSelection.Enabled = this.mmiZoomToFullWave.Enabled =
                this.mmiZoomIn.Enabled = this.mmiZoomOut.Enabled = false;
        }

        private void mmiZoomToSelection_Click(object sender, EventArgs e)
        {
            this.RaiseMenuItemClick(EditorMenuCode.ZOOM_TO_SELECT);
        }

        private void mmiZoomToFullWave_Click(object sender, EventArgs e)
        {
            this.RaiseMenuItemClick(EditorMenuCode.ZOOM_TO_FULL_WAVE);
        }

        private void mmiZoomIn_Click(object sender, EventArgs e)
        {
            this.RaiseMenuItemClick(EditorMenuCode.ZOOM_IN);
        }

        private void mmiZoomOut_Click(object sender, EventArgs e)
        {
            this.RaiseMenuItemClick(EditorMenuCode.ZOOM_OUT);
        }

        #region Controls

        private void RegisterControls()
        {
            // The order here matches the order on screen; the separator goes through
            // RegisterSeperator instead.
            MainMenuItem[] items = { mmiZoomToSelection, mmiZoomToFullWave, mmiZoomIn, mmiZoomOut };

            RegisterMenuItems(items);

            SetMenuItemImageSize(DpiProcessor.GetScaledSize(18, 18));

            RegisterSeperator(this.seperator1);
        }

        #endregion Controls

        #region VisualStyles

        private void LoadVisualStyles()
        {
            this.mmiZoomToSelection.SetImages(ResMgr.Table.EditorZoomToSelectionNormal, ResMgr.Table.EditorZoomToSelectionHover);
            this.mmiZoomToFullWave.SetImages(ResMgr.Table.EditorZoomToFullWaveNormal, ResMgr.Table.EditorZoomToFullWaveHover);
            this.mmiZoomIn.SetImages(ResMgr.Table.EditorZoomInNormal, ResMgr.Table.EditorZoomInHover);
            this.mmiZoomOut.SetImages(ResMgr.Table.EditorZoomOutNormal, ResMgr.Table.EditorZoomOutHover);
        }

        #endregion VisualStyles

        #region Language

        private void OnLanguageChanged()
        {
            this.mmiZoomToSelection.CustomText = Lang.Get("EditormenuZoomToSelection", false);
            this.mmiZoomToFullWave.CustomText = Lang.Get("EditormenuZoomToFull", false);
            this.mmiZoomIn.CustomText = Lang.Get("EditormenuZoomIn", false);
            this.mmiZoomOut.CustomText = Lang.Get("EditormenuZoomOut", false);

            // UpdateSize follows the caption assignments so that the menu is measured against the
            // translated text.
            UpdateSize();
        }

        #endregion Language

        #region Designer

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Docked-top items 34 pixels high and a 1 pixel separator give tops of 0, 34, 68, 69 and
        /// 103. The control added last is docked first and sits at the top, so the Add calls run
        /// from zoom out back to zoom to selection.
        /// </summary>
        private void InitializeComponent()
        {
            this.mmiZoomToSelection = new MainMenuItem();
            this.mmiZoomToFullWave = new MainMenuItem();
            this.seperator1 = new MainMenuSeperator();
            this.mmiZoomIn = new MainMenuItem();
            this.mmiZoomOut = new MainMenuItem();
            this.SuspendLayout();
            // 
            // mmiZoomToSelection
            // 
            this.mmiZoomToSelection.BackColor = Color.Transparent;
            this.mmiZoomToSelection.CustomText = "Zoom to selection";
            this.mmiZoomToSelection.Dock = DockStyle.Top;
            this.mmiZoomToSelection.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiZoomToSelection.HoverImage = null;
            this.mmiZoomToSelection.Location = new Point(0, 0);
            this.mmiZoomToSelection.Name = "mmiZoomToSelection";
            this.mmiZoomToSelection.NormalImage = null;
            this.mmiZoomToSelection.Size = new Size(284, 34);
            this.mmiZoomToSelection.TabIndex = 0;
            this.mmiZoomToSelection.Click += new EventHandler(this.mmiZoomToSelection_Click);
            // 
            // mmiZoomToFullWave
            // 
            this.mmiZoomToFullWave.BackColor = Color.Transparent;
            this.mmiZoomToFullWave.CustomText = "Zoom to full wave";
            this.mmiZoomToFullWave.Dock = DockStyle.Top;
            this.mmiZoomToFullWave.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiZoomToFullWave.HoverImage = null;
            this.mmiZoomToFullWave.Location = new Point(0, 34);
            this.mmiZoomToFullWave.Name = "mmiZoomToFullWave";
            this.mmiZoomToFullWave.NormalImage = null;
            this.mmiZoomToFullWave.Size = new Size(284, 34);
            this.mmiZoomToFullWave.TabIndex = 1;
            this.mmiZoomToFullWave.Click += new EventHandler(this.mmiZoomToFullWave_Click);
            // 
            // seperator1
            // 
            this.seperator1.BackColor = Color.FromArgb(238, 238, 238);
            this.seperator1.Dock = DockStyle.Top;
            this.seperator1.Location = new Point(0, 68);
            this.seperator1.Name = "seperator1";
            this.seperator1.Size = new Size(284, 1);
            this.seperator1.TabIndex = 2;
            // 
            // mmiZoomIn
            // 
            this.mmiZoomIn.BackColor = Color.Transparent;
            this.mmiZoomIn.CustomText = "Zoom in";
            this.mmiZoomIn.Dock = DockStyle.Top;
            this.mmiZoomIn.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiZoomIn.HoverImage = null;
            this.mmiZoomIn.Location = new Point(0, 69);
            this.mmiZoomIn.Name = "mmiZoomIn";
            this.mmiZoomIn.NormalImage = null;
            this.mmiZoomIn.Size = new Size(284, 34);
            this.mmiZoomIn.TabIndex = 3;
            this.mmiZoomIn.Click += new EventHandler(this.mmiZoomIn_Click);
            // 
            // mmiZoomOut
            // 
            this.mmiZoomOut.BackColor = Color.Transparent;
            this.mmiZoomOut.CustomText = "Zoom out";
            this.mmiZoomOut.Dock = DockStyle.Top;
            this.mmiZoomOut.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiZoomOut.HoverImage = null;
            this.mmiZoomOut.Location = new Point(0, 103);
            this.mmiZoomOut.Name = "mmiZoomOut";
            this.mmiZoomOut.NormalImage = null;
            this.mmiZoomOut.Size = new Size(284, 34);
            this.mmiZoomOut.TabIndex = 4;
            this.mmiZoomOut.Click += new EventHandler(this.mmiZoomOut_Click);
            // 
            // EditorZoomMenu
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new Size(284, 261);
            this.Controls.Add(this.mmiZoomOut);
            this.Controls.Add(this.mmiZoomIn);
            this.Controls.Add(this.seperator1);
            this.Controls.Add(this.mmiZoomToFullWave);
            this.Controls.Add(this.mmiZoomToSelection);
            this.Name = "EditorZoomMenu";
            this.Text = "EditorZoomMenu";
            this.ResumeLayout(false);
        }

        #endregion Designer
    }
}
