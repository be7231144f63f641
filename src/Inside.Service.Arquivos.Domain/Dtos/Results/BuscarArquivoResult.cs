using System;
using System.Collections.Generic;

namespace Inside.Service.Arquivos.Domain.Dtos.Results
{
    /// <summary>
    /// The files found under a folder of the storage: path in the storage and last change.
    /// </summary>
    public class BuscarArquivoResult
    {
        public List<Arquivo> Arquivos { get; set; } = new List<Arquivo>();

        public class Arquivo
        {
            public string NomeArquivo { get; set; }
            public DateTime DataModificacao { get; set; }
        }
    }
}
