// Stand-in for Microsoft Excel, the host program that lantevanLib_Adaptive.makeExcel reaches over
// COM. Excel is not to be had here: this plain stand-in holds only the members makeExcel calls and
// keeps the cells it is given in memory, so that the code builds and runs.
using System.Collections.Generic;

namespace Microsoft.Office.Interop.Excel
{
    public class Application
    {
        public bool ScreenUpdating { get; set; }

        public Workbooks Workbooks { get; } = new Workbooks();
    }

    public class Workbooks
    {
        public Workbook Open(string Filename, object UpdateLinks, object ReadOnly, object Format, object Password,
            object WriteResPassword, object IgnoreReadOnlyRecommended, object Origin, object Delimiter, object Editable,
            object Notify, object Converter, object AddToMru, object Local, object CorruptLoad)
        {
            return new Workbook();
        }
    }

    public class Workbook
    {
        public Sheets Worksheets { get; } = new Sheets();

        public void Save() { }

        public void Close(object SaveChanges, object Filename, object RouteWorkbook) { }
    }

    public class Sheets
    {
        private readonly Dictionary<object, Worksheet> sheets = new Dictionary<object, Worksheet>();

        public object this[object index]
        {
            get
            {
                if (!sheets.TryGetValue(index, out Worksheet sheet))
                {
                    sheet = new Worksheet();
                    sheets[index] = sheet;
                }
                return sheet;
            }
        }
    }

    public class Worksheet
    {
        public Range Cells { get; } = new Range();

        public Range get_Range(object Cell1, object Cell2)
        {
            return Cells;
        }
    }

    public class Range
    {
        private readonly Dictionary<string, object> values = new Dictionary<string, object>();

        public object this[object RowIndex, object ColumnIndex]
        {
            get { return values.TryGetValue(RowIndex + "," + ColumnIndex, out object v) ? v : null; }
            set { values[RowIndex + "," + ColumnIndex] = value; }
        }

        public void Clear()
        {
            values.Clear();
        }
    }
}
