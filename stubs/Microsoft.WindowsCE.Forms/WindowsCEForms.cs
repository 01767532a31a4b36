// Stand-in for Microsoft.WindowsCE.Forms (Windows CE only): plain classes with the members the
// suite calls. There is no soft keyboard nor hardware button here; windows get messages only
// through MessageWindow.SendMessage / PostMessage.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace Microsoft.WindowsCE.Forms
{
    public class InputPanel : Component
    {
        public bool Enabled { get; set; }
    }

    public enum HardwareKeys
    {
        None = 0, ApplicationKey1, ApplicationKey2, ApplicationKey3, ApplicationKey4, ApplicationKey5, ApplicationKey6
    }

    public class HardwareButton : Component
    {
        public Control AssociatedControl { get; set; }
        public HardwareKeys HardwareKey { get; set; }
    }

    public struct Message
    {
        public IntPtr HWnd;
        public int Msg;
        public IntPtr WParam;
        public IntPtr LParam;
        public IntPtr Result;

        public static Message Create(IntPtr hWnd, int msg, IntPtr wparam, IntPtr lparam)
        {
            Message m = new Message();
            m.HWnd = hWnd; m.Msg = msg; m.WParam = wparam; m.LParam = lparam;
            return m;
        }
    }

    public class MessageWindow : IDisposable
    {
        static readonly Dictionary<IntPtr, MessageWindow> windows = new Dictionary<IntPtr, MessageWindow>();
        static int lastHandle;

        public IntPtr Hwnd { get; private set; }

        public MessageWindow()
        {
            lock (windows) { Hwnd = new IntPtr(++lastHandle); windows[Hwnd] = this; }
        }

        protected virtual void WndProc(ref Message m) { }

        // HWND_BROADCAST (0xFFFF) reaches every window, as the system's power notices do.
        public static void SendMessage(ref Message m)
        {
            var to = new List<MessageWindow>();
            MessageWindow w;
            lock (windows)
                if (m.HWnd == new IntPtr(0xFFFF)) to.AddRange(windows.Values);
                else if (windows.TryGetValue(m.HWnd, out w)) to.Add(w);
            foreach (MessageWindow t in to) t.WndProc(ref m);
        }

        /// <summary>
        /// Unlike the real PostMessage, which queues the message and returns at once, this stub
        /// delivers it synchronously on the caller's thread, as SendMessage does.
        /// </summary>
        public static void PostMessage(ref Message m) { SendMessage(ref m); }

        public void Dispose()
        {
            lock (windows) windows.Remove(Hwnd);
        }
    }
}
