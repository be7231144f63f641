// STAND-IN, not the real service: Equiplano's e-NFS web service (SOAP operations es* of
// http://services.enfsws.es with nrVersaoXml and the request document, namespace
// http://www.equiplano.com.br/esnfs, as text in xml; the reply document as text in return) as far
// as ServiceNFSe's Equiplano class calls it, answered from the lots and notes this stand-in keeps:
//  * enviarLoteRpsEnvio: the lot is received (protocolo {nrLote, dtRecebimento, nrProtocolo}) and
//    processed at once: its RPS get their NFS-e, or the RPS's errors are kept for the lot query;
//  * esConsultarSituacaoLoteRpsEnvio (nrLoteRps, stLote 3 with errors / 4 processed),
//    esConsultarLoteRpsEnvio (listaNfse/nfse), esConsultarNfsePorRpsEnvio (nfse), all by the
//    provider (cnpj, idEntidade) and nrProtocolo or rps;
//  * esCancelarNfseEnvio (nrNfse, dsMotivoCancelamento): sucesso and dtCancelamento.
// Refusals: mensagemRetorno/listaErros/erro {cdMensagem, dsMensagem, dsCorrecao}.
using System.Security.Cryptography;
using System.Xml.Linq;

partial class Servicos
{
    const string EquiplanoWs = "http://services.enfsws.es";

    XElement Equiplano(string metodo, XElement req)
    {
        XNamespace es = "http://www.equiplano.com.br/esnfs";
        var raiz = req?.Name.LocalName ?? "";
        var erros = new List<Msg>();
        void Erro(string codigo, string texto, string correcao = null) => erros.Add(new Msg { Codigo = codigo, Mensagem = texto, Correcao = correcao });
        XElement Falhas() => erros.Count == 0 ? null : new XElement("mensagemRetorno", new XElement("listaErros", erros.Select(e =>
            new XElement("erro", new XElement("cdMensagem", e.Codigo), new XElement("dsMensagem", e.Mensagem), e.Correcao == null ? null : new XElement("dsCorrecao", e.Correcao)))));
        XElement Retorno(string nome, params object[] c) => new(XName.Get("return", EquiplanoWs),
            new XElement(es + nome, new XAttribute(XNamespace.Xmlns + "es", es), c, Falhas()).ToString(SaveOptions.DisableFormatting));
        XElement Nfse(Nota n) => new("nfse", new XElement("nrNfse", n.Numero), new XElement("cdAutenticacao", n.Codigo), new XElement("dtEmissaoNfs", n.Emissao.ToString("yyyy-MM-ddTHH:mm:ss")),
            new XElement("nrRps", n.RpsNumero), new XElement("nrEmissorRps", n.RpsSerie),
            n.Cancelamento == null ? null : new XElement("cancelamento", new XElement("dtCancelamento", n.Cancelamento.Value.ToString("yyyy-MM-ddTHH:mm:ss")), new XElement("dsCancelamento", n.CodigoCancelamento)));
        var prestador = req?.Elements().FirstOrDefault(x => x.Name.LocalName is "prestador" or "lote") is XElement p && p.Name.LocalName == "lote" ? D(p, "prestador") : D(req, "prestador");
        var cnpj = Digitos(Filho(prestador, "nrCnpj") is var c1 && c1 != "" ? c1 : Filho(prestador, "cnpj"));
        var entidade = Filho(prestador, "idEntidade");
        if (!CnpjValido(cnpj)) Erro("E01", $"CNPJ do prestador inválido: {cnpj}.", "Informe o CNPJ do prestador com 14 dígitos.");
        // Any numeric idEntidade is accepted in this stub, while the real service only accepts the
        // entity codes the municipality has issued.
        if (!long.TryParse(entidade, out _)) Erro("E02", $"Entidade (idEntidade) inválida: '{entidade}'.", "Informe o código da entidade fornecido pela prefeitura.");
        // The provider's lots and notes are those sent with its CNPJ to its entity.
        var lotes = db.Lotes.Where(l => l.Familia == "equiplano" && l.Cnpj == cnpj && l.Usuario == entidade).ToList();
        var notas = lotes.SelectMany(l => l.Notas).Select(x => db.Notas.First(n => n.Familia == "equiplano" && n.Numero == x)).ToList();
        try
        {
            switch (raiz)
            {
                case "enviarLoteRpsEnvio":
                {
                    var lote = D(req, "lote");
                    var nrLote = Filho(lote, "nrLote");
                    var rpsl = D(lote, "listaRps")?.Elements().Where(x => x.Name.LocalName == "rps").ToList() ?? new();
                    if (nrLote == "") Erro("E10", "Número do lote não informado.");
                    else if (lotes.Any(l => l.NumeroLote == nrLote)) Erro("E11", $"Lote {nrLote} já recebido.", "Envie o lote com outro número.");
                    if (rpsl.Count == 0) Erro("E12", "Lote sem RPS.");
                    else if (Filho(lote, "qtRps") != rpsl.Count.ToString()) Erro("E13", "Quantidade de RPS (qtRps) difere do número de RPS do lote.");
                    if (erros.Count > 0) return Retorno("enviarLoteRpsResposta");
                    var l = new Lote { Familia = "equiplano", Protocolo = NovoProtocolo(), NumeroLote = nrLote, Cnpj = cnpj, Usuario = entidade, Recebimento = DateTime.Now };
                    var novas = new List<Nota>();
                    foreach (var r in rpsl)
                    {
                        var n = new Nota { Familia = "equiplano", Cnpj = cnpj, Im = Filho(D(lote, "prestador"), "nrInscricaoMunicipal"), RpsNumero = Filho(r, "nrRps"), RpsSerie = Filho(r, "nrEmissorRps"),
                                           Valor = Dec(Filho(r, "vlTotalRps")), Iss = Dec(V(r, "vlIssServico")), Aliquota = V(r, "vlAliquota"), Tomador = V(r, "nmTomador"), Xml = SemAssinatura(r).ToString(SaveOptions.DisableFormatting) };
                        var documento = Digitos(V(r, "tomador", "nrDocumento"));
                        var problema = n.RpsNumero == "" ? "Número do RPS não informado."
                            : novas.Any(x => x.RpsNumero == n.RpsNumero && x.RpsSerie == n.RpsSerie) ? $"RPS {n.RpsNumero} repetido no lote."
                            : notas.FirstOrDefault(x => x.RpsNumero == n.RpsNumero && x.RpsSerie == n.RpsSerie) is Nota ja ? $"RPS {n.RpsNumero} já convertido na NFS-e {ja.Numero}."
                            : n.Valor <= 0 ? $"RPS {n.RpsNumero}: valor total inválido."
                            : V(r, "nrServicoItem") is "" or "0" ? $"RPS {n.RpsNumero}: item da lista de serviço não informado."
                            : V(r, "dsDiscriminacaoServico") == "" ? $"RPS {n.RpsNumero}: discriminação do serviço não informada."
                            : documento.Length != (V(r, "tomador", "tpDocumento") == "1" ? 11 : 14) ? $"RPS {n.RpsNumero}: documento do tomador inválido: {documento}."
                            : null;
                        if (problema != null) Erro("E20", problema); else novas.Add(n);
                    }
                    l.Situacao = erros.Count > 0 ? 3 : 4;
                    l.Erros = erros.ToList();
                    if (erros.Count == 0)
                        foreach (var n in novas)
                        {
                            n.Numero = ++db.UltimaNota; n.Codigo = CodigoVerificacao() + RandomNumberGenerator.GetString("0123456789", 6); n.Emissao = DateTime.Now; n.Protocolo = l.Protocolo;
                            db.Notas.Add(n); l.Notas.Add(n.Numero);
                        }
                    db.Lotes.Add(l);
                    erros.Clear(); // the RPS's errors come with the lot query
                    return Retorno("enviarLoteRpsResposta", new XElement("protocolo", new XElement("nrLote", l.NumeroLote),
                        new XElement("dtRecebimento", l.Recebimento.ToString("yyyy-MM-ddTHH:mm:ss")), new XElement("nrProtocolo", l.Protocolo)));
                }
                case "esConsultarSituacaoLoteRpsEnvio":
                case "esConsultarLoteRpsEnvio":
                {
                    var l = lotes.FirstOrDefault(x => x.Protocolo == Filho(req, "nrProtocolo"));
                    if (erros.Count == 0 && l == null) Erro("E30", $"Protocolo {Filho(req, "nrProtocolo")} não encontrado para o prestador.");
                    var resposta = raiz.Replace("Envio", "Resposta");
                    if (erros.Count > 0) return Retorno(resposta);
                    if (raiz == "esConsultarSituacaoLoteRpsEnvio") return Retorno(resposta, new XElement("nrLoteRps", l.NumeroLote), new XElement("stLote", l.Situacao));
                    erros.AddRange(l.Erros);
                    return Retorno(resposta, new XElement("nrLoteRps", l.NumeroLote), erros.Count > 0 ? null : new XElement("listaNfse", l.Notas.Select(x => Nfse(notas.First(n => n.Numero == x)))));
                }
                case "esConsultarNfsePorRpsEnvio":
                {
                    var rps = D(req, "rps");
                    var n = notas.LastOrDefault(x => x.RpsNumero == Filho(rps, "nrRps") && x.RpsSerie == Filho(rps, "nrEmissorRps"));
                    if (erros.Count == 0 && n == null) Erro("E40", $"RPS {Filho(rps, "nrRps")} do emissor {Filho(rps, "nrEmissorRps")} não encontrado.");
                    return Retorno("esConsultarNfsePorRpsResposta", erros.Count > 0 ? null : Nfse(n));
                }
                case "esCancelarNfseEnvio":
                {
                    var n = notas.FirstOrDefault(x => x.Numero.ToString() == Filho(req, "nrNfse"));
                    if (erros.Count == 0)
                    {
                        if (n == null) Erro("E50", $"NFS-e {Filho(req, "nrNfse")} não encontrada para o prestador.");
                        else if (n.Cancelamento != null) Erro("E51", $"NFS-e {n.Numero} já está cancelada.");
                        else if (Filho(req, "dsMotivoCancelamento") == "") Erro("E52", "Motivo do cancelamento não informado.");
                    }
                    if (erros.Count > 0) return Retorno("esCancelarNfseResposta", new XElement("sucesso", "false"));
                    n.Cancelamento = DateTime.Now;
                    n.CodigoCancelamento = Filho(req, "dsMotivoCancelamento");
                    return Retorno("esCancelarNfseResposta", new XElement("sucesso", "true"), new XElement("dtCancelamento", n.Cancelamento.Value.ToString("yyyy-MM-ddTHH:mm:ss")));
                }
                default:
                    throw new InvalidOperationException($"Operação {metodo} ({raiz}) não suportada por este stand-in.");
            }
        }
        finally { Gravar(); }
    }
}
