using Inside.Service.Arquivos.Domain.Interfaces.ApiDtos;
using System;

namespace Inside.Service.Arquivos.Domain.Dtos.Requests
{
    /// <summary>
    /// Lists the files stored under one folder (prefix) of the storage.
    /// </summary>
    public class BuscarArquivoRequest : IApiRequest
    {
        public string EndPoint { get; set; }
        public string AccessKey { get; set; }
        public string SecretKey { get; set; }
        public string Diretorio { get; set; }
        public string Region { get; set; }

        public Uri Url => new Uri(EndPoint);
    }
}
