/*
 * Holds a color that is either a fixed ARGB value or a named theme color looked up through
 * ThemesManager, and persists it through the ISerialize members. Setting Color clears the theme
 * choice, while a DevExColors other than None replaces the stored color with the current theme's
 * color whenever a theme is loaded. The ARGB integer mirrors Color so the value can be stored as a
 * plain number.
 */
using System;
using System.ComponentModel;
using System.Drawing;

using Galtarix.Eclipse.Toolkit;

namespace Galtarix.VRS.Administration.Console.Tools
{
    [TypeConverter(typeof(EclipseColorConverter))]
    public class EclipseColor : ISerialize, ICloneable
    {
        #region Properties
        private Color m_Color;
        /// <summary>
        /// XmlSerializer skips this struct, so ColorARGB and DevExColors carry the value in XML
        /// instead.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public Color Color
        {
            get
            {
                return m_Color;
            }
            set
            {
                m_Color = value;
                m_ColorARGB = m_Color.ToArgb();
                // An explicit color overrides any theme color, so the theme link is dropped.
                m_DevExColors = DevExColors.None;
            }
        }

        private int m_ColorARGB;
        [Browsable(false)]
        public int ColorARGB
        {
            get
            {
                // Refreshed on every read because the DevExColors getter and setter change m_Color
                // without touching this field.
                m_ColorARGB = m_Color.ToArgb();
                return m_ColorARGB;
            }
            set
            {
                m_ColorARGB = value;
                m_Color = Color.FromArgb(m_ColorARGB);
            }
        }

        private DevExColors m_DevExColors;
        [Browsable(true)]
        public DevExColors DevExColors
        {
            get
            {
                // Reading the property also re-resolves the theme color, so a theme switch shows
                // up on the next read; with no theme loaded the last m_Color stays.
                if (m_DevExColors != DevExColors.None
                    && ThemesManager.GetInstance() != null
                    && ThemesManager.GetInstance().CurrentTheme != null)
                {
                    m_Color = ThemesManager.GetInstance().CurrentTheme.GetColor(m_DevExColors);
                }
                return m_DevExColors;
            }
            set
            {
                m_DevExColors = value;
                if (m_DevExColors != DevExColors.None
                    && ThemesManager.GetInstance() != null
                    && ThemesManager.GetInstance().CurrentTheme != null)
                {
                    m_Color = ThemesManager.GetInstance().CurrentTheme.GetColor(m_DevExColors);
                }
            }
        }
        #endregion Properties

        #region Constructor
        public EclipseColor()
            : base()
        {
        }

        public EclipseColor(Color color)
        {
            this.Color = color;
            this.DevExColors = DevExColors.None;
        }

        public EclipseColor(DevExColors devExColors)
        {
            this.DevExColors = devExColors;
        }

        public EclipseColor(Color color, DevExColors devExColors)
        {
            this.Color = color;
            // Order matters: the Color setter resets DevExColors to None, so the theme value must
            // be assigned after it.
            this.DevExColors = devExColors;
        }
        #endregion Constructor

        #region ISerializeImpl Members

        public int ClassVersion
        {
            get
            {
                return 1;
            }
        }

        public void Serialize(Serializer serializer)
        {
            serializer.Write("ColorARGB", m_ColorARGB);
            serializer.Write("DevExColors", m_DevExColors);
        }

        public void Deserialize(Deserializer deserializer, int classVersion)
        {
            // ColorARGB is restored first so that a theme color, when one is set and a theme is
            // loaded, overrides the raw ARGB value.
            ColorARGB = deserializer.Read<int>("ColorARGB");
            DevExColors = deserializer.Read<DevExColors>("DevExColors");

        }
        #endregion ISerializeImpl Members
        #region ICloneable Members

        public object Clone()
        {
            // Every field is a value type (the Color struct, an int and an enum), so the
            // memberwise copy is fully independent of the original.
            return this.MemberwiseClone();
        }
        #endregion
    }
}
