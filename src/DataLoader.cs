using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Windows;
using System.Xml;
using System.Xml.Linq;
using Microsoft.Phone.Controls;
using Microsoft.Phone.Shell;

namespace Mafia
{
    // Loads an XML answer from the server: GET, or POST with the form fields given. Each start()
    // sends the request anew with the session that the kernel holds then.
    public class DataLoader
    {
        private const int RESULT_OK = 0;
        private const int RESULT_NETWORK_ERROR = 1;
        private const int RESULT_XML_ERROR = 2;

        private static ProgressIndicator progressIndicator;
        private static int loadersInProgress;

        private readonly string url;
        private readonly Dictionary<string, string> post;
        private bool withProgress;

        // Raised on the UI thread with RESULT_OK and the answer, or with an error result and null,
        // for the handlers subscribed for that start(); they are dropped then, so each runs once.
        public event Action<int, XDocument> OnFinish;

        public DataLoader(string url)
            : this(url, null)
        {
        }

        public DataLoader(string url, Dictionary<string, string> post)
        {
            this.url = url;
            this.post = post;
        }

        public static string getUserAgent()
        {
            Version version = new AssemblyName(typeof(DataLoader).Assembly.FullName).Version;
            return "Mafia/" + version + " (Windows Phone " + Environment.OSVersion.Version + ")";
        }

        public void showProgress()
        {
            withProgress = true;
        }

        public void start()
        {
            if (withProgress)
            {
                UIThread.Invoke(() => setProgress(1));
            }

            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(new Uri(withSession(url)));
            request.UserAgent = getUserAgent();
            // The phone would otherwise answer a repeated GET from its cache.
            request.Headers[HttpRequestHeader.IfModifiedSince] = DateTime.UtcNow.ToString("r");

            if (post == null)
            {
                request.Method = "GET";
                request.BeginGetResponse(onResponse, request);
                return;
            }

            request.Method = "POST";
            request.ContentType = "application/x-www-form-urlencoded";
            request.BeginGetRequestStream(ar =>
            {
                try
                {
                    using (StreamWriter writer = new StreamWriter(request.EndGetRequestStream(ar)))
                    {
                        writer.Write(string.Join("&", post.Select(field => HttpUtility.UrlEncode(field.Key) + "=" + HttpUtility.UrlEncode(field.Value ?? ""))));
                    }
                    request.BeginGetResponse(onResponse, request);
                }
                catch (WebException)
                {
                    finish(RESULT_NETWORK_ERROR, null);
                }
            }, null);
        }

        // The session goes in the query string as PHPSESSID, as the app's profile and feed links pass it.
        private static string withSession(string url)
        {
            string sid = Kernel.Instance.getSID();
            if (string.IsNullOrEmpty(sid))
            {
                return url;
            }
            string separator = !url.Contains("?") ? "?" : (url.EndsWith("?") || url.EndsWith("&")) ? "" : "&";
            return url + separator + "PHPSESSID=" + HttpUtility.UrlEncode(sid);
        }

        private void onResponse(IAsyncResult ar)
        {
            HttpWebRequest request = (HttpWebRequest)ar.AsyncState;
            try
            {
                using (WebResponse response = request.EndGetResponse(ar))
                using (Stream stream = response.GetResponseStream())
                {
                    finish(RESULT_OK, XDocument.Load(stream));
                }
            }
            catch (WebException)
            {
                finish(RESULT_NETWORK_ERROR, null);
            }
            catch (XmlException)
            {
                finish(RESULT_XML_ERROR, null);
            }
        }

        private void finish(int result, XDocument xDoc)
        {
            UIThread.Invoke(() =>
            {
                if (withProgress)
                {
                    setProgress(-1);
                }
                Action<int, XDocument> handlers = OnFinish;
                OnFinish = null;
                if (handlers != null)
                {
                    handlers(result, xDoc);
                }
            });
        }

        // Shows the system tray's progress indicator on the current page while any loader that
        // asked for it runs.
        private static void setProgress(int change)
        {
            loadersInProgress = Math.Max(0, loadersInProgress + change);
            if (progressIndicator == null)
            {
                progressIndicator = new ProgressIndicator() { IsIndeterminate = true };
            }
            PhoneApplicationFrame frame = Application.Current.RootVisual as PhoneApplicationFrame;
            if (frame != null && frame.Content is PhoneApplicationPage)
            {
                SystemTray.SetProgressIndicator((PhoneApplicationPage)frame.Content, progressIndicator);
            }
            progressIndicator.IsVisible = loadersInProgress > 0;
        }
    }
}
