// Stand-in for the CAD system: the writer of an extraction's table to a file. Comma and tab separated
// text and XML are written; Excel and Access files need the host's database drivers, which are not
// here: asking for one fails with an IOException that says so.
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;

namespace Autodesk.AutoCAD.DataExtraction
{
    public static class AdoOutput
    {
        public enum OutputType
        {
            NONE = 0,
            EXCEL = 1,
            ACCESS = 2,
            Msaccess = ACCESS,
            XML = 3,
            CSV_SYSTEMDEFAULT = 4,
            TAB_SYSTEMDEFAULT = 5
        }

        /// <summary>Writes the data set's first table to the file, over what it held.</summary>
        public static void SaveDataSetToFile(string fileName, DataSet dataSet, OutputType type)
        {
            DataTable table = dataSet.Tables[0];
            switch (type)
            {
                case OutputType.XML:
                    dataSet.WriteXml(fileName, XmlWriteMode.WriteSchema);
                    break;
                case OutputType.CSV_SYSTEMDEFAULT:
                case OutputType.TAB_SYSTEMDEFAULT:
                    string separator = type == OutputType.CSV_SYSTEMDEFAULT ? "," : "\t";
                    var text = new StringBuilder();
                    text.AppendLine(string.Join(separator, table.Columns.Cast<DataColumn>().Select(c => Field(c.ColumnName, separator))));
                    foreach (DataRow row in table.Rows)
                        text.AppendLine(string.Join(separator, row.ItemArray.Select(v => Field(Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture), separator))));
                    File.WriteAllText(fileName, text.ToString());
                    break;
                default:
                    throw new IOException(fileName + ": the " + type + " file format can't be written here (no database driver for it).");
            }
        }

        /// <summary>A field quoted where it holds the separator, a quote or a line break.</summary>
        private static string Field(string value, string separator)
        {
            return value.Contains(separator) || value.Contains("\"") || value.Contains("\n") ? "\"" + value.Replace("\"", "\"\"") + "\"" : value;
        }
    }
}
