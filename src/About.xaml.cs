/*
 * Shows the assembly's version and reports a page view to the analytics tracker, under the class
 * name, each time the layout loads.
 */
using System;
using System.Reflection;
using System.Windows;
using Microsoft.Phone.Controls;
using GoogleAnalytics;

namespace Mafia
{
    public partial class About : PhoneApplicationPage
    {
        public About()
        {
            InitializeComponent();
            version.Text = "Версия " + new AssemblyName(typeof(About).Assembly.FullName).Version;
        }

        private void LayoutRoot_Loaded(object sender, RoutedEventArgs e)
        {
            EasyTracker.GetTracker().SendView(this.GetType().Name);
        }
    }
}
