/*
 * The user's account (passport) as the main window and the text-to-audio page see it. This copy
 * has no account service: nobody is signed in, no paid time is left and nothing is paid for, so
 * the window shows the Register item and the buy button. Purchases go to the vendor's store page.
 */
using System;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Utilities;

namespace Zenvitor.AudioRecorder
{
    public static class Account
    {
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(Account));
        private static Form ownerForm;

        /// <summary>
        /// Raised when the paid time is about to run out, and when it becomes active or inactive.
        /// Without an account service neither happens.
        /// </summary>
        public static event EventHandler PassportWillExpire;
        public static event Action PassportActivatedStatusChanged;

        /// <summary>
        /// Whether the copy is licensed through an account instead of a registration code.
        /// </summary>
        public static bool UseAccount
        {
            get { return false; }
        }

        public static bool ShowAcountMessages
        {
            get { return false; }
        }

        public static bool IsLogged
        {
            get { return false; }
        }

        /// <summary>
        /// True while paid time is left on the account.
        /// </summary>
        public static bool IsActived
        {
            get { return false; }
        }

        public static void Initialize(Form owner)
        {
            ownerForm = owner;
            log.Info("No account service, not signed in.");
        }

        /// <summary>
        /// There is no message center; nothing to show.
        /// </summary>
        public static void DisplayMessageCenter(Form owner)
        {
        }

        /// <summary>
        /// Shows the account pages; without an account service that is the product's home page.
        /// </summary>
        public static void Display(int page)
        {
            FileManager.OpenUrl(Url.HomePage);
        }

        /// <summary>
        /// Opens the store. The source names what led there ("" for the buy button).
        /// </summary>
        public static void DisplayPurchase(string source)
        {
            log.InfoFormat("Purchase shown from '{0}'.", source);
            FileManager.OpenUrl(Url.Purchase);
        }
    }
}
