// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System.ComponentModel;

namespace DevExpress.XtraEditors.Repository
{
    /// <summary>The editor settings of a MemoEdit.</summary>
    public class RepositoryItemMemoEdit : ISupportInitialize
    {
        public string AccessibleDescription { get; set; }

        public string AccessibleName { get; set; }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }
    }
}
