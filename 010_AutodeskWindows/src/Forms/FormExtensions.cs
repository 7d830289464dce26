/*
 * Provides form-level entry points. They apply the initial-size workaround before the container
 * auto-scale setup, so the saved border style and minimum size are restored during the first scale
 * pass.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;

namespace Autodesk.Windows.Forms
{
    public static class FormExtensions
    {
        public static void EnableDefaultAutoScale(this Form form, AutoScaleMode mode = AutoScaleMode.Dpi, Boolean workaroundInitialSize = true)
        {
            if (form == null)
                throw new ArgumentNullException(nameof(form));

            // This must run before EnableDefaultAutoScale, because that call can start the pass
            // whose pre-scale restores the saved values.
            if (workaroundInitialSize)
                form.WorkaroundInitialSize();

#pragma warning disable CA1062 // The parameter is validated by the namespace function.
            ContainerExtensions.EnableDefaultAutoScale(form, mode);
#pragma warning restore CA1062 // The parameter is validated by the namespace function.
        }

        // This is broken, must be fixed in .NET ;)
        // https://github.com/dotnet/winforms/issues/10361
        public static void WorkaroundInitialSize(this Form form)
        {
            if (form == null)
                throw new ArgumentNullException(nameof(form));

#pragma warning disable CA1062 // The parameter has been already validated.
            // The collection creates FormData for every Form, so the typed lookup returns the
            // workaround data.
            ContainerExtensions.Collection.GetCreateData(form).WorkaroundInitialSize();
#pragma warning restore CA1062 // The parameter has been already validated.
        }
    }
}
