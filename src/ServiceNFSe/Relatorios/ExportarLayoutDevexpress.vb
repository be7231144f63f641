' Renders two DevExpress reports to PDF files at a given path. Each method loads the report
' layout, binds a one-item list built from shared company and configurator data, builds the
' document, then exports it, disposing the report on exit.
Imports DevExpress.XtraPrinting

Namespace Relatorios
    Public Class ExportarLayoutDevexpress
        Public Shared Sub ExportarCriticaOS(ByVal path As String, ByVal planilhaOS As String)
            Using relatorioCriticaOS As New RelatorioCriticaOS
                relatorioCriticaOS.CarregarLayout()

                ' CInt throws if planilhaOS is not numeric; the single-item list yields one
                ' record.
                Dim Dados = New List(Of Models.RelatorioCriticaOSView) From {
                    New Models.RelatorioCriticaOSView(Util.Funcoes.dadosConfigurador, Util.Funcoes.dadosEmpresa, CInt(planilhaOS))
                }
                relatorioCriticaOS.DataSource = Dados

                relatorioCriticaOS.CreateDocument()
                relatorioCriticaOS.ExportToPdf(path)
            End Using
        End Sub

        Public Shared Sub ExportarGestaoRisco(ByVal path As String, ByVal nota As Models.NotaDadosRelatorio)
            Using relatorioGestaoRisco As New RelatorioGestaoRisco
                relatorioGestaoRisco.CarregarLayout()

                ' CInt on client code and note number fails on non-numeric or out-of-range values.
                Dim Dados = New List(Of Models.RelatorioGestaoRiscoView) From {
                    New Models.RelatorioGestaoRiscoView(CInt(nota.ClienteCodigo), CInt(nota.NumeroNota), Util.Funcoes.dadosEmpresa, Util.Funcoes.dadosConfigurador)
                }
                relatorioGestaoRisco.DataSource = Dados

                relatorioGestaoRisco.CreateDocument()
                relatorioGestaoRisco.ExportToPdf(path)
            End Using
        End Sub
    End Class
End Namespace
