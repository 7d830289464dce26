/* Part of the stand-in for user32.dll (see User32.c): hands a message to a window of this process, through
   Mono's WinForms (its internal XplatUI, which Windows' own user32 is to WinForms): a post goes to the
   window's message queue, a send to the window's message handler (WndProc) on the window's UI thread. */
using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;

namespace User32StandIn
{
    static class Messages
    {
        static readonly Type XplatUI = typeof(Control).Assembly.GetType("System.Windows.Forms.XplatUI");
        static readonly Type Msg = typeof(Control).Assembly.GetType("System.Windows.Forms.Msg");

        /* 0: no window of this process has the handle; 1: delivered, with the handler's answer (a post's:
           1 when queued); 2: the window's thread gave no answer in time. */
        static int Deliver(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, int post, int timeout, out IntPtr result)
        {
            result = IntPtr.Zero;
            Control window = Control.FromHandle(hwnd);
            if (window == null)
                return 0;
            object[] args = { hwnd, Enum.ToObject(Msg, msg), wParam, lParam };
            if (post != 0) {
                result = (bool)Call("PostMessage", args) ? new IntPtr(1) : IntPtr.Zero;
                return 1;
            }
            if (!window.InvokeRequired) {
                result = (IntPtr)Call("SendMessage", args);
                return 1;
            }
            IAsyncResult call = window.BeginInvoke(new Func<string, object[], object>(Call), "SendMessage", args);
            if (!call.AsyncWaitHandle.WaitOne(timeout < 0 ? 30000 : timeout))
                return 2;
            result = (IntPtr)window.EndInvoke(call);
            return 1;
        }

        [DllImport("user32.dll")]
        static extern int NextMessage(out int post, out IntPtr hwnd, out int msg, out IntPtr wParam, out IntPtr lParam, out int timeout);
        [DllImport("user32.dll")]
        static extern void AnswerMessage(int owned, IntPtr result);

        /* Starts the thread that delivers the messages that other processes send to this one's windows. */
        static void Listen()
        {
            new Thread(() => {
                for (;;) {
                    int post, msg, timeout;
                    IntPtr hwnd, wParam, lParam, result;
                    if (NextMessage(out post, out hwnd, out msg, out wParam, out lParam, out timeout) == 0)
                        continue;
                    int owned = 0;
                    try {
                        owned = Deliver(hwnd, msg, wParam, lParam, post, timeout, out result);
                    } catch (Exception) {
                        result = IntPtr.Zero;
                    }
                    AnswerMessage(owned, result);
                }
            }) { IsBackground = true }.Start();
        }

        static object Call(string name, object[] args)
        {
            return XplatUI.GetMethod(name, BindingFlags.Static | BindingFlags.NonPublic, null, new[] { typeof(IntPtr), Msg, typeof(IntPtr), typeof(IntPtr) }, null).Invoke(null, args);
        }
    }
}
