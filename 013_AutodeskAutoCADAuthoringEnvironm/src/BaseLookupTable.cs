/*
 * Enums for lookup-table code: validation outcomes, row and column kinds, and numeric weights for
 * three special row kinds.
 */
namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    internal enum ValidationError
    {
        Success,
        NoLookupParameter,
        NullsInInputOrOutput,
        InvalidValueInInput,
        DuplicateRowsInInput
    }

    internal enum RowType
    {
        Data = 1,
        DefaultNew = 2,
        New = 3,
        Unmatched = 4,
        Invertible = 5
    }

    internal enum RowWeight
    {
        /// <summary>
        /// The weights are consecutive from 65535, so sorting by weight puts DefaultNew before
        /// Unmatched before Invertible.
        /// </summary>
        DefaultNew = 65535,
        Unmatched = 65536,
        Invertible = 65537
    }

    internal enum ColumnType
    {
        Lookup = 1,
        Private = 2,
        Invalid = 3
    }
}
