/*
 * A named waypoint that carries typed attributes and hands itself to Proxy.Instance when reached.
 * Names and keys given as enum indexes are turned into strings by Proxy, so both routes fill the
 * same string-keyed dictionary.
 */
using System;
using System.Collections.Generic;

namespace CollaborationUtils
{
    public partial class AdpWaypoint
    {
        public class AttributeValue<T> : IAttributeValue
        {
            public T Value { get; }
            public AttributeValue(T value)
            {
                Value = value;
            }
        }

        public string Name { get; set; }
        public Dictionary<string, IAttributeValue> Attributes { get; }

        public AdpWaypoint(string name)
        {
            this.Name = name;
            this.Attributes = new Dictionary<string, IAttributeValue>();
        }

        public AdpWaypoint(WaypointNames nameIndex)
        {
            this.Name = Proxy.Instance.GetWaypointName(nameIndex);
            this.Attributes = new Dictionary<string, IAttributeValue>();
        }

        public void addAttribute<T>(String key, T value)
        {
            // This is an indexer assignment, so adding an existing key replaces its value and may
            // change its stored type.
            this.Attributes[key] = new AttributeValue<T>(value);
        }

        public void addAttribute<T>(WaypointAttributes keyIndex, T value)
        {
            this.Attributes[Proxy.Instance.GetWaypointAttributeName(keyIndex)] = new AttributeValue<T>(value);
        }

        public AttributeValue<T> getAttributeValueObject<T>(String key)
        {
            // The match is on the exact wrapper type. After addAttribute("n", 5) the entry is
            // AttributeValue<int>, so a lookup with T = long or object returns null.
            if (this.Attributes.ContainsKey(key) && typeof(AttributeValue<T>).IsInstanceOfType(this.Attributes[key]))
            {
                return (AttributeValue<T>)this.Attributes[key];
            }
            return null;
        }

        public bool isAttribute<T>(String key)
        {
            return getAttributeValueObject<T>(key) != null;
        }

        public T getAttributeValue<T>(String key)
        {
            AttributeValue<T> attr = getAttributeValueObject<T>(key);
            // A missing or mismatched key yields default(T), which looks the same as a stored
            // default; isAttribute tells them apart.
            return attr != null ? attr.Value : default(T);
        }

        public void reached()
        {
            Proxy.Instance.WayPointReached(this);
        }
    }
}
