// Stand-in for the CAD system: the view of a report's rows (sorted and filtered).
using System.Data;

namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class DxReportView : DataView, System.ComponentModel.IBindingListView
    {
        /// <summary>As on .NET, a binding source without a filter of its own leaves the report's filter:
        /// Mono's binding source sets its filter (none) on the view that it is bound to.</summary>
        string System.ComponentModel.IBindingListView.Filter
        {
            get { return RowFilter; }
            set
            {
                if (value != null)
                    RowFilter = value;
            }
        }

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
