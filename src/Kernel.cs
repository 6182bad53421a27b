/*
 * Keeps one chat session for the whole app: the user's credentials, a session id, the current
 * room, and the chat messages received so far. On start it reads saved credentials from isolated
 * storage or takes values already obtained, logs in over HTTP, and then loads the room's recent
 * messages. After that it keeps messages coming in two ways: an HTTP poll every 60 seconds and a
 * WebSocket that pushes new messages. Both paths turn replies into ChatMessage objects and add
 * them to a locked queue, which the UI empties through getMessagesQueue. Each HTTP reply is
 * checked for an auth code, and the session logs in again once before it is stopped. Events tell
 * the UI when a login is needed, when the chat is cleared or refreshed, and when the session
 * starts or stops.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json.Linq;
using System.IO;
using System.IO.IsolatedStorage;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Media.Animation;
using System.Windows.Threading;
using System.Xml.Linq;
using WebSocket4Net;
using Mafia;

public class Kernel
{
    /// <summary>
    /// The single shared instance, created on the first read of Instance.
    /// </summary>
    private static Kernel instance;
    private IsolatedStorageSettings settings;
    private string sid, uid, password, login, avatar;
    private string roomId = "43";
    private string emailForSending;

    private bool isRoleBad;

    /// <summary>
    /// The highest message id seen so far. It is sent as startId so that a poll asks only for newer
    /// messages.
    /// </summary>
    private long lastMessageId = 0;
    /// <summary>
    /// The lowest message id seen so far. reloadChat resets it to long.MaxValue so that the first
    /// parsed message lowers it.
    /// </summary>
    private long firstMessageId = 0;

    /// <summary>
    /// Filled by parseMessages and by the socket thread, and emptied by getMessagesQueue. Each
    /// access is made under a lock on the list itself.
    /// </summary>
    private List<ChatMessage> messagesQueue = new List<ChatMessage>();

    private bool authenticated;

    private bool firstRun;

    /// <summary>
    /// Set while request is logging in again after an auth failure. Another request that fails auth
    /// during that time neither logs in nor calls its onFinish.
    /// </summary>
    private bool isNowRevalidating = false;
    private DispatcherTimer chatTimer;
    private DispatcherTimer webSocketTimer;
    private WebSocket websocket;


    public event Action OnAuthenticationNeeded;

    public event Action OnChatCleaned;

    /// <summary>
    /// Arguments: the parsed reply, a map from user id to nick, a map from user id to avatar, and
    /// the Unix time taken when the reply was handled.
    /// </summary>
    public event Action<XDocument, Dictionary<string, string>, Dictionary<string, string>, long> OnChatRefresh;

    public event Action OnStart;

    public event Action OnStop;

    private Kernel()
    {
        settings = IsolatedStorageSettings.ApplicationSettings;
        // With firstRun set, the first call to setNotAuthenticated raises OnAuthenticationNeeded
        // even though authenticated already starts false.
        firstRun = true;
    }

    public static Kernel Instance
    {
        get
        {
            if (instance == null)
            {
                instance = new Kernel();
            }
            return instance;
        }
    }

    public void start()
    {
        // Both the id and the password must be present and non-empty. If either is missing, the UI
        // is asked for a login and nothing else starts.
        if (settings.Contains("uid") && !String.IsNullOrEmpty((string)settings["uid"]) && settings.Contains("password") && !String.IsNullOrEmpty((string)settings["password"]))
        {
            this.uid = (string)settings["uid"];
            this.password = (string)settings["password"];
        }
        else
        {
            setNotAuthenticated();
            return;
        }

        // start2 runs only after a successful login. On failure, authenticate calls stop instead,
        // so the session ends unstarted.
        authenticate((result, xDoc) =>
        {
            if (authenticated)
            {
                start2();
            }
        });
    }

    /// <summary>
    /// Used when the session values are already known. There is no network login here, and the
    /// values are taken as given.
    /// </summary>
    public void start(string sessionId, string userId, string userLogin, string userPassword, string userAvatar)
    {
        this.sid = sessionId;
        this.uid = userId;
        this.login = userLogin;
        this.password = userPassword;
        this.avatar = userAvatar;
        this.authenticated = true;
        start2();
    }

    private void authenticate(Action<int, XDocument> onFinish)
    {
        // The old session id is dropped first, so it is not kept if this login fails.
        sid = "";

        Dictionary<string, string> post = new Dictionary<string, string>();
        post.Add("id", uid);
        post.Add("ps", password);
        DataLoader loader = new DataLoader("https://wap.velmeza.ru/auth.php", post);
        loader.OnFinish += (result, xDoc) =>
        {
            // Success needs both a good transport result and data/error code="0". The reply then
            // supplies data/SID, the nick as the text of data/user, and the avatar as its
            // attribute. onFinish is called only on this path.
            if (result == 0 && (string)xDoc.Element("data").Element("error").Attribute("code") == "0")
            {
                sid = (string)xDoc.Element("data").Element("SID");
                login = (string)xDoc.Element("data").Element("user");
                avatar = (string)xDoc.Element("data").Element("user").Attribute("avatar");
                authenticated = true;
                onFinish(result, xDoc);
            }
            else
            {
                // Refused or unreachable: the session was dropped above, so the user logs in anew.
                isNowRevalidating = false;
                this.stop();
            }
        };
        loader.start();
    }

    private void start2()
    {
        // Order: clear the chat and load the last 30 messages, start polling every 60 seconds,
        // then start the socket timer and run it once at once so the socket opens without waiting
        // 55 seconds.
        reloadChat();

        chatTimer = new DispatcherTimer();
        chatTimer.Interval = new TimeSpan(0, 0, 60);
        chatTimer.Tick += (sender, e) =>
        {
            if (isAuthenticated())
            {
                refreshChat(false, null);
            }
        };
        chatTimer.Start();

        webSocketTimer = new DispatcherTimer();
        webSocketTimer.Interval = new TimeSpan(0, 0, 55);
        webSocketTimer.Tick += webSocketTimerTask;
        webSocketTimer.Start();
        webSocketTimerTask(null, null);

        OnStart();

        // An email set through sendEmail is posted here and its reply is ignored. The field is
        // kept, so every later start2 posts it again.
        if (!String.IsNullOrEmpty(emailForSending))
        {
            Dictionary<string, string> post = new Dictionary<string, string>();
            post.Add("mail", emailForSending);
            requestPost(false, "http://wap.velmeza.ru/editprofile.php", post, (result, xDoc) =>
            {

            });
        }
    }

    /// <summary>
    /// Every 55 seconds, a socket that is missing or not open is replaced with a new one. An open
    /// socket gets a ping instead.
    /// </summary>
    private void webSocketTimerTask(object sender, EventArgs e)
    {
        if (websocket == null || websocket.State != WebSocketState.Open)
        {
            if (websocket != null)
            {
                // The socket being replaced may still connect: it must neither log in nor deliver messages.
                websocket.Opened -= websocket_Opened;
                websocket.MessageReceived -= websocket_MessageReceived;
            }
            websocket = new WebSocket("wss://velmeza.ru:8047/mafia", "", (List<KeyValuePair<string, string>>)null, null, "", "", WebSocketVersion.None);
            websocket.Opened += websocket_Opened;
            websocket.Error += websocket_Error;
            websocket.Closed += websocket_Closed;
            websocket.MessageReceived += websocket_MessageReceived;
            websocket.Open();
        }
        else
        {
            websocket.Send("{\"type\":\"ping\"}");
        }
    }

    private void websocket_Error(object sender, SuperSocket.ClientEngine.ErrorEventArgs e)
    {
        
    }

    private void websocket_Opened(object sender, EventArgs e)
    {
        // A socket that opens after logout sends no login.
        if (!authenticated)
        {
            return;
        }

        // The room id goes into this login message, so a socket opened after changeRoom joins the
        // new room.
        JObject json = new JObject();
        json["type"] = "auth";
        json["uid"] = uid;
        json["password"] = password;
        json["room"] = roomId;
        json["user-agent"] = DataLoader.getUserAgent();
        json["sid"] = sid;
        websocket.Send(json.ToString());
    }

    private void websocket_Closed(object sender, EventArgs e)
    {
        
    }

    /// <summary>
    /// Handles each JSON frame pushed by the server. "message" frames for the current room are
    /// queued, and a "reload" frame starts an HTTP poll from lastMessageId. Other types, including
    /// "system", are ignored.
    /// </summary>
    private void websocket_MessageReceived(object sender, MessageReceivedEventArgs e)
    {
        JObject json = JObject.Parse(e.Message);

        if ((string)json["type"] == "message")
        {
            if ((string)json["room"] == roomId)
            {
                string value;
                string from = (string)json["from"];
                // A positive "to" marks a private message. A negative one names the addressee by
                // its absolute value but is public. For example, to = -15 gives addressee 15 with
                // the private flag false.
                bool to = (long)json["to"] > 0;
                long messageId = (long)json["id"];
                double messageTime = (double)json["time"];
                string fromnick = (json["fromnick"] != null) ? (string)json["fromnick"] : "undefined";
                string avatarUrl = null;
                if (json["fromavtr"] != null)
                {
                    string avtr = (string)json["fromavtr"];
                    if (!String.IsNullOrEmpty(avtr))
                    {
                        avatarUrl = avtr;
                    }
                }
                string toid = (string)json["to"];
                string tonick = "";
                if (Convert.ToInt64(toid) != 0 && (json["tonick"] != null))
                {
                    value = (string)json["tonick"];
                    if (!String.IsNullOrEmpty(value))
                    {
                        // The addressee's nick is put in front of the text as "[B]nick[/B], ",
                        // which RichTextViewer shows in bold. Its tags are matched regardless of
                        // case.
                        tonick = "[B]" + value + "[/B], ";
                    }
                }
                string evento = null;
                if (json["data"] != null)
                {
                    value = (string)json["data"];
                    if (!String.IsNullOrEmpty(value))
                    {
                        JObject data = JObject.Parse(value);
                        if (data != null && data["event"] != null)
                        {
                            evento = (string)data["event"];
                        }
                    }
                }
                // Messages from the socket do not change lastMessageId or firstMessageId. Only
                // parseMessages moves those.
                ChatMessage cm = new ChatMessage(messageId, avatarUrl, fromnick, from, Math.Abs(Convert.ToInt64(toid)), to, messageTime, tonick + (string)json["text"]);
                // This runs on the socket's thread, the other uses of the queue on the UI thread.
                lock (messagesQueue)
                {
                    messagesQueue.Add(cm);
                }
            }
        }
        else if ((string)json["type"] == "reload")
        {
            refreshChat(false, null);
        }
        else if ((string)json["type"] == "system")
        {
            
        }
    }

    /// <summary>
    /// Stops both timers and closes an open socket. It then raises OnStop, and setNotAuthenticated
    /// clears the session id and asks for a login if a session was live.
    /// </summary>
    public void stop()
    {
        if (chatTimer != null && chatTimer.IsEnabled)
        {
            chatTimer.Stop();
        }

        if (webSocketTimer != null && webSocketTimer.IsEnabled)
        {
            webSocketTimer.Stop();
        }

        if (websocket != null && websocket.State == WebSocketState.Open)
        {
            websocket.Close();
        }

        OnStop();
        setNotAuthenticated();
    }

    /// <summary>
    /// Clears the view through OnChatCleaned, resets both id bounds, and empties the queue. It then
    /// fetches the latest 30 messages, with startId=0 because lastMessageId was just reset.
    /// </summary>
    private void reloadChat()
    {
        if (OnChatCleaned != null)
        {
            OnChatCleaned();
        }
        lastMessageId = 0;
        firstMessageId = long.MaxValue;
        if (messagesQueue != null)
        {
            lock (messagesQueue)
            {
                messagesQueue.Clear();
            }
        }
        refreshChat(false, "http://wap.chat.velmeza.ru/chat.php?rm=" + roomId + "&startId=" + lastMessageId + "&mLimit=30&");
    }

    /// <summary>
    /// Posts a message to the current room. badonly=1 is sent when sendToCompanions is set, and
    /// prvt and towho only when they are non-null. startId lets the reply carry the newer messages,
    /// which are queued before onFinish runs. If the session is not authenticated, onFinish is
    /// never called.
    /// </summary>
    public void sendMessage(string message, string to, string privt, bool sendToCompanions, Action<int, XDocument> onFinish)
    {
        Dictionary<string, string> post = new Dictionary<string, string>();
        post.Add("msg", message);
        post.Add("rm", roomId);
        if (sendToCompanions)
        {
            post.Add("badonly", "1");
        }
        if (privt != null)
        {
            post.Add("prvt", privt);
        }
        if (to != null)
        {
            post.Add("towho", to);
        }
        post.Add("startId", System.Convert.ToString(lastMessageId));
        requestPost(true, "http://wap.chat.velmeza.ru/chat.php", post, (result, xDoc) =>
        {
            if (result == 0)
            {
                parseMessages(xDoc, Utils.GetCurrentUnixTime());
            }
            onFinish(result, xDoc);
        });
    }

    public void refreshChat(bool progress, string url)
    {
        if (String.IsNullOrEmpty(url))
        {
            // By default it fetches up to 300 messages after the newest one seen. For example,
            // lastMessageId 1200 gives startId=1200.
            url = "http://wap.chat.velmeza.ru/chat.php?rm=" + roomId + "&startId=" + lastMessageId + "&mLimit=300&";
        }

        requestGet(progress, url, (result, xDoc) =>
        {
            if (result == 0)
            {
                parseMessages(xDoc, Utils.GetCurrentUnixTime());
            }
        });
    }

    /// <summary>
    /// Turns a chat reply into queued ChatMessage objects and then raises OnChatRefresh.
    /// </summary>
    private void parseMessages(XDocument xDoc, long queryStartTime)
    {
        // .data.messages message:id from to time
        Dictionary<string, string> users = new Dictionary<string, string>();
        Dictionary<string, string> avatars = new Dictionary<string, string>();
        // An XmlException or NullReferenceException while reading the users, such as when
        // data/users is absent, is swallowed. The maps keep whatever was added before the error. A
        // repeated user id makes Dictionary.Add throw an ArgumentException, which is not caught.
        try
        {
            XElement xUsers = xDoc.Element("data").Element("users");
            string id;
            foreach (XElement user in xUsers.Elements("user"))
            {
                id = (string)user.Attribute("id");
                users.Add(id, (string)user);
                avatars.Add(id, (string)user.Attribute("avatar"));
            }
        }
        catch (System.Xml.XmlException e) { }
        catch (NullReferenceException e) { }

        XElement xMessages = xDoc.Element("data").Element("messages");
        if (xMessages != null)
        {
            foreach (XElement message in xMessages.Elements("message"))
            {
                // Messages marked deleted="true" are neither queued nor counted in the id bounds.
                if ((string)message.Attribute("deleted") == "true")
                {
                    continue;
                }
                long messageId = System.Convert.ToInt64((string)message.Attribute("id"));
                string from = (string)message.Attribute("from");
                string fromnick = users.ContainsKey(from) ? users[from] : "undefined";
                double messageTime = System.Convert.ToDouble((string)message.Attribute("time"));
                string avatarUrl = avatars.ContainsKey(from) ? avatars[from] : null;
                long toid = System.Convert.ToInt64((string)message.Attribute("to"));
                bool isPrivateMessage = toid > 0;
                string tonick = "";
                // As with socket messages, the addressee is looked up by absolute id. For example,
                // to="-7" with user "7" known gives a bold nick prefix and a public message.
                if (toid != 0 && users.ContainsKey(System.Convert.ToString(Math.Abs(toid))))
                {
                    tonick = "[B]" + users[System.Convert.ToString(Math.Abs(toid))] + "[/B], ";
                }
                string eventString = (string)message.Attribute("data");
                string evento = null;
                if (!String.IsNullOrEmpty(eventString))
                {
                    JObject data = JObject.Parse(eventString);
                    if (data != null && data["event"] != null)
                    {
                        evento = (string)data["event"];
                    }
                }
                // Keeps the min and max ids seen. The max becomes startId for the next poll.
                if(lastMessageId < messageId)
                {
                    lastMessageId = messageId;
                }
                if (firstMessageId > messageId)
                {
                    firstMessageId = messageId;
                }
                ChatMessage cm = new ChatMessage(messageId, avatarUrl, fromnick, from, Math.Abs(toid), isPrivateMessage, messageTime, tonick + (string)message);
                lock (messagesQueue)
                {
                    messagesQueue.Add(cm);
                }
            }
        }

        // Raised through UIThread.Invoke, even when the reply holds no messages element.
        if (OnChatRefresh != null)
        {
            UIThread.Invoke(() =>
            {
                OnChatRefresh(xDoc, users, avatars, queryStartTime);
            });
        }
    }

    public void requestGet(bool showProgress, string url, Action<int, XDocument> onFinish)
    {
        // Without a session, the request is dropped and onFinish is never called. requestPost
        // behaves the same way.
        if (!authenticated)
        {
            return;
        }
        DataLoader loader = new DataLoader(url);
        if (showProgress)
        {
            loader.showProgress();
        }
        request(loader, onFinish, 0);
    }

    public void requestPost(bool showProgress, string url, Dictionary<string, string> post, Action<int, XDocument> onFinish)
    {
        if (!authenticated)
        {
            return;
        }
        DataLoader loader = new DataLoader(url, post);
        if (showProgress)
        {
            loader.showProgress();
        }
        request(loader, onFinish, 0);
    }

    /// <summary>
    /// Adds the reply handler and then starts the loader. Auth code "0" passes the reply to the
    /// caller. A first failure logs in again and retries the same loader with attempt + 1. A
    /// failure on the retry stops the session. If the new login fails, authenticate stops the
    /// session itself.
    /// </summary>
    private void request(DataLoader loader, Action<int, XDocument> onFinish, int attempt)
    {
        loader.OnFinish += (result, xDoc) =>
        {
            if (result == 0)
            {
                bool isAuth = (string)xDoc.Element("data").Element("auth").Attribute("code") == "0";
                if (isAuth)
                {
                    onFinish(result, xDoc);
                }
                else if (attempt > 0)
                {
                    this.stop();
                }
                else if (!isNowRevalidating)
                {
                    isNowRevalidating = true;
                    authenticate((result2, xDoc2) =>
                    {
                        isNowRevalidating = false;
                        request(loader, onFinish, attempt + 1);
                    });
                }
            }
            else
            {
                // A network or XML error goes to the caller, which checks the result.
                onFinish(result, xDoc);
            }

            // Runs after every reply. Once stop has cleared authenticated, this call changes
            // nothing, because setNotAuthenticated acts only on a transition or on the first run.
            if (!authenticated)
            {
                setNotAuthenticated();
            }
        };
        loader.start();
    }

    public bool isAuthenticated()
    {
        return authenticated;
    }

    private void setNotAuthenticated()
    {
        // Raises OnAuthenticationNeeded only when going from authenticated to not, or on the first
        // call, so repeated calls do not ask again.
        if (authenticated || firstRun)
        {
            firstRun = false;
            authenticated = false;
            sid = "";
            if (OnAuthenticationNeeded != null)
            {
                OnAuthenticationNeeded();
            }
        }
    }

    public string getUserId()
    {
        return uid;
    }

    public string getUserNick()
    {
        return login;
    }

    public string getUserAvatar()
    {
        return avatar;
    }

    public string getRoomId()
    {
        return roomId;
    }

    public string getSID()
    {
        return sid;
    }

    public void setBad(bool bad)
    {
        this.isRoleBad = bad;
    }

    public bool getBad()
    {
        return isRoleBad;
    }

    public List<ChatMessage> getMessagesQueue()
    {
        // Copying and clearing happen under one lock. A message added by the socket thread in
        // between lands in the next batch, so each message is returned once.
        lock (messagesQueue)
        {
            List<ChatMessage> copy = new List<ChatMessage>(messagesQueue);
            if (messagesQueue != null)
            {
                messagesQueue.Clear();
            }
            return copy;
        }
    }

    public long getLastMessageId()
    {
        return lastMessageId;
    }

    public void changeRoom(string room)
    {
        // Sets the room before reloadChat so the reload requests the new room's messages. An open
        // socket is told through change-room, and a closed one joins the new room in its next
        // login message.
        roomId = room;
        this.reloadChat();
        if (websocket != null && websocket.State == WebSocketState.Open)
        {
            JObject json = new JObject();
            json["type"] = "change-room";
            json["room"] = roomId;
            websocket.Send(json.ToString());
        }
    }

    public void sendEmail(string email)
    {
        this.emailForSending = email;
    }
}
