/*
 * Lists the rule topics for the current room and opens the chosen one. The constructor binds
 * MyListBox to observableCollection and requests the topic list using the room id from Kernel.
 * Each item element becomes either a text row or a link row that carries its module name. Tapping
 * a link row navigates to RulesView with that module in the query string.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;
using Microsoft.Phone.Controls;
using System.Xml.Linq;
using System.Collections.ObjectModel;
using Mafia.RulesCommon;
using GoogleAnalytics;

namespace Mafia
{
    public partial class Rules : PhoneApplicationPage
    {
        private ObservableCollection<Mafia.RulesCommon.Data> observableCollection = new ObservableCollection<Data>();

        public Rules()
        {
            InitializeComponent();
            MyListBox.ItemsSource = observableCollection;

            var kernel = Kernel.Instance;
            kernel.requestGet(true, "http://wap.chat.example/mfaq.php?rm=" + kernel.getRoomId(), (int result, XDocument xDoc) => {
                if (result == 0)
                {
                    XElement list = xDoc.Element("data").Element("list");
                    foreach (XElement item in list.Elements("item"))
                    {
                        // Items whose type attribute is neither "link" nor "text", or is missing,
                        // are skipped.
                        switch ((string)item.Attribute("type"))
                        {
                            case "link":
                                // The element's text becomes the title, and its module attribute
                                // is the value that RulesView later receives.
                                observableCollection.Add(new Data(Data.TYPE_LINK, (string)item, (string)item.Attribute("module")));
                                break;
                            case "text":
                                observableCollection.Add(new Data(Data.TYPE_TEXT, (string)item, null));
                                break;
                        }
                    }
                }
            });
        }

        private void MyListBox_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            // If selected index is -1 (no selection) do nothing
            if (MyListBox.SelectedItem == null)
                return;

            // Clearing the selection below raises this handler again; that second call stops at
            // the null check above.
            Data itemData = (Data)MyListBox.SelectedItem;

            if (itemData.Type == Data.TYPE_LINK)
            {
                NavigationService.Navigate(new Uri("/RulesView.xaml?module=" + itemData.Module, UriKind.Relative));
            }
            // Cleared, so that the same rule can be tapped again on the way back.
            MyListBox.SelectedItem = null;
        }

        private void LayoutRoot_Loaded(object sender, RoutedEventArgs e)
        {
            EasyTracker.GetTracker().SendView(this.GetType().Name);
        }
    }
}
