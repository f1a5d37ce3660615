using System;
using Zenvitor.CommUtilities.Native.Common;

namespace Zenvitor.AudioRecorder
{
    /// <summary>
    /// Application constant definition.
    /// </summary>
    public static class App
    {
        // Internal use.
        public static bool StartedWithWindows;
        /// <summary>
        /// Contains is an ordinal, case-sensitive substring test, so any AppType holding the marker
        /// matches. These values are captured once, so a later change to AppConfig.AppType does not
        /// update them.
        /// </summary>
        public static readonly bool ConvertAnyMusicVersion = AppConfig.AppType.Contains("convertanymusic");
        public static readonly bool IsVelreDexVersion = AppConfig.AppType.Contains("aceexcutor");
        public static readonly bool IsLorroTraVersion = AppConfig.AppType.Contains("lorrotra");
        public static readonly bool IsGGVersion = AppConfig.AppType.Contains("gegegoo");
        public static readonly bool IsEaseUs = AppConfig.AppType.Contains("easeus");
        public static readonly bool IsVideoPowerVersion = AppConfig.AppType.Contains("videopower");
        /// <summary>
        /// One shared report object serves every caller for the life of the process.
        /// </summary>
        public static readonly DownloadReport Report = new DownloadReport();

        /// <summary>
        /// The product as reports and feedback name it.
        /// </summary>
        public static string ReportName
        {
            get { return CommonName; }
        }


        /// <summary>
        /// Product base info.
        /// </summary>
        public static Product CommInfo
        {
            get { return ProductService.GetProductInfo((int) ProductID, AppConfig.AppLanguage, AppConfig.AppType, ""); }
        }

        /// <summary>
        /// Show license info.
        /// </summary>
        public static bool ShowRegInfo
        {
            // License details are shown only when the public license is not in use.
            get { return !RegisterMgr.UsingPublicLicense; }
        }

        /// <summary>
        /// Application visiable name.
        /// </summary>
        public static string Name
        {
            get { return CommInfo.Name; }
        }

        /// <summary>
        /// Application version name.
        /// </summary>
        public static string Version
        {
            get
            {
                // This order must match ShortVersion and ProductID, so that each flag yields a
                // consistent set of values.
                if (IsVelreDexVersion)
                {
                    return "V1.2.6 (Build 03/31/2021)";
                }

                if (IsLorroTraVersion)
                {
                    return "V4.3.7.0 (Build 09/06/2022)";
                }


                return "V4.3.8.2 (Build 08/16/2023)";
            }
        }

        public static int ShortVersion
        {
            get
            {
                // Uses the same flag order as Version, so each flag maps to the matching short
                // number.
                if (IsVelreDexVersion)
                {
                    return 125;
                }

                if (IsLorroTraVersion)
                {
                    return 423;
                }

                return 434;
            }
        }

        /// <summary>
        /// Application common name.
        /// </summary>
        public static string CommonName
        {
            // The result depends only on ProductID, which follows the same flag priority as the
            // other properties.
            get { return ProductService.GetCommProductIdentify((int) ProductID); }
        }

        /// <summary>
        /// App storage name.
        /// </summary>
        public static string StorageName
        {
            get
            {
                // LorroTra uses a fixed storage name, so changing its product identity does not
                // move its stored data.
                if (IsLorroTraVersion)
                {
                    return "LorroTra YELLOW";
                }

                return CommonName;
            }
        }

        /// <summary>
        /// Application copyright.
        /// </summary>
        public static string Copyright
        {
            get
            {
                if (IsVelreDexVersion)
                {
                    // Replace rewrites every "2018 " occurrence, including its trailing space; if
                    // none is present, the text is returned unchanged.
                    return CommInfo.CopyRight.Replace("2018 ", "2022 ");
                }

                if (IsLorroTraVersion)
                {
                    return "Copyright © 2022 LorroTra";
                }

                return CommInfo.CopyRight;
            }
        }

        public static bool IsSaasCN
        {
            get
            {
                // Unlike the Contains-based flags, this needs exact equality, so "saas-cn-x" gives
                // false.
                return AppConfig.AppType == "saas-cn";
            }
        }

        public static bool IsActivityVersion
        {
            get
            {
                return AppConfig.AppType == "giveaway";
            }
        }

        public static bool IsDrateVan
        {
            get
            {
                return AppConfig.AppType == "chn-dratevan";
            }
        }

        public static enumProductID ProductID
        {
            get {
                // ProductID feeds CommInfo and CommonName, so it indirectly decides Name,
                // ReportName and, outside the IsLorroTraVersion flag, StorageName.
                if (IsVelreDexVersion)
                {
                    return enumProductID.AceRecordAudio;
                }

                if (IsLorroTraVersion)
                {
                    return enumProductID.LorroTraSoundRecorder;
                }

                return enumProductID.AudioRecorder;
            }
        }
    }
}
