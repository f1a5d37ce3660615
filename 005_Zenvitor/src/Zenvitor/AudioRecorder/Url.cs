/*
 * Builds the web addresses the recorder opens for its home page, purchase, support, forum, help
 * and related products, working each one out again from global configuration on every property
 * read. HomePage, Purchase, Support and Forum first check App.ConvertAnyMusicVersion and, when it
 * is set, return a fixed address on a separate brand's site. Otherwise the address depends on
 * AppConfig.AppLanguage, either through a local switch or by passing the language to a CommProduct
 * entry. The purchase address also adds AppConfig.AppType and App.ShortVersion as a query string.
 * Nothing is cached, so a change to the language or type shows up on the next read.
 */
using System;

using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder
{
    /// <summary>
    /// Has no fields or state of its own, so callers may read any property at any time and in any
    /// order.
    /// </summary>
    static class Url
    {
        public static string HomePage
        {
            get
            {
                // The brand flag is tested before the language, so it overrides every language
                // choice for this address.
                if (App.ConvertAnyMusicVersion)
                {
                    return "http://www.music-brand.example/streaming-audio-recorder/";
                }
                return CommProduct.StreamingAudioRecorder.UrlHome(AppConfig.AppLanguage);
            }
        }

        public static string Purchase
        {
            get
            {
                if (App.ConvertAnyMusicVersion)
                {
                    return "http://www.music-brand.example/store/buy-streaming-audio-recorder.html";
                }

                // This app type gets a fixed reseller store address, tested before the language
                // lookup, with no type or version query added.
                if (AppConfig.AppType == "freesoft100")
                {
                    return "https://store.reseller.example/a/zenvitor/aps-streaming-audio-recorder";
                }

                string url = CommProduct.StreamingAudioRecorder.UrlPurchase(AppConfig.AppLanguage);
                // A null AppType also takes this branch, so the result is the language's purchase
                // address followed by "?v=" and ShortVersion.
                if (String.IsNullOrEmpty(AppConfig.AppType))
                {
                    return String.Format("{0}?v={1}", url, App.ShortVersion);
                }
                else
                {
                    // AppType is placed as is as the first query item rather than as a key=value
                    // pair, so a type "abc" gives "url?abc&v=" followed by ShortVersion.
                    return String.Format("{0}?{1}&v={2}", url, AppConfig.AppType, App.ShortVersion);
                }
            }
        }

        public static string Support
        {
            get
            {
                if (App.ConvertAnyMusicVersion)
                {
                    return "http://www.music-brand.example/support/";
                }

                // Language names must match exactly, including case; a null or unlisted value
                // falls to the default international support page.
                switch (AppConfig.AppLanguage)
                {
                    case "ChineseSimplified":
                        return "http://cn.vendor.example/support/";
                    case "ChineseTraditional":
                        return "http://tw.vendor.example/support/";
                    case "Czech":
                        return "http://cz.vendor.example/support/";
                    case "Danish":
                        return "http://dk.vendor.example/support/";
                    case "Dutch":
                        return "http://nl.vendor.example/support/";
                    case "Finnish":
                        return "http://fi.vendor.example/support/";
                    case "French":
                        return "http://fr.vendor.example/support/";
                    case "German":
                        return "http://de.vendor.example/support/";
                    case "Greek":
                        return "http://gr.vendor.example/support/";
                    case "Hungarian":
                        return "http://hu.vendor.example/support/";
                    case "Italian":
                        return "http://it.vendor.example/support/";
                    case "Japanese":
                        return "http://jp.vendor.example/support/";
                    case "Norwegian":
                        return "http://no.vendor.example/support/";
                    case "Polish":
                        return "http://pl.vendor.example/support/";
                    case "PortugueseBrazil":
                        return "http://br.vendor.example/support/";
                    case "Spanish":
                        return "http://es.vendor.example/support/";
                    case "Swedish":
                        return "http://se.vendor.example/support/";
                    case "Turkish":
                        return "http://tr.vendor.example/support/";
                    default:
                        return "http://www.vendor.example/support/";
                }
            }
        }

        /// <summary>
        /// Ignores both the brand flag and the language and returns the same guide address every
        /// time.
        /// </summary>
        public static string HowToUse 
        { 
            get { return "http://www.vendor.example/quick-guide-for-using-streaming-audio-recorder"; }
        }

        public static string Forum
        {
            get
            {
                if (App.ConvertAnyMusicVersion)
                {
                    return "http://www.music-brand.example/support/";
                }

                // Covers fewer languages than Support, and Chinese Simplified points to an FAQ
                // page rather than a forum, so adding a language here is separate from adding it
                // to Support.
                switch (AppConfig.AppLanguage)
                {
                    case "French":
                        return "http://fr.vendor.example/forum/telecharger-des-fichiers-audio-f4.html";
                    case "German":
                        return "http://de.vendor.example/forum/streaming-sounds-aufnehmen-f7.html";
                    case "Spanish":
                        return "http://es.vendor.example/forum/grabador-de-audio-f6.html";
                    case "PortugueseBrazil":
                        return "http://br.vendor.example/forum/gravacao-do-streaming-de-audio-f6.html";
                    case "Italian":
                        return "http://it.vendor.example/forum/registrazione-di-audio-in-streaming-f6.html";
                    case "Dutch":
                        return "http://nl.vendor.example/forum/streaming-audio-opnemen-f6.html";
                    case "ChineseSimplified":
                        return "http://cn.vendor.example/faq/how-to-use-streaming-audio-recorder.html";
                    case "ChineseTraditional":
                        return "http://tw.vendor.example/forum/audio-recorder-faq-f9.html";
                    case "Japanese":
                        return "http://jp.vendor.example/forum/audio-recorder-faq-f6.html";
                    default:
                        return "http://www.vendor.example/forum/audio-recorder-faq-f3.html";
                }
            }
        }

        public static string CDHelp
        {
            get
            {
                // Ignores the brand flag; only two languages have their own page, and every other
                // value, null included, gets the English one.
                switch (AppConfig.AppLanguage)
                {
                    case "ChineseSimplified":
                        return "http://windows.microsoft.com/zh-CN/windows-8/burn-cd-or-dvd-media-player";
                    case "Japanese":
                        return "http://windows.microsoft.com/ja-jp/windows-8/burn-cd-or-dvd-media-player";
                    default:
                        return "http://windows.microsoft.com/en-us/windows-8/burn-cd-or-dvd-media-player";
                }
            }
        }

        /// <summary>
        /// The cross-promotion links from here on pass only the current language to CommProduct and
        /// never consult the brand flag.
        /// </summary>
        public static string VideoDownloadCapture
        {
            get
            {
                return CommProduct.VideoDownloadCapture.UrlHome(AppConfig.AppLanguage);
            }
        }

        public static string PhoneManager
        {
            get
            {
                return CommProduct.ZenvitorPhoneManager.UrlHome(AppConfig.AppLanguage);
            }
        }

        public static string OnlineVideoConverter
        {
            get
            {
                return CommProduct.OnlineVideoConverter.UrlHome(AppConfig.AppLanguage);
            }
        }

        public static string FreeAudioRecorder
        {
            get
            {
                return CommProduct.FreeAudioRecorder.UrlHome(AppConfig.AppLanguage);
            }
        }

        public static string VideoEditor
        {
            get
            {
                // Unlike its siblings this entry is read through GetProductUrl rather than
                // UrlHome.
                return CommProduct.VideoEditorPro.GetProductUrl(AppConfig.AppLanguage);
            }
        }

        public static string ScreenCapturePro
        {
            get
            {
                return CommProduct.ScreenCapturePro.UrlHome(AppConfig.AppLanguage);
            }
        }
    }
}
