// Stand-in for the CAD system: its ribbon, without a window. On the CAD system the ribbon makes the items
// that a plug-in's ribbon customization names and shows them; here a ribbon file names them, one a line:
//   ; comment
//   <type> [<property>=<value>]...   a new item of that type, with those properties, which the ribbon
//                                    makes its live item from (CopyFrom)
//   <type>.<static member>[.<member>]...
//                                    an item that the plug-in shares (the customization binds to it as is)
// The command RIBBON lets the user act on the items, one action a line, up to an empty line:
//   <item number> <member>[.<member>]... [<value>]
// A true/false member is clicked (turned over); a text or number member is typed (the value); any other
// member is chosen: the value is the number of an entry of the item's list of that kind. Without a
// value, any other member is only shown. Each action shows the member as it then stands. "Click" on a
// button runs its command handler.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;

namespace CadHost
{
    internal sealed class Ribbon
    {
        private readonly List<object> items = new List<object>();

        /// <summary>Makes the items that the file names from the plug-ins' types; a line that names none is reported.</summary>
        internal static Ribbon Load(string path, IEnumerable<Assembly> assemblies, TextWriter output, out bool ok)
        {
            var ribbon = new Ribbon();
            ok = true;
            string[] lines = new string[0];
            try
            {
                lines = File.ReadAllLines(path);
            }
            catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException)
            {
                output.WriteLine("; error: cannot open the ribbon file: " + ex.Message);
                ok = false;
            }
            foreach (string raw in lines)
            {
                string line = raw.Trim();
                if (line.Length == 0 || line.StartsWith(";"))
                    continue;
                string[] parts = line.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
                if (Runner.Guard(output, () => ribbon.items.Add(Make(parts, assemblies))))
                    output.WriteLine("Ribbon: " + ribbon.items.Count + " " + line);
                else
                {
                    output.WriteLine("; error: ribbon item not made: " + line);
                    ok = false;
                }
            }
            return ribbon;
        }

        private static object Make(string[] parts, IEnumerable<Assembly> assemblies)
        {
            string[] names = parts[0].Split('.');
            for (int n = names.Length; n > 0; n--)
            {
                string typeName = string.Join(".", names.Take(n));
                Type type = assemblies.Select(a => a.GetType(typeName)).FirstOrDefault(t => t != null);
                if (type == null)
                    continue;
                if (n < names.Length)
                {
                    object shared = Member(type, names[n]).GetValue(null);
                    foreach (string name in names.Skip(n + 1))
                        shared = Member(shared.GetType(), name).GetValue(shared);
                    return shared;
                }
                object definition = Activator.CreateInstance(type);
                foreach (string setting in parts.Skip(1))
                {
                    int eq = setting.IndexOf('=');
                    if (eq <= 0)
                        throw new FormatException("expected <property>=<value>: " + setting);
                    var m = Member(type, setting.Substring(0, eq));
                    m.SetValue(definition, Convert.ChangeType(setting.Substring(eq + 1), m.Type, CultureInfo.InvariantCulture));
                }
                object live = Activator.CreateInstance(type);
                type.GetMethod("CopyFrom").Invoke(live, new[] { definition });
                return live;
            }
            throw new ArgumentException("no plug-in has the type");
        }

        /// <summary>Reads the user's actions up to an empty line; false when one named no item or member.</summary>
        internal bool Run(TextReader input, TextWriter output)
        {
            bool ok = true;
            string line;
            while (!string.IsNullOrWhiteSpace(line = input.ReadLine()))
            {
                string[] parts = line.Trim().Split(new[] { ' ', '\t' }, 3, StringSplitOptions.RemoveEmptyEntries);
                ok &= Runner.Guard(output, () =>
                {
                    if (parts.Length < 2 || !int.TryParse(parts[0], out int number) || number < 1 || number > items.Count)
                        throw new FormatException("expected <item number 1-" + items.Count + "> <member> [<value>]");
                    object owner = items[number - 1];
                    string[] path = parts[1].Split('.');
                    foreach (string name in path.Take(path.Length - 1))
                        owner = Member(owner.GetType(), name).GetValue(owner);
                    if (owner is Autodesk.Windows.RibbonButton button && path.Last() == "Click")
                    {
                        output.WriteLine("Ribbon: " + number + " Click");
                        if (!button.Click())
                            output.WriteLine("Ribbon: " + number + " is disabled");
                        return;
                    }
                    var m = Member(owner.GetType(), path.Last());
                    if (m.Type == typeof(bool))
                        m.SetValue(owner, !(bool)m.GetValue(owner));
                    else if (parts.Length > 2 && (m.Type == typeof(string) || m.Type.IsPrimitive))
                        m.SetValue(owner, Convert.ChangeType(parts[2], m.Type, CultureInfo.InvariantCulture));
                    else if (parts.Length > 2)
                        m.SetValue(owner, Choice(items[number - 1], m.Type, parts[2]));
                    output.WriteLine("Ribbon: " + number + " " + parts[1] + " = " + Show(m.GetValue(owner)));
                });
            }
            return ok;
        }

        /// <summary>The entry (numbered from 1) of the item's first list that holds entries of the type.</summary>
        private static object Choice(object item, Type type, string number)
        {
            foreach (PropertyInfo p in item.GetType().GetProperties().Where(p => typeof(IList).IsAssignableFrom(p.PropertyType) && p.GetIndexParameters().Length == 0))
            {
                var list = ((IList)p.GetValue(item))?.Cast<object>().Where(type.IsInstanceOfType).ToList();
                if (list == null || list.Count == 0)
                    continue;
                if (!int.TryParse(number, out int i) || i < 1 || i > list.Count)
                    throw new FormatException("expected an entry 1-" + list.Count + " of " + p.Name + ": " + string.Join(", ", list.Select(Show)));
                return list[i - 1];
            }
            throw new ArgumentException("the item lists nothing to choose");
        }

        /// <summary>A value as the ribbon shows it; an object by its type and its Name or Text.</summary>
        private static string Show(object value)
        {
            if (value == null || value is string || value.GetType().IsPrimitive || value.GetType().IsEnum)
                return Convert.ToString(value, CultureInfo.InvariantCulture) ?? "(none)";
            PropertyInfo shown = value.GetType().GetProperty("Name") ?? value.GetType().GetProperty("Text");
            return value.GetType().Name + (shown == null ? "" : " \"" + shown.GetValue(value) + "\"");
        }

        /// <summary>The public property or field: its type, and how to read and write it.</summary>
        private static (Type Type, Func<object, object> GetValue, Action<object, object> SetValue) Member(Type type, string name)
        {
            PropertyInfo p = type.GetProperty(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static);
            if (p != null)
                return (p.PropertyType, p.GetValue, p.SetValue);
            FieldInfo f = type.GetField(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static);
            if (f != null)
                return (f.FieldType, f.GetValue, f.SetValue);
            throw new MissingMemberException(type.Name, name);
        }
    }
}
