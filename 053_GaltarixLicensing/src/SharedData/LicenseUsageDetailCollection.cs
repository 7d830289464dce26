/*
 * Keeps LicenseUsageDetailData items in a list that is re-sorted after every Add and AddRange, so
 * enumeration, ToString and CompareTo always see the order given by
 * LicenseUsageDetailData.CompareTo. The list is the only data member serialized by the data
 * contract. Clone builds a new list that holds the same item references. Collections compare first
 * by count and then item by item in sorted order.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.Text;

namespace Galtarix.Licensing.SharedData
{
    [DataContract]
    class LicenseUsageDetailCollection : IEnumerable<LicenseUsageDetailData>, IComparable<LicenseUsageDetailCollection>
    {
        /// <summary>
        /// The capacity of 11 only preallocates space and places no limit on the count.
        /// </summary>
        [DataMember] readonly List<LicenseUsageDetailData> _licenses = new List<LicenseUsageDetailData>(11);

        public IEnumerator<LicenseUsageDetailData> GetEnumerator()
        {
            return _licenses.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public void Add(LicenseUsageDetailData data)
        {
            _licenses.Add(data);
            // List.Sort is not stable, so items that compare as 0 may end up in any relative
            // order.
            _licenses.Sort();
        }

        public void AddRange(IEnumerable<LicenseUsageDetailData> collection)
        {
            _licenses.AddRange(collection);
            _licenses.Sort();
        }

        public int Count
        {
            get { return _licenses.Count; }
        }

        public LicenseUsageDetailCollection Clone()
        {
            LicenseUsageDetailCollection clone = new LicenseUsageDetailCollection();
            clone.AddRange(_licenses);
            return clone;
        }

        /// <summary>
        /// A null other sorts first, and a shorter collection sorts before a longer one; for
        /// example, counts 2 and 3 give -1 without any items being compared.
        /// </summary>
        public int CompareTo(LicenseUsageDetailCollection other)
        {
            if (other == null) return 1;

            int result = Count.CompareTo(other.Count);
            if (result != 0) return result;

            // Both arrays have the same length here because differing counts already returned, so
            // indexing the other array by i stays in range.
            LicenseUsageDetailData[] thisLicenses = _licenses.ToArray();
            LicenseUsageDetailData[] otherLicenses = other._licenses.ToArray();

            for (int i = 0; i < thisLicenses.Length; i++)
            {
                LicenseUsageDetailData thisData = thisLicenses[i];
                LicenseUsageDetailData otherData = otherLicenses[i];
                result = thisData.CompareTo(otherData);
                if (result != 0) return result;
            }

            return 0;
        }

        public override string ToString()
        {
            StringBuilder stringBuilder = new StringBuilder();
            foreach (LicenseUsageDetailData licenseUsageDetailData in this)
            {
                stringBuilder.AppendLine(licenseUsageDetailData.ToString());
            }
            return stringBuilder.ToString();
        }
    }
}
