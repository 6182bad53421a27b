using System;
using System.Diagnostics;
using System.Windows;
using System.Windows.Navigation;
using Microsoft.Phone.Controls;

namespace Mafia
{
    public partial class App : Application
    {
        // The root frame of the phone application.
        public static PhoneApplicationFrame RootFrame { get; private set; }

        private bool phoneApplicationInitialized = false;

        public App()
        {
            UnhandledException += Application_UnhandledException;

            InitializeComponent();

            InitializePhoneApplication();
        }

        private void RootFrame_NavigationFailed(object sender, NavigationFailedEventArgs e)
        {
            if (Debugger.IsAttached)
            {
                Debugger.Break();
            }
        }

        private void Application_UnhandledException(object sender, ApplicationUnhandledExceptionEventArgs e)
        {
            if (Debugger.IsAttached)
            {
                Debugger.Break();
            }
        }

        private void InitializePhoneApplication()
        {
            if (phoneApplicationInitialized)
                return;

            // The frame is not set as RootVisual yet; this lets the splash screen stay until the
            // first page is ready.
            RootFrame = new PhoneApplicationFrame();
            RootFrame.Navigated += CompleteInitializePhoneApplication;
            RootFrame.NavigationFailed += RootFrame_NavigationFailed;

            // Launches through the app's own protocol, and the chat's [url] links tapped in the
            // app, go to LinksHandler.
            RootFrame.UriMapper = new ProtocolUriMapper();

            phoneApplicationInitialized = true;
        }

        private void CompleteInitializePhoneApplication(object sender, NavigationEventArgs e)
        {
            if (RootVisual != RootFrame)
                RootVisual = RootFrame;

            RootFrame.Navigated -= CompleteInitializePhoneApplication;
        }
    }

    // Maps the system's launch "/Protocol?encodedLaunchUri=brimerex-mafia%3A…", and a chat link
    // "brimerex-mafia:…" tapped inside the app, to "/LinksHandler.xaml?uri=brimerex-mafia%3A…".
    // The launch URI stays encoded and the tapped one is escaped, so LinksHandler's query string
    // gives either back whole, scheme first.
    public class ProtocolUriMapper : UriMapperBase
    {
        private const string LaunchUriParameter = "encodedLaunchUri=";
        public const string Scheme = "brimerex-mafia:";

        public override Uri MapUri(Uri uri)
        {
            string address = uri.OriginalString;
            if (address.StartsWith(Scheme, StringComparison.OrdinalIgnoreCase))
            {
                return new Uri("/LinksHandler.xaml?uri=" + Uri.EscapeDataString(address), UriKind.Relative);
            }
            int start = address.IndexOf(LaunchUriParameter, StringComparison.Ordinal);
            if (address.StartsWith("/Protocol") && start >= 0)
            {
                string launchUri = address.Substring(start + LaunchUriParameter.Length);
                int end = launchUri.IndexOf('&');
                if (end >= 0)
                {
                    launchUri = launchUri.Substring(0, end);
                }
                return new Uri("/LinksHandler.xaml?uri=" + launchUri, UriKind.Relative);
            }
            return uri;
        }
    }
}
