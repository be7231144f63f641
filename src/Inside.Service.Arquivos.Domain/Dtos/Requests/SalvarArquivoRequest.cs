/*
 * Holds what an API save call needs: endpoint, access and secret keys, region, and source and
 * destination directories.
 */
using Inside.Service.Arquivos.Domain.Interfaces.ApiDtos;
using System;

namespace Inside.Service.Arquivos.Domain.Dtos.Requests
{
    public class SalvarArquivoRequest : IApiRequest
    {
        public string EndPoint { get; set; }
        public string AccessKey { get; set; }
        public string SecretKey { get; set; }
        public string DiretorioArquivo { get; set; }
        public string DiretorioDestino { get; set; }
        public string Region { get; set; }

        /// <summary>
        /// Builds a new Uri on every read, so a null or malformed EndPoint throws here.
        /// </summary>
        public Uri Url => new Uri(EndPoint);
    }
}
