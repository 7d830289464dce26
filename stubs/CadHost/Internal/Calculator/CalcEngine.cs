// Stand-in for the CAD system: its calculator, for arithmetic expressions (evaluated through
// System.Data's expression evaluator).
using System;
using System.Data;
using System.Globalization;

namespace Autodesk.AutoCAD.Internal.Calculator
{
    public sealed class CalcEngine
    {
        private static readonly CalcEngine Engine = new CalcEngine();

        public static CalcEngine GetEngine()
        {
            return Engine;
        }

        /// <summary>Evaluates the expression into the result; false when it is no valid expression of numbers.</summary>
        public bool EvaluateExpressionDisableSnap(string expression, CalcContext context, CalcResult result)
        {
            try
            {
                result.Value = Convert.ToDouble(new DataTable().Compute(expression, ""), CultureInfo.InvariantCulture);
                return true;
            }
            catch (Exception ex) when (ex is EvaluateException || ex is SyntaxErrorException || ex is InvalidCastException || ex is FormatException || ex is OverflowException)
            {
                return false;
            }
        }
    }
}
