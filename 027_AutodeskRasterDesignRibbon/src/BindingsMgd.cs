/*
 * Exposes one shared set of ribbon toggle buttons, each bound to a single Raster Design variable
 * by name. Each property getter builds its button on first access and sets VarName. It then
 * registers the button with AeciRibbonEventManager so later changes to that variable reach the
 * button's valueChange, and pulls the current value so IsChecked starts out matching Raster
 * Design. Later reads return the same cached button. Buttons made here do not go through CopyFrom
 * or OnInit, so this class sets up no icons, no DependVarName and no RDContMgd registration.
 */
using Autodesk.AutoCAD.Windows;
using Autodesk.RasterDesign.ApplicationServices;

namespace Autodesk.RasterDesign.Ribbon
{
    public class BindingsMgd
    {
        /// <summary>
        /// Created eagerly when the class is first used; the buttons themselves are only created by
        /// the getters below.
        /// </summary>
        public static BindingsMgd instance = new BindingsMgd();

        /// <summary>
        /// Stays null until the first read of depend_auto_close_loops.
        /// </summary>
        private RDRibbonToggleButton m_depend_auto_close_loops = null;
        public RDRibbonToggleButton depend_auto_close_loops
        {
            get
            {
                if (m_depend_auto_close_loops == null)
                {
                    m_depend_auto_close_loops = new RDRibbonToggleButton();
                    m_depend_auto_close_loops.VarName = "AutoCloseLoops";
                    // The listener is registered before the first pull, so any later change is
                    // delivered through valueChange. The pull sets IsChecked while
                    // IgnoreValueChange is raised, so nothing is written back. If Raster Design
                    // returns null, IsChecked keeps its default.
                    AeciRibbonEventManager.addListener(m_depend_auto_close_loops, m_depend_auto_close_loops.VarName);
                    m_depend_auto_close_loops.GetAllValuesFromRD();
                }
                return m_depend_auto_close_loops;
            }
        }

        private RDRibbonToggleButton m_StopAtInt = null;
        /// <summary>
        /// The remaining properties repeat the same pattern; only the variable name given to
        /// VarName differs.
        /// </summary>
        public RDRibbonToggleButton StopAtInt
        {
            get
            {
                if (m_StopAtInt == null)
                {
                    m_StopAtInt = new RDRibbonToggleButton();
                    m_StopAtInt.VarName = "StopAtInt";
                    AeciRibbonEventManager.addListener(m_StopAtInt, m_StopAtInt.VarName);
                    m_StopAtInt.GetAllValuesFromRD();
                }
                return m_StopAtInt;
            }
        }



        private RDRibbonToggleButton m_StopAtVectorInt = null;
        public RDRibbonToggleButton StopAtVectorInt
        {
            get
            {
                if (m_StopAtVectorInt == null)
                {
                    m_StopAtVectorInt = new RDRibbonToggleButton();
                    m_StopAtVectorInt.VarName = "StopAtVectorInt";
                    AeciRibbonEventManager.addListener(m_StopAtVectorInt, m_StopAtVectorInt.VarName);
                    m_StopAtVectorInt.GetAllValuesFromRD();
                }
                return m_StopAtVectorInt;
            }
        }


        private RDRibbonToggleButton m_OverrideSnap = null;
        public RDRibbonToggleButton OverrideSnap
        {
            get
            {
                if (m_OverrideSnap == null)
                {
                    m_OverrideSnap = new RDRibbonToggleButton();
                    m_OverrideSnap.VarName = "OverrideSnap";
                    AeciRibbonEventManager.addListener(m_OverrideSnap, m_OverrideSnap.VarName);
                    m_OverrideSnap.GetAllValuesFromRD();
                }
                return m_OverrideSnap;
            }
        }



        private RDRibbonToggleButton m_OverridePolarTracking = null;
        public RDRibbonToggleButton OverridePolarTracking
        {
            get
            {
                if (m_OverridePolarTracking == null)
                {
                    m_OverridePolarTracking = new RDRibbonToggleButton();
                    m_OverridePolarTracking.VarName = "OverridePolarTracking";
                    AeciRibbonEventManager.addListener(m_OverridePolarTracking, m_OverridePolarTracking.VarName);
                    m_OverridePolarTracking.GetAllValuesFromRD();
                }
                return m_OverridePolarTracking;
            }
        }



        private RDRibbonToggleButton m_OverrideOrtho = null;
        public RDRibbonToggleButton OverrideOrtho
        {
            get
            {
                if (m_OverrideOrtho == null)
                {
                    m_OverrideOrtho = new RDRibbonToggleButton();
                    m_OverrideOrtho.VarName = "OverrideOrtho";
                    AeciRibbonEventManager.addListener(m_OverrideOrtho, m_OverrideOrtho.VarName);
                    m_OverrideOrtho.GetAllValuesFromRD();
                }
                return m_OverrideOrtho;
            }
        }
    }
}
