/*
 * Displays one rule module as HTML in a browser control. On navigation it reads module and an
 * optional role from the query string and requests that module's text for the current room. On a
 * zero result, FixHtml replaces every character above 127 with a numeric entity, and the text is
 * then wrapped in a minimal html document.
 */
using System;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;
using System.Windows.Navigation;
using Microsoft.Phone.Controls;
using System.Xml.Linq;
using GoogleAnalytics;

namespace Mafia
{
    public partial class RulesView : PhoneApplicationPage
    {
        public RulesView()
        {
            InitializeComponent();
        }

        protected override void OnNavigatedTo(NavigationEventArgs e)
        {
            base.OnNavigatedTo(e);

            string role = "";
            // When role is absent, TryGetValue leaves it null, and IsNullOrEmpty then leaves the
            // role parameter out of the request.
            NavigationContext.QueryString.TryGetValue("role", out role);

            Kernel kernel = Kernel.Instance;

            string module = "";
            // Without a module parameter, no request is made and the page stays blank.
            if (NavigationContext.QueryString.TryGetValue("module", out module))
            {
                kernel.requestGet(true, "http://wap.chat.example/mfaq.php?module=" + module + "&rm=" + kernel.getRoomId() + (string.IsNullOrEmpty(role) ? "" : "&role=" + role), (int result, XDocument xDoc) => {
                    if (result == 0)
                    {
                        text.NavigateToString("<html><body>" + FixHtml(Utils.parseString(xDoc, "text")) + "</body></html>");
                    }
                });
            }

        }

        public string FixHtml(string HTML)
        {
            StringBuilder htmlFixed = new StringBuilder();
            char[] characters = HTML.ToCharArray();

            foreach (char @char in characters)
            {
                // If character is more than 127, convert to HTML Encoding
                if (Convert.ToInt32(@char) > 127)
                {
                    // Each UTF-16 char is encoded on its own: for example, 'я' (code 1103) becomes
                    // "&#1103;", while ASCII characters pass through unchanged.
                    htmlFixed.Append("&#" + Convert.ToInt32(@char) + ";");
                }
                // Else, just append the character as is 
                else
                {
                    htmlFixed.Append(@char);
                }
            }
            // return the resultant string
            return htmlFixed.ToString();
        }

        private void LayoutRoot_Loaded(object sender, RoutedEventArgs e)
        {
            EasyTracker.GetTracker().SendView(this.GetType().Name);
        }
    }
}
