namespace Inside.Service.Arquivos.Domain.Dtos.Requests
{
    public class RemoverArquivoRequest
    {
    }
}
