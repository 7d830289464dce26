using System.ComponentModel;

namespace Autodesk.Windows
{
    /// <summary>
    /// Data for a component that follows the data of its parent, such as a control in a container.
    /// The collection sets ParentData before Attach.
    /// </summary>
    internal abstract class ChildComponentExtensionData<TComponent, TParentData> : ComponentExtensionData<TComponent>
        where TComponent : Component
    {
        public TParentData ParentData { get; internal set; }
    }
}
