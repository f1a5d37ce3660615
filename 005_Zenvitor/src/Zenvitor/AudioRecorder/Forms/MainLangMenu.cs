/*
 * Builds the language popup from Lang.LangInfos, with one item per language showing its display
 * name and a 16 by 11 image, and keeps the language in use checked. Clicking an item passes its
 * LangInfo to LanguageProcessor.ChangedLanguage. The menu also listens to LanguageChanged and
 * moves the check mark whenever the language changes. A shared instance is created lazily through
 * Instance.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public class MainLangMenu : MenuBaseForm
    {
        private System.ComponentModel.IContainer components;

        private static object instMutex = new object();
        private static MainLangMenu instance = null;

        public static MainLangMenu Instance
        {
            get
            {
                lock (instMutex)
                {
                    if (instance == null)
                    {
                        instance = new MainLangMenu();
                    }

                    return instance;
                }
            }
        }

        private log4net.ILog log = log4net.LogManager.GetLogger(typeof(MainLangMenu));

        public MainLangMenu()
        {
            InitializeComponent();

            LoadLanguages();

            UpdateSize();

            OnLanguageChanged();

            // The first check mark is set by the direct call above; the event only carries later
            // language changes.
            LanguageProcessor.LanguageChanged += new LanguageProcessor.LangChangedEventHanler(OnLanguageChanged);
        }

        private void LoadLanguages()
        {
            // With no language list, the menu stays empty and only an error is logged.
            if (Lang.LangInfos == null)
            {
                log.Error("Lang info is null.");
                return;
            }

            // Walking backwards adds the first language last; because the control added last docks
            // first at the top, the items appear top to bottom in LangInfos order. Null entries
            // are skipped by AddLangItem.
            for (int i = Lang.LangInfos.Length - 1; i >= 0; i--)
            {
                AddLangItem(Lang.LangInfos[i]);
            }
        }

        private void AddLangItem(LangInfo info)
        {
            if (info == null)
            {
                return;
            }

            var item = new Controls.MainMenuItem();
            item.CustomText = info.DisplayName;
            item.Dock = DockStyle.Top;
            // The LangInfo is kept in Tag so that both the click handler and OnLanguageChanged can
            // get it back.
            item.Tag = info;
            item.ImageSize = new Size(16, 11);
            item.SetImages(info.Image, info.Image);
            item.Click += new EventHandler(OnLangItemClick);

            this.Controls.Add(item);

            RegisterMenuItem(item);
        }

        private void OnLangItemClick(object sender, EventArgs e)
        {
            var item = sender as Controls.MainMenuItem;
            if (item != null)
            {
                LanguageProcessor.ChangedLanguage(item.Tag as LangInfo);

                AudioRecorderForm.Instance.BringToFront();
            }
        }

        private void OnLanguageChanged()
        {
            bool found = false;

            // At most one item ends up checked. Once a match is found, every later item is
            // unchecked without any comparison, so if two items share a language name, only the
            // first one is marked.
            foreach (Controls.MainMenuItem item in this.MenuItems)
            {
                if (found)
                {
                    item.IsChecked = false;
                    continue;
                }

                var info = item.Tag as LangInfo;
                if (info != null && info.LanguageName == LanguageProcessor.CurLangInfo.LanguageName)
                {
                    item.IsChecked = true;
                    found = true;
                }
                else
                {
                    item.IsChecked = false;
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // LangMenu
            // 
            this.AutoScaleMode = AutoScaleMode.None;
            this.ClientSize = new Size(284, 261);
            this.Name = "LangMenu";
            this.Text = "LangMenu";
            this.ResumeLayout(false);
        }
    }
}
