/*
 * Builds shortened links for COM callers. Each public method checks its arguments and throws a
 * plain Exception with a Portuguese message on bad input. It then passes an identifying string
 * through HashBase64.Encrypt, URL-encodes the result into a path, and hands the full URL to
 * RequestShortUrl.ObterUrlCurta. CotacaoDigital first resolves the unit's subdomain through
 * OraculoService, so it makes two HTTP calls. GerarLink builds on the service URL the caller
 * supplies. The class keeps no fields, so calls share no state.
 */
using Inside.Cryptography;
using Inside.Integradocs;
using Inside.IntegraDocs.Extensions;
using Inside.IntegraDocs.Services;
using Inside.Integradocs.Services;
using System;
using System.Runtime.InteropServices;
using System.Web;

namespace Inside.IntegraDocs
{
	[ClassInterface(ClassInterfaceType.None)]
	[ComVisible(true)]
	[Guid("de7e9d53-1cfa-442e-a5d7-bfcf5dc2df55")]
	[ComSourceInterfaces(typeof(IIntegraDocs))]
	public class IntegraDocs : IIntegraDocs
	{
		public string CotacaoDigital(int codCotacao, int codFornecedor, string codUnidade)
		{
			if (codCotacao <= 0)
				throw new Exception("Por favor, utilize uma cotação válida.");

			if (codFornecedor <= 0)
				throw new Exception("Por favor, utilize uma fornecedor válido.");

			if (string.IsNullOrEmpty(codUnidade))
				throw new Exception("Por favor, utilize uma unidade válida.");

			// IsNumeric rejects text that Convert.ToInt32 can't parse, such as "12a" or values
			// beyond int range, so the second conversion can't throw. "0" and "-3" parse but fail
			// the greater-than-zero check.
			if (!IsNumeric(codUnidade) || Convert.ToInt32(codUnidade) <= 0)
				throw new Exception("Por favor, utilize uma unidade válida.");

			var subdominio = OraculoService.ObterInfoCliente(codUnidade);

			// The message shows the unit padded to four digits, so "7" appears as "0007", the same
			// form sent to the lookup.
			if (string.IsNullOrEmpty(subdominio))
				throw new Exception("Não foi possível obter o subdomínio para a unidade " + codUnidade.PadLeft(4, '0') + ".");

			// Quotation 123 and supplier 45 give "123CF45" before hashing; URL encoding keeps
			// any '+', '/' or '=' from breaking the path.
			var code = HttpUtility.UrlEncode(HashBase64.Encrypt(string.Format("{0}CF{1}", codCotacao, codFornecedor)));

			var url = $"https://{subdominio}.cotacaodigital.vendorapps." + (subdominio.ToUpper().Equals("STAGING") ? "staging.example" : "example") + $"/{code}";

			return RequestShortUrl.ObterUrlCurta(url);
		}

		public string GerarLink(string serial, string identificador, string urlIntegraService)
		{
			ValidarCampos(serial, identificador, urlIntegraService);

			// The serial and identifier are joined with no delimiter before encryption, so serial
			// "ABC" and identifier "42" go in as "ABC42".
			var url = $"{urlIntegraService.ComBarraFinal()}IntegraDocs/#/document/" + HttpUtility.UrlEncode(HashBase64.Encrypt(serial + identificador));

			return RequestShortUrl.ObterUrlCurta(url);
		}

		private void ValidarCampos(string serial, string identificador, string urlIntegraService)

		{
			// The serial must be exactly three characters. Null and empty are caught by the first
			// test, before Length is read.
			if (string.IsNullOrEmpty(serial) || !serial.Length.Equals(3))
				throw new Exception("Serial inválido por favor utilize um serial com 3 campos.");

			if (string.IsNullOrEmpty(identificador))
				throw new Exception("Por favor, utilize um identificador válido.");

			if (string.IsNullOrEmpty(urlIntegraService))
				throw new Exception("Por favor, utilize uma URL válida do Integra Service.");
		}

		/// <summary>
		/// A thrown conversion is the negative answer. Null would count as numeric because
		/// Convert.ToInt32 maps null to 0, but CotacaoDigital rules out null before calling this.
		/// </summary>
		private bool IsNumeric(string texto)
		{
			try
			{
				Convert.ToInt32(texto);
				return true;
			}
			catch (Exception)
			{
				return false;
			}
		}
	}
}
