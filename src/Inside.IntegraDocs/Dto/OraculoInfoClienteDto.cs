/*
 * Holds client settings read from a JSON object by Newtonsoft.Json, and each JsonProperty pins the
 * key to the property's current name, so renaming a property in C# does not change the JSON key it
 * reads.
 */
using Newtonsoft.Json;

namespace Inside.Integradocs.Dto
{
    internal class OraculoInfoClienteDto
    {
        [JsonProperty("Serie")]
        public string Serie { get; set; }

        [JsonProperty("UrlMobile")]
        public string UrlMobile { get; set; }

        [JsonProperty("UrlMobileInterno")]
        public string UrlMobileInterno { get; set; }

        [JsonProperty("UrlMobileSegware")]
        public string UrlMobileSegware { get; set; }

        [JsonProperty("UrlAceiteDigital")]
        public string UrlAceiteDigital { get; set; }

        [JsonProperty("UrlApiPainelIndicadores")]
        public string UrlApiPainelIndicadores { get; set; }

        [JsonProperty("UrlInternaApiPainelIndicadores")]
        public string UrlInternaApiPainelIndicadores { get; set; }

        [JsonProperty("UrlSubdominioOnPremisses")]
        public string UrlSubdominioOnPremisses { get; set; }

        [JsonProperty("UrlMailGun")]
        public string UrlMailGun { get; set; }

        /// <summary>
        /// If the JSON omits this key, the property keeps the bool default of false, so a missing
        /// flag cannot be told apart from an explicit false; the same holds for the other two
        /// flags.
        /// </summary>
        [JsonProperty("UtilizaInBoleto")]
        public bool UtilizaInBoleto { get; set; }

        [JsonProperty("UtilizaMailgun")]
        public bool UtilizaMailgun { get; set; }

        [JsonProperty("UtilizaKitMobile")]
        public bool UtilizaKitMobile { get; set; }

        [JsonProperty("VersaoFaturamento")]
        public string VersaoFaturamento { get; set; }

        [JsonProperty("VersaoBancoDeDados")]
        public string VersaoBancoDeDados { get; set; }

        [JsonProperty("DataLiberacao")]
        public string DataLiberacao { get; set; }

        /// <summary>
        /// A missing key leaves 0 here, while a JSON null makes Newtonsoft.Json throw, since int
        /// cannot hold null.
        /// </summary>
        [JsonProperty("QuantidadeDispositivos")]
        public int QuantidadeDispositivos { get; set; }
    }
}
