// A stand-in of DevExpress XtraReports for this program's build and tests: writes the laid-out pages
// as a PDF with iTextSharp.LGPLv2.Core: background and borders of each control, text of labels,
// rich text (as plain text) and page info, pictures, lines, and Interleaved 2 of 5 bar codes.
// Fonts map to the PDF base fonts (Helvetica, Times, Courier).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using DevExpress.Drawing;
using DevExpress.XtraPrinting;
using DevExpress.XtraPrinting.BarCode;
using iTextSharp.text;
using iTextSharp.text.pdf;
using DrawingColor = System.Drawing.Color;
using DrawingImage = System.Drawing.Image;

namespace DevExpress.XtraReports.UI
{
    internal static class PdfExport
    {
        public static void Write(XtraReport report, List<List<PrintItem>> pages, string path)
        {
            float k = 72f / (report.Dpi > 0 ? report.Dpi : 100f);
            float height = report.PageHeight * k;
            var doc = new Document(new Rectangle(report.PageWidth * k, height), 0, 0, 0, 0);
            using (var file = new FileStream(path, FileMode.Create, FileAccess.Write))
            {
                var writer = PdfWriter.GetInstance(doc, file);
                doc.Open();
                for (int p = 0; p < pages.Count; p++)
                {
                    if (p > 0) doc.NewPage();
                    writer.PageEmpty = false;
                    foreach (var item in pages[p]) Draw(writer.DirectContent, item, height, report);
                }
                doc.Close();
            }
        }

        static void Draw(PdfContentByte cb, PrintItem item, float pageHeight, XtraReport report)
        {
            var c = item.Control;
            var b = item.Bounds;
            float llx = b.Left, urx = b.Right, ury = pageHeight - b.Top, lly = pageHeight - b.Bottom;
            if (c.BackColor.A > 0)
            {
                cb.SetColorFill(Color(c.BackColor));
                cb.Rectangle(llx, lly, b.Width, b.Height);
                cb.Fill();
            }
            switch (c)
            {
                case XRPanel _:
                    break;
                // Every line is drawn black and 0.75 pt wide, whatever the line's color and width.
                // Any direction other than BackSlant is drawn horizontally, so Vertical and Slant
                // lines, which DevExpress draws as such, come out flat.
                case XRLine line:
                    cb.SetColorStroke(BaseColor.Black);
                    cb.SetLineWidth(0.75f);
                    if (line.LineDirection == LineDirection.BackSlant) { cb.MoveTo(llx, ury); cb.LineTo(urx, lly); }
                    else { cb.MoveTo(llx, (lly + ury) / 2); cb.LineTo(urx, (lly + ury) / 2); }
                    cb.Stroke();
                    break;
                case XRPictureBox picture:
                    DrawImage(cb, item.Image, picture.Sizing, llx, lly, b.Width, b.Height);
                    break;
                case XRBarCode code when code.Symbology is Interleaved2of5Generator i25 && IsI25(item.Text, i25.CalcCheckSum):
                    var bar = new BarcodeInter25 { Code = item.Text, N = i25.WideNarrowRatio, GenerateChecksum = i25.CalcCheckSum };
                    if (!code.ShowText) bar.Font = null;
                    var image = bar.CreateImageWithBarcode(cb, null, null);
                    float padLeft = Pad(c.Padding.Left, c.Padding.Dpi), padRight = Pad(c.Padding.Right, c.Padding.Dpi);
                    image.ScaleAbsolute(Math.Max(1f, b.Width - padLeft - padRight), b.Height);
                    image.SetAbsolutePosition(llx + padLeft, lly);
                    cb.AddImage(image);
                    break;
                // A bar code of any other symbology is printed here as its plain text, while
                // DevExpress draws its bars.
                default:
                    DrawText(cb, item.Text, c, FontOf(c, report), llx, lly, urx, ury);
                    break;
            }
            DrawBorders(cb, c, llx, lly, urx, ury);
        }

        /// <summary>Interleaved 2 of 5 codes pairs of digits: an even count, the check digit included.</summary>
        static bool IsI25(string text, bool checkDigit) =>
            !string.IsNullOrEmpty(text) && text.All(char.IsDigit) && (text.Length + (checkDigit ? 1 : 0)) % 2 == 0;

        static float Pad(int value, float dpi) => value * 72f / (dpi > 0 ? dpi : 100f);

        static DXFont FontOf(XRControl c, XtraReport report) => c.Font ?? report.Font ?? new DXFont("Arial", 9.75f);

        static readonly Dictionary<string, BaseFont> baseFonts = new Dictionary<string, BaseFont>();

        static Font PdfFont(DXFont f)
        {
            // Only a style of exactly Bold picks a bold face. Italic, underline, strikeout and
            // bold italic come out regular, unlike DevExpress, which keeps them.
            bool bold = f.Style == DXFontStyle.Bold;
            string name = f.Name ?? "";
            string pdfName = name.IndexOf("Times", StringComparison.OrdinalIgnoreCase) >= 0 ? (bold ? BaseFont.TIMES_BOLD : BaseFont.TIMES_ROMAN)
                : name.IndexOf("Courier", StringComparison.OrdinalIgnoreCase) >= 0 ? (bold ? BaseFont.COURIER_BOLD : BaseFont.COURIER)
                : bold ? BaseFont.HELVETICA_BOLD : BaseFont.HELVETICA;
            lock (baseFonts)
            {
                if (!baseFonts.TryGetValue(pdfName, out var bf))
                    baseFonts[pdfName] = bf = BaseFont.CreateFont(pdfName, BaseFont.CP1252, BaseFont.NOT_EMBEDDED);
                return new Font(bf, f.Size);
            }
        }

        static void DrawText(PdfContentByte cb, string text, XRControl c, DXFont font, float llx, float lly, float urx, float ury)
        {
            if (string.IsNullOrEmpty(text)) return;
            // The control's ForeColor is not applied, so the text takes the font's default color,
            // black.
            var pdfFont = PdfFont(font);
            float leading = font.Size * 1.15f;
            var pad = c.Padding;
            float x1 = llx + Pad(pad.Left, pad.Dpi), x2 = Math.Max(x1 + 1f, urx - Pad(pad.Right, pad.Dpi));
            float top = ury - Pad(pad.Top, pad.Dpi), bottom = lly + Pad(pad.Bottom, pad.Dpi);
            // The first line is always written, even when the box is lower than one line.
            bottom = Math.Min(bottom, top - leading - 1f);
            string a = c.TextAlignment.ToString();
            int align = a.EndsWith("Center") ? Element.ALIGN_CENTER : a.EndsWith("Right") ? Element.ALIGN_RIGHT : Element.ALIGN_LEFT;
            text = text.Replace("\r\n", "\n");
            if (!a.StartsWith("Top"))
            {
                var probe = new ColumnText(cb);
                probe.SetSimpleColumn(new Phrase(text, pdfFont), x1, bottom, x2, top, leading, align);
                probe.Go(true);
                float free = probe.YLine - bottom - font.Size * 0.25f;
                if (free > 0) top -= a.StartsWith("Middle") ? free / 2 : free;
            }
            var column = new ColumnText(cb);
            column.SetSimpleColumn(new Phrase(text, pdfFont), x1, bottom, x2, top, leading, align);
            column.Go();
        }

        static void DrawImage(PdfContentByte cb, object value, ImageSizeMode sizing, float llx, float lly, float width, float height)
        {
            byte[] bytes = value as byte[];
            if (value is DrawingImage picture)
                using (var ms = new MemoryStream())
                {
                    picture.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                    bytes = ms.ToArray();
                }
            else if (value is string file && file.Length > 0 && File.Exists(file))
                bytes = File.ReadAllBytes(file);
            if (bytes == null || bytes.Length == 0) return;
            var image = Image.GetInstance(bytes);
            if (sizing == ImageSizeMode.StretchImage) image.ScaleAbsolute(width, height);
            else if (sizing == ImageSizeMode.ZoomImage || image.Width > width || image.Height > height) image.ScaleToFit(width, height);
            float x = sizing == ImageSizeMode.ZoomImage ? llx + (width - image.ScaledWidth) / 2 : llx;
            float y = sizing == ImageSizeMode.ZoomImage ? lly + (height - image.ScaledHeight) / 2 : lly + height - image.ScaledHeight;
            image.SetAbsolutePosition(x, y);
            cb.AddImage(image);
        }

        static void DrawBorders(PdfContentByte cb, XRControl c, float llx, float lly, float urx, float ury)
        {
            if (c.Borders == BorderSide.None || c.BorderColor.A == 0) return;
            cb.SetColorStroke(Color(c.BorderColor));
            cb.SetLineWidth(c.BorderWidth * 0.75f);
            if ((c.Borders & BorderSide.Left) != 0) { cb.MoveTo(llx, lly); cb.LineTo(llx, ury); }
            if ((c.Borders & BorderSide.Top) != 0) { cb.MoveTo(llx, ury); cb.LineTo(urx, ury); }
            if ((c.Borders & BorderSide.Right) != 0) { cb.MoveTo(urx, lly); cb.LineTo(urx, ury); }
            if ((c.Borders & BorderSide.Bottom) != 0) { cb.MoveTo(llx, lly); cb.LineTo(urx, lly); }
            cb.Stroke();
        }

        static BaseColor Color(DrawingColor c) => new BaseColor(c.R, c.G, c.B);
    }
}
