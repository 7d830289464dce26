/*
 * Wraps native calls used by the collaboration code: forwarding a named dispatch with JSON
 * arguments to the AcJs stub library, reading string resources from a DLL, loading an AutoCAD
 * module on demand, and checking internet connectivity through WinINet. GetStringResources relies
 * on the nested LibraryLoader. That loader reuses a module already in the process when its path
 * matches by name and otherwise loads the library itself, freeing it on dispose only in that
 * second case.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using Autodesk.AutoCAD.Runtime;

namespace CollaborationUtils {
    public static class PInvoke
    {
        private const string AcJsDllName = "AcJsCoreStub.crx";
        [DllImport(AcJsDllName, CharSet = CharSet.Auto, CallingConvention = CallingConvention.Cdecl)]
        private extern static int acjsInvokeAsync(string name, string jsonArgs);
        [DllImport("user32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern int LoadString(IntPtr hInst, int id, StringBuilder buf, int buflen);

        [DllImport("kernel32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern IntPtr LoadLibrary(string path);

        [DllImport("kernel32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        [return: MarshalAs(UnmanagedType.Bool)]
        private static extern bool FreeLibrary(IntPtr hInst);

        [DllImport("wininet.dll")]
        public static extern bool InternetGetConnectedState(out int Description, int ReservedValue);

        /// <summary>
        /// Checks the name before any native call. For example, "app.refresh" passes, while
        /// "refresh" throws ArgumentException. A null name throws from Contains. The native return
        /// value is passed back unchanged.
        /// </summary>
        public static int AsyncCallback(string name, string jsonArgs) {
            // this dispatch mechanism wants you to use this 'obj.method' syntax as 'name'
            if (!name.Contains(".")) {
                throw new ArgumentException("The dispatch mechanism wants you to use this <object>.<method> syntax as name.") { HelpLink = "https://docs.example/js-dispatch-syntax.html" };
            }
            return acjsInvokeAsync(name, jsonArgs);
        }
        /// <summary>
        /// Each id is read into a 1024-character buffer, so longer strings come back cut short. If
        /// nothing is copied, the entry is an empty string. ToArray runs inside the using block so
        /// every lookup finishes before the library can be freed.
        /// </summary>
        public static string[] GetStringResources(string libraryName, int[] resourceIds) {
            using (var libLoader = new LibraryLoader(libraryName))
                return resourceIds.Select(id => {
                    var stringBuilder = new StringBuilder(1024);
                    LoadString(libLoader.BaseAddress, id, stringBuilder, stringBuilder.Capacity);
                    return stringBuilder.ToString();
                }
                ).ToArray();
        }
        /// <summary>
        /// The module is loaded only when the dynamic linker does not already report it loaded, so
        /// repeated calls do nothing after the first success.
        /// </summary>
        public static void loadModule(string moduleName) {
            var dynLinker = SystemObjects.DynamicLinker;
            if (!dynLinker.IsModuleLoaded(moduleName)) {
                dynLinker.LoadModule(moduleName,
                    fromCommandLine: false,
                    // If we handle a loading failure, the exception never comes back to the caller, and the command
                    // remains invisible.
                    suppressError: false
                    );
            }
        }

        /// <summary>
        /// Any exception from the native call, such as the DLL failing to load, becomes false. The
        /// connection flags written to Desc are not used.
        /// </summary>
        public static bool IsConnectedToInternet() {
            bool ConnStatus;
            try {
                var Desc = -1;
                ConnStatus = PInvoke.InternetGetConnectedState(out Desc, 0);
            } catch {
                ConnStatus = false;
            }

            return ConnStatus;
        }

        private class LibraryLoader : IDisposable
        {
            public string LibraryName { get; private set; }
            public IntPtr BaseAddress { get; private set; }
            private bool needToFree { get; set; }

            public LibraryLoader(string libraryName) {
                this.LibraryName = libraryName;

                var libraryBaseAddress = IntPtr.Zero;
                // If LoadLibrary then fails, BaseAddress stays IntPtr.Zero, and Dispose skips
                // FreeLibrary.
                if (tryToReuseLoadedLibrary(libraryName, out libraryBaseAddress)) {
                    this.needToFree = false;
                } else {
                    libraryBaseAddress = LoadLibrary(libraryName);
                    this.needToFree = true;
                }
                this.BaseAddress = libraryBaseAddress;
            }
            public void Dispose() {
                // A module found already loaded is never freed, because this loader did not add a
                // reference to it.
                if (needToFree && this.BaseAddress != IntPtr.Zero) {
                    FreeLibrary(this.BaseAddress);
                }
            }
            private static bool tryToReuseLoadedLibrary(string libraryName, out IntPtr libraryBaseAddress) {
                // The match is a case-insensitive substring test on each module's full path, and
                // the first match wins. For example, "foo.dll" also matches "C:\x\barfoo.dll".
                foreach (ProcessModule module in Process.GetCurrentProcess().Modules) {
                    if (module.FileName.ToUpper().Contains(libraryName.ToUpper())) {
                        libraryBaseAddress = module.BaseAddress;
                        return true;
                    }
                }
                libraryBaseAddress = IntPtr.Zero;
                return false;
            }
        }
    }
}
