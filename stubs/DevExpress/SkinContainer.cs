// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
namespace DevExpress.Skins
{
    /// <summary>One registered skin.</summary>
    public class SkinContainer
    {
        public SkinContainer(string skinName)
        {
            SkinName = skinName;
        }

        public string SkinName { get; private set; }
    }
}
