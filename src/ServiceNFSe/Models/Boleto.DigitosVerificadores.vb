' Computes the check digits, date code and padding used to build boleto numbers and barcodes, and
' loads from SQL Server the customer, receivable, bank and invoice data a boleto run needs. The
' digit routines work only on the digit string they are given. They differ in their weight cycle
' (2 to 9, 2 to 7, or alternating 2 and 1) and in how the remainder becomes the final digit. Among
' them, only DigitoBoletoReal reads the database, through pesquisa, before handing its digits to
' Modulo10. RetornaConsultaSql and VerificarDuplicataAgrupadas both run on the shared strConn1
' connection, which must be open first, and the query also depends on vCODEMPRESA and
' dadosConfigurador.
Imports System.Data.SqlClient
Imports ServiceNFSe.Util

Namespace Models
    Partial Public Class Boleto

        ' Digito 10 (Módulo 10) = Usado no Bradesco, Santander, Nossa Caixa, Caixa Econômica, Bamerindus, HIPERCARD, Sicredi
        Private Function Modulo10(ByVal strNumeros As String) As Integer

            Dim intMultiplicador As Integer = 2, intProduto As Integer = 0
            Dim intModulo As Integer = 0, intSoma As Integer = 0

            ' Walks the digits from right to left with weights 2, 1, 2, 1 and so on. Every
            ' character must be a decimal digit, or Convert.ToInt32 throws.
            For intCount As Integer = strNumeros.Length - 1 To 0 Step -1

                intProduto = Convert.ToInt32(strNumeros.Substring(intCount, 1)) * intMultiplicador

                ' A product is at most 9*2 = 18, so only two-digit values need folding: 7*2 = 14
                ' adds 1 + 4 = 5 to the sum.
                If intProduto.ToString.Length = 2 Then

                    intProduto = Convert.ToInt32(intProduto.ToString.Substring(0, 1)) + Convert.ToInt32(intProduto.ToString.Substring(1, 1))

                End If

                intSoma += intProduto

                If intMultiplicador = 2 Then

                    intMultiplicador = 1

                Else

                    intMultiplicador = 2

                End If

            Next

            ' The digit is the distance up to the next multiple of ten. For "12", 2*2 + 1*1 = 5
            ' gives 5. A sum of 10, or an empty string with sum 0, gives 10, which is turned into
            ' 0 below.
            intModulo = 10 - (intSoma Mod 10)

            If intModulo = 10 Then

                intModulo = 0

            End If

            Return (intModulo)

        End Function

        ' Digito 11 (Módulo 11) = Usado no BB, BRB, ITAÚ
        Private Function Modulo11(ByVal campo As String) As Integer

            Dim total As Integer = 0
            Dim peso As Integer = 2

            ' Weights run from 2 through 9 starting at the rightmost digit, then restart at 2, so
            ' the ninth digit from the right is weighted 2 again.
            For i As Integer = campo.Length - 1 To 0 Step -1

                total += Convert.ToInt32(campo.Substring(i, 1)) * peso
                peso += 1

                If peso = 10 Then peso = 2

            Next

            ' total Mod 11 lies in 0..10, so this yields 1..11, and the results 10 and 11 are
            ' replaced by 1. For example, "1" gives total 2 and digit 9, while "0" gives total 0,
            ' then 11, then 1.
            Modulo11 = 11 - (total Mod 11)

            If Modulo11 = 0 Or Modulo11 > 9 Then

                Modulo11 = 1

            End If

        End Function

        'MÓDULO 10 BANRISUL
        Private Function Mod10Banrisul(ByVal strNumeros As String) As String

            ' Uses the same alternating 2 and 1 weighting as Modulo10 but reads digits with Val,
            ' so a non-digit character counts as 0 instead of throwing.
            Dim bytLen As Byte
            Dim bytMult As Byte
            Dim lngSoma As Long
            Dim lngProduto As Long
            Dim lngResto As Long
            Dim lngModulo As Long
            Dim lngForAte As Long

            Mod10Banrisul = vbNullString

            bytLen = Len(strNumeros)
            bytMult = 2
            lngSoma = 0
            Do While bytLen > 0
                lngProduto = Val(Mid$(strNumeros, bytLen, 1)) * bytMult
                ' Subtracting 9 from a product between 10 and 18 gives the same value as adding
                ' its two digits, as Modulo10 does.
                If lngProduto > 9 Then
                    lngProduto = lngProduto - 9
                End If
                lngSoma = lngSoma + lngProduto
                bytLen = bytLen - 1
                If bytMult = 2 Then
                    bytMult = 1
                Else
                    bytMult = 2
                End If
            Loop
            ' Computes lngSoma Mod 10 through truncating division: a sum of 23 gives lngResto 2
            ' and lngModulo 3.
            If lngSoma >= 10 Then
                lngResto = Int(lngSoma / 10#)
                lngModulo = lngSoma - (lngResto * 10)
            Else
                lngModulo = lngSoma
            End If
            ' The result is 10 minus the remainder, or 0 when the remainder is 0, so a sum of 23
            ' gives 7. The Long is returned in its string form.
            If lngModulo <> 0 Then
                lngForAte = 10 - lngModulo
            Else
                lngForAte = 0
            End If
            If lngForAte = 10 Then
                lngForAte = 0
            End If

            Mod10Banrisul = lngForAte

        End Function

        'DAC Banrisul
        Private Function Mod11Banrisul(ByVal campo As String) As String

            ' Returns the input followed by its check digit, and may first change the input's last
            ' digit, so callers must use the returned string rather than append a digit to their
            ' own copy.
            Dim bytLen As Byte
            Dim bytMult As Byte
            Dim lngSoma As Long
            Dim lngResto As Long
            Dim lngModulo As Long
            Dim lngForAte As Long
            Dim lngDígito As Long

            Mod11Banrisul = vbNullString

            bytLen = Len(campo)
            bytMult = 2
            lngSoma = 0
            ' Weights cycle from 2 to 7 starting at the rightmost character. Val reads a non-digit
            ' character as 0.
            Do While bytLen > 0
                lngSoma = lngSoma + Val(Mid$(campo, bytLen, 1)) * bytMult
                bytLen = bytLen - 1
                bytMult = bytMult + 1
                If bytMult = 8 Then
                    bytMult = 2
                End If
            Loop
            If lngSoma >= 11 Then
                lngResto = Int(lngSoma / 11#)
                lngModulo = lngSoma - (lngResto * 11)
            Else
                lngModulo = lngSoma
            End If
            ' A remainder of 1 has no usable digit, so the last digit of campo is raised by one (9
            ' wraps to 0) and the sum is taken again. Example: "6" sums to 12, leaving remainder
            ' 1, so it becomes "7"; that sums to 14, leaving 3, and "78" is returned.
            If lngModulo = 1 Then
                lngDígito = Val(Right$(campo, 1)) + 1
                If lngDígito = 10 Then
                    lngDígito = 0
                End If
                campo = Left$(campo, Len(campo) - 1) & lngDígito
                bytLen = Len(campo)
                bytMult = 2
                lngSoma = 0
                Do While bytLen > 0
                    lngSoma = lngSoma + Val(Mid$(campo, bytLen, 1)) * bytMult
                    bytLen = bytLen - 1
                    bytMult = bytMult + 1
                    If bytMult = 8 Then
                        bytMult = 2
                    End If
                Loop
                If lngSoma >= 11 Then
                    lngResto = Int(lngSoma / 11#)
                    lngModulo = lngSoma - (lngResto * 11)
                Else
                    lngModulo = lngSoma
                End If
                If lngModulo <> 0 Then
                    lngForAte = 11 - lngModulo
                Else
                    lngForAte = 0
                End If
            Else
                ' Otherwise the digit is 11 minus the remainder, or 0 for a remainder of 0. For
                ' example, "5" sums to 10 and returns "51".
                If lngModulo <> 0 Then
                    lngForAte = 11 - lngModulo
                Else
                    lngForAte = 0
                End If
            End If
            Mod11Banrisul = campo & lngForAte
        End Function

        ' Módulo 11 = Normal para verificação do Código de Barras
        Private Function ModuloDvCodigoBarras(ByVal campo As String) As Integer

            ' Uses the same weights and remainder mapping as Modulo11. Results of 10 or 11 become
            ' 1, so this barcode digit is never 0.
            Dim total As Integer = 0
            Dim peso As Integer = 2

            For i As Integer = campo.Length - 1 To 0 Step -1

                total += Convert.ToInt32(campo.Substring(i, 1)) * peso
                peso += 1
                If peso = 10 Then peso = 2

            Next

            ModuloDvCodigoBarras = 11 - (total Mod 11)

            If ModuloDvCodigoBarras = 0 Or ModuloDvCodigoBarras > 9 Then

                ModuloDvCodigoBarras = 1

            End If

        End Function

        ' Módulo 11 = para cálculo do Dígito do Campo Livre (Boletos de cobrança registrada)
        Private Function ModuloDvCampoLivre(ByVal campo As String) As Integer

            Dim total As Integer = 0
            Dim peso As Integer = 2

            For i As Integer = campo.Length - 1 To 0 Step -1

                total += Convert.ToInt32(campo.Substring(i, 1)) * peso
                peso += 1
                If peso = 10 Then peso = 2

            Next

            ' Both branches give 11 minus the remainder, because total Mod 11 equals total
            ' whenever total is below 11.
            If total < 11 Then

                ModuloDvCampoLivre = 11 - (total)

            Else

                ModuloDvCampoLivre = 11 - (total Mod 11)

            End If

            ' Unlike ModuloDvCodigoBarras, results of 10 and 11 map to 0 here. A total of 11
            ' leaves remainder 0, giving 11 and then 0; a total of 20 leaves 9 and gives 2.
            If ModuloDvCampoLivre > 9 Then

                ModuloDvCampoLivre = 0

            End If

        End Function

        ' Digito do boleto Real
        Private Function DigitoBoletoReal(ByVal nossoNumero As Double, ByVal empresaDuplicata As Long) As String

            ' Joins a 13-digit nosso número, a 4-digit agency and a 7-digit account into one
            ' string and returns its Modulo10 digit as text. The agency and account are read from
            ' the BancosEmpresa row with CodBanco '356' for the given company.
            Dim vNn As String = Format(nossoNumero, "0000000000000")
            Dim vAg As String = Format(pesquisa("Agência", "BancosEmpresa", "CodBanco='356' And Empresa=" & empresaDuplicata), "0000")
            Dim vCc As String = Format(pesquisa("Conta", "BancosEmpresa", "CodBanco='356' And Empresa=" & empresaDuplicata), "0000000")
            Dim vc As String = vNn & vAg & vCc
            Return Modulo10(vc)

        End Function

        'MÓDULO 11 ESPECIAL
        Private Function Modulo11T(ByVal campo As String) As Integer
            Dim total As Integer = 0
            Dim peso As Integer = 2
            Dim calculo As Integer = 0

            For i As Integer = campo.Length - 1 To 0 Step -1

                total += Convert.ToInt32(campo.Substring(i, 1)) * peso
                peso += 1
                If peso = 10 Then peso = 2

            Next

            ' Weights cycle from 2 to 9. Remainders 0 and 1 give 0, and any other remainder gives
            ' 11 minus it, so the result is always one digit: a total of 13 leaves 2 and yields 9.
            calculo = total Mod 11

            If calculo = 0 Or calculo = 1 Then
                Modulo11T = 0
            Else
                Modulo11T = 11 - calculo
            End If
        End Function

        'DATA JULIANA
        Private Function DataJuliana(ByVal data As Date) As String
            ' Writes the three-digit day of the year followed by the last digit of the year, so
            ' day 45 of a year ending in 3 gives "0453".
            DataJuliana = Format(data.DayOfYear, "000") & Right$(Format(data, "yyyy"), 1)
        End Function

        'MÓDULO 11 UNIVERSAL
        Private Function Modulo11Universal(ByVal campo As String) As Integer
            ' Weights cycle from 2 to 7 from the right, as in Mod11Banrisul, but the remainder is
            ' mapped to the digit differently and the input is never altered.
            Dim bytMult As Integer
            Dim lngSoma As Integer
            Dim lngMod As Integer
            Dim lngDV As Integer

            Modulo11Universal = 0
            bytMult = 2
            lngSoma = 0

            For i As Integer = campo.Length - 1 To 0 Step -1

                lngSoma += Convert.ToInt32(campo.Substring(i, 1)) * bytMult
                bytMult += 1

                If bytMult = 8 Then

                    bytMult = 2

                End If

            Next

            lngMod = lngSoma Mod 11
            lngDV = 11 - lngMod

            ' Remainders 0 and 1 give 0, and remainders 2 to 9 give 9 down to 2. Remainder 10
            ' gives 11 - 10 = 1, which the ElseIf keeps as 1, so a sum of 21 yields 1.
            If (lngMod = 0) Or (lngMod = 1) Then

                lngDV = 0

            ElseIf (lngDV = 0) Or (lngDV = 1) Or (lngDV > 9) Then

                lngDV = 1

            End If

            Modulo11Universal = lngDV
        End Function

        'Acerto DAC
        Private Function AcertoDg(ByVal texto As String, ByVal caracter As String, ByVal direcao As Byte, ByVal tamanho As Integer) As String
            ' Trims the text, then pads or cuts it to tamanho characters and upper-cases it. Text
            ' that is too long keeps its leftmost characters. Text that is too short gets caracter
            ' appended when direcao is 0 and prepended otherwise, so ("12", "0", 1, 5) gives
            ' "00012".
            Dim inTamanho As Integer

            texto = Trim(texto)
            inTamanho = Len(texto)

            If inTamanho >= tamanho Then
                texto = Left$(texto, tamanho)
                GoTo Fim
            End If

            ' caracter must not be empty, or the length never grows and this loop does not end.
            Do While Len(texto) < tamanho
                If direcao = 0 Then
                    texto = texto & caracter
                Else
                    texto = caracter & texto
                End If
            Loop

Fim:
            AcertoDg = UCase(texto)

        End Function

        ''' <summary>
        ''' Returns one row for each distinct combination of customer, receivable, bank setup,
        ''' payment form and invoice, for the company in vCODEMPRESA and the given sheet. Setting
        ''' agrupado makes the invoice join a LEFT join and drops the invoice status filter, so
        ''' receivables with no matching invoice still appear. A non-blank planilhaNFS replaces
        ''' CR.Planílha as the sheet matched on the invoice side.
        ''' </summary>
        Private Function RetornaConsultaSql(ByVal planilha As String, Optional agrupado As Boolean = False, Optional planilhaNFS As String = "") As DataTable

            Dim DtBoletos As New DataTable

            Dim verificacaoDuplicataAgrupada As String = String.Empty
            ' When this configuration flag is set, receivables whose company, customer, invoice
            ' and series appear in ContasReceberAgrupadas are left out through the NOT EXISTS
            ' filter placed at {3}.
            If dadosConfigurador.NaoEnviarBoletoQuandoAgrupamentoFaturas Then
                verificacaoDuplicataAgrupada = "AND NOT EXISTS (SELECT 'S'
                                                 FROM ContasReceberAgrupadas CRA
                                                 WHERE CRA.Empresa                  = CR.Empresa
                                                   AND CRA.Cliente                  = CR.Cliente
                                                   AND CRA.NotaFiscal               = CR.NotaFiscal
                                                   AND CRA.Série                    = CR.Série)"
            End If

            Using sqlCommand As New SqlCommand

                ' The placeholders are: {0} the join kind for NotasFiscaisSaída, {1} the SQL
                ' expression compared with NFS.Planílha, {2} the filter on NFS.Status 'C', used
                ' only when not grouped, and {3} the optional grouping filter. {1} is placed into
                ' the query as SQL text, so planilhaNFS must be a valid SQL expression. Bank code
                ' 900 and automatic-debit payment forms are always excluded. The RPS columns are
                ' null when no RPS row matches.
                sqlCommand.CommandText = String.Format("SELECT DISTINCT 
                                               C.CodCliente,  
                                               C.Nome,  
                                               C.ListaChaves,  
                                               C.TaxaBoletos,  
                                               C.Fantasia,  
                                               C.CGCCPF,  
                                               C.Endereço,  
                                               C.NumCasa,  
                                               C.Bairro,  
                                               C.Cidade,  
                                               C.Estado,  
                                               C.CEP,  
                                               C.ComplEndereço,
                                               C.ListaChaves,  
                                               (Isnull(C.EndereçoCobrança, '') + ','   + Isnull(C.NumCasaCobrança, '') + ' - ' +  
                                                Isnull(C.BairroCobrança,   '') + ' - ' + Isnull(C.Praça,           '') + '/'   +  
                                                Isnull(C.EstadoCobrança,   '') + ' - ' + Isnull(C.CEPCobrança,     '') + ' - ' + Isnull(C.ComplementoEndCobrança,           '') ) AS Junta,  
                                               CR.CodInterno, 
                                               CR.NotaFiscal,  
                                               CR.Série,  
                                               CR.Número,  
                                               CR.Letra,  
                                               CR.Vencimento,  
                                               CR.VencimentoOriginal,  
                                               CR.ValorDuplicata,  
                                               CR.Pago,  
                                               CR.Empresa,  
                                               CR.Saldo,  
                                               CR.NossoNumero,  
                                               CR.DataEmissão,  
                                               CR.CodInterno,  
                                               CR.JurosBoleto,  
                                               CR.FormaPagamento,
                                               CR.BoletoLinhaDigitavel,
                                               CR.BoletoCodigoBarras,
                                               CR.PixUrl,
                                               CR.PixTxId,
                                               CR.PixEmv,
                                               BE.CodBanco,  
                                               BE.Multa,  
                                               BE.Mora,  
                                               BE.ValorMoraDia,
                                               BE.Agência,  
                                               BE.Cobradora,  
                                               BE.Conta,  
                                               BE.Digito,  
                                               BE.MensagemProtesto,  
                                               BE.MensagemLivre,
                                               BE.MensagemLivreMemória,
                                               BE.Pagavel,  
                                               BE.TipoCobrança,  
                                               BE.Espécie,  
                                               BE.Aceite,  
                                               BE.AgênciaCobradora,  
                                               BE.Tarifa ,  
                                               BE.IgnoraTarifa,  
                                               BE.DígitoAgência,  
                                               BE.DígitoGeral,  
                                               BE.CódigoEmpresa,  
                                               BE.NãoAtualizaPortal,  
                                               BE.CrediCacoal,  
                                               BE.CódigoEmpresa,  
                                               BE.CorrespondenteSicoob,  
                                               BE.TipoConvênio,  
                                               BE.DígitoConta,  
                                               BE.TipoBoleto,  
                                               FP.Bloqueto,  
                                               Isnull(FP.DébitoAutomático,0) As Débito, 
                                               PercentualDesconto, 
											   RPS.NumeroNFSe, 
                                               RPS.NumeroRPS,  
                                               RPS.SerieRPS,   
                                               NFS.TextoNF1  AS TextoNota1, 
                                               NFS.TextoNF2  AS TextoNota2, 
                                               NFS.TextoNF3  AS TextoNota3, 
                                               NFS.TextoNF4  AS TextoNota4, 
                                               NFS.TextoNF5  AS TextoNota5, 
                                               NFS.TextoNF6  AS TextoNota6, 
                                               NFS.TextoNF7  AS TextoNota7, 
                                               NFS.TextoNF8  AS TextoNota8, 
                                               NFS.TextoNF9  AS TextoNota9,  
                                               NFS.TextoNF10 AS TextoNota10  
                                        FROM Clientes AS C WITH (NOLOCK)  
                                        INNER JOIN ContasReceber        AS CR   WITH (NOLOCK) ON C.CodCliente                      = CR.Cliente   
                                        INNER JOIN BancosEmpresa        AS BE   WITH (NOLOCK) ON convert(varchar(4), BE.Empresa)   = CR.Empresa  
                                                                                             AND BE.FormaPagamento                 = CR.FormaPagamento 													   
                                        INNER JOIN FormasPagto          AS FP   WITH (NOLOCK) ON FP.Bloqueto                       = BE.CodBanco 
                                                                                             AND FP.CodFormaPagto                  = BE.FormaPagamento 
	         {0}JOIN NotasFiscaisSaída    AS NFS  WITH (NOLOCK) ON NFS.Empresa                       = CR.Empresa 
                                                                                             AND NFS.Planílha                      = {1}																							                                                       
									    LEFT JOIN RPS                           WITH (NOLOCK) ON RPS.CodEmpresa                    = NFS.Empresa   
                                                                                             AND RPS.NumeroRPS                     = NFS.NúmeroNota   
                                                                                             AND RPS.SerieRPS                      = NFS.Série       
                                        WHERE BE.CodBanco                      <> 900 
                                          {2} 
                                          AND ISNULL(FP.DébitoAutomático, 0)    = 0                                                                                     
                                          {3}                                           
                                          AND CR.Empresa                        = @codEmpresa
                                          AND CR.Planílha                       = @planilha;",
                                          If(agrupado, "LEFT ", "INNER "),
                                          If(Not String.IsNullOrWhiteSpace(planilhaNFS), planilhaNFS, "CR.Planílha"),
                                          If(agrupado, String.Empty, "AND NFS.Status <> 'C'"),
                                         verificacaoDuplicataAgrupada)

                ' The company code is passed as a string, matching the varchar conversion the
                ' BancosEmpresa join applies when comparing with CR.Empresa.
                sqlCommand.Parameters.AddWithValue("@codEmpresa", Convert.ToString(vCODEMPRESA))
                sqlCommand.Parameters.AddWithValue("@planilha", planilha)

                ' The shared connection is used as it is and must already be open. CommandTimeout
                ' is measured in seconds.
                sqlCommand.Connection = strConn1
                sqlCommand.CommandTimeout = 20000
                Dim dr As SqlClient.SqlDataReader

                dr = sqlCommand.ExecuteReader

                ' On a load failure the reader is closed before the exception is rethrown, so the
                ' shared connection is not left holding an open reader that would block its next
                ' command.
                Try

                    DtBoletos.Load(dr)

                Catch ex As Exception

                    If Not dr.IsClosed Then

                        dr.Close()

                    End If

                    Throw ex

                End Try

                dr.Close()

            End Using

            Return DtBoletos

        End Function

        ''' <summary>
        ''' Returns True when at least one ContasReceberAgrupadas row matches the company, customer,
        ''' invoice number and series, because Convert.ToBoolean turns a count into False only when
        ''' it is 0. It runs on the shared strConn1 connection, which must be open.
        ''' </summary>
        Public Shared Function VerificarDuplicataAgrupadas(codEmpresa As Integer, codCliente As Integer, numeroNotaFiscal As String, serie As String) As Boolean

            Dim strSql As String = "SELECT Count(*)
                       FROM ContasReceberAgrupadas CRA
                       WHERE CRA.Empresa    = @codEmpresa
                         AND CRA.Cliente    = @codCliente
                         AND CRA.NotaFiscal = @numeroNotaFiscal
                         AND CRA.Série      = @serie"

            Using cm As New SqlClient.SqlCommand(strSql, strConn1)

                ' codEmpresa is an Integer but is declared as NVarChar, so the server compares its
                ' text form.
                cm.Parameters.Add("@codEmpresa", SqlDbType.NVarChar).Value = codEmpresa

                cm.Parameters.Add("@codCliente", SqlDbType.Int).Value = codCliente

                cm.Parameters.Add("@numeroNotaFiscal", SqlDbType.NVarChar).Value = numeroNotaFiscal

                cm.Parameters.Add("@serie", SqlDbType.NVarChar).Value = serie

                VerificarDuplicataAgrupadas = Convert.ToBoolean(cm.ExecuteScalar)

            End Using

        End Function

    End Class
End Namespace
