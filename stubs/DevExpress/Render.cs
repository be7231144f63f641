// A stand-in of DevExpress XtraReports for this program's build and tests: lays a report out on
// pages. The top and bottom margin bands, the page header and footer go on every page, the report
// header on the first, the detail band once for each row of the data source. Each control's
// expression bindings are evaluated against that row ("Text" and "ImageSource"; TextFormatString
// formats the bound value). Positions are kept in points from the page's top-left corner.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using DevExpress.DataAccess.ObjectBinding;

namespace DevExpress.XtraReports.UI
{
    internal sealed class PrintItem
    {
        public XRControl Control;
        /// <summary>In points, from the page's top-left corner.</summary>
        public RectangleF Bounds;
        public string Text;
        public object Image;
    }

    internal sealed class ReportBuilder
    {
        readonly XtraReport report;
        readonly float k;
        readonly List<List<PrintItem>> pages = new List<List<PrintItem>>();
        int depth;
        /// <summary>Field names in brackets inside a control's text ("[Nota.NumeroRPS]") are replaced by
        /// their values, as in a mail merge; brackets that name no field of the row stay as they are.</summary>
        static readonly Regex MergeFields = new Regex(@"\[([^\[\]]+)\]");

        public ReportBuilder(XtraReport report)
        {
            this.report = report;
            k = 72f / (report.Dpi > 0 ? report.Dpi : 100f);
        }

        public List<List<PrintItem>> Build()
        {
            T Band<T>() where T : Band => report.Bands.OfType<T>().FirstOrDefault();
            var detail = Band<DetailBand>();
            var pageHeader = Band<PageHeaderBand>();
            var pageFooter = Band<PageFooterBand>();
            var m = report.Margins;
            float pageHeight = report.PageHeight * k, left = m.Left * k;
            float top = m.Top * k, bottom = pageHeight - m.Bottom * k - (pageFooter?.HeightF ?? 0f) * k;
            var rows = Rows(report.DataSource);
            object first = rows.Count > 0 ? rows[0] : null;

            List<PrintItem> page = null;
            float y = 0f;
            void NewPage(object row)
            {
                page = new List<PrintItem>();
                pages.Add(page);
                PlaceBand(page, Band<TopMarginBand>(), left, 0f, row);
                PlaceBand(page, Band<BottomMarginBand>(), left, pageHeight - m.Bottom * k, row);
                PlaceBand(page, pageFooter, left, bottom, row);
                y = top + PlaceBand(page, pageHeader, left, top, row);
            }

            NewPage(first);
            y += PlaceBand(page, Band<ReportHeaderBand>(), left, y, first);
            bool detailOnPage = false;
            if (detail != null)
                foreach (var row in rows)
                {
                    if (detailOnPage && y + detail.HeightF * k > bottom) { NewPage(row); detailOnPage = false; }
                    y += PlaceBand(page, detail, left, y, row);
                    detailOnPage = true;
                }
            return pages;
        }

        /// <summary>The rows of a data source: the items of a list or table, or the object itself.</summary>
        static List<object> Rows(object source)
        {
            switch (source)
            {
                case null: return new List<object> { null };
                case ObjectDataSource ods: return ods.DataSource is Type ? new List<object> { null } : Rows(ods.DataSource);
                case DataSet ds: return ds.Tables.Count > 0 ? Rows(ds.Tables[0]) : new List<object>();
                case DataTable table: return table.DefaultView.Cast<object>().ToList();
                case string _: return new List<object> { source };
                case IEnumerable list: return list.Cast<object>().ToList();
                default: return new List<object> { source };
            }
        }

        float PlaceBand(List<PrintItem> page, Band band, float x, float y, object row)
        {
            if (band == null) return 0f;
            foreach (var c in band.Controls) Place(page, c, x, y, row);
            return band.HeightF * k;
        }

        void Place(List<PrintItem> page, XRControl c, float x, float y, object row)
        {
            var item = new PrintItem
            {
                Control = c,
                Bounds = new RectangleF(x + c.LocationFloat.X * k, y + c.LocationFloat.Y * k, c.SizeF.Width * k, c.SizeF.Height * k),
                Text = c is XRRichText rich ? RtfText(rich.SerializableRtfString) : c is XRPageInfo ? pages.Count.ToString(CultureInfo.CurrentCulture) : c.Text
            };
            foreach (var b in c.ExpressionBindings)
            {
                if (b.PropertyName == "Text") item.Text = Format(Value(b.Expression, row), c.TextFormatString);
                else if (b.PropertyName == "ImageSource") item.Image = Value(b.Expression, row);
            }
            if (!string.IsNullOrEmpty(item.Text) && item.Text.IndexOf('[') >= 0)
                item.Text = MergeFields.Replace(item.Text, m => Known(m.Groups[1].Value, row) ? Format(Field(m.Groups[1].Value, row), c.TextFormatString) : m.Value);
            page.Add(item);
            foreach (var child in c.Controls) Place(page, child, item.Bounds.X, item.Bounds.Y, row);
        }

        object Value(string expression, object row) => Expression.Evaluate(expression, path => Field(path, row));

        /// <summary>A field path (A.B.C) read from the row; a first part that names a calculated field
        /// takes that field's value.</summary>
        object Field(string path, object row)
        {
            var parts = path.Split('.');
            object value;
            var calc = report.CalculatedFields.FirstOrDefault(f => string.Equals(f.Name, parts[0], StringComparison.OrdinalIgnoreCase));
            if (calc != null && depth < 20)
            {
                depth++;
                try { value = Value(calc.Expression, row); } finally { depth--; }
                if (calc.FieldType == FieldType.Boolean) value = Expression.Truth(value);
            }
            else value = Expression.Member(row, parts[0]);
            for (int n = 1; n < parts.Length; n++) value = Expression.Member(value, parts[n]);
            return value;
        }

        /// <summary>Whether the first part of a field path names a calculated field or a member of the row.</summary>
        bool Known(string path, object row)
        {
            string name = path.Split('.')[0];
            return report.CalculatedFields.Any(f => string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase)) || Expression.TryMember(row, name, out _);
        }

        static string Format(object value, string format)
        {
            if (value == null) return "";
            if (!string.IsNullOrEmpty(format))
                try { return string.Format(CultureInfo.CurrentCulture, format, value); }
                catch (FormatException) { }
            return Expression.Text(value);
        }

        /// <summary>The plain text of an RTF document (paragraphs as line breaks); other text as it is.</summary>
        internal static string RtfText(string rtf)
        {
            if (rtf == null || !rtf.TrimStart().StartsWith(@"{\rtf", StringComparison.Ordinal)) return rtf;
            var sb = new StringBuilder();
            var skip = new Stack<bool>();
            bool skipping = false;
            var ansi = Encoding.GetEncoding(1252);
            for (int i = 0; i < rtf.Length; i++)
            {
                char c = rtf[i];
                if (c == '{') { skip.Push(skipping); continue; }
                if (c == '}') { skipping = skip.Count > 0 && skip.Pop(); continue; }
                if (c == '\r' || c == '\n') continue;
                if (c != '\\') { if (!skipping) sb.Append(c); continue; }
                if (++i >= rtf.Length) break;
                c = rtf[i];
                if (c == '\\' || c == '{' || c == '}') { if (!skipping) sb.Append(c); continue; }
                if (c == '*') { skipping = true; continue; }
                if (c == '\'')
                {
                    if (i + 2 < rtf.Length && !skipping)
                        sb.Append(ansi.GetString(new[] { Convert.ToByte(rtf.Substring(i + 1, 2), 16) }));
                    i += 2;
                    continue;
                }
                if (!char.IsLetter(c)) continue;
                int start = i;
                while (i < rtf.Length && char.IsLetter(rtf[i])) i++;
                string word = rtf.Substring(start, i - start);
                int numStart = i;
                if (i < rtf.Length && rtf[i] == '-') i++;
                while (i < rtf.Length && char.IsDigit(rtf[i])) i++;
                string num = rtf.Substring(numStart, i - numStart);
                if (i >= rtf.Length || rtf[i] != ' ') i--;
                switch (word)
                {
                    case "fonttbl": case "colortbl": case "stylesheet": case "info": case "pict": skipping = true; break;
                    case "par": case "line": if (!skipping) sb.Append('\n'); break;
                    case "tab": if (!skipping) sb.Append('\t'); break;
                    case "u":
                        if (!skipping && int.TryParse(num, out int code)) sb.Append((char)(code < 0 ? code + 65536 : code));
                        if (i + 3 < rtf.Length && rtf[i + 1] == '\\' && rtf[i + 2] == '\'') i += 4;
                        else if (i + 1 < rtf.Length && "\\{}".IndexOf(rtf[i + 1]) < 0) i++;
                        break;
                }
            }
            return sb.ToString().TrimEnd('\n');
        }
    }
}
