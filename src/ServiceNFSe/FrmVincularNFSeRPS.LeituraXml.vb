Imports System.Globalization
Imports System.Xml
Imports ServiceNFSe.Util.Funcoes

Partial Public Class FrmVincularNFSeRPS
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lê a NFS-e do XML (já normalizado) numa tabela de uma linha com as colunas que a tela usa:
    ''' NumeroNFSe, CodigoVerificacao, DataEmissaoNFSe, DataCompetencia, ISSRetido ("SIM"/"NÃO"),
    ''' ValorISS, UrlNFSe, DocPrestador, DocTomador, IMPrestador, BaseCalculo e ValorNFSe (os valores
    ''' ficam como estão no XML). Lê o leiaute ABRASF (InfNfse) e o do padrão nacional (infNFSe);
    ''' para outro leiaute, ou XML sem esses dados, retorna Nothing.
    ''' </summary>
    Private Function RetornaDataTable(prestadora As Enumeradores.Prestadora, pathArquivoXml As String) As DataTable
        Try
            Dim xml As New XmlDocument
            xml.Load(pathArquivoXml)

            Dim tabela As New DataTable("NFSe")
            For Each coluna In {"NumeroNFSe", "CodigoVerificacao"}
                tabela.Columns.Add(coluna, GetType(String))
            Next
            tabela.Columns.Add("DataEmissaoNFSe", GetType(Date))
            For Each coluna In {"DataCompetencia", "ISSRetido", "ValorISS", "UrlNFSe", "DocPrestador", "DocTomador", "IMPrestador", "BaseCalculo", "ValorNFSe"}
                tabela.Columns.Add(coluna, GetType(String))
            Next

            Dim linha As DataRow = tabela.NewRow()
            Dim dataEmissao, competencia As String
            Dim infNfse As XmlElement = PrimeiroElemento(xml.DocumentElement, "InfNfse")

            If infNfse IsNot Nothing Then
                Dim prestador As XmlElement = If(PrimeiroElemento(infNfse, "IdentificacaoPrestador"), PrimeiroElemento(infNfse, "Prestador"))
                linha("NumeroNFSe") = TextoFilho(infNfse, "Numero")
                linha("CodigoVerificacao") = TextoFilho(infNfse, "CodigoVerificacao")
                dataEmissao = TextoFilho(infNfse, "DataEmissao")
                competencia = TextoElemento(infNfse, "Competencia")
                linha("ISSRetido") = If(TextoElemento(infNfse, "IssRetido") = "1", "SIM", "NÃO")
                linha("ValorISS") = TextoElemento(infNfse, "ValorIss")
                linha("DocPrestador") = TextoElemento(prestador, "Cnpj") & TextoElemento(prestador, "Cpf")
                linha("IMPrestador") = TextoElemento(prestador, "InscricaoMunicipal")
                Dim tomador As XmlElement = PrimeiroElemento(infNfse, "IdentificacaoTomador")
                linha("DocTomador") = TextoElemento(tomador, "Cnpj") & TextoElemento(tomador, "Cpf")
                linha("BaseCalculo") = TextoElemento(infNfse, "BaseCalculo")
                linha("ValorNFSe") = TextoElemento(infNfse, "ValorServicos")
            Else
                ' Padrão nacional: tpRetISSQN 1 é "não retido"; a chave de acesso (Id sem "NFS")
                ' faz as vezes do código de verificação.
                infNfse = PrimeiroElemento(xml.DocumentElement, "infNFSe")
                If infNfse Is Nothing Then Return Nothing
                Dim emitente As XmlElement = PrimeiroElemento(infNfse, "emit")
                Dim tomador As XmlElement = PrimeiroElemento(infNfse, "toma")
                linha("NumeroNFSe") = TextoFilho(infNfse, "nNFSe")
                linha("CodigoVerificacao") = infNfse.GetAttribute("Id").Replace("NFS", String.Empty)
                dataEmissao = TextoFilho(infNfse, "dhProc")
                competencia = TextoElemento(infNfse, "dCompet")
                linha("ISSRetido") = If(TextoElemento(infNfse, "tpRetISSQN") <> "" AndAlso TextoElemento(infNfse, "tpRetISSQN") <> "1", "SIM", "NÃO")
                linha("ValorISS") = TextoElemento(infNfse, "vISSQN")
                linha("DocPrestador") = TextoElemento(emitente, "CNPJ") & TextoElemento(emitente, "CPF")
                linha("IMPrestador") = TextoElemento(emitente, "IM")
                linha("DocTomador") = TextoElemento(tomador, "CNPJ") & TextoElemento(tomador, "CPF")
                linha("BaseCalculo") = TextoElemento(infNfse, "vBC")
                linha("ValorNFSe") = TextoElemento(infNfse, "vServ")
            End If

            If String.IsNullOrWhiteSpace(linha("NumeroNFSe").ToString()) OrElse String.IsNullOrWhiteSpace(dataEmissao) Then Return Nothing
            linha("DataEmissaoNFSe") = Date.Parse(dataEmissao, CultureInfo.InvariantCulture)
            ' A competência fica como mês-ano ("MM-yyyy"); sem ela vale o mês da emissão.
            linha("DataCompetencia") = If(String.IsNullOrWhiteSpace(competencia), CDate(linha("DataEmissaoNFSe")), Date.Parse(competencia, CultureInfo.InvariantCulture)).ToString("MM-yyyy")
            linha("UrlNFSe") = RetornaUrlNfse(linha, prestadora)
            tabela.Rows.Add(linha)
            Return tabela
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "RetornaDataTable"), MsgBoxStyle.Information, "Atenção")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Primeiro elemento, sob o nó dado, com o nome local informado (qualquer namespace).
    ''' </summary>
    Private Shared Function PrimeiroElemento(no As XmlNode, nomeLocal As String) As XmlElement
        If no IsNot Nothing Then
            For Each elemento As XmlElement In DirectCast(no, XmlElement).GetElementsByTagName("*")
                If elemento.LocalName = nomeLocal Then Return elemento
            Next
        End If
        Return Nothing
    End Function

    Private Shared Function TextoElemento(no As XmlNode, nomeLocal As String) As String
        Dim elemento = PrimeiroElemento(no, nomeLocal)
        Return If(elemento Is Nothing, String.Empty, elemento.InnerText.Trim())
    End Function

    ''' <summary>
    ''' Texto do filho direto (ou do filho de IdentificacaoNfse), para não confundir o número da
    ''' NFS-e com o do RPS ou do endereço.
    ''' </summary>
    Private Shared Function TextoFilho(no As XmlElement, nomeLocal As String) As String
        For Each filho As XmlNode In no.ChildNodes
            If filho.LocalName = nomeLocal Then Return filho.InnerText.Trim()
            If filho.LocalName = "IdentificacaoNfse" Then
                For Each neto As XmlNode In filho.ChildNodes
                    If neto.LocalName = nomeLocal Then Return neto.InnerText.Trim()
                Next
            End If
        Next
        Return String.Empty
    End Function

End Class
