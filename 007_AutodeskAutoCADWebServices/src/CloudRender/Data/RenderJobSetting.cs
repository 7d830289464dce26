using System.Collections.Generic;

namespace Autodesk.AutoCAD.WebServices.CloudRender.Data
{
    /// <summary>
    /// What the user chose for a job: the named views to render (one rendering each) and whether the
    /// gallery sends an e-mail when they are done.
    /// </summary>
    public class RenderJobSetting
    {
        public IList<string> Views { get; set; } = new List<string>();

        public bool NotifyByEmail { get; set; }
    }
}
