/*
 * Contract for remote file operations, all asynchronous: get one file as a string, search files,
 * and save or remove a file with a boolean result.
 */
using Inside.Service.Arquivos.Domain.Dtos.Requests;
using Inside.Service.Arquivos.Domain.Dtos.Results;
using System.Threading.Tasks;

namespace Inside.Service.Arquivos.Domain.Interfaces.Repositorios
{
    public interface IRepositorioApi
    {
        Task<string> ObterArquivoAsync(ObterArquivoApiRequest request);
        Task<BuscarArquivoResult> BuscarArquivosAsync(BuscarArquivoRequest request);
        Task<bool> SalvarArquivoAsync(SalvarArquivoRequest request);
        Task<bool> RemoverArquivoAsync(RemoverArquivoRequest request);
    }
}
