Imports System.Data.SqlClient
Imports MessagingToolkit.QRCode.Codec
Imports MessagingToolkit.QRCode.Codec.Data
Imports ServiceNFSe.Util
Namespace Models
Partial Public Class Boleto

#Region "Métodos Privados - Funções para Geração do Boleto"

    ''' <summary>
    ''' Builds the bank-specific free field of the barcode for one bank code. It reads the company's
    ''' BancosEmpresa entry for that bank and payment form, then joins agency, account, carteira and
    ''' the number in that bank's order. ObtemDadosBoleto passes the trimmed raw NossoNumero of the
    ''' row, not its formatted display value. The result goes into the barcode check digit,
    ''' MontaLinhaDigitavel and MontaCodigoBarras. nossoNumero and carteira are passed ByVal, so
    ''' reassigning them below does not reach the caller.
    ''' </summary>
    Private Function MontaCampoLivre(banco As String, carteira As String, nossoNumero As String, vencimento As Date, Optional empresaDuplicata As Long = 0, Optional formaPagamento As String = "") As String
        ' Every variable here starts as an empty string, so a branch that never assigns CampoLivre
        ' returns "".
        Dim SzAgencia, SzConta, SzAuxCed, SzFator As New String("")
        Dim SzDigCedente, SZCedenteUF, SzAuxDV, SzCodServ1 As New String("")
        Dim CampoLivre, codigoConvenio, SzAux As New String("")

        Try

            ' The agency is read once for every bank and left-padded to four digits, for example
            ' "123" becomes "0123". Branches 003 and 085 replace it with their own form.
            SzAgencia = Funcoes.pesquisa("Agência", "BancosEmpresa WITH (NOLOCK)", String.Format("CodBanco='{0}' AND Empresa={1}", banco, empresaDuplicata) & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString().PadLeft(4, "0")

            ' The match is on the exact text, so the code must carry its leading zeros ("001", not
            ' "1").
            Select Case banco

                Case "001"

                    Dim usaCrediCacoal, usaCorrespondenteSicoob As Boolean
                    Dim intTipoConv As Integer
                    ' A null TipoConvênio counts as 6.
                    intTipoConv = Funcoes.NZ(Funcoes.pesquisa("TipoConvênio", "BancosEmpresa WITH (NOLOCK)", "Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento) & " And CodBanco='" & banco & "'"), 6)
                    SzConta = Funcoes.pesquisa("Conta", "BancosEmpresa WITH (NOLOCK)", "CodBanco='" & banco & "' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento))
                    usaCrediCacoal = Funcoes.NZ(Funcoes.pesquisa("CrediCacoal", "BancosEmpresa WITH (NOLOCK)", "Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento) & " And CodBanco='" & banco & "'"), 0)
                    usaCorrespondenteSicoob = Funcoes.NZ(Funcoes.pesquisa("CorrespondenteSicoob", "BancosEmpresa WITH (NOLOCK)", "Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento) & " And CodBanco='" & banco & "'"), 0)
                    ' A null code counts as 0. It is padded to 7 so it can be compared with the
                    ' first seven characters of nossoNumero below, for example 1234 becomes
                    ' "0001234".
                    codigoConvenio = Funcoes.NZ(Funcoes.pesquisa("CódigoEmpresa", "BancosEmpresa WITH (NOLOCK)", "Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento) & " And CodBanco='" & banco & "'"), 0).ToString().PadLeft(7, "0")
                    If Not usaCrediCacoal Then
                        ' A trimmed number shorter than 17 characters forces the type-6 layout
                        ' whatever TipoConvênio says. Example: an 11-digit number gives number
                        ' (11) + agency (4) + account + carteira (2).
                        If Len(Trim(nossoNumero)) < 17 Then intTipoConv = 6
                        If intTipoConv = 6 Then
                            'Cobrança sem registro
                            CampoLivre = Left(nossoNumero, 11) & SzAgencia & SzConta & Left(carteira, 2)
                        ElseIf usaCorrespondenteSicoob And Val(codigoConvenio) <> 0 Then
                            ' For a Sicoob correspondent with a nonzero agreement, the last six
                            ' characters of the padded code lead. Example: "0001234" contributes
                            ' "001234".
                            CampoLivre = Right(codigoConvenio, 6) & Left(nossoNumero, 17) & Left(carteira, 2)
                        Else
                            ' Otherwise six zeros take the place of the agreement code.
                            CampoLivre = "000000" & Left(nossoNumero, 17) & Left(carteira, 2)
                        End If

                    Else
                        ' This rebuilds the number the same way ObtemDadosBoleto does for display:
                        ' agreement (7) + characters 2-5 + characters 6-11. Both places must
                        ' change together.
                        If codigoConvenio <> Left(nossoNumero, 7) Then
                            CampoLivre = "000000" & codigoConvenio & Mid(nossoNumero, 2, 4) & Mid(nossoNumero, 6, 6) & Left(carteira, 2)
                        Else
                            CampoLivre = "000000" & Left(nossoNumero, 17) & Left(carteira, 2)
                        End If
                    End If
                Case "004"

                    ' The account is padded to 7 and cut to 7. PadLeft(1) turns a blank digit into
                    ' "0".
                    SzConta = Left(Funcoes.pesquisa("Conta", "BancosEmpresa WITH (NOLOCK)", "CodBanco='004' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString().PadLeft(7, "0"), 7)
                    SzDigCedente = Funcoes.pesquisa("DígitoConta", "BancosEmpresa WITH (NOLOCK)", "CodBanco='004' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString().PadLeft(1, "0")
                    ' Each carteira picks a fixed two-character code, and an unlisted carteira
                    ' gets the same code as "1".
                    Select Case carteira
                        Case "1"
                            SZCedenteUF = "47"
                        Case "2"
                            SZCedenteUF = "45"
                        Case "3"
                            SZCedenteUF = "46"
                        Case "4"
                            SZCedenteUF = "21"
                        Case "5"
                            SZCedenteUF = "45"
                        Case "6"
                            SZCedenteUF = "46"
                        Case "7"
                            SZCedenteUF = "04"
                        Case "8"
                            SZCedenteUF = "48"
                        Case "9"
                            SZCedenteUF = "97"
                        Case "0"
                            SZCedenteUF = "51"
                        Case "A"
                            SZCedenteUF = "49"
                        Case "B"
                            SZCedenteUF = "52"
                        Case "C"
                            SZCedenteUF = "58"
                        Case "D"
                            SZCedenteUF = "95"
                        Case "E"
                            SZCedenteUF = "63"
                        Case "F"
                            SZCedenteUF = "53"
                        Case "G"
                            SZCedenteUF = "54"
                        Case "H"
                            SZCedenteUF = "55"
                        Case "I"
                            SZCedenteUF = "57"
                        Case "J"
                            SZCedenteUF = "59"
                        Case "K"
                            SZCedenteUF = "61"
                        Case Else
                            SZCedenteUF = "47"
                    End Select
                    ' Agency 4 + account 7 + digit 1 + number 8 + code 2 + "000" gives 25
                    ' characters when each part fills its width.
                    CampoLivre = SzAgencia & SzConta & SzDigCedente & Left(nossoNumero, 8) & SZCedenteUF & "000"
                ' The layout is "9" + account (7) + number padded to 13 + "0" + carteira, so a
                ' three-character carteira gives 25 characters.
                Case "033"
                    SzConta = Funcoes.pesquisa("Conta", "BancosEmpresa WITH (NOLOCK)", "CodBanco='033' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString().PadLeft(7, "0")
                    CampoLivre = "9" & SzConta & Trim(nossoNumero).PadLeft(13, "0") & "0" & carteira
                Case "041"
                    ' The account is padded to 9 and the first 7 are kept. Example: "12345678"
                    ' becomes "012345678" and then "0123456".
                    SzConta = Left(Funcoes.pesquisa("Conta", "BancosEmpresa WITH (NOLOCK)", "CodBanco='041' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString().PadLeft(9, "0"), 7)
                    ' ObtemDadosBoleto sets CR or SR for this bank. CR maps to "1", and every
                    ' other value maps to "2".
                    If carteira = "CR" Then
                        carteira = "1"
                    Else
                        carteira = "2"
                    End If
                    ' This gives 1 + 1 + 4 + 7 + 8 + 2 = 23 characters.
                    CampoLivre = carteira & "1" & SzAgencia & SzConta & Left(nossoNumero, 8) & "40"
                    ' The Mod10 digit is appended before the Mod11 step, so Mod11Banrisul sees it.
                    CampoLivre = CampoLivre & Mod10Banrisul(CampoLivre)
                    ' The return value replaces the whole field rather than being appended to it.
                    CampoLivre = Mod11Banrisul(CampoLivre)
                Case "104"
                    ' The whole BancosEmpresa row is read. For 104, ObtemDadosBoleto takes the
                    ' line and barcode stored on the row, so this field only feeds its unused
                    ' check digit.
                    Dim dtrTipoConv As DataRowCollection = CType(Funcoes.NZ(
                              Funcoes.retornarResultadoSELECT("SELECT * FROM BancosEmpresa WITH (NOLOCK) WHERE CodBanco='104' AND Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)),
                              Nothing), DataRowCollection)

                    If dtrTipoConv Is Nothing Then
                        ' With no row, CampoLivre stays empty.
                        Exit Select
                    End If

                    ' Type 0 and any type other than 1 build the same layout: number (10) + agency
                    ' (4) + Cobradora (3) + account (8), 25 characters.
                    If dtrTipoConv(0)("TipoConvênio") = 0 Then
                        'Normal na CEF
                        CampoLivre = Left(nossoNumero, 10) & dtrTipoConv(0)("Agência").ToString().PadLeft(4, "0") & dtrTipoConv(0)("Cobradora").ToString().PadLeft(3, "0") & dtrTipoConv(0)("Conta").ToString().PadLeft(8, "0")

                    ElseIf dtrTipoConv(0)("TipoConvênio") = 1 Then
                        'SIGCB
                        Dim SzGrupoAbert, szOrma, SzOrdemAbert1,
                            szID_Cob, SzOrdem As New String("")
                        ' The number is cut into positions 1, 2, 3-5, 6-8 and 9-17, then reordered
                        ' below.
                        SzGrupoAbert = Left(nossoNumero, 1)
                        SzOrdemAbert1 = Mid(nossoNumero, 2, 1)
                        szID_Cob = Mid(nossoNumero, 3, 3)
                        SzOrdem = Mid(nossoNumero, 6, 3)
                        szOrma = Mid(nossoNumero, 9, 9)
                        ' The order is account (6) + digit + positions 3-5 + position 1 +
                        ' positions 6-8 + position 2 + positions 9-17, which is 24 characters with
                        ' a one-character digit.
                        CampoLivre =
                            dtrTipoConv(0)("Conta").ToString().PadLeft(6, "0") & dtrTipoConv(0)("Digito").ToString() & szID_Cob & SzGrupoAbert & SzOrdem & SzOrdemAbert1 & szOrma
                        ' The check digit is computed over the reordered string and appended.
                        CampoLivre = CampoLivre & ModuloDvCampoLivre(CampoLivre)
                    Else
                        'Cobrança Forçada
                        CampoLivre = Left(nossoNumero, 10) & dtrTipoConv(0)("Agência").ToString().PadLeft(4, "0") & dtrTipoConv(0)("Cobradora").ToString().PadLeft(3, "0") & dtrTipoConv(0)("Conta").ToString().PadLeft(8, "0")
                    End If
                Case "237"
                    SzConta = Funcoes.pesquisa("Conta", "BancosEmpresa WITH (NOLOCK)", "CodBanco='237' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString().PadLeft(7, "0")
                    ' The layout is agency (4) + carteira + number padded to 11 + account (7) +
                    ' "0". ObtemDadosBoleto pads the carteira to 2, which gives 25 characters.
                    CampoLivre = SzAgencia & carteira & Trim(Left(nossoNumero, 11)).ToString().PadLeft(11, "0") & SzConta & "0"
                Case "341"
                    SzConta = Funcoes.pesquisa("Conta", "BancosEmpresa WITH (NOLOCK)", "CodBanco='341' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString().PadLeft(5, "0")
                    ' This digit covers agency and account only and is placed after them below.
                    SzAuxDV = Modulo10(SzAgencia & SzConta)
                    SzAux = Trim(nossoNumero)
                    ' An 8-character number gets a Modulo10 digit. Carteira 112 leaves agency and
                    ' account out of the digit input, the same rule ObtemDadosBoleto uses for
                    ' display.
                    If SzAux.Length = 8 Then
                        If carteira <> "112" Then
                            SzAux = SzAux & Modulo10(SzAgencia & SzConta & carteira & SzAux.PadLeft(8, "0"))
                        Else
                            SzAux = SzAux & Modulo10(carteira & SzAux.PadLeft(8, "0"))
                        End If
                    End If
                    ' A number of any other length is used as given, with "-" and "/" removed.
                    ' With a 3-character carteira, 3 + 9 + 4 + 5 + 1 + 3 gives 25.
                    CampoLivre = carteira & SzAux.Replace("-", "").Replace("/", "") & SzAgencia & SzConta & SzAuxDV & "000"
                Case "356"
                    SzConta = Funcoes.pesquisa("Conta", "BancosEmpresa WITH (NOLOCK)", "CodBanco='356' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString().PadLeft(7, "0")
                    ' Padding to 13 does not change the value that Val passes to DigitoBoletoReal,
                    ' so the digit matches the one ObtemDadosBoleto computes from the raw number.
                    nossoNumero = Trim(nossoNumero).PadLeft(13, "0")
                    CampoLivre = SzAgencia & SzConta & DigitoBoletoReal(Val(nossoNumero), empresaDuplicata) & nossoNumero
                Case "399"
                    SzConta = Funcoes.pesquisa("Conta", "BancosEmpresa WITH (NOLOCK)", "CodBanco='399' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString().PadLeft(7, "0")
                    If carteira = "CNR" Then
                        ' The last three characters of the trimmed number are dropped before
                        ' AcertoDg. Example: 13 characters keep 10. A number shorter than three
                        ' characters makes Left get a negative length, which throws.
                        CampoLivre = SzConta & AcertoDg(Left(Trim(nossoNumero), Len(Trim(nossoNumero)) - 3), "0", 1, 13) & DataJuliana(vencimento) & "2"
                    Else
                        ' ObtemDadosBoleto turns any carteira other than CNR into CSB, so CSB
                        ' reaches this branch.
                        CampoLivre = Left(nossoNumero, 11) & SzAgencia & SzConta & "001"
                    End If
                Case "748"
                    SzCodServ1 = Funcoes.pesquisa("Cobradora", "BancosEmpresa WITH (NOLOCK)", "CodBanco='748' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString().PadLeft(2, "0")
                    SzConta = Funcoes.pesquisa("Conta", "BancosEmpresa WITH (NOLOCK)", "CodBanco='748' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString().PadLeft(5, "0")

                    ' An empty carteira counts as "C". Only "C" gives the prefix "3", so the CR
                    ' and SR values from ObtemDadosBoleto give "1".
                    If carteira = "" Then carteira = "C"
                    ' The 24 characters (1 + 1 + 9 + 4 + 2 + 5 + 2) appear twice, once as the
                    ' field and once as the Modulo11T input, so both copies must change together.
                    CampoLivre = (If(carteira = "C", "3", "1") & "1" & Trim(nossoNumero).PadLeft(9, "0") & SzAgencia & SzCodServ1 & SzConta & "10") & Modulo11T(If(carteira = "C", "3", "1") & "1" & Trim(nossoNumero).PadLeft(9, "0") & SzAgencia & SzCodServ1 & SzConta & "10")
                Case "756"
                    SzConta = Funcoes.pesquisa("Conta", "BancosEmpresa WITH (NOLOCK)", "CodBanco='756' And Empresa=" & empresaDuplicata & " And FormaPagamento=" & formaPagamento).ToString.PadLeft(7, "0")
                    Dim digitoBenef As String = Convert.ToString(Funcoes.pesquisa("Digito", "BancosEmpresa WITH (NOLOCK)", "CodBanco='756' And Empresa=" & empresaDuplicata & " And FormaPagamento=" & formaPagamento))
                    Dim tipoModalidade As Long = Funcoes.NZ(Funcoes.pesquisa("Modalidade", "BancosEmpresa WITH (NOLOCK)", "CodBanco='756' And Empresa=" & empresaDuplicata & " And FormaPagamento=" & formaPagamento), 0)

                    If Not String.IsNullOrEmpty(digitoBenef) Then
                        ' With a beneficiary digit, the last six account characters plus the digit
                        ' keep the width at 7.
                        SzConta = Right(SzConta, 6) & digitoBenef

                        If tipoModalidade = 0 Then
                            ' Carteira is compared with a number here. "1" picks "01", and any
                            ' other carteira picks "02".
                            If carteira = 1 Then
                                CampoLivre = "01" + SzConta + Trim(nossoNumero).PadLeft(8, "0") + "001"
                            Else
                                CampoLivre = "02" + SzConta + Trim(nossoNumero).PadLeft(8, "0") + "001"
                            End If
                        Else
                            ' A nonzero modality is used directly, padded to two digits.
                            CampoLivre = tipoModalidade.ToString.PadLeft(2, "0") + SzConta + Trim(nossoNumero).PadLeft(8, "0") + "001"
                        End If
                    Else
                        If tipoModalidade = 0 Then
                            ' Without a digit, modality 0 always gives "01" whatever the carteira.
                            CampoLivre = "01" + SzConta + Trim(nossoNumero).PadLeft(8, "0") + "001"
                        Else
                            CampoLivre = tipoModalidade.ToString.PadLeft(2, "0") + SzConta + Trim(nossoNumero).PadLeft(8, "0") + "001"
                        End If
                    End If

                    ' Example: carteira "1", agency "0123", account "0012345", digit "6", number
                    ' "789" gives "1" + "0123" + "01" + "0123456" + "00000789" + "001", 25
                    ' characters.
                    CampoLivre = carteira & SzAgencia & CampoLivre

                Case "422"
                    ' For 422, ObtemDadosBoleto uses the stored line and barcode, so this field
                    ' only feeds its unused check digit.
                    If Val(carteira) <> 6 Then
                        ' Agency (4) + agency digit + account (8) + digit; a null digit becomes 0.
                        SzConta = Funcoes.pesquisa("Agência", "BancosEmpresa WITH (NOLOCK)", "CodBanco='" & banco & "' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString().PadLeft(4, "0") & Funcoes.NZ(Funcoes.pesquisa("DígitoAgência", "BancosEmpresa", "CodBanco='" & banco & "' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)), 0) & Funcoes.pesquisa("Conta", "BancosEmpresa", "CodBanco='" & banco & "' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString().PadLeft(8, "0") & Funcoes.NZ(Funcoes.pesquisa("Digito", "BancosEmpresa", "CodBanco='422' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)), 0)
                        ' With one-character digits, 1 + 14 + 9 + 1 gives 25 characters.
                        CampoLivre = "7" & SzConta & Trim(nossoNumero).PadLeft(9, "0") & "2"
                    Else
                        SzConta = Funcoes.pesquisa("ConvênioDébito", "BancosEmpresa WITH (NOLOCK)", "CodBanco='" & banco & "' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString().PadLeft(6, "0")
                        ' Carteira 6 uses ConvênioDébito padded to 6 instead of agency and
                        ' account, and ends with "4" instead of "2".
                        CampoLivre = "7" & SzConta & AcertoDg(Trim(nossoNumero).PadLeft(9, "0"), "0", 1, 17) & "4"
                    End If

                Case "003"
                    ' The agency keeps its last three digits plus the agency digit, replacing the
                    ' four-digit form read above.
                    SzAgencia = Right(SzAgencia, 3) & Funcoes.pesquisa("DígitoAgência", "BancosEmpresa WITH (NOLOCK)", "CodBanco='" & banco & "' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento))
                    SzConta = Funcoes.pesquisa("ConvênioDébito", "BancosEmpresa WITH (NOLOCK)", "CodBanco='" & banco & "' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString().PadLeft(4, "0")
                    ' This is the same AcertoDg call ObtemDadosBoleto makes for display, so both
                    ' must change together.
                    nossoNumero = AcertoDg(Trim(nossoNumero).PadLeft(8, "0"), "0", 0, 16)
                    CampoLivre = SzAgencia & SzConta & nossoNumero & "8"
                Case "097", "098"
                    ' ObtemDadosBoleto rewrites 098 to 097 before calling. The number is not
                    ' padded here, so only a 20-character number gives 25 characters.
                    CampoLivre = "00000" + nossoNumero
                Case "021"
                    ' The Conta column is padded to 11 here.
                    Dim cedente = Funcoes.pesquisa("Conta", "BancosEmpresa WITH (NOLOCK)", "CodBanco='" & banco & "' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString().PadLeft(11, "0")
                    CampoLivre = Left(nossoNumero, 8)
                    CampoLivre = CampoLivre & cedente
                    CampoLivre = CampoLivre & "4"
                    CampoLivre = CampoLivre & "021"
                    ' Number (8) + account (11) + "4" + "021" gives 23 characters, and the
                    ' Modulo10 digit over them makes 24.
                    CampoLivre = CampoLivre & Modulo10(CampoLivre)
                    ' The Modulo11 digit covers the 24 characters, including the Modulo10 digit,
                    ' so the order of these two lines matters.
                    CampoLivre = CampoLivre & Modulo11Universal(CampoLivre)
                Case "085"
                    SzConta = Funcoes.pesquisa("Conta", "BancosEmpresa WITH (NOLOCK)", "CodBanco='" & banco & "' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString().PadLeft(8, "0")
                    ' This bank uses a six-digit agency, replacing the four-digit one read above.
                    SzAgencia = Funcoes.pesquisa("Agência", "BancosEmpresa WITH (NOLOCK)", "CodBanco='" & banco & "' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString().PadLeft(6, "0")
                    ' With a two-character carteira, 6 + 8 + 9 + 2 gives 25 characters.
                    CampoLivre = SzAgencia & SzConta & Trim(nossoNumero).PadLeft(9, "0") & carteira
                Case "091"
                    SzConta = Funcoes.pesquisa("Conta", "BancosEmpresa WITH (NOLOCK)", "CodBanco='" & banco & "' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString()
                    SzDigCedente = Funcoes.pesquisa("DígitoConta", "BancosEmpresa WITH (NOLOCK)", "CodBanco='" & banco & "' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString()
                    ' Account and digit are joined first and then padded together, for example
                    ' "12345" and "6" give "0000123456". The number is not trimmed before padding.
                    CampoLivre = SzAgencia & (SzConta & SzDigCedente).PadLeft(10, "0") & nossoNumero.PadLeft(11, "0")
                Case "136"
                    SzConta = Funcoes.pesquisa("Conta", "BancosEmpresa WITH (NOLOCK)", "CodBanco='" & banco & "' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString()
                    SzDigCedente = Funcoes.pesquisa("DígitoConta", "BancosEmpresa WITH (NOLOCK)", "CodBanco='" & banco & "' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString()
                    ' Right keeps only the last 11 characters when the number is longer.
                    CampoLivre = SzAgencia & (SzConta & SzDigCedente).PadLeft(10, "0") & Right(nossoNumero.PadLeft(11, "0"), 11)
                Case "246"
                    ' The Cobradora column is read into this variable, and its value is placed
                    ' after the carteira.
                    SZCedenteUF = Funcoes.pesquisa("Cobradora", "BancosEmpresa WITH (NOLOCK)", $"CodBanco = '{banco}' AND Empresa = {empresaDuplicata} AND FormaPagamento={formaPagamento}")
                    CampoLivre = SzAgencia & carteira & SZCedenteUF & Right(nossoNumero.PadLeft(11, "0"), 11)
                Case "077"
                    SZCedenteUF = Funcoes.pesquisa("Cobradora", "BancosEmpresa WITH (NOLOCK)", $"CodBanco = '{banco}' AND Empresa = {empresaDuplicata} AND FormaPagamento={formaPagamento}")
                    SzDigCedente = Funcoes.pesquisa("DígitoConta", "BancosEmpresa WITH (NOLOCK)", "CodBanco='" & banco & "' And Empresa=" & empresaDuplicata & String.Format(" And FormaPagamento={0}", formaPagamento)).ToString()
                    ' The layout is the same as 246: agency + carteira + Cobradora + the last 11
                    ' characters of the number.
                    CampoLivre = SzAgencia & carteira & SZCedenteUF & Right(nossoNumero.PadLeft(11, "0"), 11)
            End Select
        Catch ex As Exception
            ' Any error from the lookups or digit functions is passed on to the caller.
            Throw ex
        End Try
        ' This is empty for an unlisted bank code and for 104 without a BancosEmpresa row.
        Return CampoLivre
    End Function

#End Region

End Class
End Namespace
