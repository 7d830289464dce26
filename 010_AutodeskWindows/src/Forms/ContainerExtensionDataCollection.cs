/*
 * Creates the scaling data for a container, using FormData for forms so that the typed
 * GetCreateData(Form) can return the form-specific workaround data.
 */
using System.Windows.Forms;

namespace Autodesk.Windows.Forms
{
    internal sealed class ContainerExtensionDataCollection : ComponentExtensionDataCollection<ContainerControl, ContainerExtensionData>
    {
        protected override ContainerExtensionData OnAdding(ContainerControl component)
        {
            if (component is Form)
                return new FormData();

            return new ContainerExtensionData();
        }

        public FormData GetCreateData(Form form) => (FormData)base.GetCreateData(form);
    }
}
