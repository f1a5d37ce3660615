/*
 * Builds the three-item file drop-down (load, save as, close) for the audio editor and turns each
 * click into an EditorMenuCode, raised through EditorMenuBase. The constructor follows the same
 * order as the edit menu: create the controls, register the items and the single separator, assign
 * images, then apply localized captions and resize. Item state changes per code through
 * EnableItem. Reset disables only Save as.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.CommUtilities;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.AudioRecorder.Processors;

namespace Zenvitor.AudioRecorder.Forms

{

    /// <summary>
    /// Editor的文件菜单项组合类
    /// </summary>
    public class EditorFileMenu : EditorMenuBase
    {
        private System.ComponentModel.IContainer components;
        private Controls.MainMenuItem mmiLoadFile;
        private Controls.MainMenuItem mmiSaveAs;
        private Controls.MainMenuSeperator seperator1;
        private Controls.MainMenuItem mmiClose;

        /// <summary>
        /// Initializes a new instance of the <see cref="EditorFileMenu"/> class.
        /// </summary>
        public EditorFileMenu()
        {
            InitializeComponent();

            // Depends on the fields InitializeComponent created just above.
            RegisterControls();
            LoadVisualStyles();

            #region Text、Language

            OnLanguageChanged();
            #endregion
        }

        /// <summary>
        /// 注册菜单项
        /// </summary>
        private void RegisterControls()
        {
            #region 注册菜单项改变大小

            // Only three items go here; seperator1 is registered on its own below through
            // RegisterSeperator rather than an array.
            var menuItems = new Controls.MainMenuItem[] {
                this.mmiLoadFile, this.mmiSaveAs, this.mmiClose
            };
            RegisterMenuItems(menuItems);
            #endregion

            #region 菜单项图片大小
            // Uses the same 18 by 18 base as the edit menu, passed after the items are registered.
            Size size = DpiProcessor.GetScaledSize(18, 18);
            SetMenuItemImageSize(size);
            #endregion

            #region 注册菜单项分隔符改变颜色
            RegisterSeperator(this.seperator1);
            #endregion
        }

        /// <summary>
        /// 加载资源
        /// </summary>
        private void LoadVisualStyles()
        {
            this.mmiLoadFile.SetImages(ResMgr.Table.EditorLoadFileNormal, ResMgr.Table.EditorLoadFileHover);
            this.mmiSaveAs.SetImages(ResMgr.Table.EditorSaveAsNormal, ResMgr.Table.EditorSaveAsHover);
            this.mmiClose.SetImages(ResMgr.Table.EditorCloseNormal, ResMgr.Table.EditorCloseHover);
        }

        /// <summary>
        /// 改变语言
        /// </summary>
        private void OnLanguageChanged()
        {
            this.mmiLoadFile.CustomText = Lang.Get("EditormenuLoadFile");
            this.mmiSaveAs.CustomText = Lang.Get("SaveAs");
            this.mmiClose.CustomText = Lang.Get("Close");
            // Called after all three captions are set, so the localized text is in place before
            // sizing.
            UpdateSize();
        }

        /// <summary>
        /// 允许菜单项
        /// </summary>
        /// <param name="emCode">选项编码</param>
        /// <param name="enabled">允许或禁用</param>
        public override void EnableItem(EditorMenuCode emCode, bool enabled)
        {
            // Edit codes and any other unlisted codes match no case and are ignored.
            switch (emCode)
            {
                case EditorMenuCode.FILE_LOAD:
                    this.mmiLoadFile.Enabled = enabled;
                    break;
                case EditorMenuCode.FILE_SAVE_AS:
                    this.mmiSaveAs.Enabled = enabled;
                    break;
                case EditorMenuCode.FILE_CLOSE:
                    this.mmiClose.Enabled = enabled;
                    break;
            }
        }

        /// <summary>
        /// 重设菜单项
        /// </summary>
        public override void Reset()
        {
            // Unlike the edit menu, this override disables only Save as; Load file and Close are
            // not touched here.
            base.Reset();

            //使另存为菜单项 Disabled
            this.mmiSaveAs.Enabled = false;
        }

        /// <summary>
        /// 点击载入文件
        /// </summary>
        private void mmiLoadFile_Click(object sender, EventArgs e)
        {
            RaiseMenuItemClick(EditorMenuCode.FILE_LOAD);
        }

        /// <summary>
        /// 点击另存为
        /// </summary>
        private void mmiSaveAs_Click(object sender, EventArgs e)
        {
            RaiseMenuItemClick(EditorMenuCode.FILE_SAVE_AS);
        }

        /// <summary>
        /// 点击关闭
        /// </summary>
        private void mmiClose_Click(object sender, EventArgs e)
        {
            RaiseMenuItemClick(EditorMenuCode.FILE_CLOSE);
        }

        /// <summary>
        /// 释放资源
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Controls are added in reverse because the last top-docked control added takes the
        /// topmost slot; Load file therefore sits at the top, and Close sits at the bottom under
        /// the one-pixel separator. The designer disables none of the three items.
        /// </summary>
        private void InitializeComponent()
        {
            this.mmiLoadFile = new Controls.MainMenuItem();
            this.mmiSaveAs = new Controls.MainMenuItem();
            this.seperator1 = new Controls.MainMenuSeperator();
            this.mmiClose = new Controls.MainMenuItem();
            this.SuspendLayout();
            // 
            // mmiLoadFile
            // 
            this.mmiLoadFile.BackColor = Color.Transparent;
            this.mmiLoadFile.CustomText = "Load file";
            this.mmiLoadFile.Dock = DockStyle.Top;
            this.mmiLoadFile.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiLoadFile.HoverImage = null;
            this.mmiLoadFile.Location = new Point(0, 0);
            this.mmiLoadFile.Name = "mmiLoadFile";
            this.mmiLoadFile.NormalImage = null;
            this.mmiLoadFile.Size = new Size(150, 34);
            this.mmiLoadFile.TabIndex = 0;
            this.mmiLoadFile.Click += new EventHandler(this.mmiLoadFile_Click);
            // 
            // mmiSaveAs
            // 
            this.mmiSaveAs.BackColor = Color.White;
            this.mmiSaveAs.CustomText = "Save as";
            this.mmiSaveAs.Dock = DockStyle.Top;
            this.mmiSaveAs.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiSaveAs.HoverImage = null;
            this.mmiSaveAs.Location = new Point(0, 34);
            this.mmiSaveAs.Name = "mmiSaveAs";
            this.mmiSaveAs.NormalImage = null;
            this.mmiSaveAs.Size = new Size(150, 34);
            this.mmiSaveAs.TabIndex = 1;
            this.mmiSaveAs.Click += new EventHandler(this.mmiSaveAs_Click);
            // 
            // seperator1
            // 
            this.seperator1.BackColor = Color.FromArgb(238, 238, 238);
            this.seperator1.Dock = DockStyle.Top;
            this.seperator1.Location = new Point(0, 68);
            this.seperator1.Name = "seperator1";
            this.seperator1.Size = new Size(150, 1);
            this.seperator1.TabIndex = 2;
            // 
            // mmiClose
            // 
            this.mmiClose.BackColor = Color.Transparent;
            this.mmiClose.CustomText = "Close";
            this.mmiClose.Dock = DockStyle.Top;
            this.mmiClose.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiClose.HoverImage = null;
            this.mmiClose.Location = new Point(0, 69);
            this.mmiClose.Name = "mmiClose";
            this.mmiClose.NormalImage = null;
            this.mmiClose.Size = new Size(150, 34);
            this.mmiClose.TabIndex = 3;
            this.mmiClose.Click += new EventHandler(this.mmiClose_Click);
            // 
            // EditorFileMenu
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.BackColor = Color.White;
            this.ClientSize = new Size(150, 150);
            this.Controls.Add(this.mmiClose);
            this.Controls.Add(this.seperator1);
            this.Controls.Add(this.mmiSaveAs);
            this.Controls.Add(this.mmiLoadFile);
            this.Name = "EditorFileMenu";
            this.Text = "EditorFileMenu";
            this.ResumeLayout(false);
        }
    }
}
