namespace Autodesk.AutoCAD.CustomMigrator
{
    public class SpecialHandleUtil
    {
        /// <summary>
        /// Check if source and target workspace name is equal.
        /// </summary>
        /// <remarks>
        /// This is a special equal case of 2D Drafting & Annotation and 2D Modeling
        /// </remarks>
        public static bool WorkspaceNameEqual(string sourceWsName, string targetWsName)
        {
            // Two different 2D workspace names count as equal, so a workspace renamed between
            // releases still matches.
            return StringUtil.EqualsIgnoreCase(sourceWsName, targetWsName) ||
                   (SpecialHandleUtil.Is2DWorkspace(sourceWsName) && SpecialHandleUtil.Is2DWorkspace(targetWsName));
        }

        public static bool Is2DWorkspace(string workspaceName)
        {
            // Both names come from localized resources, so the comparison holds in the product's
            // UI language.
            return StringUtil.EqualsIgnoreCase(Workspace2DNameBeforeIronman, workspaceName) ||
                   StringUtil.EqualsIgnoreCase(Workspace2DNameAfterIronman, workspaceName);
        }
        /// <summary>
        /// For ADT, 2D Workspace is "2D Draft Modeling"/ "2D Drafting & Annotation".
        /// After Ironman overwrites the Workspace2D.cuix, the old name is never used hence never localized.
        /// The newly localized name is "2D Modeling" / "2D Drafting & Annotation".
        /// Ref: BCOM SP1 CUI Migration Tool Spec
        /// MANUF is a bit confusing. <NAME NAME="2D Draft Modeling" TEXT_ID="@Res.IDR_WORKSPACE_2D_DRAFT_MODELING" />
        /// </summary>
        public static string Workspace2DNameBeforeIronman { 
            get { return ProfileMigrator.LocalResources.GetString("Workspace2D_Before_Ironman"); }
        }

        public static string Workspace2DNameAfterIronman
        {
            get { return ProfileMigrator.LocalResources.GetString("Workspace2D_After_Ironman"); }
        }
    }
}
