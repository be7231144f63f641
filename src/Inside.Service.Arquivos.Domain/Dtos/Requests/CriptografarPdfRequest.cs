namespace Inside.Service.Arquivos.Domain.Dtos.Requests
{
    /// <summary>
    /// The local PDF to protect and the password that opens the protected copy.
    /// </summary>
    public class CriptografarPdfRequest
    {
        public string DiretorioArquivo { get; set; }
        public string Senha { get; set; }
    }
}
