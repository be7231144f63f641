/*
 * Contract for synchronous local work: save bytes under a name, read bytes back, and encrypt a
 * PDF.
 */
using Inside.Service.Arquivos.Domain.Dtos.Requests;

namespace Inside.Service.Arquivos.Domain.Interfaces.Repositorios
{
	public interface IRepositorioLocal
	{
		string SalvarArquivo(byte[] arquivo, string nomeArquivo);
		byte[] AbrirArquivo(string directoryFolder);
		string CriptografarPdf(CriptografarPdfRequest request);
	}
}
