/*
 * A per-control data collection whose parent is the shared container collection, so each control's
 * data links to its ContainerControl's data.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace Autodesk.Windows.Forms
{
    internal class ControlExtensionDataCollection<TControl, TData> : ChildComponentExtensionDataCollection<TControl, TData, ContainerControl, ContainerExtensionData>  where TControl : Component where TData : ChildComponentExtensionData<TControl, ContainerExtensionData>, new()
    {
        public ControlExtensionDataCollection() : base(ContainerExtensions.Collection) { }
    }
}
