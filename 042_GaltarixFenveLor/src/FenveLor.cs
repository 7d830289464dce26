/*
 * Exposes variable and macro services to COM by passing every call to an implementation in a
 * sibling assembly, which is loaded by type name when the wrapper is built. VariableInterface
 * creates its inner object in the constructor and forwards each property read, setter and method
 * call unchanged. VarNames wraps the inner name list in the same way, either created by itself or
 * handed over from VariableInterface.Names. Neither wrapper keeps any state beyond the single
 * inner reference, so all behaviour, including what the set-only context objects affect, lives in
 * the inner implementation.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace Galtarix.FenveLor
{

    /// <summary>
    /// COM-creatable entry class; with ClassInterfaceType.None, COM clients reach it only through
    /// IVariableInterface, so anything a client needs must appear on that interface.
    /// </summary>
    [Guid("9FB4A1A4-309B-4105-83AB-8D1C5DB1987E")]
    [ClassInterface(ClassInterfaceType.None)]
    [ProgId("Galtarix.FenveLor.Interface")]
    [ComVisible(true)]
    public class VariableInterface : IVariableInterface
    {
        /// <summary>
        /// The only state, assigned once in the constructor; every member dereferences it, so if
        /// construction fails there is no usable object.
        /// </summary>
        private Galtarix.IDorvolinVariables.IVariableInterface variableInterface = null;

        public VariableInterface()
        {
            // The implementation type is found by swapping "FenveLor" for "DorvolinVariables" in
            // this class's assembly-qualified name, so the target must keep the same namespace
            // pattern, class name and assembly naming; renaming either side breaks the lookup.
            String strType = this.GetType().AssemblyQualifiedName.Replace("FenveLor", "DorvolinVariables");

            // The default Type.GetType overload returns null instead of throwing when the name
            // cannot be resolved, so a missing target assembly shows up on the next line as an
            // ArgumentNullException from Activator.CreateInstance.
            Type assemblyType = Type.GetType(strType);

            // The resolved type needs a public parameterless constructor, and the cast throws
            // InvalidCastException if it does not implement the Galtarix.IDorvolinVariables
            // interface.
            variableInterface = (Galtarix.IDorvolinVariables.IVariableInterface)Activator.CreateInstance(assemblyType);
        }

        #region Implementation of IMacroInfo

        public string StartDelimiter
        {
            get { return variableInterface.StartDelimiter; }
        }

        public string EndDelimiter
        {
            get { return variableInterface.EndDelimiter; }
        }

        public string BatchFieldDelimiter
        {
            get { return variableInterface.BatchFieldDelimiter; }
        }

        public string LocalizationID
        {
            get { return variableInterface.LocalizationID; }
        }

        public bool IsUniversalLanguage
        {
            get { return variableInterface.IsUniversalLanguage; }
        }

        public string GetDisplayList(bool bHasBatch, bool bHasDocument, bool bHasBatchFields, bool bHasBatchDef)
        {
            return variableInterface.GetDisplayList(bHasBatch, bHasDocument, bHasBatchFields, bHasBatchDef);
        }

        public IVarNames Names
        {
            // Each read allocates a fresh wrapper around whatever the inner Names returns, so two
            // reads give different objects, but both read count and items live from the inner
            // list.
            get { return new VarNames(variableInterface.Names); }
        }

        public Object BatchDef
        {
            // The context setters are write-only and pass the value through as Object, so COM
            // callers can hand in any object; the wrapper never reads these values back.
            set { variableInterface.BatchDef = value; }
        }

        public Object Session
        {
            set { variableInterface.Session = value; }
        }

        public Object AdminSession
        {
            set { variableInterface.AdminSession = value; }
        }

        public Object Batch
        {
            set { variableInterface.Batch = value; }
        }

        public Object Document
        {
            set { variableInterface.Document = value; }
        }

        public string Value(string strName)
        {
            return variableInterface.Value(strName);
        }

        public bool Expand(ref string strText)
        {
            // Through ref, the inner object may replace strText, and the caller sees the rewritten
            // string; the bool comes straight from the inner call. The Translate methods taking
            // ref behave the same way.
            return variableInterface.Expand(ref strText);
        }

        public bool Validate(string strText, Int32 nSqlType)
        {
            return variableInterface.Validate(strText, nSqlType);
        }

        public string ExpandMacro(string strMacro)
        {
            return variableInterface.ExpandMacro(strMacro);
        }

        public string GetDefaultForType(Int32 nSqlType)
        {
            return variableInterface.GetDefaultForType(nSqlType);
        }

        public bool TranslateToUniversal(ref string strText)
        {
            return variableInterface.TranslateToUniversal(ref strText);
        }

        public bool TranslateToLocal(ref string strText)
        {
            return variableInterface.TranslateToLocal(ref strText);
        }

        public string TranslateMacroToUniversal(string strText)
        {
            return variableInterface.TranslateMacroToUniversal(strText);
        }

        public string TranslateMacroToLocal(string strText)
        {
            return variableInterface.TranslateMacroToLocal(strText);
        }

        public bool TranslateMacroWithDelimitersToUniversal(ref string strText)
        {
            return variableInterface.TranslateMacroWithDelimitersToUniversal(ref strText);
        }

        public bool TranslateMacroWithDelimitersToLocal(ref string strText)
        {
            return variableInterface.TranslateMacroWithDelimitersToLocal(ref strText);
        }

        #endregion

        #region Implementation of IDisposable

        /// <summary>
        /// Disposal is passed to the inner object; the wrapper has nothing else of its own to
        /// release.
        /// </summary>
        public void Dispose()
        {
            variableInterface.Dispose();
        }

        #endregion

        #region Implementation of IVariableInterface

        public bool HasMacro(string strText)
        {
            return variableInterface.HasMacro(strText);
        }

        public bool EnableIndexFieldExpansion
        {
            set { variableInterface.EnableIndexFieldExpansion = value; }
        }

        #endregion
    }

    /// <summary>
    /// Same forwarding pattern for the name list; IEnumerable lets .NET code use foreach, while the
    /// GetEnumerator on IVarNames makes enumeration reachable from COM.
    /// </summary>
    [Guid("7570E0F1-0100-4FA7-88C4-E15F51BDDA78")]
    [ClassInterface(ClassInterfaceType.None)]
    [ProgId("Galtarix.FenveLor.VarNames")]
    [ComVisible(true)]
    public class VarNames : IVarNames, IEnumerable
    {
        private Galtarix.IDorvolinVariables.IVarNames varNames = null;

        /// <summary>
        /// Used when COM creates the object by ProgId; it resolves the sibling type with the same
        /// name swap as VariableInterface, so the same naming rule applies.
        /// </summary>
        public VarNames()
        {
            String strType = this.GetType().AssemblyQualifiedName.Replace("FenveLor", "DorvolinVariables");

            Type assemblyType = Type.GetType(strType);

            varNames = (Galtarix.IDorvolinVariables.IVarNames)Activator.CreateInstance(assemblyType);
        }

        /// <summary>
        /// Called from VariableInterface.Names; the reference is stored without a null check, so a
        /// null argument fails only on first member access.
        /// </summary>
        public VarNames(Galtarix.IDorvolinVariables.IVarNames varNames)
        {
            this.varNames = varNames;
        }

        #region Implementation of IVarNames

        public String this[int nIndex]
        {
            get { return varNames[nIndex]; }
        }

        public int Count
        {
            get { return varNames.Count; }
        }

        #endregion

        #region Implementation of IEnumerable

        /// <summary>
        /// The enumerator comes from the inner list, so its contents and order are the inner
        /// implementation's.
        /// </summary>
        public IEnumerator GetEnumerator()
        {
            return varNames.GetEnumerator();
        }

        #endregion
    }

    /// <summary>
    /// Dual, so COM clients can bind early through the vtable or late through IDispatch; the GUID,
    /// member order and signatures form the COM contract that compiled clients depend on.
    /// </summary>
    [Guid("5ACA5F0B-EEDB-4875-8EF0-8CC7E2FF3F05")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IVariableInterface
    {
        string StartDelimiter { get; }
        string EndDelimiter { get; }
        string BatchFieldDelimiter { get; }
        string LocalizationID { get; }
        bool IsUniversalLanguage { get; }
        string GetDisplayList(bool bHasBatch, bool bHasDocument, bool bHasBatchFields, bool bHasBatchDef);
        IVarNames Names { get; }
        Object BatchDef { set; }
        Object Session { set; }
        Object AdminSession { set; }
        Object Batch { set; }
        Object Document { set; }

        string Value(string strName);
        bool Expand(ref string strText);
        bool Validate(string strText, int nSqlType);
        string ExpandMacro(string strMacro);
        string GetDefaultForType(Int32 nSqlType);

        bool TranslateToUniversal(ref string strText);
        bool TranslateToLocal(ref string strText);
        string TranslateMacroToUniversal(string strText);
        string TranslateMacroToLocal(string strText);
        bool TranslateMacroWithDelimitersToUniversal(ref string strText);
        bool TranslateMacroWithDelimitersToLocal(ref string strText);
        void Dispose();
        bool EnableIndexFieldExpansion { set; }
        bool HasMacro(string strText);
    }

    /// <summary>
    /// Same dual contract for the name list; the indexer and Count let COM clients walk names by
    /// position as an alternative to the enumerator.
    /// </summary>
    [Guid("852FDE3C-8C75-4550-9749-07F8FF6CE9B1")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IVarNames
    {
        String this[int nIndex] { get; }
        int Count { get; }
        IEnumerator GetEnumerator();
    }
}
