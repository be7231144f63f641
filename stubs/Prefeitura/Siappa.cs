// STAND-IN, not the real service: SIAPPA's GeneXus web services of Itupeva (namespace PNFSE), the
// pre-numbered NFS-e ("pnfse"): the city hands the taxpayer blocks of registrations (block,
// sequence, validation code), and each registration becomes one NFS-e when it is used.
//  * ws_gera_nfse_x_pnfse.Execute (Sdt_ws_001_in...): issues the NFS-e of the registration sent,
//    refusing a registration already used by that CNPJ, a missing password, registration or value;
//  * ws_consulta_nfse_x_pnfse.Execute (Sdt_ws_003_in...): the NFS-e that registration became;
//  * ws_cancela_nfse_x_pnfse.Execute (Sdt_ws_002_in...): cancels that NFS-e (number and its code).
// Replies: Sdt_ws_00x_out... with status_retorno S/N, codigo_retorno and msg_retorno; every field is
// sent, empty when it does not apply (as GeneXus does, and as the program's proxy needs).
using System.Xml.Linq;

partial class Servicos
{
    const string SiappaWs = "PNFSE";

    XElement Siappa(string operacao, XElement op)
    {
        XNamespace ns = SiappaWs;
        var numeroWs = operacao.StartsWith("ws_gera") ? "001" : operacao.StartsWith("ws_cancela") ? "002" : "003";
        var tipo = numeroWs switch { "001" => "gera", "002" => "canc", _ => "cons" };
        var pedido = op.Elements().First();
        string P(string campo) => Filho(pedido, $"ws_{numeroWs}_in_{campo}");
        var cnpj = Digitos(P("prest_cnpj"));
        var registro = $"{P("pnfse_bloco_seq")}/{P("pnfse_det_seq")}/{P("pnfse_det_cod_val")}";
        var campos = numeroWs == "002" ? new[] { "status_retorno", "msg_retorno" }
            : new[] { "status_retorno", "codigo_retorno", "msg_retorno", "nfse_numero", "nfse_codigo_validacao", "nfse_data_hora", "nfse_mes_p_a", "nfse_ano_p_a",
                      numeroWs == "001" ? "nfse_codigo_atividade" : "nfse_cod_atividade", "nfse_codigo_especie", "nfse_valor_issqn", "nfse_url_emissao" };
        XElement Saida(Dictionary<string, object> valores) =>
            new(ns + $"Sdt_ws_{numeroWs}_out_{tipo}_nfse_x_pnfse", campos.Select(c => new XElement(ns + $"ws_{numeroWs}_out_{c}", valores.GetValueOrDefault(c, ""))));
        XElement Recusa(string codigo, string mensagem) => Saida(new() { ["status_retorno"] = "N", ["codigo_retorno"] = codigo, ["msg_retorno"] = mensagem });
        Dictionary<string, object> DaNota(Nota n) => new()
        {
            ["status_retorno"] = "S", ["codigo_retorno"] = "0", ["msg_retorno"] = n.Cancelamento == null ? "NFS-e emitida." : "NFS-e cancelada.",
            ["nfse_numero"] = n.Numero, ["nfse_codigo_validacao"] = n.Codigo, ["nfse_data_hora"] = n.Emissao.ToString("yyyy-MM-ddTHH:mm:ss"),
            ["nfse_mes_p_a"] = n.Emissao.Month, ["nfse_ano_p_a"] = n.Emissao.Year, ["nfse_codigo_atividade"] = n.Aliquota, ["nfse_cod_atividade"] = n.Aliquota,
            ["nfse_codigo_especie"] = n.RpsTipo, ["nfse_valor_issqn"] = F2(n.Iss),
            ["nfse_url_emissao"] = $"{urlPedido}?nfse={n.Numero}&validacao={n.Codigo}",
        };

        if (!CnpjValido(cnpj)) return Recusa("10", $"CNPJ do prestador {P("prest_cnpj")} inválido.");
        if (P("pnfse_senha") == "") return Recusa("11", "Senha do contribuinte não informada.");
        if (P("pnfse_bloco_seq") is "" or "0" || P("pnfse_det_seq") is "" or "0" || P("pnfse_det_cod_val") == "")
            return Recusa("12", "Registro do bloco (bloco, sequência e código de validação) não informado.");
        var nota = db.Notas.FirstOrDefault(n => n.Familia == "siappa" && n.Cnpj == cnpj && n.RpsNumero == registro);
        try
        {
            switch (numeroWs)
            {
                case "001":
                    if (nota != null) return Recusa("20", $"Registro {registro} já utilizado na NFS-e {nota.Numero}.");
                    var valor = Dec(P("nfse_valor_bruto"));
                    if (valor <= 0) return Recusa("21", "Valor bruto da NFS-e inválido.");
                    if (P("nfse_desc_resumida") == "") return Recusa("22", "Descrição do serviço não informada.");
                    if (P("tom_cpf_cnpj") == "") return Recusa("23", "CPF/CNPJ do tomador não informado.");
                    nota = new Nota
                    {
                        Familia = "siappa", Cnpj = cnpj, RpsNumero = registro, RpsTipo = "1", Numero = ++db.UltimaNota, Codigo = CodigoVerificacao(), Emissao = DateTime.Now,
                        Valor = valor, Iss = Math.Round(valor * Math.Max(Dec(P("nfse_aliquota_aplicada")), 0) / 100, 2), Aliquota = P("nfse_cod_atividade"),
                        Tomador = P("tom_nome_rso"), Xml = pedido.ToString(SaveOptions.DisableFormatting),
                    };
                    db.Notas.Add(nota);
                    return Saida(DaNota(nota));
                case "003":
                    return nota == null ? Recusa("30", $"Registro {registro} sem NFS-e emitida.") : Saida(DaNota(nota));
                default:
                    var numero = P("nfse_numero");
                    if (nota == null || nota.Numero.ToString() != numero)
                        return Recusa("40", $"NFS-e {numero} não encontrada para o registro {registro}.");
                    if (P("nfse_codigo_validacao") != nota.Codigo) return Recusa("41", $"Código de validação da NFS-e {numero} não confere.");
                    if (nota.Cancelamento != null) return Recusa("42", $"NFS-e {numero} já está cancelada.");
                    nota.Cancelamento = DateTime.Now;
                    return Saida(new() { ["status_retorno"] = "S", ["msg_retorno"] = $"NFS-e {numero} cancelada." });
            }
        }
        finally { Gravar(); }
    }
}
