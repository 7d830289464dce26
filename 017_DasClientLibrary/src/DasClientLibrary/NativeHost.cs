/*
 * Exposes UnmanagedCallersOnly entry points for native code. Submit converts a WorkItemArgs struct
 * of UTF-8 string pointers into a DasLocalWorkItem for a shared DasClientContext_NativeHost,
 * cancel passes a conversation id, and registration hooks a native function into DasClientHost's
 * notifier. Statuses come back through the wrapper, which hands native code temporary UTF-8 copies
 * of the strings.
 */
using System;
using System.Runtime.InteropServices;

namespace DasClientLibrary
{

    public static class NativeHost
    {
        private static DasLocalWorkItem ToDasWorkItem(WorkItemArgs arg)
        {
            var conversationId = Marshal.PtrToStringUTF8(arg.ConversationId);
            var payload = Marshal.PtrToStringUTF8(arg.Payload);
            return new DasLocalWorkItem()
            {
                ConversationId = conversationId,
                Payload = payload,
                Priority = (WorkItemPriority)arg.Priority,
                Type = arg.Type,
            };
        }

        private static DasClientContext_NativeHost ClientContext = new DasClientContext_NativeHost(new DasClientPollingStrategy_NativeHost());
        /// <summary>
        /// Must match the native caller's layout: two UTF-8 string pointers, then two ints.
        /// Priority is cast to WorkItemPriority, so 0, 1 and 2 map to eLow, eNormal and eHigh.
        /// </summary>
        public struct WorkItemArgs
        {
            public IntPtr ConversationId;
            public IntPtr Payload;
            public int Priority;
            public int Type;
        }

        public delegate void NativeWorkItemCallbackDelegate(IntPtr conversationId, int status, IntPtr respose);

        static bool s_CallbackRegistered = false;
        static NativeWorkItemCallbackDelegate s_Callback;

        [UnmanagedCallersOnly]
        public static void SubmitWorkItem(IntPtr arg)
        {
            var args = Marshal.PtrToStructure<WorkItemArgs>(arg);
            ClientContext.SubmitWorkItem(ToDasWorkItem(args));
        }

        [UnmanagedCallersOnly]
        public static void CancelWorkItem(IntPtr conversationId)
        {
            string cId = Marshal.PtrToStringUTF8(conversationId);
            ClientContext.CancelWorkItem(cId);
        }

        private static void NativeWorkItemCallbackDelegateWrapper(string conversationId, WorkItemStatus status, string res)
        {
            if (s_CallbackRegistered)
            {
                // Both buffers are freed as soon as the callback returns, so native code must copy
                // any string it keeps.
                IntPtr conversationIdPtr = Marshal.StringToCoTaskMemUTF8(conversationId);
                IntPtr resPtr = Marshal.StringToCoTaskMemUTF8(res);
                s_Callback.Invoke(conversationIdPtr, (int)status, resPtr);
                Marshal.FreeCoTaskMem(conversationIdPtr);
                Marshal.FreeCoTaskMem(resPtr);
            }
        }

        [UnmanagedCallersOnly]
        public static void RegisterWorkItemCallback(IntPtr callback)
        {
            // Functions accumulate in a multicast delegate, so every registered native function
            // receives each notification.
            s_Callback += Marshal.GetDelegateForFunctionPointer<NativeWorkItemCallbackDelegate>(callback);
            s_CallbackRegistered = true;
            DasClientHost.Instance.RegisterNotifier(NativeWorkItemCallbackDelegateWrapper);
        }
    }
}
