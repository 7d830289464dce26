/*
 * Keeps two dictionaries, one per direction, that Add always fills together, so a pair can be
 * looked up by either value and enumeration yields the pairs in first-to-second form.
 */
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.Windows
{
    /// <summary>
    /// Pairs looked up from either side; Add refuses a value already on its side.
    /// </summary>
    internal sealed class BiDictionary<T1, T2> : IEnumerable<KeyValuePair<T1, T2>>
    {
        private readonly Dictionary<T1, T2> _firstToSecond = new Dictionary<T1, T2>();
        private readonly Dictionary<T2, T1> _secondToFirst = new Dictionary<T2, T1>();

        public void Add(T1 first, T2 second)
        {
            // A repeated second value is rejected here before either dictionary changes. A
            // repeated first value makes the next Add throw before the reverse entry is written,
            // so both maps keep the same pairs.
            if (_secondToFirst.ContainsKey(second))
                throw new System.ArgumentException("The second value is already paired.", nameof(second));

            _firstToSecond.Add(first, second);
            _secondToFirst.Add(second, first);
        }

        public T1 TryGetFirstOrDefault(T2 second, T1 defaultValue)
            => _secondToFirst.TryGetValue(second, out T1 first) ? first : defaultValue;

        public T2 TryGetSecondOrDefault(T1 first, T2 defaultValue)
            => _firstToSecond.TryGetValue(first, out T2 second) ? second : defaultValue;

        /// <summary>
        /// Enumerates the forward map only; the reverse map holds the same pairs.
        /// </summary>
        public IEnumerator<KeyValuePair<T1, T2>> GetEnumerator() => _firstToSecond.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
