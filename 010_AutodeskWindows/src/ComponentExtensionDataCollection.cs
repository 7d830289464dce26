/*
 * Keeps one data object per live component: GetCreateData makes it through OnAdding on first
 * request, Add stores it, subscribes to the component's Disposed event and attaches it, and
 * Component_Disposed undoes these steps in reverse. For a component not yet seen, GetData returns
 * null.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace Autodesk.Windows
{
    /// <summary>
    /// One data object per component, made on first use and detached when the component is
    /// disposed.
    /// </summary>
    internal class ComponentExtensionDataCollection<TComponent, TData>
        where TComponent : Component
        where TData : ComponentExtensionData<TComponent>, new()
    {
        private readonly Dictionary<TComponent, TData> _collection = new Dictionary<TComponent, TData>();

        public TData GetData(TComponent component) => _collection.TryGetValueOrDefault(component);

        public TData GetCreateData(TComponent component)
        {
            TData data = GetData(component);
            if (data == null)
            {
                data = OnAdding(component);
                Add(component, data);
            }

            return data;
        }

        /// <summary>
        /// Subclasses can override this to build the data differently; by default it calls the
        /// parameterless constructor.
        /// </summary>
        protected virtual TData OnAdding(TComponent component) => new TData();

        protected void Add(TComponent component, TData data)
        {
            _collection.Add(component, data);
            // Attach runs last, so the data is already findable through GetData while it attaches.
            component.Disposed += Component_Disposed;
            data.Attach(component);
        }

        private void Component_Disposed(object sender, EventArgs e)
        {
            TComponent component = (TComponent)sender;
            // The handler is removed before the lookup so that it is released even when no data is
            // found.
            component.Disposed -= Component_Disposed;
            TData data = GetData(component);
            if (data == null)
                return;

            _collection.Remove(component);
            data.Detach(component);
        }
    }
}
