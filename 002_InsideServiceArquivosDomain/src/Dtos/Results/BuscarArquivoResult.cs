namespace Inside.Service.Arquivos.Domain.Dtos.Results
{
    public class BuscarArquivoResult
    {
    }
}
