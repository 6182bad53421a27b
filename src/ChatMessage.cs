/*
 * Holds one chat message as bindable properties, and its constructor turns raw values into
 * display-ready ones: a fallback avatar path, a private-message icon path chosen by theme, and an
 * H:MM time string.
 */
using System.Windows;

namespace Mafia {
    public class ChatMessage {
        private long _id;
        private string _avatar;
        private string _nick;
        private string _from;
        private long _to;
        /// <summary>
        /// This is not a flag: it holds an icon path for private messages and an empty string
        /// otherwise.
        /// </summary>
        private string _isPrivate;
        private double _time;
        private string _timeText;
        private string _message;

        public long Id { get { return this._id; } set { this._id = value; } }
        public string Avatar { get { return this._avatar; } set { this._avatar = value; } }
        public string Nick { get { return this._nick; } set { this._nick = value; } }
        public string From { get { return this._from; } set { this._from = value; } }
        public long To { get { return this._to; } set { this._to = value; } }
        public string IsPrivate { get { return this._isPrivate; } set { this._isPrivate = value; } }
        public double Time { get { return this._time; } set { this._time = value; } }
        public string TimeText { get { return this._timeText; } set { this._timeText = value; } }

        public string Message { get { return this._message; } set { this._message = value; } }

        public ChatMessage(long id, string avatar, string nick, string from, long to, bool isPrivate, double time, string message) {
            this.Id = id;
            // Null or empty avatars fall back to the bundled placeholder image.
            this.Avatar = string.IsNullOrEmpty(avatar) ? "/Assets/no_avatar.png" : avatar;
            this.Nick = nick;
            this.From = from;
            this.To = to;
            this.IsPrivate = isPrivate ? Utils.phoneThemeVisibility == Visibility.Visible ? "/Assets/private_message_black.png" : "/Assets/private_message_white.png" : "";
            this.Time = time;

            var d = Utils.ConvertFromUnixTimestamp(time);
            // Hours are not padded and minutes are padded to two digits, so 9 h 5 min gives "9:05"
            // and 14 h 30 min gives "14:30".
            this.TimeText = System.Convert.ToString(d.Hour) + ":" + System.Convert.ToString(d.Minute).PadLeft(2, '0');
            this.Message = message;
        }
    }
}
