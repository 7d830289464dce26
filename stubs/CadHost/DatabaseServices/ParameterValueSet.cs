// Stand-in for the CAD system: the values a parameter's property may take.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class ParameterValueSet
    {
        public abstract bool ValueIsLegal(ResultBuffer value);

        public abstract ResultBuffer GetClosestLegalValue(ResultBuffer value);

        internal static double? Number(ResultBuffer value)
        {
            foreach (TypedValue v in value)
                if (v.Value is double || v.Value is short || v.Value is int)
                    return System.Convert.ToDouble(v.Value);
            return null;
        }
    }
}
