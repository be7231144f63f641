using System;

namespace Inside.Service.Arquivos.Domain.Interfaces.ApiDtos
{
    /// <summary>
    /// What every request to the storage API carries: the endpoint, its credentials and region.
    /// </summary>
    public interface IApiRequest
    {
        string EndPoint { get; set; }
        string AccessKey { get; set; }
        string SecretKey { get; set; }
        string Region { get; set; }
        Uri Url { get; }
    }
}
