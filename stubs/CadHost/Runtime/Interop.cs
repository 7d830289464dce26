// Stand-in for the CAD system: the checks of native status codes: a status other than 0 (eOk) is thrown as the API's exception.
namespace Autodesk.AutoCAD.Runtime
{
    public static class Interop
    {
        public static void Check(int errorStatus)
        {
            if (errorStatus != 0)
                ThrowExceptionForErrorStatus(errorStatus);
        }

        public static void ThrowExceptionForErrorStatus(int errorStatus)
        {
            throw new Exception((ErrorStatus)errorStatus);
        }

        /// <summary>Whether the wrapper deletes its native object; here only noted.</summary>
        public static void SetAutoDelete(DisposableWrapper wrapper, bool autoDelete)
        {
            wrapper.AutoDelete = autoDelete;
        }
    }
}
