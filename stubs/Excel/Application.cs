// Stand-in for Microsoft Excel's object model (Microsoft.Office.Interop.Excel): an in-memory Excel
// started with one blank workbook ("Book1" with "Sheet1"), holding the active sheet, selection,
// active cell, clipboard and status settings. A host connects the worksheet functions of an
// automation add-in with AddFunctionModule; formulas then call them (see Calc.cs).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Net;
using System.Text.RegularExpressions;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Excel
{
    public class _Application
    {
        internal readonly Calc Calc;
        internal XlRange Clipboard;

        public _Application()
        {
            Calc = new Calc();
            Workbooks = new Workbooks(this);
            // Excel started through automation has no workbook open, but here Book1 with Sheet1 is
            // created and made active at once.
            ActiveWorkbook = Workbooks.Add("Book1");
        }

        /// <summary>Connects a module whose public functions become worksheet functions, as Excel
        /// does for an automation add-in.</summary>
        public void AddFunctionModule(object module) => Calc.Modules.Add(module);

        public Workbooks Workbooks { get; }
        public _Workbook ActiveWorkbook { get; internal set; }
        public object ActiveSheet => ActiveWorkbook?.Active;
        public Range ActiveCell => ActiveWorkbook?.Active.ActiveCell;
        public object Selection => ActiveWorkbook?.Active.Selection;
        /// <summary>
        /// The version is fixed here, whereas Excel reports the version of the running
        /// installation.
        /// </summary>
        public string Version => "16.0";
        public _CommandBars CommandBars { get; } = new _CommandBars();
        /// <summary>
        /// These settings, along with StatusBar, EnableCancelKey and Cursor below, are only stored
        /// in this stub and change nothing, while Excel acts on each of them.
        /// </summary>
        public bool ScreenUpdating { get; set; } = true;
        public bool DisplayAlerts { get; set; } = true;
        public bool DisplayStatusBar { get; set; } = true;
        /// <summary>False shows Excel's own status text; a string replaces it.</summary>
        public object StatusBar { get; set; } = false;
        public XlEnableCancelKey EnableCancelKey { get; set; } = XlEnableCancelKey.xlInterrupt;
        public XlMousePointer Cursor { get; set; } = XlMousePointer.xlDefault;

        /// <summary>1 while a copied range waits to be pasted; setting 0 (False) forgets it.</summary>
        public int CutCopyMode
        {
            // Any held range gives 1 (xlCopy); Excel also reports 2 (xlCut) after a cut, which
            // this stub never returns.
            get => Clipboard == null ? 0 : 1;
            set { if (value == 0) Clipboard = null; }
        }

        public Range Range(object Cell1, object Cell2 = null) => ActiveWorkbook.Active.Range(Cell1, Cell2);

        /// <summary>
        /// Takes exactly two ranges, while Excel's Intersect accepts up to thirty.
        /// </summary>
        public Range Intersect(Range Arg1, Range Arg2)
        {
            XlRange a = (XlRange)Arg1, b = (XlRange)Arg2;
            int r1 = Math.Max(a.R1, b.R1), c1 = Math.Max(a.C1, b.C1);
            int r2 = Math.Min(a.R2, b.R2), c2 = Math.Min(a.C2, b.C2);
            return a.Sheet != b.Sheet || r1 > r2 || c1 > c2 ? null : new XlRange(a.Sheet, r1, c1, r2, c2);
        }

        /// <summary>Evaluates a formula without the leading "=" on the active sheet.</summary>
        public object Evaluate(object Name) => Calc.Compute(ActiveWorkbook.Active, Convert.ToString(Name));

        /// <summary>Turns R1C1 references (R12C3, R[1]C[-1], relative to the active cell) into A1
        /// references. Any style other than 1 (xlA1) is read as R1C1.</summary>
        public object ConvertFormula(object Formula, object FromReferenceStyle, object ToReferenceStyle = null)
        {
            string text = Convert.ToString(Formula);
            bool fromA1 = Convert.ToInt32(FromReferenceStyle) == (int)XlReferenceStyle.xlA1;
            bool toA1 = ToReferenceStyle == null || ToReferenceStyle is System.Reflection.Missing ? fromA1 : Convert.ToInt32(ToReferenceStyle) == (int)XlReferenceStyle.xlA1;
            if (fromA1 == toA1) return text;
            // Excel converts in both directions; this stub only turns R1C1 into A1 and throws for
            // the other way.
            if (!toA1) throw new NotSupportedException("A1 to R1C1 conversion");
            var at = (XlRange)ActiveCell;
            return Regex.Replace(text, @"(?<![A-Za-z0-9_])R(\[-?\d+\]|\d+)?C(\[-?\d+\]|\d+)?(?![A-Za-z0-9_(])", m =>
            {
                string Part(Group g, int here, out bool abs)
                {
                    abs = g.Success && !g.Value.StartsWith("[");
                    if (!g.Success) return here.ToString();
                    return (abs ? int.Parse(g.Value) : here + int.Parse(g.Value.Trim('[', ']'))).ToString();
                }
                string row = Part(m.Groups[1], at.R1, out bool rowAbs), col = Part(m.Groups[2], at.C1, out bool colAbs);
                return (colAbs ? "$" : "") + Calc.ColumnName(int.Parse(col)) + (rowAbs ? "$" : "") + row;
            });
        }
    }

    public class Application : _Application { }

    public class Workbooks
    {
        readonly _Application app;
        readonly List<_Workbook> items = new List<_Workbook>();

        internal Workbooks(_Application app) => this.app = app;

        internal _Workbook Add(string name)
        {
            var book = new _Workbook(app, name);
            items.Add(book);
            return book;
        }

        public int Count => items.Count;
        public _Workbook this[object Index] => Calc.Pick(items, Index, b => b.Name);
    }

    public class _Workbook
    {
        internal readonly _Application App;
        internal Worksheet Active;

        internal _Workbook(_Application app, string name)
        {
            App = app;
            Name = name;
            Worksheets = new Sheets();
            Active = Worksheets.Add(this, "Sheet1");
        }

        public string Name { get; }
        public Sheets Worksheets { get; }
        public object ActiveSheet => Active;
    }

    public class Sheets
    {
        internal readonly List<Worksheet> Items = new List<Worksheet>();

        internal Worksheet Add(_Workbook book, string name)
        {
            var sheet = new Worksheet(book, name);
            Items.Add(sheet);
            return sheet;
        }

        public object this[object Index] => Calc.Pick(Items, Index, s => s.Name);
    }

    public class Worksheet
    {
        internal const int MaxRow = 1048576, MaxCol = 16384;
        internal readonly _Workbook Book;
        internal readonly Dictionary<(int, int), Cell> Store = new Dictionary<(int, int), Cell>();
        internal readonly Dictionary<int, double> RowHeights = new Dictionary<int, double>();
        internal readonly Dictionary<int, double> ColumnWidths = new Dictionary<int, double>();
        internal XlRange Selection, ActiveCell;

        internal Worksheet(_Workbook book, string name)
        {
            Book = book;
            Name = name;
            Selection = ActiveCell = new XlRange(this, 1, 1, 1, 1);
            Hyperlinks = new Hyperlinks();
            Shapes = new Shapes();
        }

        internal _Application App => Book.App;
        internal Cell Get(int row, int col) => Store.TryGetValue((row, col), out var cell) ? cell : null;

        internal Cell Cell(int row, int col)
        {
            if (!Store.TryGetValue((row, col), out var cell)) Store[(row, col)] = cell = new Cell();
            return cell;
        }

        public string Name { get; }
        public Range Cells => new XlRange(this, 1, 1, MaxRow, MaxCol);
        public Hyperlinks Hyperlinks { get; }
        public Shapes Shapes { get; }
        /// <summary>Sheets here are never protected.</summary>
        public bool ProtectContents => false;
        /// <summary>
        /// Does nothing and ignores the password, whereas Excel checks a given password against the
        /// sheet's protection.
        /// </summary>
        public void Unprotect(object Password = null) { }

        /// <summary>A range from an A1 address ("B2", "$A$1:$C$3", "Sheet1!A1"), or spanning two
        /// ranges or addresses.</summary>
        public Range Range(object Cell1, object Cell2 = null)
        {
            XlRange a = Resolve(Cell1), b = Cell2 == null || Cell2 is System.Reflection.Missing ? a : Resolve(Cell2);
            if (a.Sheet != b.Sheet) throw new ArgumentException("The two cells are on different sheets.");
            return new XlRange(a.Sheet, Math.Min(a.R1, b.R1), Math.Min(a.C1, b.C1), Math.Max(a.R2, b.R2), Math.Max(a.C2, b.C2));
        }

        XlRange Resolve(object cell) =>
            cell as XlRange ?? Calc.Reference(this, Convert.ToString(cell)) ?? throw new ArgumentException("Not a cell reference: " + cell);

        public Range Rows(object RowIndex)
        {
            int row = Convert.ToInt32(RowIndex);
            return new XlRange(this, row, 1, row, MaxCol);
        }

        public Range Columns(object ColumnIndex)
        {
            int col = ColumnIndex is string letters ? Calc.ColumnNumber(letters) : Convert.ToInt32(ColumnIndex);
            return new XlRange(this, 1, col, MaxRow, col);
        }

        public void Activate()
        {
            Book.Active = this;
            App.ActiveWorkbook = Book;
        }
    }

    public class Hyperlinks
    {
        readonly List<Hyperlink> items = new List<Hyperlink>();

        internal Hyperlinks() { }

        /// <summary>Links the anchor cell to Address; the cell then shows TextToDisplay (or the
        /// address when it was empty).</summary>
        public Hyperlink Add(object Anchor, string Address, object SubAddress = null, object ScreenTip = null, object TextToDisplay = null)
        {
            var anchor = (XlRange)Anchor;
            string text = TextToDisplay as string ?? (anchor.Value == null ? Address : null);
            if (text != null) anchor.Put((i, j) => text);
            items.RemoveAll(h => ((XlRange)h.Range).Overlaps(anchor));
            var link = new Hyperlink { Range = anchor, Address = Address, TextToDisplay = text ?? anchor.Text };
            items.Add(link);
            return link;
        }

        public int Count => items.Count;
        public Hyperlink this[object Index] => items[Convert.ToInt32(Index) - 1];
    }

    public class Hyperlink
    {
        public Range Range { get; internal set; }
        public string Address { get; internal set; }
        public string TextToDisplay { get; internal set; }
    }

    public class Shapes
    {
        readonly List<Shape> items = new List<Shape>();

        internal Shapes() { }

        /// <summary>Places the picture in a file (or at a web address) on the sheet; a width or
        /// height of -1 keeps the picture's own size.</summary>
        public Shape AddPicture(string Filename, object LinkToFile, object SaveWithDocument, double Left, double Top, double Width, double Height)
        {
            Uri uri;
            bool web = Uri.TryCreate(Filename, UriKind.Absolute, out uri) && uri.Scheme.StartsWith("http");
            using (var data = web ? new MemoryStream(new WebClient().DownloadData(uri)) : (Stream)File.OpenRead(Filename))
            using (var image = Image.FromStream(data))
            {
                var shape = new Shape
                {
                    Name = "Picture " + (items.Count + 1),
                    Left = Left,
                    Top = Top,
                    Width = Width < 0 ? image.Width * 0.75 : Width,
                    Height = Height < 0 ? image.Height * 0.75 : Height
                };
                items.Add(shape);
                return shape;
            }
        }

        public int Count => items.Count;
        public Shape this[object Index] => Calc.Pick(items, Index, s => s.Name);
    }

    public class Shape
    {
        public string Name { get; internal set; }
        public double Left { get; internal set; }
        public double Top { get; internal set; }
        public double Width { get; internal set; }
        public double Height { get; internal set; }
    }
}
