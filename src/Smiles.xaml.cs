/*
 * Lets the user pick favourite smiles from a server list. The constructor loads the current choice
 * through Utils.getSmiles, fetches the smile list, and fills grid with four columns of 60-pixel
 * bordered images. A tap toggles a smile in selectedSmiles and switches its accent background on
 * or off. The dictionary is written to the "smiles" setting and saved when the back key is
 * pressed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Microsoft.Phone.Controls;
using System.IO.IsolatedStorage;
using System.Xml.Linq;
using System.Windows.Media.Imaging;
using System.Windows.Input;
using GoogleAnalytics;

namespace Mafia
{
    public partial class Smiles : PhoneApplicationPage
    {
        // Dictionary where key is alt, value is url
        Dictionary<string,string> selectedSmiles;

        public Smiles()
        {
            InitializeComponent();
            // Keys are compared with each smile element's text, so the entries loaded here show up
            // highlighted.
            selectedSmiles = Utils.getSmiles();

            Kernel kernel = Kernel.Instance;
            kernel.requestGet(true, "http://wap.example/smiles.php", (int result, XDocument xDoc) => {
                if (result == 0)
                {
                    XElement smiles = xDoc.Element("data").Element("smiles");
                    int smilesCount = smiles.Elements("smile").Count();

                    // There is one 70-pixel row per four smiles, rounded up: 9 smiles give
                    // Math.Ceiling(2.25) = 3 rows.
                    for (int i = 0; i < Math.Ceiling((double)smilesCount / 4); i++)
                    {
                        RowDefinition row = new RowDefinition();
                        row.Height = new GridLength(70);
                        grid.RowDefinitions.Add(row);
                    }

                    // These hold the position of the next cell and advance after each smile is
                    // added.
                    int gridRow = 0;
                    int gridCol = 0;

                    foreach (XElement smile in smiles.Elements("smile"))
                    {
                        Image image = new Image()
                        {
                            Source = new BitmapImage(new Uri((string)smile.Attribute("url"), UriKind.Absolute)),
                            Width = 50,
                            Height = 50,
                            Stretch = System.Windows.Media.Stretch.None
                        };

                        Border border = new System.Windows.Controls.Border();

                        // The element's text is the key and its url attribute is the value; a
                        // smile that is already chosen starts with the accent background.
                        if (selectedSmiles.ContainsKey((string)smile))
                        {
                            border.Background = (SolidColorBrush)App.Current.Resources["PhoneAccentBrush"];
                        }
                

                        border.Width = 60;
                        border.Height = 60;
                        border.Child = image;
                        // A tap removes a chosen smile and clears its background to transparent,
                        // or adds the smile with its url and sets the accent brush.
                        border.AddHandler(UIElement.MouseLeftButtonUpEvent, new MouseButtonEventHandler((sender, e) =>
                        {
                            if (selectedSmiles.ContainsKey((string)smile))
                            {
                                selectedSmiles.Remove((string)smile);

                                border.Background = new SolidColorBrush(Colors.Transparent);
                            }
                            else
                            {
                                selectedSmiles.Add((string)smile, (string)smile.Attribute("url"));
                                border.Background = (SolidColorBrush)App.Current.Resources["PhoneAccentBrush"];
                            }
                        }), false);

                        Grid.SetRow(border, gridRow);
                        Grid.SetColumn(border, gridCol);

                        grid.Children.Add(border);

                        // Cells fill columns 0 to 3 and then wrap, so the fifth smile goes to row
                        // 1, column 0.
                        if (gridCol >= 3)
                        {
                            gridRow++;
                            gridCol = 0;
                        }
                        else
                        {
                            gridCol++;
                        }

                    }
                }
            });
        }

        protected override void OnBackKeyPress(System.ComponentModel.CancelEventArgs e)
        {
            // save smiles to settings
            IsolatedStorageSettings settings = IsolatedStorageSettings.ApplicationSettings;
            // The dictionary object is stored as the "smiles" value before saving.
            settings["smiles"] = selectedSmiles;
            settings.Save();

            base.OnBackKeyPress(e);
        }

        private void LayoutRoot_Loaded(object sender, RoutedEventArgs e)
        {
            EasyTracker.GetTracker().SendView(this.GetType().Name);
        }

    }
}
