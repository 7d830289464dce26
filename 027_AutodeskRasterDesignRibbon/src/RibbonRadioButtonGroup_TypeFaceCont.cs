/*
 * Three-button radio group over an integer variable. The first read of BindingItems builds three
 * RDRadioButtonCont items with resource texts and values 0, 1 and 2, links each back to the group,
 * registers the group for VarName and calls OnInit. Selection travels in both directions. A value
 * from RD marks the matching item and sets BindingCurrent, and an item that becomes selected
 * writes its IndexValue into the group's VarValueInt.
 */
using System.Collections.ObjectModel;
using Autodesk.RasterDesign.Constants;
using Autodesk.RasterDesign.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.RasterDesign.Ribbon
{
    public class RDRadioButtonGroup : RDRibbonItem_ValueInt
    {
        public string TitleText { get; set; }
        public string TitleString0 { get; set; }
        public string TitleString1 { get; set; }
        public string TitleString2 { get; set; }
        /// <summary>
        /// These are the values the three buttons stand for. Changing them before the first
        /// BindingItems read remaps the buttons; changing them later has no effect on items already
        /// built.
        /// </summary>
        public int indexValue0 = 0;
        public int indexValue1 = 1;
        public int indexValue2 = 2;

        private RDRadioButtonCont m_current;

        public RDRadioButtonCont BindingCurrent
        {
            get
            {
                return m_current;
            }

            set
            {
                // Only a different item is stored and announced, and marking it selected then
                // pushes its value to the group. A null value that differs from the current item
                // throws at the last line.
                if (m_current != value)
                {
                    m_current = value;
                    NotifyPropertyChanged("BindingCurrent");

                    value.IsSelectedForChange = true;
                }
            }
        }

        private ObservableCollection<RDRadioButtonCont> data = new ObservableCollection<RDRadioButtonCont>();

        public ObservableCollection<RDRadioButtonCont> BindingItems
        {
            get
            {
                // An empty collection means the items have not been built yet, so the build runs
                // only once.
                if (data.Count == 0)
                {

                    this.Text = RibbonArx.GetResourceString(TitleText);

                    RDRadioButtonCont data0 = new RDRadioButtonCont();
                    data0.Text = RibbonArx.GetResourceString(TitleString0);
                    data0.ToolTip = new RDToolTip(data0.Text);
                    data0.IndexValue = indexValue0;
                    data0.Group = this;

                    RDRadioButtonCont data1 = new RDRadioButtonCont();
                    data1.Text = RibbonArx.GetResourceString(TitleString1);
                    data1.ToolTip = new RDToolTip(data1.Text);
                    data1.IndexValue = indexValue1;
                    data1.Group = this;

                    RDRadioButtonCont data2 = new RDRadioButtonCont();
                    data2.Text = RibbonArx.GetResourceString(TitleString2);
                    data2.ToolTip = new RDToolTip(data2.Text);
                    data2.IndexValue = indexValue2;
                    data2.Group = this;


                    data.Add(data0);
                    data.Add(data1);
                    data.Add(data2);

                    // With no VarName the group gets no listener, but OnInit still runs.
                    if (!string.IsNullOrEmpty(VarName))
                    {
                        AeciRibbonEventManager.addListener(this, VarName);
                    }
                    OnInit();
                }

                return data;
            }

        }




        /// <summary>
        /// Example: VarValueInt 2 deselects items 0 and 1, selects item 2 and makes it
        /// BindingCurrent. Before BindingItems is first read the collection is empty, and only the
        /// base update runs.
        /// </summary>
        public override void SetUIContFromRDProperty(string varName, object value)
        {
            base.SetUIContFromRDProperty(varName, value);

            foreach (RDRadioButtonCont data in data)
            {

                data.IsSelectedForChange = data.IndexValue == VarValueInt;
                if (data.IsSelectedForChange)
                {
                    BindingCurrent = data;
                }
            }
        }

    }



    public class RDRadioButtonCont : Autodesk.Windows.RibbonItem
    {
        RDRibbonItem_ValueInt m_group;

        private bool IsSelectedForChangeValue;

        public bool IsSelectedForChange
        {
            get
            {
                return IsSelectedForChangeValue;
            }
            set
            {
                IsSelectedForChangeValue = value;
                NotifyPropertyChanged("IsSelectedForChange");
            }
        }

        public RDRadioButtonCont()
        {
            IsSelectedForChangeValue = false;
        }

        public RDRibbonItem_ValueInt Group
        {
            get
            {
                return m_group;
            }
            set
            {
                m_group = value;
            }
        }

        /// <summary>
        /// Only a change to true writes back, so deselecting an item never changes the group's
        /// value. Group must be set, as BindingItems does.
        /// </summary>
        protected override void OnPropertyChanged(string propertyName)
        {
            base.OnPropertyChanged(propertyName);
            if (propertyName == "IsSelectedForChange")
            {
                if (IsSelectedForChange == true)
                {
                    Group.VarValueInt = IndexValue;
                }
            }
        }

        private int indexValueProperty;

        public int IndexValue
        {
            get
            {
                return indexValueProperty;
            }
            set
            {
                indexValueProperty = value;
            }
        }
    }


}
