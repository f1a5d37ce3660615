using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;

namespace Zenvitor.CommUtilities
{
    /// <summary>
    /// One language the program can show: its file name (e.g. "English", as the settings store it),
    /// the name shown in the language menu and a menu image.
    /// </summary>
    public class LangInfo
    {
        public string LanguageName { get; set; }

        public string DisplayName { get; set; }

        /// <summary>
        /// A blank 16x11 placeholder (flag size of the language menu).
        /// </summary>
        public Image Image { get; set; } = new Bitmap(16, 11);

        public override string ToString()
        {
            return DisplayName;
        }
    }

    /// <summary>
    /// Texts of the user interface. One UTF-8 file per language, "Languages\&lt;LanguageName&gt;.lang":
    /// a first line "#DisplayName=English", then "key=value" lines ("\n" in a value is a line break,
    /// other lines starting with "#" are comments).
    /// </summary>
    public static class Lang
    {
        private const string EnglishName = "English";

        private static readonly Dictionary<string, Dictionary<string, string>> s_texts =
            new Dictionary<string, Dictionary<string, string>>(StringComparer.OrdinalIgnoreCase);

        public static LangInfo[] LangInfos { get; private set; } = new LangInfo[0];

        public static string CurrentLanguageName { get; set; } = EnglishName;

        /// <summary>
        /// Loads every language file of dir ("" = the "Languages" folder beside the program). Files
        /// already loaded are kept unless reload is set.
        /// </summary>
        public static void Init(string dir, bool reload)
        {
            if (string.IsNullOrEmpty(dir))
            {
                dir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Languages");
            }
            lock (s_texts)
            {
                if (s_texts.Count > 0 && !reload)
                {
                    return;
                }
                s_texts.Clear();
                var infos = new List<LangInfo>();
                if (Directory.Exists(dir))
                {
                    foreach (string file in Directory.GetFiles(dir, "*.lang").OrderBy(f => f, StringComparer.OrdinalIgnoreCase))
                    {
                        string name = Path.GetFileNameWithoutExtension(file);
                        var texts = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                        string display = name;
                        foreach (string line in File.ReadAllLines(file, Encoding.UTF8))
                        {
                            int eq = line.IndexOf('=');
                            if (line.StartsWith("#DisplayName=", StringComparison.OrdinalIgnoreCase))
                            {
                                display = line.Substring(eq + 1).Trim();
                            }
                            else if (eq > 0 && !line.StartsWith("#"))
                            {
                                texts[line.Substring(0, eq).Trim()] = line.Substring(eq + 1).Replace("\\n", "\n");
                            }
                        }
                        s_texts[name] = texts;
                        infos.Add(new LangInfo { LanguageName = name, DisplayName = display });
                    }
                }
                LangInfos = infos.ToArray();
            }
        }

        /// <summary>
        /// The text of key in the current language (in English when english is set); English when the
        /// current language lacks it, the key itself when English lacks it too.
        /// </summary>
        public static string Get(string key, bool english = false)
        {
            Dictionary<string, string> texts;
            string text;
            if (key == null)
            {
                return "";
            }
            if (!english && CurrentLanguageName != null && s_texts.TryGetValue(CurrentLanguageName, out texts) && texts.TryGetValue(key, out text))
            {
                return text;
            }
            if (s_texts.TryGetValue(EnglishName, out texts) && texts.TryGetValue(key, out text))
            {
                return text;
            }
            return key;
        }
    }
}
