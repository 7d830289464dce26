/*
 * Walks every record of one symbol table inside a caller-supplied transaction and flattens their
 * index properties into one list. For each named record it emits the handle, subclass name and
 * name, then a usage property from the caller's callback, then whatever the subclass's
 * GetCustomProperties adds. Subclasses therefore only describe table-specific fields. The
 * transaction must stay open for the whole call, because every record is opened through it.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.DwgIndx;
using Autodesk.AutoCAD.Runtime;
using Connect.Extraction.Extractors.AutoCADExtractor;

namespace Connect.Extraction.Extractors.AutoCADExtractor
{
    internal abstract class SymbolTableRecordReader
    {
        /// <summary>
        /// Called once per named record, after the common properties, with the same propertyId so
        /// its entries attach to that record.
        /// </summary>
        protected abstract Autodesk.AutoCAD.DwgIndx.IndexObjectProperty[] GetCustomProperties(SymbolTableRecord rec, string propertyId, Transaction transaction);

        public System.Collections.Generic.List<Autodesk.AutoCAD.DwgIndx.IndexObjectProperty> Read(Autodesk.AutoCAD.DatabaseServices.Transaction transaction, Autodesk.AutoCAD.DatabaseServices.ObjectId symbolTableId, GetUsagePropertyDelegate getUsagePropCbk)
        {
            // Twelve is only the starting capacity; the list grows as needed.
            System.Collections.Generic.List<Autodesk.AutoCAD.DwgIndx.IndexObjectProperty> allProps = new System.Collections.Generic.List<Autodesk.AutoCAD.DwgIndx.IndexObjectProperty>(12);
            // A null or invalid table id yields an empty list rather than an exception.
            if (!symbolTableId.IsNull && symbolTableId.IsValid)
            {
                using (Autodesk.AutoCAD.DatabaseServices.SymbolTable symTab = transaction.GetObject(symbolTableId, OpenMode.ForRead) as Autodesk.AutoCAD.DatabaseServices.SymbolTable)
                {
                    Autodesk.AutoCAD.DatabaseServices.SymbolTableEnumerator symbolRecs = symTab.GetEnumerator();
                    while (symbolRecs.MoveNext())
                    {
                        using (Autodesk.AutoCAD.DatabaseServices.SymbolTableRecord symbolRec = transaction.GetObject(symbolRecs.Current, OpenMode.ForRead) as Autodesk.AutoCAD.DatabaseServices.SymbolTableRecord)
                        {
                            // Records with a null or empty name are skipped entirely, including
                            // the usage callback.
                            if (!string.IsNullOrEmpty(symbolRec.Name))
                            {
                                System.Collections.Generic.List<Autodesk.AutoCAD.DwgIndx.IndexObjectProperty> itemProps = new System.Collections.Generic.List<Autodesk.AutoCAD.DwgIndx.IndexObjectProperty>();
                                string propertyId = ACADIndexer.GetDependentElementLabel(symbolRec.ObjectId);

                                itemProps.Add(ACADIndexer.GetHandleProperty(propertyId));
                                itemProps.Add(ACADIndexer.GetSubClassNameProp(propertyId, symbolRec.GetRXClass().Name));
                                itemProps.Add(new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty(propertyId, Extractor.NAME_MONIKER, Autodesk.AutoCAD.DwgIndx.PropertyDefConstants.DEEPINDEX_NAME_PROPNAME, Autodesk.AutoCAD.DwgIndx.IndexObjectPropertyType.LOCATION, symbolRec.Name));
                                // Whatever the callback returns, even null, is added unchanged.
                                Autodesk.AutoCAD.DwgIndx.IndexObjectProperty usage = getUsagePropCbk.Invoke(symbolRecs.Current, propertyId);
                                itemProps.Add(usage);

                                itemProps.AddRange(GetCustomProperties(symbolRec, propertyId, transaction));

                                allProps.AddRange(itemProps);
                            }
                        }
                    }
                    symbolRecs.Dispose();
                    symTab.Dispose();
                }
            }
            // A full garbage collection runs after every call, even when nothing was read.
            System.GC.Collect();
            return allProps;
        }
    }
}
