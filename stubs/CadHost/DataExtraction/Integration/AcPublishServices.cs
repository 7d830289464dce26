// Stand-in for the CAD system: its publish services, where a plug-in registers the dialog that makes
// and edits block templates. The host's publish feature makes the call; in the stand-in it is the
// LISP function (publishblocktemplate "template.dxex" edit "drawing.dwg"...): edit is T or nil, the
// template may be "" (the dialog then asks where to save); it returns the file saved, or nil.
using System;
using System.Collections.Specialized;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DataExtraction.Integration
{
    public static class AcPublishServices
    {
        private static InvokePublishBlockTemplateDialog blockTemplateDialog;

        public static void SetInvokePublishBlockTemplateDialogProc(InvokePublishBlockTemplateDialog proc)
        {
            blockTemplateDialog = proc;
        }

        [LispFunction("publishblocktemplate")]
        public static object PublishBlockTemplate(ResultBuffer args)
        {
            TypedValue[] values = args?.AsArray() ?? new TypedValue[0];
            if (values.Length < 2 || !(values[0].Value is string) || values.Skip(2).Any(v => !(v.Value is string)))
                throw new ArgumentException("expected (publishblocktemplate \"template.dxex\" T|nil \"drawing.dwg\"...)");
            if (blockTemplateDialog == null)
                throw new InvalidOperationException("no block template dialog is registered");
            var drawings = new StringCollection();
            drawings.AddRange(values.Skip(2).Select(v => (string)v.Value).ToArray());
            return blockTemplateDialog(drawings, (string)values[0].Value, values[1].TypeCode != (short)LispDataType.Nil, out string saved) ? saved : null;
        }
    }
}
