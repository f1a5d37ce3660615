/*
 * The vendor's product pages: CommProduct builds the home and purchase links of this product and
 * its sister products from AppConfig.AppWebSite and the language.
 */
using System;

namespace Zenvitor.AudioRecorder
{
    /// <summary>
    /// A product of the vendor, by the name of its pages on the vendor's site.
    /// </summary>
    public class CommProduct
    {
        public static readonly CommProduct StreamingAudioRecorder = new CommProduct("streaming-audio-recorder");
        public static readonly CommProduct VideoDownloadCapture = new CommProduct("video-download-capture");
        public static readonly CommProduct ZenvitorPhoneManager = new CommProduct("phone-manager");
        public static readonly CommProduct OnlineVideoConverter = new CommProduct("online-video-converter");
        public static readonly CommProduct FreeAudioRecorder = new CommProduct("free-audio-recorder");
        public static readonly CommProduct VideoEditorPro = new CommProduct("video-editor-pro");
        public static readonly CommProduct ScreenCapturePro = new CommProduct("screen-capture-pro");

        private readonly string page;

        private CommProduct(string page)
        {
            this.page = page;
        }

        /// <summary>
        /// English (or no language) uses the site root; another language its own folder, e.g.
        /// "French" gives http://www.vendor.example/french/streaming-audio-recorder/.
        /// </summary>
        public string UrlHome(string lang)
        {
            return string.Format("{0}{1}{2}/", Site, LangFolder(lang), page);
        }

        public string UrlPurchase(string lang)
        {
            return string.Format("{0}{1}store/buy-{2}.html", Site, LangFolder(lang), page);
        }

        public string GetProductUrl(string lang)
        {
            return UrlHome(lang);
        }

        private static string Site
        {
            get
            {
                string site = AppConfig.AppWebSite;
                return site.EndsWith("/") ? site : site + "/";
            }
        }

        private static string LangFolder(string lang)
        {
            return string.IsNullOrEmpty(lang) || lang == "English" ? "" : lang.ToLowerInvariant() + "/";
        }
    }
}
