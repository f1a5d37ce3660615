namespace Zenvitor.AudioRecorder.Forms
{
    partial class AudioEditorForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.pnlTop = new Zenvitor.AudioRecorder.Controls.PanelEx();
            this.btnFile = new Zenvitor.AudioRecorder.Controls.RoundButton();
            this.btnEdit = new Zenvitor.AudioRecorder.Controls.RoundButton();
            this.btnTools = new Zenvitor.AudioRecorder.Controls.RoundButton();
            this.btnZoom = new Zenvitor.AudioRecorder.Controls.RoundButton();
            this.btnLoadFile = new Zenvitor.AudioRecorder.Controls.RoundButton();
            this.pnlBottom = new Zenvitor.AudioRecorder.Controls.PanelEx();
            this.picPlayTime = new System.Windows.Forms.PictureBox();
            this.picExported = new System.Windows.Forms.PictureBox();
            this.lnkFileExported = new System.Windows.Forms.LinkLabel();
            this.lblStatusProcess = new System.Windows.Forms.Label();
            this.lblStatus = new System.Windows.Forms.Label();
            this.btnExport = new Zenvitor.AudioRecorder.Controls.ImageButton();
            this.lblPlayerPosition = new System.Windows.Forms.Label();
            this.btnPlayAll = new Zenvitor.AudioRecorder.Controls.ImageButton();
            this.btnPlaySelection = new Zenvitor.AudioRecorder.Controls.ImageButton();
            this.btnStop = new Zenvitor.AudioRecorder.Controls.ImageButton();
            this.pnlMiddle = new Zenvitor.AudioRecorder.Controls.PanelEx();
            this.lblExport = new System.Windows.Forms.Label();
            this.chkExportDetail = new System.Windows.Forms.CheckBox();
            this.lblPosition = new System.Windows.Forms.Label();
            this.lblExportSelDuration = new Zenvitor.AudioRecorder.Controls.RoundLabel();
            this.lblEnd = new System.Windows.Forms.Label();
            this.lblExportAllDuration = new Zenvitor.AudioRecorder.Controls.RoundLabel();
            this.lblVSeperator = new System.Windows.Forms.Label();
            this.lblRange = new System.Windows.Forms.Label();
            this.rbtnExportFull = new System.Windows.Forms.RadioButton();
            this.btnZoomOut = new Zenvitor.AudioRecorder.Controls.ImageButton();
            this.rbtnExportSelection = new System.Windows.Forms.RadioButton();
            this.lblFileDuration = new System.Windows.Forms.Label();
            this.btnZoomIn = new Zenvitor.AudioRecorder.Controls.ImageButton();
            this.lblDuration = new System.Windows.Forms.Label();
            this.lblBegin = new System.Windows.Forms.Label();
            this.lblTotalDuration = new Zenvitor.AudioRecorder.Controls.RoundLabel();
            this.lblRangeDuration = new Zenvitor.AudioRecorder.Controls.RoundLabel();
            this.lblRangeEnd = new Zenvitor.AudioRecorder.Controls.RoundLabel();
            this.lblRangeBegin = new Zenvitor.AudioRecorder.Controls.RoundLabel();
            this.lblSelectionDuration = new Zenvitor.AudioRecorder.Controls.RoundLabel();
            this.lblSelectionEnd = new Zenvitor.AudioRecorder.Controls.RoundLabel();
            this.lblSelectionBegin = new Zenvitor.AudioRecorder.Controls.RoundLabel();
            this.lblVisibleRange = new System.Windows.Forms.Label();
            this.lblSelections = new System.Windows.Forms.Label();
            this.picWave = new System.Windows.Forms.PictureBox();
            this.timerNotify = new System.Windows.Forms.Timer(this.components);
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.pnlWave = new Zenvitor.AudioRecorder.Controls.PanelEx();
            this.pnlTop.SuspendLayout();
            this.pnlBottom.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picPlayTime)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picExported)).BeginInit();
            this.pnlMiddle.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picWave)).BeginInit();
            this.pnlWave.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlTop
            // 
            this.pnlTop.BackColor = System.Drawing.Color.FromArgb(114, 191, 213);
            this.pnlTop.Controls.Add(this.btnFile);
            this.pnlTop.Controls.Add(this.btnEdit);
            this.pnlTop.Controls.Add(this.btnTools);
            this.pnlTop.Controls.Add(this.btnZoom);
            this.pnlTop.Controls.Add(this.btnLoadFile);
            this.pnlTop.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlTop.Location = new System.Drawing.Point(0, 36);
            this.pnlTop.Name = "pnlTop";
            this.pnlTop.Size = new System.Drawing.Size(1020, 32);
            this.pnlTop.TabIndex = 0;
            // 
            // btnFile
            // 
            this.btnFile.AutoWidth = false;
            this.btnFile.BackColor = System.Drawing.Color.Transparent;
            this.btnFile.CheckedBackColor = System.Drawing.Color.FromArgb(61, 142, 166);
            this.btnFile.CustomText = "File";
            this.btnFile.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F, System.Drawing.FontStyle.Bold);
            this.btnFile.HoverBackColor = System.Drawing.Color.FromArgb(61, 142, 166);
            this.btnFile.HoverChecked = false;
            this.btnFile.HPadding = 12;
            this.btnFile.Image = null;
            this.btnFile.Location = new System.Drawing.Point(612, 5);
            this.btnFile.Name = "btnFile";
            this.btnFile.NormalBackColor = System.Drawing.Color.Transparent;
            this.btnFile.Size = new System.Drawing.Size(89, 22);
            this.btnFile.TabIndex = 5;
            this.btnFile.RegionClick += new System.EventHandler(this.btnFile_RegionClick);
            // 
            // btnEdit
            // 
            this.btnEdit.AutoWidth = false;
            this.btnEdit.BackColor = System.Drawing.Color.Transparent;
            this.btnEdit.CheckedBackColor = System.Drawing.Color.FromArgb(61, 142, 166);
            this.btnEdit.CustomText = "Edit";
            this.btnEdit.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F, System.Drawing.FontStyle.Bold);
            this.btnEdit.HoverBackColor = System.Drawing.Color.FromArgb(61, 142, 166);
            this.btnEdit.HoverChecked = false;
            this.btnEdit.HPadding = 12;
            this.btnEdit.Image = null;
            this.btnEdit.Location = new System.Drawing.Point(709, 5);
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.NormalBackColor = System.Drawing.Color.Transparent;
            this.btnEdit.Size = new System.Drawing.Size(89, 22);
            this.btnEdit.TabIndex = 4;
            this.btnEdit.RegionClick += new System.EventHandler(this.btnEdit_RegionClick);
            // 
            // btnTools
            // 
            this.btnTools.AutoWidth = false;
            this.btnTools.BackColor = System.Drawing.Color.Transparent;
            this.btnTools.CheckedBackColor = System.Drawing.Color.FromArgb(61, 142, 166);
            this.btnTools.CustomText = "Tools";
            this.btnTools.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F, System.Drawing.FontStyle.Bold);
            this.btnTools.HoverBackColor = System.Drawing.Color.FromArgb(61, 142, 166);
            this.btnTools.HoverChecked = false;
            this.btnTools.HPadding = 12;
            this.btnTools.Image = null;
            this.btnTools.Location = new System.Drawing.Point(806, 5);
            this.btnTools.Name = "btnTools";
            this.btnTools.NormalBackColor = System.Drawing.Color.Transparent;
            this.btnTools.Size = new System.Drawing.Size(89, 22);
            this.btnTools.TabIndex = 3;
            this.btnTools.RegionClick += new System.EventHandler(this.btnTools_RegionClick);
            // 
            // btnZoom
            // 
            this.btnZoom.AutoWidth = false;
            this.btnZoom.BackColor = System.Drawing.Color.Transparent;
            this.btnZoom.CheckedBackColor = System.Drawing.Color.FromArgb(61, 142, 166);
            this.btnZoom.CustomText = "Zoom";
            this.btnZoom.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F, System.Drawing.FontStyle.Bold);
            this.btnZoom.HoverBackColor = System.Drawing.Color.FromArgb(61, 142, 166);
            this.btnZoom.HoverChecked = false;
            this.btnZoom.HPadding = 12;
            this.btnZoom.Image = null;
            this.btnZoom.Location = new System.Drawing.Point(903, 5);
            this.btnZoom.Name = "btnZoom";
            this.btnZoom.NormalBackColor = System.Drawing.Color.Transparent;
            this.btnZoom.Size = new System.Drawing.Size(89, 22);
            this.btnZoom.TabIndex = 1;
            this.btnZoom.RegionClick += new System.EventHandler(this.btnZoom_RegionClick);
            // 
            // btnLoadFile
            // 
            this.btnLoadFile.AutoWidth = false;
            this.btnLoadFile.BackColor = System.Drawing.Color.Transparent;
            this.btnLoadFile.CheckedBackColor = System.Drawing.Color.FromArgb(61, 142, 166);
            this.btnLoadFile.CustomText = "Load file";
            this.btnLoadFile.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F, System.Drawing.FontStyle.Bold);
            this.btnLoadFile.HoverBackColor = System.Drawing.Color.FromArgb(61, 142, 166);
            this.btnLoadFile.HoverChecked = false;
            this.btnLoadFile.HPadding = 20;
            this.btnLoadFile.Image = null;
            this.btnLoadFile.Location = new System.Drawing.Point(12, 5);
            this.btnLoadFile.Name = "btnLoadFile";
            this.btnLoadFile.NormalBackColor = System.Drawing.Color.Transparent;
            this.btnLoadFile.Size = new System.Drawing.Size(120, 22);
            this.btnLoadFile.TabIndex = 0;
            this.btnLoadFile.RegionClick += new System.EventHandler(this.btnLoadFile_RegionClick);
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.picPlayTime);
            this.pnlBottom.Controls.Add(this.picExported);
            this.pnlBottom.Controls.Add(this.lnkFileExported);
            this.pnlBottom.Controls.Add(this.lblStatusProcess);
            this.pnlBottom.Controls.Add(this.lblStatus);
            this.pnlBottom.Controls.Add(this.btnExport);
            this.pnlBottom.Controls.Add(this.lblPlayerPosition);
            this.pnlBottom.Controls.Add(this.btnPlayAll);
            this.pnlBottom.Controls.Add(this.btnPlaySelection);
            this.pnlBottom.Controls.Add(this.btnStop);
            this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlBottom.Location = new System.Drawing.Point(0, 632);
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new System.Drawing.Size(1020, 96);
            this.pnlBottom.TabIndex = 1;
            this.pnlBottom.Paint += new System.Windows.Forms.PaintEventHandler(this.pnlBottom_Paint);
            // 
            // picPlayTime
            // 
            this.picPlayTime.Location = new System.Drawing.Point(308, 41);
            this.picPlayTime.Name = "picPlayTime";
            this.picPlayTime.Size = new System.Drawing.Size(16, 16);
            this.picPlayTime.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picPlayTime.TabIndex = 149;
            this.picPlayTime.TabStop = false;
            // 
            // picExported
            // 
            this.picExported.Location = new System.Drawing.Point(911, 74);
            this.picExported.Name = "picExported";
            this.picExported.Size = new System.Drawing.Size(16, 16);
            this.picExported.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picExported.TabIndex = 4;
            this.picExported.TabStop = false;
            this.picExported.Visible = false;
            // 
            // lnkFileExported
            // 
            this.lnkFileExported.AutoEllipsis = true;
            this.lnkFileExported.AutoSize = true;
            this.lnkFileExported.Location = new System.Drawing.Point(933, 73);
            this.lnkFileExported.Name = "lnkFileExported";
            this.lnkFileExported.Size = new System.Drawing.Size(84, 17);
            this.lnkFileExported.TabIndex = 3;
            this.lnkFileExported.TabStop = true;
            this.lnkFileExported.Text = "File exported";
            this.lnkFileExported.Visible = false;
            this.lnkFileExported.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkFileExported_LinkClicked);
            this.lnkFileExported.MouseEnter += new System.EventHandler(this.lnkFileExported_MouseEnter);
            this.lnkFileExported.MouseLeave += new System.EventHandler(this.lnkFileExported_MouseLeave);
            // 
            // lblStatusProcess
            // 
            this.lblStatusProcess.AutoSize = true;
            this.lblStatusProcess.Location = new System.Drawing.Point(53, 73);
            this.lblStatusProcess.Name = "lblStatusProcess";
            this.lblStatusProcess.Size = new System.Drawing.Size(26, 17);
            this.lblStatusProcess.TabIndex = 2;
            this.lblStatusProcess.Text = "0%";
            this.lblStatusProcess.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblStatus
            // 
            this.lblStatus.AutoSize = true;
            this.lblStatus.Location = new System.Drawing.Point(3, 73);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(44, 17);
            this.lblStatus.TabIndex = 0;
            this.lblStatus.Text = "Ready";
            this.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lblStatus.SizeChanged += new System.EventHandler(this.lblStatus_SizeChanged);
            // 
            // btnExport
            // 
            this.btnExport.BackColor = System.Drawing.Color.Transparent;
            this.btnExport.DisabledImage = null;
            this.btnExport.DownImage = null;
            this.btnExport.Enabled = false;
            this.btnExport.HoverImage = null;
            this.btnExport.Location = new System.Drawing.Point(614, 24);
            this.btnExport.Name = "btnExport";
            this.btnExport.NormalImage = null;
            this.btnExport.Size = new System.Drawing.Size(46, 46);
            this.btnExport.TabIndex = 146;
            this.btnExport.TooltipText = "";
            this.btnExport.Click += new System.EventHandler(this.btnExport_Click);
            // 
            // lblPlayerPosition
            // 
            this.lblPlayerPosition.Location = new System.Drawing.Point(324, 36);
            this.lblPlayerPosition.Name = "lblPlayerPosition";
            this.lblPlayerPosition.Size = new System.Drawing.Size(92, 24);
            this.lblPlayerPosition.TabIndex = 7;
            this.lblPlayerPosition.Text = "00:00.000";
            this.lblPlayerPosition.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnPlayAll
            // 
            this.btnPlayAll.BackColor = System.Drawing.Color.Transparent;
            this.btnPlayAll.DisabledImage = null;
            this.btnPlayAll.DownImage = null;
            this.btnPlayAll.Enabled = false;
            this.btnPlayAll.HoverImage = null;
            this.btnPlayAll.Location = new System.Drawing.Point(480, 18);
            this.btnPlayAll.Name = "btnPlayAll";
            this.btnPlayAll.NormalImage = null;
            this.btnPlayAll.Size = new System.Drawing.Size(58, 58);
            this.btnPlayAll.TabIndex = 4;
            this.btnPlayAll.TooltipText = "";
            this.btnPlayAll.Click += new System.EventHandler(this.btnPlayAll_Click);
            // 
            // btnPlaySelection
            // 
            this.btnPlaySelection.BackColor = System.Drawing.Color.Transparent;
            this.btnPlaySelection.DisabledImage = null;
            this.btnPlaySelection.DownImage = null;
            this.btnPlaySelection.Enabled = false;
            this.btnPlaySelection.HoverImage = null;
            this.btnPlaySelection.Location = new System.Drawing.Point(419, 24);
            this.btnPlaySelection.Name = "btnPlaySelection";
            this.btnPlaySelection.NormalImage = null;
            this.btnPlaySelection.Size = new System.Drawing.Size(46, 46);
            this.btnPlaySelection.TabIndex = 7;
            this.btnPlaySelection.TooltipText = "";
            this.btnPlaySelection.Click += new System.EventHandler(this.btnPlaySelection_Click);
            // 
            // btnStop
            // 
            this.btnStop.BackColor = System.Drawing.Color.Transparent;
            this.btnStop.DisabledImage = null;
            this.btnStop.DownImage = null;
            this.btnStop.Enabled = false;
            this.btnStop.HoverImage = null;
            this.btnStop.Location = new System.Drawing.Point(553, 24);
            this.btnStop.Name = "btnStop";
            this.btnStop.NormalImage = null;
            this.btnStop.Size = new System.Drawing.Size(46, 46);
            this.btnStop.TabIndex = 6;
            this.btnStop.TooltipText = "";
            this.btnStop.Click += new System.EventHandler(this.btnStop_Click);
            // 
            // pnlMiddle
            // 
            this.pnlMiddle.Controls.Add(this.lblExport);
            this.pnlMiddle.Controls.Add(this.chkExportDetail);
            this.pnlMiddle.Controls.Add(this.lblPosition);
            this.pnlMiddle.Controls.Add(this.lblExportSelDuration);
            this.pnlMiddle.Controls.Add(this.lblEnd);
            this.pnlMiddle.Controls.Add(this.lblExportAllDuration);
            this.pnlMiddle.Controls.Add(this.lblVSeperator);
            this.pnlMiddle.Controls.Add(this.lblRange);
            this.pnlMiddle.Controls.Add(this.rbtnExportFull);
            this.pnlMiddle.Controls.Add(this.btnZoomOut);
            this.pnlMiddle.Controls.Add(this.rbtnExportSelection);
            this.pnlMiddle.Controls.Add(this.lblFileDuration);
            this.pnlMiddle.Controls.Add(this.btnZoomIn);
            this.pnlMiddle.Controls.Add(this.lblDuration);
            this.pnlMiddle.Controls.Add(this.lblBegin);
            this.pnlMiddle.Controls.Add(this.lblTotalDuration);
            this.pnlMiddle.Controls.Add(this.lblRangeDuration);
            this.pnlMiddle.Controls.Add(this.lblRangeEnd);
            this.pnlMiddle.Controls.Add(this.lblRangeBegin);
            this.pnlMiddle.Controls.Add(this.lblSelectionDuration);
            this.pnlMiddle.Controls.Add(this.lblSelectionEnd);
            this.pnlMiddle.Controls.Add(this.lblSelectionBegin);
            this.pnlMiddle.Controls.Add(this.lblVisibleRange);
            this.pnlMiddle.Controls.Add(this.lblSelections);
            this.pnlMiddle.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMiddle.Enabled = false;
            this.pnlMiddle.Location = new System.Drawing.Point(0, 418);
            this.pnlMiddle.Name = "pnlMiddle";
            this.pnlMiddle.Size = new System.Drawing.Size(1020, 214);
            this.pnlMiddle.TabIndex = 2;
            // 
            // lblExport
            // 
            this.lblExport.AutoSize = true;
            this.lblExport.Location = new System.Drawing.Point(608, 20);
            this.lblExport.Name = "lblExport";
            this.lblExport.Size = new System.Drawing.Size(49, 17);
            this.lblExport.TabIndex = 153;
            this.lblExport.Text = "Export:";
            // 
            // chkExportDetail
            // 
            this.chkExportDetail.Checked = true;
            this.chkExportDetail.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkExportDetail.Location = new System.Drawing.Point(708, 142);
            this.chkExportDetail.Name = "chkExportDetail";
            this.chkExportDetail.Size = new System.Drawing.Size(284, 24);
            this.chkExportDetail.TabIndex = 152;
            this.chkExportDetail.Text = "Show details";
            this.chkExportDetail.UseVisualStyleBackColor = true;
            // 
            // lblPosition
            // 
            this.lblPosition.AutoSize = true;
            this.lblPosition.Location = new System.Drawing.Point(22, 20);
            this.lblPosition.Name = "lblPosition";
            this.lblPosition.Size = new System.Drawing.Size(57, 17);
            this.lblPosition.TabIndex = 150;
            this.lblPosition.Text = "Position:";
            // 
            // lblExportSelDuration
            // 
            this.lblExportSelDuration.BackColor = System.Drawing.Color.Transparent;
            this.lblExportSelDuration.Enabled = false;
            this.lblExportSelDuration.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.lblExportSelDuration.Location = new System.Drawing.Point(827, 100);
            this.lblExportSelDuration.Name = "lblExportSelDuration";
            this.lblExportSelDuration.Size = new System.Drawing.Size(108, 22);
            this.lblExportSelDuration.TabIndex = 151;
            // 
            // lblEnd
            // 
            this.lblEnd.Location = new System.Drawing.Point(260, 92);
            this.lblEnd.Name = "lblEnd";
            this.lblEnd.Size = new System.Drawing.Size(108, 24);
            this.lblEnd.TabIndex = 26;
            this.lblEnd.Text = "End";
            this.lblEnd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblExportAllDuration
            // 
            this.lblExportAllDuration.BackColor = System.Drawing.Color.Transparent;
            this.lblExportAllDuration.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.lblExportAllDuration.Location = new System.Drawing.Point(827, 58);
            this.lblExportAllDuration.Name = "lblExportAllDuration";
            this.lblExportAllDuration.Size = new System.Drawing.Size(108, 22);
            this.lblExportAllDuration.TabIndex = 150;
            // 
            // lblVSeperator
            // 
            this.lblVSeperator.BackColor = System.Drawing.SystemColors.Control;
            this.lblVSeperator.Location = new System.Drawing.Point(572, 26);
            this.lblVSeperator.Name = "lblVSeperator";
            this.lblVSeperator.Size = new System.Drawing.Size(1, 152);
            this.lblVSeperator.TabIndex = 149;
            // 
            // lblRange
            // 
            this.lblRange.Location = new System.Drawing.Point(608, 58);
            this.lblRange.Name = "lblRange";
            this.lblRange.Size = new System.Drawing.Size(92, 24);
            this.lblRange.TabIndex = 149;
            this.lblRange.Text = "Range:";
            this.lblRange.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // rbtnExportFull
            // 
            this.rbtnExportFull.AutoSize = true;
            this.rbtnExportFull.BackColor = System.Drawing.Color.Transparent;
            this.rbtnExportFull.Checked = true;
            this.rbtnExportFull.Cursor = System.Windows.Forms.Cursors.Default;
            this.rbtnExportFull.ForeColor = System.Drawing.SystemColors.ControlText;
            this.rbtnExportFull.Location = new System.Drawing.Point(708, 58);
            this.rbtnExportFull.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.rbtnExportFull.Name = "rbtnExportFull";
            this.rbtnExportFull.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.rbtnExportFull.Size = new System.Drawing.Size(40, 21);
            this.rbtnExportFull.TabIndex = 9;
            this.rbtnExportFull.TabStop = true;
            this.rbtnExportFull.Text = "All";
            this.rbtnExportFull.UseVisualStyleBackColor = false;
            this.rbtnExportFull.CheckedChanged += new System.EventHandler(this.rbtnExportFull_CheckedChanged);
            // 
            // btnZoomOut
            // 
            this.btnZoomOut.BackColor = System.Drawing.Color.Transparent;
            this.btnZoomOut.DisabledImage = null;
            this.btnZoomOut.DownImage = null;
            this.btnZoomOut.HoverImage = null;
            this.btnZoomOut.Location = new System.Drawing.Point(513, 161);
            this.btnZoomOut.Name = "btnZoomOut";
            this.btnZoomOut.NormalImage = null;
            this.btnZoomOut.Size = new System.Drawing.Size(18, 18);
            this.btnZoomOut.TabIndex = 24;
            this.btnZoomOut.TooltipText = "";
            this.btnZoomOut.Click += new System.EventHandler(this.btnZoomOut_Click);
            // 
            // rbtnExportSelection
            // 
            this.rbtnExportSelection.AutoSize = true;
            this.rbtnExportSelection.BackColor = System.Drawing.Color.Transparent;
            this.rbtnExportSelection.Cursor = System.Windows.Forms.Cursors.Default;
            this.rbtnExportSelection.Enabled = false;
            this.rbtnExportSelection.ForeColor = System.Drawing.SystemColors.ControlText;
            this.rbtnExportSelection.Location = new System.Drawing.Point(708, 100);
            this.rbtnExportSelection.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.rbtnExportSelection.Name = "rbtnExportSelection";
            this.rbtnExportSelection.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.rbtnExportSelection.Size = new System.Drawing.Size(78, 21);
            this.rbtnExportSelection.TabIndex = 10;
            this.rbtnExportSelection.Text = "Selection";
            this.rbtnExportSelection.UseVisualStyleBackColor = false;
            this.rbtnExportSelection.CheckedChanged += new System.EventHandler(this.rbtnExportSelection_CheckedChanged);
            // 
            // lblFileDuration
            // 
            this.lblFileDuration.Location = new System.Drawing.Point(22, 58);
            this.lblFileDuration.Name = "lblFileDuration";
            this.lblFileDuration.Size = new System.Drawing.Size(92, 24);
            this.lblFileDuration.TabIndex = 25;
            this.lblFileDuration.Text = "File duration:";
            this.lblFileDuration.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnZoomIn
            // 
            this.btnZoomIn.BackColor = System.Drawing.Color.Transparent;
            this.btnZoomIn.DisabledImage = null;
            this.btnZoomIn.DownImage = null;
            this.btnZoomIn.HoverImage = null;
            this.btnZoomIn.Location = new System.Drawing.Point(513, 127);
            this.btnZoomIn.Name = "btnZoomIn";
            this.btnZoomIn.NormalImage = null;
            this.btnZoomIn.Size = new System.Drawing.Size(18, 18);
            this.btnZoomIn.TabIndex = 23;
            this.btnZoomIn.TooltipText = "";
            this.btnZoomIn.Click += new System.EventHandler(this.btnZoomIn_Click);
            // 
            // lblDuration
            // 
            this.lblDuration.Location = new System.Drawing.Point(392, 92);
            this.lblDuration.Name = "lblDuration";
            this.lblDuration.Size = new System.Drawing.Size(108, 24);
            this.lblDuration.TabIndex = 22;
            this.lblDuration.Text = "Duration";
            this.lblDuration.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblBegin
            // 
            this.lblBegin.Location = new System.Drawing.Point(128, 92);
            this.lblBegin.Name = "lblBegin";
            this.lblBegin.Size = new System.Drawing.Size(108, 24);
            this.lblBegin.TabIndex = 20;
            this.lblBegin.Text = "Begin";
            this.lblBegin.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblTotalDuration
            // 
            this.lblTotalDuration.BackColor = System.Drawing.Color.Transparent;
            this.lblTotalDuration.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.lblTotalDuration.Location = new System.Drawing.Point(128, 58);
            this.lblTotalDuration.Name = "lblTotalDuration";
            this.lblTotalDuration.Size = new System.Drawing.Size(108, 22);
            this.lblTotalDuration.TabIndex = 21;
            // 
            // lblRangeDuration
            // 
            this.lblRangeDuration.BackColor = System.Drawing.Color.Transparent;
            this.lblRangeDuration.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.lblRangeDuration.Location = new System.Drawing.Point(392, 160);
            this.lblRangeDuration.Name = "lblRangeDuration";
            this.lblRangeDuration.Size = new System.Drawing.Size(108, 22);
            this.lblRangeDuration.TabIndex = 19;
            // 
            // lblRangeEnd
            // 
            this.lblRangeEnd.BackColor = System.Drawing.Color.Transparent;
            this.lblRangeEnd.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.lblRangeEnd.Location = new System.Drawing.Point(260, 160);
            this.lblRangeEnd.Name = "lblRangeEnd";
            this.lblRangeEnd.Size = new System.Drawing.Size(108, 22);
            this.lblRangeEnd.TabIndex = 18;
            // 
            // lblRangeBegin
            // 
            this.lblRangeBegin.BackColor = System.Drawing.Color.Transparent;
            this.lblRangeBegin.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.lblRangeBegin.Location = new System.Drawing.Point(128, 160);
            this.lblRangeBegin.Name = "lblRangeBegin";
            this.lblRangeBegin.Size = new System.Drawing.Size(108, 22);
            this.lblRangeBegin.TabIndex = 17;
            // 
            // lblSelectionDuration
            // 
            this.lblSelectionDuration.BackColor = System.Drawing.Color.Transparent;
            this.lblSelectionDuration.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.lblSelectionDuration.Location = new System.Drawing.Point(392, 126);
            this.lblSelectionDuration.Name = "lblSelectionDuration";
            this.lblSelectionDuration.Size = new System.Drawing.Size(108, 22);
            this.lblSelectionDuration.TabIndex = 16;
            // 
            // lblSelectionEnd
            // 
            this.lblSelectionEnd.BackColor = System.Drawing.Color.Transparent;
            this.lblSelectionEnd.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.lblSelectionEnd.Location = new System.Drawing.Point(260, 126);
            this.lblSelectionEnd.Name = "lblSelectionEnd";
            this.lblSelectionEnd.Size = new System.Drawing.Size(108, 22);
            this.lblSelectionEnd.TabIndex = 15;
            // 
            // lblSelectionBegin
            // 
            this.lblSelectionBegin.BackColor = System.Drawing.Color.Transparent;
            this.lblSelectionBegin.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.lblSelectionBegin.Location = new System.Drawing.Point(128, 126);
            this.lblSelectionBegin.Name = "lblSelectionBegin";
            this.lblSelectionBegin.Size = new System.Drawing.Size(108, 22);
            this.lblSelectionBegin.TabIndex = 14;
            // 
            // lblVisibleRange
            // 
            this.lblVisibleRange.Location = new System.Drawing.Point(22, 160);
            this.lblVisibleRange.Name = "lblVisibleRange";
            this.lblVisibleRange.Size = new System.Drawing.Size(92, 24);
            this.lblVisibleRange.TabIndex = 13;
            this.lblVisibleRange.Text = "Visible range:";
            this.lblVisibleRange.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblSelections
            // 
            this.lblSelections.Location = new System.Drawing.Point(22, 126);
            this.lblSelections.Name = "lblSelections";
            this.lblSelections.Size = new System.Drawing.Size(92, 24);
            this.lblSelections.TabIndex = 12;
            this.lblSelections.Text = "Selections:";
            this.lblSelections.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // picWave
            // 
            this.picWave.BackColor = System.Drawing.Color.Black;
            this.picWave.Enabled = false;
            this.picWave.Location = new System.Drawing.Point(0, 0);
            this.picWave.Name = "picWave";
            this.picWave.Size = new System.Drawing.Size(1020, 350);
            this.picWave.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picWave.TabIndex = 0;
            this.picWave.TabStop = false;
            // 
            // timerNotify
            // 
            this.timerNotify.Interval = 250;
            this.timerNotify.Tick += new System.EventHandler(this.timerNotify_Tick);
            // 
            // pnlWave
            // 
            this.pnlWave.Controls.Add(this.picWave);
            this.pnlWave.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlWave.Location = new System.Drawing.Point(0, 68);
            this.pnlWave.Name = "pnlWave";
            this.pnlWave.Size = new System.Drawing.Size(1020, 350);
            this.pnlWave.TabIndex = 3;
            // 
            // AudioEditorForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(1020, 728);
            this.Controls.Add(this.pnlMiddle);
            this.Controls.Add(this.pnlBottom);
            this.Controls.Add(this.pnlWave);
            this.Controls.Add(this.pnlTop);
            this.Name = "AudioEditorForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "AudioEditorForm";
            this.pnlTop.ResumeLayout(false);
            this.pnlBottom.ResumeLayout(false);
            this.pnlBottom.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picPlayTime)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picExported)).EndInit();
            this.pnlMiddle.ResumeLayout(false);
            this.pnlMiddle.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picWave)).EndInit();
            this.pnlWave.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private Controls.PanelEx pnlTop;
        private Controls.RoundButton btnZoom;
        private Controls.RoundButton btnLoadFile;
        private Controls.PanelEx pnlBottom;
        private Controls.PanelEx pnlMiddle;
        private Controls.ImageButton btnZoomOut;
        private Controls.ImageButton btnZoomIn;
        internal System.Windows.Forms.Label lblDuration;
        internal Controls.RoundLabel lblTotalDuration;
        internal System.Windows.Forms.Label lblBegin;
        internal Controls.RoundLabel lblRangeDuration;
        internal Controls.RoundLabel lblRangeEnd;
        internal Controls.RoundLabel lblRangeBegin;
        internal Controls.RoundLabel lblSelectionDuration;
        internal Controls.RoundLabel lblSelectionEnd;
        internal Controls.RoundLabel lblSelectionBegin;
        internal System.Windows.Forms.Label lblVisibleRange;
        internal System.Windows.Forms.Label lblSelections;
        internal Controls.ImageButton btnStop;
        internal Controls.ImageButton btnPlaySelection;
        internal System.Windows.Forms.Label lblPlayerPosition;
        internal Controls.ImageButton btnPlayAll;
        internal System.Windows.Forms.Label lblRange;
        internal Controls.ImageButton btnExport;
        public System.Windows.Forms.RadioButton rbtnExportFull;
        public System.Windows.Forms.RadioButton rbtnExportSelection;
        internal System.Windows.Forms.Label lblEnd;
        internal System.Windows.Forms.Label lblFileDuration;
        private System.Windows.Forms.Label lblStatus;
        private System.Windows.Forms.Label lblStatusProcess;
        private System.Windows.Forms.LinkLabel lnkFileExported;
        private System.Windows.Forms.CheckBox chkExportDetail;
        private Controls.RoundLabel lblExportSelDuration;
        private Controls.RoundLabel lblExportAllDuration;
        private System.Windows.Forms.PictureBox picWave;
        private System.Windows.Forms.PictureBox picExported;
        private System.Windows.Forms.Timer timerNotify;
        private System.Windows.Forms.ToolTip toolTip;
        private System.Windows.Forms.Label lblVSeperator;
        internal System.Windows.Forms.Label lblExport;
        internal System.Windows.Forms.Label lblPosition;
        private System.Windows.Forms.PictureBox picPlayTime;
        private Controls.PanelEx pnlWave;
        private Controls.RoundButton btnFile;
        private Controls.RoundButton btnEdit;
        private Controls.RoundButton btnTools;
    }
}
