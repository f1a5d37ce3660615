using System;
using System.IO;
using Zenvitor.CommUtilities.IO;

namespace Zenvitor.CommUtilities
{
    /// <summary>
    /// Base of the parts' own Config classes: the user folders of the application. Every folder is
    /// named after the application and is created on first use.
    /// </summary>
    public partial class Config
    {
        /// <summary>
        /// Last segment of every folder; the parts also use it as their registry key name.
        /// </summary>
        public static string AppName { get; set; } = "Zenvitor";

        /// <summary>
        /// Roaming application data of the user, e.g. %APPDATA%\Zenvitor (~/.config/Zenvitor under Mono).
        /// </summary>
        public static string UserAppDataPath
        {
            get { return Folder.Ensure(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), AppName)); }
        }

        /// <summary>
        /// Same folder as <see cref="UserAppDataPath"/>, under the name some parts use.
        /// </summary>
        public static string UserAppDataDir
        {
            get { return UserAppDataPath; }
        }

        /// <summary>
        /// Folder of the log files, "log" under the application data.
        /// </summary>
        public static string UserAppLogDir
        {
            get { return Folder.Ensure(Path.Combine(UserAppDataPath, "log")); }
        }

        /// <summary>
        /// Local (not roaming) application data of the user.
        /// </summary>
        public static string UserLocalAppDataPath
        {
            get { return Folder.Ensure(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), AppName)); }
        }

        /// <summary>
        /// Data shared by all users (ProgramData). Where that folder can't be written (e.g. /usr/share
        /// under Mono for a normal user), a "ProgramData" folder in the local application data is used.
        /// </summary>
        public static string UserProgramDataPath
        {
            get
            {
                try
                {
                    return Folder.Ensure(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), AppName));
                }
                catch (Exception ex) when (ex is UnauthorizedAccessException || ex is IOException)
                {
                    return Folder.Ensure(Path.Combine(UserLocalAppDataPath, "ProgramData"));
                }
            }
        }
    }
}
