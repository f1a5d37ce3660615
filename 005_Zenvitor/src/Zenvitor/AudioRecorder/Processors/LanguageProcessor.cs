/*
 * Chooses and switches the interface language through Lang and keeps AppConfig.AppLanguage in step
 * with it. Initilize must run first. It loads the language list, picks the saved language, else
 * English, else the first entry, and makes that language current. ChangedLanguage then switches to
 * another entry, saves it and raises LanguageChanged so subscribers can reload their text.
 */
using System;
using System.Windows.Forms;
using Zenvitor.AudioPlayer;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.CommUtilities;
using Zenvitor.MusicDownloader;
using Zenvitor.RecordAudio;
using Zenvitor.Utils.ID3;
using Zenvitor.Radio;
using Zenvitor.SearchMusic;
using Zenvitor.AudioConverter;
using Zenvitor.AudioEditor;
using Zenvitor.iTunes;
using Zenvitor.AudioLibrary;
using LangInfo = Zenvitor.CommUtilities.LangInfo;

namespace Zenvitor.AudioRecorder.Processors
{
    public static class LanguageProcessor
    {
        public delegate void LangChangedEventHanler();
        /// <summary>
        /// Starts with an empty handler, so raising the event never needs a null check, even with
        /// no subscribers.
        /// </summary>
        public static event LangChangedEventHanler LanguageChanged = () => { };
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(LanguageProcessor));
        public static LangInfo CurLangInfo
        {
            get;
            private set;
        }

        public static void Initilize()
        {
            try
            {
                Lang.Init("", true);
                // With no languages loaded, CurLangInfo stays null and the saved setting is left
                // as it is.
                if (Lang.LangInfos == null || Lang.LangInfos.Length == 0)
                {
                    log.WarnFormat("No lang info loaded.");
                    return;
                }

                CurLangInfo = CheckCurrentLanguage();
                if (CurLangInfo != null)
                {
                    Lang.CurrentLanguageName = CurLangInfo.LanguageName;
                }
                else
                {
                    log.ErrorFormat("Failed to get lang info, setting is {0}.", AppConfig.AppLanguage);
                }
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Error in initialize language, {0}.", ex.Message);
            }
        }

        public static void ChangedLanguage(LangInfo info)
        {
            // Null, or the language already active, is ignored, so selecting the same language
            // again does not raise LanguageChanged.
            if (info == null || (CurLangInfo != null && CurLangInfo.LanguageName == info.LanguageName))
            {
                return;
            }

            try
            {
                // The setting is saved before the switch and the event. An exception thrown by a
                // subscriber is caught and logged here.
                AppConfig.AppLanguage = info.LanguageName;
                Lang.CurrentLanguageName = info.LanguageName;
                CurLangInfo = info;
                LanguageChanged();
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Error in changing language, {0}, {1}.", info.LanguageName, ex.Message);
            }
        }

        /// <summary>
        /// Fills the menu with one item per language, as MainLangMenu does: the display name and
        /// image, the language in use checked. A click switches to that language, and every change
        /// moves the check mark.
        /// </summary>
        public static void LoadUILangItems(ToolStripMenuItem parent)
        {
            parent.DropDownItems.Clear();
            if (Lang.LangInfos == null)
            {
                log.Error("Lang info is null.");
                return;
            }

            foreach (LangInfo info in Lang.LangInfos)
            {
                if (info == null)
                {
                    continue;
                }
                var item = new ToolStripMenuItem(info.DisplayName, info.Image) { Tag = info };
                item.Click += (s, e) => ChangedLanguage((LangInfo)((ToolStripMenuItem)s).Tag);
                parent.DropDownItems.Add(item);
            }

            LangChangedEventHanler check = () =>
            {
                foreach (ToolStripItem item in parent.DropDownItems)
                {
                    var menuItem = item as ToolStripMenuItem;
                    if (menuItem != null)
                    {
                        menuItem.Checked = CurLangInfo != null && ((LangInfo)menuItem.Tag).LanguageName == CurLangInfo.LanguageName;
                    }
                }
            };
            check();
            LanguageChanged += check;
        }

        /// <summary>
        /// Check the current language is exists or not, if not, return the English or else the first language info
        /// </summary>
        private static LangInfo CheckCurrentLanguage()
        {
            if (Lang.LangInfos == null || Lang.LangInfos.Length == 0)
            {
                return null;
            }

            // An empty saved setting skips the name match, so English or the first entry is
            // chosen. Example: if the saved name is missing from the list and English is present,
            // English is returned and written back to the setting.
            bool originIsEmpty = string.IsNullOrEmpty(AppConfig.AppLanguage);
            LangInfo englishInfo = null;
            foreach (LangInfo info in Lang.LangInfos)
            {
                if (info == null)
                {
                    continue;
                }
                if (!originIsEmpty && info.LanguageName == AppConfig.AppLanguage)
                {
                    return info;
                }
                if (info.LanguageName == "English")
                {
                    englishInfo = info;
                }
            }

            // default language
            if (englishInfo != null)
            {
                AppConfig.AppLanguage = englishInfo.LanguageName;
                return englishInfo;           
            }
            else
            {
                // Always select first lang info
                AppConfig.AppLanguage = Lang.LangInfos[0].LanguageName;
                return Lang.LangInfos[0];
            }
        }
    }
}
