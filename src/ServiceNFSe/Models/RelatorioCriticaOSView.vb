' Gathers all data for the order critique report of one service order sheet in its constructor.
' The OS settings are read first because their flags decide which optional lists are loaded. Lists
' whose flag is off stay Nothing, so report code must allow for that.
Imports System.Data.SqlClient
Imports ServiceNFSe.Util

Namespace Models
Public Class RelatorioCriticaOSView
    Property ParametrosNFSe As ConfiguracaoEmpresa
    Property Empresa As Empresa
    Property Configuracoes As ConfiguracoesOS
    Property DadosOrdemServico As DadosOS
    Property Produtos As List(Of ProdutoOS)
    Property Servicos As List(Of ServicoOS)
    Property ProdutosRetirar As List(Of ProdutoRetirarOS)
    Property EventosAlmoxarifado As List(Of EventoAlmoxarifadoOS)
    Property ProblemasExecucao As List(Of ProblemaExecucaoOS)
    Property Atendimentos As List(Of AtendimentoOS)
    Property Comparativo As List(Of ComparativoOrcadoXOS)

    Public Sub New(parametrosNFSe As ConfiguracaoEmpresa,
                   dadosEmpresa As Empresa,
                   planilhaOS As Integer)
        Try
            Me.ParametrosNFSe = parametrosNFSe
            Me.Empresa = dadosEmpresa

            Me.Configuracoes = ConfiguracoesOS.RetornaConfiguracoesOS()

            ' Main order data is loaded before the comparison below, since it supplies the budget
            ' sheet number.
            Me.DadosOrdemServico = DadosOS.RetornaDadosOS(planilhaOS, Configuracoes)

            ' Services and products are loaded for every report, whatever the settings.
            Me.Servicos = ServicoOS.ObtemServicosOS(planilhaOS)

            Me.Produtos = ProdutoOS.RetornaListaProdutosOS(planilhaOS)

            If Configuracoes.ExibeProdutosRetirar Then
                Me.ProdutosRetirar = ProdutoRetirarOS.ObtemProdutosRetirarOS(planilhaOS)
            End If

            If Configuracoes.ExibeEventosAlmoxarifado Then
                Me.EventosAlmoxarifado = EventoAlmoxarifadoOS.ObtemEventosAlmoxarifado(planilhaOS)
            End If

            If Configuracoes.ExibeProblemasExecucaoOS Then
                ' ExibeProblemasEmpresa is passed on so that problems of company origin are
                ' included only when that setting is on.
                Me.ProblemasExecucao = ProblemaExecucaoOS.ObtemProblemasExecucaoOS(planilhaOS, Configuracoes.ExibeProblemasEmpresa)
            End If

            If Configuracoes.ExibeAtendimentoOs Then
                Me.Atendimentos = AtendimentoOS.ObtemAtendimentoOS(planilhaOS)
            End If

            If Configuracoes.ExibeComparativoOrcado Then
                Me.Comparativo = ComparativoOrcadoXOS.ObtemComparativoOrcadoXOS(planilhaOS, DadosOrdemServico.PlanilhaOrcamento)
            End If
        Catch ex As Exception
            ' The shown loaders report their own errors and return lists. Whatever reaches here is
            ' rethrown to the caller.
            Throw ex
        End Try
    End Sub
End Class
End Namespace
