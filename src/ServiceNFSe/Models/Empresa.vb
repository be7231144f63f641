' Loads one company's registration and tax settings from the Empresas table into an Empresa
' object, cleaning each text field and then deriving municipal codes and the Simples flag from
' further lookups. ListarDadosEmpresa drives the work: it reads the row, then calls the private
' helpers for the municipal registration, unit-list membership, the ISS parameter and the Simples
' source field. Both query methods run on the shared strConn1 connection. The municipal
' registration handling and the TOM and SIAFI codes depend on the shared vPrestadora value, so it
' must be set before loading. BuscaUnidades separately resolves a user name to its company's unit
' number.
Imports System.Data.SqlClient
Imports ServiceNFSe.Util
Imports System.Web.Caching
Imports System.Collections.Generic
Imports System.Linq
Imports ServiceNFSe.Enumeradores

Namespace Models
    Public Class Empresa
        Public Property Cidade As String
        Public Property Estado As String
        Public Property CNPJ As String
        Public Property RazaoSocial As String
        Public Property NomeFantasia As String
        Public Property IM As String
        Public Property IE As String
        Public Property OptanteSimples As Boolean
        Public Property SimplesFederal As Boolean
        Public Property SimplesEstadual As Boolean
        Public Property LucroRealCumulativo As Boolean
        Public Property TipoLucro As String
        Public Property CNAE As String
        Public Property IBGE As String
        Public Property TipoISS As String
        Public Property CNAEServicos As String
        Public Property Unidade As String
        Public Property CodEmpresa As String
        Public Property Telefone As String
        Public Property Email As String
        Public Property Endereco As String
        Public Property Bairro As String
        Public Property UF As String
        Public Property CEP As String
        Public Property CodigoTOM As String
        Public Property CodigoSiafi As String
        Public Property LocacaoTexto As String
        Public Property CST As String
        Public Property TokenOlhoImposto As String
        Public Property AdicionaAcrescimoFinanceiroBaseISS As Boolean
        Public Property UnidadeSYNOZA As Boolean

        ''' <summary>
        ''' Takes the text after the last comma of Endereco, trimmed: "RUA A, 12" gives "12", and
        ''' "RUA A, 12, FUNDOS" gives "FUNDOS". An address with no comma gives an empty string. An
        ''' unset Endereco makes Contains throw, and the empty Catch turns that into an empty string
        ''' too.
        ''' </summary>
        Public ReadOnly Property EnderecoNumero As String
            Get
                Try
                    If (Endereco.Contains(",")) Then
                        Return Endereco.Split(",").Last?.Trim
                    End If
                Catch
                End Try
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Joins code, unit, CNPJ and company name with " | " separators, giving a one-line summary
        ''' of the company.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return $"{CodEmpresa} | {Unidade} | {CNPJ} | {RazaoSocial}"
        End Function

        ''' <summary>
        ''' codEmpresa is untyped but is bound as an Int parameter, so it must convert to an
        ''' integer. When no row matches, the returned object keeps every property at its default
        ''' and CodEmpresa stays unset.
        ''' </summary>
        Public Shared Function ListarDadosEmpresa(codEmpresa) As Empresa
            Dim empresaAtual As New Empresa

            Using cmd As New SqlCommand("", strConn1)
                cmd.CommandText = " SELECT CGC,
                                       RazãoSocial,
                                       Fantasia,
                                       InscriçãoEstadual,
                                       InscriçãoMunicipal,
                                       SimplesFederal,
                                       CNAE,
                                       TipoISS,
                                       CNAEServiços,
                                       Unidade,
                                       Telefone,
                                       Email,
                                       Endereço,
                                       Bairro,
                                       Uf,
                                       Município,
                                       CEP, 
                                       Simples,
                                       SimplesFederal,
                                       LocaçãoTexto,    
                                       TokenOlhoImposto,
                                       CSTPis,
                                       LucroRealCumulativo,
                                       TipoLucro
                                FROM Empresas WHERE CodEmpresa = @codEmpresa"
                cmd.Parameters.Add("@codEmpresa", SqlDbType.Int).Value = codEmpresa

                Using dr As SqlDataReader = cmd.ExecuteReader()

                    ' Only the first matching row is read; any further rows for the same code are
                    ' ignored.
                    If dr.HasRows Then
                        dr.Read()

                        empresaAtual.CodEmpresa = codEmpresa
                        empresaAtual.CNPJ = LimpaCaracteres(dr("CGC").ToString.Trim)
                        empresaAtual.RazaoSocial = RemoveAcentos(dr("RazãoSocial").ToString.Trim)
                        empresaAtual.NomeFantasia = RemoveAcentos(dr("Fantasia").ToString.Trim)
                        empresaAtual.IE = LimpaCaracteres(dr("InscriçãoEstadual").ToString)
                        ' The registration is upper-cased before ISENTO is removed, so "Isento"
                        ' becomes an empty registration. What remains is then kept as is or
                        ' cleaned, depending on vPrestadora.
                        empresaAtual.IM = RetornaInscricaoMunicipal(vPrestadora, dr("InscriçãoMunicipal").ToString.ToUpper.Replace("ISENTO", ""))
                        ' Estado is trimmed and upper-cased because it feeds the IBGE lookup
                        ' below, while UF keeps the column text unchanged.
                        empresaAtual.Estado = NZ(dr("Uf"), String.Empty).ToString.Trim.ToUpper
                        empresaAtual.UF = NZ(dr("Uf"), String.Empty).ToString
                        empresaAtual.Cidade = RemoveAcentos(dr("Município").ToString.Trim.ToUpper)
                        empresaAtual.CNAE = LimpaCaracteres(NZ(dr("CNAE"), String.Empty).ToString.Trim.ToUpper)
                        empresaAtual.CNAEServicos = LimpaCaracteres(NZ(dr("CNAEServiços"), String.Empty).ToString.Trim)
                        empresaAtual.TipoISS = NZ(dr("TipoISS"), String.Empty).ToString.Trim
                        empresaAtual.Bairro = NZ(dr("Bairro"), String.Empty).ToString.Trim.ToUpper
                        empresaAtual.Endereco = NZ(dr("Endereço"), String.Empty).ToString.Trim.ToUpper
                        empresaAtual.Telefone = LimpaCaracteres(NZ(dr("Telefone"), String.Empty).ToString.Trim.ToUpper)
                        empresaAtual.Unidade = NZ(dr("Unidade"), String.Empty).ToString.Trim
                        empresaAtual.CEP = LimpaCaracteres(NZ(dr("CEP"), String.Empty).ToString.Trim)
                        empresaAtual.Email = NZ(dr("Email"), String.Empty).ToString.Trim
                        empresaAtual.CST = NZ(dr("CSTPis"), String.Empty).ToString.Trim
                        ' The text "True" or "False" is converted implicitly to Boolean on
                        ' assignment, so these columns must hold values that convert that way.
                        empresaAtual.SimplesEstadual = NZ(dr("Simples").ToString, "False")
                        empresaAtual.SimplesFederal = NZ(dr("SimplesFederal").ToString, "False")
                        empresaAtual.LocacaoTexto = dr("LocaçãoTexto").ToString

                        empresaAtual.TokenOlhoImposto = dr("TokenOlhoImposto").ToString

                        ' The IsNullOrWhiteSpace check short-circuits before CInt, so a blank
                        ' Unidade yields False rather than a conversion error.
                        empresaAtual.UnidadeSYNOZA = Not String.IsNullOrWhiteSpace(empresaAtual.Unidade) AndAlso EhUnidadeSYNOZA(CInt(empresaAtual.Unidade))
                        empresaAtual.LucroRealCumulativo = NZ(dr("LucroRealCumulativo").ToString, "False")
                        ' Only a cleaned value of exactly "0" maps to LUCRO PRESUMIDO; any other
                        ' value, including an empty one, maps to LUCRO REAL.
                        empresaAtual.TipoLucro = If(LimpaCaracteres(NZ(dr("TipoLucro"), String.Empty).ToString) = "0", "LUCRO PRESUMIDO", "LUCRO REAL")

                    End If
                End Using

                ' Municipal codes and parameters are fetched only after a row has set CodEmpresa,
                ' so an unknown company skips these extra lookups.
                If empresaAtual.CodEmpresa > 0 Then
                    ' IBGE must be filled first because the TOM and SIAFI lookups below take it as
                    ' their input.
                    empresaAtual.IBGE = Municipio.ObtemCodigoIbge(empresaAtual.Cidade, empresaAtual.Estado)
                    If vPrestadora = Prestadora.ATENDE_NET OrElse vPrestadora = Prestadora.IPM OrElse vPrestadora = Prestadora.IPM_SISTEMAS Then
                        empresaAtual.CodigoTOM = Municipio.ObtemCodigoTOM(empresaAtual.IBGE)
                    End If
                    If vPrestadora = Prestadora.DSF OrElse vPrestadora = Prestadora.DSF_NEW OrElse vPrestadora = Prestadora.DSF_XML Then
                        empresaAtual.CodigoSiafi = Municipio.ObtemCodigoSIAFI(empresaAtual.IBGE)
                    End If
                    empresaAtual.AdicionaAcrescimoFinanceiroBaseISS = Not String.IsNullOrWhiteSpace(empresaAtual.Unidade) AndAlso VerificarParametroAdicionaAcrescimoFinanceiroBaseISS(CInt(empresaAtual.Unidade))
                    ' OptanteSimples copies either the state or the federal Simples flag,
                    ' according to the field named for this company in ParametrosNfse. Any value
                    ' other than SimplesEstadual selects the federal flag.
                    Select Case RetornarCampoIdentificadorSimples(codEmpresa)
                        Case CampoIdentificadorSimples.SimplesEstadual
                            empresaAtual.OptanteSimples = empresaAtual.SimplesEstadual
                        Case Else
                            empresaAtual.OptanteSimples = empresaAtual.SimplesFederal
                    End Select
                End If
            End Using
            Return empresaAtual
        End Function

        ''' <summary>
        ''' Método para obter o valor do parâmetro que indica se deve considerar o acréscimo financeiro como base do ISS na emissão da NFS-e.
        ''' </summary>
        Private Shared Function VerificarParametroAdicionaAcrescimoFinanceiroBaseISS(ByVal codUnidade As Integer) As Boolean
            ' The parameter is on only when the value found for entity 197 and this unit reads
            ' "-1" or "True"; any other text leaves it off.
            Dim parametro = NZ(pesquisa("Codigo", "DadosEntidades", $" CodEntidade= 197 AND Unidade = {codUnidade}"), 0).ToString.Trim

            Return parametro.Equals("-1") OrElse parametro.Equals("True")
        End Function

        ''' <summary>
        ''' The value read from ParametrosNfse is returned as a CampoIdentificadorSimples member, so
        ''' it must match one of that enum's numeric values.
        ''' </summary>
        Private Shared Function RetornarCampoIdentificadorSimples(codigoEmpresa As Integer) As CampoIdentificadorSimples
            Return NZ(pesquisa("CampoIdentificadorSimplesNacional", "ParametrosNfse", $"CodEmpresa = {codigoEmpresa}"), 1)
        End Function

        ''' <summary>
        ''' Tests membership in a fixed list of unit codes; for example, 640 gives True and 645
        ''' gives False.
        ''' </summary>
        Private Shared Function EhUnidadeSYNOZA(codUnidade As Integer) As Boolean
            Dim unidadesSYNOZA = New List(Of Integer)({619, 639, 640, 641, 642, 643, 644, 659, 1198, 1199, 1200, 1291, 1309, 1310, 1321})
            Return unidadesSYNOZA.Contains(codUnidade)
        End Function

        ''' <summary>
        ''' Finds the unit of the company linked to the user in Senhas and takes the first row only.
        ''' A null name is sent as an empty string, and no match returns 0.
        ''' </summary>
        Public Shared Function BuscaUnidades(NomeUsuario As String) As Integer
            Dim codUnidade As Integer
            Using cmd As New SqlCommand
                cmd.CommandText = "SELECT Unidade FROM Senhas AS S JOIN Empresas AS E ON S.Empresa = E.CodEmpresa where Usuário = @usuario"
                cmd.Parameters.AddWithValue("@usuario", If(NomeUsuario, String.Empty))
                cmd.Connection = strConn1
                Using dReader As SqlDataReader = cmd.ExecuteReader
                    If dReader.HasRows Then
                        dReader.Read()
                        codUnidade = CInt(dReader("Unidade"))
                    End If
                    Return codUnidade
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Six providers receive the registration text unchanged; every other provider gets it
        ''' passed through LimpaCaracteres.
        ''' </summary>
        Private Shared Function RetornaInscricaoMunicipal(ByVal prestadoraNfse As Enumeradores.Prestadora, ByVal im As String) As String
            Dim inscricaoMunicipal As String
            Select Case prestadoraNfse
                Case Prestadora.BETHA, Prestadora.CURITIBA, Prestadora.ERECEITA, Prestadora.FISCO, Prestadora.ISSNET, Prestadora.ISSWEB_WS
                    inscricaoMunicipal = im
                Case Else
                    inscricaoMunicipal = Util.Funcoes.LimpaCaracteres(im)
            End Select
            Return inscricaoMunicipal
        End Function

    End Class

End Namespace
