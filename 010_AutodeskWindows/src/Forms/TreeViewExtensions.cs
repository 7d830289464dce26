/*
 * Keeps a TreeView's Indent equal to a stored base pixel value times its container's horizontal
 * scale. Per-tree Data comes from a shared collection. Enabling stores the base indent (default
 * 19) and applies it unless the container is mid-scale. Each post-scale callback recomputes the
 * indent from the absolute factor, so repeated scale steps don't compound.
 */
using System;
using System.Windows.Forms;

namespace Autodesk.Windows.Forms;

public static class TreeViewExtensions
{
    private static readonly ControlExtensionDataCollection<TreeView, Data> _collection = new();

    public static void EnableAutoScaleIndent(this TreeView treeView, ContainerControl container, int indent = 19)
    {
        if (treeView is null)
            throw new ArgumentNullException(nameof(treeView));
        if (container is null)
            throw new ArgumentNullException(nameof(container));

        _collection.GetCreateData(treeView, container).EnableAutoScaleIndent(indent);
    }

    private sealed class Data : ControlExtensionDataPost<TreeView>
    {
        /// <summary>
        /// Unscaled base indent; null means disabled. Calling EnableAutoScaleIndent again replaces
        /// the value.
        /// </summary>
        private int? _enableAutoScaleIndent;

        protected internal override void Detach(TreeView component)
        {
            _enableAutoScaleIndent = null;

            base.Detach(component);
        }

        public void EnableAutoScaleIndent(int indent)
        {
            _enableAutoScaleIndent = indent;
            if (!ParentData.ContainerScaling)
                ScaleIndent(ParentData.AbsoluteFactor);
        }

        protected override void OnParentPostContainerScale(object sender, ContainerScaleEventArgs e)
        {
            if (_enableAutoScaleIndent is not null)
                ScaleIndent(e.AbsoluteFactor);
        }

        private void ScaleIndent(ScaleFactor2D factor)
        {
            // The absolute factor is used because the stored base is unscaled: e.g. base 19 with X
            // = 2 gives 38 however many scale steps came before.
            Component.Indent = (_enableAutoScaleIndent!.Value * factor.X)!;
        }
    }
}
