using System.ComponentModel;

namespace Autodesk.Windows
{
    /// <summary>
    /// Data for child components, each tied to the data of the parent it was first asked with.
    /// </summary>
    internal class ChildComponentExtensionDataCollection<TComponent, TData, TParent, TParentData>
        : ComponentExtensionDataCollection<TComponent, TData>
        where TComponent : Component
        where TData : ChildComponentExtensionData<TComponent, TParentData>, new()
        where TParent : Component
        where TParentData : ComponentExtensionData<TParent>, new()
    {
        private readonly ComponentExtensionDataCollection<TParent, TParentData> _parentCollection;

        public ChildComponentExtensionDataCollection(ComponentExtensionDataCollection<TParent, TParentData> parentCollection)
        {
            _parentCollection = parentCollection;
        }

        /// <summary>
        /// A component already known keeps its first parent; the parent given here is then not used.
        /// </summary>
        public TData GetCreateData(TComponent component, TParent parent)
        {
            TData data = GetData(component);
            if (data == null)
            {
                data = new TData { ParentData = _parentCollection.GetCreateData(parent) };
                Add(component, data);
            }

            return data;
        }
    }
}
