/*
 * Tests for the library's link generator and digital quotation lookup, run against local stubs.
 * Valid link requests are checked end to end: the short link is fetched without following
 * redirects, and its target is compared with the document address the test builds itself. Every
 * other case checks that invalid input or a refused remote call raises an exception with an exact
 * message.
 */
using System;
using System.Net;
using System.Web;
using Inside.Cryptography;
using Xunit;
using Lib = Inside.IntegraDocs.IntegraDocs;

namespace IntegraDocs.Tests
{
    // Run against stubs/IntegraDocs (the shortener and the refusing licensing lookup), reached
    // through the hosts file entries and test certificate that stubs/IntegraDocs/setup-hosts.sh makes.
    public class IntegraDocsTests
    {
        /// <summary>
        /// Returns the short link's destination, and fails the test unless the shortener answers
        /// 302.
        /// </summary>
        private static string Resolver(string linkCurto)
        {
            var req = (HttpWebRequest)WebRequest.Create(linkCurto);
            // With automatic redirects on, the response would be the destination page, so the 302
            // and its Location header would never be seen.
            req.AllowAutoRedirect = false;
            using (var resp = (HttpWebResponse)req.GetResponse())
            {
                Assert.Equal(HttpStatusCode.Redirect, resp.StatusCode);
                return resp.Headers["Location"];
            }
        }

        /// <summary>
        /// A base with or without a trailing slash must give the same destination, with exactly one
        /// slash before the path.
        /// </summary>
        [Theory]
        [InlineData("https://integra.example/app", "https://integra.example/app/")]
        [InlineData("https://integra.example/app/", "https://integra.example/app/")]
        public void GerarLink_DaUmLinkCurtoQueLevaAoDocumento(string urlIntegraService, string baseEsperada)
        {
            var link = new Lib().GerarLink("A1B", "NF-000123", urlIntegraService);

            Assert.StartsWith("https://shortlink.example/", link);
            // The expected target is the base, the fixed path, and the URL-encoded hash of serial
            // and identifier joined with no separator ("A1B" + "NF-000123" gives "A1BNF-000123").
            Assert.Equal(baseEsperada + "IntegraDocs/#/document/" + HttpUtility.UrlEncode(HashBase64.Encrypt("A1BNF-000123")),
                Resolver(link));
        }

        [Fact]
        public void GerarLink_MesmoDocumentoMesmoDestino()
        {
            // One instance is reused, so a repeated call must give the same destination for the
            // same inputs.
            var lib = new Lib();
            Assert.Equal(Resolver(lib.GerarLink("XYZ", "42", "https://integra.example")),
                Resolver(lib.GerarLink("XYZ", "42", "https://integra.example")));
            // Changing only the identifier must change the destination.
            Assert.NotEqual(Resolver(lib.GerarLink("XYZ", "42", "https://integra.example")),
                Resolver(lib.GerarLink("XYZ", "43", "https://integra.example")));
        }

        [Fact]
        public void GerarLink_EncurtadorRecusaLancaErroEmVezDeDarOCorpo()
        {
            // A relative IntegraService address makes no absolute URL: the shortener answers 400.
            var ex = Assert.Throws<InvalidOperationException>(() => new Lib().GerarLink("A1B", "NF-1", "integra"));
            Assert.Equal("Não foi possível obter a URL curta (status 400).", ex.Message);
        }

        [Fact]
        public void CotacaoDigital_ConsultaRecusadaDaMensagemDaUnidade()
        {
            // The message shows the unit "7" padded to four digits, "0007". xUnit's Throws matches
            // the exact type, so this must be a plain Exception, not a subclass.
            var ex = Assert.Throws<Exception>(() => new Lib().CotacaoDigital(123, 45, "7"));
            Assert.Equal("Não foi possível obter o subdomínio para a unidade 0007.", ex.Message);
        }

        /// <summary>
        /// The serial must have exactly three characters: null, two and four are all rejected.
        /// </summary>
        [Theory]
        [InlineData(null, "1", "https://i.example", "Serial inválido por favor utilize um serial com 3 campos.")]
        [InlineData("AB", "1", "https://i.example", "Serial inválido por favor utilize um serial com 3 campos.")]
        [InlineData("ABCD", "1", "https://i.example", "Serial inválido por favor utilize um serial com 3 campos.")]
        [InlineData("ABC", "", "https://i.example", "Por favor, utilize um identificador válido.")]
        [InlineData("ABC", "1", "", "Por favor, utilize uma URL válida do Integra Service.")]
        public void GerarLink_CamposInvalidos(string serial, string identificador, string url, string mensagem)
        {
            var ex = Assert.Throws<Exception>(() => new Lib().GerarLink(serial, identificador, url));
            Assert.Equal(mensagem, ex.Message);
        }

        /// <summary>
        /// A quotation of zero or below is rejected. Only zero is tried for the supplier. The unit
        /// is rejected when empty, non-numeric, zero, negative, or above int.MaxValue.
        /// </summary>
        [Theory]
        [InlineData(0, 1, "1", "Por favor, utilize uma cotação válida.")]
        [InlineData(-3, 1, "1", "Por favor, utilize uma cotação válida.")]
        [InlineData(1, 0, "1", "Por favor, utilize uma fornecedor válido.")]
        [InlineData(1, 1, "", "Por favor, utilize uma unidade válida.")]
        [InlineData(1, 1, "abc", "Por favor, utilize uma unidade válida.")]
        [InlineData(1, 1, "0", "Por favor, utilize uma unidade válida.")]
        [InlineData(1, 1, "-5", "Por favor, utilize uma unidade válida.")]
        [InlineData(1, 1, "99999999999", "Por favor, utilize uma unidade válida.")]
        public void CotacaoDigital_CamposInvalidos(int cotacao, int fornecedor, string unidade, string mensagem)
        {
            var ex = Assert.Throws<Exception>(() => new Lib().CotacaoDigital(cotacao, fornecedor, unidade));
            Assert.Equal(mensagem, ex.Message);
        }
    }
}
