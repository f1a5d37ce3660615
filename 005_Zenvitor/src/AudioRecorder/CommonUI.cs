/*
 * Lazily created single instance that wraps a LicenseInformation object for trial checks.
 * ShowTrialWarning offers an upgrade. When the user accepts, it opens the marketplace page and
 * creates a fresh license object, so later IsTrialMode calls query the new instance.
 */
using Microsoft.Phone.Marketplace;
using System.Windows;
using Microsoft.Phone.Tasks;

namespace AudioRecorder
{
    public class CommonUI
    {
        private LicenseInformation _license;
        private static CommonUI _instance = null;

        public static CommonUI Instance()
        {
            if (_instance == null)
            {
                _instance = new CommonUI();
            }
            return _instance;
        }
        private CommonUI()
        {
            _license = new LicenseInformation();
        }
        public bool IsTrialMode()
        {
            return _license.IsTrial();
        }
        public void ShowTrialWarning(string msg)
        {
            MessageBoxResult result = MessageBox.Show(
                msg, "Trial: Limited", MessageBoxButton.OKCancel);

            if (result == MessageBoxResult.OK)
            {
                // launch upgrade mechanics
                MarketplaceDetailTask task = new MarketplaceDetailTask();
                // Show does not wait for a purchase. The new license object only reflects whatever
                // state holds when it is queried later.
                task.Show();
                // update current state (now could be not in trial mode)
                _license = new LicenseInformation();
            }
        }
    }
}
