/*
 * Shows a user's profile, whose uid comes in the page's query string: each navigation to the page
 * requests it and fills the nick, avatar and a title–value list from the XML answer.
 */
using System;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Media.Imaging;
using System.Windows.Navigation;
using System.Xml.Linq;
using Microsoft.Phone.Controls;
using GoogleAnalytics;

namespace Mafia
{
    public partial class UserInfo : PhoneApplicationPage
    {
        private ObservableCollection<UserInfoItem> listItems = new ObservableCollection<UserInfoItem>();

        public UserInfo()
        {
            InitializeComponent();
            infoList.ItemsSource = listItems;
        }

        protected override void OnNavigatedTo(NavigationEventArgs e)
        {
            base.OnNavigatedTo(e);

            string uid;
            // Without a uid nothing is requested and the page keeps what it showed.
            if (!NavigationContext.QueryString.TryGetValue("uid", out uid))
            {
                return;
            }

            // <data><user id="…" avatar="…">nick</user><info><item title="…">value</item>…</info></data>
            Kernel.Instance.requestGet(true, "http://wap.gamesite.example/inside.php?uid=" + uid, (int result, XDocument xDoc) => {
                // Any nonzero result leaves the page unchanged.
                if (result == 0)
                {
                    // A missing <user> gives "", which clears the nick.
                    nick.Text = Utils.parseString(xDoc, "user");
                    string avatarUrl = Utils.parseString(xDoc, "user", "avatar");
                    // An empty or missing avatar keeps the previous image; the URL must be
                    // absolute.
                    if (!string.IsNullOrEmpty(avatarUrl))
                    {
                        avatar.Source = new BitmapImage(new Uri(avatarUrl, UriKind.Absolute));
                    }

                    // Clearing first makes a repeated navigation replace the rows instead of
                    // adding to them.
                    listItems.Clear();
                    XElement info = xDoc.Element("data").Element("info");
                    if (info != null)
                    {
                        foreach (XElement item in info.Elements("item"))
                        {
                            // A missing title attribute gives a null title.
                            listItems.Add(new UserInfoItem((string)item.Attribute("title"), (string)item));
                        }
                    }
                }
            });
        }

        private void LayoutRoot_Loaded(object sender, RoutedEventArgs e)
        {
            EasyTracker.GetTracker().SendView(this.GetType().Name);
        }
    }

    public class UserInfoItem
    {
        public UserInfoItem(string title, string value)
        {
            Title = title;
            Value = value;
        }

        public string Title { get; set; }
        public string Value { get; set; }
    }
}
