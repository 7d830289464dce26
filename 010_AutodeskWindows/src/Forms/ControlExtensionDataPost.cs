/*
 * A base class for per-control data that reacts after a container scale pass. Attaching subscribes
 * to the parent data's PostContainerScale, and detaching unsubscribes before the base detach.
 * Handlers receive the pass's absolute and relative factors.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace Autodesk.Windows.Forms
{
    internal abstract class ControlExtensionDataPost<TControl> : ChildComponentExtensionData<TControl, ContainerExtensionData> where TControl : Component
    {
        protected internal override void Attach(TControl component)
        {
            base.Attach(component);
            ParentData.PostContainerScale += OnParentPostContainerScale;
        }
        protected abstract void OnParentPostContainerScale(object sender, ContainerScaleEventArgs e);
        protected internal override void Detach(TControl component)
        {
            ParentData.PostContainerScale -= OnParentPostContainerScale;
            base.Detach(component);
        }
    }
}
