// Stand-in for Microsoft.Office.Interop.Graph (the MS Graph 8 object library, the server behind a
// "MSGraph.Chart.8" object in Word): only the types and members the programs call. A chart keeps its
// datasheet, chart type, width and series formatting as set; its series are read from the datasheet's
// rows as MS Graph reads them. Word lists a chart through Chart.Listing().
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

namespace Microsoft.Office.Interop.Graph
{
    public enum XlRowCol { xlRows = 1 }

    public enum XlChartType { xlLine = 4, xl3DColumn = -4100 }

    public enum XlMarkerStyle
    {
        xlMarkerStyleAutomatic = -4105,
        xlMarkerStyleSquare = 1,
        xlMarkerStyleDiamond = 2,
        xlMarkerStyleCircle = 8
    }

    public partial class Application
    {
        internal Application() { DataSheet = new DataSheet(); }
        public DataSheet DataSheet { get; }
        /// <summary>The series are always read from the rows, the order the program sets.</summary>
        public XlRowCol PlotBy { set { } }

        // Quit ends editing; the chart stays in its document, and Word shows it anew.
        public void Quit() { Word.Application.Changes++; }
    }

    public partial class Chart
    {
        // A new chart starts with MS Graph's sample data.
        internal Chart()
        {
            Application = new Application();
            var sample = new object[,]
            {
                { null, "1. Qrtl.", "2. Qrtl.", "3. Qrtl.", "4. Qrtl." },
                { "Ost", 20.4, 27.4, 90.0, 20.4 },
                { "West", 30.6, 38.6, 34.6, 31.6 },
                { "Nord", 45.9, 46.9, 45.0, 43.9 }
            };
            for (int r = 0; r < sample.GetLength(0); r++)
                for (int c = 0; c < sample.GetLength(1); c++)
                    if (sample[r, c] != null) Application.DataSheet.Values[(r + 1, c + 1)] = sample[r, c];
        }

        public Application Application { get; }
        public XlChartType ChartType { get; set; } = XlChartType.xl3DColumn;
        public double Width { get; set; } = 360;
        private readonly Dictionary<int, Series> series = new Dictionary<int, Series>();

        // Row 1 holds the categories and each further row a series (its name in column 1).
        public object SeriesCollection(object Index = null)
        {
            int i = Convert.ToInt32(Index);
            if (i < 1 || i > SeriesCount)
                throw new COMException("Die SeriesCollection-Eigenschaft des Chart-Objekts kann nicht zugeordnet werden.");
            if (!series.TryGetValue(i, out var s)) series[i] = s = new Series(this, i);
            return s;
        }

        internal int SeriesCount => Application.DataSheet.LastRow - 1;
        internal object Cell(int seriesIndex, int point) => Application.DataSheet.Get(seriesIndex + 1, point + 1);

        // The chart as text: type, width, categories, then a line per series with its values and format.
        internal string Listing()
        {
            var sheet = Application.DataSheet;
            int points = sheet.LastColumn - 1;
            var text = new StringBuilder($"Diagramm {ChartType}, Breite {Width}\r");
            text.Append(string.Join("\t", new[] { "" }.Concat(Enumerable.Range(1, points).Select(p => Format(Cell(0, p))))) + "\r");
            for (int i = 1; i <= SeriesCount; i++)
            {
                text.Append(string.Join("\t", Enumerable.Range(0, points + 1).Select(p => Format(Cell(i, p)))));
                if (series.TryGetValue(i, out var s)) text.Append("\t" + s.Describe());
                text.Append("\r");
            }
            return text.ToString();
        }

        private static string Format(object value) => Convert.ToString(value, CultureInfo.CurrentCulture);
    }

    public partial class DataSheet
    {
        internal DataSheet() { Cells = new Range(this, 0, 0); }
        internal readonly Dictionary<(int Row, int Column), object> Values = new Dictionary<(int, int), object>();
        public Range Cells { get; }
        internal object Get(int row, int column) => Values.TryGetValue((row, column), out var v) ? v : null;
        internal int LastRow => Values.Count == 0 ? 0 : Values.Keys.Max(k => k.Row);
        internal int LastColumn => Values.Count == 0 ? 0 : Values.Keys.Max(k => k.Column);
    }

    // A datasheet range: one cell, or (row 0, column 0) all cells.
    public partial class Range
    {
        private readonly DataSheet sheet;
        private readonly int row, column;
        internal Range(DataSheet sheet, int row, int column) { this.sheet = sheet; this.row = row; this.column = column; }

        public object this[object RowIndex, object ColumnIndex] =>
            new Range(sheet, Convert.ToInt32(RowIndex), Convert.ToInt32(ColumnIndex));

        public object Clear()
        {
            if (row == 0) sheet.Values.Clear(); else sheet.Values.Remove((row, column));
            return true;
        }

        public object get_Value(object RangeValueDataType = null) => sheet.Get(row, column);

        // Text that reads as a number is taken as the number, as when typed into the datasheet.
        public void set_Value(object RangeValueDataType, object value)
        {
            if (value is string s && double.TryParse(s, NumberStyles.Float, CultureInfo.CurrentCulture, out double d)) value = d;
            if (value == null || value as string == "") sheet.Values.Remove((row, column));
            else sheet.Values[(row, column)] = value;
        }
    }

    public partial class Series
    {
        private readonly Chart chart;
        private readonly int index;
        internal Series(Chart chart, int index) { this.chart = chart; this.index = index; }

        public string Name => Convert.ToString(chart.Cell(index, 0));
        public XlMarkerStyle MarkerStyle { get; set; } = XlMarkerStyle.xlMarkerStyleAutomatic;
        public int MarkerSize { get; set; } = 5;
        public int MarkerBackgroundColor { get; set; }
        public int MarkerForegroundColor { get; set; }
        public Border Border { get; } = new Border();

        internal string Describe() =>
            $"[{MarkerStyle.ToString().Substring(13)} {MarkerSize} pt, Linie {Rgb(Convert.ToInt32(Border.Color))}, " +
            $"Punkt {Rgb(MarkerForegroundColor)}/{Rgb(MarkerBackgroundColor)}]";

        // Office colours hold red in the low byte, then green, then blue.
        private static string Rgb(int color) =>
            $"#{color & 0xFF:X2}{(color >> 8) & 0xFF:X2}{(color >> 16) & 0xFF:X2}";
    }

    public partial class Border
    {
        public object Color { get; set; } = 0;
    }
}
