/*
 * A read-only, borderless, transparent RichTextBox that shows a string written in bracket tags.
 * Each new RichText value is escaped for XML and wrapped in a XAML Paragraph. Line breaks become
 * LineBreak elements, and the [b], [i], [u], [color], [img] and [url] tags become XAML elements
 * before XamlReader parses the result. If parsing fails, the error is sent to the analytics
 * tracker and the escaped text is loaded without any tag conversion. If that also fails, the box
 * is left empty.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Text.RegularExpressions;
using System.Windows.Markup;

namespace System.Windows.Controls
{
    public class RichTextViewer : RichTextBox
    {
        public RichTextViewer()
        {
            this.IsReadOnly = true;
            this.Background = new SolidColorBrush() { Opacity = 0 };
            this.BorderThickness = new Thickness(0);
        }

        /// <summary>
        /// Each change calls RichTextPropertyChanged, which rebuilds the control's blocks from the
        /// new string.
        /// </summary>
        public static readonly DependencyProperty RichTextProperty =
                                    DependencyProperty.Register("RichText", typeof(string), typeof(RichTextBox), new PropertyMetadata(RichTextPropertyChanged));

        public string RichText 
        {
            get { return (string)GetValue(RichTextProperty); }
            set { SetValue(RichTextProperty, value); }
        }

        public const string RichTextPropertyName = "RichText";

        private static void RichTextPropertyChanged(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            
            // A null value becomes an empty paragraph. '&' is escaped first so that the entities
            // added by the later replacements are not escaped again. For example, "a<b" becomes
            // "a&lt;b".
            string txt = ((string)dependencyPropertyChangedEventArgs.NewValue) ?? "";
            txt = txt.Replace("&", "&amp;");
            txt = txt.Replace("<", "&lt;");
            txt = txt.Replace(">", "&gt;");
            txt = txt.Replace("\"", "&quot;");
            string xaml = "<Paragraph xmlns=\"http://schemas.microsoft.com/winfx/2006/xaml/presentation\">" + txt + "</Paragraph>";
            // '\r' is removed first so that "\r\n" gives a single LineBreak.
            xaml = xaml.Replace("\r", "");
            xaml = xaml.Replace("\n", "<LineBreak/>");
            // Each match is non-greedy, so an opening tag pairs with the nearest closing tag.
            // Because newlines are already LineBreak elements, a match can span lines. For
            // example, "[b]Ann[/b], hi" becomes "<Bold>Ann</Bold>, hi". Tags without a match stay
            // as literal text.
            xaml = Regex.Replace(xaml, @"\[b\](.+?)\[/b\]", "<Bold>$1</Bold>", RegexOptions.IgnoreCase);
            xaml = Regex.Replace(xaml, @"\[i\](.+?)\[/i\]", "<Italic>$1</Italic>", RegexOptions.IgnoreCase);
            xaml = Regex.Replace(xaml, @"\[u\](.+?)\[/u\]", "<Underline>$1</Underline>", RegexOptions.IgnoreCase);
            // The colour value is put into the Foreground attribute as written. Text that XAML
            // cannot read sends parsing to the fallback below.
            xaml = Regex.Replace(xaml, @"\[color=(.+?)\](.+?)\[/color\]", "<Span Foreground=\"$1\">$2</Span>", RegexOptions.IgnoreCase);
            xaml = Regex.Replace(xaml, @"\[img\](.+?)\[/img\]", "<InlineUIContainer><Image Source=\"$1\" Stretch=\"None\" /></InlineUIContainer>", RegexOptions.IgnoreCase);
            xaml = Regex.Replace(xaml, @"\[img=(.+?)\]", "<InlineUIContainer><Image Source=\"$1\" Stretch=\"None\" /></InlineUIContainer>", RegexOptions.IgnoreCase);
            // Link targets get a custom URI scheme prefix. For [url=a]b[/url], the target becomes
            // the prefixed "a" and the shown text becomes "b".
            xaml = Regex.Replace(xaml, @"\[url\](.+?)\[/url\]", "<Hyperlink NavigateUri=\"brimerex-mafia:$1\">$1</Hyperlink>", RegexOptions.IgnoreCase);
            xaml = Regex.Replace(xaml, @"\[url=(.+?)\](.+?)\[/url\]", "<Hyperlink NavigateUri=\"brimerex-mafia:$1\">$2</Hyperlink>", RegexOptions.IgnoreCase);
            RichTextBox richbox = (RichTextBox)dependencyObject;
            richbox.Blocks.Clear();
            Paragraph p = null;
            try
            {
                // If the parsed root is not a Paragraph, the cast gives null and nothing is added.
                p = XamlReader.Load(xaml) as Paragraph;
            }
            catch (XamlParseException e)
            {
                GoogleAnalytics.EasyTracker.GetTracker().SendException(e.Message, false);
                try
                {
                    // The fallback uses the escaped text with no tag conversion and no newline
                    // handling, so the tags show as literal text.
                    p = XamlReader.Load("<Paragraph xmlns=\"http://schemas.microsoft.com/winfx/2006/xaml/presentation\">" + txt + "</Paragraph>") as Paragraph;
                }
                catch (XamlParseException)
                {
                }
            }
            if (p != null)
            {
                richbox.Blocks.Add(p);
            }
        }
    }
}
