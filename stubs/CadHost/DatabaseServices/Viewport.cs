// Stand-in for the CAD system: a viewport of a layout's paper space. Number 1 is the paper space view
// itself; the others show model space: the view's target and direction, its centre (in the view's
// plane), the scale of paper units to model units, the twist; and the layers frozen in it.
using System.Collections;
using System.Collections.Generic;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class Viewport : Entity
    {
        private List<ObjectId> frozenLayers = new List<ObjectId>();

        public int Number { get; internal set; }

        public bool On { get; set; } = true;

        public bool Locked { get; set; }

        public Point3d CenterPoint { get; set; }

        public Point2d ViewCenter { get; set; }

        public Point3d ViewTarget { get; set; }

        public Vector3d ViewDirection { get; set; } = Vector3d.ZAxis;

        public double CustomScale { get; set; } = 1;

        public double TwistAngle { get; set; }

        public bool NonRectClipOn { get; set; }

        public ObjectId NonRectClipEntityId { get; set; }

        public void FreezeLayersInViewport(IEnumerator layerIds)
        {
            while (layerIds.MoveNext())
                if (!frozenLayers.Contains((ObjectId)layerIds.Current))
                    frozenLayers.Add((ObjectId)layerIds.Current);
        }

        public void ThawLayersInViewport(IEnumerator layerIds)
        {
            while (layerIds.MoveNext())
                frozenLayers.Remove((ObjectId)layerIds.Current);
        }

        public void ThawAllLayersInViewport()
        {
            frozenLayers.Clear();
        }

        public bool IsLayerFrozenInViewport(ObjectId layerId) => frozenLayers.Contains(layerId);

        internal IEnumerable<ObjectId> FrozenLayers => frozenLayers;

        internal override void CopyCollections()
        {
            base.CopyCollections();
            frozenLayers = new List<ObjectId>(frozenLayers);
        }
    }
}
