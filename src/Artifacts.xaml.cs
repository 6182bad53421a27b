/*
 * Lists the user's artifacts from the server, grouped under header rows, and activates the checked
 * ones. The constructor binds the list to one observable collection and starts load(); both load()
 * and the activate button hand the server's XML answer to show(), which rebuilds the collection
 * from scratch. Activated artifacts get their own row type, so only unactivated, checked rows are
 * sent.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Xml.Linq;
using Microsoft.Phone.Controls;
using Mafia.ArtifactsCommon;
using GoogleAnalytics;

namespace Mafia
{
    public partial class Artifacts : PhoneApplicationPage
    {
        private const string ArtifactsUrl = "http://wap.gamesite.example/artifacts.php";

        private ObservableCollection<Data> observableCollection = new ObservableCollection<Data>();

        public Artifacts()
        {
            InitializeComponent();
            artifactsList.ItemsSource = observableCollection;
            load();
        }

        // <data><artifacts><group title="…"><artifact id="…" count="…" activated="true">label</artifact>…</group>…</artifacts></data>
        private void load()
        {
            Kernel.Instance.requestGet(true, ArtifactsUrl, (int result, XDocument xDoc) => {
                // Any nonzero result leaves the list as it was.
                if (result == 0)
                {
                    show(xDoc);
                }
            });
        }

        private void show(XDocument xDoc)
        {
            observableCollection.Clear();
            XElement list = xDoc.Element("data").Element("artifacts");
            // Without <artifacts> the list stays empty, as it was already cleared.
            if (list == null)
            {
                return;
            }
            foreach (XElement group in list.Elements("group"))
            {
                observableCollection.Add(new Data(Data.TYPE_HEADER, null, (string)group.Attribute("title"), null));
                foreach (XElement item in group.Elements("artifact"))
                {
                    // Any activated value other than exactly "true", a missing one included, makes
                    // a checkbox row.
                    int type = (string)item.Attribute("activated") == "true" ? Data.TYPE_ACTIVATED : Data.TYPE_CHECKBOX;
                    // The element's whole text is the label; the count stays a string.
                    observableCollection.Add(new Data(type, (string)item.Attribute("id"), (string)item, (string)item.Attribute("count")));
                }
            }
        }

        // Sends the checked artifacts to the server and shows the list it answers with.
        private void activateButton_Click(object sender, RoutedEventArgs e)
        {
            List<string> selected = observableCollection.Where(item => item.Type == Data.TYPE_CHECKBOX && item.IsSelected).Select(item => item.Id).ToList();
            if (selected.Count == 0)
            {
                return;
            }

            Dictionary<string, string> post = new Dictionary<string, string>();
            // The ids go comma-joined in one field: ids 3 and 7 send activate=3,7.
            post.Add("activate", string.Join(",", selected));
            Kernel.Instance.requestPost(true, ArtifactsUrl, post, (int result, XDocument xDoc) => {
                if (result == 0)
                {
                    // A missing <error> element reads as "" and so takes the else branch, showing
                    // an empty message.
                    if (Utils.parseString(xDoc, "error", "code") == "0") // no error
                    {
                        show(xDoc);
                    }
                    else
                    {
                        MessageBox.Show(Utils.parseString(xDoc, "error"), "Мафия", MessageBoxButton.OK);
                    }
                }
            });
        }

        private void LayoutRoot_Loaded(object sender, RoutedEventArgs e)
        {
            EasyTracker.GetTracker().SendView(this.GetType().Name);
        }
    }
}
