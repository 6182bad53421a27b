/*
 * Drives the game's main phone page. It attaches handlers to the shared kernel's start, stop,
 * chat-clean and chat-refresh events, and turns the server's XML replies into chat list items, a
 * game module form, player and role info, a scene countdown and a room list. The kernel is started
 * on the first navigation here. Its start event then creates four dispatcher timers: scene
 * countdown every second, message queue every 0.7 s, feed count every 70 s and room list every 60
 * s. Its stop event stops them. The page sits on a canvas whose left offset snaps between 0, -420
 * and -840, and the application bar is shown only at -420.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using Microsoft.Phone.Controls;
using Microsoft.Phone.Shell;
using Mafia.Resources;
using System.Xml.Linq;
using GoogleAds;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Media.Imaging;
using System.Windows.Shapes;
using System.IO.IsolatedStorage;
using Windows.System;
using System.Net;
using Windows.Phone.Devices.Notification;
using System.Linq;
using System.Windows.Navigation;
using System.Windows.Threading;
using System.ComponentModel;
using System.Windows.Resources;
using System.Text;
using System.Text.RegularExpressions;

using Mafia;
using GoogleAnalytics;

namespace Mafia
{
    public partial class MainPage : PhoneApplicationPage
    {
        /// <summary>
        /// Pairs a control created for a module form field with that field's type and name. For
        /// radio fields it also holds the list of submitted values, which matches the picker's
        /// items by position, so the submit button can read every field back later.
        /// </summary>
        class ModuleViews
        {
            private string _type;
            private string _name;
            private Object _view;
            private Object _data;

            /// <summary>
            /// Stores all four parts as given. Data is read back only for radio fields, where it
            /// holds the list of values to submit.
            /// </summary>
            public ModuleViews(string type, string name, Object view, Object data)
            {
                _type = type;
                _name = name;
                _view = view;
                _data = data;
            }

            /// <summary>
            /// Used for input fields, which need no extra data, so getData returns null for them.
            /// </summary>
            public ModuleViews(string type, string name, Object view)
            {
                _type = type;
                _name = name;
                _view = view;
                _data = null;
            }

            public string getType()
            {
                return _type;
            }

            public string getName()
            {
                return _name;
            }

            public Object getView()
            {
                return _view;
            }

            public Object getData()
            {
                return _data;
            }
        }

        /// <summary>
        /// Static so other pages can set it. When it is true, the next navigation to this page
        /// terminates the application.
        /// </summary>
        public static bool mustExit;
        /// <summary>
        /// Lets OnNavigatedTo start the kernel only on the first navigation, not each time the user
        /// comes back to this page.
        /// </summary>
        private bool isFirstCall = true;
        private IsolatedStorageSettings isolatedStorageSettings;
        private Kernel kernel;
        private ObservableCollection<ChatMessage> messagesListItems = new ObservableCollection<ChatMessage>();
        /// <summary>
        /// The chat list's scroll bar, searched for when a message is inserted and kept once found.
        /// A value of 0 means the list is scrolled to the top.
        /// </summary>
        private ScrollBar longListSelectorScrollViewer = null;
        /// <summary>
        /// -99 differs from -98, the value a missing action id parses to, so the first mafia module
        /// refresh always rebuilds the module controls.
        /// </summary>
        private int lastActionId = -99;

        /// <summary>
        /// Local Unix time in seconds at which the scene timer ends, already corrected for the
        /// server clock and request delay. 0 means no timer is running.
        /// </summary>
        private long SceneTimerValue = 0;
        private string SceneTimerDescription;
        /// <summary>
        /// Id of the last timer element handled. A timer element with the same id is ignored, so
        /// the end time is computed once per timer. Because it starts at "-99", a first element
        /// with id "-99" changes nothing.
        /// </summary>
        private string previousSceneTimerId = "-99";
        private DispatcherTimer queueTimer;
        private DispatcherTimer sceneTimerTimer;
        private DispatcherTimer feedTimer;
        private DispatcherTimer whoWhereTimer;

        /// <summary>
        /// Left offset of the layout root when a drag starts, used to pick the snap target when the
        /// drag ends.
        /// </summary>
        private double initialPosition;
        /// <summary>
        /// Set on each chat refresh. "night" makes the countdown text white; any other value makes
        /// it black.
        /// </summary>
        private string timeOfDay = "";
        /// <summary>
        /// Set by MoveViewWindow and cleared when a drag starts. If a move is started during a
        /// drag, the drag's completion does no snapping of its own.
        /// </summary>
        private bool _viewMoved;
        // The taps on the alert icon and the role text that the last chat refresh set.
        private MouseButtonEventHandler alertHandler;
        private MouseButtonEventHandler roleHandler;

        public MainPage()
        {
            this.InitializeComponent();

            VisualStateManager.GoToState(this, "Normal", false);
            this.BuildLocalizedApplicationBar();

            // Reset on each page construction, so a flag left set earlier does not end the app on
            // the first navigation.
            MainPage.mustExit = false;

            isFirstCall = true;

            // The list is bound to the observable collection, so inserting into or clearing
            // messagesListItems updates the screen with no further calls.
            this.messagesList.ItemsSource = this.messagesListItems;

            Utils.phoneThemeVisibility = (Visibility)Application.Current.Resources["PhoneLightThemeVisibility"];

            this.isolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings;
            // Defaults are added only when a key is missing, so values the user has changed
            // elsewhere are kept. confirmExit is read in OnBackKeyPress and privateByDefault and
            // vibrate are kept here with it.
            if (!this.isolatedStorageSettings.Contains("confirmExit"))
            {
                this.isolatedStorageSettings.Add("confirmExit", true);
            }
            if (!this.isolatedStorageSettings.Contains("vibrate"))
            {
                this.isolatedStorageSettings.Add("vibrate", true);
            }
            if (!this.isolatedStorageSettings.Contains("privateByDefault"))
            {
                this.isolatedStorageSettings.Add("privateByDefault", true);
            }

            // One shared kernel; the handlers attached below run whenever it raises its events.
            this.kernel = Kernel.Instance;

            // Timers are created anew on each start event, so a stop followed by a start gives
            // fresh timers instead of restarting the old ones.
            this.kernel.OnStart += delegate
            {
                sceneTimerTimer = new DispatcherTimer();
                sceneTimerTimer.Interval = new TimeSpan(0, 0, 0, 0, 1000);
                sceneTimerTimer.Tick += new EventHandler(delegate(object sender, EventArgs e)
                {
                    // Counts down against the local clock once a second. Example: SceneTimerValue
                    // 5102 at current time 5004 leaves 98 seconds, shown as the description plus
                    // "1:38". With 600 or more seconds left, text and visibility stay as they
                    // were. At 0 or below the text is hidden.
                    if (SceneTimerValue > 0)
                    {
                        int SceneTimerCount = (int)(SceneTimerValue - Utils.GetCurrentUnixTime());
                        if (SceneTimerCount < 600)
                        {
                            if (SceneTimerCount <= 0)
                            {
                                timer.Visibility = Visibility.Collapsed;
                            }
                            else
                            {
                                timer.Foreground = (timeOfDay == "night") ? new SolidColorBrush(Color.FromArgb(255,255,255,255)) : new SolidColorBrush(Color.FromArgb(255,0,0,0));
                                int min = SceneTimerCount / 60;
                                // Seconds are padded to two digits, so 65 seconds reads "1:05".
                                timer.Text = SceneTimerDescription + min + ":" + Convert.ToString(SceneTimerCount - (min * 60)).PadLeft(2, '0');
                                timer.Visibility = Visibility.Visible;
                            }
                        }
                    }
                });
                sceneTimerTimer.Start();

                queueTimer = new DispatcherTimer();
                queueTimer.Interval = new TimeSpan(0, 0, 0, 0, 700);
                // Drains the kernel's message queue every 0.7 seconds. If any newly shown message
                // is addressed to the current user, it vibrates once for the whole tick, however
                // many such messages arrived.
                queueTimer.Tick += new EventHandler(delegate(object sender, EventArgs e)
                {
                    List<ChatMessage> q = kernel.getMessagesQueue();

                    Boolean vibrate = false;

                    while (q.Count > 0)
                    {
                        ChatMessage message = q[0];
                        if (message != null)
                        {
                            // The flag is set when a message with the same id is already listed,
                            // so duplicates are dropped. Otherwise index ends as the count of
                            // listed messages newer than this one.
                            bool insert = false;
                            int index = 0;
                            for (int i = 0; i < this.messagesListItems.Count; i++)
                            {
                                if (message.Id == this.messagesListItems[i].Id)
                                {
                                    insert = true;
                                    break;
                                }

                                // Keeps the list newest first by placing a message after every
                                // newer one. Example: listed times 50, 40, 30 and a new time 45
                                // give index 1, and the order becomes 50, 45, 40, 30.
                                if (message.Time < this.messagesListItems[i].Time)
                                {
                                    index++;
                                }
                            }
                            if (!insert)
                            {
                                this.messagesListItems.Insert(index, message);

                                // Searched lazily because the scroll bar only exists once the
                                // list's template is built. If it is not found, the search runs
                                // again on later inserts.
                                if (this.longListSelectorScrollViewer == null)
                                {
                                    this.longListSelectorScrollViewer = FindChildOfType<ScrollBar>(this.messagesList);
                                }

                                // Auto-scrolls only when the new message lands among the first 31
                                // rows and the list is already at the top, so a user reading older
                                // messages is not pulled away.
                                if (index <= 30)
                                {
                                    if (this.longListSelectorScrollViewer != null && this.longListSelectorScrollViewer.Value == 0)
                                    {
                                        this.messagesList.ScrollTo(message);
                                    }
                                }

                                // The user id is converted to a number to compare it with the
                                // message's recipient field.
                                if (message.To == Convert.ToInt64(kernel.getUserId()))
                                {
                                    vibrate = true;
                                }
                            }
                        }

                        // The head entry is removed after handling, null entries included, so the
                        // loop ends once the queue is empty.
                        q.RemoveAt(0);
                    }

                    if (vibrate)
                    {
                        VibrationDevice vibrationDevice = VibrationDevice.GetDefault();
                        vibrationDevice.Vibrate(TimeSpan.FromMilliseconds(300));
                    }
                });
                queueTimer.Start();

                EventHandler feedHandler = new EventHandler(delegate(object sender, EventArgs e)
                {
                    // Asks the site for the number of new feed entries. The feed button shows the
                    // count in parentheses when it is above zero, and the plain label when it is
                    // zero or missing. A non-zero result leaves the label unchanged.
                    this.kernel.requestGet(false, "http://wap.gamesite.example/index.php", delegate(int result, XDocument xDoc)
                    {
                        if (result != 0)
                        {
                            return;
                        }
                        int feeds = Utils.parseInt(xDoc, "feed", 0);
                        if (feeds > 0)
                        {
                            this.feed.Content = "Лента (" + feeds + ")";
                        }
                        else
                        {
                            this.feed.Content = "Лента";
                        }
                    });
                });

                feedTimer = new DispatcherTimer();
                feedTimer.Interval = new TimeSpan(0, 0, 0, 70, 0);
                feedTimer.Tick += feedHandler;
                feedTimer.Start();
                // Called directly once, so the count appears at start instead of after the first
                // 70-second interval.
                feedHandler(null, null);

                // Same pattern as the feed: one room list load now, then a reload every 60
                // seconds.
                this.refreshWhoWhere();
                whoWhereTimer = new DispatcherTimer();
                whoWhereTimer.Interval = new TimeSpan(0, 0, 0, 60, 0);
                whoWhereTimer.Tick += new EventHandler(delegate(object sender, EventArgs e)
                {
                    this.refreshWhoWhere();
                });
                whoWhereTimer.Start();
            };

            this.kernel.OnStop += delegate
            {
                // Each timer is stopped only if it exists and is running, so a stop event before
                // any start event finds null timers and skips them.
                if (sceneTimerTimer != null && sceneTimerTimer.IsEnabled)
                {
                    sceneTimerTimer.Stop();
                }
                if (queueTimer != null && queueTimer.IsEnabled)
                {
                    queueTimer.Stop();
                }
                if (feedTimer != null && feedTimer.IsEnabled)
                {
                    feedTimer.Stop();
                }
                if (whoWhereTimer != null && whoWhereTimer.IsEnabled)
                {
                    whoWhereTimer.Stop();
                }
            };

            this.kernel.OnChatCleaned += delegate
            {
                // Empties the chat list and reloads the header. The avatar falls back to a bundled
                // placeholder when the kernel has no avatar address. Position, rating, points and
                // cash come from a statistics request and are each empty when their element is
                // missing.
                this.messagesListItems.Clear();

                this.nick.Text = this.kernel.getUserNick();

                if (string.IsNullOrEmpty(this.kernel.getUserAvatar()))
                {
                    this.avatar.Source = new BitmapImage(new System.Uri("Assets/no_avatar.png", UriKind.Relative));
                }
                else
                {
                    this.avatar.Source = new BitmapImage(new System.Uri(this.kernel.getUserAvatar(), UriKind.Absolute));
                }

                this.kernel.requestGet(false, "http://wap.chat.gamesite.example/mafiastat.php", delegate(int result, XDocument xDoc)
                {
                    if (result == 0)
                    {
                        this.position.Text = Utils.parseString(xDoc, "my", "position", "");
                        this.rating.Text = Utils.parseString(xDoc, "my", "rating", "");
                        this.points.Text = Utils.parseString(xDoc, "my", "points", "");
                        this.cash.Text = Utils.parseString(xDoc, "my", "cash", "");
                    }
                });
            };

            // Applies one chat reply to the page. queryStartTime is the local time the request was
            // sent and is used only to correct the scene timer for delay. users maps user ids to
            // names for the player list.
            this.kernel.OnChatRefresh += delegate(XDocument xDoc, Dictionary<string, string> users, Dictionary<string, string> avatars, long queryStartTime)
            {
                int newLetters = Utils.parseInt(xDoc, "letters", "new", 0);
                // Button 0 is the messages button, because BuildLocalizedApplicationBar adds it
                // first. Its icon and label show the count of new letters when there is one.
                ApplicationBarIconButton messagesButton = (ApplicationBarIconButton)this.ApplicationBar.Buttons[0];
                if (newLetters > 0)
                {
                    messagesButton.IconUri = new Uri("/Assets/messages_new.png", UriKind.Relative);
                    messagesButton.Text = AppResources.AppBarButtonMessages + " (" + newLetters + ")";
                }
                else
                {
                    messagesButton.IconUri = new Uri("/Assets/messages.png", UriKind.Relative);
                    messagesButton.Text = AppResources.AppBarButtonMessages;
                }

                // Sets a vertical gradient for "night" and for "day", and a plain light blue for
                // any other or missing value.
                timeOfDay = Utils.parseString(xDoc, new string[] { "module", "timeofday" });
                if (timeOfDay == "night")
                {
                    GradientStopCollection myGradientStopCollection = new GradientStopCollection();
                    myGradientStopCollection.Add(
                        new GradientStop()
                        {
                            Color = Color.FromArgb(255, 12, 27, 61),
                            Offset = 0.0
                        }
                    );
                    myGradientStopCollection.Add(
                        new GradientStop()
                        {
                            Color = Color.FromArgb(255, 23, 90, 149),
                            Offset = 1.0
                        }
                    );
                    this.mainPage.Background = new LinearGradientBrush(myGradientStopCollection, 90);
                }
                else if (timeOfDay == "day")
                {
                    GradientStopCollection myGradientStopCollection = new GradientStopCollection();
                    myGradientStopCollection.Add(
                        new GradientStop()
                        {
                            Color = Color.FromArgb(255, 137, 198, 232),
                            Offset = 0.0
                        }
                    );
                    myGradientStopCollection.Add(
                        new GradientStop()
                        {
                            Color = Color.FromArgb(255, 227, 241, 250),
                            Offset = 1.0
                        }
                    );
                    this.mainPage.Background = new LinearGradientBrush(myGradientStopCollection, 90);
                }
                else
                {
                    this.mainPage.Background = new SolidColorBrush(Color.FromArgb(255, 222, 232, 245));
                }

                this.room.Text = Utils.parseString(xDoc, "room", "name", "");

                string punish = Utils.parseString(xDoc, "punish");
                if (string.IsNullOrEmpty(punish))
                {
                    this.warningMessage.Visibility = System.Windows.Visibility.Collapsed;
                }
                else
                {
                    this.warningMessage.Text = punish;
                    this.warningMessage.Visibility = System.Windows.Visibility.Visible;
                }

                // The previous tap handler is removed before a new one is added, so a tap only
                // runs the handler for the latest alert list. With no alerts, the old handler is
                // removed and the icon is hidden.
                if (alertHandler != null)
                {
                    this.alertImage.RemoveHandler(Image.MouseLeftButtonUpEvent, alertHandler);
                }
                XElement alerts = xDoc.Element("data").Element("alerts");
                if (alerts == null || !alerts.HasElements)
                {
                    this.alertImage.Visibility = System.Windows.Visibility.Collapsed;
                }
                else
                {
                    this.alertImage.AddHandler(Image.MouseLeftButtonUpEvent, alertHandler = delegate(object sender, MouseButtonEventArgs e)
                    {
                        string message = "";
                        foreach (XElement item in alerts.Elements("alert"))
                        {
                            // Each alert's link tags are replaced by their inner text. Alerts are
                            // joined with newlines, and the last newline is dropped before the
                            // text is shown in a rich text box.
                            message += Regex.Replace((string)item, "<a href=\"([^\"]+)\">(.+)</a>", "$2");
                            message += "\n";
                        }
                        message = message.Substring(0, message.Length - 1);

                        RichTextViewer RTV = new RichTextViewer();
                        RTV.RichText = message;

                        CustomMessageBox messageBox = new CustomMessageBox()
                        {
                            Content = RTV,
                            IsFullScreen = false
                        };
                        messageBox.Show();
                    }, false);
                    this.alertImage.Visibility = System.Windows.Visibility.Visible;
                }

                // A missing element in the module part of the reply raises NullReferenceException.
                // That ends this part of the update and leaves whatever was already applied in
                // place.
                try
                {
                    XElement module = xDoc.Element("data").Element("module");
                    string moduleName = (string)module.Attribute("name");

                    // Only modules whose name starts with "mafia" are drawn; for other modules the
                    // module panel is left as it is.
                    if (moduleName.StartsWith("mafia"))
                    {
                        // A missing action id reads as -98. When the id differs from lastActionId
                        // the form is rebuilt. When it is the same, links, texts, pickers and
                        // inputs stay in place with what the user has chosen or typed.
                        int actionId = Utils.parseInt(xDoc, new string[] { "module", "action-id" }, -98);

                        if (actionId != this.lastActionId)
                        {
                            this.moduleBlock.Children.Clear();

                            // Setting the height to 0 and then back to NaN (auto) makes the
                            // emptied panel shrink, then size itself again to its new content.
                            this.moduleBlock.Height = 0;
                            this.moduleBlock.Height = Double.NaN;
                        }

                        string submit = "Ok!";
                        List<ModuleViews> views = new List<ModuleViews>();

                        // Both blocks are hidden and the kernel's bad flag is cleared on every
                        // refresh. They are shown or set again below only if the reply still holds
                        // gamers or role elements.
                        this.roleBlock.Visibility = System.Windows.Visibility.Collapsed;
                        this.inGameBlock.Visibility = System.Windows.Visibility.Collapsed;

                        this.kernel.setBad(false);

                        // Elements are handled in document order, so form controls appear in the
                        // panel in the order the server lists them.
                        foreach (XElement element2 in module.Elements())
                        {
                            if (element2.Name == "link")
                            {
                                if (actionId != this.lastActionId)
                                {
                                    Button LinkButton = new Button();
                                    LinkButton.Content = element2.Value;
                                    LinkButton.Click += delegate(Object sender, RoutedEventArgs e)
                                    {
                                        // A link to the chat page gets a startId parameter with
                                        // the last message id, after a "?" or "&" separator unless
                                        // the address already ends in one. Example: an address
                                        // ending "?rm=5" becomes "?rm=5&startId=120&" when the
                                        // last id is 120.
                                        string href = (string)element2.Attribute("href");
                                        if (href.StartsWith("http://wap.chat.gamesite.example/chat.php"))
                                        {
                                            if (!href.EndsWith("?") && !href.EndsWith("&"))
                                            {
                                                if (href.Contains("?"))
                                                {
                                                    href += "&";
                                                }
                                                else
                                                {
                                                    href += "?";
                                                }
                                            }
                                            href += "startId=" + kernel.getLastMessageId() + "&";
                                        }
                                        kernel.refreshChat(true, href);
                                    };
                                    this.moduleBlock.Children.Add(LinkButton);
                                }
                            }
                            else if (element2.Name == "text")
                            {
                                if (actionId != this.lastActionId)
                                {
                                    TextBlock Text = new TextBlock();
                                    Text.Text = element2.Value;
                                    Text.TextWrapping = TextWrapping.Wrap;
                                    this.moduleBlock.Children.Add(Text);
                                }
                            }
                            else if (element2.Name == "submit")
                            {
                                // The submit element only supplies the submit button's label,
                                // which defaults to "Ok!". It is read on every refresh but used
                                // only when the form is rebuilt.
                                submit = element2.Value;
                            }
                            else if (element2.Name == "radio")
                            {
                                if (actionId != this.lastActionId)
                                {
                                    // Items holds the texts shown and Values the values submitted,
                                    // in the same order, so the picker's SelectedIndex finds the
                                    // matching value at submit time.
                                    List<string> Items = new List<string>();
                                    List<string> Values = new List<string>();
                                    foreach (XElement item2 in element2.Elements("item"))
                                    {
                                        Items.Add((string)item2);
                                        Values.Add((string)item2.Attribute("value"));
                                    }
                                    ListPicker ListPicker = new ListPicker();
                                    ListPicker.ItemsSource = Items;
                                    this.moduleBlock.Children.Add(ListPicker);
                                    views.Add(new ModuleViews(element2.Name.LocalName, (string)element2.Attribute("name"), ListPicker, Values));
                                }
                            }
                            else if (element2.Name == "input")
                            {
                                if (actionId != this.lastActionId)
                                {
                                    TextBox Input = new TextBox();
                                    // Input fields get the numeric keyboard and are read back as
                                    // raw text at submit time.
                                    Input.InputScope = Utils.getInputScope(InputScopeNameValue.Number);
                                    this.moduleBlock.Children.Add(Input);
                                    views.Add(new ModuleViews(element2.Name.LocalName, (string)element2.Attribute("name"), Input));
                                }
                            }
                            else if (element2.Name == "gamers")
                            {
                                // The player list is rebuilt on every refresh, unlike the form
                                // controls. Each name is looked up in users by uid and opens that
                                // user's info page when tapped. A role, when given, appears under
                                // the name in smaller italic text.
                                this.inGameBlock.Visibility = System.Windows.Visibility.Visible;

                                this.inGameList.Children.Clear();
                                foreach (XElement item3 in element2.Elements("gamer"))
                                {
                                    TextBlock userName = new TextBlock();
                                    userName.Text = users[(string)item3.Attribute("uid")];
                                    userName.FontSize = 24;
                                    userName.Margin = new Thickness(45, 0, 0, 0);
                                    userName.AddHandler(TextBlock.MouseLeftButtonUpEvent, new MouseButtonEventHandler(delegate(object sender, MouseButtonEventArgs e)
                                    {
                                        NavigationService.Navigate(new System.Uri("/UserInfo.xaml?uid=" + (string)item3.Attribute("uid"), System.UriKind.Relative));
                                    }), false);
                                    this.inGameList.Children.Add(userName);

                                    string role = (string)item3.Attribute("role");
                                    if (!string.IsNullOrEmpty(role))
                                    {
                                        TextBlock roleText = new TextBlock();
                                        roleText.Text = role;
                                        roleText.FontSize = 14;
                                        roleText.FontStyle = FontStyles.Italic;
                                        roleText.Margin = new Thickness(60, 0, 0, 0);
                                        this.inGameList.Children.Add(roleText);
                                    }
                                }
                            }
                            else if (element2.Name == "role")
                            {
                                // Shows the role text and sets the kernel's bad flag from the
                                // "bad" attribute; only the exact string "true" counts. When the
                                // role has an id, tapping the text opens the rules page for this
                                // module and role. The old handler is removed first, so a tap
                                // opens one page.
                                this.roleBlock.Visibility = System.Windows.Visibility.Visible;
                                this.role.Text = (string)element2;
                                this.kernel.setBad((string)element2.Attribute("bad") == "true");
                                string rId = (string)element2.Attribute("id");
                                if (roleHandler != null)
                                {
                                    this.role.RemoveHandler(TextBlock.MouseLeftButtonUpEvent, roleHandler);
                                }
                                if (rId != null)
                                {
                                    this.role.AddHandler(TextBlock.MouseLeftButtonUpEvent, roleHandler = new MouseButtonEventHandler(delegate(object sender, MouseButtonEventArgs e)
                                    {
                                        NavigationService.Navigate(new System.Uri("/RulesView.xaml?module=" + moduleName + "&role=" + rId, System.UriKind.Relative));
                                    }), false);
                                }
                            }
                            else if (element2.Name == "timer")
                            {
                                // A new timer id turns the server's end time into a local end
                                // time. Example: end 1000, server now 900, request sent at local
                                // 5000 and handled at 5004. Half the round trip is 2, so 1000 -
                                // 902 = 98 seconds remain and SceneTimerValue becomes 5102.
                                string SceneTimerID = (string)element2.Attribute("id");
                                if (SceneTimerID != previousSceneTimerId)
                                {
                                    previousSceneTimerId = SceneTimerID;
                                    long SceneTimerEnds = Convert.ToInt64((string)element2.Attribute("time"));
                                    long SceneTimerResponse = Utils.GetCurrentUnixTime();

                                    // Id "-99" hides the countdown and sets the value to 0, which
                                    // makes the tick handler stop updating it.
                                    if (SceneTimerID == "-99")
                                    {
                                        timer.Visibility = System.Windows.Visibility.Collapsed;
                                        SceneTimerValue = 0;
                                    }
                                    else
                                    {
                                        SceneTimerDescription = (string)element2.Attribute("description");
                                        long SceneTimerNow = Convert.ToInt64((string)element2.Attribute("now"));
                                        SceneTimerValue = SceneTimerEnds - (SceneTimerNow + ((SceneTimerResponse - queryStartTime) / 2)) + SceneTimerResponse;
                                    }
                                }
                            }
                        }

                        // The submit button is added only to a rebuilt form with at least one
                        // picker or input. Its handler keeps that rebuild's views list, which is
                        // what it reads until the next rebuild.
                        if (views.Count() > 0 && actionId != this.lastActionId)
                        {
                            Button SubmitButton = new Button();
                            SubmitButton.Content = submit;
                            SubmitButton.Click += delegate(Object sender, RoutedEventArgs e)
                            {
                                // Builds url-encoded name=value pairs, each followed by "&". A
                                // picker whose selected item had no value attribute adds nothing.
                                // Example: radio "target" set to "7" and input "sum" holding "10"
                                // give "target=7&sum=10&".
                                StringBuilder parameters = new StringBuilder();
                                for (int i = 0; i < views.Count(); i++)
                                {
                                    if (views[i].getType() == "radio")
                                    {
                                        List<string> selectedValues = (List<string>)views[i].getData();
                                        ListPicker listPicker = (ListPicker)views[i].getView();
                                        if (selectedValues[listPicker.SelectedIndex] != null)
                                        {
                                            parameters.AppendFormat("{0}={1}&", HttpUtility.UrlEncode(views[i].getName()), HttpUtility.UrlEncode(selectedValues[listPicker.SelectedIndex]));
                                        }
                                    }
                                    else if (views[i].getType() == "input")
                                    {
                                        TextBox input = (TextBox)views[i].getView();
                                        parameters.AppendFormat("{0}={1}&", HttpUtility.UrlEncode(views[i].getName()), HttpUtility.UrlEncode(input.Text));
                                    }
                                }
                                // The answer goes to the chat page for the current room, starting
                                // after the last message id, through the kernel's refreshChat.
                                kernel.refreshChat(true, "http://wap.chat.gamesite.example/chat.php?rm=" + kernel.getRoomId() + "&startId=" + kernel.getLastMessageId() + "&" + parameters.ToString());
                            };
                            this.moduleBlock.Children.Add(SubmitButton);
                        }

                        // Stored last, so the next refresh with the same id keeps the controls
                        // built here.
                        this.lastActionId = actionId;
                    }
                }
                catch (NullReferenceException)
                {
                }
            };

            this.kernel.OnAuthenticationNeeded += delegate
            {
                // When the kernel reports that a login is needed, the user is sent to the
                // authorization page.
                this.NavigationService.Navigate(new System.Uri("/Authorization.xaml", System.UriKind.Relative));
            };

            // One handler serves both the avatar and the nick; tapping either opens the current
            // user's info page.
            MouseButtonEventHandler showProfile = new MouseButtonEventHandler(delegate(object sender, MouseButtonEventArgs e)
            {
                this.NavigationService.Navigate(new System.Uri("/UserInfo.xaml?uid=" + this.kernel.getUserId(), System.UriKind.Relative));
            });
            this.avatar.AddHandler(Image.MouseLeftButtonUpEvent, showProfile, false);
            this.nick.AddHandler(TextBlock.MouseLeftButtonUpEvent, showProfile, false);

            this.artifacts.Click += delegate(object sender, RoutedEventArgs e)
            {
                this.NavigationService.Navigate(new System.Uri("/Artifacts.xaml", System.UriKind.Relative));
            };

            this.feed.Click += delegate(object sender, RoutedEventArgs e)
            {
                // The feed page opens in the external browser, with the kernel's session id passed
                // as PHPSESSID.
                Launcher.LaunchUriAsync(new Uri("http://wap.gamesite.example/lenta.php?PHPSESSID=" + this.kernel.getSID()));
            };

            this.ratingButton.Click += delegate(object sender, RoutedEventArgs e)
            {
                this.NavigationService.Navigate(new System.Uri("/Rating.xaml", System.UriKind.Relative));
            };

            this.rules.Click += delegate(object sender, RoutedEventArgs e)
            {
                this.NavigationService.Navigate(new System.Uri("/Rules.xaml", System.UriKind.Relative));
            };

            this.settings.Click += delegate(object sender, RoutedEventArgs e)
            {
                this.NavigationService.Navigate(new System.Uri("/Settings.xaml", System.UriKind.Relative));
            };

            this.about.Click += delegate(object sender, RoutedEventArgs e)
            {
                this.NavigationService.Navigate(new System.Uri("/About.xaml", System.UriKind.Relative));
            };

            this.quit.Click += delegate(object sender, RoutedEventArgs e)
            {
                // After the user confirms, the stored uid and password are cleared and saved
                // before the kernel is stopped, so the next login needs fresh credentials.
                if (MessageBox.Show("Вы действительно хотите сменить аккаунт? Вам потребуется ввести логин и пароль.", "Мафия", MessageBoxButton.OKCancel) == MessageBoxResult.OK)
                {
                    this.isolatedStorageSettings["uid"] = "";
                    this.isolatedStorageSettings["password"] = "";
                    this.isolatedStorageSettings.Save();
                    this.kernel.stop();
                }
            };

            // The stored value is the Unix time until which ads stay hidden. When the key is
            // absent it reads as 0, so the ad is shown.
            long advertisiment = this.isolatedStorageSettings.Contains("advertisiment") ? (long)this.isolatedStorageSettings["advertisiment"] : 0;
            if (Utils.GetCurrentUnixTime() > advertisiment)
            {
                this.adBlock.Visibility = System.Windows.Visibility.Visible;

                // Analytics events record each ad view, each received ad, each error with its
                // code, and each click.
                EasyTracker.GetTracker().SendEvent("advertisiment", "ad_viewed", "Ad viewed", 0);

                AdView ad = new GoogleAds.AdView()
                {
                    Format = AdFormats.SmartBanner,
                    AdUnitID = "YOUR_AD_UNIT_ID"
                };
                ad.ReceivedAd += new EventHandler<GoogleAds.AdEventArgs>(delegate(Object sender, GoogleAds.AdEventArgs e)
                {
                    EasyTracker.GetTracker().SendEvent("advertisiment", "ad_receieved", "Ad received", 0);
                });
                ad.FailedToReceiveAd += new EventHandler<GoogleAds.AdErrorEventArgs>(delegate(object sender, GoogleAds.AdErrorEventArgs errorCode)
                {
                    EasyTracker.GetTracker().SendEvent("advertisiment", "ad_error_" + errorCode.ErrorCode, "Ad error " + errorCode.ErrorCode, 0);
                });
                // Following an ad hides the banner and stores a time 2 * 24 * 60 * 60 = 172800
                // seconds (two days) ahead. Page constructions before that time skip the ad.
                ad.LeavingApplication += new EventHandler<GoogleAds.AdEventArgs>(delegate(Object sender, GoogleAds.AdEventArgs e)
                {
                    this.adBlock.Visibility = System.Windows.Visibility.Collapsed;
                    EasyTracker.GetTracker().SendEvent("advertisiment", "ad_clicked", "Ad clicked", 0);
                    this.isolatedStorageSettings["advertisiment"] = Utils.GetCurrentUnixTime() + (2 * 24 * 60 * 60);
                    this.isolatedStorageSettings.Save();
                });
                this.adBlock.Children.Add(ad);


                AdRequest adRequest = new AdRequest();
                adRequest.ForceTesting = false;
                ad.LoadAd(adRequest);
            }
            else
            {
                this.adBlock.Visibility = System.Windows.Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Loads the who-is-where list and rebuilds the room panel from it. A non-zero result
        /// returns before the panel is cleared, so the previous list stays.
        /// </summary>
        private void refreshWhoWhere()
        {
            this.kernel.requestGet(false, "http://wap.gamesite.example/whowhere.php?section=2", delegate(int result, XDocument xDoc)
            {
                if (result != 0)
                {
                    return;
                }
                this.roomsListBlock.Children.Clear();

                XElement rooms = xDoc.Element("data").Element("rooms");
                foreach (XElement room in rooms.Elements("room"))
                {
                    List<Run> users = new List<Run>();

                    // Only rooms whose module starts with "mafia" are listed. Each user is styled
                    // by the first check that matches: friends bold, then the current user red,
                    // then bookmarked users blue, and everyone else plain.
                    if (((string)room.Attribute("module")).StartsWith("mafia"))
                    {
                        if (room.HasElements)
                        {
                            foreach (XElement user in room.Elements("user"))
                            {
                                if ((string)user.Attribute("friend") == "true")
                                {
                                    users.Add(new Run()
                                    {
                                        Text = (string)user,
                                        FontWeight = FontWeights.Bold
                                    });
                                }
                                else if ((string)user.Attribute("id") == this.kernel.getUserId())
                                {
                                    users.Add(new Run()
                                    {
                                        Text = (string)user,
                                        Foreground = new SolidColorBrush(Colors.Red)
                                    });
                                }
                                else if ((string)user.Attribute("bookmark") == "true")
                                {
                                    users.Add(new Run()
                                    {
                                        Text = (string)user,
                                        Foreground = new SolidColorBrush(Colors.Blue)
                                    });
                                }
                                else
                                {
                                    users.Add(new Run()
                                    {
                                        Text = (string)user
                                    });
                                }
                            }
                        }

                        // Tapping a room title or its user list changes room only when it is not
                        // the current room. It then calls OpenClose_Right, which from the -840
                        // position slides the view back to -420.
                        MouseButtonEventHandler showRoom = new MouseButtonEventHandler(delegate(object sender, MouseButtonEventArgs e)
                        {
                            if ((string)room.Attribute("id") != kernel.getRoomId())
                            {
                                kernel.changeRoom((string)room.Attribute("id"));
                            }
                            OpenClose_Right(null, null);
                        });

                        StackPanel RoomTitle = new StackPanel();
                        RoomTitle.Orientation = Orientation.Horizontal;
                        RoomTitle.Margin = new Thickness(15, 0, 0, 0);
                        RoomTitle.AddHandler(StackPanel.MouseLeftButtonUpEvent, showRoom, false);
                        
                        Image alert = new Image();
                        alert.Source = new BitmapImage(new System.Uri("Assets/moder_alert.png", UriKind.RelativeOrAbsolute));
                        alert.Stretch = Stretch.Uniform;
                        alert.Width = 30;
                        alert.Height = 30;
                        alert.Margin = new Thickness(7);
                        alert.Visibility = (string)room.Attribute("alert") == "true" ? Visibility.Visible : Visibility.Collapsed;
                        RoomTitle.Children.Add(alert);
                        
                        TextBlock roomName = new TextBlock();
                        roomName.FontSize = 24;
                        roomName.VerticalAlignment = System.Windows.VerticalAlignment.Center;
                        // The number in parentheses is the count of user elements in the room. A
                        // "reg" attribute of "true" colors the room name red.
                        roomName.Text = (string)room.Attribute("name") + " (" + users.Count() + ")";
                        if ((string)room.Attribute("reg") == "true")
                        {
                            roomName.Foreground = new SolidColorBrush(Colors.Red);
                        }
                        RoomTitle.Children.Add(roomName);
                        
                        this.roomsListBlock.Children.Add(RoomTitle);

                        TextBlock usersList = new TextBlock();
                        usersList.Margin = new Thickness(15);
                        usersList.TextWrapping = TextWrapping.Wrap;
                        usersList.AddHandler(TextBlock.MouseLeftButtonUpEvent, showRoom, false);
                        // Names are separated by ", ", with none after the last.
                        for (int i = 0; i < users.Count(); i++ )
                        {
                            usersList.Inlines.Add(users[i]);

                            if (i < users.Count() - 1)
                            {
                                usersList.Inlines.Add(", ");
                            }
                        }
                        this.roomsListBlock.Children.Add(usersList);
                    }
                }
            });
        }

        /// <summary>
        /// Breadth-first search of the visual tree for the first element of type T. Each element's
        /// children are checked from last to first. Returns null when no such element exists, for
        /// example before the control's template has been applied.
        /// </summary>
        private static T FindChildOfType<T>(DependencyObject root) where T : class
        {
            var queue = new Queue<DependencyObject>();
            queue.Enqueue(root);
            while (queue.Count > 0)
            {
                var current = queue.Dequeue();
                for (int i = VisualTreeHelper.GetChildrenCount(current) - 1; 0 <= i; i--)
                {
                    var child = VisualTreeHelper.GetChild(current, i);
                    var typedChild = child as T;
                    if (typedChild != null)
                    {
                        return typedChild;
                    }
                    queue.Enqueue(child);
                }
            }
            return null;
        }

        protected override void OnNavigatedTo(NavigationEventArgs e)
        {
            base.OnNavigatedTo(e);

            // Starts the kernel once; its start event sets up the timers in the constructor.
            if (this.isFirstCall)
            {
                this.isFirstCall = false;
                this.kernel.start();
            }

            // Checked on every navigation here, so another page can end the app by setting
            // mustExit and returning to this page.
            if (MainPage.mustExit)
            {
                Application.Current.Terminate();
            }
        }

        protected override void OnBackKeyPress(CancelEventArgs e)
        {
            // With confirmExit off, the kernel stops and the app terminates at once. Otherwise
            // that happens only after the user confirms, and cancelling the event keeps the page
            // open.
            if ((bool)this.isolatedStorageSettings["confirmExit"] == false || MessageBox.Show("Выйти?", "Мафия", MessageBoxButton.OKCancel) == MessageBoxResult.OK)
            {
                this.kernel.stop();
                Application.Current.Terminate();
            }
            else
            {
                e.Cancel = true;
            }

            base.OnBackKeyPress(e);
        }

        /// <summary>
        /// Toggles the left panel. From near 0 (above -100) the view slides to the middle position
        /// -420; from anywhere else it slides back to 0. MoveViewWindow sets the application bar's
        /// visibility from the target either way.
        /// </summary>
        void OpenClose_Left(object sender, RoutedEventArgs e)
        {
            double l = Canvas.GetLeft(LayoutRoot);

            if (l > -100)
            {
                this.ApplicationBar.IsVisible = true;
                MoveViewWindow(-420);
            }
            else
            {
                this.ApplicationBar.IsVisible = false;
                MoveViewWindow(0);
            }
        }

        /// <summary>
        /// Toggles the right panel. Above -520 the view slides to -840; otherwise it slides back to
        /// -420.
        /// </summary>
        void OpenClose_Right(object sender, RoutedEventArgs e)
        {
            double l = Canvas.GetLeft(LayoutRoot);

            if (l > -520)
            {
                this.ApplicationBar.IsVisible = false;
                MoveViewWindow(-840);
            }
            else
            {
                this.ApplicationBar.IsVisible = true;
                MoveViewWindow(-420);
            }
        }

        /// <summary>
        /// Animates the layout root's left offset to the target and shows the application bar only
        /// for -420. SkipToFill ends any running move at its final value before the target changes
        /// and the animation restarts. Setting _viewMoved stops a drag in progress from snapping
        /// after this move.
        /// </summary>
        void MoveViewWindow(double left)
        {
            _viewMoved = true;

            if (left == -420)
            {
                this.ApplicationBar.IsVisible = true;
            }
            else
            {
                this.ApplicationBar.IsVisible = false;
            }

            ((Storyboard)canvas.Resources["moveAnimation"]).SkipToFill();
            ((DoubleAnimation)((Storyboard)canvas.Resources["moveAnimation"]).Children[0]).To = left;
            ((Storyboard)canvas.Resources["moveAnimation"]).Begin();
        }



        /// <summary>
        /// Moves the view with the finger during a drag, keeping the offset between -840 and 0.
        /// Example: at -800, a drag of -60 stops at -840.
        /// </summary>
        private void canvas_ManipulationDelta(object sender, ManipulationDeltaEventArgs e)
        {
            Point velocity = e.DeltaManipulation.Translation;
            if (velocity.X != 0)
            {
                Canvas.SetLeft(LayoutRoot, Math.Min(Math.Max(-840, Canvas.GetLeft(LayoutRoot) + e.DeltaManipulation.Translation.X), 0));
            }
        }

        /// <summary>
        /// Records the starting offset for the snap decision in canvas_ManipulationCompleted.
        /// </summary>
        private void canvas_ManipulationStarted(object sender, ManipulationStartedEventArgs e)
        {
            _viewMoved = false;
            initialPosition = Canvas.GetLeft(LayoutRoot);
        }

        /// <summary>
        /// Snaps to a stop after a drag, unless a move was started meanwhile. Under 100 pixels from
        /// the start, the view returns to where it started; otherwise it moves one stop in the
        /// drag's direction. Example: from -420 dragged to -600 (180 to the left) it snaps to -840;
        /// from 0 dragged to -50 it returns to 0.
        /// </summary>
        private void canvas_ManipulationCompleted(object sender, ManipulationCompletedEventArgs e)
        {
            double l = Canvas.GetLeft(LayoutRoot);

            if (!_viewMoved)
            {
                if (Math.Abs(initialPosition - l) < 100)
                {
                    MoveViewWindow(initialPosition);
                }
                else if (initialPosition - l > 0)
                {
                    if (initialPosition > -420)
                    {
                        MoveViewWindow(-420);
                    }
                    else
                    {
                        MoveViewWindow(-840);
                    }
                }
                else
                {
                    if (initialPosition < -420)
                    {
                        MoveViewWindow(-420);
                    }
                    else
                    {
                        MoveViewWindow(0);
                    }
                }

            }
        }

        /// <summary>
        /// Button order matters: OnChatRefresh reaches the messages button as Buttons[0], then
        /// refresh and write follow.
        /// </summary>
        private void BuildLocalizedApplicationBar()
        {
            // Set the page's ApplicationBar to a new instance of ApplicationBar.
            this.ApplicationBar = new ApplicationBar();

            ApplicationBarIconButton messages = new ApplicationBarIconButton(new Uri("/Assets/messages.png", UriKind.Relative));
            messages.Text = AppResources.AppBarButtonMessages;
            messages.Click += delegate(Object sender, EventArgs e)
            {
            };
           this.ApplicationBar.Buttons.Add(messages);

            ApplicationBarIconButton refresh = new ApplicationBarIconButton(new Uri("/Assets/refresh.png", UriKind.Relative));
            refresh.Text = AppResources.AppBarButtonRefresh;
            refresh.Click += delegate(Object sender, EventArgs e)
            {
                // Asks the kernel for a chat refresh with no address given.
                this.kernel.refreshChat(false, null);
            };
            this.ApplicationBar.Buttons.Add(refresh);

            ApplicationBarIconButton writeMessage = new ApplicationBarIconButton(new Uri("/Assets/edit.png", UriKind.Relative));
            writeMessage.Text = AppResources.AppBarButtonWriteMessage;
            writeMessage.Click += delegate(Object sender, EventArgs e)
            {
                // Opens an empty message dialog with the cursor at 0 and the checkbox unchecked.
                this.showMessageDialog(false, "", 0, "");
            };
            this.ApplicationBar.Buttons.Add(writeMessage);
        }

        /// <summary>
        /// Builds and shows the compose dialog: a text box, a smile button, a checkbox shown only
        /// when the kernel's bad flag is set, and a send button. Picking a smile calls this method
        /// again with the current text, cursor, checkbox state and smile code. Example: message
        /// "hi", cursor 2 and smile " :) " give "hi :) " with the cursor at 6.
        /// </summary>
        void showMessageDialog(bool isBadChecked, string message, int cursorPosition, string smile)
        {
            Grid boxGrid = new Grid();
            ColumnDefinition column1 = new ColumnDefinition();
            ColumnDefinition column2 = new ColumnDefinition();
            column1.Width = new GridLength(1, GridUnitType.Star);
            column2.Width = new GridLength(1, GridUnitType.Auto);
            boxGrid.ColumnDefinitions.Add(column1);
            boxGrid.ColumnDefinitions.Add(column2);
            RowDefinition row1 = new RowDefinition();
            RowDefinition row2 = new RowDefinition();
            RowDefinition row3 = new RowDefinition();
            RowDefinition row4 = new RowDefinition();
            row1.Height = new GridLength(1, GridUnitType.Auto);
            row2.Height = new GridLength(1, GridUnitType.Auto);
            row3.Height = new GridLength(1, GridUnitType.Auto);
            row4.Height = new GridLength(1, GridUnitType.Auto);
            boxGrid.RowDefinitions.Add(row1);
            boxGrid.RowDefinitions.Add(row2);
            boxGrid.RowDefinitions.Add(row3);
            boxGrid.RowDefinitions.Add(row4);
            TextBox textBox = new TextBox();
            textBox.Text = message;
            textBox.Text = textBox.Text.Insert(cursorPosition, smile);
            textBox.SelectionStart = cursorPosition + smile.Length;
            textBox.Height = 150;
            textBox.SetValue(Grid.RowProperty, 0);
            textBox.SetValue(Grid.ColumnProperty, 0);
            textBox.SetValue(Grid.RowSpanProperty, 2);
            boxGrid.Children.Add(textBox);
            ImageBrush imag2 = new ImageBrush();
            imag2.ImageSource = new BitmapImage(new Uri("Assets/appbar.smiley.happy.png", UriKind.Relative));
            Rectangle rec = new Rectangle();
            rec.Width = 50;
            rec.Height = 50;
            // The icon is drawn by filling a rectangle with the theme's foreground brush and using
            // the image as the opacity mask, so the smile takes the theme color.
            rec.Fill = (SolidColorBrush)Application.Current.Resources["PhoneForegroundBrush"];
            rec.OpacityMask = imag2;
            Button smiles = new Button();
            smiles.Width = 76;
            smiles.Height = 76;
            smiles.BorderThickness = new Thickness(0);
            smiles.Padding = new Thickness(0);
            smiles.Content = rec;
            smiles.SetValue(Grid.RowProperty, 0);
            smiles.SetValue(Grid.ColumnProperty, 1);
            boxGrid.Children.Add(smiles);
            CheckBox checkBox = new CheckBox();
            checkBox.Content = "Только сообщникам";
            checkBox.HorizontalAlignment = HorizontalAlignment.Right;
            checkBox.Margin = new Thickness(0, 0, 30, 0);
            checkBox.SetValue(Grid.RowProperty, 2);
            checkBox.SetValue(Grid.ColumnProperty, 0);
            checkBox.SetValue(Grid.ColumnSpanProperty, 2);
            boxGrid.Children.Add(checkBox);
            // Without the bad flag the checkbox is collapsed and stays unchecked, so messages are
            // sent with that option false.
            if (!this.kernel.getBad())
            {
                checkBox.Visibility = System.Windows.Visibility.Collapsed;
            }
            else
            {
                checkBox.IsChecked = isBadChecked;
            }
            Button sendMessage = new Button();
            sendMessage.Content = "Отправить";
            sendMessage.SetValue(Grid.RowProperty, 3);
            sendMessage.SetValue(Grid.ColumnProperty, 0);
            sendMessage.SetValue(Grid.ColumnSpanProperty, 2);
            boxGrid.Children.Add(sendMessage);
            smiles.Click += delegate(Object sender2, RoutedEventArgs e2)
            {
                Dictionary<string, string> smilesList = Utils.getSmiles();

                Grid smilesBoxGrid = new Grid();
                int columns = 4;
                for (int i = 0; i < columns; i++)
                {
                    ColumnDefinition smilesBoxColumn = new ColumnDefinition();
                    smilesBoxColumn.Width = new GridLength(1, GridUnitType.Star);
                    smilesBoxGrid.ColumnDefinitions.Add(smilesBoxColumn);
                }
                // Smiles fill a 4-column grid row by row, with rows of 50 pixels. For example, 10
                // smiles need ceil(10 / 4) = 3 rows, and the last row holds 2.
                int rows = (int)Math.Ceiling(smilesList.Count() / 4.0);
                for (int i = 0; i < rows; i++)
                {
                    RowDefinition smilesBoxRow = new RowDefinition();
                    smilesBoxRow.Height = new GridLength(50);
                    smilesBoxGrid.RowDefinitions.Add(smilesBoxRow);
                }

                CustomMessageBox smilesBox = new CustomMessageBox()
                {
                    Content = smilesBoxGrid,
                    IsFullScreen = false
                };

                int row = 0;
                int column = 0;
                foreach (var entry in smilesList)
                { 
                    Image smileImage = new Image();
                    smileImage.Source = new BitmapImage(new System.Uri(entry.Value, UriKind.Absolute));
                    smileImage.Width = 50;
                    smileImage.Height = 50;
                    smileImage.Stretch = Stretch.None;
                    smileImage.AddHandler(Image.MouseLeftButtonUpEvent, new MouseButtonEventHandler(delegate(Object sender3, MouseButtonEventArgs e3)
                    {
                        smilesBox.Dismiss();
                        // Closes the picker, then reopens the dialog with the chosen smile's key,
                        // padded with spaces, inserted at the current cursor.
                        this.showMessageDialog(Convert.ToBoolean(checkBox.IsChecked), textBox.Text, textBox.SelectionStart, " " + entry.Key + " ");
                    }), false);
                    smileImage.SetValue(Grid.RowProperty, row);
                    smileImage.SetValue(Grid.ColumnProperty, column);
                    smilesBoxGrid.Children.Add(smileImage);

                    // After the fourth column, the next smile starts a new row at column 0.
                    if (column >= (columns - 1))
                    {
                        ++row;
                        column = 0;
                    }
                    else
                    {
                        ++column;
                    }
                }

                smilesBox.Show();
            };
            CustomMessageBox box = new CustomMessageBox()
            {
                Content = boxGrid,
                IsFullScreen = false
            };
            sendMessage.Click += delegate(object sender2, RoutedEventArgs e2)
            {
                // Empty text is not sent. The dialog closes only when the send result is 0, so
                // after a failure the text stays for another try.
                if (textBox.Text.Length > 0)
                {
                    this.kernel.sendMessage(textBox.Text, null, null, Convert.ToBoolean(checkBox.IsChecked), delegate(int result, XDocument xDoc)
                    {
                        if (result == 0)
                        {
                            box.Dismiss();
                        }
                    });
                }
            };
            box.Show();
        }

        private void HyperlinkButton_Click(object sender, RoutedEventArgs e)
        {
            // The profile editing page opens in the external browser with the kernel's session id.
            Launcher.LaunchUriAsync(new Uri("http://wap.gamesite.example/editprofile.php?PHPSESSID=" + this.kernel.getSID()));
        }

        private void Item_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            // Each chat item's data context is its ChatMessage, so tapping an item opens the
            // sender's info page.
            NavigationService.Navigate(new Uri("/UserInfo.xaml?uid=" + ((ChatMessage)((FrameworkElement)sender).DataContext).From, UriKind.Relative));
        }

        void LayoutRoot_Loaded(object sender, RoutedEventArgs e)
        {
            // Reports a page view to analytics, named after this page's type.
            GoogleAnalytics.EasyTracker.GetTracker().SendView(this.GetType().Name);
        }
    }
}
