// Stand-in for the CAD system: the view of a report's rows (sorted and filtered).
using System.Data;

namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class DxReportView : DataView
    {
        internal DxReportView(DataTable table)
            : base(table)
        {
        }

        /// <summary>Sorts the rows again (after a column's format changed).</summary>
        public void Resort()
        {
            string sort = Sort;
            Sort = "";
            Sort = sort;
        }
    }
}
