// Stand-in for the CAD system: a multiline style: its lines (elements, by offset from the top down),
// the caps at its start and end (square line, round outer arc, inner arcs, at an angle), the joints
// (miters) and a description. Its name is kept in capitals. In the drawing file (angles in degrees):
//   MLSTYLE <handle> <name> <flags> <start angle> <end angle> [<description>]
//   MLELEMENT <style handle> <offset> <colour r,g,b>
// with the flags of the .mln file: 2 joints, 16/256 start/end line, 64/1024 start/end outer arc,
// 32/512 start/end inner arcs.
using System;
using System.Globalization;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class MlineStyle : DBObject
    {
        private string name = "";

        public MlineStyle()
        {
            StartAngle = EndAngle = Math.PI / 2;
        }

        public string Name
        {
            get { return name; }
            set { name = (value ?? "").Trim().ToUpper(CultureInfo.CurrentUICulture); }
        }

        public string Description { get; set; } = "";

        public MlineStyleElementCollection Elements { get; private set; } = new MlineStyleElementCollection();

        public double StartAngle { get; set; }

        public double EndAngle { get; set; }

        public bool StartSquareCap { get; set; }

        public bool EndSquareCap { get; set; }

        public bool StartRoundCap { get; set; }

        public bool EndRoundCap { get; set; }

        public bool StartInnerArcs { get; set; }

        public bool EndInnerArcs { get; set; }

        public bool ShowMiters { get; set; }

        /// <summary>Takes over all of the other style: its name, description, elements, caps and joints.</summary>
        public void Set(MlineStyle src, bool checkIfReferenced)
        {
            Name = src.Name;
            Description = src.Description;
            Flags = src.Flags;
            StartAngle = src.StartAngle;
            EndAngle = src.EndAngle;
            Elements = new MlineStyleElementCollection();
            foreach (MlineStyleElement e in src.Elements)
                Elements.Add(new MlineStyleElement(e.Offset, e.Color), false);
        }

        /// <summary>The caps and joints as the flags of the .mln file and the drawing file.</summary>
        internal int Flags
        {
            get
            {
                return (ShowMiters ? 2 : 0) | (StartSquareCap ? 16 : 0) | (StartInnerArcs ? 32 : 0) | (StartRoundCap ? 64 : 0)
                    | (EndSquareCap ? 256 : 0) | (EndInnerArcs ? 512 : 0) | (EndRoundCap ? 1024 : 0);
            }
            set
            {
                ShowMiters = (value & 2) != 0;
                StartSquareCap = (value & 16) != 0;
                StartInnerArcs = (value & 32) != 0;
                StartRoundCap = (value & 64) != 0;
                EndSquareCap = (value & 256) != 0;
                EndInnerArcs = (value & 512) != 0;
                EndRoundCap = (value & 1024) != 0;
            }
        }

        /// <summary>Reads the parts of an MLSTYLE record: handle, name, flags, angles and description.</summary>
        internal static MlineStyle FromRecord(string line)
        {
            string[] parts = line.Split(new[] { ' ', '\t' }, 7, StringSplitOptions.RemoveEmptyEntries);
            var style = new MlineStyle { Name = parts[2], Flags = int.Parse(parts[3], CultureInfo.InvariantCulture) };
            style.StartAngle = double.Parse(parts[4], CultureInfo.InvariantCulture) * Math.PI / 180;
            style.EndAngle = double.Parse(parts[5], CultureInfo.InvariantCulture) * Math.PI / 180;
            style.Description = parts.Length > 6 ? parts[6].Trim() : "";
            return style;
        }

        /// <summary>The MLSTYLE record and its MLELEMENT records.</summary>
        internal string ToRecords()
        {
            Func<double, string> num = d => d.ToString("R", CultureInfo.InvariantCulture);
            return "MLSTYLE " + ObjectId.Handle + " " + Name + " " + Flags + " " + num(StartAngle * 180 / Math.PI) + " " + num(EndAngle * 180 / Math.PI)
                + (Description.Length == 0 ? "" : " " + Description)
                + string.Concat(Elements.Cast<MlineStyleElement>().Select(e => Environment.NewLine + "MLELEMENT " + ObjectId.Handle + " " + num(e.Offset) + " " + e.Color));
        }

        internal override void CopyCollections()
        {
            Elements = Elements.Copy();
        }
    
        public bool Filled { get; set; }

        public Colors.Color FillColor { get; set; } = Colors.Color.FromColorIndex(Colors.ColorMethod.ByLayer, 256);

        /// <summary>Back to a style without elements, caps or fill.</summary>
        public void Reset()
        {
            Elements = new MlineStyleElementCollection();
            StartAngle = EndAngle = System.Math.PI / 2;
            StartSquareCap = EndSquareCap = StartRoundCap = EndRoundCap = StartInnerArcs = EndInnerArcs = ShowMiters = Filled = false;
        }
}
}
