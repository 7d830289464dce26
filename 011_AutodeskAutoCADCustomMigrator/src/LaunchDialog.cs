/*
 * A form with a message label and two buttons returning OK or Cancel; dlgName maps to the form's
 * Name and messageBody to the label text.
 */
using System.Windows.Forms;

namespace Autodesk.AutoCAD.CustomMigrator
{
    public partial class LaunchDialog : Form
    {
        public LaunchDialog()
        {
            InitializeComponent();

        }

        public string dlgName
        {
            get { return Name; }
            set { Name = value; }
        }

        public string messageBody
        {
            get { return this.MessageBody.Text; }
            set { this.MessageBody.Text = value; }
        }
    }
}
