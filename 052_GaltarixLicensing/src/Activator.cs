/*
 * Compares license sets by their license lines. A set comparer hands each pair of line collections
 * to a line comparer that is built from the same type list. Only lines whose exact runtime type is
 * in that list are compared. Each such line is paired with the line of the same type and LicenseID
 * in the other collection, and their GetLine text decides the order. The derived classes only
 * choose the type list.
 */
namespace Galtarix.Licensing
{
    using System.Collections.Generic;
    using System.Linq;
    using Galtarix.Licensing.Activation.LicenseTypes;

    /// <summary>
    /// For actually sorting license sets around.
    /// </summary>
    internal class LicenseSetComparer : IComparer<LicenseSet>
    {
        private readonly IList<System.Type> types;

        internal LicenseSetComparer(IList<System.Type> types)
        {
            this.types = types;
        }

        /// <summary>
        /// Runs the one-way check in both directions, because each pass looks only at the first
        /// argument's lines. A line that exists only in y is caught by the second pass, whose value
        /// is returned unchanged.
        /// </summary>
        public int Compare(LicenseSet x, LicenseSet y)
        {
            int checkCompare = this.CompareOneWay(x, y);

            if (checkCompare != 0)
            {
                return checkCompare;
            }

            checkCompare = this.CompareOneWay(y, x);

            if (checkCompare != 0)
            {
                return checkCompare;
            }

            return 0;
        }

        private int CompareOneWay(LicenseSet x, LicenseSet y)
        {
            // Two null sets compare equal, and a null x sorts before anything else.
            if (x == null)
            {
                if (y == null)
                {
                    return 0;
                }

                return -1;
            }

            // A new line comparer is built on every call, always with this comparer's type list.
            LicenseLineComparer lineComparer = new LicenseLineComparer(this.types);
            return lineComparer.Compare(x.LicenseLines, y.LicenseLines);
        }
    }

    /// <summary>
    /// Sort type used to cast all the license lines to their license line type so the compare
    /// of before and after lines is simpler.
    /// </summary>
    internal class DefaultLicenseSetComparer : LicenseSetComparer
    {
        internal DefaultLicenseSetComparer()
            : base(CreateTypes())
        {
        }

        /// <summary>
        /// Lines of any type not in these seven, for example LicenseName, are skipped and never
        /// affect the result.
        /// </summary>
        private static IList<System.Type> CreateTypes()
        {
            List<System.Type> types = new List<System.Type>();
            types.Add(typeof(DateUnlock));
            types.Add(typeof(EvaluationLicense));
            types.Add(typeof(LicenseHeader));
            types.Add(typeof(StationLicense));
            types.Add(typeof(SystemLicense));
            types.Add(typeof(MachineIdLicense2));
            types.Add(typeof(VolumeLicense));
            return types;
        }
    }

    /// <summary>
    /// Sort type used to cast all the license lines to their license line type so the compare
    /// of before and after lines is simpler.
    /// </summary>
    internal class LicenseNameSetComparer : LicenseSetComparer
    {
        internal LicenseNameSetComparer()
            : base(CreateTypes())
        {
        }

        /// <summary>
        /// Only LicenseName lines are compared, so two sets whose name lines match compare equal
        /// whatever their other lines hold.
        /// </summary>
        private static IList<System.Type> CreateTypes()
        {
            List<System.Type> types = new List<System.Type>();
            types.Add(typeof(LicenseName));
            return types;
        }
    }

    /// <summary>
    /// Sort to compare each license base on its license type ID.
    /// </summary>
    internal class LicenseLineComparer : IComparer<IEnumerable<LicenseType>>
    {
        private readonly IList<System.Type> types;

        internal LicenseLineComparer(IList<System.Type> types)
        {
            this.types = types;
        }

        public int Compare(IEnumerable<LicenseType> x, IEnumerable<LicenseType> y)
        {
            // Both inputs become lists so that each can be walked several times, once per pass and
            // once per lookup, without running a lazy source again.
            List<LicenseType> xList = x.ToList();
            List<LicenseType> yList = y.ToList();

            int checkCompare = this.CompareOneWay(xList, yList);

            if (checkCompare != 0)
            {
                return checkCompare;
            }

            checkCompare = this.CompareOneWay(yList, xList);
            if (checkCompare != 0)
            {
                return checkCompare;
            }

            return 0;
        }

        private int CompareOneWay(IEnumerable<LicenseType> x, IEnumerable<LicenseType> y)
        {
            if (x == null)
            {
                if (y == null)
                {
                    return 0;
                }

                return -1;
            }

            foreach (LicenseType xl in x)
            {
                // List membership tests the exact runtime type, so a subclass of a listed type is
                // ignored unless it is listed itself.
                if (this.types.Contains(xl.GetType()))
                {
                    LicenseType yl = this.FindMatchingLine(xl, y);
                    if (yl == null)
                    {
                        // A listed line with no counterpart in y makes x sort first.
                        return -1;
                    }

                    // The first listed line, taken in x's order, whose text differs decides the
                    // result by ordinal comparison.
                    int lineCompare = string.CompareOrdinal(xl.GetLine(), yl.GetLine());

                    if (lineCompare != 0)
                    {
                        return lineCompare;
                    }
                }
            }

            return 0;
        }

        private LicenseType FindMatchingLine(LicenseType lineToFind, IEnumerable<LicenseType> list)
        {
            // Returns the first line in list order with the same exact type and the same
            // LicenseID, or null. For example, an EvaluationLicense with ID 5 only pairs with an
            // EvaluationLicense that also has ID 5.
            return (from line in list where lineToFind.GetType() == line.GetType() select line).FirstOrDefault(line => lineToFind.LicenseID == line.LicenseID);
        }
    }

    /// <summary>
    /// Sort type used to cast all the license lines to their license line type so the compare
    /// of before and after lines is simpler.
    /// </summary>
    internal class DefaultLicenseLineComparer : LicenseLineComparer
    {
        internal DefaultLicenseLineComparer()
            : base(CreateTypes())
        {
        }

        /// <summary>
        /// Lists five types. Unlike the default set comparer, it leaves out StationLicense and
        /// VolumeLicense.
        /// </summary>
        private static IList<System.Type> CreateTypes()
        {
            List<System.Type> types = new List<System.Type>();
            types.Add(typeof(DateUnlock));
            types.Add(typeof(EvaluationLicense));
            types.Add(typeof(LicenseHeader));
            types.Add(typeof(SystemLicense));
            types.Add(typeof(MachineIdLicense2));
            return types;
        }
    }
}
