' Holds the values printed on a service invoice. The constructor parses the two amounts from text,
' copies and formats the issuing company's details from the shared Util.Funcoes.dadosEmpresa
' object, and stores the client, RPS and ISS values passed in as they are.
Namespace Models
Public Class DadosAdicionais
    Public Property ValorLocacao As Decimal
    Public Property ValorTotal As Decimal
    Public Property ValorNota As Decimal
    Public Property RazaoEmpresa As String
    Public Property EnderecoEmpresa As String
    Public Property LogradouroEmpresa As String
    Public Property BairroEmpresa As String
    Public Property CidadeEmpresa As String
    Public Property EstadoEmpresa As String
    Public Property CepEmpresa As String
    Public Property TelefoneEmpresa As String
    Public Property EmailEmpresa As String
    Public Property RPS As String
    Public Property SerieRps As String
    Public Property AliquotaIss As Decimal
    Public Property ValorIss As Decimal
    Public Property ValorIssRetido As Decimal
    Public Property CnpjImEmpresa As String
    Public Property CnpjCpfCliente As String
    Public Property InscricaoEstadualCliente As String
    Public Property DiscriminacaoServicos As String
    Public Property DiscriminacaoServicosSemTributação As String

    ''' <summary>
    ''' Util.Funcoes.dadosEmpresa is read here, so it must hold the company data before
    ''' construction. Any conversion or access failure is handled by the Catch below.
    ''' </summary>
    Sub New(ByVal textoValorLocacao As String, textoValorNota As String, ByVal documentoCliente As String, ByVal inscricaoCliente As String, ByVal discriminacao As String, DiscriminacaoServicosSemTributação As String, ByVal NumeroRPS As String, ByVal SerieRps As String, ByVal AliquotaIss As Decimal, ByVal ValorIss As Decimal, ByVal ValorIssRetido As Decimal)

        Try
            ' A blank or whitespace amount becomes "0.00". A comma is swapped for a dot before the
            ' invariant-culture parse, so "1234,56" becomes "1234.56", which is 1234.56.
            ValorLocacao = Convert.ToDecimal(If(String.IsNullOrWhiteSpace(textoValorLocacao), "0.00", textoValorLocacao).Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
            ValorNota = Convert.ToDecimal(If(String.IsNullOrWhiteSpace(textoValorNota), "0.00", textoValorNota).Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
            RazaoEmpresa = Util.Funcoes.dadosEmpresa.RazaoSocial
            ' CEP is converted to an integer and masked, so "1310100" gives "01310-100", which
            ' restores the leading zero. The whole "- CEP:" suffix is dropped when CEP is blank.
            EnderecoEmpresa = $"{Util.Funcoes.dadosEmpresa.Endereco} - {Util.Funcoes.dadosEmpresa.Bairro} - {Util.Funcoes.dadosEmpresa.Cidade}/{Util.Funcoes.dadosEmpresa.Estado} {If(Not String.IsNullOrWhiteSpace(Util.Funcoes.dadosEmpresa.CEP), $"- CEP: { String.Format("{0:00000-000}", CInt(Util.Funcoes.dadosEmpresa.CEP))}", String.Empty)}"
            ' The backslashes make the dots, slash and dash literal in the custom format, so
            ' 12345678000195 renders as "12.345.678/0001-95".
            CnpjImEmpresa = $"CNPJ: { String.Format("{0:00\.000\.000\/0000\-00}", CLng(Util.Funcoes.dadosEmpresa.CNPJ))} - I.M. {Util.Funcoes.dadosEmpresa.IM} "
            CnpjCpfCliente = documentoCliente
            LogradouroEmpresa = Util.Funcoes.dadosEmpresa.Endereco
            BairroEmpresa = Util.Funcoes.dadosEmpresa.Bairro
            CidadeEmpresa = Util.Funcoes.dadosEmpresa.Cidade
            EstadoEmpresa = Util.Funcoes.dadosEmpresa.Estado
            CepEmpresa = If(Not String.IsNullOrWhiteSpace(Util.Funcoes.dadosEmpresa.CEP), String.Format("{0:00000-000}", CInt(Util.Funcoes.dadosEmpresa.CEP)), String.Empty)
            TelefoneEmpresa = Util.Funcoes.dadosEmpresa.Telefone
            EmailEmpresa = Util.Funcoes.dadosEmpresa.Email
            RPS = NumeroRPS
            ' Me. is required because these parameters share the property names and would
            ' otherwise assign to themselves.
            Me.SerieRps = SerieRps
            Me.AliquotaIss = AliquotaIss
            Me.ValorIss = ValorIss
            Me.ValorIssRetido = ValorIssRetido
            InscricaoEstadualCliente = inscricaoCliente
            DiscriminacaoServicos = discriminacao
            Me.DiscriminacaoServicosSemTributação = DiscriminacaoServicosSemTributação
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Information, "Atenção")
        End Try
    End Sub
End Class
End Namespace
