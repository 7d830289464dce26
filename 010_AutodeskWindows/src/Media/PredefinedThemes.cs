/*
 * Maps theme names to fixed theme identifiers: "Dark" and "Light" match without regard to case,
 * and any other input, including null, gives Guid.Empty.
 */
using System;

namespace Autodesk.Windows.Media;

internal static class PredefinedThemes
{
    #region Predefined themes Id

    public static readonly Guid Dark = Guid.Parse("{8B639CE3-10AB-4AC8-9E69-7BE8B39D00EF}");
    public static readonly Guid Light = Guid.Parse("{697CBF96-E5CF-4191-BE8D-2FCDCA252BEB}");

    #endregion

    public static Guid Convert(string? source)
    {
        if ("Dark".Equals(source, StringComparison.OrdinalIgnoreCase))
            return Dark;
        if ("Light".Equals(source, StringComparison.OrdinalIgnoreCase))
            return Light;
        return Guid.Empty;
    }
}
