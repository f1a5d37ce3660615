using System.IO;

namespace Zenvitor.iTunes
{
    /// <summary>
    /// Settings of the iTunes link: its log file and the ProgId of the iTunes COM object.
    /// </summary>
    public class Config : Zenvitor.CommUtilities.Config
    {
        public const string Version = "20170223";

        public static string LogFile
        {
            get { return Path.Combine(UserAppLogDir, "Zenvitor.iTunes.log"); }
        }

        public static string ProgId
        {
            get { return "iTunes.Application"; }
        }
    }
}
