/*
 * Resolves a type name string to a Type by probing assemblies, with generic support limited to one
 * type argument. FindTypeInLoadedAssemblies first tries assemblies that have already produced a
 * match, then scans every assembly in the current AppDomain and remembers the one that matched.
 * getTypeFromAssembly does the lookup in a single assembly and recurses through
 * FindTypeInLoadedAssemblies to resolve a generic argument.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Reflection;

namespace Autodesk.AutoCAD.JsonSerializable
{
    public class TypeSearchUtil
    {
        /// <summary>
        /// Shared static list that only grows; it lets repeated lookups skip the full AppDomain
        /// scan.
        /// </summary>
        private static List<Assembly> CachedAssemblies = new List<Assembly>();

        private static Type getTypeFromAssembly(Assembly assembly, string typeName)
        {
            Type classType = null;
            if (typeName.Contains("`"))
            {
                // Reads the arity between the backtick and the first '['; names with two or more
                // arguments, such as Map`2[...], return null.
                if (int.Parse(typeName.Substring(typeName.IndexOf('`') + 1, typeName.IndexOf('[') - typeName.IndexOf('`') - 1)) > 1)
                {
                    return null;
                }

                string[] typeParts = typeName.Split('`');
                string genericTypeName = typeParts[0] + "`1";
                Type genericType = assembly.GetType(genericTypeName);

                if (genericType == null)
                {
                    return null;
                }

                // For Ns.Box`1[System.Int32], part 1 is "1[System.Int32]". Dropping the digit and
                // the brackets, then cutting at any comma, leaves System.Int32.
                Type typeArg = FindTypeInLoadedAssemblies(typeParts[1].Remove(0, 1).Trim(new char[] { '[', ']' }).Split(',')[0].Trim());

                if (typeArg == null)
                {
                    return null;
                }

                classType = genericType.MakeGenericType(typeArg);
            }
            else
            {
                classType = assembly.GetType(typeName);
            }

            return classType;
        }

        public static Type FindTypeInLoadedAssemblies(string typeName)
        {
            foreach (var assembly in CachedAssemblies)
            {
                Type type = getTypeFromAssembly(assembly, typeName);
                if (type != null)
                {
                    return type;
                }
            }

            Assembly[] assemblies = AppDomain.CurrentDomain.GetAssemblies();
            foreach (var assembly in assemblies)
            {
                Type type = getTypeFromAssembly(assembly, typeName);
                if (type != null)
                {
                    // Only assemblies that produced a match are cached, so they are searched first
                    // on later calls.
                    CachedAssemblies.Add(assembly);
                    return type;
                } 
            }

            return null;
        }
    }
}
