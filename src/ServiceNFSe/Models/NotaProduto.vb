' Gathers the product invoices tied to a grouped receivable and turns them into DANFE or DANFCe
' PDFs. ObtemNotasProduto reads invoice XML from the receivable's other sheets and, when a
' DadosEntidades setting is present, also from deliveries of the related service orders. It keeps
' one entry per distinct XML across both queries. GerarDanfe and GerarDanfce then render each
' entry into the given directory and return the paths of the PDFs that exist afterwards.
' AdicionarParametrosLista expands the sheet lists into numbered SQL parameters for both IN
' clauses.
Imports System.Data.SqlClient
Imports System.IO
Imports ServiceNFSe.Util

Namespace Models
Public Class NotaProduto

    Public Property Xml As String = String.Empty
    Public Property Numero As String = String.Empty
    Public Property Serie As String = String.Empty

    ''' <summary>
    ''' A row is kept only when its XML is non-blank and not already in the list. Rows without an
    ''' NFC-e URL are always eligible. Rows with one are taken only when notaFiscalConsumidor is
    ''' True. So with False the result holds only non-consumer invoices; with True it holds both
    ''' kinds.
    ''' </summary>
    Public Shared Function ObtemNotasProduto(codEmpresa As Integer, planilhaCRA As Integer, ByRef planilhasNotaServico As List(Of String), Optional notaFiscalConsumidor As Boolean = False) As List(Of NotaProduto)
        Dim listNotaProduto = New List(Of NotaProduto)

        Try

            Using comm As SqlCommand = New SqlCommand("", strConn1)
                ' The sheets listed in planilhasNotaServico are excluded, so only sheets grouped
                ' under the same receivable but not passed in by the caller are read.
                comm.CommandText = $"SELECT NFS.ProcNFE, NFS.NúmeroNota, NFS.Série, NFS.URLNFCe
                                             FROM ContasReceberAgrupadas AS CRA
                                             JOIN NotasFiscaisSaída AS NFS ON NFS.Planílha = CRA.Planílha
                                            WHERE CRA.Empresa = @CodEmpresa
                                              AND CRA.DuplAgrupada = @PlanilhaCRA
                                              AND CRA.Planílha NOT IN ({AdicionarParametrosLista(comm, "PlanilhaServico", planilhasNotaServico)})"

                comm.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
                comm.Parameters.AddWithValue("@PlanilhaCRA", planilhaCRA)

                Dim oDR = comm.ExecuteReader
                Try
                    With oDR
                        If .HasRows Then
                            Do While oDR.Read
                                Dim xmlNota As String = oDR("ProcNFE").ToString()
                                Dim notaFiscalConsumidorPlanilhaCRA As String = oDR("URLNFCe").ToString()

                                ' Duplicates are found by comparing full XML text against each
                                ' entry already collected, so two sheets pointing at the same
                                ' invoice XML add it once.
                                If notaFiscalConsumidor And Not String.IsNullOrWhiteSpace(notaFiscalConsumidorPlanilhaCRA) _
                                    AndAlso Not String.IsNullOrWhiteSpace(xmlNota) _
                                    AndAlso Not Aggregate nota In listNotaProduto Into Any(nota.Xml = xmlNota) Then

                                    Dim novaNota = New NotaProduto
                                    novaNota.Xml = xmlNota
                                    novaNota.Numero = oDR("NúmeroNota").ToString()
                                    novaNota.Serie = oDR("Série").ToString()
                                    listNotaProduto.Add(novaNota)

                                ElseIf String.IsNullOrWhiteSpace(notaFiscalConsumidorPlanilhaCRA) _
                                    AndAlso Not String.IsNullOrWhiteSpace(xmlNota) _
                                    AndAlso Not Aggregate nota In listNotaProduto Into Any(nota.Xml = xmlNota) Then

                                    Dim novaNota = New NotaProduto
                                    novaNota.Xml = xmlNota
                                    novaNota.Numero = oDR("NúmeroNota").ToString()
                                    novaNota.Serie = oDR("Série").ToString()
                                    listNotaProduto.Add(novaNota)

                                End If
                            Loop
                        End If
                    End With
                Finally
                    If oDR.IsClosed = False Then oDR.Close()
                End Try
            End Using

            ' The second query depends on a DadosEntidades lookup for the current unit; any result
            ' other than "0" enables it.
            If pesquisa("Codigo", "DadosEntidades", $"CodEntidade = 131 AND Unidade = {dadosEmpresa.Unidade}").ToString().Trim() <> "0" Then

                Dim listaPlanilhasOS = New List(Of String)
                ' Each service sheet is mapped to its service order sheet through PlaService. A
                ' sheet with no order contributes an empty string, which is still sent as a
                ' parameter.
                For Each Planilha As String In planilhasNotaServico
                    listaPlanilhasOS.Add(NZ(pesquisa("Planílha", "OSs", "PlaService=" & Planilha), "").ToString)
                Next

                Using comm As SqlCommand = New SqlCommand("", strConn1)
                    ' Only invoices with status A for this company are read, and only when their
                    ' sheet is a delivery sheet of one of those service orders. The rows go
                    ' through the same filter and into the same list, so duplicates of the first
                    ' query are skipped too.
                    comm.CommandText = $"SELECT ProcNFE, NúmeroNota, Série, URLNFCe FROM NotasFiscaisSaída
                                            WHERE Status='A' AND Empresa=@Empresa AND (Planílha IN (SELECT PlanílhaEntrega FROM OSEntregas WHERE PlanílhaOS IN ({AdicionarParametrosLista(comm, "PlanilhaOS", listaPlanilhasOS)})))"
                    comm.Parameters.AddWithValue("@Empresa", codEmpresa)
                    ' A new reader is safe to open here because the first one was closed in its
                    ' Finally block.
                    Dim oDR = comm.ExecuteReader
                    Try
                        With oDR
                            If .HasRows Then
                                Do While oDR.Read
                                    Dim xmlNota As String = oDR("ProcNFE").ToString()
                                    Dim notaFiscalConsumidorPlanilhaCRA As String = oDR("URLNFCe").ToString()

                                    If notaFiscalConsumidor And Not String.IsNullOrWhiteSpace(notaFiscalConsumidorPlanilhaCRA) _
                                        AndAlso Not String.IsNullOrWhiteSpace(xmlNota) _
                                        AndAlso Not Aggregate nota In listNotaProduto Into Any(nota.Xml = xmlNota) Then

                                        Dim novaNota = New NotaProduto
                                        novaNota.Xml = xmlNota
                                        novaNota.Numero = oDR("NúmeroNota").ToString()
                                        novaNota.Serie = oDR("Série").ToString()
                                        listNotaProduto.Add(novaNota)
                                    ElseIf String.IsNullOrWhiteSpace(notaFiscalConsumidorPlanilhaCRA) _
                                        AndAlso Not String.IsNullOrWhiteSpace(xmlNota) _
                                        AndAlso Not Aggregate nota In listNotaProduto Into Any(nota.Xml = xmlNota) Then

                                        Dim novaNota = New NotaProduto
                                        novaNota.Xml = xmlNota
                                        novaNota.Numero = oDR("NúmeroNota").ToString()
                                        novaNota.Serie = oDR("Série").ToString()
                                        listNotaProduto.Add(novaNota)
                                    End If
                                Loop
                            End If
                        End With
                    Finally
                        If oDR.IsClosed = False Then oDR.Close()
                    End Try
                End Using
            End If

        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, $"NotaProduto.BuscarXmlsNotasProdutos()"), MsgBoxStyle.Information, "Atenção")
        End Try

        Return listNotaProduto
    End Function

    Private Shared Function AdicionarParametrosLista(comm As SqlCommand, prefixo As String, valores As List(Of String)) As String
        Dim nomesParametros = New List(Of String)
        For indice As Integer = 0 To valores.Count - 1
            Dim nomeParametro As String = $"@{prefixo}{indice}"
            ' Values are bound as strings, as they are held in the list.
            comm.Parameters.AddWithValue(nomeParametro, valores(indice))
            nomesParametros.Add(nomeParametro)
        Next
        Return String.Join(", ", nomesParametros)
    End Function

    ''' <summary>
    ''' Writes Danfe{Numero}.pdf per note, so two notes with the same number overwrite each other's
    ''' file in one directory. An exception stops the loop, but paths already added are still
    ''' returned.
    ''' </summary>
    Public Shared Function GerarDanfe(listaDeNotaProduto As List(Of NotaProduto), diretorio As String) As List(Of String)
        Dim listArquivoDanfe As New List(Of String)
        Try

            For Each item In listaDeNotaProduto
                Dim arquivoDanfePDF As String = $"{IncluirDelimitadorDiretorio(diretorio)}Danfe{item.Numero}.pdf"
                Dim caminhoXML As String = String.Empty
                Dim Util As NFe_Util_2G.Util = New NFe_Util_2G.Util
                Dim caminhoLogo As String = ""
                ' When a logo is configured it is saved to the same temp file on every iteration;
                ' otherwise an empty logo path is passed.
                If dadosConfigurador.LogoDanfe IsNot Nothing Then
                    caminhoLogo = $"{Path.GetTempPath()}logoEmpresaDanfe.png"
                    dadosConfigurador.LogoDanfe.Save(caminhoLogo)
                End If

                ' The XML content itself is passed, not a file path, and the PDF goes to
                ' arquivoDanfePDF.
                Util.geraPdfDANFE(item.Xml, caminhoLogo, "S", "S", "N", "", "T", arquivoDanfePDF, caminhoXML)

                ' Only files actually produced are reported, so a silent generation failure just
                ' leaves that note out.
                If File.Exists(arquivoDanfePDF) Then
                    listArquivoDanfe.Add(arquivoDanfePDF)
                End If
            Next

        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, $"NotaProduto.GerarDanfe()"), MsgBoxStyle.Information, "Atenção")
        End Try

        Return listArquivoDanfe

    End Function

    ''' <summary>
    ''' Uses the shared spdNFCe component, setting its server files, template, texts and manual
    ''' version from the Dependencias\NFCe_Util folder under the startup path before each export.
    ''' Output is Danfce{Numero}.pdf per note, and a failure stops the loop while keeping earlier
    ''' paths.
    ''' </summary>
    Public Shared Function GerarDanfce(listaDeNotaProduto As List(Of NotaProduto), diretorio As String) As List(Of String)
        Dim listArquivoDanfce As New List(Of String)
        Try


            For Each item In listaDeNotaProduto
                Dim arquivoDanfePDF As String = $"{IncluirDelimitadorDiretorio(diretorio)}Danfce{item.Numero}.pdf"
                Dim caminhoXML As String = String.Empty

                With spdNFCe
                    Dim dllPath As String = $"{Application.StartupPath}\Dependencias"

                    .ArquivoServidoresHom = $"{dllPath}\NFCe_Util\nfceServidoresHom.ini"
                    .ArquivoServidoresProd = $"{dllPath}\NFCe_Util\nfceServidoresProd.ini"
                    .ModeloDanfce = $"{dllPath}\NFCe_Util\retrato.rtm"
                    .FraseContingencia = "Danfe em contingência - Impresso em decorrência de problemas técnicos"
                    .FraseHomologacao = "SEM VALOR FISCAL"
                    .VersaoManual = NFCeX.VersaoManualNFCe.vm60

                    .AnexarDanfcePDF = True
                    .ExibirDetalhamento = True

                    .QtdeCopias = 1

                    ' Exports one copy of the note's XML through the retrato.rtm template straight
                    ' to the PDF path.
                    .ExportarDanfce("1", item.Xml, .ModeloDanfce, 1, arquivoDanfePDF)
                End With

                ' The returned list holds only paths whose PDF exists after export.
                If File.Exists(arquivoDanfePDF) Then
                    listArquivoDanfce.Add(arquivoDanfePDF)
                End If
            Next

        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, $"NotaProduto.GerarDanfce()"), MsgBoxStyle.Information, "Atenção")
        End Try

        Return listArquivoDanfce

    End Function

End Class
End Namespace
