/*
 * Looks up a unit's on-premises subdomain with a GET to a fixed endpoint. The request carries the
 * unit code padded to four digits, and the method returns the UrlSubdominioOnPremisses field of
 * the JSON reply.
 */
using Inside.Integradocs.Dto;
using Newtonsoft.Json;
using RestSharp;
using System;
using System.Net;

namespace Inside.Integradocs.Services
{
	internal class OraculoService
	{
		private static readonly string Url = "http://oraculo.vendorapps.example";

		public static string ObterInfoCliente(string codUnidade)
		{
			var client = new RestClient(new Uri(Url));
			var request = new RestRequest("api/v1/integraservice/consultaInfoCliente", Method.GET);

			// This setting is process-wide, so it also applies to every later request in the
			// application, not just this one.
			ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;

			request.RequestFormat = DataFormat.Json;
			request.AddQueryParameter("unidade", codUnidade.PadLeft(4, '0'));
			var response = client.Execute(request);

			var content = new OraculoInfoClienteDto();

			// Only a 200 reply is parsed. Any other status returns the field of the freshly
			// constructed DTO instead of throwing.
			if (response.StatusCode == HttpStatusCode.OK)
			{
				content = JsonConvert.DeserializeObject<OraculoInfoClienteDto>(response.Content);
			}

			return content.UrlSubdominioOnPremisses;
		}
	}
}
