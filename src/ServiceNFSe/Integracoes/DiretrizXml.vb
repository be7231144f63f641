' Builds a lot-submission XML for a list of notes, then stores a single-note XML for each RPS.
' GerarXml runs the flow and MontarXml wraps the shared generator; on failure each one ends the
' open SQL transaction, shows a message and gives False or an empty path.
Imports System.IO
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Namespace Integracoes
Public Class DiretrizXml
    Const nameSpaceXml As String = "http://www.abrasf.org.br/nfse.xsd"

    ''' <summary>
    ''' The generator gets the lot number from vNUMEROLOTE, the namespace constant and version 2.02.
    ''' </summary>
    Private Shared Function MontarXml(listaNotas As List(Of NotaDados), path As String) As Boolean
        Try
            PadraoAbrasf.GerarXmlEnvioLoteRpsV200(listaNotas, CInt(vNUMEROLOTE), path, False, nameSpaceXml, "2.02", True, False, Nothing, False, False, True, False, False, False, 2, False, False, False)
        Catch excXml As Exception
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(excXml, "MontarXml"), MsgBoxStyle.Information, "Informacao")
            Return False
        End Try

        Return True
    End Function

    Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
        Dim arquivo = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, CStr(vCODEMPRESA), "", False)

        Try
            ' Deleting an existing file first means the lot XML is written from scratch.
            If File.Exists(arquivo) Then
                File.Delete(arquivo)
            End If
            If Not MontarXml(listaNotas, arquivo) Then
                Return String.Empty
            End If

            ' Each note is written alone to a temporary file named by its RPS number and series,
            ' saved through GravarXmlRps under the company and lot, and then deleted.
            listaNotas.ForEach(Sub(x)
                                   Dim arquivoTemp = $"{Application.StartupPath}\TempDiretrizXml{x.NumeroRps}_{x.SerieRps}.xml"
                                   MontarXml(New List(Of NotaDados) From {x}, arquivoTemp)
                                   GravarXmlRps(arquivoTemp, CInt(dadosEmpresa.CodEmpresa), CDec(vNUMEROLOTE), CDec(x.NumeroRps), x.SerieRps)
                                   File.Delete(arquivoTemp)
                               End Sub)
        Catch excXml As Exception
            arquivo = String.Empty
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(excXml, "GerarXml"), MsgBoxStyle.Critical, "Erro")
        End Try

        Return arquivo
    End Function
End Class
End Namespace
