/*
 * Declares the COM-visible contract, with a fixed interface GUID, for building a shortened
 * document link and a shortened quotation link.
 */
using System.Runtime.InteropServices;

namespace Inside.Integradocs
{
	[ComVisible(true)]
	[Guid("f1acc10b-7a49-455d-9cb3-2021a83cb2fd")]
	public interface IIntegraDocs
	{
		string GerarLink(string serial, string identificador, string urlIntegraService);

		string CotacaoDigital(int codCotacao, int codFornecedor, string codUnidade);
	}
}
