using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using Microsoft.Win32;

namespace Zenvitor.CommUtilities
{
    /// <summary>
    /// Shared helpers. The class is inheritable so that a part's own Utils can add to it.
    /// </summary>
    public partial class Utils
    {
        #region Hash, signature and time

        /// <summary>
        /// Lower-case hex MD5 of the UTF-8 text: 32 characters, or the middle 16 when length is 16.
        /// </summary>
        public static string MD5(string text, int length)
        {
            using (var md5 = System.Security.Cryptography.MD5.Create())
            {
                byte[] hash = md5.ComputeHash(Encoding.UTF8.GetBytes(text ?? ""));
                string hex = string.Concat(hash.Select(b => b.ToString("x2")));
                return length == 16 ? hex.Substring(8, 16) : hex;
            }
        }

        /// <summary>
        /// Base64 of the HMAC-SHA1 of data (UTF-8) signed with key (UTF-8).
        /// </summary>
        public static string SHA1(string key, string data)
        {
            using (var hmac = new HMACSHA1(Encoding.UTF8.GetBytes(key ?? "")))
            {
                return Convert.ToBase64String(hmac.ComputeHash(Encoding.UTF8.GetBytes(data ?? "")));
            }
        }

        /// <summary>
        /// Seconds since 1970-01-01 UTC.
        /// </summary>
        public static long GetTimestamp()
        {
            return (long)(DateTime.UtcNow - new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds;
        }

        #endregion

        #region Formatting

        /// <summary>
        /// "512 B", "3.52 MB" and so on (1024 based).
        /// </summary>
        public static string FormatSizeFromByte(long size, int decimals)
        {
            string[] units = { "B", "KB", "MB", "GB", "TB" };
            double value = size;
            int unit = 0;
            while (Math.Abs(value) >= 1024 && unit < units.Length - 1)
            {
                value /= 1024;
                unit++;
            }
            string number = unit == 0 ? size.ToString() : value.ToString("F" + Math.Max(0, decimals), System.Globalization.CultureInfo.InvariantCulture);
            return number + " " + units[unit];
        }

        /// <summary>
        /// "mm:ss", or "hh:mm:ss" from one hour on or when showHours is set.
        /// </summary>
        public static string FormatTimeFromSecond2String(int seconds, bool showHours)
        {
            if (seconds < 0)
            {
                seconds = 0;
            }
            int h = seconds / 3600, m = seconds % 3600 / 60, s = seconds % 60;
            return h > 0 || showHours ? string.Format("{0:00}:{1:00}:{2:00}", h, m, s) : string.Format("{0:00}:{1:00}", m, s);
        }

        /// <summary>
        /// Seconds of "hh:mm:ss", "mm:ss" or "ss" (a fraction is dropped); 0 when it can't be read.
        /// </summary>
        public static int FormatTimeFromString2Second(string time)
        {
            int total = 0;
            if (string.IsNullOrWhiteSpace(time))
            {
                return 0;
            }
            foreach (string part in time.Trim().Split(':'))
            {
                double value;
                if (!double.TryParse(part, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out value))
                {
                    return 0;
                }
                total = total * 60 + (int)value;
            }
            return total;
        }

        /// <summary>
        /// A time stamp usable in a file name, e.g. "20240131_235959", with "_fff" milliseconds when
        /// withMilliseconds is set, after the prefix.
        /// </summary>
        public static string GetFilenameFromTime(bool withMilliseconds, string prefix)
        {
            return (prefix ?? "") + DateTime.Now.ToString(withMilliseconds ? "yyyyMMdd_HHmmss_fff" : "yyyyMMdd_HHmmss");
        }

        #endregion

        #region Regular expressions

        /// <summary>
        /// First match of pattern in input, or "".
        /// </summary>
        public static string RegexGet(string input, string pattern, bool ignoreCase)
        {
            if (string.IsNullOrEmpty(input) || string.IsNullOrEmpty(pattern))
            {
                return "";
            }
            Match match = Regex.Match(input, pattern, ignoreCase ? RegexOptions.IgnoreCase : RegexOptions.None);
            return match.Success ? match.Value : "";
        }

        /// <summary>
        /// Applies the patterns in turn, each to the match of the one before; "" when one fails.
        /// </summary>
        public static string RegexGet(string input, string[] patterns, bool ignoreCase)
        {
            string result = input ?? "";
            foreach (string pattern in patterns ?? new string[0])
            {
                result = RegexGet(result, pattern, ignoreCase);
                if (result == "")
                {
                    break;
                }
            }
            return result;
        }

        /// <summary>
        /// Every match of pattern in input; an empty array when none.
        /// </summary>
        public static string[] RegexGetAll(string input, string pattern, bool ignoreCase)
        {
            if (string.IsNullOrEmpty(input) || string.IsNullOrEmpty(pattern))
            {
                return new string[0];
            }
            return Regex.Matches(input, pattern, ignoreCase ? RegexOptions.IgnoreCase : RegexOptions.None)
                .Cast<Match>().Select(m => m.Value).ToArray();
        }

        #endregion

        #region Strings and streams

        /// <summary>
        /// The whole text of a stream (UTF-8 unless it has another byte order mark); "" for Nothing.
        /// </summary>
        public static string GetStringFromStream(Stream stream)
        {
            if (stream == null)
            {
                return "";
            }
            using (var reader = new StreamReader(stream, Encoding.UTF8, true))
            {
                return reader.ReadToEnd();
            }
        }

        /// <summary>
        /// The UTF-8 bytes of the text in a stream at position 0; Nothing for Nothing.
        /// </summary>
        public static MemoryStream GetStreamFromString(string text)
        {
            return text == null ? null : new MemoryStream(Encoding.UTF8.GetBytes(text));
        }

        /// <summary>
        /// The text without the characters a file name can't hold (on Windows or here), trimmed.
        /// </summary>
        public static string RemoveInvalidChars(string name)
        {
            char[] invalid = Path.GetInvalidFileNameChars().Concat("\\/:*?\"<>|").ToArray();
            return new string((name ?? "").Where(c => !invalid.Contains(c) && !char.IsControl(c)).ToArray()).Trim();
        }

        public static string XMLEncode(string text)
        {
            return (text ?? "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("\"", "&quot;").Replace("'", "&apos;");
        }

        public static string XMLDecode(string text)
        {
            return (text ?? "").Replace("&lt;", "<").Replace("&gt;", ">").Replace("&quot;", "\"").Replace("&apos;", "'").Replace("&amp;", "&");
        }

        /// <summary>
        /// The text of a JavaScript string literal with its escapes (\uXXXX, \xXX, \n, \', ...) resolved.
        /// </summary>
        public static string DecodeJSString(string text)
        {
            if (string.IsNullOrEmpty(text))
            {
                return "";
            }
            return Regex.Replace(text, @"\\(u[0-9a-fA-F]{4}|x[0-9a-fA-F]{2}|.)", m =>
            {
                string esc = m.Groups[1].Value;
                switch (esc[0])
                {
                    case 'u':
                    case 'x':
                        return esc.Length > 1 ? ((char)Convert.ToInt32(esc.Substring(1), 16)).ToString() : esc;
                    case 'n':
                        return "\n";
                    case 'r':
                        return "\r";
                    case 't':
                        return "\t";
                    case 'b':
                        return "\b";
                    case 'f':
                        return "\f";
                    case '0':
                        return "\0";
                    default:
                        return esc;
                }
            });
        }

        #endregion

        #region Encryption

        private const string DefaultKey = "Zenvitor.CommUtilities";

        /// <summary>
        /// AES encryption of the UTF-8 text with a key derived from key (a built-in one when empty);
        /// Base64 of IV and cipher text. <see cref="DecryptString"/> reverses it.
        /// </summary>
        public static string EncryptString(string text, string key)
        {
            using (Aes aes = CreateAes(key))
            {
                aes.GenerateIV();
                using (ICryptoTransform enc = aes.CreateEncryptor())
                {
                    byte[] plain = Encoding.UTF8.GetBytes(text ?? "");
                    byte[] cipher = enc.TransformFinalBlock(plain, 0, plain.Length);
                    return Convert.ToBase64String(aes.IV.Concat(cipher).ToArray());
                }
            }
        }

        /// <summary>
        /// The text <see cref="EncryptString"/> encrypted with the same key; "" when it can't be decrypted.
        /// </summary>
        public static string DecryptString(string text, string key)
        {
            try
            {
                byte[] data = Convert.FromBase64String(text ?? "");
                using (Aes aes = CreateAes(key))
                {
                    aes.IV = data.Take(16).ToArray();
                    using (ICryptoTransform dec = aes.CreateDecryptor())
                    {
                        return Encoding.UTF8.GetString(dec.TransformFinalBlock(data, 16, data.Length - 16));
                    }
                }
            }
            catch (Exception)
            {
                return "";
            }
        }

        private static Aes CreateAes(string key)
        {
            Aes aes = Aes.Create();
            using (var sha = SHA256.Create())
            {
                aes.Key = sha.ComputeHash(Encoding.UTF8.GetBytes(string.IsNullOrEmpty(key) ? DefaultKey : key));
            }
            return aes;
        }

        #endregion

        #region Files

        /// <summary>
        /// The path itself when nothing exists there, else the first free "name (n).ext".
        /// </summary>
        public static string GetNoDuplicateName(string path)
        {
            if (string.IsNullOrEmpty(path) || (!File.Exists(path) && !Directory.Exists(path)))
            {
                return path;
            }
            string dir = Path.GetDirectoryName(path) ?? "";
            string name = Path.GetFileNameWithoutExtension(path);
            string ext = Path.GetExtension(path);
            for (int n = 1; ; n++)
            {
                string candidate = Path.Combine(dir, string.Format("{0} ({1}){2}", name, n, ext));
                if (!File.Exists(candidate) && !Directory.Exists(candidate))
                {
                    return candidate;
                }
            }
        }

        /// <summary>
        /// Moves a file to the recycle bin (Windows) or to the user's trash (freedesktop.org, elsewhere).
        /// </summary>
        public static bool SendFileToRecycleBin(string path)
        {
            try
            {
                if (!File.Exists(path))
                {
                    return false;
                }
                if (Environment.OSVersion.Platform == PlatformID.Win32NT)
                {
                    Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(path, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs,
                        Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin);
                    return true;
                }
                string dataHome = Environment.GetEnvironmentVariable("XDG_DATA_HOME");
                if (string.IsNullOrEmpty(dataHome))
                {
                    dataHome = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), ".local", "share");
                }
                string files = Path.Combine(dataHome, "Trash", "files");
                string infos = Path.Combine(dataHome, "Trash", "info");
                Directory.CreateDirectory(files);
                Directory.CreateDirectory(infos);
                string target = GetNoDuplicateName(Path.Combine(files, Path.GetFileName(path)));
                File.WriteAllText(Path.Combine(infos, Path.GetFileName(target) + ".trashinfo"), string.Format("[Trash Info]\nPath={0}\nDeletionDate={1:yyyy-MM-ddTHH:mm:ss}\n",
                    Uri.EscapeUriString(Path.GetFullPath(path)), DateTime.Now));
                File.Move(path, target);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// A bundled file of the calling assembly: its embedded resource whose name ends with the file
        /// name, else the file beside the program (or in its "Resources" folder, or beside the calling
        /// assembly). Nothing when none is found.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Stream GetResource(string fileName)
        {
            Assembly caller = Assembly.GetCallingAssembly();
            string name = caller.GetManifestResourceNames().FirstOrDefault(n =>
                n.Equals(fileName, StringComparison.OrdinalIgnoreCase) || n.EndsWith("." + fileName, StringComparison.OrdinalIgnoreCase));
            if (name != null)
            {
                return caller.GetManifestResourceStream(name);
            }
            string baseDir = AppDomain.CurrentDomain.BaseDirectory;
            string[] candidates =
            {
                Path.Combine(baseDir, fileName),
                Path.Combine(baseDir, "Resources", fileName),
                Path.Combine(Path.GetDirectoryName(caller.Location) ?? baseDir, fileName)
            };
            string file = candidates.FirstOrDefault(File.Exists);
            return file == null ? null : File.OpenRead(file);
        }

        /// <summary>
        /// What a program writes to its standard output, read as UTF-8 unless another encoding is given.
        /// </summary>
        public static string GetProcessOutput(string fileName, string arguments, Encoding outputEncoding = null)
        {
            var info = new ProcessStartInfo(fileName, arguments)
            {
                UseShellExecute = false,
                CreateNoWindow = true,
                RedirectStandardOutput = true,
                RedirectStandardError = true,
                StandardOutputEncoding = outputEncoding ?? Encoding.UTF8
            };
            using (Process p = Process.Start(info))
            {
                p.ErrorDataReceived += (s, e) => { };
                p.BeginErrorReadLine();
                string output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return output;
            }
        }

        #endregion

        #region XML

        /// <summary>
        /// The value of the node's attribute, or the default (as text) when the node or attribute is missing.
        /// </summary>
        public static string GetXMLNodeAttributeValue(XmlNode node, string attributeName, object defaultValue)
        {
            XmlAttribute attr = node == null || node.Attributes == null ? null : node.Attributes[attributeName];
            return attr != null ? attr.Value : Convert.ToString(defaultValue);
        }

        /// <summary>
        /// The text of the node's first child element with that (qualified) name, e.g. "opensearch:totalResults",
        /// or the default (as text) when there is none.
        /// </summary>
        public static string GetXMLNodeInnerText(XmlNode node, string childName, object defaultValue)
        {
            if (node != null)
            {
                foreach (XmlNode child in node.ChildNodes)
                {
                    if (child.NodeType == XmlNodeType.Element && child.Name == childName)
                    {
                        return child.InnerText;
                    }
                }
            }
            return Convert.ToString(defaultValue);
        }

        #endregion

        #region Registry

        /// <summary>
        /// Writes a value under HKEY_CURRENT_USER\Software\appName.
        /// </summary>
        public static bool WriteRegistry(string appName, string valueName, object value)
        {
            try
            {
                using (RegistryKey key = Registry.CurrentUser.CreateSubKey(@"Software\" + appName))
                {
                    key.SetValue(valueName, value ?? "");
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// A value under HKEY_CURRENT_USER\Software\appName, or the default when it is missing.
        /// </summary>
        public static object GetRegistry(string appName, string valueName, object defaultValue)
        {
            try
            {
                using (RegistryKey key = Registry.CurrentUser.OpenSubKey(@"Software\" + appName))
                {
                    return key == null ? defaultValue : key.GetValue(valueName, defaultValue);
                }
            }
            catch (Exception)
            {
                return defaultValue;
            }
        }

        #endregion

        /// <summary>
        /// Reads and writes INI files ("[section]" and "key=value" lines), like the Windows profile functions:
        /// sections and keys match without case, other lines are kept as they are.
        /// </summary>
        public class INI
        {
            public static string GetINI(string section, string key, string defaultValue, string file)
            {
                try
                {
                    if (!File.Exists(file))
                    {
                        return defaultValue;
                    }
                    string current = null;
                    foreach (string raw in File.ReadAllLines(file))
                    {
                        string line = raw.Trim();
                        if (line.StartsWith("[") && line.EndsWith("]"))
                        {
                            current = line.Substring(1, line.Length - 2).Trim();
                        }
                        else if (IsSame(current, section) && IsKeyLine(line, key))
                        {
                            return line.Substring(line.IndexOf('=') + 1).Trim();
                        }
                    }
                }
                catch (Exception)
                {
                }
                return defaultValue;
            }

            public static bool WriteINI(string section, string key, string value, string file)
            {
                try
                {
                    List<string> lines = File.Exists(file) ? File.ReadAllLines(file).ToList() : new List<string>();
                    string current = null;
                    int sectionEnd = -1;
                    bool done = false;
                    for (int n = 0; n < lines.Count && !done; n++)
                    {
                        string line = lines[n].Trim();
                        if (line.StartsWith("[") && line.EndsWith("]"))
                        {
                            current = line.Substring(1, line.Length - 2).Trim();
                        }
                        else if (IsSame(current, section) && IsKeyLine(line, key))
                        {
                            lines[n] = lines[n].Substring(0, lines[n].IndexOf('=') + 1) + value;
                            done = true;
                        }
                        if (IsSame(current, section) && line != "")
                        {
                            sectionEnd = n + 1;
                        }
                    }
                    if (!done && sectionEnd >= 0)
                    {
                        lines.Insert(sectionEnd, key + "=" + value);
                    }
                    else if (!done)
                    {
                        lines.Add("[" + section + "]");
                        lines.Add(key + "=" + value);
                    }
                    string dir = Path.GetDirectoryName(Path.GetFullPath(file));
                    Directory.CreateDirectory(dir);
                    // Opened without truncating on open: a hidden file can't be re-created on Windows.
                    using (var stream = new FileStream(file, FileMode.OpenOrCreate, FileAccess.Write))
                    using (var writer = new StreamWriter(stream, new UTF8Encoding(false)))
                    {
                        stream.SetLength(0);
                        foreach (string line in lines)
                        {
                            writer.WriteLine(line);
                        }
                    }
                    return true;
                }
                catch (Exception)
                {
                    return false;
                }
            }

            private static bool IsSame(string a, string b)
            {
                return a != null && string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
            }

            private static bool IsKeyLine(string line, string key)
            {
                int eq = line.IndexOf('=');
                return eq > 0 && !line.StartsWith(";") && string.Equals(line.Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase);
            }
        }
    }
}
