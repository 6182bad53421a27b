/*
 * Helpers shared by the pages: Unix-time conversion, reading values from the server's XML answers,
 * the saved favourite smiles and input scopes. Every XML reader starts at the <data> root and
 * walks down by element name, so a missing document, root, element or attribute yields a default
 * instead of throwing. The parseString and parseInt overloads differ in reading an element's text
 * or an attribute, and in taking one name or a path.
 */
using System;
using System.Collections.Generic;
using System.IO.IsolatedStorage;
using System.Windows;
using System.Windows.Input;
using System.Xml.Linq;

namespace Mafia
{
    public static class Utils
    {
        private static readonly DateTime UnixEpoch = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);

        // Visible on the light theme: MainPage sets it, ChatMessage picks its icons by it.
        public static Visibility phoneThemeVisibility = Visibility.Collapsed;

        public static long GetCurrentUnixTime()
        {
            // The cast truncates fractions: 12.9 seconds past the epoch give 12.
            return (long)(DateTime.UtcNow - UnixEpoch).TotalSeconds;
        }

        public static DateTime ConvertFromUnixTimestamp(double timestamp)
        {
            // Takes seconds since 1970 UTC and returns the phone's local time.
            return UnixEpoch.AddSeconds(timestamp).ToLocalTime();
        }

        // The element of that name directly below <data>, or null.
        private static XElement element(XDocument xDoc, string name)
        {
            return element(xDoc, new string[] { name });
        }

        // The element at the end of the path below <data>, or null.
        private static XElement element(XDocument xDoc, string[] path)
        {
            // A null document or a root other than <data> gives null for any path; an empty path
            // returns the root itself.
            XElement current = xDoc == null ? null : xDoc.Element("data");
            foreach (string name in path)
            {
                if (current == null)
                {
                    return null;
                }
                current = current.Element(name);
            }
            return current;
        }

        private static string attribute(XElement xElement, string name)
        {
            return xElement == null ? null : (string)xElement.Attribute(name);
        }

        public static string parseString(XDocument xDoc, string element)
        {
            return parseString(xDoc, new string[] { element });
        }

        public static string parseString(XDocument xDoc, string element, string attribute, string defaultValue = "")
        {
            return Utils.attribute(Utils.element(xDoc, element), attribute) ?? defaultValue;
        }

        public static string parseString(XDocument xDoc, string[] path, string defaultValue = "")
        {
            // Casting an element gives all its descendant text, and a null element gives null,
            // which ?? turns into the default.
            return (string)Utils.element(xDoc, path) ?? defaultValue;
        }

        public static int parseInt(XDocument xDoc, string element, int defaultValue = 0)
        {
            return parseInt(xDoc, new string[] { element }, defaultValue);
        }

        public static int parseInt(XDocument xDoc, string element, string attribute, int defaultValue = 0)
        {
            return toInt(Utils.attribute(Utils.element(xDoc, element), attribute), defaultValue);
        }

        public static int parseInt(XDocument xDoc, string[] path, int defaultValue = 0)
        {
            return toInt((string)Utils.element(xDoc, path), defaultValue);
        }

        private static int toInt(string value, int defaultValue)
        {
            int result;
            // Text like "12abc" or beyond int's range gives the default; surrounding whitespace
            // and a sign are accepted.
            return int.TryParse(value, out result) ? result : defaultValue;
        }

        // The favourite smiles that the Smiles page saved: alt text to image URL.
        public static Dictionary<string, string> getSmiles()
        {
            Dictionary<string, string> smiles;
            // A missing key or a stored null gives a fresh empty dictionary that is not saved.
            if (IsolatedStorageSettings.ApplicationSettings.TryGetValue("smiles", out smiles) && smiles != null)
            {
                return smiles;
            }
            return new Dictionary<string, string>();
        }

        public static InputScope getInputScope(InputScopeNameValue nameValue)
        {
            InputScope scope = new InputScope();
            scope.Names.Add(new InputScopeName() { NameValue = nameValue });
            return scope;
        }
    }
}
