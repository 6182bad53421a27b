// Stand-in for the Google AdMob SDK for Windows Phone 8 (namespace GoogleAds), which no package
// registry serves. It holds the members that MainPage uses, shows no ad, and answers every
// LoadAd with FailedToReceiveAd (NoFill).
using System;
using System.Windows.Controls;

namespace GoogleAds
{
    public enum AdFormats
    {
        Banner,
        SmartBanner
    }

    public enum AdErrorCode
    {
        NoFill
    }

    public class AdEventArgs : EventArgs
    {
    }

    public class AdErrorEventArgs : EventArgs
    {
        public AdErrorEventArgs(AdErrorCode errorCode)
        {
            ErrorCode = errorCode;
        }

        public AdErrorCode ErrorCode { get; private set; }
    }

    public class AdRequest
    {
        public bool ForceTesting { get; set; }
    }

    public class AdView : Control
    {
        public AdFormats Format { get; set; }
        public string AdUnitID { get; set; }

#pragma warning disable 67 // no ad is ever received or clicked
        public event EventHandler<AdEventArgs> ReceivedAd;
        public event EventHandler<AdEventArgs> LeavingApplication;
#pragma warning restore 67
        public event EventHandler<AdErrorEventArgs> FailedToReceiveAd;

        public void LoadAd(AdRequest request)
        {
            Dispatcher.BeginInvoke(() =>
            {
                if (FailedToReceiveAd != null)
                {
                    FailedToReceiveAd(this, new AdErrorEventArgs(AdErrorCode.NoFill));
                }
            });
        }
    }
}
