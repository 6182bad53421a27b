/*
 * Fetches a ranking of nicks, each with a place and a rating, from the server and shows it in
 * ratingList. The constructor binds the list to listItems and then issues a GET. If the response
 * carries error code "0", the callback appends one RatingListItem per item element; otherwise it
 * shows the server's error text. LayoutRoot_Loaded reports the page view to analytics.
 */
using Microsoft.Phone.Controls;
using System;
using System.Windows;
using System.Windows.Controls;
using Microsoft.Xna.Framework.GamerServices;
using System.Xml.Linq;
using System.Collections.ObjectModel;
using System.Windows.Controls.Primitives;
using GoogleAnalytics;

namespace Mafia
{
    public partial class Rating : PhoneApplicationPage
    {
        public Rating()
        {
            InitializeComponent();
            // listItems is set by a field initializer, so it already exists here; rows added later
            // appear through the ObservableCollection's change notifications.
            ratingList.ItemsSource = listItems;

            Kernel.Instance.requestGet(true, "http://wap.chat.example/mafiastat.php", (int result, XDocument xDoc) => {
                // A non-zero result is dropped silently, and the list stays empty.
                if (result == 0)
                {
                    if (Utils.parseString(xDoc, "error", "code") == "0") // no error
                    {
                        XElement ratingResponse = xDoc.Element("data").Element("rating");
                        foreach (XElement item in ratingResponse.Elements("item"))
                        {
                            listItems.Add(new RatingListItem((string)item.Attribute("nick"), (string)item.Attribute("place"), (string)item.Attribute("rating")));
                        }
                    }
                    else
                    {
                        MessageBox.Show(Utils.parseString(xDoc, "error"), "Мафия", MessageBoxButton.OK);
                    }
                }
            });
        }

        private ObservableCollection<RatingListItem> listItems = new ObservableCollection<RatingListItem>();

        private void LayoutRoot_Loaded(object sender, RoutedEventArgs e)
        {
            EasyTracker.GetTracker().SendView(this.GetType().Name);
        }
    }

    public class RatingListItem
    {
        public RatingListItem(string nick, string place, string rating)
        {
            Nick = nick;
            Place = place;
            Rating = rating;
        }

        public string Nick { get; set; }
        public string Place { get; set; }
        public string Rating { get; set; }
    }
}
