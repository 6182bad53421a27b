/*
 * Handles a link opened through the app's protocol scheme and passed in the uri query parameter.
 * OnNavigatedTo turns it into an absolute address and routes it. Profile links open UserInfo.xaml,
 * chat room links switch Kernel.Instance to that room, and other links open in the browser after
 * confirmation. The close flag makes the page act only on its first arrival and then step back out
 * of the navigation stack.
 */
using Microsoft.Phone.Controls;
using System;
using System.Windows;
using System.Windows.Navigation;
using System.Text.RegularExpressions;

namespace Mafia {
    public partial class LinksHandler : PhoneApplicationPage {
        private bool close;
        public LinksHandler() {
            InitializeComponent();
        }

        protected override void OnNavigatedTo(NavigationEventArgs e) {
            var openedPage = false;
            if (!close && NavigationContext.QueryString.ContainsKey("uri")) {
                var url = NavigationContext.QueryString["uri"];

                // Strips the scheme prefix. A relative remainder such as "inside.php?uid=42" gets
                // the chat host and a slash, becoming an absolute http address.
                url = url.Substring(ProtocolUriMapper.Scheme.Length);
                if (!url.StartsWith("http://") && !url.StartsWith("https://")) {
                    var prefix = "http://wap.chat.chatsite.example";
                    if(!url.StartsWith("/")) {
                        prefix += "/";
                    }
                    url = prefix + url;
                }

                var uri = new Uri(url);

                if (uri.Host.Contains(".chatsite.") && uri.AbsolutePath.StartsWith("/inside.php")) {
                    var q = uri.Query;
                    Match userLink;
                    if (q != null && (userLink = Regex.Match(q, "uid=(\\d+)")).Success) {
                        // For the example above, uid=42 leads to /UserInfo.xaml?uid=42.
                        NavigationService.Navigate(new Uri("/UserInfo.xaml?uid=" + userLink.Groups[1].Value, UriKind.Relative));
                        openedPage = true;
                    }
                } else if (uri.Host == "wap.chat.chatsite.example" && uri.AbsolutePath.StartsWith("/chat.php") && uri.Query.Contains("mafia=1")) {
                    var q = uri.Query;
                    Match userLink;
                    if (q != null && (userLink = Regex.Match(q, "rm=(\\d+)")).Success) {
                        Kernel.Instance.changeRoom(userLink.Groups[1].Value);
                    }
                } else {
                    if (MessageBox.Show("Открыть эту ссылку в браузере?", "Мафия", MessageBoxButton.OKCancel) == MessageBoxResult.OK) {
                        Windows.System.Launcher.LaunchUriAsync(uri);
                    }
                }
            }
            // Set before going back, so the next arrival, after returning from a profile, skips
            // the link handling.
            close = true;
            base.OnNavigatedTo(e);

            // After a profile was opened, this page goes back only when the user returns to it.
            if (close && !openedPage && NavigationService.CanGoBack) {
                NavigationService.GoBack();
            }
        }

        private void LayoutRoot_Loaded(object sender, RoutedEventArgs e) {
            GoogleAnalytics.EasyTracker.GetTracker().SendView(this.GetType().Name);
        }
    }
}
