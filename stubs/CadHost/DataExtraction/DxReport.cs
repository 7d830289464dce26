// Stand-in for the CAD system: the refined table of an extraction. It keeps the extracted rows
// (RawReportData) and the report's columns: a count, the object's name and the properties, in the
// user's order, each shown or hidden, with its name, filter, format, total and way of combining,
// formula columns and columns merged in from an external table. Its view (ReportView) shows the
// rows, identical ones combined with their count when in aggregate mode, sorted and filtered; the
// table that is output (CreateAcDbTable) is the view's shown columns under their names, with a
// totals row when a column has one. A template keeps the report's settings (Records), and a report
// read from one applies them to the data of the next extraction.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;

namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class DxReport : IDxReport, IEnumerable<IDxColumn2>
    {
        private const string Count = "AcDxCount", Name = "AcDxObjectTypeName";
        private List<DxColumn2> columns = new List<DxColumn2>();
        private readonly DataTable report = new DataTable("Report");
        private Dictionary<string, string> typeAlias = new Dictionary<string, string>();
        private string pendingSort;

        public DxReport(DataTable data, List<IDxTypeDescriptor> typesAndProperties)
        {
            ReportView = new DxReportView(report);
            if (data != null)
                CreateReport(data, typesAndProperties);
        }

        public DataTable RawReportData { get; private set; }

        public DxReportView ReportView { get; }

        public bool InAggregateMode { get; private set; } = true;

        public bool MultiSorted { get; set; }

        public MergeSetting CurrentMergeSetting { get; private set; }

        public string SortSpecification
        {
            get { return ReportView.Sort; }
            set { ReportView.Sort = value ?? ""; }
        }

        public IDxColumn2 this[int index] => columns[index];

        public bool HasHiddenCols => columns.Any(c => (c.Flags & DxColumn2Flags.kHidden) != 0);

        public bool HasSubTotalRow => columns.Any(c => c.SubTotalMode != DxSubTotalMode.kNone);

        /// <summary>The totals row is not one of the view's rows: it is added to the output table only.</summary>
        public int SubTotalRowIndex => -1;

        /// <summary>Makes the report's columns for the data: the count, the name and each property (those of a report read
        /// from a template keep their settings, order and formula columns).</summary>
        public void CreateReport(DataTable data, List<IDxTypeDescriptor> typesAndProperties)
        {
            RawReportData = data;
            var display = new Dictionary<string, string>();
            foreach (IDxPropertyDescriptor p in (typesAndProperties ?? new List<IDxTypeDescriptor>()).SelectMany(t => t.Properties))
                display[p.GlobalName] = p.DisplayName;
            var made = new List<DxColumn2> { new DxColumn2(Count, "Count", Format(typeof(int))), new DxColumn2(Name, "Name", Format(typeof(string))) };
            foreach (DataColumn c in data.Columns)
                if (c.ColumnName != Name && c.ColumnName != "AcDxObjectTypeGlobalName")
                    made.Add(new DxColumn2(c.ColumnName, display.TryGetValue(c.ColumnName, out string d) ? d : c.ColumnName, Format(c.DataType)));
            var kept = columns;
            columns = kept.Where(k => made.Any(m => m.GlobalName == k.GlobalName) || (k.Flags & DxColumn2Flags.kFormula) != 0).ToList();
            columns.AddRange(made.Where(m => !kept.Any(k => k.GlobalName == m.GlobalName)));
            Build();
        }

        private static FormatInfo Format(Type type)
        {
            bool number = type == typeof(double) || type == typeof(int);
            return new FormatInfo { DataType = type == typeof(int) ? DatabaseServices.DataType.Long : number ? DatabaseServices.DataType.Double : DatabaseServices.DataType.String, Format = "" };
        }

        /// <summary>Fills the view's table from the raw data with the report's columns, order and mode.</summary>
        private void Build()
        {
            string sort = pendingSort ?? ReportView.Sort;
            pendingSort = null;
            ReportView.Sort = "";
            ReportView.RowFilter = "";
            report.Rows.Clear();
            foreach (DataColumn c in report.Columns.Cast<DataColumn>().Where(c => c.Expression.Length > 0).ToList())
                report.Columns.Remove(c);
            foreach (DataColumn c in report.Columns.Cast<DataColumn>().Where(c => !columns.Any(x => x.GlobalName == c.ColumnName)).ToList())
                report.Columns.Remove(c);
            foreach (DxColumn2 c in columns.Where(c => (c.Flags & DxColumn2Flags.kFormula) == 0 && !report.Columns.Contains(c.GlobalName)))
                report.Columns.Add(c.GlobalName, c.GlobalName == Count ? typeof(int) : RawReportData != null && RawReportData.Columns.Contains(c.GlobalName) ? RawReportData.Columns[c.GlobalName].DataType : typeof(string));
            foreach (DxColumn2 c in columns.Where(c => (c.Flags & DxColumn2Flags.kFormula) != 0))
            {
                var column = report.Columns.Add(c.GlobalName, typeof(double));
                try
                {
                    column.Expression = c.Formula;
                }
                catch (Exception ex) when (ex is EvaluateException || ex is SyntaxErrorException)
                {
                    column.Expression = "";
                }
            }
            for (int i = 0; i < columns.Count; i++)
                report.Columns[columns[i].GlobalName].SetOrdinal(i);
            if (RawReportData != null)
            {
                var data = columns.Where(c => c.GlobalName != Count && (c.Flags & (DxColumn2Flags.kFormula | DxColumn2Flags.DataLinkColMask)) == 0).ToList();
                var groups = new List<KeyValuePair<object[], List<DataRow>>>();
                foreach (DataRow raw in RawReportData.Rows)
                {
                    object[] key = data.Select(c => c.CombineMode == DxCombineMode.kSum && InAggregateMode ? null : RawValue(raw, c.GlobalName)).ToArray();
                    var group = InAggregateMode ? groups.FirstOrDefault(g => g.Key.SequenceEqual(key)) : default(KeyValuePair<object[], List<DataRow>>);
                    if (group.Value == null)
                        groups.Add(new KeyValuePair<object[], List<DataRow>>(key, new List<DataRow> { raw }));
                    else
                        group.Value.Add(raw);
                }
                foreach (var group in groups)
                {
                    DataRow row = report.NewRow();
                    row[Count] = group.Value.Count;
                    foreach (DxColumn2 c in data)
                        row[c.GlobalName] = c.CombineMode == DxCombineMode.kSum && InAggregateMode
                            ? group.Value.Sum(r => Convert.ToDouble(RawValue(r, c.GlobalName) is DBNull ? 0 : RawValue(r, c.GlobalName), CultureInfo.InvariantCulture))
                            : RawValue(group.Value[0], c.GlobalName);
                    foreach (DxColumn2 c in columns.Where(c => (c.Flags & DxColumn2Flags.DataLinkColMask) != 0))
                        row[c.GlobalName] = External(group.Value[0], c.GlobalName);
                    report.Rows.Add(row);
                }
            }
            try
            {
                ReportView.Sort = sort;
            }
            catch (IndexOutOfRangeException)
            {
                ReportView.Sort = "";
            }
            ReportView.RowFilter = string.Join(" AND ", columns.Where(c => c.Filter.Length > 0).Select(c => c.Filter));
        }

        private object RawValue(DataRow raw, string column)
        {
            object value = raw.Table.Columns.Contains(column) ? raw[column] : DBNull.Value;
            return column == Name && value is string s && typeAlias.TryGetValue(s, out string alias) && alias.Length > 0 ? alias : value;
        }

        /// <summary>The value of the merged external column for the raw row: from the external row whose key fits.</summary>
        private object External(DataRow raw, string column)
        {
            MergeSetting ms = CurrentMergeSetting;
            if (ms?.MergingTable == null || !ms.MergingTable.Columns.Contains(column))
                return DBNull.Value;
            foreach (DataRow external in ms.MergingTable.Rows)
                if (GetMatchedRows(RawReportData, ms.ExtractedDataKey, ms.ExternalDataKey, external, ms.IsTrimSpace, null).Contains(raw))
                    return external[column];
            return DBNull.Value;
        }

        public IEnumerator<IDxColumn2> GetEnumerator() => columns.Cast<IDxColumn2>().GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

        public int IndexOf(string globalName) => columns.FindIndex(c => c.GlobalName == globalName);

        public string GetColDispName(string globalName) => IndexOf(globalName) < 0 ? globalName : columns[IndexOf(globalName)].DisplayName;

        public string GetRawTableColNameFromGlobalName(string globalName) => globalName;

        public int GetCountColIndex() => IndexOf(Count);

        public int GetNameColIndex() => IndexOf(Name);

        private IEnumerable<DxColumn2> Shown => columns.Where(c => (c.Flags & (DxColumn2Flags.kHidden | DxColumn2Flags.kNewIdentical)) == 0);

        public string[] GetDisplayingFieldsGlobalName() => Shown.Select(c => c.GlobalName).ToArray();

        public string[] GetDisplayingFieldsDispName() => Shown.Select(c => c.DisplayName).ToArray();

        public List<IDxColumn2> GetHiddenCols() => columns.Where(c => (c.Flags & DxColumn2Flags.kHidden) != 0).Cast<IDxColumn2>().ToList();

        public bool IsColumnVisible(string globalName) => IndexOf(globalName) >= 0 && (columns[IndexOf(globalName)].Flags & DxColumn2Flags.kHidden) == 0;

        public void HideColumn(int index) => columns[index].Flags |= DxColumn2Flags.kHidden;

        public void ShowColumn(int index) => columns[index].Flags &= ~DxColumn2Flags.kHidden;

        public void ShowColumn(string globalName)
        {
            if (IndexOf(globalName) >= 0)
                ShowColumn(IndexOf(globalName));
        }

        public void ShowAllCols() => columns.ForEach(c => c.Flags &= ~DxColumn2Flags.kHidden);

        public bool IsFormulaCol(int index) => index >= 0 && index < columns.Count && (columns[index].Flags & DxColumn2Flags.kFormula) != 0;

        public bool IsExternalCol(int index) => index >= 0 && index < columns.Count && (columns[index].Flags & DxColumn2Flags.DataLinkColMask) != 0;

        public bool CanCalculate(Type type) => type == typeof(double) || type == typeof(int) || type == typeof(float) || type == typeof(long) || type == typeof(short) || type == typeof(decimal);

        public bool CanCombineSum(int index) => index != GetCountColIndex() && report.Columns.Contains(columns[index].GlobalName) && CanCalculate(report.Columns[columns[index].GlobalName].DataType);

        /// <summary>Puts the columns in the order of the global names (others keep their place after them).</summary>
        public void ChangeColumnPos(List<string> globalNames)
        {
            columns = globalNames.Select(n => columns.FirstOrDefault(c => c.GlobalName == n)).Where(c => c != null).Concat(columns.Where(c => !globalNames.Contains(c.GlobalName))).ToList();
            for (int i = 0; i < columns.Count; i++)
                report.Columns[columns[i].GlobalName].SetOrdinal(i);
        }

        public void AggregateIdenticalRows()
        {
            InAggregateMode = true;
            Build();
        }

        public void UnAggregateIdenticalRows()
        {
            InAggregateMode = false;
            Build();
        }

        /// <summary>Names the columns and the types by the user's names, and fills the view again.</summary>
        public void UpdateDxReport(Dictionary<string, string> typeNameAlias, Dictionary<string, string> propertyNameAlias)
        {
            typeAlias = typeNameAlias ?? new Dictionary<string, string>();
            foreach (DxColumn2 c in columns)
                if (propertyNameAlias != null && propertyNameAlias.TryGetValue(c.GlobalName, out string alias) && !string.IsNullOrEmpty(alias))
                    c.DisplayName = alias;
            Build();
        }

        /// <summary>Sorts the view by the one column.</summary>
        public void UpdateSortString(string globalName, bool descending)
        {
            SortSpecification = "[" + globalName + "]" + (descending ? " DESC" : " ASC");
            MultiSorted = false;
        }

        /// <summary>Sets the column's filter; false when the view can't apply it.</summary>
        public bool AddFilter(int index, string filter)
        {
            string old = columns[index].Filter;
            columns[index].Filter = filter ?? "";
            try
            {
                ReportView.RowFilter = string.Join(" AND ", columns.Where(c => c.Filter.Length > 0).Select(c => c.Filter));
                return true;
            }
            catch (Exception ex) when (ex is EvaluateException || ex is SyntaxErrorException)
            {
                columns[index].Filter = old;
                return false;
            }
        }

        public void RemoveFilter(int index) => AddFilter(index, "");

        public void ResetAllFilters()
        {
            columns.ForEach(c => c.Filter = "");
            ReportView.RowFilter = "";
        }

        public bool HasFilters() => columns.Any(c => c.Filter.Length > 0);

        public void AddFooter(int index, DxSubTotalMode mode) => columns[index].SubTotalMode = mode;

        public void RemoveFooter(int index) => columns[index].SubTotalMode = DxSubTotalMode.kNone;

        /// <summary>Adds a column whose values the expression (over the columns' global names in brackets) computes.</summary>
        public void InsertFormulaCol(int index, string name, string equation, string displayedEquation)
        {
            string global = name;
            for (int n = 2; IndexOf(global) >= 0; n++)
                global = name + n;
            columns.Insert(Math.Min(index, columns.Count), new DxColumn2(global, name, Format(typeof(double))) { Flags = DxColumn2Flags.kFormula, Formula = equation, DisplayedFormula = displayedEquation });
            Build();
        }

        public void EditFormulaCol(int index, string name, string equation, string displayedEquation)
        {
            columns[index].DisplayName = name;
            columns[index].Formula = equation;
            columns[index].DisplayedFormula = displayedEquation;
            Build();
        }

        public void RemoveFormulaCol(int index)
        {
            columns.RemoveAt(index);
            Build();
        }

        /// <summary>Takes the external table's columns into the report, their values by the keys.</summary>
        public void MergeTableRemovePrevious(MergeSetting setting)
        {
            columns.RemoveAll(c => (c.Flags & DxColumn2Flags.DataLinkColMask) != 0);
            CurrentMergeSetting = setting;
            if (setting.MergingTable == null)
            {
                var db = DatabaseServices.HostApplicationServices.WorkingDatabase;
                var link = db.DataLinkManager.GetDataLink().Cast<DatabaseServices.ObjectId>().FirstOrDefault(id => id.Handle.ToString() == setting.DataLinkHandle);
                setting.MergingTable = MergeSetting.GenerateTable(link, setting.UseTopRowAsColName);
            }
            foreach (string name in setting.AdditionalCols.Where(n => IndexOf(n) < 0))
                columns.Add(new DxColumn2(name, name, Format(typeof(string))) { Flags = DxColumn2Flags.DataLinkColMask });
            Build();
        }

        public void RemovePreviousLink()
        {
            columns.RemoveAll(c => (c.Flags & DxColumn2Flags.DataLinkColMask) != 0);
            CurrentMergeSetting = null;
            Build();
        }

        public static char[] GetInvalidCharsForDispName() => new[] { '[', ']', '\'', '"', '|', '<', '>', '{', '}', '\\' };

        public static object ApplyFormat(object value, FormatInfo format)
        {
            return !string.IsNullOrEmpty(format.Format) && value is IFormattable f ? f.ToString(format.Format, CultureInfo.CurrentCulture) : value;
        }

        /// <summary>The rows of the data whose key column holds the external row's key (trimmed when asked; in the case
        /// sensitivity of the data table).</summary>
        public static DataRow[] GetMatchedRows(DataTable data, string dataKey, string externalKey, DataRow externalRow, bool trimmed, DxColumn2 column)
        {
            string key = Convert.ToString(externalRow[externalKey], CultureInfo.InvariantCulture);
            var comparison = data.CaseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            return data.Rows.Cast<DataRow>().Where(r => data.Columns.Contains(dataKey)
                && string.Equals(trimmed ? Convert.ToString(r[dataKey], CultureInfo.InvariantCulture).Trim() : Convert.ToString(r[dataKey], CultureInfo.InvariantCulture),
                    trimmed ? key.Trim() : key, comparison)).ToArray();
        }

        /// <summary>The output table: the shown columns under their names, the view's rows, and the totals.</summary>
        public DataTable CreateAcDbTable()
        {
            var table = new DataTable("Summary");
            var shown = Shown.ToList();
            foreach (DxColumn2 c in shown)
            {
                string name = c.DisplayName;
                for (int n = 2; table.Columns.Contains(name); n++)
                    name = c.DisplayName + " " + n;
                table.Columns.Add(name, typeof(string));
            }
            foreach (DataRowView view in ReportView)
                table.Rows.Add(shown.Select(c => (object)Convert.ToString(ApplyFormat(view[c.GlobalName], c.FormatInfo), CultureInfo.InvariantCulture)).ToArray());
            if (HasSubTotalRow)
                table.Rows.Add(shown.Select(c => (object)Total(c)).ToArray());
            return table;
        }

        private string Total(DxColumn2 c)
        {
            var values = ReportView.Cast<DataRowView>().Select(v => v[c.GlobalName]).Where(v => !(v is DBNull)).Select(v => Convert.ToDouble(v, CultureInfo.InvariantCulture)).ToList();
            if (c.SubTotalMode == DxSubTotalMode.kNone || values.Count == 0)
                return "";
            double total = c.SubTotalMode == DxSubTotalMode.kSum ? values.Sum() : c.SubTotalMode == DxSubTotalMode.kMax ? values.Max() : c.SubTotalMode == DxSubTotalMode.kMin ? values.Min() : values.Average();
            return Convert.ToString(ApplyFormat(total, c.FormatInfo), CultureInfo.InvariantCulture);
        }

        /// <summary>The report's settings as template records: RAGGREGATE, RSORT and one RCOLUMN a column
        /// (global name, flags, combine, total, display name, filter, formula, displayed formula; tab separated).</summary>
        internal IEnumerable<string> Records()
        {
            yield return "RAGGREGATE " + (InAggregateMode ? 1 : 0);
            if (SortSpecification.Length > 0)
                yield return "RSORT " + SortSpecification;
            foreach (DxColumn2 c in columns)
                yield return "RCOLUMN " + string.Join("\t", c.GlobalName, (int)c.Flags, (int)c.CombineMode, (int)c.SubTotalMode, c.DisplayName, c.Filter, c.Formula, c.DisplayedFormula);
        }

        /// <summary>Takes one record that Records wrote; false when it is none of them.</summary>
        internal bool Read(string kind, string value)
        {
            if (kind == "RAGGREGATE")
                InAggregateMode = value == "1";
            else if (kind == "RSORT")
                pendingSort = value;
            else if (kind == "RCOLUMN")
            {
                string[] f = (value + "\t\t\t\t\t\t\t").Split('\t'); // the template's lines are trimmed: empty last fields are gone
                if (f[0].Length == 0)
                    return false;
                columns.Add(new DxColumn2(f[0], f[4], Format(typeof(string))) { Flags = (DxColumn2Flags)int.Parse(f[1], CultureInfo.InvariantCulture),
                    CombineMode = (DxCombineMode)int.Parse(f[2], CultureInfo.InvariantCulture), SubTotalMode = (DxSubTotalMode)int.Parse(f[3], CultureInfo.InvariantCulture),
                    Filter = f[5], Formula = f[6], DisplayedFormula = f[7] });
            }
            else
                return false;
            return true;
        }
    }
}
