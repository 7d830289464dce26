/*
 * Holds three toggle buttons, each bound to one merge-related variable and created on the first
 * read of its property. Creation sets the variable name, registers the button as a listener for
 * that name and loads its values from RD. mItem0 cannot be replaced, while mItem1 and mItem2 have
 * setters.
 */
using Autodesk.RasterDesign.AeciComboBox;
using Autodesk.Windows;

using Autodesk.RasterDesign.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;

using Autodesk.RasterDesign.VectorTools;
namespace Autodesk.RasterDesign.Ribbon
{
    public class RDCheckBoxGroup_MergeOptions
    {
        private RDRibbonToggleButton m_Item0;
        public RDRibbonToggleButton mItem0
        {
            get
            {
                // A button is built only once, and later reads return the same instance.
                if (m_Item0 == null)
                {
                    m_Item0 = new RDRibbonToggleButton();
                    m_Item0.VarName = "ExpandImageOnVectorMerge";
                    AeciRibbonEventManager.addListener(m_Item0, m_Item0.VarName);
                    m_Item0.GetAllValuesFromRD();
                }

                return m_Item0;
            }
        }

        private RDRibbonToggleButton m_Item1;

        public RDRibbonToggleButton mItem1
        {
            get
            {
                if (m_Item1 == null)
                {
                    m_Item1 = new RDRibbonToggleButton();
                    m_Item1.VarName = "RespectDisplayOrder";
                    AeciRibbonEventManager.addListener(m_Item1, m_Item1.VarName);
                    m_Item1.GetAllValuesFromRD();
                }

                return m_Item1;
            }
            // An assigned button is stored as it is, with no listener registration and no value
            // loading. Assigning null makes the next get build and register a new one.
            set
            {
                m_Item1 = value;
            }
        }

        private RDRibbonToggleButton m_Item2;

        public RDRibbonToggleButton mItem2
        {
            get
            {
                if (m_Item2 == null)
                {
                    m_Item2 = new RDRibbonToggleButton();
                    m_Item2.VarName = "CreateNewRasterOnVectorMerge";
                    AeciRibbonEventManager.addListener(m_Item2, m_Item2.VarName);
                    m_Item2.GetAllValuesFromRD();
                }

                return m_Item2;
            }
            set
            {
                m_Item2 = value;
            }
        }

    }
}
