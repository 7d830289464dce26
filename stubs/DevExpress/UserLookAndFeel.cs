// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
namespace DevExpress.LookAndFeel
{
    /// <summary>
    /// The skin in use. A skin name that is not registered falls back to the default skin.
    /// </summary>
    public class UserLookAndFeel
    {
        private static readonly UserLookAndFeel defaultLookAndFeel = new UserLookAndFeel(null);
        private string skinName = DevExpress.Skins.SkinManager.DefaultSkinName;

        public UserLookAndFeel(object ownerControl)
        {
        }

        public static UserLookAndFeel Default
        {
            get { return defaultLookAndFeel; }
        }

        public BaseLookAndFeelPainters Painter
        {
            get { return new BaseLookAndFeelPainters(skinName); }
        }

        public void SetSkinStyle(string skinName)
        {
            this.skinName = DevExpress.Skins.SkinManager.Default.GetValidSkinName(skinName);
        }
    }
}
