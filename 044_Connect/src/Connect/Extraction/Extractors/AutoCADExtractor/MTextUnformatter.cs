/*
 * Flattens an MText entity to plain text by exploding it into formatting fragments and joining
 * their text. While joining, it turns the %%D, %%P and %%C codes into the degree, plus-minus and
 * diameter signs. The callback writes into a static builder that GetUnformattedText replaces at
 * the start of each call.
 */
using System;
using System.Linq;
using System.Text;

using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Connect.Extraction.Extractors.AutoCADExtractor
{
    // Extracts unformatted text from MText entities
    internal static class MTextUnformatter
    {
        /// <summary>
        /// Shared between the two methods; the callback works only after GetUnformattedText has
        /// created it.
        /// </summary>
        private static StringBuilder _sb;

        public static string GetUnformattedText(MText mtext)
        {
            _sb = new StringBuilder();
            mtext.ExplodeFragments(FragmentCallback);
            return _sb.ToString();
        }

        private static MTextFragmentCallbackStatus FragmentCallback(MTextFragment fragment, object unused)
        {
            StringBuilder SB = new StringBuilder(fragment.Text);
            SB.Replace(@"%%D", "°");
            SB.Replace(@"%%P", "±");
            SB.Replace(@"%%C", "∅");
            _sb.Append(String.Format("{0}", SB.ToString()));
            return MTextFragmentCallbackStatus.Continue;
        }
    }
}
