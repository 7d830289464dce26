using System;
using System.Drawing;

using Galtarix.VRS.Administration.Console.Tools.Properties;

namespace Galtarix.VRS.Administration.Console.Tools
{
    public abstract class OEMResourceManager
    {
        /// <summary>
        /// This field is public, so it can be set or cleared without the Instance setter; null
        /// means not initialized.
        /// </summary>
        public static OEMResourceManager m_OEMResourceManager;

        public abstract string ApplicationName { get; }

        public abstract string ProductVersion { get; }

        public abstract string Copyright { get; }

        public abstract string FullCopyright { get; }

        public abstract string TechSupportSite { get; }

        public abstract Icon ApplicationIcon { get; }

        public abstract Image AboutImage { get; }

        public abstract Image AboutEliteImage { get; }

        public abstract Image AboutBasicImage { get; }

        public abstract Image AboutProfessionalImage { get; }

        public abstract Image AboutVrsImage { get; }

        public abstract Color AboutForeColor { get; }

        public abstract Color AboutBackColor { get; }

        public abstract string DefaultThemeName { get; }

        public static OEMResourceManager Instance
        {
            get
            {
                // Reading before assignment throws a plain Exception carrying the resource
                // message; it never returns null.
                if (null == m_OEMResourceManager)
                {
                    throw new Exception(Resources.OEMResourceManager_Error_NotInitialized);
                }

                return m_OEMResourceManager;
            }
            set
            {
                // There is no check here: assigning null puts the manager back in the
                // uninitialized state, and a later assignment replaces the earlier one.
                m_OEMResourceManager = value;
            }
        }

        /// <summary>
        /// Same null check and result as the Instance getter.
        /// </summary>
        public static OEMResourceManager GetInstance()
        {
            if (null == m_OEMResourceManager)
            {
                throw new Exception(Resources.OEMResourceManager_Error_NotInitialized);
            }

            return m_OEMResourceManager;
        }

        /// <summary>
        /// Protected, so only subclasses can create an instance.
        /// </summary>
        protected OEMResourceManager()
        {
        }
    }
}
