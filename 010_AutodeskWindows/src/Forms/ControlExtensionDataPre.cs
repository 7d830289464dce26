/*
 * A base class for per-control data that reacts at the start of a container scale pass.
 * PreContainerScale is raised before the parent updates its absolute factor. Attaching subscribes
 * to it, and detaching unsubscribes before the base detach.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace Autodesk.Windows.Forms
{
    internal abstract class ControlExtensionDataPre<TControl> : ChildComponentExtensionData<TControl, ContainerExtensionData> where TControl : Component
    {
        protected internal override void Attach(TControl component)
        {
            base.Attach(component);
            ParentData.PreContainerScale += OnParentPreContainerScale;
        }
        protected abstract void OnParentPreContainerScale(object sender, ContainerScaleEventArgs e);
        protected internal override void Detach(TControl component)
        {
            ParentData.PreContainerScale -= OnParentPreContainerScale;
            base.Detach(component);
        }
    }
}
