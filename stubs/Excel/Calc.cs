// Stand-in for Excel's calculation (Microsoft.Office.Interop.Excel). A formula is a call
// =NAME(arguments) of a public function of a connected module, whose arguments are cell references
// (A1, $B$2, Sheet1!C3), ranges (A1:C3), "strings", numbers, TRUE/FALSE, omitted arguments or
// such calls. Arguments are passed as Excel passes them to an automation add-in: a reference stays a
// Range for an Object parameter and gives its value to a typed one; an omitted argument takes the
// parameter's default. A formula is computed when it is entered and again whenever a cell it refers
// to changes. An unknown function shows "#NAME?", one that throws "#VALUE!".
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;

namespace Microsoft.Office.Interop.Excel
{
    internal sealed class Cell
    {
        public object Value;
        public Formula Formula;
        public Dictionary<string, object> Style;
    }

    internal sealed class Formula
    {
        public XlRange Target;
        public string Text;
        public bool IsArray;
        public List<XlRange> Refs;
    }

    internal sealed class Calc
    {
        internal readonly List<object> Modules = new List<object>();
        readonly List<Formula> formulas = new List<Formula>();
        readonly HashSet<Formula> running = new HashSet<Formula>();
        static readonly object Omitted = new object();

        sealed class NameError : Exception { }

        static readonly Regex Address = new Regex(@"^(?:(?<sheet>'[^']+'|[^'!:]+)!)?(?<a>\$?[A-Za-z]{1,3}\$?\d+)(?::(?<b>\$?[A-Za-z]{1,3}\$?\d+))?$");
        static readonly Regex Part = new Regex(@"^(\$?)([A-Za-z]{1,3})(\$?)(\d+)$");

        /// <summary>
        /// A name that is not found throws ArgumentException and a bad number throws
        /// ArgumentOutOfRangeException in this stub, whereas Excel raises a COMException for a bad
        /// index either way.
        /// </summary>
        internal static T Pick<T>(List<T> items, object index, Func<T, string> name) =>
            index is string text
                ? items.Find(x => string.Equals(name(x), text, StringComparison.OrdinalIgnoreCase)) ?? throw new ArgumentException("Subscript out of range: " + text)
                : items[Convert.ToInt32(index) - 1];

        internal static int ColumnNumber(string letters) =>
            letters.ToUpperInvariant().Aggregate(0, (n, ch) => n * 26 + ch - 'A' + 1);

        internal static string ColumnName(int col)
        {
            string name = "";
            for (; col > 0; col = (col - 1) / 26) name = (char)('A' + (col - 1) % 26) + name;
            return name;
        }

        /// <summary>The range an A1 address names, or null when the text is no address.</summary>
        internal static XlRange Reference(Worksheet sheet, string text)
        {
            var m = Address.Match(text.Trim());
            if (!m.Success) return null;
            if (m.Groups["sheet"].Success)
            {
                string name = m.Groups["sheet"].Value.Trim('\'');
                sheet = sheet.Book.Worksheets.Items.Find(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase));
                if (sheet == null) return null;
            }
            if (!CellAt(m.Groups["a"].Value, out int r1, out int c1)) return null;
            int r2 = r1, c2 = c1;
            if (m.Groups["b"].Success && !CellAt(m.Groups["b"].Value, out r2, out c2)) return null;
            return new XlRange(sheet, r1, c1, r2, c2);
        }

        static bool CellAt(string text, out int row, out int col)
        {
            var m = Part.Match(text);
            col = ColumnNumber(m.Groups[2].Value);
            row = int.TryParse(m.Groups[4].Value, out int r) ? r : 0;
            return row >= 1 && row <= Worksheet.MaxRow && col >= 1 && col <= Worksheet.MaxCol;
        }

        /// <summary>The formula as entered in a cell rows down and columns right of the one it was
        /// written for: references without "$" move along.</summary>
        internal static string Shift(string formula, int rows, int cols)
        {
            if (rows == 0 && cols == 0) return formula;
            var tokens = Tokenize(formula);
            for (int i = 0; i < tokens.Count; i++)
            {
                var m = Address.Match(tokens[i]);
                if (!m.Success || tokens.ElementAtOrDefault(i + 1) == "(") continue;
                string Move(Group g)
                {
                    var p = Part.Match(g.Value);
                    int col = ColumnNumber(p.Groups[2].Value) + (p.Groups[1].Value == "" ? cols : 0);
                    int row = int.Parse(p.Groups[4].Value) + (p.Groups[3].Value == "" ? rows : 0);
                    return p.Groups[1].Value + ColumnName(col) + p.Groups[3].Value + row;
                }
                tokens[i] = (m.Groups["sheet"].Success ? m.Groups["sheet"].Value + "!" : "") + Move(m.Groups["a"]) + (m.Groups["b"].Success ? ":" + Move(m.Groups["b"]) : "");
            }
            return "=" + string.Concat(tokens);
        }

        /// <summary>Splits a formula into "quoted strings", the marks ( , ) and words in between.</summary>
        static List<string> Tokenize(string text)
        {
            var tokens = new List<string>();
            int i = text.StartsWith("=") ? 1 : 0;
            while (i < text.Length)
            {
                char ch = text[i];
                int start = i;
                if (char.IsWhiteSpace(ch)) { i++; continue; }
                if ("(),".IndexOf(ch) >= 0) i++;
                else if (ch == '"')
                    for (i++; ; )
                    {
                        if (i >= text.Length) throw new NameError();
                        if (text[i++] != '"') continue;
                        if (i < text.Length && text[i] == '"') i++;
                        else break;
                    }
                else
                    while (i < text.Length && !char.IsWhiteSpace(text[i]) && "(),\"".IndexOf(text[i]) < 0)
                        i = text[i] == '\'' && text.IndexOf('\'', i + 1) > 0 ? text.IndexOf('\'', i + 1) + 1 : i + 1;
                tokens.Add(text.Substring(start, i - start));
            }
            return tokens;
        }

        // Cell contents

        /// <summary>What a cell keeps for a value typed or assigned into it.</summary>
        internal static object Input(object value)
        {
            if (!(value is string s)) return value == null || value is DBNull || value is Missing ? null : Result(value);
            if (s.StartsWith("'")) return s.Substring(1);
            if (s.Length == 0) return null;
            // Only numbers and TRUE/FALSE are recognized here, so typed dates, percentages and
            // currency stay text, whereas Excel converts them when they are entered.
            if (double.TryParse(s, NumberStyles.Float, CultureInfo.CurrentCulture, out double d) && !double.IsNaN(d) && !double.IsInfinity(d)) return d;
            if (bool.TryParse(s.Trim(), out bool b)) return b;
            return s;
        }

        /// <summary>A value as a cell keeps it: numbers as Double, nothing as 0.</summary>
        static object Result(object value)
        {
            switch (value)
            {
                case Range range: return range.Value;
                case null: case DBNull _: case Missing _: return 0.0;
                case string _: case bool _: case DateTime _: case Array _: return value;
                case IConvertible number when number.GetTypeCode() >= TypeCode.SByte && number.GetTypeCode() <= TypeCode.Decimal:
                    return number.ToDouble(CultureInfo.InvariantCulture);
                default: return "#VALUE!";
            }
        }

        /// <summary>The shown text of a value ("General" number format).</summary>
        internal static string Display(object value) =>
            value is bool b ? (b ? "TRUE" : "FALSE")
            : value is double d ? d.ToString("G10", CultureInfo.CurrentCulture)
            : value is DateTime t ? t.ToShortDateString()
            : Convert.ToString(value, CultureInfo.CurrentCulture) ?? "";

        /// <summary>A cell's value as it would be typed in.</summary>
        internal static string AsInput(object value) =>
            value is bool b ? (b ? "TRUE" : "FALSE") : Convert.ToString(value, CultureInfo.InvariantCulture) ?? "";

        /// <summary>Item (row i, column j) of a one- or two-dimensional array; a single row or
        /// column repeats, and "#N/A" fills what lies beyond the array.</summary>
        internal static object Element(Array array, int i, int j)
        {
            int rows = array.Rank == 2 ? array.GetLength(0) : 1, cols = array.GetLength(array.Rank - 1);
            if (rows == 1) i = 0;
            if (cols == 1) j = 0;
            // The filler here is the text "#N/A", where Excel fills those cells with an error
            // value.
            if (i >= rows || j >= cols) return "#N/A";
            return array.Rank == 2
                ? array.GetValue(array.GetLowerBound(0) + i, array.GetLowerBound(1) + j)
                : array.GetValue(array.GetLowerBound(0) + j);
        }

        // Formulas and recalculation

        internal void Add(XlRange target, string text, bool isArray)
        {
            var formula = new Formula { Target = target, Text = text, IsArray = isArray, Refs = new List<XlRange>() };
            try
            {
                var tokens = Tokenize(text);
                for (int i = 0; i < tokens.Count; i++)
                    if (tokens.ElementAtOrDefault(i + 1) != "(" && Reference(target.Sheet, tokens[i]) is XlRange r) formula.Refs.Add(r);
            }
            catch (NameError) { }
            formulas.Add(formula);
            foreach (var (r, c) in target.Positions()) target.Sheet.Cell(r, c).Formula = formula;
            Calculate(formula);
        }

        /// <summary>Removes the formulas in the cells about to be overwritten; an array formula
        /// can only go as a whole.</summary>
        internal void Release(XlRange range)
        {
            foreach (var formula in formulas.Where(f => f.Target.Overlaps(range)).ToList())
            {
                // Excel reports this as a COMException rather than an InvalidOperationException.
                if (formula.IsArray && !range.Contains(formula.Target)) throw new InvalidOperationException("You can't change part of an array.");
                formulas.Remove(formula);
                foreach (var (r, c) in formula.Target.Positions()) formula.Target.Sheet.Cell(r, c).Formula = null;
            }
        }

        /// <summary>Computes again every formula that refers to a changed cell.</summary>
        internal void Changed(XlRange range)
        {
            foreach (var formula in formulas.Where(f => f.Refs.Any(r => r.Overlaps(range))).ToList())
                if (formulas.Contains(formula) && !running.Contains(formula)) Calculate(formula);
        }

        void Calculate(Formula formula)
        {
            var target = formula.Target;
            object value = Compute(target.Sheet, formula.Text);
            foreach (var (r, c) in target.Positions())
                target.Sheet.Cell(r, c).Value = value is Array array ? Result(Element(array, r - target.R1, c - target.C1)) : value;
            running.Add(formula);
            try { Changed(target); }
            finally { running.Remove(formula); }
        }

        internal object Compute(Worksheet sheet, string text)
        {
            try
            {
                var tokens = Tokenize(text);
                int i = 0;
                object value = Evaluate(sheet, tokens, ref i);
                if (i != tokens.Count) throw new NameError();
                return Result(value);
            }
            catch (NameError) { return "#NAME?"; }
            catch (Exception) { return "#VALUE!"; }
        }

        /// <summary>
        /// This stub reads only calls, literals and references. A formula with operators, such as
        /// =A1+1, tokenizes to one word that is no address and shows "#NAME?", where Excel would
        /// compute it.
        /// </summary>
        object Evaluate(Worksheet sheet, List<string> tokens, ref int i)
        {
            if (i >= tokens.Count) throw new NameError();
            string word = tokens[i++];
            if (word[0] == '"') return word.Substring(1, word.Length - 2).Replace("\"\"", "\"");
            if (word == "(" || word == "," || word == ")") throw new NameError();
            if (tokens.ElementAtOrDefault(i) == "(")
            {
                var args = new List<object>();
                if (tokens.ElementAtOrDefault(++i) == ")") i++;
                else
                    while (true)
                    {
                        string next = tokens.ElementAtOrDefault(i);
                        args.Add(next == "," || next == ")" ? Omitted : Evaluate(sheet, tokens, ref i));
                        string mark = tokens.ElementAtOrDefault(i++);
                        if (mark == ")") break;
                        if (mark != ",") throw new NameError();
                    }
                return Call(word, args);
            }
            if (bool.TryParse(word, out bool b)) return b;
            if (double.TryParse(word, NumberStyles.Float, CultureInfo.InvariantCulture, out double d)) return d;
            return Reference(sheet, word) ?? throw new NameError();
        }

        object Call(string name, List<object> args)
        {
            foreach (var module in Modules)
                foreach (var method in module.GetType().GetMethods(BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static))
                {
                    if (!string.Equals(method.Name, name, StringComparison.OrdinalIgnoreCase) || method.IsSpecialName || method.ReturnType == typeof(void)) continue;
                    var parameters = method.GetParameters();
                    bool rest = parameters.Length > 0 && parameters[parameters.Length - 1].IsDefined(typeof(ParamArrayAttribute), false);
                    if (!rest && args.Count > parameters.Length) continue;
                    var values = new object[parameters.Length];
                    for (int k = 0; k < parameters.Length; k++)
                    {
                        var p = parameters[k];
                        if (rest && k == parameters.Length - 1)
                        {
                            var type = p.ParameterType.GetElementType();
                            var extra = Array.CreateInstance(type, Math.Max(0, args.Count - k));
                            for (int n = 0; n < extra.Length; n++) extra.SetValue(Argument(args[k + n], type), n);
                            values[k] = extra;
                        }
                        else if (k >= args.Count || args[k] == Omitted)
                            values[k] = p.HasDefaultValue ? p.DefaultValue
                                : p.ParameterType == typeof(object) ? Type.Missing
                                : p.ParameterType.IsValueType ? Activator.CreateInstance(p.ParameterType) : null;
                        else values[k] = Argument(args[k], p.ParameterType);
                    }
                    return method.Invoke(method.IsStatic ? null : module, values);
                }
            throw new NameError();
        }

        static object Argument(object value, Type type)
        {
            if (value == Omitted) value = type == typeof(object) ? Type.Missing : null;
            if (type.IsInstanceOfType(value)) return value;
            if (value is Range range)
                value = range.Count == 1 ? range.Value : throw new ArgumentException("A range where a single value is needed.");
            if (value == null) return type == typeof(string) ? "" : type.IsValueType ? Activator.CreateInstance(type) : null;
            return Convert.ChangeType(value, type, CultureInfo.CurrentCulture);
        }
    }
}
