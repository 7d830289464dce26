/*
 * Defines the shared status codes, visibility classes, proxy permission flags and dimension
 * ownership categories that the layout export code reports and tests, along with the event handler
 * signature it raises. The enums hold values only and have no behaviour of their own.
 */
namespace Autodesk.AutoCAD.ExportLayout
{
    internal enum RetValSt
    {
        Success,
        NoLVPOverridden,
        LayerZero,
        NoWritable,
        ErrorsOccur,
    }
    public enum ErrorStatus
    {
        Succeeded,
        FailedCantBindXrefs,
        FailedXrefBindVetoed,
        // The names that part 040 reads: binding is not allowed while an xref holds proxy objects.
        ProxiesInXrefPresent = FailedCantBindXrefs,
        /// <summary>
        /// Each alias has the same underlying value as the name it points to, so XrefBindVetoed
        /// equals FailedXrefBindVetoed (2). A switch can use only one name from each pair as a case
        /// label, and ToString may return either name.
        /// </summary>
        XrefBindVetoed = FailedXrefBindVetoed,
    }
    /// <summary>
    /// Statuses of the host's space switch that its managed ErrorStatus does not name.
    /// </summary>
    internal enum eErrorStatus
    {
        /// <summary>
        /// The value is set explicitly, so the code is matched by number and not by declaration
        /// order; changing it breaks the match.
        /// </summary>
        WrongDocumentToSwitchSpace = 412,
    }
    internal enum BindXrefStatus
    {
        OK,
        BindNotAllowed,
        BindVetoed,
    }
    internal enum ExplodeStatus
    {
        NoObjects,
        UnableToExplode,
        ExplodedAndTrimmed,
        AllObjectsRetained
    }
    internal enum TrimStatus
    {
        Retained,
        Erased,
        Replaced,
        HaveNewObjects
    }
    internal enum AnnoObjectVisibilityState
    {
        NotAnnotative,
        NotVisible,
        VisibleInRelatedViewport,
        VisibleInAllViewports
    }
    /// <summary>
    /// Every member below is a single bit or a union of bits. Values combine with |, and
    /// NoOperation (0) grants nothing, so HasFlag(NoOperation) is always true.
    /// </summary>
    [System.Flags]
    internal enum ProxyEntityFlags
    {
        NoOperation = 0x00000000,
        EraseAllowed = 0x00000001,
        TransformAllowed = 0x00000002,
        ColorChangeAllowed = 0x00000004,
        LayerChangeAllowed = 0x00000008,
        LinetypeChangeAllowed = 0x00000010,
        LinetypeScaleChangeAllowed = 0x00000020,
        VisibilityChangeAllowed = 0x00000040,
        CloningAllowed = 0x00000080,
        LineWeightChangeAllowed = 0x00000100,
        PlotStyleNameChangeAllowed = 0x00000200,
        /// <summary>
        /// Adds up to 0x37F: every permission bit except CloningAllowed (0x80) and
        /// MaterialChangeAllowed (0x800).
        /// </summary>
        AllButCloningAllowed = EraseAllowed | TransformAllowed | ColorChangeAllowed | LayerChangeAllowed |
                                LinetypeChangeAllowed | LinetypeScaleChangeAllowed | VisibilityChangeAllowed |
                                LineWeightChangeAllowed | PlotStyleNameChangeAllowed,
        /// <summary>
        /// Uses MaterialChangeAllowed before its declaration, which C# allows here. The result is
        /// 0xBFF, which leaves out DisableProxyWarning (0x400).
        /// </summary>
        AllAllowedBits = EraseAllowed | TransformAllowed | ColorChangeAllowed | LayerChangeAllowed |
                          LinetypeChangeAllowed | LinetypeScaleChangeAllowed | VisibilityChangeAllowed |
                          CloningAllowed | LineWeightChangeAllowed | PlotStyleNameChangeAllowed |
                          MaterialChangeAllowed,
        DisableProxyWarning = 0x00000400,
        MaterialChangeAllowed = 0x00000800
    }
    internal enum DimOwnerSpace
    {
        ModelSpace, PaperSpace, OwnerNotFound
    }
    internal enum DimAssociativityType
    {
        NonAssociative,
        AssociativeToPaperSpaceObj,
        AssociativeToModelSpaceObj
    }
    public delegate void ExportLayoutEventHandler(object sender, ExportLayoutEventArgs args);
}
