// A stand-in of DevExpress XtraReports for this program's build and tests: the report layout as XML
// of its own (not the vendor's format). SaveLayoutToXml writes the page settings, the calculated
// fields, a design-time data source type, and every band and control with its settable values,
// bindings and children; LoadLayoutFromXml reads that back. A data source type is restored only when
// it was registered with DeserializationSettings.RegisterTrustedClass.
//
// <XtraReportLayout PageWidth=".." Margins="l;r;t;b" ...>
//   <DataSource Type="assembly-qualified name" />
//   <CalculatedField Name=".." Expression=".." />
//   <Band Type="DetailBand" HeightF=".."><Control Type="XRLabel" LocationFloat="x;y" SizeF="w;h" ...>
//     <Binding Event="BeforePrint" Property="Text" Expression="[Field]" /><Control .../></Control></Band>
// </XtraReportLayout>
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using DevExpress.DataAccess.ObjectBinding;
using DevExpress.Drawing;
using DevExpress.Utils;
using DevExpress.XtraPrinting;
using DevExpress.XtraPrinting.BarCode;

namespace DevExpress.XtraReports.UI
{
    internal static class LayoutXml
    {
        const string Root = "XtraReportLayout";
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        public static void Save(XtraReport report, Stream stream)
        {
            var root = new XElement(Root);
            Values(report, root, typeof(XtraReport));
            // Only an ObjectDataSource whose DataSource is a Type is written. Other data source
            // components, such as a SqlDataSource, are not saved here, whereas DevExpress layouts
            // store them.
            if (report.DataSource is ObjectDataSource ods && ods.DataSource is Type type)
                root.Add(new XElement("DataSource", new XAttribute("Type", type.AssemblyQualifiedName)));
            foreach (var f in report.CalculatedFields) { var e = new XElement("CalculatedField"); Values(f, e, f.GetType()); root.Add(e); }
            foreach (var band in report.Bands) root.Add(Control(band, "Band"));
            new XDocument(root).Save(stream);
        }

        static XElement Control(XRControl c, string name)
        {
            var e = new XElement(name, new XAttribute("Type", c.GetType().Name));
            Values(c, e, c.GetType());
            if (c is XRBarCode code && code.Symbology != null)
            {
                var s = new XElement("Symbology", new XAttribute("Type", code.Symbology.GetType().Name));
                Values(code.Symbology, s, code.Symbology.GetType());
                e.Add(s);
            }
            foreach (var b in c.ExpressionBindings)
                e.Add(new XElement("Binding", new XAttribute("Event", b.EventName ?? ""), new XAttribute("Property", b.PropertyName ?? ""), new XAttribute("Expression", b.Expression ?? "")));
            foreach (var child in c.Controls) e.Add(Control(child, "Control"));
            return e;
        }

        /// <summary>The settable values of the stand-in's own properties; for a report subclass, those
        /// of XtraReport and its bases.</summary>
        static IEnumerable<PropertyInfo> Settable(Type type)
        {
            while (type.Assembly != typeof(LayoutXml).Assembly) type = type.BaseType;
            return type.GetProperties(BindingFlags.Public | BindingFlags.Instance)
                .Where(p => p.CanWrite && p.CanRead && p.GetIndexParameters().Length == 0 && p.Name != "Site" && Convertible(p.PropertyType))
                .OrderBy(p => p.Name == "ReportUnit" ? 0 : 1);
        }

        /// <summary>
        /// Properties of any other type, such as collections and nested objects, are neither
        /// written nor read back by this stub.
        /// </summary>
        static bool Convertible(Type t) =>
            t == typeof(string) || t == typeof(float) || t == typeof(int) || t == typeof(bool) || t.IsEnum || t == typeof(Color) ||
            t == typeof(DXFont) || t == typeof(DXMargins) || t == typeof(PointFloat) || t == typeof(SizeF) || t == typeof(PaddingInfo);

        /// <summary>Writes the values that differ from those of a new instance.</summary>
        static void Values(object obj, XElement e, Type type)
        {
            var props = Settable(type).ToList();
            var fresh = Activator.CreateInstance(props[0].ReflectedType);
            foreach (var p in props)
            {
                var v = p.GetValue(obj, null);
                var d = p.GetValue(fresh, null);
                if (v != null && (d == null || ToText(v) != ToText(d))) e.Add(new XAttribute(p.Name, ToText(v)));
            }
            (fresh as IDisposable)?.Dispose();
        }

        static string ToText(object v)
        {
            switch (v)
            {
                case float f: return f.ToString("R", Inv);
                case Color c: return c.ToArgb().ToString("X8", Inv);
                case DXFont f: return $"{f.Name};{f.Size.ToString("R", Inv)};{f.Style}";
                case DXMargins m: return Join(m.Left, m.Right, m.Top, m.Bottom);
                case PointFloat p: return Join(p.X, p.Y);
                case SizeF s: return Join(s.Width, s.Height);
                case PaddingInfo p: return Join(p.Left, p.Right, p.Top, p.Bottom, p.Dpi);
                default: return Convert.ToString(v, Inv);
            }
        }

        static string Join(params float[] values) => string.Join(";", values.Select(x => x.ToString("R", Inv)));

        static object FromText(Type t, string s)
        {
            float[] n() => s.Split(';').Select(x => float.Parse(x, Inv)).ToArray();
            if (t == typeof(string)) return s;
            if (t == typeof(float)) return float.Parse(s, Inv);
            if (t == typeof(int)) return int.Parse(s, Inv);
            if (t == typeof(bool)) return bool.Parse(s);
            if (t.IsEnum) return Enum.Parse(t, s);
            if (t == typeof(Color)) return Color.FromArgb(int.Parse(s, NumberStyles.HexNumber, Inv));
            if (t == typeof(DXFont))
            {
                var f = s.Split(';');
                return new DXFont(f[0], float.Parse(f[1], Inv), (DXFontStyle)Enum.Parse(typeof(DXFontStyle), f[2]));
            }
            var v = n();
            if (t == typeof(DXMargins)) return new DXMargins(v[0], v[1], v[2], v[3]);
            if (t == typeof(PointFloat)) return new PointFloat(v[0], v[1]);
            if (t == typeof(SizeF)) return new SizeF(v[0], v[1]);
            return new PaddingInfo((int)v[0], (int)v[1], (int)v[2], (int)v[3], v[4]);
        }

        public static void Load(XtraReport report, Stream stream, bool throwOnUnknown)
        {
            var root = XDocument.Load(stream).Root;
            if (root == null || root.Name.LocalName != Root)
                throw new InvalidDataException("Not a report layout saved by SaveLayoutToXml (root element " + Root + " expected).");
            report.Bands.Clear();
            report.CalculatedFields.Clear();
            Apply(report, root, typeof(XtraReport), throwOnUnknown);
            foreach (var e in root.Elements())
                switch (e.Name.LocalName)
                {
                    case "DataSource":
                        var type = Type.GetType((string)e.Attribute("Type") ?? "", false);
                        if (type != null && DeserializationSettings.IsTrusted(type))
                            report.DataSource = new ObjectDataSource { DataSource = type };
                        else if (throwOnUnknown)
                            throw new InvalidDataException("Data source type not trusted: " + (string)e.Attribute("Type"));
                        break;
                    case "CalculatedField":
                        var field = new CalculatedField();
                        Apply(field, e, typeof(CalculatedField), throwOnUnknown);
                        report.CalculatedFields.Add(field);
                        break;
                    case "Band":
                        if (ReadControl(e, throwOnUnknown) is Band band) report.Bands.Add(band);
                        break;
                    default:
                        if (throwOnUnknown) throw new InvalidDataException("Unknown layout element: " + e.Name.LocalName);
                        break;
                }
        }

        static XRControl ReadControl(XElement e, bool throwOnUnknown)
        {
            var type = typeof(XRControl).Assembly.GetType("DevExpress.XtraReports.UI." + (string)e.Attribute("Type"), false);
            if (type == null || !typeof(XRControl).IsAssignableFrom(type) || typeof(XtraReport).IsAssignableFrom(type))
            {
                if (throwOnUnknown) throw new InvalidDataException("Unknown control type: " + (string)e.Attribute("Type"));
                return null;
            }
            var c = (XRControl)Activator.CreateInstance(type);
            Apply(c, e, type, throwOnUnknown);
            foreach (var child in e.Elements())
                switch (child.Name.LocalName)
                {
                    case "Binding":
                        c.ExpressionBindings.Add(new ExpressionBinding((string)child.Attribute("Event"), (string)child.Attribute("Property"), (string)child.Attribute("Expression")));
                        break;
                    case "Control":
                        var inner = ReadControl(child, throwOnUnknown);
                        if (inner != null) c.Controls.Add(inner);
                        break;
                    // Only an Interleaved 2 of 5 symbology is restored. Any other symbology
                    // element is skipped without error, even with throwOnUnknown, where DevExpress
                    // restores each symbology it provides.
                    case "Symbology":
                        if (c is XRBarCode code && (string)child.Attribute("Type") == nameof(Interleaved2of5Generator))
                        {
                            var g = new Interleaved2of5Generator();
                            Apply(g, child, g.GetType(), throwOnUnknown);
                            code.Symbology = g;
                        }
                        break;
                }
            return c;
        }

        static void Apply(object obj, XElement e, Type type, bool throwOnUnknown)
        {
            foreach (var p in Settable(type))
            {
                var a = e.Attribute(p.Name);
                if (a == null) continue;
                try { p.SetValue(obj, FromText(p.PropertyType, a.Value), null); }
                catch (Exception) when (!throwOnUnknown) { }
            }
        }
    }
}
