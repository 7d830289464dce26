/*
 * Plain holders for an XML element tree: each element keeps its name, text, CDATA, a list of
 * name-value attributes and a list of child elements.
 */
using System.Collections.Generic;

namespace Autodesk.AutoCAD.ADMigrator
{
    public class XmlAttributeDetail
    {
        public string Name { get; set; }
        public string Value { get; set; }

        public XmlAttributeDetail(string name, string value)
        {
            this.Name = name;
            this.Value = value;
        }
    };

    public class XmlElementDetail
    {
        public string Name { get; set; }
        public string Text { get; set; }
        public string CData { get; set; }

        /// <summary>
        /// Both lists start empty rather than null, so callers can add to them at once.
        /// </summary>
        public List<XmlAttributeDetail> Attributes = new List<XmlAttributeDetail>();
        public List<XmlElementDetail> SubElements = new List<XmlElementDetail>();

        public XmlElementDetail(string name)
        {
            this.Name = name;
        }
    }
}
