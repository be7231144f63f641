// A stand-in of the NF-e DANFE component NFe_Util_2G and of the NFC-e DANFCe component NFCeX for
// this program's build and tests: the members that Models/NotaProduto.vb calls. Both write a plain
// one-page PDF (through iTextSharp.LGPLv2.Core) of the note's key fields read from its XML: access
// key, number, series, issue date, issuer, recipient, total value; the NFC-e one also lists the
// items when ExibirDetalhamento is set and prints FraseHomologacao / FraseContingencia when the XML
// says so. Neither is a real DANFE layout; the options they are given are otherwise kept unused.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using iTextSharp.text;
using iTextSharp.text.pdf;

namespace NFe_Util_2G
{
    public class Util
    {
        /// <summary>Writes the DANFE PDF of an NF-e XML (the text of the XML) to pdfPath, with the logo
        /// at logoPath when that file exists.</summary>
        public void geraPdfDANFE(string xml, string logoPath, string option1, string option2, string option3,
            string option4, string option5, string pdfPath, ref string xmlPath)
        {
            var note = NoteXml.Parse(xml);
            NoteXml.WritePdf(pdfPath, "DANFE - Documento Auxiliar da Nota Fiscal Eletrônica", note, logoPath, null, null);
        }
    }

    internal static class NoteXml
    {
        /// <summary>The elements of an NF-e/NFC-e XML by local name, namespace ignored.</summary>
        public static XElement Parse(string xml) => XDocument.Parse(xml).Root;

        static XElement Find(XElement root, params string[] path)
        {
            IEnumerable<XElement> current = new[] { root };
            foreach (var name in path)
                current = current.SelectMany(e => e.Descendants().Where(d => d.Name.LocalName == name)).Take(1).ToList();
            return current.FirstOrDefault();
        }

        public static string Value(XElement root, params string[] path) => Find(root, path)?.Value ?? "";

        public static string Key(XElement root)
        {
            string key = Value(root, "infProt", "chNFe");
            if (key.Length > 0) return key;
            var id = (string)root.DescendantsAndSelf().FirstOrDefault(e => e.Name.LocalName == "infNFe")?.Attribute("Id") ?? "";
            return id.StartsWith("NFe", StringComparison.Ordinal) ? id.Substring(3) : id;
        }

        static string Party(XElement root, string party)
        {
            var doc = Value(root, party, "CNPJ");
            if (doc.Length == 0) doc = Value(root, party, "CPF");
            var name = Value(root, party, "xNome");
            return doc.Length == 0 ? name : $"{name} - {doc}";
        }

        public static void WritePdf(string pdfPath, string title, XElement note, string logoPath, IEnumerable<string> notices, IEnumerable<string> items)
        {
            var doc = new Document(PageSize.A4, 36, 36, 36, 36);
            using (var file = new FileStream(pdfPath, FileMode.Create, FileAccess.Write))
            {
                PdfWriter.GetInstance(doc, file);
                doc.Open();
                if (!string.IsNullOrEmpty(logoPath) && File.Exists(logoPath))
                {
                    var logo = Image.GetInstance(File.ReadAllBytes(logoPath));
                    logo.ScaleToFit(150, 60);
                    doc.Add(logo);
                }
                var bold = FontFactory.GetFont(FontFactory.HELVETICA_BOLD, BaseFont.CP1252, 12);
                var normal = FontFactory.GetFont(FontFactory.HELVETICA, BaseFont.CP1252, 10);
                doc.Add(new Paragraph(title, bold));
                foreach (var n in notices ?? Enumerable.Empty<string>()) doc.Add(new Paragraph(n, bold));
                var fields = new[]
                {
                    ("Chave de acesso", Key(note)),
                    ("Número", Value(note, "ide", "nNF")),
                    ("Série", Value(note, "ide", "serie")),
                    ("Emissão", Value(note, "ide", "dhEmi") is var d && d.Length > 0 ? d : Value(note, "ide", "dEmi")),
                    ("Emitente", Party(note, "emit")),
                    ("Destinatário", Party(note, "dest")),
                    ("Valor total", Value(note, "ICMSTot", "vNF")),
                };
                foreach (var (label, value) in fields) doc.Add(new Paragraph($"{label}: {value}", normal));
                foreach (var item in items ?? Enumerable.Empty<string>()) doc.Add(new Paragraph(item, normal));
                doc.Close();
            }
        }
    }
}

namespace NFCeX
{
    public enum VersaoManualNFCe { vm60 }

    /// <summary>The NFC-e component that NotaProduto.GerarDanfce configures and calls.</summary>
    public class NFCeComponent
    {
        public string ArquivoServidoresHom { get; set; }
        public string ArquivoServidoresProd { get; set; }
        /// <summary>The DANFCe template file (kept; this stand-in has a fixed layout).</summary>
        public string ModeloDanfce { get; set; }
        /// <summary>Printed when the XML's tpEmis is not 1 (normal issue).</summary>
        public string FraseContingencia { get; set; }
        /// <summary>Printed when the XML's tpAmb is 2 (homologation).</summary>
        public string FraseHomologacao { get; set; }
        public VersaoManualNFCe VersaoManual { get; set; }
        public bool AnexarDanfcePDF { get; set; }
        /// <summary>Lists the items (det/prod) in the PDF.</summary>
        public bool ExibirDetalhamento { get; set; }
        public int QtdeCopias { get; set; }

        /// <summary>Writes the DANFCe PDF of an NFC-e XML (the text of the XML) to pdfPath.</summary>
        public void ExportarDanfce(string option1, string xml, string templatePath, int option4, string pdfPath)
        {
            var note = NFe_Util_2G.NoteXml.Parse(xml);
            var notices = new List<string>();
            if (NFe_Util_2G.NoteXml.Value(note, "ide", "tpAmb") == "2" && !string.IsNullOrEmpty(FraseHomologacao)) notices.Add(FraseHomologacao);
            string tpEmis = NFe_Util_2G.NoteXml.Value(note, "ide", "tpEmis");
            if (tpEmis.Length > 0 && tpEmis != "1" && !string.IsNullOrEmpty(FraseContingencia)) notices.Add(FraseContingencia);
            var items = ExibirDetalhamento
                ? note.Descendants().Where(e => e.Name.LocalName == "prod").Select(p =>
                    $"{Child(p, "cProd")} {Child(p, "xProd")}  {Child(p, "qCom")} {Child(p, "uCom")} x {Child(p, "vUnCom")} = {Child(p, "vProd")}").ToList()
                : null;
            NFe_Util_2G.NoteXml.WritePdf(pdfPath, "DANFE NFC-e - Documento Auxiliar da Nota Fiscal de Consumidor Eletrônica", note, null, notices, items);
        }

        static string Child(XElement e, string name) => e.Elements().FirstOrDefault(c => c.Name.LocalName == name)?.Value ?? "";
    }
}
