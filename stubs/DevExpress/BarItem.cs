// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraBars
{
    /// <summary>
    /// An item of a bar, shown as a check button on the bar's dock control. Items with the Check
    /// style and the same group index are exclusive: clicking one sets it down and the others up.
    /// </summary>
    public class BarItem
    {
        private readonly CheckBox button = new CheckBox();
        private BarItemVisibility visibility = BarItemVisibility.Always;
        private SuperToolTip superTip;

        public BarItem()
        {
            button.Appearance = Appearance.Button;
            button.AutoCheck = false;
            button.TextAlign = ContentAlignment.MiddleLeft;
            button.Click += (s, e) => PerformClick();
        }

        public event ItemClickEventHandler ItemClick;

        internal Control Control
        {
            get { return button; }
        }

        internal Bar Bar { get; set; }

        public string Name
        {
            get { return button.Name; }
            set { button.Name = value; }
        }

        public string Caption
        {
            get { return button.Text; }
            set { button.Text = value; }
        }

        public int Id { get; set; }

        public int GroupIndex { get; set; }

        public BarButtonStyle ButtonStyle { get; set; }

        public BarItemCaptionAlignment CaptionAlignment { get; set; }

        public Size MinSize { get; set; }

        public SuperToolTip SuperTip
        {
            get { return superTip; }
            set
            {
                superTip = value;
                if (Bar != null)
                {
                    Bar.SetToolTip(this);
                }
            }
        }

        public bool Enabled
        {
            get { return button.Enabled; }
            set { button.Enabled = value; }
        }

        public bool Down
        {
            get { return button.Checked; }
            set { button.Checked = value; }
        }

        public BarItemVisibility Visibility
        {
            get { return visibility; }
            set
            {
                visibility = value;
                button.Visible = value != BarItemVisibility.Never;
            }
        }

        /// <summary>Clicks the item from code: the click is raised even when the item is disabled.</summary>
        public void PerformClick()
        {
            if (ButtonStyle == BarButtonStyle.Check)
            {
                if (GroupIndex != 0 && Bar != null)
                {
                    foreach (LinkPersistInfo link in Bar.LinksPersistInfo)
                    {
                        if (link.Item != this && link.Item.GroupIndex == GroupIndex)
                        {
                            link.Item.Down = false;
                        }
                    }
                    Down = true;
                }
                else
                {
                    Down = !Down;
                }
            }

            if (ItemClick != null)
            {
                ItemClick(this, new ItemClickEventArgs());
            }
        }
    }
}
