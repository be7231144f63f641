' Builds a printable Boleto from one receivables DataRow, reading a few extra values from the
' Empresas, BancosEmpresa, Clientes, Bancos, NotasFiscaisSaída and ContasReceber tables through
' pesquisa and retornarResultadoSELECT. The method first copies payer, document and message
' fields, then uses a Select Case on the bank code to set the bank-specific agency/account layout,
' carteira and display form of NossoNumero. It then works out the amount and the fine, interest
' and discount messages. Last, it builds or reads the digitable line and barcode, passes the line
' to GravarLinhaDigitavel, and may add a debt-clearance message.
Imports System.Globalization
Imports ServiceNFSe.Util.Funcoes

Namespace Models
Partial Public Class Boleto
    ''' <summary>
    ''' Fills and returns a new Boleto rather than Me. codDuplicata is used only when passing the
    ''' digitable line to GravarLinhaDigitavel. dadosAdicionais may be Nothing; when it is set, it
    ''' receives the final amount and is attached to the result.
    ''' </summary>
    Private Function ObtemDadosBoleto(codDuplicata As Long, linha As DataRow, dadosAdicionais As DadosAdicionais) As Boleto
        Dim dadosBoleto As New Boleto

        Try
            dadosBoleto.CodCliente = linha("CodCliente")
            dadosBoleto.Banco = linha("Bloqueto")
            dadosBoleto.Vencimento = linha("Vencimento")
            dadosBoleto.Emissao = linha("DataEmissão")

            ' Must run after CodCliente and Emissao are assigned, because both are passed in.
            dadosBoleto.FraseReajuste = ObtemFraseReajuste(dadosBoleto.CodCliente, dadosBoleto.Emissao)

            ' Processing date is the current clock time, not a value from the row.
            dadosBoleto.Processamento = DateTime.Now
            ' Zero-padded to 10 characters, e.g. CodInterno 1234 becomes "0000001234".
            dadosBoleto.NumeroDocumento = linha("CodInterno").ToString.PadLeft(10, "0"c)
            ' For example, Número 123, Letra "A" and NumeroRps 45 give "123 - A (RPS 45)". A blank
            ' or null RPS drops the parenthesised part.
            dadosBoleto.Duplicata = linha("Número") & " - " & linha("Letra") & If(String.IsNullOrWhiteSpace(linha("NumeroRps").ToString), String.Empty, " (RPS " & linha("NumeroRps") & ")")
            ' The client code is padded to 8 digits and separated from the accent-stripped name by
            ' two spaces, e.g. "00000057  NAME".
            dadosBoleto.Sacado = dadosBoleto.CodCliente.PadLeft(8, "0"c) & "  " & RemoveAcentos(linha("Nome"))
            dadosBoleto.CnpjCpfSacado = "CPF/CNPJ: " & linha("CGCCPF")
            dadosBoleto.EnderecoSacado = RemoveAcentos(linha("Junta"))
            dadosBoleto.DadosNfse = NZ(linha("NumeroNFSe"), "")
            dadosBoleto.FormaPagamento = NZ(linha("FormaPagamento"), "")
            dadosBoleto.CodInterno = linha("CodInterno")
            ' Calling ToString turns DBNull columns into empty strings, so all ten note texts are
            ' always non-null.
            dadosBoleto.TextoNota1 = linha("TextoNota1").ToString
            dadosBoleto.TextoNota2 = linha("TextoNota2").ToString
            dadosBoleto.TextoNota3 = linha("TextoNota3").ToString
            dadosBoleto.TextoNota4 = linha("TextoNota4").ToString
            dadosBoleto.TextoNota5 = linha("TextoNota5").ToString
            dadosBoleto.TextoNota6 = linha("TextoNota6").ToString
            dadosBoleto.TextoNota7 = linha("TextoNota7").ToString
            dadosBoleto.TextoNota8 = linha("TextoNota8").ToString
            dadosBoleto.TextoNota9 = linha("TextoNota9").ToString
            dadosBoleto.TextoNota10 = linha("TextoNota10").ToString

            ' Only banks 104 and 084 carry the client key from ListaChaves. This test runs before
            ' the 098-to-097 remapping, which affects neither code.
            If New String() {"104", "084"}.Contains(dadosBoleto.Banco) Then
                dadosBoleto.ChaveCliente = linha("ListaChaves").ToString
            End If

            ' Only the first returned row, dadosEmpresa(0), is read below.
            Dim dadosEmpresa As DataRowCollection = NZ(retornarResultadoSELECT("Select RazãoSocial, CGC, Endereço, Bairro, Município, UF, CEP, Telefone From Empresas WITH (NOLOCK) Where CodEmpresa=" & linha("Empresa")), Nothing)
            If dadosEmpresa IsNot Nothing Then
                ' In VB, And binds tighter than Or, so this is (bank 237 And CrediCacoal) Or
                ' CorrespondenteSicoob. The second part alone is enough to take this branch for
                ' any bank. In that case EnderecoCedente is left unset.
                If dadosBoleto.Banco = "237" And NZ(linha("CrediCacoal"), 0) Or NZ(linha("CorrespondenteSicoob"), 0) Then
                    ' The lookup is always against the bank 237 row of BancosEmpresa, whatever the
                    ' current bank is.
                    dadosBoleto.Cedente = NZ(pesquisa("CedenteCred", "BancosEmpresa WITH (NOLOCK)", "CodBanco='237' And Empresa=" & linha("Empresa")), "").ToString.ToUpper
                    If dadosBoleto.Cedente = "" Then
                        dadosBoleto.Cedente = "VIDE CAMPO SACADOR/AVALISTA ABAIXO"
                    End If
                Else
                    dadosBoleto.Cedente = RemoveAcentos(dadosEmpresa(0)("RazãoSocial") & " - CNPJ: " & dadosEmpresa(0)("CGC"))
                    dadosBoleto.EnderecoCedente = RemoveAcentos(dadosEmpresa(0)("Endereço") & ", " & dadosEmpresa(0)("Bairro") & " - " & dadosEmpresa(0)("Município") & "/" & dadosEmpresa(0)("UF") & " CEP " & dadosEmpresa(0)("CEP")).ToUpper
                End If

                ' Whichever branch ran above, the sacador/avalista is the company's own name, CNPJ
                ' and address.
                dadosBoleto.SacadorAvalista = RemoveAcentos(dadosEmpresa(0)("RazãoSocial") & " - CNPJ: " & dadosEmpresa(0)("CGC"))
                dadosBoleto.SacadorAvalistaEndereco = RemoveAcentos(dadosEmpresa(0)("Endereço") & ", " & dadosEmpresa(0)("Bairro") & " - " & dadosEmpresa(0)("Município") & "/" & dadosEmpresa(0)("UF") & " CEP " & dadosEmpresa(0)("CEP")).ToUpper
            End If
            ' Multa and Tarifa are kept as formatted strings. Later arithmetic converts them back
            ' with CDbl or VB's implicit conversion.
            dadosBoleto.Multa = Format(NZ(linha("Multa"), 0), "0.00")
            dadosBoleto.Mora = NZ(linha("Mora"), 0)
            dadosBoleto.ValorMoraDia = NZ(linha("ValorMoraDia"), 0)
            dadosBoleto.Tarifa = Format(NZ(linha("Tarifa"), 0), "0.00")

            ' A client flagged SemDescontoBoleto overrides any PercentualDesconto on the row.
            If NZ(pesquisa("SemDescontoBoleto", "Clientes WITH (NOLOCK)", "CodCliente=" & dadosBoleto.CodCliente), 0) Then
                dadosBoleto.Desconto = "0,00"
            Else
                dadosBoleto.Desconto = Format(NZ(linha("PercentualDesconto"), 0), "0.00")
            End If

            dadosBoleto.MensagemProtesto = RemoveAcentos(NZ(linha("MensagemProtesto").ToString, "")).Trim.ToUpper
            Dim mensagemLivre As String = linha("MensagemLivre").ToString

            ' The configurator flag switches the source column to MensagemLivreMemória. Either way
            ' the text is accent-stripped, trimmed and upper-cased.
            If dadosConfigurador.NaoUtilizaMensagemLivrePadrao Then
                mensagemLivre = linha("MensagemLivreMemória").ToString
            End If
            dadosBoleto.MensagemLivre = RemoveAcentos(mensagemLivre).Trim.ToUpper
            dadosBoleto.LocalPagamento = RemoveAcentos(NZ(linha("Pagavel").ToString, "")).Trim.ToUpper
            ' Padded to 7 digits because bank 001 with CrediCacoal compares it with the first 7
            ' characters of NossoNumero.
            dadosBoleto.ConvenioCred = NZ(linha("CódigoEmpresa"), 0).ToString.PadLeft(7, "0"c)
            dadosBoleto.Especie = ObtemSiglaEspecie(NZ(linha("Espécie"), "A"))
            dadosBoleto.Aceite = NZ(linha("Aceite"), "N")

            ' Catches an Aceite that is present but blank, in addition to a null one.
            If Trim(dadosBoleto.Aceite) = "" Then
                dadosBoleto.Aceite = "N"
            End If

            ' Raw NossoNumero from the row. Most bank cases below reformat it for display, while
            ' MontaCampoLivre later receives the raw column again.
            dadosBoleto.NossoNumero = Trim(linha("NossoNumero"))
            dadosBoleto.CorrespondenteSicoob = NZ(linha("CorrespondenteSicoob"), 0)

            ' Code 098 is treated as 097 for everything after this point: the layout case,
            ' CodigoBanco, the NomeBanco lookup and the barcode.
            If dadosBoleto.Banco.Equals("098") Then
                dadosBoleto.Banco = "097"
            End If

            ' Each case sets the bank's carteira, CodigoCedente layout and display NossoNumero. A
            ' bank code with no case keeps the values set above.
            Select Case dadosBoleto.Banco
                Case "001"
                    ' First splits on CorrespondenteSicoob, then, inside the non-Sicoob path, on
                    ' CrediCacoal.
                    If Not NZ(linha("CorrespondenteSicoob"), 0) Then
                        If Not NZ(linha("CrediCacoal"), 0) Then
                            ' Example: Agência 12, digit 3, Conta 4567, digit 8 gives "0012-3 /
                            ' 00004567-8".
                            dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & "-" & linha("DígitoAgência") & " / " & linha("Conta").ToString.PadLeft(8, "0"c) & "-" & linha("DígitoConta")
                        Else
                            dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & " / " & linha("Conta").ToString.PadLeft(8, "0"c)
                        End If
                        ' Example: TipoCobrança 17 and Cobradora 19 give "17-019".
                        dadosBoleto.CarteiraTipoCobranca = NZ(linha("TipoCobrança"), 0).ToString.PadLeft(2, "0"c) & "-" & NZ(linha("Cobradora"), 0).ToString.PadLeft(3, "0"c)
                    Else
                        ' The correspondent layout uses the raw values, without padding.
                        dadosBoleto.CodigoCedente = linha("Agência") & "-" & linha("DígitoAgência") & " / " & linha("Conta") & "-" & linha("DígitoConta")
                        dadosBoleto.CarteiraTipoCobranca = NZ(linha("TipoCobrança"), 0).ToString.PadLeft(2, "0"c)
                    End If


                    If Not NZ(linha("CrediCacoal"), 0) Then
                        ' A 17-character number is left as is. Any other length is split after 11
                        ' characters, e.g. "12345678901234" becomes "12345678901-234".
                        If Len(dadosBoleto.NossoNumero) = 17 Then
                            dadosBoleto.NossoNumero = dadosBoleto.NossoNumero.PadLeft(17, "0")
                        Else
                            dadosBoleto.NossoNumero = Left(dadosBoleto.NossoNumero, 11) & "-" & Mid(dadosBoleto.NossoNumero, 12)
                        End If
                    Else
                        ' When the number does not start with the 7-digit convênio, it is rebuilt
                        ' as convênio plus characters 2–5 and 6–11. For example, ConvenioCred
                        ' "0012345" and "91234567890" give "00123451234567890", which is 17
                        ' characters.
                        If (dadosBoleto.ConvenioCred <> Left(dadosBoleto.NossoNumero, 7)) Then
                            dadosBoleto.NossoNumero = dadosBoleto.ConvenioCred & Mid(dadosBoleto.NossoNumero, 2, 4) & Mid(dadosBoleto.NossoNumero, 6, 6)
                        Else
                            dadosBoleto.NossoNumero = dadosBoleto.NossoNumero.PadLeft(17, "0")
                        End If
                    End If

                Case "004"
                    dadosBoleto.CarteiraTipoCobranca = linha("TipoCobrança")
                    dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & "/" & linha("Conta").ToString.PadLeft(7, "0"c) & "-" & linha("DígitoConta")
                    ' Split after 7 characters, e.g. "1234567890" becomes "1234567-890".
                    dadosBoleto.NossoNumero = Left(dadosBoleto.NossoNumero, 7) & "-" & Mid(dadosBoleto.NossoNumero, 8)

                Case "422" 'SAFRA
                    dadosBoleto.CarteiraTipoCobranca = linha("TipoCobrança")
                    ' The agency digit is appended with no separator, and the account digit comes
                    ' from the Digito column, not DígitoConta.
                    dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & linha("DígitoAgência") & "/" & linha("Conta").ToString.PadLeft(8, "0"c) & "-" & linha("Digito")
                    dadosBoleto.NossoNumero = Left(dadosBoleto.NossoNumero, 8) & "-" & Mid(dadosBoleto.NossoNumero, 9)

                Case "033" ' Santander
                    dadosBoleto.CarteiraTipoCobranca = linha("TipoCobrança")
                    ' The agency check digit is calculated with Modulo11 over the 4-digit agency,
                    ' not read from the row.
                    dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & "-" & Modulo11(linha("Agência").ToString.PadLeft(4, "0"c)) & " / " & linha("Conta").ToString.PadLeft(8, "0"c)
                    dadosBoleto.NossoNumero = Left(dadosBoleto.NossoNumero, 12) & "-" & Mid(dadosBoleto.NossoNumero, 13)

                Case "041"
                    ' The account is padded to 9 digits and split 6.1.2. For example, Agência
                    ' 1234, digit 5 and Conta 12345 give "1234.5/000012.3.45".
                    dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & "." & NZ(linha("DígitoAgência"), "") & "/" & Left(linha("Conta").ToString.PadLeft(9, "0"c), 6) & "." & Mid(linha("Conta").ToString.PadLeft(9, "0"c), 7, 1) & "." & Right(linha("Conta").ToString.PadLeft(9, "0"c), 2)
                    ' TipoCobrança "A" maps to "CR". Anything else, including null (which gets
                    ' default "C"), maps to "SR".
                    If NZ(linha("TipoCobrança"), "C") = "A" Then
                        dadosBoleto.CarteiraTipoCobranca = "CR"
                    Else
                        dadosBoleto.CarteiraTipoCobranca = "SR"
                    End If
                    dadosBoleto.NossoNumero = Left(dadosBoleto.NossoNumero, 8) & "." & Mid(dadosBoleto.NossoNumero, 9)
                    dadosBoleto.BancoBanrisul = True

                Case "104" 'Caixa Econômica 
                    ' Convênio type 0 uses the agency.cobradora.account-digit layout. PadLeft(1)
                    ' only turns an empty digit into "0".
                    If NZ(linha("TipoConvênio"), 0) = 0 Then
                        dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) + "." + linha("Cobradora").ToString.PadLeft(3, "0"c) + "." + linha("Conta").ToString.PadLeft(8, "0"c) + "-" + linha("Digito").ToString.PadLeft(1, "0"c)

                        ' 14 and 12 map to SR and CR, 11 to CS, and any other value falls back to
                        ' SR.
                        Select Case NZ(linha("TipoCobrança"), 14)
                            Case 14
                                dadosBoleto.CarteiraTipoCobranca = "SR"
                            Case 11
                                dadosBoleto.CarteiraTipoCobranca = "CS"
                            Case 12
                                dadosBoleto.CarteiraTipoCobranca = "CR"
                            Case Else
                                dadosBoleto.CarteiraTipoCobranca = "SR"
                        End Select
                    Else
                        dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) + "/" + linha("Conta").ToString.PadLeft(6, "0"c) + "-" + linha("Digito").ToString.PadLeft(1, "0"c)

                        ' Only the first character is tested, so 11, 12, 14 and the default 14 all
                        ' give "RG".
                        If Left(Trim(NZ(linha("TipoCobrança"), 14)), 1) = "1" Then
                            dadosBoleto.CarteiraTipoCobranca = "RG"
                        Else
                            dadosBoleto.CarteiraTipoCobranca = "SR"
                        End If
                    End If

                    ' An 11-character number becomes "1234567890-1". Otherwise the first 17
                    ' characters are kept and the rest follows a hyphen. For example, an
                    ' 18-character number ending in 6 becomes its first 17 characters plus "-6".
                    If Trim(dadosBoleto.NossoNumero).Length = 11 Then
                        dadosBoleto.NossoNumero = Left(dadosBoleto.NossoNumero, 10) & "-" & Mid(dadosBoleto.NossoNumero, 11)
                    Else
                        Dim vFat As String
                        Dim vNum As String
                        Dim vdg As String

                        vFat = Mid(dadosBoleto.NossoNumero, 1, 2)
                        vNum = Mid(dadosBoleto.NossoNumero, 3, 15)
                        vdg = Mid(dadosBoleto.NossoNumero, 18)

                        dadosBoleto.NossoNumero = vFat + vNum + "-" + vdg
                    End If

                Case "237"
                    dadosBoleto.CarteiraTipoCobranca = linha("TipoCobrança").ToString.PadLeft(2, "0"c)
                    ' DBNull and empty-string agency digits both fall back to a Modulo11 digit
                    ' over the padded agency. Only a filled DígitoAgência is used as stored.
                    If linha("DígitoAgência") Is DBNull.Value Then
                        dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & "-" & Modulo11(linha("Agência").ToString.PadLeft(4, "0"c)) & "/" & linha("Conta").ToString.PadLeft(7, "0"c) & "-" & linha("DígitoConta")
                    ElseIf String.IsNullOrEmpty(linha("DígitoAgência")) Then
                        dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & "-" & Modulo11(linha("Agência").ToString.PadLeft(4, "0"c)) & "/" & linha("Conta").ToString.PadLeft(7, "0"c) & "-" & linha("DígitoConta")
                    Else
                        dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & "-" & linha("DígitoAgência") & "/" & linha("Conta").ToString.PadLeft(7, "0"c) & "-" & linha("DígitoConta")
                    End If

                    If Not NZ(linha("CrediCacoal"), 0) Then
                        ' Carteira "09" and number "123456789012" give "09/12345678901-2". The
                        ' CrediCacoal variant omits the carteira prefix.
                        dadosBoleto.NossoNumero = dadosBoleto.CarteiraTipoCobranca & "/" & Left(Trim(dadosBoleto.NossoNumero), 11) & "-" & Right(Trim(dadosBoleto.NossoNumero), 1)
                    Else
                        dadosBoleto.NossoNumero = Left(Trim(dadosBoleto.NossoNumero), 11) & "-" & Right(Trim(dadosBoleto.NossoNumero), 1)
                    End If

                Case "246"
                    dadosBoleto.Agencia = linha("Agência").ToString.PadLeft(4, "0"c)
                    dadosBoleto.CodigoCedente = String.Format("{0}/{1}", dadosBoleto.Agencia, linha("Conta").ToString.PadLeft(9, "0"c))
                    dadosBoleto.CarteiraTipoCobranca = linha("TipoCobrança")
                    ' Count() is the string length, so the hyphen goes before the last character.
                    ' For example, agency "0001", carteira "110" and "1234567" give
                    ' "0001/110/123456-7". The number must not be empty, or Insert gets index -1.
                    dadosBoleto.NossoNumero = String.Format("{0}/{1}/{2}", dadosBoleto.Agencia, dadosBoleto.CarteiraTipoCobranca, dadosBoleto.NossoNumero.Insert(dadosBoleto.NossoNumero.Count() - 1, "-"))

                Case "341"
                    dadosBoleto.CarteiraTipoCobranca = linha("TipoCobrança")
                    ' The account digit is Modulo10 over the 4-digit agency plus the 5-digit
                    ' account.
                    dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & "/" & linha("Conta").ToString.PadLeft(5, "0"c) & "-" & Modulo10(linha("Agência").ToString.PadLeft(4, "0"c) & linha("Conta").ToString.PadLeft(5, "0"c))
                    dadosBoleto.Agencia = linha("Agência").ToString.PadLeft(4, "0"c)
                    dadosBoleto.AgenciaItau = dadosBoleto.Agencia
                    dadosBoleto.CedenteItau = linha("Conta").ToString.PadLeft(5, "0"c)

                    ' An 8-digit number gets a calculated Modulo10 digit, and carteira 112 leaves
                    ' agency and account out of the input. Other lengths are taken as already
                    ' carrying the digit: "123456789" with carteira "109" gives "109/12345678-9".
                    If Len(Trim(dadosBoleto.NossoNumero)) = 8 Then
                        If dadosBoleto.CarteiraTipoCobranca <> "112" Then
                            dadosBoleto.NossoNumero = dadosBoleto.CarteiraTipoCobranca & "/" & Trim(dadosBoleto.NossoNumero) & "-" & Modulo10(dadosBoleto.AgenciaItau & dadosBoleto.CedenteItau & dadosBoleto.CarteiraTipoCobranca & Trim(dadosBoleto.NossoNumero.PadLeft(8, "0"c)))
                        Else
                            dadosBoleto.NossoNumero = dadosBoleto.CarteiraTipoCobranca & "/" & Trim(dadosBoleto.NossoNumero) & "-" & Modulo10(dadosBoleto.CarteiraTipoCobranca & Trim(dadosBoleto.NossoNumero.PadLeft(8, "0"c)))
                        End If
                    Else
                        dadosBoleto.NossoNumero = dadosBoleto.CarteiraTipoCobranca & "/" & Left(Trim(dadosBoleto.NossoNumero), 8) & "-" & Right(Trim(dadosBoleto.NossoNumero), 1)
                    End If

                Case "356" 'REAL
                    dadosBoleto.CarteiraTipoCobranca = linha("TipoCobrança")
                    dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & " / " & linha("Conta").ToString.PadLeft(7, "0"c)
                    dadosBoleto.NossoNumero = dadosBoleto.NossoNumero.ToString.PadLeft(12, "0"c)

                Case "399"  'HSBC
                    ' A null carteira defaults to "CNR". Any other value is forced to "CSB", and
                    ' Especie is overwritten with "PD".
                    dadosBoleto.CarteiraTipoCobranca = NZ(linha("TipoCobrança"), "CNR")
                    If dadosBoleto.CarteiraTipoCobranca = "CNR" Then
                        dadosBoleto.CodigoCedente = linha("Conta").ToString.PadLeft(7, "0"c)
                    Else
                        dadosBoleto.CarteiraTipoCobranca = "CSB"
                        ' The padded agency appears twice, first followed by a hyphen and then
                        ' joined to the 7-digit account.
                        dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & "-" & linha("Agência").ToString.PadLeft(4, "0"c) & linha("Conta").ToString.PadLeft(7, "0"c)
                        dadosBoleto.Especie = "PD"
                    End If

                    If dadosBoleto.CarteiraTipoCobranca = "CNR" Then
                        dadosBoleto.NossoNumero = AcertoDg(dadosBoleto.NossoNumero, "0", 1, 16)
                    Else
                        dadosBoleto.NossoNumero = dadosBoleto.NossoNumero.ToString.PadLeft(11, "0"c)
                    End If

                Case "748"
                    If NZ(linha("TipoCobrança"), "C") = "A" Then
                        dadosBoleto.CarteiraTipoCobranca = "CR"
                    Else
                        dadosBoleto.CarteiraTipoCobranca = "SR"
                    End If
                    dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & "." & linha("Cobradora").ToString.PadLeft(2, "0"c) & "." & linha("Conta").ToString.PadLeft(5, "0"c)
                    ' Laid out as 2/6-1. For example, "123456789" gives "12/345678-9".
                    dadosBoleto.NossoNumero = Left(dadosBoleto.NossoNumero, 2) & "/" & Mid(dadosBoleto.NossoNumero, 3, 6) & "-" & Right(Trim(dadosBoleto.NossoNumero), 1)

                Case "756"
                    dadosBoleto.CarteiraTipoCobranca = linha("TipoCobrança")
                    ' When present, the account digit is appended directly, with no hyphen.
                    If Not String.IsNullOrEmpty(linha("Digito").ToString) Then
                        dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & "/" & linha("Conta").ToString.PadLeft(7, "0"c) & linha("Digito")
                    Else
                        dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & "/" & linha("Conta").ToString.PadLeft(7, "0"c)
                    End If
                    'BASA
                Case "003"
                    dadosBoleto.CarteiraTipoCobranca = "CNR"
                    ' This layout pads the agency to 3 digits, not 4.
                    dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(3, "0"c) & "-" & linha("DígitoAgência") & "/" & linha("Conta").ToString.PadLeft(6, "0"c) & "-" & linha("DígitoConta")
                    dadosBoleto.NossoNumero = AcertoDg(dadosBoleto.NossoNumero.ToString.PadLeft(8, "0"c), "0", 0, 16)

                Case "097"
                    dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & "/" & linha("Conta").ToString.PadLeft(8, "0"c) & "-" & linha("DígitoConta")
                    dadosBoleto.NossoNumero = AcertoDg(dadosBoleto.NossoNumero.ToString.PadLeft(20, "0"c), "0", 0, 20)

                Case "021"
                    ' Only TipoCobrança values 1 and 3 set a carteira ("11" and "13"). Any other
                    ' value leaves it unchanged.
                    Select Case Val(linha("TipoCobrança"))
                        Case 1
                            dadosBoleto.CarteiraTipoCobranca = "11"
                        Case 3
                            dadosBoleto.CarteiraTipoCobranca = "13"
                    End Select
                    dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & "/" & Format(linha("Conta"), "00,000,000,000")
                    ' Expects 10 characters: the first 8, a hyphen, then the last 2.
                    dadosBoleto.NossoNumero = Left(dadosBoleto.NossoNumero, 8) & "-" & Right(dadosBoleto.NossoNumero, 2)

                Case "085"
                    dadosBoleto.CarteiraTipoCobranca = linha("TipoCobrança").ToString.PadLeft(2, "0"c)
                    ' Cobradora is padded to 6 and split 5-1, and Conta is padded to 8 and split
                    ' 7-1. Cobradora 1234 gives "00123-4/…".
                    dadosBoleto.CodigoCedente = Left(linha("Cobradora").ToString.PadLeft(6, "0"c), 5) & "-" & Right(linha("Cobradora").ToString.PadLeft(6, "0"c), 1) & "/" & Left(linha("Conta").ToString.PadLeft(8, "0"c), 7) & "-" & Right(linha("Conta").ToString.PadLeft(8, "0"c), 1)

                    Dim strConta As String = linha("Conta").ToString.PadLeft(8, "0"c)
                    ' Strips a single leading zero from the whole code, so "00123-4/…" becomes
                    ' "0123-4/…".
                    If Left(dadosBoleto.CodigoCedente, 1) = "0" Then
                        dadosBoleto.CodigoCedente = Mid(dadosBoleto.CodigoCedente, 2)
                    End If

                    ' NossoNumero becomes the 8-digit account followed by the 9-digit padded
                    ' number, 17 digits in total.
                    dadosBoleto.NossoNumero = strConta + dadosBoleto.NossoNumero.ToString.PadLeft(9, "0"c)

                Case "091"
                    dadosBoleto.CarteiraTipoCobranca = linha("TipoCobrança").ToString.PadLeft(2, "0"c)
                    dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & "-" & NZ(linha("DígitoAgência"), 0) & "/" & linha("Conta").ToString.PadLeft(10, "0"c) & "-" & NZ(linha("DígitoConta"), 0)
                    dadosBoleto.NossoNumero = AcertoDg(dadosBoleto.NossoNumero.ToString.PadLeft(11, "0"c), "0", 0, 11)
                    ' Splits the padded result into 10 characters, a hyphen and the last
                    ' character.
                    dadosBoleto.NossoNumero = Left(dadosBoleto.NossoNumero, 10) & "-" & Right(dadosBoleto.NossoNumero, 1)

                Case "136"
                    ' A blank TipoCobrança defaults to "21", and the value is padded to 2 digits,
                    ' so "1" becomes "01".
                    dadosBoleto.CarteiraTipoCobranca = If(String.IsNullOrWhiteSpace(linha("TipoCobrança").ToString), "21", linha("TipoCobrança").ToString).PadLeft(2, "0"c)
                    dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & "-" & NZ(linha("DígitoAgência"), 0) & "/" & linha("Conta").ToString.PadLeft(10, "0"c)

                Case "084"
                    dadosBoleto.CarteiraTipoCobranca = If(String.IsNullOrWhiteSpace(linha("TipoCobrança").ToString), "21", linha("TipoCobrança").ToString).PadLeft(2, "0"c)
                    dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & "-" & NZ(linha("DígitoAgência"), 0) & "/" & linha("Conta").ToString.PadLeft(7, "0"c) & "-" & NZ(linha("DígitoConta"), 0)
                    dadosBoleto.NossoNumero = Left(dadosBoleto.NossoNumero, 11) & "-" & Right(dadosBoleto.NossoNumero, 1)
                Case "133"
                    dadosBoleto.CarteiraTipoCobranca = If(String.IsNullOrWhiteSpace(linha("TipoCobrança").ToString), "21", linha("TipoCobrança").ToString).PadLeft(2, "0"c)
                    dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & "-" & NZ(linha("DígitoAgência"), 0) & "/" & linha("Conta").ToString.PadLeft(7, "0"c) & "-" & NZ(linha("DígitoConta"), 0)
                    dadosBoleto.NossoNumero = Left(dadosBoleto.NossoNumero, 11) & "-" & Right(dadosBoleto.NossoNumero, 1)
                Case "070"
                    dadosBoleto.CarteiraTipoCobranca = If(String.IsNullOrWhiteSpace(linha("TipoCobrança").ToString), "21", linha("TipoCobrança").ToString).PadLeft(2, "0"c)
                    ' A fixed "0" in front of the 7-digit account gives an 8-character code.
                    dadosBoleto.CodigoCedente = "0" & linha("Conta").ToString.PadLeft(7, "0"c)
                    ' Truncates to 12 characters without formatting. The 336 and 077 cases below
                    ' truncate to 10 and 11.
                    dadosBoleto.NossoNumero = Left(dadosBoleto.NossoNumero, 12)
                Case "336"
                    dadosBoleto.CarteiraTipoCobranca = linha("TipoCobrança")
                    dadosBoleto.CodigoCedente = linha("Agência").ToString.PadLeft(4, "0"c) & "/" & linha("Cobradora").ToString.PadLeft(12, "0"c)
                    dadosBoleto.NossoNumero = Left(dadosBoleto.NossoNumero, 10)
                Case "274"
                    dadosBoleto.CarteiraTipoCobranca = linha("TipoCobrança")
                    ' The agency is used unpadded as the whole code.
                    dadosBoleto.CodigoCedente = linha("Agência").ToString
                Case "077"
                    dadosBoleto.CarteiraTipoCobranca = linha("TipoCobrança")
                    dadosBoleto.CodigoCedente = linha("Agência").ToString
                    dadosBoleto.Agencia = linha("Agência").ToString.PadLeft(4, "0"c)
                    dadosBoleto.NossoNumero = Left(dadosBoleto.NossoNumero, 11)
            End Select

            ' The tarifa is added to the amount only when TaxaBoletos is off and the tarifa is
            ' positive. The same test at the tarifa message below keeps the message and the amount
            ' consistent. For example, Saldo 100, JurosBoleto 2.5 and Tarifa 3 give 105.5,
            ' formatted with the culture's decimal separator.
            If Not NZ(linha("TaxaBoletos"), False) AndAlso dadosBoleto.Tarifa > 0 Then
                dadosBoleto.ValorDocumento = Format(linha("Saldo") + NZ(linha("JurosBoleto"), 0) + dadosBoleto.Tarifa, "0.00")
            Else
                dadosBoleto.ValorDocumento = Format(linha("Saldo") + NZ(linha("JurosBoleto"), 0), "0.00")
            End If

            ' Multa is a percentage of the document amount. For example, 200 and 2 give "MULTA DE
            ' 4,00 APOS O VENCIMENTO" under a comma-decimal culture.
            dadosBoleto.Mensagem1 = "MULTA DE " & Format((CDbl(dadosBoleto.ValorDocumento) * CDbl(dadosBoleto.Multa) / 100), "0.00") & " APOS O VENCIMENTO"

            ' Mora is also a percentage. For example, 200 × 0.033 / 100 = 0.066, shown as 0,07. A
            ' zero result falls back to the fixed ValorMoraDia.
            Dim vMora As Decimal = (CDec(dadosBoleto.ValorDocumento) * CDec(dadosBoleto.Mora)) / 100

            If vMora = 0 Then
                vMora = dadosBoleto.ValorMoraDia
            End If

            dadosBoleto.Mensagem2 = "JUROS DE R$ "
            dadosBoleto.Mensagem2 += vMora.ToString("F2", CultureInfoBr)
            dadosBoleto.Mensagem2 += " AO DIA"

            ' The discount-days lookup filters by vCODEMPRESA, not by the row's Empresa column,
            ' plus the bank and payment form.
            Dim diasDesconto As Integer = NZ(pesquisa("DiasDesconto", "BancosEmpresa", String.Format("CodBanco='{0}' And Empresa='{1}' and FormaPagamento='{2}'", dadosBoleto.Banco, vCODEMPRESA, dadosBoleto.FormaPagamento)), 0)

            If CDbl(dadosBoleto.Desconto) <> 0 Then
                ' For example, amount 200 with 5% off gives a discount of 10. With diasDesconto 3
                ' the deadline is Vencimento minus three days, and zero or less means until
                ' Vencimento. The trailing vbCrLf puts any tarifa text on a new line.
                dadosBoleto.Mensagem3 = "CONCEDER DESCONTO DE " & Format(Math.Round(dadosBoleto.ValorDocumento * dadosBoleto.Desconto / 100, 2), "CURRENCY") & If(diasDesconto <= 0, " ATÉ O VENCIMENTO", String.Format(" ATÉ O DIA {0}", dadosBoleto.Vencimento.AddDays(-diasDesconto).ToString("dd/MM/yyyy"))) & vbCrLf
            End If

            ' For bank 003, Mensagem3 is replaced by the free message, which discards any discount
            ' text. The free-message slot then shows the convênio and agency read from
            ' BancosEmpresa.
            If dadosBoleto.Banco = "003" Then
                dadosBoleto.Mensagem3 = dadosBoleto.MensagemLivre
                dadosBoleto.MensagemLivre = "ARRECADACAO BASA - CONVENIO: " & Format(NZ(pesquisa("ConvênioDébito", "BancosEmpresa", "CodBanco='" & dadosBoleto.Banco & "' And Empresa=" & linha("Empresa")), 0), "0000") & "   AGÊNCIA: " & Format(NZ(pesquisa("Agência", "BancosEmpresa", "CodBanco='" & dadosBoleto.Banco & "' And Empresa=" & linha("Empresa")), 0), "000") & "-" & pesquisa("DígitoAgência", "BancosEmpresa", "CodBanco='" & dadosBoleto.Banco & "' And Empresa=" & linha("Empresa"))
            End If

            If Not NZ(linha("TaxaBoletos"), False) AndAlso dadosBoleto.Tarifa > 0 Then
                ' Appended to whatever Mensagem3 holds at this point, including the moved free
                ' message for bank 003.
                dadosBoleto.Mensagem3 += ("ESTÁ INCLUSO NO BOLETO O VALOR DE R$ " & dadosBoleto.Tarifa) & " A TÍTULO DE DESPESAS DE COBRANÇA"
            End If

            If dadosBoleto.Banco = "356" Then
                ' Runs after the Select Case, so the DigitoBoletoReal result is appended to the
                ' "agency / account" code built for 356.
                dadosBoleto.CodigoCedente = dadosBoleto.CodigoCedente + " / " + DigitoBoletoReal(Val(linha("NossoNumero")), linha("Empresa"))
            End If

            If dadosBoleto.Banco = "748" Then
                ' 748 shows a literal "X" as its digit, and every other bank gets Modulo11T of its
                ' code.
                dadosBoleto.CodigoBanco = dadosBoleto.Banco & "-X"
            Else
                dadosBoleto.CodigoBanco = dadosBoleto.Banco & "-" & Modulo11T(dadosBoleto.Banco)
            End If
            ' Runs after the Modulo11T line, so 085 always ends up as "085-1".
            If dadosBoleto.Banco = "085" Then
                dadosBoleto.CodigoBanco = dadosBoleto.Banco & "-1"
            End If
            dadosBoleto.NomeBanco = Trim(NZ(pesquisa("Banco", "Bancos", "CodBanco='" + dadosBoleto.Banco + "'"), ""))
            ' Vencimento is read again from the row before the barcode steps.
            dadosBoleto.Vencimento = linha("Vencimento")

            ' CrediCacoal rows replace the name looked up in Bancos, with the name depending on
            ' whether the bank is 237.
            If NZ(linha("CrediCacoal"), False) = True Then
                If dadosBoleto.Banco = "237" Then
                    dadosBoleto.NomeBanco = "UNICRED"
                Else
                    dadosBoleto.NomeBanco = "CREDICACOAL"
                End If
            End If

            'Aqui vem aonde codigou barras
            Dim campoLivre As String = MontaCampoLivre(dadosBoleto.Banco,
                                                       dadosBoleto.CarteiraTipoCobranca,
                                                       linha("NossoNumero").ToString.Trim,
                                                       dadosBoleto.Vencimento,
                                                       linha("Empresa"),
                                                       dadosBoleto.FormaPagamento)
            ' The barcode pieces use the raw, trimmed NossoNumero column, not the display form
            ' built above, together with the final bank code and amount.
            Dim fatorVencimento As String = MontaFatorVencimento(dadosBoleto.Vencimento)
            Dim valorCodigoBarras As String = FormataValor(dadosBoleto.ValorDocumento)

            ' The check digit covers the bank code, a literal "9", the due-date factor, the
            ' formatted amount and the campo livre, in that order.
            Dim moduloCodigoBarras As String = ModuloDvCodigoBarras(dadosBoleto.Banco + "9" + fatorVencimento + valorCodigoBarras + campoLivre)

            ' For these codes, the digitable line and barcode come from stored row columns, and
            ' the values computed above go unused. 099 appears here but has no layout case.
            If New String() {"133", "084", "070", "422", "104", "099", "336", "274"}.Contains(dadosBoleto.Banco) Then
                dadosBoleto.LinhaDigitavel = linha("BoletoLinhaDigitavel").ToString.Trim
                dadosBoleto.CodigoBarras = linha("BoletoCodigoBarras").ToString.Trim
            Else
                dadosBoleto.LinhaDigitavel = MontaLinhaDigitavel(dadosBoleto.Banco, campoLivre, moduloCodigoBarras, fatorVencimento, valorCodigoBarras)
                dadosBoleto.CodigoBarras = MontaCodigoBarras(dadosBoleto.Banco, campoLivre, fatorVencimento, valorCodigoBarras)
            End If

            ' Called for every boleto, including the ones whose line was read from the row.
            GravarLinhaDigitavel(dadosBoleto.LinhaDigitavel, codDuplicata)

            If dadosAdicionais IsNot Nothing Then
                ' The commas are replaced before parsing with InvariantCulture, so "105,50" gives
                ' 105.50. This assumes ValorDocumento has no thousands separator.
                dadosAdicionais.ValorTotal = Convert.ToDecimal(dadosBoleto.ValorDocumento.Replace(",", "."), CultureInfo.InvariantCulture)
                dadosBoleto.DadosAdicionais = dadosAdicionais
            End If

            Dim exibirMensagemQuitacao As Boolean = NZ(pesquisa("ExibirMensagemQuitação", "Empresas", $"CodEmpresa = '{linha("Empresa").ToString}'"), 0)

            ' Looks up the active ('A') invoice matching the row's RPS number and series within
            ' the company.
            Dim operacaoCodDuplicata As String = NZ(pesquisa("Operação", "NotasFiscaisSaída", $"Empresa = '{linha("Empresa").ToString}' AND NúmeroNota = '{linha("NumeroRps").ToString}' AND Série = '{linha("SerieRPS").ToString}' AND Status = 'A'"), String.Empty).ToString

            ' Only invoices whose Operação starts with "Fat" qualify, and only when the company
            ' has ExibirMensagemQuitação set.
            If exibirMensagemQuitacao AndAlso Not String.IsNullOrWhiteSpace(operacaoCodDuplicata) AndAlso Left(operacaoCodDuplicata, 3).Equals("Fat") Then
                ' The period is the whole calendar year before the emission year: emission year Y
                ' covers January 1 to December 31 of Y-1.
                Dim anoSegundoAno As Integer = CDate(linha("DataEmissão")).Year
                Dim dataSegAnoDez As New Date(anoSegundoAno - 1, 12, 31)
                Dim dataSegAnoUm As New Date(anoSegundoAno - 1, 1, 1)
                ' Sums the client's open balance due in that year. The dates are passed as named
                ' parameters, while the client code is embedded in the filter text.
                Dim debito As Decimal = NZ(pesquisa("SUM(Saldo)", "ContasReceber", $"Cliente = '{dadosBoleto.CodCliente}' And Vencimento >= @inicio And Vencimento <= @fim", New Dictionary(Of String, Object) From {{"@inicio", dataSegAnoUm}, {"@fim", dataSegAnoDez}}), 0)

                ' The clearance text is written only when the sum, or its default, is exactly
                ' zero. Any balance leaves MensagemQuitacao unset.
                If debito = 0 Then
                    dadosBoleto.MensagemQuitacao = $"Informamos que não existem débitos pendentes de sua responsabilidade, no período de {dataSegAnoUm.ToString("dd/MM/yyyy")} a {dataSegAnoDez.ToString("dd/MM/yyyy")}, lei 12.007/09. Esta declaração substitui os comprovantes mensais de {anoSegundoAno - 1} e dos anos anteriores."
                End If
            End If

        Catch ex As Exception
            ' Any failure is rethrown, so the caller never receives a partly filled Boleto.
            Throw ex
        End Try

        ' Reached only when every step above succeeded.
        Return dadosBoleto
    End Function


End Class
End Namespace
