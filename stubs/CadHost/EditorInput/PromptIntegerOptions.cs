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

        private int defaultValue;

        /// <summary>The value that an empty answer takes (setting it makes it used).</summary>
        public int DefaultValue
        {
            get { return defaultValue; }
            set { defaultValue = value; UseDefaultValue = true; }
        }

        public bool UseDefaultValue { get; set; }

        public int LowerLimit { get; set; } = int.MinValue;

        public int UpperLimit { get; set; } = int.MaxValue;
    }
}
