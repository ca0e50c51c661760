// Stand-in for Excel's Range (Microsoft.Office.Interop.Excel): a rectangle of cells on a worksheet.
// Values, formulas and array formulas are kept per cell; formatting (font, borders, alignment...) is
// kept per cell as named settings; row heights and column widths per sheet.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;

namespace Microsoft.Office.Interop.Excel
{
    // An interface, as in Excel's interop assembly, so that code may convert a Range to any type.
    public interface Range : IEnumerable
    {
        Range Cells { get; }
        /// <summary>The cell at (row, column) counted from this range's top left, or the n-th
        /// cell row by row when only one index is given.</summary>
        object this[object RowIndex, object ColumnIndex = null] { get; set; }
        int Count { get; }
        int Row { get; }
        int Column { get; }
        string Address(object RowAbsolute = null, object ColumnAbsolute = null, XlReferenceStyle ReferenceStyle = XlReferenceStyle.xlA1);
        object Value { get; set; }
        object Formula { get; set; }
        object FormulaArray { get; set; }
        string Text { get; }
        object HasArray { get; }
        Range CurrentArray { get; }
        void ClearContents();
        void Select();
        void Copy();
        void PasteSpecial(XlPasteType Paste);
        object MergeCells { get; set; }
        object NumberFormat { get; set; }
        object HorizontalAlignment { get; set; }
        object VerticalAlignment { get; set; }
        object WrapText { get; set; }
        object Orientation { get; set; }
        object AddIndent { get; set; }
        object ShrinkToFit { get; set; }
        Font Font { get; }
        Borders Borders { get; }
        object RowHeight { get; set; }
        object ColumnWidth { get; set; }
        /// <summary>Distance in points from the sheet's left edge.</summary>
        double Left { get; }
        double Top { get; }
    }

    internal sealed class XlRange : Range
    {
        internal readonly Worksheet Sheet;
        internal readonly int R1, C1, R2, C2;

        internal XlRange(Worksheet sheet, int r1, int c1, int r2, int c2)
        {
            if (Math.Min(r1, r2) < 1 || Math.Max(r1, r2) > Worksheet.MaxRow || Math.Min(c1, c2) < 1 || Math.Max(c1, c2) > Worksheet.MaxCol)
                throw new ArgumentOutOfRangeException(null, "The range is outside the sheet.");
            Sheet = sheet;
            R1 = Math.Min(r1, r2); R2 = Math.Max(r1, r2);
            C1 = Math.Min(c1, c2); C2 = Math.Max(c1, c2);
        }

        _Application App => Sheet.App;

        internal IEnumerable<(int r, int c)> Positions()
        {
            for (int r = R1; r <= R2; r++)
                for (int c = C1; c <= C2; c++)
                    yield return (r, c);
        }

        internal bool Overlaps(XlRange other) =>
            other.Sheet == Sheet && other.R1 <= R2 && R1 <= other.R2 && other.C1 <= C2 && C1 <= other.C2;

        internal bool Contains(XlRange other) =>
            other.Sheet == Sheet && R1 <= other.R1 && other.R2 <= R2 && C1 <= other.C1 && other.C2 <= C2;

        /// <summary>Writes plain values (nothing parsed); formulas in the way are removed.</summary>
        internal void Put(Func<int, int, object> value)
        {
            App.Calc.Release(this);
            foreach (var (r, c) in Positions()) Sheet.Cell(r, c).Value = value(r - R1, c - C1);
            App.Calc.Changed(this);
        }

        /// <summary>What typing into the cells does: "=..." is a formula (its relative references
        /// follow each cell), "'..." is text, numbers and TRUE/FALSE are read as such. An array
        /// fills the cells from its top left.</summary>
        void Enter(object input)
        {
            var array = input as Array;
            var formulas = new List<(XlRange, string)>();
            Put((i, j) =>
            {
                object x = array != null ? Calc.Element(array, i, j) : input;
                if (!(x is string s) || s.Length < 2 || s[0] != '=') return Calc.Input(x);
                formulas.Add((new XlRange(Sheet, R1 + i, C1 + j, R1 + i, C1 + j), array != null ? s : Calc.Shift(s, i, j)));
                return null;
            });
            foreach (var (cell, text) in formulas) App.Calc.Add(cell, text, false);
        }

        object Grid(Func<Cell, object> read)
        {
            if (R1 == R2 && C1 == C2) return read(Sheet.Get(R1, C1));
            var grid = Array.CreateInstance(typeof(object), new[] { R2 - R1 + 1, C2 - C1 + 1 }, new[] { 1, 1 });
            foreach (var (r, c) in Positions()) grid.SetValue(read(Sheet.Get(r, c)), r - R1 + 1, c - C1 + 1);
            return grid;
        }

        /// <summary>
        /// Only the top left cell is read, so a range with mixed settings gives that cell's value,
        /// where Excel gives null.
        /// </summary>
        internal object Get([CallerMemberName] string name = null)
        {
            object value = null;
            Sheet.Get(R1, C1)?.Style?.TryGetValue(name, out value);
            return value;
        }

        internal void Set(object value, [CallerMemberName] string name = null)
        {
            foreach (var (r, c) in Positions())
            {
                var cell = Sheet.Cell(r, c);
                (cell.Style ?? (cell.Style = new Dictionary<string, object>()))[name] = value;
            }
        }

        public Range Cells => this;

        public object this[object RowIndex, object ColumnIndex = null]
        {
            get => At(RowIndex, ColumnIndex);
            set => At(RowIndex, ColumnIndex).Value = value;
        }

        XlRange At(object row, object col)
        {
            int r, c;
            if (col == null || col is System.Reflection.Missing)
            {
                int n = Convert.ToInt32(row) - 1, width = C2 - C1 + 1;
                r = R1 + n / width; c = C1 + n % width;
            }
            else
            {
                r = R1 + Convert.ToInt32(row) - 1;
                c = C1 + (col is string letters ? Calc.ColumnNumber(letters) : Convert.ToInt32(col)) - 1;
            }
            return new XlRange(Sheet, r, c, r, c);
        }

        public IEnumerator GetEnumerator() => Positions().Select(p => new XlRange(Sheet, p.r, p.c, p.r, p.c)).GetEnumerator();

        public int Count => checked((R2 - R1 + 1) * (C2 - C1 + 1));
        public int Row => R1;
        public int Column => C1;

        public string Address(object RowAbsolute = null, object ColumnAbsolute = null, XlReferenceStyle ReferenceStyle = XlReferenceStyle.xlA1)
        {
            string row = RowAbsolute == null || RowAbsolute is System.Reflection.Missing || Convert.ToBoolean(RowAbsolute) ? "$" : "";
            string col = ColumnAbsolute == null || ColumnAbsolute is System.Reflection.Missing || Convert.ToBoolean(ColumnAbsolute) ? "$" : "";
            string first = col + Calc.ColumnName(C1) + row + R1;
            return R1 == R2 && C1 == C2 ? first : first + ":" + col + Calc.ColumnName(C2) + row + R2;
        }

        public object Value
        {
            get => Grid(cell => cell?.Value);
            set => Enter(value);
        }

        public object Formula
        {
            get => Grid(cell => cell?.Formula != null ? cell.Formula.Text : Calc.AsInput(cell?.Value));
            set => Enter(value);
        }

        public object FormulaArray
        {
            get => Sheet.Get(R1, C1)?.Formula?.Text;
            set
            {
                App.Calc.Release(this);
                App.Calc.Add(this, Convert.ToString(value), true);
            }
        }

        /// <summary>
        /// NumberFormat is stored but ignored here, so the text is the General display of the
        /// value, whereas Excel formats it by NumberFormat and the column width.
        /// </summary>
        public string Text => Calc.Display(Sheet.Get(R1, C1)?.Value);
        public object HasArray => Sheet.Get(R1, C1)?.Formula?.IsArray == true;

        public Range CurrentArray
        {
            get
            {
                var formula = Sheet.Get(R1, C1)?.Formula;
                if (formula == null || !formula.IsArray) throw new InvalidOperationException("The cell is not part of an array formula.");
                return formula.Target;
            }
        }

        public void ClearContents() => Put((i, j) => null);

        public void Select()
        {
            Sheet.Activate();
            Sheet.Selection = this;
            Sheet.ActiveCell = new XlRange(Sheet, R1, C1, R1, C1);
        }

        /// <summary>
        /// Only the source range is recorded, and nothing goes on the system clipboard, unlike
        /// Excel.
        /// </summary>
        public void Copy() => App.Clipboard = this;

        /// <summary>
        /// The Paste argument is ignored and every call pastes values only, whereas Excel pastes
        /// formats, formulas and so on as the type asks.
        /// </summary>
        public void PasteSpecial(XlPasteType Paste)
        {
            var source = App.Clipboard ?? throw new InvalidOperationException("Nothing has been copied.");
            var values = source.Positions().Select(p => source.Sheet.Get(p.r, p.c)?.Value).ToArray();
            int width = source.C2 - source.C1 + 1;
            new XlRange(Sheet, R1, C1, R1 + source.R2 - source.R1, C1 + width - 1).Put((i, j) => values[i * width + j]);
        }

        /// <summary>
        /// Setting MergeCells only records the flag, whereas Excel merges the cells and keeps only
        /// the top left value.
        /// </summary>
        public object MergeCells { get => Get() ?? false; set => Set(value); }
        public object NumberFormat { get => Get() ?? "General"; set => Set(value); }
        public object HorizontalAlignment { get => Get(); set => Set(value); }
        public object VerticalAlignment { get => Get(); set => Set(value); }
        public object WrapText { get => Get() ?? false; set => Set(value); }
        public object Orientation { get => Get(); set => Set(value); }
        public object AddIndent { get => Get() ?? false; set => Set(value); }
        public object ShrinkToFit { get => Get() ?? false; set => Set(value); }
        public Font Font => new Font(this);
        public Borders Borders => new Borders(this);

        public object RowHeight
        {
            // Only the first row is read, whereas Excel returns null when the rows differ in
            // height.
            get => Sheet.RowHeights.TryGetValue(R1, out var h) ? h : 15.0;
            set { for (int r = R1; r <= R2; r++) Sheet.RowHeights[r] = Convert.ToDouble(value); }
        }

        public object ColumnWidth
        {
            // Only the first column counts, where Excel gives null for differing widths.
            get => Width(C1);
            set { for (int c = C1; c <= C2; c++) Sheet.ColumnWidths[c] = Convert.ToDouble(value); }
        }

        double Width(int col) => Sheet.ColumnWidths.TryGetValue(col, out var w) ? w : 8.43;

        // A character is 7 pixels plus 5 pixels of padding per column; a pixel is 0.75 point.
        public double Left => Enumerable.Range(1, C1 - 1).Sum(c => (Width(c) * 7 + 5) * 0.75);
        public double Top => Enumerable.Range(1, R1 - 1).Sum(r => Sheet.RowHeights.TryGetValue(r, out var h) ? h : 15.0);
    }

    public class Font
    {
        readonly XlRange range;
        internal Font(XlRange range) => this.range = range;

        object Get([CallerMemberName] string name = null) => range.Get("Font." + name);
        void Set(object value, [CallerMemberName] string name = null) => range.Set(value, "Font." + name);

        public object FontStyle { get => Get() ?? "Regular"; set => Set(value); }
        public object Size { get => Get() ?? 11.0; set => Set(value); }
        public object Strikethrough { get => Get() ?? false; set => Set(value); }
        public object Superscript { get => Get() ?? false; set => Set(value); }
        public object Subscript { get => Get() ?? false; set => Set(value); }
        public object OutlineFont { get => Get() ?? false; set => Set(value); }
        public object Shadow { get => Get() ?? false; set => Set(value); }
        public object Underline { get => Get() ?? XlUnderlineStyle.xlUnderlineStyleNone; set => Set(value); }
        public object ColorIndex { get => Get() ?? XlColorIndex.xlColorIndexAutomatic; set => Set(value); }
    }

    public class Borders
    {
        readonly XlRange range;
        internal Borders(XlRange range) => this.range = range;

        public Border this[XlBordersIndex Index] => new Border(range, "Borders(" + (int)Index + ").");
    }

    public class Border
    {
        readonly XlRange range;
        readonly string key;

        internal Border(XlRange range, string key)
        {
            this.range = range;
            this.key = key;
        }

        /// <summary>
        /// An unset border gives null for both properties, whereas Excel reports xlLineStyleNone
        /// for LineStyle and a default thin weight.
        /// </summary>
        public object Weight { get => range.Get(key + "Weight"); set => range.Set(value, key + "Weight"); }
        public object LineStyle { get => range.Get(key + "LineStyle"); set => range.Set(value, key + "LineStyle"); }
    }
}
