/*
 * The licence of this copy. A registration code is accepted only when the licence service
 * (AppConfig.AppLicenseService) confirms it for the e-mail address; the accepted pair is kept in
 * the settings and confirmed again with the service once per run, so a copied settings file does
 * not register another copy. Without a confirmed code the copy is unregistered and the trial
 * limits apply (see RecordProcessor, DownloadProcessor, MusicIdentifyProcessor and
 * TrialReminderForm).
 */
using System;
using System.Collections.Specialized;
using System.Net;
using System.Text;

namespace Zenvitor.AudioRecorder
{
    public static class RegisterMgr
    {
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(RegisterMgr));
        private static bool? registered;

        public static bool IsRegistered
        {
            get
            {
                if (registered == null)
                {
                    string email = AppConfig.RegEmail, code = AppConfig.RegCode;
                    registered = !string.IsNullOrEmpty(code) && Confirm(email, code);
                }
                return registered.Value;
            }
        }

        /// <summary>
        /// No public licence comes with this copy: a registration is always the user's own.
        /// </summary>
        public static bool UsingPublicLicense
        {
            get { return false; }
        }

        public static string GetRegisteredEmail()
        {
            return IsRegistered ? AppConfig.RegEmail : "";
        }

        /// <summary>
        /// Asks the licence service about the code. Only an accepted code is saved.
        /// </summary>
        public static bool Register(string email, string code)
        {
            if (string.IsNullOrEmpty(email) || string.IsNullOrEmpty(code) || !Confirm(email, code))
            {
                return false;
            }
            AppConfig.RegEmail = email;
            AppConfig.RegCode = code;
            AppConfig.SaveConfigs();
            registered = true;
            return true;
        }

        /// <summary>
        /// Posts product, e-mail and code to the licence service. The service answers "OK" for an
        /// accepted code; any other answer, or no answer, is a refusal.
        /// </summary>
        private static bool Confirm(string email, string code)
        {
            try
            {
                using (var client = new WebClient())
                {
                    var form = new NameValueCollection
                    {
                        { "product", App.CommonName },
                        { "version", App.ShortVersion.ToString() },
                        { "email", email },
                        { "code", code },
                    };
                    string answer = Encoding.UTF8.GetString(client.UploadValues(AppConfig.AppLicenseService, form)).Trim();
                    log.InfoFormat("Licence service answered {0} for {1}.", answer, email);
                    return answer == "OK";
                }
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Licence service failed, {0}.", ex.Message);
                return false;
            }
        }
    }
}
