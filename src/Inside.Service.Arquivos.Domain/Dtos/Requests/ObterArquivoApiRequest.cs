using Inside.Service.Arquivos.Domain.Interfaces.ApiDtos;
using System;

namespace Inside.Service.Arquivos.Domain.Dtos.Requests
{
    /// <summary>
    /// Reads one stored file, named by its path in the storage.
    /// </summary>
    public class ObterArquivoApiRequest : IApiRequest
    {
        public string EndPoint { get; set; }
        public string AccessKey { get; set; }
        public string SecretKey { get; set; }
        public string DiretorioArquivo { get; set; }
        public string Region { get; set; }

        public Uri Url => new Uri(EndPoint);
    }
}
