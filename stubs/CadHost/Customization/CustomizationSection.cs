// Stand-in for the CAD system: a customization (menu) file. The stand-in's file is plain XML: the root
// CustomizationSection (attributes set its text properties), its items as child elements named by their type
// (PopMenuItem, RibbonPanelSourceReference, WSRibbonTabSourceReference with WSRibbonPanelSourceReference
// children), and PartialCuiFile elements that name the partial files it loads.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Xml;

namespace Autodesk.AutoCAD.Customization
{
    public class CustomizationSection
    {
        public const string EXTENSION_OPC = ".cuix";

        /// <summary>The host's release (-1 until the first section is made).</summary>
        public static int CurrMajorVer { get; private set; } = -1;
        public static int CurrMinorVer { get; private set; } = -1;

        public string MenuGroupName { get; set; }
        public CustomizationCollection PopMenuItems { get; } = new CustomizationCollection();
        public List<RibbonPanelSourceReference> RibbonPanelReferences { get; } = new List<RibbonPanelSourceReference>();
        public List<WSRibbonTabSourceReference> WorkspaceRibbonTabs { get; } = new List<WSRibbonTabSourceReference>();
        public List<string> PartialCuiFiles { get; } = new List<string>();

        public CustomizationSection()
        {
            CurrMajorVer = 25;
            CurrMinorVer = 1;
        }

        public CustomizationSection(string file) : this(file, false, false) { }

        /// <summary>Loads the file; a missing file gives an empty section.</summary>
        public CustomizationSection(string file, bool readOnly, bool loadPartials) : this()
        {
            if (!File.Exists(file))
                return;
            var doc = new XmlDocument();
            doc.Load(file);
            Fill(this, doc.DocumentElement);
        }

        /// <summary>Sets the text properties from the attributes and adds each child element to the list that takes its type.</summary>
        private static void Fill(object target, XmlElement element)
        {
            foreach (XmlAttribute attribute in element.Attributes)
                target.GetType().GetProperty(attribute.Name)?.SetValue(target, attribute.Value);
            foreach (XmlNode node in element.ChildNodes)
            {
                if (!(node is XmlElement child))
                    continue;
                if (child.Name == "PartialCuiFile" && target is CustomizationSection section)
                {
                    section.PartialCuiFiles.Add(child.InnerText);
                    continue;
                }
                Type type = typeof(CustomizationSection).Assembly.GetType(typeof(CustomizationSection).Namespace + "." + child.Name)
                    ?? throw new XmlException("Unknown customization item " + child.Name);
                object item = Activator.CreateInstance(type);
                Fill(item, child);
                foreach (var property in target.GetType().GetProperties())
                {
                    Type listed = property.PropertyType.IsGenericType ? property.PropertyType.GetGenericArguments()[0]
                        : property.PropertyType == typeof(CustomizationCollection) ? typeof(CustomizationElement) : null;
                    if (listed != null && listed.IsAssignableFrom(type))
                    {
                        ((IList)property.GetValue(target)).Add(item);
                        break;
                    }
                }
            }
        }
    }
}
