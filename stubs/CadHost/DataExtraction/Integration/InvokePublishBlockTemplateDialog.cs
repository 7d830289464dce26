// Stand-in for the CAD system: the call by which its publish feature opens a plug-in's block template
// dialog: the drawings to start from, the template file, whether to edit it, and the file saved.
using System.Collections.Specialized;

namespace Autodesk.AutoCAD.DataExtraction.Integration
{
    public delegate bool InvokePublishBlockTemplateDialog(StringCollection srcDwgList, string blkFile, bool bEdit, out string savedBlkFile);
}
