// Stand-in for the CAD system: the host's task dialogs: their file (CadHost.taskdialogs beside the host)
// and the ids of the dialogs and of their own buttons in it.
using System.IO;

namespace Autodesk.AutoCAD.Internal
{
    public static class AcadTaskDialogs
    {
        public const int ScaleListResetScaleList = 1;
        public const int AcAuthEnvironLookupParameterNotDefined = 10;
        public const int AcAuthEnvironNoErrorsFound = 11;
        public const int AcAuthEnvironBTableInvalidCharacter = 20;
        public const int AcAuthEnvironBTableOutofValueSet = 21;
        public const int AcAuthEnvironBTableNoErrorsFound = 22;
        public const int AcAuthEnvironBTableAuditCellNotMatchConstant = 23;
        public const int AcAuthEnvironBTableAuditDunplicateRow = 24;
        public const int AcAuthEnvironBTableAuditDunplicateRow_DeleteRowButon = 2401;
        public const int AcAuthEnvironBTableAuditReferenceNotFound = 25;
        public const int AcAuthEnvironBTableAuditEmptyCell = 26;
        public const int AcAuthEnvironBTableAuditDefinitionNotMatch = 27;
        public const int AcAuthEnvironBTableAuditDefinitionNotMatch_AddRowButon = 2701;
        public const int AcAuthEnvironBTableAuditNotInValueSet = 28;
        public const int AcAuthEnvironBTableAuditNotInValueSet_UpdateValueButon = 2801;
        public const int AcAuthEnvironBTableAuditNotInValueSetAndReadOnly = 29;
        public const int AcAuthEnvironBTableAuditCellEvalError = 30;
        public const int AcAuthEnvironBTableErrorClosing = 31;
        public const int AcAuthEnvironBTableErrorClosing_SaveTheBTableButon = 3101;
        public const int AcAuthEnvironBTablePasteError = 32;
        public const int AcAuthEnvironBTablePasteError_ContinuePasteButon = 3201;

        public static string Source()
        {
            return Path.Combine(Path.GetDirectoryName(typeof(AcadTaskDialogs).Assembly.Location), "CadHost.taskdialogs");
        }
    }
}
