// Stand-in for the CAD system: how a selection prompt asks.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptSelectionOptions
    {
        public string MessageForAdding { get; set; }

        /// <summary>Picks take what lies under the point; with handles as picks this changes nothing.</summary>
        public bool SinglePickInSpace { get; set; }

        public bool AllowDuplicates { get; set; }

        public bool SelectEverythingInAperture { get; set; }

        /// <summary>The first pick ends the selection.</summary>
        public bool SingleOnly { get; set; }

        /// <summary>Keywords that may be typed at the prompt; each raises KeywordInput and the selection goes on.</summary>
        public KeywordCollection Keywords { get; } = new KeywordCollection(null);

        public event SelectionTextInputEventHandler KeywordInput;

        /// <summary>Raised for text that is neither a keyword nor a pick.</summary>
        public event SelectionTextInputEventHandler UnknownInput;

        internal void OnKeywordInput(SelectionTextInputEventArgs e) => KeywordInput?.Invoke(this, e);

        internal bool OnUnknownInput(SelectionTextInputEventArgs e)
        {
            UnknownInput?.Invoke(this, e);
            return UnknownInput != null;
        }

        public void SetKeywords(string keywordsForDisplay, string globalKeywords)
        {
            Keywords.Clear();
            foreach (string k in (globalKeywords ?? "").Split(new[] { ' ' }, System.StringSplitOptions.RemoveEmptyEntries))
                Keywords.Add(k);
        }

        /// <summary>The stand-in picks whole entities: this changes nothing.</summary>
        public bool AllowSubSelections { get; set; }

        public bool RejectObjectsFromNonCurrentSpace { get; set; }

        public bool RejectObjectsOnLockedLayers { get; set; }

        public bool RejectPaperspaceViewport { get; set; }
    }
}
