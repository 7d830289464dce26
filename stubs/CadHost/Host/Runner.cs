// Stand-in for the CAD system: the host's start. It opens one drawing, loads the plug-ins, starts them
// through IExtensionApplication.Initialize, runs the named commands and LISP calls in turn, stops the
// plug-ins with Terminate and, with --save, writes the drawing back. Its own commands: DELAY (see
// MainThread) and INFOCENTER (see InfoCenterToolBar). With --ribbon it makes the ribbon
// items that the file names once the plug-ins have started, and RIBBON acts on them (see Ribbon).
// A command named with a leading '-' runs in its command-line form.
// CONTEXTMENU opens the context menu of a picked object (see ContextMenu).
//   mono CadHost.exe [--drawing FILE] [--save FILE] [--ribbon FILE] <plugin.dll>... <COMMAND or "(lispfunction args)">...
// A call "js:name JSON" calls the plug-ins' JavaScript callback of that name with the JSON argument, as
// the host's web pages do, and prints what it answers.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;

namespace CadHost
{
    public static class Runner
    {
        [STAThread]
        public static int Main(string[] args)
        {
            return Run(args, Console.In, Console.Out);
        }

        /// <summary>Runs the host as Main does, with the given input (prompt answers) and output (messages).</summary>
        public static int Run(string[] args, TextReader input, TextWriter output)
        {
            string drawing = null, save = null, ribbonFile = null;
            var plugins = new List<string>();
            var calls = new List<string>();
            for (int i = 0; i < args.Length; i++)
            {
                if ((args[i] == "--drawing" || args[i] == "--save" || args[i] == "--ribbon") && i + 1 < args.Length)
                {
                    if (args[i] == "--drawing") drawing = args[++i]; else if (args[i] == "--save") save = args[++i]; else ribbonFile = args[++i];
                }
                else if (args[i].EndsWith(".dll", StringComparison.OrdinalIgnoreCase))
                    plugins.Add(Path.GetFullPath(args[i]));
                else
                    calls.Add(args[i]);
            }
            if (plugins.Count == 0)
            {
                output.WriteLine("usage: CadHost.exe [--drawing FILE] [--save FILE] [--ribbon FILE] <plugin.dll>... <COMMAND or (lispfunction args)>...");
                return 2;
            }

            var editor = new Editor(input, output);
            ObjectScaleCommandLine.Register();
            Database database;
            try
            {
                database = drawing == null ? new Database() : Database.Read(drawing);
            }
            catch (System.Exception ex) when (ex is IOException || ex is FormatException || ex is ArgumentException || ex is InvalidOperationException)
            {
                output.WriteLine("; error: cannot open the drawing: " + ex.Message);
                return 2;
            }
            bool readOnly = drawing != null && new FileInfo(drawing).IsReadOnly;
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument =
                new Document(drawing == null ? "Drawing1.dwg" : Path.GetFileName(drawing), database, editor, readOnly);

            MainThread.Mend();
            // As on Windows, the programs beside the host (Dwg2Spd.exe) are found by name: its folder goes first on PATH.
            string hostFolder = Path.GetDirectoryName(typeof(Runner).Assembly.Location);
            if (!(Environment.GetEnvironmentVariable("PATH") ?? "").StartsWith(hostFolder + Path.PathSeparator))
                Environment.SetEnvironmentVariable("PATH", hostFolder + Path.PathSeparator + Environment.GetEnvironmentVariable("PATH"));
            Autodesk.Windows.ComponentManager.Start();

            ResolveEventHandler resolve = (s, e) => FindBeside(plugins, e.Name);
            AppDomain.CurrentDomain.AssemblyResolve += resolve;
            int status = 0;
            try
            {
                var apps = new List<IExtensionApplication>();
                var assemblies = new List<Assembly>();
                var commands = new Dictionary<string, MethodInfo>(StringComparer.OrdinalIgnoreCase);
                var lisp = new Dictionary<string, MethodInfo>(StringComparer.OrdinalIgnoreCase);
                var javaScript = new Dictionary<string, MethodInfo>();
                // The host's own LISP functions (those of its services), then the plug-ins' commands and functions.
                foreach (MethodInfo method in typeof(Runner).Assembly.GetTypes().SelectMany(t => t.GetMethods(BindingFlags.Public | BindingFlags.Static)))
                    foreach (LispFunctionAttribute a in method.GetCustomAttributes(typeof(LispFunctionAttribute), false))
                        lisp[a.GlobalName] = method;
                foreach (MethodInfo method in typeof(HostCommands).GetMethods(BindingFlags.Public | BindingFlags.Static))
                    foreach (CommandMethodAttribute a in method.GetCustomAttributes(typeof(CommandMethodAttribute), false))
                        commands[a.GlobalName] = method;
                foreach (string path in plugins)
                {
                    Type[] types;
                    try
                    {
                        assemblies.Add(Assembly.LoadFrom(path));
                        types = assemblies.Last().GetTypes();
                    }
                    catch (ReflectionTypeLoadException ex)
                    {
                        types = ex.Types.Where(t => t != null).ToArray();
                    }
                    foreach (Type type in types)
                    {
                        MethodInfo[] methods;
                        try
                        {
                            methods = type.GetMethods(BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static);
                        }
                        catch (TypeLoadException)
                        {
                            continue; // Its members name types that can't be loaded here (WPF under Mono): no commands.
                        }
                        foreach (MethodInfo method in methods)
                        {
                            try
                            {
                                foreach (CommandMethodAttribute a in method.GetCustomAttributes(typeof(CommandMethodAttribute), false))
                                    commands[a.GlobalName] = method;
                                foreach (LispFunctionAttribute a in method.GetCustomAttributes(typeof(LispFunctionAttribute), false))
                                    lisp[a.GlobalName] = method;
                                foreach (JavaScriptCallbackAttribute a in method.GetCustomAttributes(typeof(JavaScriptCallbackAttribute), false))
                                    javaScript[a.Name] = method;
                            }
                            catch (System.Exception ex) when (ex is IOException || ex is TypeLoadException)
                            {
                                // Its signature names a type that can't be loaded here (WPF under Mono): no command.
                            }
                        }
                    }
                    foreach (Type type in types.Where(IsApplication))
                    {
                        var app = (IExtensionApplication)Activator.CreateInstance(type);
                        apps.Add(app);
                        if (!Guard(output, () => app.Initialize()))
                            status = 1;
                    }
                }

                Ribbon ribbon = null;
                if (ribbonFile != null)
                {
                    ribbon = Ribbon.Load(ribbonFile, assemblies, output, out bool made);
                    if (!made)
                        status = 1;
                }

                var instances = new Dictionary<Type, object>();
                pluginCommands = commands;
                runCommand = name => commands.TryGetValue(name, out MethodInfo m) ? RunCommand(name, ((CommandMethodAttribute)m.GetCustomAttributes(typeof(CommandMethodAttribute), false).First(a => ((CommandMethodAttribute)a).GlobalName.Equals(name, StringComparison.OrdinalIgnoreCase))).Flags, () => m.Invoke(InstanceFor(m, instances), null), output)
                    : added.TryGetValue(name, out var c) && RunCommand(name, c.Flags, () => c.Callback(), output);
                foreach (string call in calls)
                {
                    output.WriteLine("Command: " + call);
                    bool ok;
                    if (call.TrimStart().StartsWith("("))
                        ok = CallLisp(call, lisp, instances, output);
                    else if (call.StartsWith("js:"))
                        ok = CallJavaScript(call.Substring(3), javaScript, output);
                    else if (ribbon != null && call.Equals("RIBBON", StringComparison.OrdinalIgnoreCase))
                        ok = ribbon.Run(input, output);
                    else if (call.Equals("DELAY", StringComparison.OrdinalIgnoreCase))
                        ok = int.TryParse(editor.GetString("Enter delay time (in milliseconds)").StringResult, out int ms) && Guard(output, () => MainThread.Delay(ms));
                    else if (call.Equals("INFOCENTER", StringComparison.OrdinalIgnoreCase))
                        ok = Autodesk.Windows.ComponentManager.InfoCenterToolBar.Run(Autodesk.Windows.ComponentManager.InfoCenterPaletteManager, output);
                    else if (call.Equals("CONTEXTMENU", StringComparison.OrdinalIgnoreCase))
                        ok = ContextMenu.Run(input, output);
                    else if (HasCommand(call) || call.StartsWith("-") && HasCommand(call.Substring(1)))
                    {
                        // A leading '-' runs the command's command-line form.
                        editor.CommandLineForm = call.StartsWith("-");
                        ok = RunCommand(HasCommand(call) ? call : call.Substring(1), false);
                        editor.CommandLineForm = false;
                    }
                    else
                    {
                        output.WriteLine("Unknown command \"" + call + "\".");
                        ok = false;
                    }
                    if (!ok)
                        status = 1;
                }

                foreach (var app in apps)
                    Guard(output, () => app.Terminate());
                if (save != null)
                    database.Write(save);
            }
            finally
            {
                AppDomain.CurrentDomain.AssemblyResolve -= resolve;
                output.Flush();
            }
            return status;
        }

        private static bool CallLisp(string call, Dictionary<string, MethodInfo> lisp, Dictionary<Type, object> instances, TextWriter output)
        {
            List<string> tokens = Tokenize(call.Trim().TrimStart('(').TrimEnd(')'));
            if (tokens.Count == 0 || !lisp.TryGetValue(tokens[0], out MethodInfo method))
            {
                output.WriteLine("; error: no function definition: " + (tokens.Count == 0 ? "" : tokens[0]));
                return false;
            }
            var args = new ResultBuffer(tokens.Skip(1).Select(ToTypedValue).ToArray());
            object result = null;
            bool ok = Guard(output, () => result = method.Invoke(InstanceFor(method, instances), new object[] { args }));
            if (ok)
                output.WriteLine(ToLisp(result));
            return ok;
        }

        private static List<string> Tokenize(string text)
        {
            var tokens = new List<string>();
            int i = 0;
            while (i < text.Length)
            {
                if (char.IsWhiteSpace(text[i])) { i++; continue; }
                int start = i;
                if (text[i] == '"')
                {
                    i = text.IndexOf('"', i + 1);
                    i = i < 0 ? text.Length : i + 1;
                }
                else
                    while (i < text.Length && !char.IsWhiteSpace(text[i])) i++;
                tokens.Add(text.Substring(start, i - start));
            }
            return tokens;
        }

        private static TypedValue ToTypedValue(string token)
        {
            if (token.StartsWith("\""))
                return new TypedValue((int)LispDataType.Text, token.Trim('"'));
            if (token.Equals("T", StringComparison.OrdinalIgnoreCase))
                return new TypedValue((int)LispDataType.T_atom, true);
            if (token.Equals("nil", StringComparison.OrdinalIgnoreCase))
                return new TypedValue((int)LispDataType.Nil, null);
            return new TypedValue((int)LispDataType.Text, token);
        }

        /// <summary>The host's own function returns a file name or nothing; a plug-in's, a list (nil when empty).</summary>
        private static string ToLisp(object value)
        {
            if (value is ResultBuffer list)
            {
                var items = list.AsArray().Where(v => v.TypeCode != (short)LispDataType.ListBegin && v.TypeCode != (short)LispDataType.ListEnd).ToList();
                return items.Count == 0 ? "nil" : "(" + string.Join(" ", items.Select(v => ToLisp(v.Value))) + ")";
            }
            return value == null ? "nil" : "\"" + value + "\"";
        }

        private static object InstanceFor(MethodInfo method, Dictionary<Type, object> instances)
        {
            if (method.IsStatic)
                return null;
            if (!instances.TryGetValue(method.DeclaringType, out object instance))
                instances[method.DeclaringType] = instance = Activator.CreateInstance(method.DeclaringType);
            return instance;
        }

        /// <summary>A plug-in class that implements IExtensionApplication; a class that can't be loaded here (one whose fields are WPF's under Mono) is none.</summary>
        private static bool IsApplication(Type type)
        {
            try
            {
                return typeof(IExtensionApplication).IsAssignableFrom(type) && type.IsClass && !type.IsAbstract;
            }
            catch (TypeLoadException)
            {
                return false;
            }
        }

        /// <summary>Runs a plug-in call; an exception is reported on the command line and the host goes on.</summary>
        internal static bool Guard(TextWriter output, Action action)
        {
            try
            {
                action();
                return true;
            }
            catch (System.Exception ex)
            {
                if (ex is TargetInvocationException && ex.InnerException != null)
                    ex = ex.InnerException;
                output.WriteLine("; error: " + ex.GetType().Name + ": " + ex.Message + (Environment.GetEnvironmentVariable("P013B_TRACE") != null ? ex.ToString() : ""));
                return false;
            }
        }

        private static Assembly FindBeside(List<string> plugins, string name)
        {
            string file = new AssemblyName(name).Name + ".dll";
            foreach (string dir in plugins.Select(Path.GetDirectoryName).Distinct())
                if (File.Exists(Path.Combine(dir, file)))
                    return Assembly.LoadFrom(Path.Combine(dir, file));
            return null;
        }

        /// <summary>Calls the JavaScript callback "name JSON" (the argument "{}" when none is given) and prints its answer.</summary>
        private static bool CallJavaScript(string call, Dictionary<string, MethodInfo> javaScript, TextWriter output)
        {
            string[] parts = call.Trim().Split(new[] { ' ' }, 2);
            if (!javaScript.TryGetValue(parts[0], out MethodInfo method))
            {
                output.WriteLine("; error: no JavaScript callback: " + parts[0]);
                return false;
            }
            object result = null;
            // The page's bridge waits for an asynchronous callback's answer; its continuations run on the thread pool.
            var context = System.Threading.SynchronizationContext.Current;
            System.Threading.SynchronizationContext.SetSynchronizationContext(null);
            bool ok;
            try
            {
                ok = Guard(output, () =>
                {
                    result = method.Invoke(null, new object[] { parts.Length > 1 ? parts[1] : "{}" });
                    if (result is System.Threading.Tasks.Task<string> task)
                        result = task.GetAwaiter().GetResult();
                });
            }
            finally
            {
                System.Threading.SynchronizationContext.SetSynchronizationContext(context);
            }
            if (ok)
                output.WriteLine(result);
            return ok;
        }

        private static readonly List<(string Name, CommandFlags Flags)> running = new List<(string, CommandFlags)>();
        private static readonly Dictionary<string, (CommandFlags Flags, Autodesk.AutoCAD.Internal.CommandCallback Callback)> added =
            new Dictionary<string, (CommandFlags, Autodesk.AutoCAD.Internal.CommandCallback)>(StringComparer.OrdinalIgnoreCase);
        private static Func<string, bool> runCommand = name => false;
        private static Dictionary<string, MethodInfo> pluginCommands = new Dictionary<string, MethodInfo>();

        internal static bool HasCommand(string globalName)
        {
            return pluginCommands.ContainsKey(globalName) || added.ContainsKey(globalName);
        }

        /// <summary>The commands that run now, the outermost first (a transparent one runs inside another).</summary>
        internal static IReadOnlyList<(string Name, CommandFlags Flags)> RunningCommands => running;

        /// <summary>A command that a plug-in or a host module adds while the host runs (Utils.AddCommand); null removes it.</summary>
        internal static void SetCommand(string globalName, CommandFlags flags, Autodesk.AutoCAD.Internal.CommandCallback callback)
        {
            if (callback == null)
                added.Remove(globalName);
            else
                added[globalName] = (flags, callback);
        }

        /// <summary>
        /// Runs a command by its global name (a leading "_" is dropped), as the command line does: from
        /// code (Editor.Command) or typed at a prompt as 'NAME (transparent). False when no plug-in has
        /// the command or it failed.
        /// </summary>
        internal static bool RunCommand(string name, bool transparent)
        {
            return runCommand(name.TrimStart('_'));
        }

        /// <summary>Runs a command, telling the document's listeners when it starts and when it has ended. A command
        /// flagged NoTileMode is refused, with a message, in model space (TILEMODE 1).</summary>
        private static bool RunCommand(string name, CommandFlags flags, Action command, TextWriter output)
        {
            Document document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if ((flags & CommandFlags.NoTileMode) != 0 && document != null && document.Database.TileMode)
            {
                output.WriteLine("** " + name.ToUpperInvariant() + " is not allowed in model space (TILEMODE 1) **");
                return true;
            }
            running.Add((name.ToUpperInvariant(), flags));
            try
            {
                document?.OnCommandWillStart(name.ToUpperInvariant());
                bool ok = Guard(output, command);
                document?.OnCommandDone(name.ToUpperInvariant(), ok ? 0 : 2);
                return ok;
            }
            finally
            {
                running.RemoveAt(running.Count - 1);
            }
        }
    }
}
