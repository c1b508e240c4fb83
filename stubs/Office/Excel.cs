// Stand-in for Microsoft.Office.Interop.Excel (the Excel object library): only the types and members
// the programs call. A workbook is a ClosedXML workbook kept in memory: values and formats are kept as
// set, and Workbook.Close(true, path) writes a real .xlsx file. Excel itself shows no window here.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using ClosedXML.Excel;

namespace Microsoft.Office.Interop.Excel
{
    public enum XlHAlign
    {
        xlHAlignCenter = -4108,
        xlHAlignRight = -4152
    }

    [System.Runtime.InteropServices.ProgId("Excel.Application")]
    public partial class Application
    {
        public Application() { Workbooks = new Workbooks(this); }
        public Workbooks Workbooks { get; }
        public bool DisplayAlerts { set { } }

        // Quit closes the open workbooks without saving them, as Excel does once alerts are off.
        public void Quit()
        {
            foreach (var book in Workbooks.List.ToArray()) book.Close(false);
        }

        internal static bool Given(object arg) => arg != null && !(arg is Missing);
    }

    public partial class ApplicationClass : Application { }

    public partial class Workbooks
    {
        internal readonly List<Workbook> List = new List<Workbook>();
        private readonly Application app;
        internal Workbooks(Application app) { this.app = app; }

        // A new workbook has three empty sheets, named as in a German Excel.
        public Workbook Add(object Template)
        {
            var book = new Workbook(app, new XLWorkbook());
            for (int i = 1; i <= 3; i++) book.X.Worksheets.Add("Tabelle" + i);
            List.Add(book);
            return book;
        }

        // A workbook opened from an .xlsx's content in an Excel of its own (Word's OLE objects).
        internal static Workbook Load(byte[] xlsx)
        {
            var app = new Application();
            var book = new Workbook(app, new XLWorkbook(new MemoryStream(xlsx)));
            app.Workbooks.List.Add(book);
            return book;
        }
    }

    public partial class Workbook
    {
        internal readonly XLWorkbook X;
        private readonly Application app;
        internal Workbook(Application app, XLWorkbook x)
        {
            this.app = app; X = x; Sheets = new Sheets(this);
        }
        public Sheets Sheets { get; }
        public Sheets Worksheets => Sheets;

        public void Close(object SaveChanges = null, object Filename = null, object RouteWorkbook = null)
        {
            if (Application.Given(SaveChanges) && Convert.ToBoolean(SaveChanges))
                X.SaveAs(Word.Wd.Local(Filename.ToString()));   // a Windows path, found as Word finds it
            app.Workbooks.List.Remove(this);
        }

        // The workbook as text: each sheet's name, then its used rows with the cells as Excel shows them.
        internal string Listing()
        {
            var text = new System.Text.StringBuilder();
            foreach (var ws in X.Worksheets)
            {
                text.Append("Tabelle " + ws.Name + "\r");
                foreach (var row in ws.RangeUsed()?.Rows() ?? Enumerable.Empty<IXLRangeRow>())
                    text.Append(string.Join("\t", row.Cells().Select(c => c.GetFormattedString())) + "\r");
            }
            return text.ToString();
        }
    }

    public partial class Sheets
    {
        private readonly Workbook book;
        internal readonly List<Worksheet> List = new List<Worksheet>();
        internal Sheets(Workbook book) { this.book = book; }
        public int Count => book.X.Worksheets.Count;

        // Index: 1-based position or sheet name; the wrapper of a sheet stays the same object.
        public object this[object Index]
        {
            get
            {
                IXLWorksheet ws = Index is string name ? book.X.Worksheet(name) : book.X.Worksheet(Convert.ToInt32(Index));
                var sheet = List.Find(s => s.X == ws);
                if (sheet == null) List.Add(sheet = new Worksheet(book, ws));
                return sheet;
            }
        }
    }

    public partial class Worksheet
    {
        internal readonly IXLWorksheet X;
        private readonly Workbook book;
        internal Worksheet(Workbook book, IXLWorksheet x) { this.book = book; X = x; }

        public string Name { set => X.Name = value; }

        public Range get_Range(object Cell1, object Cell2 = null)
        {
            string address = Application.Given(Cell2) ? Cell1 + ":" + Cell2 : Cell1.ToString();
            return new Range(this, X.Range(address), false);
        }

        // The used range runs from the first to the last cell holding a value (A1 on an empty sheet).
        public Range UsedRange => new Range(this, X.RangeUsed() ?? X.Range("A1"), false);

        public void Delete()
        {
            X.Delete();
            book.Sheets.List.Remove(this);
        }
    }

    public partial class Range
    {
        private readonly Worksheet sheet;
        internal readonly IXLRange X;
        private readonly bool entireColumn;
        internal Range(Worksheet sheet, IXLRange x, bool entireColumn)
        {
            this.sheet = sheet; X = x; this.entireColumn = entireColumn;
        }

        // A whole column's format is kept as the column's style, as Excel does.
        private IXLStyle Style => entireColumn
            ? sheet.X.Columns(X.RangeAddress.FirstAddress.ColumnNumber, X.RangeAddress.LastAddress.ColumnNumber).Style
            : X.Style;

        public Range EntireColumn =>
            new Range(sheet, sheet.X.Range(1, X.RangeAddress.FirstAddress.ColumnNumber,
                XLHelper.MaxRowNumber, X.RangeAddress.LastAddress.ColumnNumber), true);

        public object HorizontalAlignment
        {
            set => Style.Alignment.Horizontal = (XlHAlign)Convert.ToInt32(value) == XlHAlign.xlHAlignCenter
                ? XLAlignmentHorizontalValues.Center : XLAlignmentHorizontalValues.Right;
        }

        public object NumberFormat
        {
            set => Style.NumberFormat.Format = value.ToString();
        }

        // Setting a value sets it in every cell of the range; reading gives the first cell's value.
        public object Value2
        {
            get => X.FirstCell().Value;
            set => X.Value = value;
        }

        public Font Font => new Font(() => Style);

        // Selecting makes the range the sheet's selection and its first cell the active cell.
        public object Select()
        {
            sheet.X.SelectedRanges.RemoveAll();
            X.Select();
            X.FirstCell().SetActive();
            return true;
        }
    }

    public partial class Font
    {
        private readonly Func<IXLStyle> style;
        internal Font(Func<IXLStyle> style) { this.style = style; }
        public object Bold
        {
            set => style().Font.Bold = Convert.ToBoolean(value);
        }
    }
}
