/*
 * Edits three boolean preferences kept in the application's isolated storage settings, and links
 * to smile selection. The constructor checks each checkbox only when its key exists and holds
 * true. The values are written back and saved only when the back key is pressed, so changes are
 * stored only when the user goes back from this page.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;
using Microsoft.Phone.Controls;
using Microsoft.Phone.Tasks;
using Microsoft.Phone.Net.NetworkInformation;
using System.IO.IsolatedStorage;
using GoogleAnalytics;

namespace Mafia
{
    public partial class Settings : PhoneApplicationPage
    {
        private IsolatedStorageSettings settings = null;

        public Settings()
        {
            InitializeComponent();

            settings = IsolatedStorageSettings.ApplicationSettings;

            // A missing key leaves the checkbox at its XAML default.
            if (settings.Contains("confirmExit") && (bool)settings["confirmExit"] == true)
                confirmExitCheckbox.IsChecked = true;

            if (settings.Contains("vibrate") && (bool)settings["vibrate"] == true)
                vibrateCheckbox.IsChecked = true;

            if (settings.Contains("privateByDefault") && (bool)settings["privateByDefault"] == true)
                privateCheckbox.IsChecked = true;
        }

        private void smilesButton_Click(object sender, RoutedEventArgs e)
        {
            NavigationService.Navigate(new Uri("/Smiles.xaml", UriKind.Relative));
        }

        protected override void OnBackKeyPress(System.ComponentModel.CancelEventArgs e)
        {
            // IsChecked is a nullable bool, and a null state is stored as false.
            settings["confirmExit"] = Convert.ToBoolean(confirmExitCheckbox.IsChecked);
            settings["vibrate"] = Convert.ToBoolean(vibrateCheckbox.IsChecked);
            settings["privateByDefault"] = Convert.ToBoolean(privateCheckbox.IsChecked);
            settings.Save();

            base.OnBackKeyPress(e);
        }

        private void LayoutRoot_Loaded(object sender, RoutedEventArgs e)
        {
            EasyTracker.GetTracker().SendView(this.GetType().Name);
        }
    }
}
