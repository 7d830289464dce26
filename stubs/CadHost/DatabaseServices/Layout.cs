// Stand-in for the CAD system: a layout: its name, its paper space block (the model tab's is model space), the paper size (limits) and its plot settings.
using System.Linq;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class Layout : DBObject
    {
        public string LayoutName { get; set; }

        public ObjectId BlockTableRecordId { get; internal set; }

        /// <summary>The viewports of the layout's paper space (number 1, the paper space view, first).</summary>
        public ObjectIdCollection GetViewports()
        {
            var ids = new ObjectIdCollection();
            foreach (Viewport v in ((BlockTableRecord)Database.GetObject(BlockTableRecordId)).Select(Database.GetObject).OfType<Viewport>().Where(v => !v.IsErased).OrderBy(v => v.Number))
                ids.Add(v.ObjectId);
            return ids;
        }

        public bool ModelType { get; internal set; }

        public int TabOrder { get; set; }

        public Extents2d Limits { get; set; } = new Extents2d(0, 0, 12, 9);

        public bool AnnoAllVisible { get; set; } = true;

        public string CanonicalMediaName { get; internal set; } = "";

        public string CurrentStyleSheet { get; internal set; } = "";

        public string PlotConfigurationName { get; internal set; } = "None";

        public bool PlotCentered { get; internal set; }

        public Point2d PlotOrigin { get; internal set; }

        public int PlotRotation { get; internal set; }

        public bool DrawViewportsFirst { get; set; } = true;

        public bool PlotPlotStyles { get; set; } = true;

        public bool PlotViewportBorders { get; set; }

        public bool PrintLineweights { get; set; } = true;

        public bool ScaleLineweights { get; set; }

        public bool ShowPlotStyles { get; set; }

        public int ShadePlot { get; set; }

        public int ShadePlotResLevel { get; set; } = 2;

        public short ShadePlotCustomDpi { get; set; } = 300;
    }
}
