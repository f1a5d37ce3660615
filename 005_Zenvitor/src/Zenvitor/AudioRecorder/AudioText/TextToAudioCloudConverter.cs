/*
 * Speaks the text with the cloud voice service of the account, at AppConfig.AppWebSite "api/tts",
 * which answers with the MP3. The service is paid by the second: with no paid time left on the
 * account (Passport) nothing is sent and vipCheck is false.
 */
using System;
using System.Collections.Specialized;
using System.IO;
using log4net;
using Zenvitor.CommUtilities;
using Zenvitor.CommUtilities.Native.Passport;

namespace Zenvitor.AudioRecorder.AudioText
{
    public class TextToAudioCloudConverter : ITextToAudioConverter
    {
        private static ILog log = LogManager.GetLogger(typeof(TextToAudioCloudConverter));

        private readonly string text;
        private volatile bool stopped;

        public TextToAudioCloudConverter(string text)
        {
            this.text = text;
        }

        public string OutputDir { get; set; }

        public string OutputFileName { get; set; }

        public string StartConvert(out bool vipCheck)
        {
            Passport.Instance.RefreshVipInfoFromServer();
            vipCheck = Passport.Instance.Duration > 0;
            if (!vipCheck)
            {
                log.Warn("No paid time left for the cloud voice.");
                return null;
            }

            string output = CommUtilities.Utils.GetNoDuplicateName(Path.Combine(OutputDir, OutputFileName + ".mp3"));
            try
            {
                using (var client = new XWebClient())
                {
                    byte[] audio = client.UploadValues(new Uri(new Uri(AppConfig.AppWebSite), "api/tts"),
                        new NameValueCollection { { "text", text }, { "format", "mp3" } });
                    if (stopped || audio.Length == 0) return null;
                    Directory.CreateDirectory(OutputDir);
                    File.WriteAllBytes(output, audio);
                    return output;
                }
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Cloud voice failed, {0}.", ex.Message);
                return null;
            }
        }

        public void StopConvert()
        {
            // The request can't be interrupted: its answer is dropped.
            stopped = true;
        }
    }
}
