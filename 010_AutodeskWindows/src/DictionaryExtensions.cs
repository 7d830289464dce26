/*
 * Returns the stored value, or the type's default (null for reference types) when the key is
 * absent.
 */
using System.Collections.Generic;

namespace Autodesk.Windows
{
    internal static class DictionaryExtensions
    {
        public static TValue TryGetValueOrDefault<TKey, TValue>(this IDictionary<TKey, TValue> dictionary, TKey key)
            => dictionary.TryGetValue(key, out TValue value) ? value : default;
    }
}
