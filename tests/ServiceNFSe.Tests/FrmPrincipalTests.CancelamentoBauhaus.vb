Imports ServiceNFSe.Forms
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Enumeradores

Partial Public Class FrmPrincipalTests

    ''' <summary>
    ''' Cancelar NFS-e for BAUHAUS, which cancels by substitution: the user picks the replacing note
    ''' in the picker, the city answers the substituted note with its cancellation date, and its RPS
    ''' is marked cancelled.
    ''' </summary>
    <Fact>
    Public Sub BauhausCancelaPorSubstituicaoPelaJanela()
        Dim cod = NovaEmpresa(Prestadora.BAUHAUS, "/bauhaus", cidade:="ITAPEMA", uf:="SC", ibge:="4208302")
        BancoTeste.Executar("UPDATE ParametrosNFSe SET Usuario = @p1, Senha = @p2 WHERE CodEmpresa = @p0", cod, "prestador" & cod, Funcoes.encrypt("segredo"))
        InserirNota(cod, 401)
        InserirNota(cod, 402)
        Dim mensagens = Janelas.Executar(
            Sub()
                Responder(Of FrmMotivoCancela)(AddressOf MotivoErroNaEmissao)
                Responder(Of FrmSelecionaNotasParaSubstituir)(
                    Sub(seletor)
                        seletor.gridNotas.CurrentCell = seletor.gridNotas.Rows(0).Cells(0)
                        seletor.btnSubstituir.PerformClick()
                    End Sub)
                Dim janela = Abrir(cod)
                Pesquisar(janela, "Enviar Lote Rps", 401, 402)
                janela.btnGerarLote.PerformClick()
                Pesquisar(janela, "Cancelar NFS-e", 401, 401)
                Selecionar(janela)
                janela.btnCancelarNF.PerformClick()
                janela.Close()
            End Sub, DialogResult.Yes)

        Assert.True(mensagens.All(Function(m) m.Contains("Confirma")), String.Join(vbLf, mensagens))
        Assert.Equal("C", Rps(cod, 401, "StatusRps"))
        Assert.Equal("A", Rps(cod, 402, "StatusRps"))
    End Sub
End Class
