// Stand-in for the CAD system: the host's main thread, which runs what plug-ins queue on its WPF
// dispatcher while the host waits for input. DELAY (the host's command: it reads the milliseconds)
// keeps it running for that long. Mono's WPF dispatcher leaves BeginInvoke(Delegate, params object[])
// unimplemented; as on .NET, it queues the call at Normal priority here (a patch through Harmony).
// Mono's shell start of a web address fails here; as Windows' shell does, it opens the address with the
// desktop's browser (xdg-open, found on PATH). As in a WPF program, pack: addresses are known.
// Mono's DependencyObject.SetValue calls no property-changed callback; as WPF does, it calls the
// property's callback here when the value changes (part 010's adaptive bitmap loads its image so).
using System;
using System.Diagnostics;
using System.Reflection;
using System.Threading;
using System.Windows;
using System.Windows.Threading;
using HarmonyLib;

namespace CadHost
{
    internal static class MainThread
    {
        private static bool mended;

        internal static void Mend()
        {
            // As in any WPF program, pack: addresses (an assembly's resources) are known.
            if (!UriParser.IsKnownScheme("pack"))
                UriParser.Register(new GenericUriParser(GenericUriParserOptions.GenericAuthority), "pack", -1);
            if (mended || Type.GetType("Mono.Runtime") == null)
                return;
            mended = true;
            MethodInfo beginInvoke = typeof(Dispatcher).GetMethod("BeginInvoke", new[] { typeof(Delegate), typeof(object[]) });
            var harmony = new Harmony("CadHost.MainThread");
            harmony.Patch(beginInvoke, prefix: new HarmonyMethod(typeof(MainThread).GetMethod(nameof(BeginInvoke), BindingFlags.NonPublic | BindingFlags.Static)));
            harmony.Patch(typeof(Process).GetMethod("StartWithShellExecuteEx", BindingFlags.NonPublic | BindingFlags.Instance),
                prefix: new HarmonyMethod(typeof(MainThread).GetMethod(nameof(OpenAddress), BindingFlags.NonPublic | BindingFlags.Static)));
            harmony.Patch(typeof(DependencyObject).GetMethod("SetValue", new[] { typeof(DependencyProperty), typeof(object) }),
                prefix: new HarmonyMethod(typeof(MainThread).GetMethod(nameof(OldValue), BindingFlags.NonPublic | BindingFlags.Static)),
                postfix: new HarmonyMethod(typeof(MainThread).GetMethod(nameof(PropertyChanged), BindingFlags.NonPublic | BindingFlags.Static)));
        }

        private static void OldValue(DependencyObject __instance, DependencyProperty dp, out object __state)
        {
            __state = __instance.GetValue(dp);
        }

        private static void PropertyChanged(DependencyObject __instance, DependencyProperty dp, object value, object __state)
        {
            if (!Equals(__state, value))
                dp.GetMetadata(__instance)?.PropertyChangedCallback?.Invoke(__instance, new DependencyPropertyChangedEventArgs(dp, __state, value));
        }

        private static bool OpenAddress(ProcessStartInfo startInfo, ref bool __result)
        {
            if (!Uri.TryCreate(startInfo.FileName, UriKind.Absolute, out Uri address) || (address.Scheme != "http" && address.Scheme != "https"))
                return true;
            Process.Start(new ProcessStartInfo("xdg-open", "\"" + address.AbsoluteUri + "\"") { UseShellExecute = false })?.Dispose();
            __result = true;
            return false;
        }

        private static bool BeginInvoke(Dispatcher __instance, Delegate method, object[] args, ref DispatcherOperation __result)
        {
            __result = args == null || args.Length == 0 ? __instance.BeginInvoke(DispatcherPriority.Normal, method)
                : __instance.BeginInvoke(DispatcherPriority.Normal, new Action(() => method.DynamicInvoke(args)));
            return false;
        }

        /// <summary>Runs the main thread's queue for the milliseconds.</summary>
        internal static void Delay(int milliseconds)
        {
            Dispatcher dispatcher = Dispatcher.CurrentDispatcher;
            var frame = new DispatcherFrame();
            using (new Timer(_ => dispatcher.BeginInvoke(DispatcherPriority.Normal, new Action(() => frame.Continue = false)), null, milliseconds, Timeout.Infinite))
                Dispatcher.PushFrame(frame);
        }
    }
}
