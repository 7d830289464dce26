/*
 * Disposable wrapper over one field. It exposes the untyped field object, its name, type name and
 * custom storage strings, and its SQL type with precision, scale and length. The value is read
 * through get_Value and written by reference through set_Value.
 */
using Galtarix.AscentCaptureModule;

namespace Galtarix.AscentCapture.Scripting.NetScript
{
    internal interface IFieldWrapper : System.IDisposable
    {
        string TypeName { get; }

        string GetTypeCustomStorageString(string strName);

        object Field { get; }

        int SqlType { get; }

        int NumericPrecision { get; }
        int NumericScale { get; }

        int Length { get; }

		string get_Value();

        void set_Value(ref string strValue);

        System.Type Type { get; }

        bool IsManagedScripting { get; }

        string Name { get; }
    }
}
