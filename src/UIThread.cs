/*
 * Runs an action on the UI dispatcher: at once when already on the UI thread, otherwise queued
 * asynchronously through BeginInvoke.
 */
using System;
using System.Windows;

namespace Mafia
{
    public static class UIThread
    {
        static UIThread()
        {
            Dispatcher = Deployment.Current.Dispatcher;
        }
        private static readonly System.Windows.Threading.Dispatcher Dispatcher;

        public static void Invoke(Action action)
        {
            if (Dispatcher.CheckAccess()) action.Invoke();
            else Dispatcher.BeginInvoke(action);
        }
    }
}
