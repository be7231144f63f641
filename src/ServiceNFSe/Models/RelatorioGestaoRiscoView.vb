' Builds the data for the risk management report of one client invoice and exports it as a PDF.
' The constructor loads client, invoice, vehicles and monthly services in a fixed order, because
' vehicles use the invoice period and services use the loaded vehicles. GerarLayoutGestaoRisco
' wraps one such view in a list, binds it to the DevExpress report and writes the PDF.
Imports System.Data.SqlClient
Imports ServiceNFSe.Util
Imports DevExpress.XtraReports.UI

Namespace Models
Public Class RelatorioGestaoRiscoView


#Region "Properties"
    Public Property Veiculos As List(Of DadosVeiculo)
    Public Property Cliente As List(Of DadosCliente)
    Public Property NotaFiscal As List(Of DadosNotaFiscal)
    Public Property Empresa As Empresa
    Public Property ParametrosNFSe As ConfiguracaoEmpresa
    Public Property Servicos As List(Of DadosServicosMensal)
#End Region

    Sub New(codCliente As Integer,
            numeroNota As Integer,
            dadosEmpresaGr As Empresa,
            dadosParametrosNfse As ConfiguracaoEmpresa)

        Me.Cliente = DadosCliente.ListarDadosCliente(codCliente)
        Me.Empresa = dadosEmpresaGr
        Me.ParametrosNFSe = dadosParametrosNfse
        Me.NotaFiscal = DadosNotaFiscal.ListarDadosNotaFiscal(codCliente,
                                                              numeroNota,
                                                              CInt(dadosEmpresaGr.CodEmpresa))
        ' Only the first invoice row supplies the period. An empty invoice list makes this index
        ' throw.
        Me.Veiculos = DadosVeiculo.ListarDadosVeiculo(codCliente,
                                                        Me.NotaFiscal(0).PeriodoTotalDias,
                                                        Me.NotaFiscal(0).PeriodoFinal,
                                                        Me.NotaFiscal(0).PeriodoInicial)
        Me.Servicos = DadosServicosMensal.ListarDadosServicosMensal(codCliente,
                                                                    Me.NotaFiscal(0).PeriodoFinal,
                                                                    Me.Veiculos,
                                                                    CInt(dadosEmpresaGr.CodEmpresa))
    End Sub

    Public Shared Sub GerarLayoutGestaoRisco(nota As NotaDadosRelatorio,
                                             diretorioGravacao As String)

        Using relatorioGr As New RelatorioGestaoRisco
            relatorioGr.CarregarLayout()

            Dim list As New List(Of RelatorioGestaoRiscoView)
            ' Company and configuration come from dadosEmpresa and dadosConfigurador, not from the
            ' nota. Only the client code and note number are taken from it.
            list.Add(New RelatorioGestaoRiscoView(nota.ClienteCodigo,
                                                  nota.NumeroNota,
                                                  dadosEmpresa,
                                                  dadosConfigurador))
            relatorioGr.DataSource = list

            ' CreateDocument must run after DataSource is set, so the pages are built from this
            ' data before ExportToPdf writes them to the given path.
            relatorioGr.CreateDocument()
            relatorioGr.ExportToPdf(diretorioGravacao)
        End Using
    End Sub

End Class
End Namespace
