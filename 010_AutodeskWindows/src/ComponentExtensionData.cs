using System.ComponentModel;

namespace Autodesk.Windows
{
    /// <summary>
    /// Data that an extension keeps for one component, from Attach until the component is disposed.
    /// </summary>
    internal abstract class ComponentExtensionData<TComponent> where TComponent : Component
    {
        public TComponent Component { get; private set; }

        protected internal virtual void Attach(TComponent component)
        {
            Component = component;
        }

        protected internal virtual void Detach(TComponent component)
        {
            Component = null;
        }
    }
}
