/*
 * Builds the nine-item edit drop-down for the audio editor and turns each click into an
 * EditorMenuCode, raised through EditorMenuBase. The constructor first creates the controls. It
 * then registers the items and separators with the base class, assigns normal and hover images,
 * and replaces the designer's English captions with localized ones. After construction, callers
 * change item state through EnableItem one code at a time, or through Reset for all items at once.
 * Each click handler raises the same code that EnableItem accepts.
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
    /// Editor的编辑菜单项组合类
    /// </summary>
    public class EditorEditMenu : EditorMenuBase
    {
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// The fields are declared in the order the items appear, top to bottom; seperator1 sits
        /// between the paste group and delete/reduce, and seperator2 sits before the selection
        /// group.
        /// </summary>
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiCut;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiCopy;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiPasteAppend;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiPasteInsert;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiPasteMix;
        private Zenvitor.AudioRecorder.Controls.MainMenuSeperator seperator1;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiDeleteSel;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiReduceToSelect;
        private Zenvitor.AudioRecorder.Controls.MainMenuSeperator seperator2;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiSelectAll;
        private Zenvitor.AudioRecorder.Controls.MainMenuItem mmiInvertSel;

        /// <summary>
        /// Initializes a new instance of the <see cref="EditorEditMenu"/> class.
        /// </summary>
        public EditorEditMenu()
        {
            // InitializeComponent must run first because every later step dereferences the item
            // fields it creates; registering before it would pass null entries.
            InitializeComponent();

            RegisterControls();
            LoadVisualStyles();

            #region Text、Language

            // Runs last so that UpdateSize, called at its end, runs once captions and images are
            // all in place; the designer's English CustomText values are overwritten here.
            OnLanguageChanged();
            #endregion
        }

        /// <summary>
        /// 注册菜单项
        /// </summary>
        private void RegisterControls()
        {
            #region 注册菜单项改变大小

            // Only the nine clickable items go to RegisterMenuItems; the separators are handed
            // over separately below, so a new item must be added to this array to be included in
            // that registration.
            var menuItems = new Zenvitor.AudioRecorder.Controls.MainMenuItem[] {
                this.mmiCut, this.mmiCopy, this.mmiPasteAppend, this.mmiPasteInsert, this.mmiPasteMix, 
                this.mmiDeleteSel, this.mmiReduceToSelect, this.mmiSelectAll, this.mmiInvertSel
            };
            RegisterMenuItems(menuItems);
            #endregion

            #region 菜单项图片大小
            // The 18 by 18 base matches the ImageSize the designer sets; the scaled size is passed
            // after RegisterMenuItems, so keep that order.
            Size size = DpiProcessor.GetScaledSize(18, 18);
            SetMenuItemImageSize(size);
            #endregion

            #region 注册菜单项分隔符改变颜色

            var seperators = new Zenvitor.AudioRecorder.Controls.MainMenuSeperator[] {
                this.seperator1, this.seperator2
            };
            RegisterSeperators(seperators);
            #endregion
        }

        /// <summary>
        /// 加载资源
        /// </summary>
        private void LoadVisualStyles()
        {
            // The designer leaves NormalImage and HoverImage null, so items show no images until
            // this runs.
            this.mmiCut.SetImages(ResMgr.Table.EditorCutNormal, ResMgr.Table.EditorCutHover);
            this.mmiCopy.SetImages(ResMgr.Table.EditorCopyNormal, ResMgr.Table.EditorCopyHover);
            this.mmiPasteAppend.SetImages(ResMgr.Table.EditorPasteAppendNormal, ResMgr.Table.EditorPasteAppendHover);
            this.mmiPasteInsert.SetImages(ResMgr.Table.EditorPasteInsertNormal, ResMgr.Table.EditorPasteInsertHover);
            this.mmiPasteMix.SetImages(ResMgr.Table.EditorPasteMixNormal, ResMgr.Table.EditorPasteMixHover);
            this.mmiDeleteSel.SetImages(ResMgr.Table.EditorDeleteSelNormal, ResMgr.Table.EditorDeleteSelHover);
            this.mmiReduceToSelect.SetImages(ResMgr.Table.EditorReduceToSelNormal, ResMgr.Table.EditorReduceToSelHover);
            this.mmiSelectAll.SetImages(ResMgr.Table.EditorSelectAllNormal, ResMgr.Table.EditorSelectAllHover);
            this.mmiInvertSel.SetImages(ResMgr.Table.EditorInvertSelNormal, ResMgr.Table.EditorInvertSelHover);
        }

        /// <summary>
        /// 改变语言
        /// </summary>
        private void OnLanguageChanged()
        {
            // Several keys use an Editormenu prefix while Cut, Copy and SelectAll use shorter
            // keys; the key string, not the field name, decides which text appears.
            this.mmiCut.CustomText = Lang.Get("Cut");
            this.mmiCopy.CustomText = Lang.Get("Copy");
            this.mmiPasteAppend.CustomText = Lang.Get("EditormenuAppend");
            this.mmiPasteInsert.CustomText = Lang.Get("EditormenuInsert");
            this.mmiPasteMix.CustomText = Lang.Get("EditormenuMix");
            this.mmiDeleteSel.CustomText = Lang.Get("EditormenuDelete");
            this.mmiReduceToSelect.CustomText = Lang.Get("EditormenuReduce");
            this.mmiSelectAll.CustomText = Lang.Get("SelectAll");
            this.mmiInvertSel.CustomText = Lang.Get("EditormenuInvertSelection");
            // Comes after every caption is set, since the new texts can differ in length from the
            // designer's English ones.
            UpdateSize();
        }

        /// <summary>
        /// 允许菜单项
        /// </summary>
        /// <param name="emCode">选项编码</param>
        /// <param name="enabled">允许或禁用</param>
        public override void EnableItem(EditorMenuCode emCode, bool enabled)
        {
            // A code this menu does not list, such as a FILE_ code, matches no case and changes
            // nothing, so an unknown code is ignored without error.
            switch (emCode)
            {
                case EditorMenuCode.EDIT_CUT:
                    this.mmiCut.Enabled = enabled;
                    break;
                case EditorMenuCode.EDIT_COPY:
                    this.mmiCopy.Enabled = enabled;
                    break;
                case EditorMenuCode.EDIT_PASTE_APPEND:
                    this.mmiPasteAppend.Enabled = enabled;
                    break;
                case EditorMenuCode.EDIT_PASTE_INSERT:
                    this.mmiPasteInsert.Enabled = enabled;
                    break;
                case EditorMenuCode.EDIT_PASTE_MIX:
                    this.mmiPasteMix.Enabled = enabled;
                    break;
                case EditorMenuCode.EDIT_DELETE_SELECT:
                    this.mmiDeleteSel.Enabled = enabled;
                    break;
                case EditorMenuCode.EDIT_REDUCE_TO_SELECT:
                    this.mmiReduceToSelect.Enabled = enabled;
                    break;
                case EditorMenuCode.EDIT_SELECT_ALL:
                    this.mmiSelectAll.Enabled = enabled;
                    break;
                case EditorMenuCode.EDIT_INVERT_SELECT:
                    this.mmiInvertSel.Enabled = enabled;
                    break;
            }
        }

        /// <summary>
        /// 重设菜单项
        /// </summary>
        public override void Reset()
        {
            // The base reset runs first, then all nine items are forced off, including the four
            // the designer leaves enabled; for example, after Reset mmiSelectAll stays disabled
            // until EnableItem(EditorMenuCode.EDIT_SELECT_ALL, true) is called.
            base.Reset();

            //使菜单组件全都 Disabled
            this.mmiCut.Enabled = this.mmiCopy.Enabled = this.mmiPasteAppend.Enabled = this.mmiPasteInsert.Enabled = this.mmiPasteMix.Enabled = this.mmiDeleteSel.Enabled = this.mmiReduceToSelect.Enabled = this.mmiSelectAll.Enabled = this.mmiInvertSel.Enabled = false;
        }

        /// <summary>
        /// 点击剪贴
        /// </summary>
        private void mmiCut_Click(object sender, EventArgs e)
        {
            // Each handler only raises its code; the actual cut, copy or paste work is done by
            // whoever receives it.
            RaiseMenuItemClick(EditorMenuCode.EDIT_CUT);
        }

        /// <summary>
        /// 点击复制
        /// </summary>
        private void mmiCopy_Click(object sender, EventArgs e)
        {
            RaiseMenuItemClick(EditorMenuCode.EDIT_COPY);
        }

        /// <summary>
        /// 点击粘贴到尾部
        /// </summary>
        private void mmiPasteAppend_Click(object sender, EventArgs e)
        {
            RaiseMenuItemClick(EditorMenuCode.EDIT_PASTE_APPEND);
        }

        /// <summary>
        /// 点击粘贴插入
        /// </summary>
        private void mmiPasteInsert_Click(object sender, EventArgs e)
        {
            RaiseMenuItemClick(EditorMenuCode.EDIT_PASTE_INSERT);
        }

        /// <summary>
        /// 点击粘贴混合
        /// </summary>
        private void mmiPasteMix_Click(object sender, EventArgs e)
        {
            RaiseMenuItemClick(EditorMenuCode.EDIT_PASTE_MIX);
        }

        /// <summary>
        /// 点击删除选定
        /// </summary>
        private void mmiDeleteSel_Click(object sender, EventArgs e)
        {
            RaiseMenuItemClick(EditorMenuCode.EDIT_DELETE_SELECT);
        }

        /// <summary>
        /// 点击还原到选定
        /// </summary>
        private void mmiReduceToSelect_Click(object sender, EventArgs e)
        {
            RaiseMenuItemClick(EditorMenuCode.EDIT_REDUCE_TO_SELECT);
        }

        /// <summary>
        /// 点击全选
        /// </summary>
        private void mmiSelectAll_Click(object sender, EventArgs e)
        {
            RaiseMenuItemClick(EditorMenuCode.EDIT_SELECT_ALL);
        }

        /// <summary>
        /// 点击反选
        /// </summary>
        private void mmiInvertSel_Click(object sender, EventArgs e)
        {
            RaiseMenuItemClick(EditorMenuCode.EDIT_INVERT_SELECT);
        }

        /// <summary>
        /// 释放资源
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components is released only on an explicit dispose, not from a finalizer, and the
            // base class then finishes its own cleanup.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// All items dock to the top, and WinForms docks the control added last first, which is why
        /// Controls.Add runs from mmiInvertSel back to mmiCut: mmiCut lands at the top, mmiCopy
        /// below it, and so on down. Cut, Copy and the three paste items start disabled, while the
        /// other four keep the default enabled state until Reset. Layout stays suspended while the
        /// eleven controls are configured, and ResumeLayout(false) skips an immediate layout pass.
        /// </summary>
        private void InitializeComponent()
        {
            this.mmiCut = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.mmiCopy = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.mmiPasteAppend = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.mmiPasteInsert = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.mmiPasteMix = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.seperator1 = new Zenvitor.AudioRecorder.Controls.MainMenuSeperator();
            this.mmiDeleteSel = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.mmiReduceToSelect = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.seperator2 = new Zenvitor.AudioRecorder.Controls.MainMenuSeperator();
            this.mmiSelectAll = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.mmiInvertSel = new Zenvitor.AudioRecorder.Controls.MainMenuItem();
            this.SuspendLayout();
            // 
            // mmiCut
            // 
            this.mmiCut.BackColor = Color.Transparent;
            this.mmiCut.ChildMenu = null;
            this.mmiCut.CustomText = "Cut";
            this.mmiCut.Dock = DockStyle.Top;
            this.mmiCut.Enabled = false;
            this.mmiCut.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiCut.HoverImage = null;
            this.mmiCut.ImageSize = new Size(18, 18);
            this.mmiCut.Location = new Point(0, 0);
            this.mmiCut.Name = "mmiCut";
            this.mmiCut.NormalImage = null;
            this.mmiCut.OwnerMenu = null;
            this.mmiCut.Size = new Size(284, 34);
            this.mmiCut.TabIndex = 0;
            this.mmiCut.Click += new EventHandler(this.mmiCut_Click);
            // 
            // mmiCopy
            // 
            this.mmiCopy.BackColor = Color.Transparent;
            this.mmiCopy.ChildMenu = null;
            this.mmiCopy.CustomText = "Copy";
            this.mmiCopy.Dock = DockStyle.Top;
            this.mmiCopy.Enabled = false;
            this.mmiCopy.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiCopy.HoverImage = null;
            this.mmiCopy.ImageSize = new Size(18, 18);
            this.mmiCopy.Location = new Point(0, 34);
            this.mmiCopy.Name = "mmiCopy";
            this.mmiCopy.NormalImage = null;
            this.mmiCopy.OwnerMenu = null;
            this.mmiCopy.Size = new Size(284, 34);
            this.mmiCopy.TabIndex = 1;
            this.mmiCopy.Click += new EventHandler(this.mmiCopy_Click);
            // 
            // mmiPasteAppend
            // 
            this.mmiPasteAppend.BackColor = Color.Transparent;
            this.mmiPasteAppend.ChildMenu = null;
            this.mmiPasteAppend.CustomText = "Paste in 'Append' mode";
            this.mmiPasteAppend.Dock = DockStyle.Top;
            this.mmiPasteAppend.Enabled = false;
            this.mmiPasteAppend.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiPasteAppend.HoverImage = null;
            this.mmiPasteAppend.ImageSize = new Size(18, 18);
            this.mmiPasteAppend.Location = new Point(0, 68);
            this.mmiPasteAppend.Name = "mmiPasteAppend";
            this.mmiPasteAppend.NormalImage = null;
            this.mmiPasteAppend.OwnerMenu = null;
            this.mmiPasteAppend.Size = new Size(284, 34);
            this.mmiPasteAppend.TabIndex = 2;
            this.mmiPasteAppend.Click += new EventHandler(this.mmiPasteAppend_Click);
            // 
            // mmiPasteInsert
            // 
            this.mmiPasteInsert.BackColor = Color.Transparent;
            this.mmiPasteInsert.ChildMenu = null;
            this.mmiPasteInsert.CustomText = "Paste in 'Insert' mode";
            this.mmiPasteInsert.Dock = DockStyle.Top;
            this.mmiPasteInsert.Enabled = false;
            this.mmiPasteInsert.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiPasteInsert.HoverImage = null;
            this.mmiPasteInsert.ImageSize = new Size(18, 18);
            this.mmiPasteInsert.Location = new Point(0, 102);
            this.mmiPasteInsert.Name = "mmiPasteInsert";
            this.mmiPasteInsert.NormalImage = null;
            this.mmiPasteInsert.OwnerMenu = null;
            this.mmiPasteInsert.Size = new Size(284, 34);
            this.mmiPasteInsert.TabIndex = 3;
            this.mmiPasteInsert.Click += new EventHandler(this.mmiPasteInsert_Click);
            // 
            // mmiPasteMix
            // 
            this.mmiPasteMix.BackColor = Color.Transparent;
            this.mmiPasteMix.ChildMenu = null;
            this.mmiPasteMix.CustomText = "Paste in 'Mix' mode";
            this.mmiPasteMix.Dock = DockStyle.Top;
            this.mmiPasteMix.Enabled = false;
            this.mmiPasteMix.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiPasteMix.HoverImage = null;
            this.mmiPasteMix.ImageSize = new Size(18, 18);
            this.mmiPasteMix.Location = new Point(0, 136);
            this.mmiPasteMix.Name = "mmiPasteMix";
            this.mmiPasteMix.NormalImage = null;
            this.mmiPasteMix.OwnerMenu = null;
            this.mmiPasteMix.Size = new Size(284, 34);
            this.mmiPasteMix.TabIndex = 4;
            this.mmiPasteMix.Click += new EventHandler(this.mmiPasteMix_Click);
            // 
            // seperator1
            // 
            this.seperator1.BackColor = Color.FromArgb(238, 238, 238);
            this.seperator1.Dock = DockStyle.Top;
            this.seperator1.Location = new Point(0, 170);
            this.seperator1.Name = "seperator1";
            this.seperator1.Size = new Size(284, 1);
            this.seperator1.TabIndex = 5;
            // 
            // mmiDeleteSel
            // 
            this.mmiDeleteSel.BackColor = Color.Transparent;
            this.mmiDeleteSel.ChildMenu = null;
            this.mmiDeleteSel.CustomText = "Delete selection";
            this.mmiDeleteSel.Dock = DockStyle.Top;
            this.mmiDeleteSel.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiDeleteSel.HoverImage = null;
            this.mmiDeleteSel.ImageSize = new Size(18, 18);
            this.mmiDeleteSel.Location = new Point(0, 171);
            this.mmiDeleteSel.Name = "mmiDeleteSel";
            this.mmiDeleteSel.NormalImage = null;
            this.mmiDeleteSel.OwnerMenu = null;
            this.mmiDeleteSel.Size = new Size(284, 34);
            this.mmiDeleteSel.TabIndex = 6;
            this.mmiDeleteSel.Click += new EventHandler(this.mmiDeleteSel_Click);
            // 
            // mmiReduceToSelect
            // 
            this.mmiReduceToSelect.BackColor = Color.Transparent;
            this.mmiReduceToSelect.ChildMenu = null;
            this.mmiReduceToSelect.CustomText = "Reduce to selection";
            this.mmiReduceToSelect.Dock = DockStyle.Top;
            this.mmiReduceToSelect.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiReduceToSelect.HoverImage = null;
            this.mmiReduceToSelect.ImageSize = new Size(18, 18);
            this.mmiReduceToSelect.Location = new Point(0, 205);
            this.mmiReduceToSelect.Name = "mmiReduceToSelect";
            this.mmiReduceToSelect.NormalImage = null;
            this.mmiReduceToSelect.OwnerMenu = null;
            this.mmiReduceToSelect.Size = new Size(284, 34);
            this.mmiReduceToSelect.TabIndex = 7;
            this.mmiReduceToSelect.Click += new EventHandler(this.mmiReduceToSelect_Click);
            // 
            // seperator2
            // 
            this.seperator2.BackColor = Color.FromArgb(238, 238, 238);
            this.seperator2.Dock = DockStyle.Top;
            this.seperator2.Location = new Point(0, 239);
            this.seperator2.Name = "seperator2";
            this.seperator2.Size = new Size(284, 1);
            this.seperator2.TabIndex = 8;
            // 
            // mmiSelectAll
            // 
            this.mmiSelectAll.BackColor = Color.Transparent;
            this.mmiSelectAll.ChildMenu = null;
            this.mmiSelectAll.CustomText = "Select all";
            this.mmiSelectAll.Dock = DockStyle.Top;
            this.mmiSelectAll.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiSelectAll.HoverImage = null;
            this.mmiSelectAll.ImageSize = new Size(18, 18);
            this.mmiSelectAll.Location = new Point(0, 240);
            this.mmiSelectAll.Name = "mmiSelectAll";
            this.mmiSelectAll.NormalImage = null;
            this.mmiSelectAll.OwnerMenu = null;
            this.mmiSelectAll.Size = new Size(284, 34);
            this.mmiSelectAll.TabIndex = 9;
            this.mmiSelectAll.Click += new EventHandler(this.mmiSelectAll_Click);
            // 
            // mmiInvertSel
            // 
            this.mmiInvertSel.BackColor = Color.Transparent;
            this.mmiInvertSel.ChildMenu = null;
            this.mmiInvertSel.CustomText = "Invert selection";
            this.mmiInvertSel.Dock = DockStyle.Top;
            this.mmiInvertSel.Font = new Font("Microsoft YaHei UI", 9F);
            this.mmiInvertSel.HoverImage = null;
            this.mmiInvertSel.ImageSize = new Size(18, 18);
            this.mmiInvertSel.Location = new Point(0, 274);
            this.mmiInvertSel.Name = "mmiInvertSel";
            this.mmiInvertSel.NormalImage = null;
            this.mmiInvertSel.OwnerMenu = null;
            this.mmiInvertSel.Size = new Size(284, 34);
            this.mmiInvertSel.TabIndex = 10;
            this.mmiInvertSel.Click += new EventHandler(this.mmiInvertSel_Click);
            // 
            // EditorEditMenu
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new Size(284, 353);
            this.Controls.Add(this.mmiInvertSel);
            this.Controls.Add(this.mmiSelectAll);
            this.Controls.Add(this.seperator2);
            this.Controls.Add(this.mmiReduceToSelect);
            this.Controls.Add(this.mmiDeleteSel);
            this.Controls.Add(this.seperator1);
            this.Controls.Add(this.mmiPasteMix);
            this.Controls.Add(this.mmiPasteInsert);
            this.Controls.Add(this.mmiPasteAppend);
            this.Controls.Add(this.mmiCopy);
            this.Controls.Add(this.mmiCut);
            this.Name = "EditorEditMenu";
            this.Text = "EditorEditMenu";
            this.ResumeLayout(false);
        }
    }
}
