// Stand-in for the CAD system: the prompt for a whole number within limits.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptIntegerOptions : PromptOptions
    {
        public PromptIntegerOptions(string message)
            : base(message)
        {
        }

        public bool AllowNegative { get; set; }

        public bool AllowNone { get; set; }

        public int DefaultValue { get; set; }

        public bool UseDefaultValue { get; set; }

        public int LowerLimit { get; set; } = int.MinValue;

        public int UpperLimit { get; set; } = int.MaxValue;
    }
}
