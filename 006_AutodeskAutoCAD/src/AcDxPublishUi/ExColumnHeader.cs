/*
 * Extends a WinForms column header with a settable cell-edit flag and a typed accessor for the
 * list view that owns it.
 */
namespace Autodesk.AutoCAD.AcDxPublishUi
{
    public class ExColumnHeader : System.Windows.Forms.ColumnHeader
    {
        protected object m_tag;
        protected bool m_allowCellEdit;

        public bool AllowCellEdit
        {
            get { return m_allowCellEdit; }
            set { m_allowCellEdit = value; }
        }

        public virtual ExListView ListView
        {
            // The as cast gives null when the header is unattached or its owner is not an
            // ExListView.
            get { return base.ListView as ExListView; }
        }
    }
}
