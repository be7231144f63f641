/*
 * Posts the long URL as a JSON object with a url property to a fixed shortener endpoint and
 * returns the response body with every double quote removed. Any unsuccessful call raises
 * InvalidOperationException carrying the status code and the underlying transport error.
 */
using System;
using RestSharp;

namespace Inside.IntegraDocs.Services
{
    internal class RequestShortUrl
    {
        private static readonly string URL = "https://shortlink.example/api/item";

        public static string ObterUrlCurta(string originalUrl)
        {
            // The shortener's response is read only when its status code reports success.
            var response = new RestClient(URL).Execute(ObterRequest(originalUrl));

            if (!response.IsSuccessful)
                throw new InvalidOperationException("Não foi possível obter a URL curta (status " + (int)response.StatusCode + ").", response.ErrorException);

            // The body is read as a JSON string literal, so a reply of "\"abc\"" becomes abc.
            return response.Content.Replace("\"", "");
        }

        private static IRestRequest ObterRequest(string originalUrl)
        {
            // A new request is built for each call, so the static methods keep no request state
            // between calls.
            return new RestRequest(Method.POST).AddHeader("Content-Type", "application/json")
                .AddJsonBody(new { url = originalUrl });
        }
    }
}
