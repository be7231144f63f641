' Writes a batch of notes into an indented XML service declaration file encoded as ISO-8859-1, and
' returns that file's path, or an empty string if writing fails. The path comes from a shared
' helper that takes the send-batch service and the current batch, note range, series and company
' values held in Util.Funcoes, so those values must be set before the call. The first note fixes
' the reference year and month for the whole declaration, and each note in the list becomes one
' itemDeServico element.
Imports System.Collections.Generic
Imports System.Xml
Imports System.IO
Imports System.Text
Imports ServiceNFSe.Models
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports ServiceNFSe.br.gov.uberlandia


Namespace Integracoes
    Public Class PalmasTo

        Public Shared Function GerarXml(lista As List(Of NotaDados)) As String

            Dim NomeArquivoXML As String
            Dim BelvaroXML As XmlTextWriter

            ' The same shared values always give the same path, so a later run overwrites the
            ' earlier file.
            NomeArquivoXML = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, _
                                                                Util.Funcoes.vNUMEROLOTE, Util.Funcoes.vNOTAi, _
                                                                Util.Funcoes.vNOTAf, Util.Funcoes.vSERIE, _
                                                                Util.Funcoes.vCODEMPRESA, "", False)

            ' The old file is removed before the writer is created, so the output holds only this
            ' batch.
            If File.Exists(NomeArquivoXML) Then File.Delete(NomeArquivoXML)
            BelvaroXML = New XmlTextWriter(NomeArquivoXML, Encoding.GetEncoding("ISO-8859-1"))
            BelvaroXML.Formatting = Formatting.Indented

            Dim nota As NotaDados = Nothing
            ' The list must hold at least one note; this read happens before the Try, so an empty
            ' list raises here instead of in the handler.
            nota = lista.Item(0)

            Try
                BelvaroXML.WriteStartDocument()
                BelvaroXML.WriteStartElement("DeclaracaoDeServicoDms")
                BelvaroXML.WriteStartElement("contribuinte")
                BelvaroXML.WriteElementString("cgc", Util.Funcoes.dadosEmpresa.CNPJ)
                BelvaroXML.WriteEndElement()

                BelvaroXML.WriteStartElement("servicoDms")
                ' The date text is cut to its first 10 characters before parsing, and the month is
                ' padded, so March becomes 03.
                BelvaroXML.WriteElementString("anoDeReferencia", (Year(CDate((Microsoft.VisualBasic.Left(CDate(nota.DataEmissao), 10))))))
                BelvaroXML.WriteElementString("mesDeReferencia", Month(CDate((Microsoft.VisualBasic.Left(CDate(nota.DataEmissao), 10)))).ToString.PadLeft(2, "0"))
                BelvaroXML.WriteElementString("tipo", "1")
                BelvaroXML.WriteElementString("tipoDeDeclaracao", "0")
                BelvaroXML.WriteElementString("situacao", "0")
                BelvaroXML.WriteEndElement()
                BelvaroXML.WriteStartElement("itensDeServico")
                For i As Integer = 0 To lista.Count - 1
                    Dim nota1 As NotaDados
                    nota1 = lista.Item(i)

                    With BelvaroXML
                        .WriteStartElement("itemDeServico")
                        ' Removes the words Cpf and Cnpj from the document field, leaving only the
                        ' number.
                        .WriteElementString("cnpjPrestadorTomador", nota1.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                        .WriteElementString("razaoSocialDePrestadorTomadorNaoCadastrado", Microsoft.VisualBasic.Left(nota1.ClienteRazao, 75))
                        .WriteElementString("numeroDaNotaFiscal", nota1.NumeroRps)
                        .WriteElementString("serieDaNotaFiscal", nota1.SerieRps)
                        .WriteElementString("dataDaNotaFiscal", Format(CDate(Microsoft.VisualBasic.Left(nota1.DataEmissao, 10)), "yyyy/MM/dd"))
                        .WriteElementString("historicoDaNotaFiscal", Microsoft.VisualBasic.Left(nota1.DiscriminacaoServico, 250))
                        ' The same BaseISS value fills both the note value and the tax base, with
                        ' two decimals in the Brazilian culture.
                        .WriteElementString("valorDaNotaFiscal", nota1.BaseISS.ToString("F2", Util.Funcoes.CultureInfoBr))
                        .WriteElementString("baseDeCalculo", nota1.BaseISS.ToString("F2", Util.Funcoes.CultureInfoBr))
                        ' The rate is stored as a fraction, so 0.05 is written as 5.00.
                        .WriteElementString("aliquota", Format((nota1.AliquotaISS * 100), "0.00"))
                        ' Puts a dot between the first two and the last two characters, so 0107
                        ' becomes 01.07.
                        .WriteElementString("codigoDoServico", Microsoft.VisualBasic.Left(nota1.ItemListaServico, 2) & "." & Microsoft.VisualBasic.Right(nota1.ItemListaServico, 2))
                        If nota1.DeduzISS Then
                            .WriteElementString("recolhidoPeloTomador", "1")
                        Else
                            .WriteElementString("recolhidoPeloTomador", "0")
                        End If
                        ' Only status "1" marks the note as active; any other status is written as
                        ' cancelled.
                        If nota1.Status = "1" Then
                            .WriteElementString("notaFiscalCancelada", "0")
                        Else
                            .WriteElementString("notaFiscalCancelada", "1")
                        End If
                        .WriteFullEndElement()
                    End With
                Next
                BelvaroXML.Close()

            Catch ex As Exception

                If (Not (BelvaroXML Is Nothing)) Then
                    BelvaroXML.Close()
                End If

                ' An empty path tells the caller the file is not usable; the shared SQL
                ' transaction is ended before the error is shown.
                NomeArquivoXML = ""
                Util.Funcoes.finalizarSqlTransaction()
                MsgBox("Erro N°:   " & Err.Number & vbNewLine & ex.Message, MsgBoxStyle.Critical, "Informação")

            End Try

            ' On success this is the path that was just written.
            Return NomeArquivoXML

        End Function
    End Class
End Namespace
