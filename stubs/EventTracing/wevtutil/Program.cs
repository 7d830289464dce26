// Stand-in for Windows' wevtutil.exe, the event log utility; only the provider commands that part 022
// and the traced program's registration script use:
//   wevtutil im <manifest>   registers each <provider name= guid=> of an instrumentation manifest
//   wevtutil um <manifest>   removes them again
//   wevtutil gp <name>       prints a registered provider's name and guid; exit code 15002 when unknown
// Providers are kept where Windows keeps them, under
// HKLM\SOFTWARE\Microsoft\Windows\CurrentVersion\WINEVT\Publishers\{guid} (default value: the name).
using System;
using System.Xml;
using Microsoft.Win32;

namespace EventTracing
{
    /// <summary>
    /// Main picks a command from the first argument; Manifest and GetPublisher share only the
    /// Publishers registry key, so gp finds what an earlier im wrote and no longer finds what um
    /// removed.
    /// </summary>
    internal static class Program
    {
        private const string PublishersKey = @"SOFTWARE\Microsoft\Windows\CurrentVersion\WINEVT\Publishers";
        private const int PublisherNotFound = 15002;

        private static int Main(string[] args)
        {
            // Exactly two arguments are accepted, so the /rf: and /mf: options that the real
            // wevtutil im takes are refused here with the usage error.
            if (args.Length != 2)
            {
                Console.Error.WriteLine("usage: wevtutil im|um <manifest> | gp <provider>");
                return 87;
            }
            switch (args[0].ToLowerInvariant())
            {
                case "im":
                case "install-manifest":
                case "um":
                case "uninstall-manifest":
                    return Manifest(args[1], args[0].StartsWith("i", StringComparison.OrdinalIgnoreCase));
                case "gp":
                case "get-publisher":
                    return GetPublisher(args[1]);
                default:
                    Console.Error.WriteLine("Unknown command: " + args[0]);
                    return 87;
            }
        }

        private static int Manifest(string file, bool install)
        {
            var document = new XmlDocument();
            try
            {
                document.Load(file);
            }
            catch (Exception e)
            {
                Console.Error.WriteLine("Failed to read the manifest " + file + ": " + e.Message);
                return 2;
            }
            using (var publishers = Registry.LocalMachine.CreateSubKey(PublishersKey))
            {
                foreach (XmlElement provider in document.GetElementsByTagName("provider", "*"))
                {
                    var guid = provider.GetAttribute("guid");
                    if (install)
                    {
                        using (var key = publishers.CreateSubKey(guid))
                        {
                            // Only the provider's name is stored under its key, whereas the real
                            // wevtutil im also records the manifest's resource and message file
                            // paths there.
                            key.SetValue("", provider.GetAttribute("name"));
                        }
                    }
                    else
                    {
                        publishers.DeleteSubKeyTree(guid, false);
                    }
                }
            }
            return 0;
        }

        private static int GetPublisher(string name)
        {
            using (var publishers = Registry.LocalMachine.OpenSubKey(PublishersKey))
            {
                foreach (var guid in publishers == null ? new string[0] : publishers.GetSubKeyNames())
                {
                    using (var key = publishers.OpenSubKey(guid))
                    {
                        if (string.Equals(key.GetValue("") as string, name, StringComparison.OrdinalIgnoreCase))
                        {
                            Console.WriteLine("name: " + name);
                            Console.WriteLine("guid: " + guid.Trim('{', '}').ToLowerInvariant());
                            return 0;
                        }
                    }
                }
            }
            Console.Error.WriteLine("Failed to query publisher " + name + ". The publisher metadata resource cannot be found.");
            return PublisherNotFound;
        }
    }
}
