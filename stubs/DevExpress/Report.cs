// A stand-in of DevExpress XtraReports for this program's build and tests: the report, its bands and
// controls as the program's Layout*.Designer.vb files and RelatorioCriticaOS build them. It keeps the
// layout, evaluates the controls' expression bindings for each row of the data source
// (CreateDocument), writes the pages as a PDF through iTextSharp.LGPLv2.Core (ExportToPdf), and saves
// and loads the layout as its own XML (SaveLayoutToXml / LoadLayoutFromXml). Own code, written from
// the callers; only the members the program uses.
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using DevExpress.Drawing;
using DevExpress.Drawing.Printing;
using DevExpress.Utils;
using DevExpress.XtraPrinting;
using DevExpress.XtraPrinting.BarCode;

namespace DevExpress.XtraReports.UI
{
    public enum ReportUnit { HundredthsOfAnInch = 0, TenthsOfAMillimeter = 1 }

    public enum LineDirection { Horizontal = 0, BackSlant = 2 }

    public enum FieldType { Boolean = 3 }

    /// <summary>Which of a control's own style values win over its parent's (kept, not used in drawing).</summary>
    public sealed class StylePriority
    {
        public bool UseFont { get; set; } = true;
        public bool UseBorders { get; set; } = true;
        public bool UseBorderColor { get; set; } = true;
        public bool UseBorderWidth { get; set; } = true;
        public bool UseBorderDashStyle { get; set; } = true;
        public bool UseBackColor { get; set; } = true;
        public bool UseTextAlignment { get; set; } = true;
    }

    public sealed class ExpressionBinding
    {
        public ExpressionBinding(string eventName, string propertyName, string expression)
        { EventName = eventName; PropertyName = propertyName; Expression = expression; }
        public string EventName { get; set; }
        public string PropertyName { get; set; }
        public string Expression { get; set; }
    }

    public class XRControl : Component
    {
        public string Name { get; set; }
        /// <summary>Position within the parent, in report units.</summary>
        public PointFloat LocationFloat { get; set; }
        public SizeF SizeF { get; set; }
        public float Dpi { get; set; } = 100f;
        /// <summary>Nothing means the parent's font.</summary>
        public DXFont Font { get; set; }
        public PaddingInfo Padding { get; set; }
        public BorderSide Borders { get; set; }
        public Color BorderColor { get; set; } = Color.Black;
        public float BorderWidth { get; set; } = 1f;
        public BorderDashStyle BorderDashStyle { get; set; }
        public Color BackColor { get; set; } = Color.Transparent;
        public TextAlignment TextAlignment { get; set; } = TextAlignment.TopLeft;
        public bool CanGrow { get; set; } = true;
        public bool CanShrink { get; set; }
        public bool WordWrap { get; set; } = true;
        public string Text { get; set; }
        public string TextFormatString { get; set; }
        public List<ExpressionBinding> ExpressionBindings { get; } = new List<ExpressionBinding>();
        public List<XRControl> Controls { get; } = new List<XRControl>();
        public StylePriority StylePriority { get; } = new StylePriority();
    }

    public class XRLabel : XRControl
    {
        public bool Multiline { get; set; }
        public bool AutoWidth { get; set; }
    }

    public class XRPanel : XRControl { }

    public class XRPictureBox : XRControl
    {
        public ImageSizeMode Sizing { get; set; }
    }

    public class XRRichText : XRControl, ISupportInitialize
    {
        public string SerializableRtfString { get; set; }
        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
    }

    public class XRLine : XRControl
    {
        public LineDirection LineDirection { get; set; }
    }

    public class XRBarCode : XRControl
    {
        public BarCodeGeneratorBase Symbology { get; set; }
        public float Module { get; set; } = 2f;
        public bool AutoModule { get; set; }
        public bool ShowText { get; set; } = true;
    }

    /// <summary>Prints the page number.</summary>
    public class XRPageInfo : XRControl { }

    public class Band : XRControl
    {
        public float HeightF { get; set; }
        public bool Expanded { get; set; } = true;
        public PaddingInfo SnapLinePadding { get; set; }
    }

    public class DetailBand : Band { }
    public class TopMarginBand : Band { }
    public class BottomMarginBand : Band { }
    public class PageHeaderBand : Band { }
    public class PageFooterBand : Band { }
    public class ReportHeaderBand : Band { }

    public class CalculatedField : Component
    {
        public string Name { get; set; }
        public string Expression { get; set; }
        public FieldType FieldType { get; set; }
    }

    public class FormattingRule : Component { }

    public class XtraReport : Band, ISupportInitialize
    {
        ReportUnit reportUnit;
        object dataSource;
        internal List<List<PrintItem>> Pages;

        public XtraReport() { Font = new DXFont("Arial", 9.75f); }

        public List<Band> Bands { get; } = new List<Band>();
        public List<CalculatedField> CalculatedFields { get; } = new List<CalculatedField>();
        public List<IComponent> ComponentStorage { get; } = new List<IComponent>();
        /// <summary>An object, a list of objects, a DataTable/DataView or an ObjectDataSource.</summary>
        public object DataSource { get => dataSource; set { dataSource = value; Pages = null; } }
        public DXMargins Margins { get; set; } = new DXMargins(100f, 100f, 100f, 100f);
        public DXPaperKind PaperKind { get; set; } = DXPaperKind.A4;
        public int PageWidth { get; set; } = 827;
        public int PageHeight { get; set; } = 1169;
        public ScriptLanguage ScriptLanguage { get; set; }
        public float SnapGridSize { get; set; }
        public string Version { get; set; }

        /// <summary>Setting it sets Dpi to the unit's dots per inch.</summary>
        public ReportUnit ReportUnit
        {
            get => reportUnit;
            set { reportUnit = value; Dpi = value == ReportUnit.TenthsOfAMillimeter ? 254f : 100f; }
        }

        /// <summary>Evaluates the bindings for every row of DataSource and lays out the pages.</summary>
        public void CreateDocument() { Pages = new ReportBuilder(this).Build(); }

        /// <summary>Writes the pages (made by CreateDocument, or made now) to a PDF file.</summary>
        public void ExportToPdf(string path)
        {
            if (Pages == null) CreateDocument();
            PdfExport.Write(this, Pages, path);
        }

        public void SaveLayoutToXml(Stream stream) { LayoutXml.Save(this, stream); }

        public void SaveLayoutToXml(string path)
        {
            using (var stream = File.Create(path)) SaveLayoutToXml(stream);
        }

        /// <summary>Replaces the bands, calculated fields and page settings with those of a layout saved
        /// by SaveLayoutToXml. With throwOnUnknown False, unknown control types and values are skipped.</summary>
        public void LoadLayoutFromXml(Stream stream, bool throwOnUnknown)
        {
            LayoutXml.Load(this, stream, throwOnUnknown);
            Pages = null;
        }

        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
    }
}
