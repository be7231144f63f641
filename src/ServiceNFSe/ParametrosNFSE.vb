''' <summary>
''' Shared lookups that return code/description lists for each municipal e-invoice provider. Some
''' branches read global settings (dadosEmpresa.Cidade, dadosConfigurador.VersaoLayout, and
''' per-integration layout flags), so those must be loaded before these methods are called. Every
''' inline list is a new dictionary on each call, so a caller that edits the result does not affect
''' later calls.
''' </summary>
Public Class ParametrosNFSE
    ''' <summary>
    ''' Builds the operation-nature options for the given provider. The key is the code and the
    ''' value is the text shown for it, which starts with that code. Unlisted providers get an empty
    ''' dictionary instead of Nothing. ibge is compared with ibge.Equals in the SIL_TECNOLOGIA
    ''' (outside 2.03), THEMA, PUBLICA and GINFES branches, so a Nothing ibge throws
    ''' NullReferenceException there. The DIGIFRED branch uses Select Case instead and does not
    ''' throw.
    ''' </summary>
    Public Shared Function RetornaNaturezaOperacao(ByVal prestador As Enumeradores.Prestadora, ibge As String) As Dictionary(Of String, String)
        ' prestador is matched against each Case from the top, and the first match returns at
        ' once, so nothing runs after End Select. Each provider value should appear in only one
        ' Case of this method. If a value were added to a second, lower Case, that lower list
        ' would never be returned for it.
        Select Case prestador
            ' SIGEP has its own receipt-type keys R1–R3 in RetornaTipoRPS. It has no Case in
            ' RetornarRegimeTributacao, so its tax-regime options come back as an empty
            ' dictionary.
            Case Enumeradores.Prestadora.SIGEP
                ' Key 4 is absent; the codes go 1, 2, 3, 5.
                Return New Dictionary(Of String, String) From {
                        {"1", "1 - Tributação no Município"},
                        {"2", "2 - Tributação Fora do Município"},
                        {"3", "3 - Isenção"},
                        {"5", "5 - Imune"}
                    }
            ' D2TI's operation-nature codes run 1–9 with no gaps. Its tax regime is a separate
            ' three-entry list keyed 1–3 with unrelated meanings, and its receipt type is the
            ' shared Abrasf list.
            Case Enumeradores.Prestadora.D2TI
                ' These codes are strings, so a caller holding an integer must convert it before
                ' the lookup. For example, 4 becomes "4", which finds "4 - Tributável". A padded
                ' "04" finds nothing.
                Return New Dictionary(Of String, String) From {
                        {"1", "1 - Isento de ISSQN"},
                        {"2", "2 - Imune"},
                        {"3", "3 - Exigibilidade Suspensa"},
                        {"4", "4 - Tributável"},
                        {"5", "5 - Não Incidente no Município"},
                        {"6", "6 - Tributável Simples Nacional"},
                        {"7", "7 - Tributável Fixo"},
                        {"8", "8 - Não Tributável"},
                        {"9", "9 - Tributável MEI"}
                    }
            ' GEFISCO keys its six entries by the digits 1–6. GEFISCO_WS is a separate enum value
            ' that uses the Abrasf 1.00 list here. GEFISCO has no Case in RetornaTipoRPS or
            ' RetornarRegimeTributacao, so both of those return empty dictionaries for it.
            Case Enumeradores.Prestadora.GEFISCO
                ' The same six texts appear as GEFISCO_WS's tax-regime options keyed by letters.
                ' For example, Simples Nacional is "2" here and "S" there, so a code cannot be
                ' reused between the two providers or the two methods.
                Return New Dictionary(Of String, String) From {
                        {"1", "1 - Normal"},
                        {"2", "2 - Simples Nacional"},
                        {"3", "3 - Isento"},
                        {"4", "4 - ISS Retido"},
                        {"5", "5 - Pago em Outro Município"},
                        {"6", "6 - Substituição Tributária"}
                    }
            ' NFSE_NACIONAL takes codes 1–5 here but only "0" and "3" in RetornarRegimeTributacao.
            ' It has no receipt-type Case, so RetornaTipoRPS returns an empty dictionary for it.
            Case Enumeradores.Prestadora.NFSE_NACIONAL
                ' This list has no export or non-incidence entry. A document in either situation
                ' has no matching code under NFSE_NACIONAL, while PADRAO_NFSE_NACIONAL, further
                ' down, has both.
                Return New Dictionary(Of String, String) From {
                        {"1", "1 - Tributação no Município"},
                        {"2", "2 - Tributação fora do Município"},
                        {"3", "3 - Operação Isenta"},
                        {"4", "4 - Operação Imune"},
                        {"5", "5 - Operação Suspensa por Decisão Judicial"}
                    }
            ' Single uppercase-letter keys, compared case-sensitively. Some texts use an en dash
            ' and others a hyphen, but the keys are unaffected.
            Case Enumeradores.Prestadora.SAO_PAULO_WS
                ' Splitting a description on " - " to recover its code works for R and S but not
                ' for entries such as "T – …", whose separator is an en dash. Taking the first
                ' character of the text works for all twelve entries, because every key is a
                ' single letter.
                Return New Dictionary(Of String, String) From {
                        {"T", "T – Tributado em São Paulo"},
                        {"F", "F – Tributado Fora de São Paulo"},
                        {"A", "A – Tributado em São Paulo, porém Isento"},
                        {"B", "B – Tributado Fora de São Paulo, porém Isento"},
                        {"D", "D – Tributado em São Paulo com isenção parcial"},
                        {"M", "M – Tributado em São Paulo, porém com indicação de imunidade subjetiva"},
                        {"N", "N – Tributado Fora de São Paulo, porém com indicação de imunidade subjetiva"},
                        {"R", "R - Tributado em São Paulo, porém com indicação de imunidade objetiva"},
                        {"S", "S - Tributado fora de São Paulo, porém com indicação de imunidade objetiva"},
                        {"X", "X – Tributado em São Paulo, porém Exigibilidade Suspensa"},
                        {"V", "V – Tributado Fora de São Paulo, porém Exigibilidade Suspensa"},
                        {"P", "P – Exportação de Serviços"}
                    }
            ' CONAM and CONAM_WS share this list. Both are also in the Abrasf receipt-type Case
            ' and the Abrasf tax-regime Case, so the two values give the same results in all three
            ' list methods.
            Case Enumeradores.Prestadora.CONAM, Enumeradores.Prestadora.CONAM_WS
                ' Isenção and Imunidade share key "2". Once a code is stored, the two situations
                ' cannot be told apart, so any later logic that needs the difference must keep it
                ' elsewhere.
                Return New Dictionary(Of String, String) From {
                        {"1", "1 - Tributado"},
                        {"2", "2 - Isenção/Imunidade"},
                        {"3", "3 - Suspensão"},
                        {"4", "4 - Simples Nacional"},
                        {"5", "5 - ISS Fixo"},
                        {"6", "6 - Isenção Parcial"}
                    }
            ' Codes start at 0 here.
            Case Enumeradores.Prestadora.SIAPPA
                ' SIAPPA uses "0"–"2" here and only "1" and "9" for tax regime. A stored "0" has a
                ' meaning only as an operation nature. Its receipt type comes from the shared
                ' Abrasf list.
                Return New Dictionary(Of String, String) From {
                        {"0", "0 - Atividade sem retenção"},
                        {"1", "1 - Retenção no município"},
                        {"2", "2 - Outro município"}
                    }
            ' AWATAR has no tax-regime Case, so RetornarRegimeTributacao returns an empty
            ' dictionary for it. RetornaTipoRPS gives it the shared Abrasf receipt list.
            Case Enumeradores.Prestadora.AWATAR
                ' Each code combines two choices: where the tax is due, in or out of the
                ' municipality, and whether it is withheld. For example, out of the municipality
                ' with withholding is "4", and in the municipality without withholding is "1".
                Return New Dictionary(Of String, String) From {
                        {"1", "1 - No Município Sem Retenção"},
                        {"2", "2 - No Município Com Retenção"},
                        {"3", "3 - Fora do Município Sem Retenção"},
                        {"4", "4 - Fora do Município Com Retenção"}
                    }
            ' LINHARES uses the text key "RPS" for receipt type and a 0–4 list for tax regime. Of
            ' its three lists, this is the only one whose codes start at 1.
            Case Enumeradores.Prestadora.LINHARES
                ' Isento and Imune share key "3", and key "4" is the suspension by court order.
                ' There is no separate code for administrative suspension.
                Return New Dictionary(Of String, String) From {
                        {"1", "1 - Tributação no município"},
                        {"2", "2 - Tributação fora do município"},
                        {"3", "3 - Isento/Imune"},
                        {"4", "4 - ISS Suspenso por Decisão Judicial"}
                    }
            ' The three DSF values share this list, the single "RPS" receipt key and the A/B/C/D/J
            ' tax-regime list. They behave identically in all three methods unless one is moved to
            ' its own Case. DSF_ABRASF is separate and uses the Abrasf lists.
            Case Enumeradores.Prestadora.DSF, Enumeradores.Prestadora.DSF_NEW, Enumeradores.Prestadora.DSF_XML
                ' Keys are uppercase letters and the dictionary's default comparer is ordinal and
                ' case-sensitive, so "t" does not find "T - Tributável". "C" is Isenta de ISS
                ' here, and in the DSF tax-regime list "C" is Imune/Isenta de ISSQN. The same
                ' letter means different things depending on which method built the list.
                Return New Dictionary(Of String, String) From {
                        {"C", "C - Isenta de ISS"},
                        {"E", "E - Não Incidência no Município"},
                        {"F", "F - Imune"},
                        {"K", "K - Exigibilidade Susp.Dec.J/Proc.A"},
                        {"N", "N - Não Tributável"},
                        {"T", "T - Tributável"},
                        {"G", "G - Tributável Fixo"},
                        {"H", "H - Tributável Simples Nacional"},
                        {"M", "M - Micro Empreendedor Individual (MEI)"}
                    }
            ' Includes C - Cancelada as a selectable code.
            Case Enumeradores.Prestadora.SIGISS
                ' SIGISS has no receipt-type or tax-regime Case, so those methods return empty
                ' dictionaries for it. SIGISS, SIGISSWEB and SIG_ISS_WEB_WS are three distinct
                ' enum values, each matched separately.
                Return New Dictionary(Of String, String) From {
                        {"T", "T - Tributada no prestador"},
                        {"R", "R - Tributada no tomador"},
                        {"C", "C - Cancelada"},
                        {"I", "I - Isenta"},
                        {"N", "N - Não tributada"},
                        {"U", "U - Imune"}
                    }

            ' Key 0 defers to the customer's registration instead of naming a regime.
            Case Enumeradores.Prestadora.ATENDE_NET
                ' ATENDE_NET's tax-regime list reuses the IPM operation-nature texts, keyed "0" to
                ' "11". Regime "0" there means Tributada Integralmente, while operation key "0"
                ' here means Conforme Cadastro do Cliente. Its receipt type is the single key
                ' "RPS".
                Return New Dictionary(Of String, String) From {
                        {"0", "0 - Conforme Cadastro do Cliente"},
                        {"1", "1 - Tributação no município"},
                        {"2", "2 - Tributação fora do município"}
                    }
            ' IPM keys run 0–11 with no gaps. IPM_SISTEMAS further down stops at 10, skips 11–13
            ' and adds 14 and 15, so the two lists do not share keys 11–15.
            Case Enumeradores.Prestadora.IPM
                ' IPM shares the single "RPS" receipt key and is in UtilizaEnvioRPSUnico's array.
                ' It has no tax-regime Case, so RetornarRegimeTributacao returns an empty
                ' dictionary for it.
                Return New Dictionary(Of String, String) From {
                        {"0", "0 - Tributada Integralmente"},
                        {"1", "1 - Tributada Integralmente com ISSRF"},
                        {"2", "2 - Tributada Integralmente e sujeita à Substituição Tributária"},
                        {"3", "3 - Tributada com redução na base de cálculo"},
                        {"4", "4 - Tributada com redução da base de cálculo com ISSRF"},
                        {"5", "5 - Tributada com redução da base de cálculo e sujeita a Substituição Tributária"},
                        {"6", "6 - Isenta"},
                        {"7", "7 - Imune"},
                        {"8", "8 - Não Tributada – ISS regime Fixo"},
                        {"9", "9 - Não Tributada – ISS regime Estimativa"},
                        {"10", "10 - Não Tributada – ISS Construção Civil recolhido antecipadamente"},
                        {"11", "11 - Não Tributada"}
                    }
            ' Only SIL_TECNOLOGIA reaches this branch. SIL_TECNOLOGIA_V204 is matched in the
            ' Abrasf 2.00 Case further down and never reads ibge or the 2.03 flag.
            Case Enumeradores.Prestadora.SIL_TECNOLOGIA
                ' The layout check runs before any ibge comparison. Under version 2.03 every city
                ' gets the Abrasf 2.00 list and ibge is never read, so a Nothing ibge only throws
                ' outside 2.03.
                If ServiceNFSe.Integracoes.SilTecnologia.UtilizaVersao203() Then
                    ' The same UtilizaVersao203 flag decides SIL_TECNOLOGIA's tax regime. Under
                    ' 2.03 both methods return Abrasf lists. Otherwise RetornarRegimeTributacao
                    ' returns an empty dictionary while this method returns one of the city lists
                    ' below.
                    Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaNaturezaOperacaoPadraoAbrasfv200()
                End If

                ' ibge.Equals is an exact ordinal match, so the code must be exactly these seven
                ' characters, with no spaces or padding. Any other value drops to the generic list
                ' in the Else branch.
                If ibge.Equals("3205002") Then
                    ' Codes 200, 300 and 400 exist only in this list, not in the other city lists
                    ' or the generic list. A code such as "300" saved while ibge was 3205002 is
                    ' not found if the company's ibge later changes.
                    Return New Dictionary(Of String, String) From {
                            {"511", "511 - ISSQN devido em Serra, sem retenção, recolhido pelo prestador"},
                            {"200", "200 - Imunidade"},
                            {"300", "300 - Isenção"},
                            {"400", "400 - Não incidência de ISSQN"},
                            {"512", "512 - ISSQN devido em Serra, com retenção, recolhido pelo tomador"},
                            {"615", "615 - ISSQN devido em outro município, sem retenção, recolhido pelo prestador"},
                            {"616", "616 - ISSQN devido em outro município, com retenção, recolhido pelo tomador"},
                            {"911", "911 - ISSQN devido em Serra, sem retenção, recolhido pelo prestador - órgão público"},
                            {"912", "912 - ISSQN devido em Serra, com retenção, recolhido pelo tomador - órgão público"}
                        }
                ElseIf ibge.Equals("3522505") Then
                    ' Code 715 exists only in this list. The generic list's export codes are 711,
                    ' 721 and 722, so an exported service coded 715 has no entry under any other
                    ' ibge.
                    Return New Dictionary(Of String, String) From {
                            {"511", "511 - Prestação de serviço dentro do município de Itapevi, sem retenção"},
                            {"512", "512 - Prestação de serviço dentro do município de Itapevi, com retenção"},
                            {"611", "611 - Prestação de serviço em outro município sem retenção (ISS devido em Itapevi)"},
                            {"612", "612 - Prestação de serviço em outro município com retenção"},
                            {"615", "615 - Prestação de serviço em outro município (ISS não devido em Itapevi)"},
                            {"715", "715 - Prestação de serviço para o exterior - sem retenção - ISS não devido em Itapevi)"}
                        }
                ElseIf ibge.Equals("3503901") Then
                    ' This list shares most keys with the generic list at the end, but it lacks
                    ' 721 and adds 625 and 901. A record saved with 721 under the generic list is
                    ' not found here, and 901 saved here is not found there.
                    Return New Dictionary(Of String, String) From {
                            {"511", "511 - Prestação De Serviço No Município - Iss Mensal Sem Retenção Na Fonte"},
                            {"512", "512 - Prestação De Serviço No Município - Iss Mensal Com Retenção Na Fonte"},
                            {"515", "515 - Prestação De Serviço Iss Distribuido Por Rateio Com Retenção Na Fonte"},
                            {"521", "521 - Construção Civil - No Município - Iss Mensal Sem Retenção Na Fonte"},
                            {"522", "522 - Construção Civil - No Município - Iss Mensal Com Retenção Na Fonte"},
                            {"611", "611 - Prestação De Serviço Em Outro Município - Iss Mensal Sem Retenção Na Fonte"},
                            {"612", "612 - Prestação De Serviço Em Outro Município - Iss Mensal Com Retenção Na Fonte"},
                            {"615", "615 - Prestação De Serviço Em Outro Município - Sem Retenção (Devido No Outro Municipio)"},
                            {"621", "621 - Construção Civil - Outro Município - Iss Mensal Sem Retenção Na Fonte"},
                            {"622", "622 - Construção Civil - Em Outro Município - Iss Mensal Com Retenção Na Fonte"},
                            {"625", "625 - Prestação De Serviço Em Outro Município - Iss Distribuido Por Rateio Com Retenção Na Fonte"},
                            {"711", "711 - Prestação De Serviço Para O Exterior - Iss Mensal Sem Retenção Na Fonte"},
                            {"722", "722 - Prestação De Serviço Para O Exterior - Iss Mensal Com Retenção Na Fonte"},
                            {"901", "901 - Simples Remessa"},
                            {"911", "911 - Prestação De Serviço Não Enquadrada Nas Situações Anteriores - Sem Retenção"},
                            {"912", "912 - Prestação De Serviço Não Enquadrada Nas Situações Anteriores - Com Retenção"}
                        }
                ElseIf ibge.Equals("3525003") Then
                    ' This list has the same keys as the list for 3522505 except the last one: the
                    ' export code here is 711, where that list has 715. A stored export code
                    ' therefore does not carry over between the two ibge values.
                    Return New Dictionary(Of String, String) From {
                            {"511", "511 - Prestação de Serviço Dentro do Município de Jandira sem Retenção"},
                            {"512", "512 - Prestação de Serviço Dentro do Município de Jandira com Retenção"},
                            {"611", "611 - Prestação de Serviço em Outro Município sem Retenção (ISS Devido em Jandira)"},
                            {"612", "612 - Prestação de Serviço em Outro Município com Retenção"},
                            {"615", "615 - Prestação de Serviço em Outro Município (ISS não Devido em Jandira)"},
                            {"711", "711 - Serviço para o Exterior, ISS Devido ao Município de Jandira"}
                        }
                Else
                    ' Generic list for every SIL_TECNOLOGIA city not matched above. The city
                    ' branches reuse keys such as 511, 512 and 615 with their own wording. Read a
                    ' stored key against the list of the same ibge that produced it.
                    Return New Dictionary(Of String, String) From {
                            {"511", "511 - Prestação de serviço no Município - ISS mensal sem retenção na fonte"},
                            {"512", "512 - Prestação de serviço no Município - ISS mensal com retenção na fonte"},
                            {"515", "515 - Prestação de serviço ISS distribuido por rateio com retenção na fonte"},
                            {"521", "521 - Contrução civil - no município - ISS mensal sem retenção na fonte"},
                            {"522", "522 - Construção civil - no município - ISS mensal com retenção na fonte"},
                            {"611", "611 - Prestação de serviço em outro município - ISS mensal sem retenção na fonte"},
                            {"612", "612 - Prestação de serviço em outro município - ISS mensal com retenção na fonte"},
                            {"615", "615 - Prestação de serviço em outro município - Devido em outro município - Sem retenção na fonte"},
                            {"621", "621 - Contrução civil - outro município - ISS mensal sem retenção na fonte"},
                            {"622", "622 - Construção civil - outro município - ISS mensal com retenção na fonte"},
                            {"711", "711 - Prestação de serviço para o exterior - sem retenção na fonte (Devido no município)"},
                            {"721", "721 - Prestação de serviço para o exterior - sem retenção na fonte (Não devido no municíio)"},
                            {"722", "722 - Prestação de serviço para o exterior - ISS mensal com retenção na fonte"},
                            {"911", "911 - Prestação de serviço não enquadrada nas situações anteriores - Sem retenção"},
                            {"912", "912 - Prestação de serviço não enquadrada nas situações anteriores - Com retenção"}
                        }
                End If
            ' Both providers offer only in-city or out-of-city taxation.
            Case Enumeradores.Prestadora.DIGITAL_ISS, Enumeradores.Prestadora.ISSONLINE
                ' Only "1" and "2" exist, so exemption or immunity codes stored for another
                ' provider have no entry here. DIGITAL_ISS and ISSONLINE have no receipt-type or
                ' tax-regime Case, so both of those methods return empty dictionaries for them.
                Return New Dictionary(Of String, String) From {
                        {"1", "1 - Tributação no Município"},
                        {"2", "2 - Tributação fora do município"}
                    }
            ' Keys run 0–16 with no gaps.
            Case Enumeradores.Prestadora.SOFTPLAN
                ' Keys from "10" upward are two characters, so any storage or formatting that
                ' keeps only one character cannot round-trip codes 10–16. SOFTPLAN's receipt types
                ' are "1" and "2", and it has no tax-regime Case.
                Return New Dictionary(Of String, String) From {
                        {"0", "0 - Tributada integralmente"},
                        {"1", "1 - Tributada integralmente e sujeita ao regime do Simples Nacional"},
                        {"2", "2 - Tributada integralmente e com ISQN retido na fonte"},
                        {"3", "3 - Tributada integralmente, sujeita ao regime do Simples Nacional e com o ISQN retido na fonte"},
                        {"4", "4 - Tributada integralmente e sujeita ao regime da substituição tributária"},
                        {"5", "5 - Tributada integralmente e sujeita ao regime da substituição tributária pelo agenciador ou intermediário da prestação do serviço"},
                        {"6", "6 - Tributada integralmente, sujeita ao regime do Simples Nacional e da substituição tributária"},
                        {"7", "7 - Tributada integralmente e com o ISQN retido anteriormente pelo substituto tributário"},
                        {"8", "8 - Tributada com redução da base de cálculo ou alíquota"},
                        {"9", "9 - Tributada com redução da base de cálculo ou alíquota e com o ISQN retido na fonte"},
                        {"10", "10 - Tributada com redução da base de cálculo ou alíquota e sujeita ao regime da substituição tributária"},
                        {"11", "11 - Tributada com redução da base de cálculo ou alíquota e com o ISQN retido anteriormente pelo substituto tributário"},
                        {"12", "12 - Isenta ou imune"},
                        {"13", "13 - Não tributada"},
                        {"14", "14 - Tributada por meio do imposto fixo"},
                        {"15", "15 - Não tributada em razão do destino dos bens ou objetos - Mercadorias para a industrialização ou comercialização"},
                        {"16", "16 - Não tributada em razão do diferimento da prestação do serviço"}
                    }
            ' TRIBUTUS uses letters here but digits for receipt type ("0" and "1"). It has no
            ' tax-regime Case, so RetornarRegimeTributacao returns an empty dictionary for it.
            Case Enumeradores.Prestadora.TRIBUTUS
                ' "C" stands for a cancelled document and "J" for a court suspension. Both are
                ' offered as ordinary operation-nature choices, so no separate cancellation flag
                ' is needed to select them.
                Return New Dictionary(Of String, String) From {
                        {"T", "T - Operação normal (tributação normal)"},
                        {"I", "I - Operação isenta/Imune"},
                        {"F", "F - Operação não tributável por este Município, efetuada em outro Município"},
                        {"C", "C - Cancelado"},
                        {"J", "J - ISS Suspenso por Decisão Judicial"}
                    }
            ' SIAT gets the shared Abrasf receipt list but has no tax-regime Case. Its regime
            ' options are therefore always empty, whatever VersaoLayout holds.
            Case Enumeradores.Prestadora.SIAT
                ' VersaoLayout is compared as the string "5". Any other value, including other
                ' layout numbers, gets the two-digit list below. The two lists use different key
                ' widths, "0".."5" here and "00".."11" below. Lookups are exact, so "1" (Tributado
                ' Fora do Município) and "01" (Retido na Fonte) are different entries. A code
                ' stored under one layout is not found in the other layout's list.
                If ServiceNFSe.Util.Funcoes.dadosConfigurador.VersaoLayout = "5" Then
                    ' VersaoLayout is read on every call, so once the setting changes, later calls
                    ' return the other list without any reload here. A stored value such as "05"
                    ' or " 5" fails the = test and gets the two-digit list.
                    Return New Dictionary(Of String, String) From {
                            {"0", "0 - Tributado no Município"},
                            {"1", "1 - Tributado Fora do Município"},
                            {"2", "2 - Isento/Imune"},
                            {"3", "3 - Exigibilidade suspensa por decisão judicial"},
                            {"4", "4 - Imune"},
                            {"5", "5 - Exigibilidade suspensa por procedimento administrativo"}
                        }
                Else
                    ' Ten keys with gaps at "06" and "10", so a lookup of either finds nothing. In
                    ' this list "02" is Cancelado, whereas in the layout-5 list "2" is
                    ' Isento/Imune.
                    Return New Dictionary(Of String, String) From {
                            {"00", "00 - Normal"},
                            {"01", "01 - Retido na Fonte"},
                            {"02", "02 - Cancelado"},
                            {"03", "03 - Isento"},
                            {"04", "04 - Imune"},
                            {"05", "05 - Outro Município"},
                            {"07", "07 - Não Incidência"},
                            {"08", "08 - Estimado"},
                            {"09", "09 - Autônomo(Fixo)"},
                            {"11", "11 - Simples Nacional"}
                        }
                End If
            ' Keys are two lowercase letters. The dictionary uses the default case-sensitive
            ' comparer, so "TP" does not find "tp".
            Case Enumeradores.Prestadora.LONDRINA
                ' The two-letter codes here never meet LONDRINA's digit codes. Its receipt type is
                ' "1" and its tax regime offers "3", "5" and "6", each read from its own method.
                Return New Dictionary(Of String, String) From {
                       {"tp", "tp - Tributada no prestador"},
                        {"tt", "tt - Tributada no tomador"},
                        {"tf", "tf - Tributado Fixo"},
                        {"is", "is – Isenta/Imune"},
                        {"nt", "nt – Outro município"},
                        {"si", "si – Exportação"},
                        {"ca", "ca - Cancelada"}
                    }
            ' Shares tp, tt, is and nt with LONDRINA. Here "is" is Isenta alone and Imune has its
            ' own key "im".
            Case Enumeradores.Prestadora.SIGCORP
                ' SIGCORP is in UtilizaEnvioRPSUnico's array and gets the single receipt key "1".
                ' It has no tax-regime Case. SIGCORP_ABRASF is a separate value that uses the
                ' Abrasf lists here and in the other two methods.
                Return New Dictionary(Of String, String) From {
                        {"tp", "tp - Tributada no prestador"},
                        {"tt", "tt - Tributada no tomador"},
                        {"is", "is - Isenta"},
                        {"im", "im - Imune"},
                        {"nt", "nt - Não tributada"}
                    }
            ' Both WEBISS variants follow the same flag: layout 2.02 uses Abrasf 2.00, anything
            ' else Abrasf 1.00.
            Case Enumeradores.Prestadora.WEBISS, Enumeradores.Prestadora.WEBISS_WS
                ' Both values read the same WebIssWs flag, so WEBISS cannot use one list while
                ' WEBISS_WS uses the other. Their tax regime and receipt type are the Abrasf lists
                ' whatever the flag returns.
                If ServiceNFSe.Integracoes.WebIssWs.UtilizaLayoutV202() Then
                    ' The PadraoAbrasf result is returned as it comes, without a copy here.
                    ' Whether a caller's edits carry into later calls depends on that method,
                    ' unlike the inline lists built in this class.
                    Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaNaturezaOperacaoPadraoAbrasfv200()
                Else
                    ' The flag is read on each call and nothing is cached, so a stored code chosen
                    ' under one layout may be missing from the list returned after the flag
                    ' changes.
                    Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaNaturezaOperacaoPadraoAbrasfv100()
                End If
            ' THEMA takes the shared Abrasf receipt-type and tax-regime lists, which do not look
            ' at ibge. Only its operation-nature options vary by city.
            Case Enumeradores.Prestadora.THEMA
                ' THEMA picks a city list by exact ibge match. Each city list has keys that the
                ' generic list at the end lacks, such as 53, 55–57, 71 and 72 in this first one. A
                ' code chosen under a city list may not exist in the generic list.
                If ibge.Equals("4314100") Then
                    ' Keys in the 50s and 60s repeat the same texts in pairs, for example 51/61
                    ' and 55/65. Each key is a separate code.
                    Return New Dictionary(Of String, String) From {
                            {"51", "51 - Imposto devido em Passo Fundo, com obrigação de retenção na fonte"},
                            {"52", "52 - Imposto devido em Passo Fundo, sem obrigação de retenção na fonte"},
                            {"53", "53 - Imposto recolhido pelo Regime Único de Arrecadação (Simples Nacional)"},
                            {"54", "54 - Imposto devido a Passo Fundo, com obrigação de retenção na fonte, tributado de acordo com o regime único de arrecadação"},
                            {"55", "55 - Isento"},
                            {"56", "56 - Imune"},
                            {"57", "57 - Exigibilidade suspensa por decisão judicial"},
                            {"58", "58 - Imposto recolhido com valor fixo"},
                            {"61", "61 - Imposto devido em Passo Fundo, com obrigação de retenção na fonte"},
                            {"62", "62 - Imposto devido em Passo Fundo, sem obrigação de retenção na fonte"},
                            {"63", "63 - Imposto recolhido pelo Regime Único de Arrecadação (Simples Nacional)"},
                            {"64", "64 - Imposto devido fora de Passo Fundo com obrigação de retenção"},
                            {"65", "65 - Isento"},
                            {"66", "66 - Imune"},
                            {"67", "67 - Exigibilidade suspensa por decisão judicial"},
                            {"68", "68 - Imposto recolhido com valor fixo"},
                            {"69", "69 - Imposto devido fora de Passo Fundo sem obrigação de retenção"},
                            {"71", "71 - Imposto devido a Passo Fundo"},
                            {"72", "72 - Não tributável"}
                        }
                ElseIf ibge.Equals("4303103") Then
                    ' This list has no 51 or 61; its in-city codes are 52 and 53. Here 53 means
                    ' tax due with withholding, while in the first THEMA list 53 is the Simples
                    ' Nacional code. Key 81 appears in no other THEMA list.
                    Return New Dictionary(Of String, String) From {
                            {"52", "52 - Imposto devido em Cachoeirinha, sem obrigação de retenção na fonte"},
                            {"53", "53 - Imposto devido em Cachoeirinha, com obrigação de retenção na fonte"},
                            {"58", "58 - Não Tributável"},
                            {"59", "59 - Imposto recolhido pelo regime único de arrecadação"},
                            {"62", "62 - Imposto devido em Cachoeirinha, sem obrigação de retenção na fonte"},
                            {"63", "63 - Imposto devido fora de Cachoeirinha, com obrigação de retenção na fonte"},
                            {"64", "64 - Imposto devido fora de Cachoeirinha, sem obrigação de retenção na fonte"},
                            {"68", "68 - Não Tributável"},
                            {"69", "69 - Imposto recolhido pelo regime único de arrecadação"},
                            {"78", "78 - Não tributável"},
                            {"79", "79 - Imposto recolhido pelo regime único de arrecadação"},
                            {"81", "81 - Imposto recolhido por guia sem escrituração"}
                        }
                ElseIf ibge.Equals("4311403") Then
                    ' Keys 57 and 67 are ISSQN Fixo here. In the first THEMA list the same two
                    ' keys mean a court-ordered suspension, so a stored 57 changes meaning with
                    ' ibge.
                    Return New Dictionary(Of String, String) From {
                            {"51", "51 - Imposto Devido em Lajeado, com obrigação de retenção na fonte"},
                            {"52", "52 - Imposto devido em Lajeado, sem obrigação de retenção na fonte"},
                            {"57", "57 - ISSQN Fixo"},
                            {"58", "58 - Não Tributável"},
                            {"59", "59 - Imposto recolhido pelo regime único de arrecadação"},
                            {"61", "61 - Imposto Devido em Lajeado, com obrigação de retenção na fonte"},
                            {"62", "62 - Imposto devido em Lajeado, sem obrigação de retenção na fonte"},
                            {"63", "63 - Imposto devido fora de Lajeado com obrigação de retenção na fonte"},
                            {"64", "64 - Imposto devido fora de Lajeado, sem obrigação de retenção na fonte"},
                            {"67", "67 - ISSQN Fixo"},
                            {"68", "68 - Não Tributável"},
                            {"69", "69 - Imposto recolhido pelo regime único de arrecadação"},
                            {"78", "78 - Não Tributável"},
                            {"79", "79 - Imposto recolhido pelo regime único de arrecadação"}
                        }
                ElseIf ibge.Equals("4318200") Then
                    ' Keys 56 and 66 are MEI here, whereas in the first THEMA list they are Imune.
                    ' The list also carries 57 and 67 as ISS Fixo, as the previous city list does.
                    Return New Dictionary(Of String, String) From {
                            {"51", "51 - Imposto devido em São Fransico de Paula, com obrigação de retenção na fonte"},
                            {"52", "52 - Imposto devido em São Fransico de Paula, sem obrigação de retenção na fonte"},
                            {"56", "56 - MEI - Microempreendedor Individual"},
                            {"57", "57 - ISS Fixo"},
                            {"58", "58 - Não Tributável"},
                            {"59", "59 - Imposto recolhido pelo regime único de arrecadação"},
                            {"61", "61 - Imposto devido em São Fransico de Paula, com obrigação de retenção na fonte"},
                            {"62", "62 - Imposto devido em São Fransico de Paula, sem obrigação de retenção na fonte"},
                            {"63", "63 - Imposto devido fora de São Fransico de Paula, com obrigação de retenção na fonte"},
                            {"64", "64 - Imposto devido fora de São Fransico de Paula, sem obrigação de retenção na fonte"},
                            {"66", "66 - MEI - Microempreendedor Individual"},
                            {"67", "67 - ISS Fixo"},
                            {"68", "68 - Não Tributável"},
                            {"69", "69 - Imposto recolhido pelo regime único de arrecadação"},
                            {"78", "78 - Não Tributável"},
                            {"79", "79 - Imposto recolhido pelo regime único de arrecadação"}
                        }
                ElseIf ibge.Equals("4321204") Then
                    ' Eleven keys, without the 79 that ends the generic THEMA list. A generic
                    ' record stored with 79 finds nothing under this ibge.
                    Return New Dictionary(Of String, String) From {
                            {"51", "51 - Imposto devido em Taquara, com obrigação de retenção na fonte"},
                            {"52", "52 - Imposto devido em Taquara, sem obrigação de retenção na fonte"},
                            {"58", "58 - Não tributável"},
                            {"59", "59 - Imposto recolhido pelo regime único de arrecadação Simples Nacional"},
                            {"61", "61 - Imposto devido em Taquara, com obrigação de retenção na fonte"},
                            {"62", "62 - Imposto devido em Taquara, sem obrigação de retenção na fonte"},
                            {"63", "63 - Imposto devido fora de Taquara, com obrigação de retenção na fonte"},
                            {"64", "64 - Imposto devido fora de Taquara, sem obrigação de retenção na fonte"},
                            {"68", "68 - Não tributável"},
                            {"69", "69 - Imposto recolhido pelo regime único de arrecadação Simples Nacional"},
                            {"78", "78 - Não tributável"}
                        }
                ElseIf ibge.Equals("4205902") Then
                    ' This list has the generic THEMA keys plus 57 for fixed ISSQN, so every
                    ' generic code is also valid here, but 57 is not valid in the generic list.
                    Return New Dictionary(Of String, String) From {
                            {"51", "51 - Imposto devido em Gaspar, com obrigação de retenção na fonte"},
                            {"52", "52 - Imposto devido em Gaspar, sem obrigação de retenção na fonte"},
                            {"57", "57 - Imposto recolhido pelo regime único de arrecadação - ISSQN fixo"},
                            {"58", "58 - Não tributável"},
                            {"59", "59 - Imposto recolhido pelo regime único de arrecadação Simples Nacional"},
                            {"61", "61 - Imposto devido em Gaspar, com obrigação de retenção na fonte"},
                            {"62", "62 - Imposto devido em Gaspar, sem obrigação de retenção na fonte"},
                            {"63", "63 - Imposto devido fora de Gaspar, com obrigação de retenção na fonte"},
                            {"64", "64 - Imposto devido fora de Gaspar, sem obrigação de retenção na fonte"},
                            {"68", "68 - Não tributável"},
                            {"69", "69 - Imposto recolhido pelo regime único de arrecadação Simples Nacional"},
                            {"78", "78 - Não tributável"},
                            {"79", "79 - Imposto recolhido pelo regime único de arrecadação"}
                        }
                ElseIf ibge.Equals("4310330") Then
                    ' This list and the next one have the same keys and differ only in the city
                    ' name inside the text.
                    Return New Dictionary(Of String, String) From {
                            {"50", "50 - Prestação de serviço no Município"},
                            {"51", "51 - Imposto devido em Imbé com obrigação de retenção na fonte"},
                            {"52", "52 - Imposto devido em Imbé sem a obrigação de retenção na fonte"},
                            {"56", "56 - Microempreendedor Individual Iss recolhido através de cota fixa mensal, não sujeito a retenção"},
                            {"57", "57 - ISSQ FIXO"},
                            {"58", "58 - Não tributável"},
                            {"59", "59 - Empresa do Simples Nacional com ISSQN devido em Imbe"},
                            {"60", "60 - Prestação de Serviços para outros municípios da federação"},
                            {"61", "61 - Imposto devido em Imbé, com obrigação de retenção na fonte"},
                            {"62", "62 - Imposto devido em Imbé, sem obrigação de retenção na fonte"},
                            {"63", "63 - Imposto devido fora de Imbé, com obrigação  de retenção na fonte"},
                            {"64", "64 - Imposto devido fora de Imbé, sem obrigação de retenção na fonte"},
                            {"66", "66 - Microempreendedor individual – ISSQN recolhido através de cota fixa mensal, não sujeito a retenção"},
                            {"67", "67 - ISSQN fixo"},
                            {"68", "68 - Não Tributável"},
                            {"69", "69 - Empresa do Simples Nacional com ISSQN devido na fonte"},
                            {"70", "70 - Prestação de serviços para o exterior"},
                            {"78", "78 - Não Tributável"},
                            {"79", "79 - Empresa do Simples Nacional com ISSQN devido ao Imbé"}
                        }
                ElseIf ibge.Equals("4312658") Then
                    ' Keys 50, 60 and 70 exist only in this list and the one just above. Moving a
                    ' company from one of these two ibge values to another THEMA city loses those
                    ' codes.
                    Return New Dictionary(Of String, String) From {
                            {"50", "50 - Prestação de serviço no Município"},
                            {"51", "51 - Imposto devido em Não-Me-Toque com obrigação de retenção na fonte"},
                            {"52", "52 - Imposto devido em Não-Me-Toque sem a obrigação de retenção na fonte"},
                            {"56", "56 - Microempreendedor Individual Iss recolhido através de cota fixa mensal, não sujeito a retenção"},
                            {"57", "57 - ISSQ FIXO"},
                            {"58", "58 - Não tributável"},
                            {"59", "59 - Empresa do Simples Nacional com ISSQN devido em Não-Me-Toque"},
                            {"60", "60 - Prestação de Serviços para outros municípios da federação"},
                            {"61", "61 - Imposto devido em Não-Me-Toque, com obrigação de retenção na fonte"},
                            {"62", "62 - Imposto devido em Não-Me-Toque, sem obrigação de retenção na fonte"},
                            {"63", "63 - Imposto devido fora de Não-Me-Toque, com obrigação  de retenção na fonte"},
                            {"64", "64 - Imposto devido fora de Não-Me-Toque, sem obrigação de retenção na fonte"},
                            {"66", "66 - Microempreendedor individual – ISSQN recolhido através de cota fixa mensal, não sujeito a retenção"},
                            {"67", "67 - ISSQN fixo"},
                            {"68", "68 - Não Tributável"},
                            {"69", "69 - Empresa do Simples Nacional com ISSQN devido na fonte"},
                            {"70", "70 - Prestação de serviços para o exterior"},
                            {"78", "78 - Não Tributável"},
                            {"79", "79 - Empresa do Simples Nacional com ISSQN devido ao Não-Me-Toque"}
                        }
                Else
                    ' The city name is read from dadosEmpresa.Cidade each time this runs, so the
                    ' descriptions follow whatever company data is loaded then. The keys stay
                    ' fixed. Keys 58, 68 and 78 carry the same text, as do 59 and 69. They are
                    ' still separate codes, so a choice cannot be mapped back to a key from the
                    ' description alone.
                    Return New Dictionary(Of String, String) From {
                            {"51", $"51 - Imposto devido em {Util.Funcoes.dadosEmpresa.Cidade}, com obrigação de retenção na fonte"},
                            {"52", $"52 - Imposto devido em {Util.Funcoes.dadosEmpresa.Cidade}, sem obrigação de retenção na fonte"},
                            {"58", "58 - Não tributável"},
                            {"59", "59 - Imposto recolhido pelo regime único de arrecadação Simples Nacional"},
                            {"61", $"61 - Imposto devido em {Util.Funcoes.dadosEmpresa.Cidade}, com obrigação de retenção na fonte"},
                            {"62", $"62 - Imposto devido em {Util.Funcoes.dadosEmpresa.Cidade}, sem obrigação de retenção na fonte"},
                            {"63", $"63 - Imposto devido fora de {Util.Funcoes.dadosEmpresa.Cidade}, com obrigação de retenção na fonte"},
                            {"64", $"64 - Imposto devido fora de {Util.Funcoes.dadosEmpresa.Cidade}, sem obrigação de retenção na fonte"},
                            {"68", "68 - Não tributável"},
                            {"69", "69 - Imposto recolhido pelo regime único de arrecadação Simples Nacional"},
                            {"78", "78 - Não tributável"},
                            {"79", "79 - Imposto recolhido pelo regime único de arrecadação"}
                        }
                End If

            ' PUBLICA_XML is a separate enum value. It appears nowhere in this method and gets the
            ' empty Case Else dictionary, even though it shares PUBLICA's receipt-type and
            ' tax-regime lists.
            Case Enumeradores.Prestadora.PUBLICA
                ' PUBLICA numbering depends on the city. Some cities use three-digit codes such as
                ' 101 and 501, and others use 1–15. Any ibge not matched gets the Abrasf 1.00
                ' list.
                If ibge.Equals("4208203") Then
                    ' The Simples Nacional codes mirror the others: 101/501 (ISS due to the city),
                    ' 111/511, 201/601 and 301/701. Code 551 for accounting offices appears only
                    ' in this PUBLICA list.
                    Return New Dictionary(Of String, String) From {
                        {"101", "101 - ISS devido para Itajaí"},
                        {"111", "111 - ISS devido para outro município"},
                        {"121", "121 - ISS Fixo (Sociedade de Profissionais)"},
                        {"201", "201 - ISS retido pelo tomador ou intermediário do serviço"},
                        {"301", "301 - Operação imune, isenta ou não tributada"},
                        {"501", "501 - ISS devido para Itajaí (Simples Nacional)"},
                        {"511", "511 - ISS devido para outro município (Simples Nacional)"},
                        {"541", "541 - MEI (Simples Nacional)"},
                        {"551", "551 - Escritório Contábil (Simples Nacional)"},
                        {"601", "601 - ISS retido pelo tomador ou intermediário do serviço (Simples Nacional)"},
                        {"701", "701 - Operação imune, isenta ou não tributada (Simples Nacional)"}
                    }
                ElseIf ibge.Equals("4200101") Then
                    ' Same keys as the list above without 551. A code 551 stored under the earlier
                    ' ibge is not found here.
                    Return New Dictionary(Of String, String) From {
                        {"101", "101 - ISS devido para Abelardo Luz"},
                        {"111", "111 - ISS devido para outro município"},
                        {"121", "121 - ISS Fixo (Sociedade de Profissionais)"},
                        {"201", "201 - ISS retido pelo tomador ou intermediário do serviço"},
                        {"301", "301 - Operação imune, isenta ou não tributada"},
                        {"501", "501 - ISS devido para Abelardo Luz (Simples Nacional)"},
                        {"511", "511 - ISS devido para outro município (Simples Nacional)"},
                        {"541", "541 - MEI (Simples Nacional)"},
                        {"601", "601 - ISS retido pelo tomador ou intermediário do serviço (Simples Nacional)"},
                        {"701", "701 - Operação imune, isenta ou não tributada (Simples Nacional)"}
                    }
                ElseIf ibge.Equals("4202008") Then
                    ' The entries are not in numeric order. Dictionary lookups do not depend on
                    ' the order written, but adding a key already present makes the initializer
                    ' throw ArgumentException when this branch runs.
                    Return New Dictionary(Of String, String) From {
                        {"111", "111 - Exigibilidade suspensa por decisão judicial"},
                        {"112", "112 - Exigibilidade suspensa por Processo Administrativo"},
                        {"104", "104 - IMUNE"},
                        {"103", "103 - ISENTO"},
                        {"115", "115 - ISS devido em Balneário Camboriú, prestado fora"},
                        {"116", "116 - ISS devido em Balneário Camboriú, prestado fora (Simples Nacional)"},
                        {"101", "101 - ISS devido para Balneário Camboriú"},
                        {"107", "107 - ISS devido para Balneário Camboriú (Simples Nacional)"},
                        {"102", "102 - ISS devido para outro Município"},
                        {"108", "108 - ISS devido para outro Município (Simples Nacional)"},
                        {"117", "117 - ISS Fixo Devido em Balneário Camboriú Prestado Fora"},
                        {"106", "106 - ISS FIXO Prestado em Balneário Camboriú"},
                        {"118", "118 - ISS NÃO TRIBUTÁVEL"},
                        {"105", "105 - ISS retido pelo tomador"},
                        {"113", "113 - ISS retido pelo tomador - Devido para Outros Municípios"},
                        {"114", "114 - ISS retido pelo tomador, devido para Outros Municípios (Simples Nacional)"},
                        {"110", "110 - ISS retido pelo tomador (Simples Nacional)"},
                        {"109", "109 - MEI"},
                        {"150", "150 - NOTA AVULSA"}
                    }
                ElseIf ibge.Equals("4101002") Then
                    ' This city uses small codes 1–15 with gaps at 5–8, not the three-digit codes
                    ' of the other PUBLICA cities.
                    Return New Dictionary(Of String, String) From {
                        {"1", "1 - Iss devido para Município de Ampére"},
                        {"2", "2 - Tributação fora do Município de Município de Ampére"},
                        {"3", "3 - Isento"},
                        {"4", "4 - Imune"},
                        {"9", "9 - ISS retido pelo tomador"},
                        {"10", "10 - ISS Fixo"},
                        {"11", "11 - ISS devido para Município de Ampére (Simples Nacional)"},
                        {"12", "12 - ISS devido para outro Município (Simples Nacional)"},
                        {"13", "13 - MEI"},
                        {"14", "14 - ISS retido pelo tomador (Simples Nacional)"},
                        {"15", "15 - ISS devido para Município de Ampére - Fixo"}
                    }
                ElseIf ibge.Equals("4210100") Then
                    ' Keys run 101–117 with 115 missing. Here 111 is ISS Recolhido No Projeto,
                    ' while in the 4202008 list 111 is suspension by court order, so the same code
                    ' means different things by city.
                    Return New Dictionary(Of String, String) From {
                        {"101", "101 - ISS devido para Mafra"},
                        {"102", "102 - ISS devido para outro município"},
                        {"103", "103 - Isento"},
                        {"104", "104 - Imune"},
                        {"105", "105 - ISS retido pelo tomador"},
                        {"106", "106 - ISS FIXO"},
                        {"107", "107 - ISS devido para Mafra(Simples Nacional)"},
                        {"108", "108 - ISS devido para outro município (Simples Nacional - MEI)"},
                        {"109", "109 - MEI"},
                        {"110", "110 - ISS retido pelo tomador (Simples Nacional - MEI)"},
                        {"111", "111 - ISS Recolhido No Projeto"},
                        {"112", "112 - ISS Não Tributável"},
                        {"113", "113 - ISS (Nota Eletrônica Avulsa)"},
                        {"114", "114 - Serviço devido para Mafra, prestado em outro Município - Incide ISS"},
                        {"116", "116 - ISS devido para outro Pais"},
                        {"117", "117 - ISS retido pelo tomador - Devido para outro Município"}
                    }
                ElseIf ibge.Equals("4209102") Then
                    ' Keys skip 103, 109, 111 and 120, and 121 sits third, out of numeric order.
                    ' Code 150 (Nota Avulsa) is shared with the 4202008 list.
                    Return New Dictionary(Of String, String) From {
                        {"101", "101 - ISS devido para Joinville"},
                        {"102", "102 - ISS devido para outro município"},
                        {"121", "121 - ISS devido para outro Município, retido pelo tomador"},
                        {"104", "104 - IMUNE"},
                        {"105", "105 - ISS retido pelo tomador"},
                        {"106", "106 - Prestador enquadrado como ISS Fixo ou estimado"},
                        {"107", "107 - ISS devido para Joinville (Simples Nacional)"},
                        {"108", "108 - ISS devido para outro Município (Simples Nacional)"},
                        {"110", "110 - ISS devido para outro Município, retido pelo tomador (Simples Nacional)"},
                        {"112", "112 - ISS devido em Joinville, prestado fora"},
                        {"113", "113 - Não incidência de ISS - Tomador internacional"},
                        {"114", "114 - ISS Retido pelo prestador"},
                        {"115", "115 - ISS devido em Joinville, prestado fora (Simples Nacional)"},
                        {"116", "116 - ISS devido para Joinville - Tomador internacional"},
                        {"117", "117 - Não incidência de ISS - Tomador internacional (Simples Nacional)"},
                        {"118", "118 - ISS devido para Joinville - Tomador internacional (Simples Nacional)"},
                        {"119", "119 - ISS retido pelo tomador (Poder Publico)"},
                        {"150", "150 - Nota Avulsa"}
                    }
                ElseIf ibge.Equals("4209706") Then
                    ' Same keys as the 4200101 list without 701, so the Simples Nacional immune or
                    ' exempt case has no code here.
                    Return New Dictionary(Of String, String) From {
                        {"101", "101 - ISS devido para Lebon Régis"},
                        {"111", "111 - ISS devido para outro município"},
                        {"121", "121 - ISS Fixo (Sociedade de Profissionais)"},
                        {"201", "201 - ISS retido pelo tomador ou intermediário do serviço"},
                        {"301", "301 - Operação imune, isenta ou não tributada"},
                        {"501", "501 - ISS devido para Lebon Régis (Simples Nacional)"},
                        {"511", "511 - ISS devido para outro município (Simples Nacional)"},
                        {"541", "541 - MEI (Simples Nacional)"},
                        {"601", "601 - ISS retido pelo tomador ou intermediário do serviço (Simples Nacional)"}
                    }

                ElseIf ibge.Equals("4203006") Then
                    ' Same keys as the 4101002 list without 15. Both use small numbers, while the
                    ' other PUBLICA cities use three-digit codes.
                    Return New Dictionary(Of String, String) From {
                        {"1", "1 - Tributação no Município"},
                        {"2", "2 - Tributação fora do Município"},
                        {"3", "3 - Isento"},
                        {"4", "4 - Imune"},
                        {"9", "9 - ISS retido pelo tomador"},
                        {"10", "10 - ISS FIXO"},
                        {"11", "11 - ISS devido para Caçador (Simples Nacional)"},
                        {"12", "12 - ISS devido para outro Município (Simples Nacional)"},
                        {"13", "13 - MEI"},
                        {"14", "14 - ISS retido tomador (Simples Nacional)"}
                    }
                Else
                    ' Any PUBLICA ibge not matched above gets the Abrasf 1.00 list.
                    Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaNaturezaOperacaoPadraoAbrasfv100()
                End If

            ' AGILI is read through the UtilizaLayoutV100 flag on every call, and nothing is
            ' cached. A code picked while the flag was True may be absent from the Abrasf 2.00
            ' list returned once it is False.
            Case Enumeradores.Prestadora.AGILI
                ' Under V100 keys run 1–8, with 8 as Fixo. Otherwise the Abrasf 2.00 list applies.
                If (ServiceNFSe.Integracoes.Agili.UtilizaLayoutV100) Then
                    ' Keys 1–7 carry the same texts as the DEISS, RIO_BRANCO, UDIGITAL and
                    ' GISSONLINE lists. The only addition is key "8", Fixo.
                    Return New Dictionary(Of String, String) From {
                            {"1", "1 - Exigível"},
                            {"2", "2 - Não Incidência"},
                            {"3", "3 - Isenção"},
                            {"4", "4 - Exportação"},
                            {"5", "5 - Imunidade"},
                            {"6", "6 - Exigibilidade Suspensa por Decisão Judicial"},
                            {"7", "7 - Exigibilidade Suspensa por Processo Administrativo"},
                            {"8", "8 - Fixo"}
                        }
                Else
                    ' Outside V100 no code "8" is defined here, so Fixo depends on what the shared
                    ' Abrasf 2.00 list holds.
                    Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaNaturezaOperacaoPadraoAbrasfv200()
                End If
            ' Layout 2 or later uses Abrasf 2.00, and earlier layouts Abrasf 1.00.
            Case Enumeradores.Prestadora.PRONIM_WS
                ' PRONIM_WS's tax regime is the Abrasf list whatever this flag returns. PRONIM,
                ' without _WS, is in the Abrasf 1.00 Case and never reads the flag.
                If (ServiceNFSe.Integracoes.PronimWs.UtilizaLayoutV2Superior) Then
                    Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaNaturezaOperacaoPadraoAbrasfv200()
                Else
                    ' A False flag covers every layout below 2, so older and unrecognised
                    ' configurations share this list.
                    Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaNaturezaOperacaoPadraoAbrasfv100()
                End If
            ' GINFES takes the Abrasf receipt-type and tax-regime lists, neither of which reads
            ' ibge. Only this method gives the single matched ibge a different list.
            Case Enumeradores.Prestadora.GINFES
                ' Only the exact ibge "2304400" gets this 0–7 list, which starts with 0 - Nenhum.
                ' All others get Abrasf 1.00.
                If ibge.Equals("2304400") Then
                    ' Keys 0–7 here carry the same meanings as BETHA's non-2.02 list, with small
                    ' wording differences. BETHA adds key "8".
                    Return New Dictionary(Of String, String) From {
                            {"0", "0 - Nenhum"},
                            {"1", "1 - Tributação no município"},
                            {"2", "2 - Tributação fora do município"},
                            {"3", "3 - Isenção"},
                            {"4", "4 - Imune"},
                            {"5", "5 - Exigibilidade Suspensa por Decisão Judicial"},
                            {"6", "6 - Exigibilidade Suspensa por Processo Administrativo"},
                            {"7", "7 - Não Incidência"}
                        }
                Else
                    ' This line is reached only when ibge is a string other than "2304400". A
                    ' Nothing ibge never gets here, because the Equals call above fails first.
                    Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaNaturezaOperacaoPadraoAbrasfv100()
                End If
            ' DIGIFRED reads ibge in two methods, and in both only "4310009" changes the result.
            ' Its receipt type is the shared Abrasf list.
            Case Enumeradores.Prestadora.DIGIFRED
                ' This Select Case on ibge calls no method on it, so a Nothing ibge reaches Case
                ' Else instead of throwing as the ibge.Equals branches do.
                Select Case ibge
                    ' This list differs from the Case Else list only by key 8, ISS Fixo.
                    Case "4310009"
                        ' A code "8" stored while ibge was 4310009 is not found after the
                        ' company's ibge changes, because the Case Else list stops at "7".
                        Return New Dictionary(Of String, String) From {
                                {"0", "0 - Nenhum"},
                                {"1", "1 - Exigível"},
                                {"2", "2 - Não Incidência"},
                                {"3", "3 - Isenção"},
                                {"4", "4 - Exportação"},
                                {"5", "5 - Imunidade"},
                                {"6", "6 - Exigibilidade Suspensa por Decisão Judicial"},
                                {"7", "7 - Exigibilidade Suspensa por Processo Administrativo"},
                                {"8", "8 - ISS Fixo (Para emissão de NFS-e via Web Service)"}
                            }
                    Case Else
                        ' These keys add "6" and "7", the two suspensions, to the INFOGOV texts,
                        ' which stop at "5".
                        Return New Dictionary(Of String, String) From {
                              {"0", "0 - Nenhum"},
                              {"1", "1 - Exigível"},
                              {"2", "2 - Não Incidência"},
                              {"3", "3 - Isenção"},
                              {"4", "4 - Exportação"},
                              {"5", "5 - Imunidade"},
                              {"6", "6 - Exigibilidade Suspensa por Decisão Judicial"},
                              {"7", "7 - Exigibilidade Suspensa por Processo Administrativo"}
                          }
                End Select
            ' These letter keys overlap SIGISSWEB's tax-regime letters with other meanings: "S" is
            ' Retido Dentro do Município here and Simples Nacional there.
            Case Enumeradores.Prestadora.SIGISSWEB
                ' SIGISSWEB has no receipt-type Case, so RetornaTipoRPS returns an empty
                ' dictionary for it. SIG_ISS_WEB_WS is a separate value that is in the single-RPS
                ' array but has no Case in any of the three list methods.
                Return New Dictionary(Of String, String) From {
                        {"N", "N - Não Retido"},
                        {"S", "S - Retido Dentro do Município"},
                        {"F", "F - Retido Fora do Município"},
                        {"D", "D - Devido fora do Município – Não Retido"},
                        {"I", "I - Sem Incidência do ISS"}
                     }

            ' ACESSOR_PUBLICO's letters record only where the service was provided. Its tax regime
            ' uses digits 1–9, and it has no receipt-type Case.
            Case Enumeradores.Prestadora.ACESSOR_PUBLICO
                ' Only three codes, so withholding and exemption are not expressed here. In this
                ' class they appear only in ACESSOR_PUBLICO's tax-regime list, for example "3 -
                ' Isenta/Imune".
                Return New Dictionary(Of String, String) From {
                    {"D", "D - Prestado Dentro do Municipio"},
                    {"F", "F - Prestado Fora do município"},
                    {"P", "P - Prestado Fora do País"}
                 }
            ' The same 2.03 flag also decides single-RPS sending for SIMPLISS in
            ' UtilizaEnvioRPSUnico.
            Case Enumeradores.Prestadora.SIMPLISS
                ' SIMPLISS_ABRASF is matched in the Abrasf 2.00 Case further down and never reads
                ' this flag, so it gets the 2.00 list whatever the SimplIss layout is.
                If (ServiceNFSe.Integracoes.SimplIss.UtilizaLayoutV203) Then
                    Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaNaturezaOperacaoPadraoAbrasfv200()
                Else
                    ' Any SIMPLISS setup where UtilizaLayoutV203 returns False lands here.
                    ' UtilizaEnvioRPSUnico then also returns False for SIMPLISS.
                    Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaNaturezaOperacaoPadraoAbrasfv100()
                End If
            ' Keys are two-digit strings, "00" to "07". "0" or "7" would not be found.
            Case Enumeradores.Prestadora.GOVERNA
                ' GOVERNA has no receipt-type Case, so RetornaTipoRPS returns an empty dictionary
                ' for it. Its tax regime is a separate two-digit list whose keys overlap these.
                Return New Dictionary(Of String, String) From {
                    {"00", "00 - Normal"},
                    {"01", "01 - Retido na Fonte"},
                    {"02", "02 - Recolhimento Antecipado"},
                    {"03", "03 - Simples Nacional"},
                    {"04", "04 - Fixo / Anual"},
                    {"05", "05 - Sem Recolhimento"},
                    {"06", "06 - Devido a Outro Município"},
                    {"07", "07 - Fixo / Mensal"}
                 }
            ' INFOGOV's keys stop at "5", so neither suspension has a code here, unlike the
            ' DIGIFRED lists with "6" and "7". INFOGOV takes the Abrasf receipt-type and
            ' tax-regime lists.
            Case Enumeradores.Prestadora.INFOGOV
                Return New Dictionary(Of String, String) From {
                        {"0", "0 - Nenhum"},
                        {"1", "1 - Exigível"},
                        {"2", "2 - Não Incidência"},
                        {"3", "3 - Isenção"},
                        {"4", "4 - Exportação"},
                        {"5", "5 - Imunidade"}
                     }
            ' BETHA's tax regime switches on the same UtilizaLayout202 flag, so both of its lists
            ' move to Abrasf together. Its receipt type is the Abrasf list on either layout.
            Case Enumeradores.Prestadora.BETHA
                ' Layout 2.02 uses the Abrasf 2.00 list. Otherwise this inline 0–8 list applies,
                ' and 8 is Substituição Tributária.
                If (ServiceNFSe.Integracoes.Betha.UtilizaLayout202) Then
                    Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaNaturezaOperacaoPadraoAbrasfv200()
                Else
                    ' Keys "7" and "8" use an en dash after the number, while "0"–"6" use a
                    ' hyphen, so parsing the code out of the text must accept both separators.
                    Return New Dictionary(Of String, String) From {
                            {"0", "0 - Nenhum"},
                            {"1", "1 - Tributação no município"},
                            {"2", "2 - Tributação fora do município"},
                            {"3", "3 - Isenção"},
                            {"4", "4 - Imune"},
                            {"5", "5 - Exigibilidade suspensa por decisão judicial"},
                            {"6", "6 - Exigibilidade suspensa por procedimento administrativo"},
                            {"7", "7 – Não Incidência"},
                            {"8", "8 – Substituição Tributária"}
                        }
                End If
            ' ISSWEB_WS's tax regime and receipt type are the Abrasf lists for every city. Only
            ' operation nature singles out a city for this provider.
            Case Enumeradores.Prestadora.ISSWEB_WS
                ' The city test runs before the layout flag, so ITAITUBA always gets this
                ' seven-entry list whatever UtilizaLayoutPadraoAbrasf201 returns. Contains uses
                ' exact, case-sensitive string equality, so Cidade must be stored uppercase and
                ' without accents to match. A Nothing Cidade just fails the test.
                If (New String() {"ITAITUBA"}.Contains(Util.Funcoes.dadosEmpresa.Cidade)) Then
                    ' These seven texts match the DEISS, RIO_BRANCO, UDIGITAL and GISSONLINE
                    ' lists, so a code chosen under any of them means the same thing here.
                    Return New Dictionary(Of String, String) From {
                        {"1", "1 - Exigível"},
                        {"2", "2 - Não Incidência"},
                        {"3", "3 - Isenção"},
                        {"4", "4 - Exportação"},
                        {"5", "5 - Imunidade"},
                        {"6", "6 - Exigibilidade Suspensa por Decisão Judicial"},
                        {"7", "7 - Exigibilidade Suspensa por Processo Administrativo"}
                    }
                Else
                    ' Reached only by cities other than ITAITUBA.
                    If (ServiceNFSe.Integracoes.IssWebWs.UtilizaLayoutPadraoAbrasf201()) Then
                        Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaNaturezaOperacaoPadraoAbrasfv200()
                    Else
                        ' A city outside the array with the flag False gets Abrasf 1.00. A Nothing
                        ' Cidade also ends here or on the line above, because Contains returns
                        ' False for it.
                        Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaNaturezaOperacaoPadraoAbrasfv100()
                    End If
                End If
            ' PREFEITURA_RAPIDA takes the Abrasf receipt list and has no tax-regime Case. Simples
            ' Nacional is therefore offered only here, as operation-nature code "4".
            Case Enumeradores.Prestadora.PREFEITURA_RAPIDA
                ' "0" is taxation in the municipality and "5" is tax withheld there, so both
                ' in-city cases use codes at opposite ends of the range.
                Return New Dictionary(Of String, String) From {
                        {"0", "0 - Tributado no Município"},
                        {"1", "1 - Tributado Fora do Município"},
                        {"2", "2 - Isento/Imune"},
                        {"3", "3 - Suspensão/Decisão Judicial"},
                        {"4", "4 - Simples Nacional"},
                        {"5", "5 - Retido no Município"}
                     }
            ' Key 11 does not exist here, unlike the IPM list. Non-taxed is key 14.
            Case Enumeradores.Prestadora.IPM_SISTEMAS
                ' IPM_SISTEMAS shares the "RPS" receipt key with IPM and is also in the single-RPS
                ' array. It has no tax-regime Case. IPM_SISTEMAS_ABRASF is a separate value that
                ' uses the Abrasf lists.
                Return New Dictionary(Of String, String) From {
                        {"0", "0 - Tributada Integralmente (TI)"},
                        {"1", "1 - Tributada Integralmente com ISSRF (TIRF)"},
                        {"2", "2 - Tributada Integralmente e sujeita à Substituição Tributária (TIST)"},
                        {"3", "3 - Tributada com redução da base de cálculo (TRBC)"},
                        {"4", "4 - Tributada com redução da base de cálculo com ISSRF (TRBCRF)"},
                        {"5", "5 - Tributada com redução da base de cálculo e sujeita à Substituição Tributária (TRBCST)"},
                        {"6", "6 - Isenta (ISE)"},
                        {"7", "7 - Imune (IMU)"},
                        {"8", "8 - Não Tributada -ISS regime Fixo (NTIFix)"},
                        {"9", "9 - Não Tributada -ISS regime Estimativa (NTIEs)"},
                        {"10", "10 - Não Tributada -ISS Construção Civil recolhido antecipadamente (NTICc)"},
                        {"14", "14 - Não tributada (NTRIB)"},
                        {"15", "15 - Não Tributada -Ato Cooperado (NTAC):"}
                    }
            ' Only keys 0, 10 and 11 exist.
            Case Enumeradores.Prestadora.LENCOIS_PAULISTA
                ' LENCOIS_PAULISTA has no receipt-type or tax-regime Case, so only this method
                ' returns options for it, even though it is in UtilizaEnvioRPSUnico's array.
                Return New Dictionary(Of String, String) From {
                            {"0", "0 - Normal"},
                            {"10", "10 - Tributada por opção do prestador."},
                            {"11", "11 - Não tributada por opção do prestador."}
                        }
            ' Key 3 groups exempt, MEI and fixed ISS under one code.
            Case Enumeradores.Prestadora.BAUHAUS
                ' BAUHAUS is in the single-RPS array. Its receipt types are "1"–"3", and it has no
                ' tax-regime Case.
                Return New Dictionary(Of String, String) From {
                            {"1", "1 - Tributação no município"},
                            {"2", "2 - Tributação fora do município"},
                            {"3", "3 - Isento; Enquadrado no MEI; Paga ISS Fixo"},
                            {"4", "4 - Imune"},
                            {"5", "5 - Exigibilidade suspensa por decisãojudicia"},
                            {"6", "6 - Exigibilidade suspensa por decisãodministrativo"}
                        }
            ' DEISS has no receipt-type Case, so RetornaTipoRPS returns an empty dictionary for
            ' it. Its tax-regime list, keyed 1–6, is shared with LIBRE.
            Case Enumeradores.Prestadora.DEISS
                ' The numbering follows the same 1–7 pattern as several other providers, so a
                ' stored code keeps its meaning if a company moves between DEISS and RIO_BRANCO,
                ' UDIGITAL or GISSONLINE.
                Return New Dictionary(Of String, String) From {
                        {"1", "1 - Exigível"},
                        {"2", "2 - Não Incidência"},
                        {"3", "3 - Isenção"},
                        {"4", "4 - Exportação"},
                        {"5", "5 - Imunidade"},
                        {"6", "6 - Exigibilidade Suspensa por Decisão Judicial"},
                        {"7", "7 - Exigibilidade Suspensa por Processo Administrativo"}
                    }
            ' The same ten-city array is written again in RetornarRegimeTributacao. A city added
            ' to only one copy would get the 1–7 list here but ALEGRETE's regime list there, so
            ' the two copies need matching edits.
            Case Enumeradores.Prestadora.ISSNET
                ' Only these ten cities get the 1–7 list, and they must match Cidade exactly.
                ' Names are uppercase and unaccented, so "Brasília" or "Cuiabá" would fall to the
                ' Abrasf 1.00 list. The array is rebuilt on each call.
                If (New String() {"BRASILIA", "MACAPA", "DUQUE DE CAXIAS", "CRUZ ALTA", "ITAUNA", "PRAIA GRANDE", "CUIABA", "APARECIDA DE GOIANIA", "SANTA MARIA", "RIBEIRAO PRETO"}).Contains(Util.Funcoes.dadosEmpresa.Cidade) Then
                    Return New Dictionary(Of String, String) From {
                            {"1", "1 - Exigível"},
                            {"2", "2 - Não Incidência"},
                            {"3", "3 - Isenção"},
                            {"4", "4 - Exportação"},
                            {"5", "5 - Imunidade"},
                            {"6", "6 - Exigibilidade Suspensa por Decisão Judicial"},
                            {"7", "7 - Exigibilidade Suspensa por Processo Administrativo"}
                        }
                Else
                    ' Every other Cidade ends here, including Nothing, since Contains returns
                    ' False instead of throwing.
                    Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaNaturezaOperacaoPadraoAbrasfv100()
                End If
            ' E_NOTAFISCAL_WS is in the single-RPS array. It has no receipt-type or tax-regime
            ' Case, so only this method returns options for it.
            Case Enumeradores.Prestadora.E_NOTAFISCAL_WS
                Return New Dictionary(Of String, String) From {
                    {"1", "1 - Prestador"},
                    {"2", "2 - Fixo"},
                    {"3", "3 - Tomador"},
                    {"4", "4 - Outro Município"},
                    {"5", "5 - Imune/Isento"},
                    {"6", "6 - Sem Incidência"}
                }
            ' ELOTECH_WS's receipt types include key "4", and its tax regime is the ABASE/ELOTECH
            ' 0–7 list. ELOTECH, without _WS, takes Abrasf 2.00 here but shares those other two
            ' lists.
            Case Enumeradores.Prestadora.ELOTECH_WS
                Return New Dictionary(Of String, String) From {
                        {"1", "1 - Tributação no município"},
                        {"2", "2 - Tributação fora do município"},
                        {"3", "3 - Isenção"},
                        {"4", "4 - Imune"},
                        {"5", "5 - Exigibilidade suspensa por decisão judicial"},
                        {"6", "6 - Exigibilidade suspensa por procedimento administrativo"}
                    }
            ' RIO_BRANCO shares ELOTECH's four receipt types. Its tax regime is the ABASE/ELOTECH
            ' list without key "0".
            Case Enumeradores.Prestadora.RIO_BRANCO
                Return New Dictionary(Of String, String) From {
                        {"1", "1 - Exigível"},
                        {"2", "2 - Não Incidência"},
                        {"3", "3 - Isenção"},
                        {"4", "4 - Exportação"},
                        {"5", "5 - Imunidade"},
                        {"6", "6 - Exigibilidade Suspensa por Decisão Judicial"},
                        {"7", "7 - Exigibilidade Suspensa por Processo Administrativo"}
                    }
            ' Distinct from NFSE_NACIONAL higher up, which has its own five-entry list.
            Case Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL
                ' PADRAO_NFSE_NACIONAL is in the single-RPS array and has no receipt-type Case.
                ' Here "2" is Imunidade, while in NFSE_NACIONAL's list "2" is taxation outside the
                ' municipality.
                Return New Dictionary(Of String, String) From {
                       {"1", "1 - Operação tributável"},
                       {"2", "2 - Imunidade"},
                       {"3", "3 - Exportação de serviço"},
                       {"4", "4 - Não Incidência"}
                   }
            ' Layout 2.03 uses Abrasf 2.00, otherwise Abrasf 1.00.
            Case Enumeradores.Prestadora.TIPLAN
                ' TIPLAN's receipt-type and tax-regime lists are the Abrasf ones on any layout.
                ' Only operation nature follows the 2.03 flag.
                If (ServiceNFSe.Integracoes.Tiplan.UtilizaLayout203) Then
                    Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaNaturezaOperacaoPadraoAbrasfv200()
                Else
                    Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaNaturezaOperacaoPadraoAbrasfv100()
                End If
            ' UDIGITAL and GISSONLINE, in the next Case, return identical lists built from
            ' separate literals. Editing one does not change the other.
            Case Enumeradores.Prestadora.UDIGITAL
                Return New Dictionary(Of String, String) From {
                        {"1", "1 - Exigível"},
                        {"2", "2 - Não Incidência"},
                        {"3", "3 - Isenção"},
                        {"4", "4 - Exportação"},
                        {"5", "5 - Imunidade"},
                        {"6", "6 - Exigibilidade Suspensa por Decisão Judicial"},
                        {"7", "7 - Exigibilidade Suspensa por Processo Administrativo"}
                    }
            ' GISSONLINE also appears in the Abrasf receipt-type and tax-regime Cases, so it gets
            ' a fixed list here and shared lists in the other two methods.
            Case Enumeradores.Prestadora.GISSONLINE
                Return New Dictionary(Of String, String) From {
                        {"1", "1 - Exigível"},
                        {"2", "2 - Não Incidência"},
                        {"3", "3 - Isenção"},
                        {"4", "4 - Exportação"},
                        {"5", "5 - Imunidade"},
                        {"6", "6 - Exigibilidade Suspensa por Decisão Judicial"},
                        {"7", "7 - Exigibilidade Suspensa por Processo Administrativo"}
                    }
            ' These providers share the Abrasf 2.00 list. Adding a provider here changes only
            ' operation nature. Receipt type and tax regime have their own Case lists that must be
            ' updated separately.
            Case Enumeradores.Prestadora.ABASE,
                    Enumeradores.Prestadora.CENTI,
                    Enumeradores.Prestadora.COPLAN,
                    Enumeradores.Prestadora.COPLAN_V203,
                    Enumeradores.Prestadora.DSF_ABRASF,
                    Enumeradores.Prestadora.EL,
                    Enumeradores.Prestadora.ELOTECH,
                    Enumeradores.Prestadora.EL_NFSE,
                    Enumeradores.Prestadora.ERECEITA,
                    Enumeradores.Prestadora.ERECHIM,
                    Enumeradores.Prestadora.ETHERIUMTECH,
                    Enumeradores.Prestadora.FINTEL,
                    Enumeradores.Prestadora.FISCO,
                    Enumeradores.Prestadora.GESTAO_ISS,
                    Enumeradores.Prestadora.GOIANIA,
                    Enumeradores.Prestadora.GOV_DIGITAL,
                    Enumeradores.Prestadora.IIBRASIL,
                    Enumeradores.Prestadora.INFISC_NEW,
                    Enumeradores.Prestadora.IPM_SISTEMAS_ABRASF,
                    Enumeradores.Prestadora.ISANETO,
                    Enumeradores.Prestadora.JANELA_UNICA,
                    Enumeradores.Prestadora.JOAO_PESSOA,
                    Enumeradores.Prestadora.LIBRE,
                    Enumeradores.Prestadora.MGA,
                    Enumeradores.Prestadora.MODERNIZACAO_PUBLICA,
                    Enumeradores.Prestadora.NEA,
                    Enumeradores.Prestadora.NFSD,
                    Enumeradores.Prestadora.PORTAL_FACIL,
                    Enumeradores.Prestadora.PORTAL_TRIBUTARIO,
                    Enumeradores.Prestadora.QUATRO_R,
                    Enumeradores.Prestadora.RLZ_INFORMATICA,
                    Enumeradores.Prestadora.SAATRI,
                    Enumeradores.Prestadora.SEMFAZ_ONLINE,
                    Enumeradores.Prestadora.SEPRORGS,
                    Enumeradores.Prestadora.SIAPNET_WS,
                    Enumeradores.Prestadora.SIAPSISTEMAS,
                    Enumeradores.Prestadora.SIGCORP_ABRASF,
                    Enumeradores.Prestadora.SIL_TECNOLOGIA_V204,
                    Enumeradores.Prestadora.SIMPLISS_ABRASF,
                    Enumeradores.Prestadora.SINSOFT,
                    Enumeradores.Prestadora.SINTESE,
                    Enumeradores.Prestadora.SMARAPD,
                    Enumeradores.Prestadora.SOLUCAO_PUBLICA,
                    Enumeradores.Prestadora.SUPERNOVA,
                    Enumeradores.Prestadora.SYSTEM,
                    Enumeradores.Prestadora.TCHE_INFORMATICA,
                    Enumeradores.Prestadora.TECNOS,
                    Enumeradores.Prestadora.VILAVELHA_WS,
                    Enumeradores.Prestadora.VITORIA_WS,
                    Enumeradores.Prestadora.VITORIA_XML,
                    Enumeradores.Prestadora.WEB_GOVERNO
                ' Several providers here have siblings handled elsewhere. ELOTECH_WS, SIGCORP and
                ' SIMPLISS have their own Cases above, and MGA, SEMFAZ_ONLINE, NFSD and
                ' MODERNIZACAO_PUBLICA get their own tax-regime lists despite sharing this one.
                Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaNaturezaOperacaoPadraoAbrasfv200()
            ' These providers share the Abrasf 1.00 list. As above, receipt type and tax regime
            ' are chosen in their own methods.
            Case Enumeradores.Prestadora.ABACO,
                    Enumeradores.Prestadora.ACTCON,
                    Enumeradores.Prestadora.ALEGRETE,
                    Enumeradores.Prestadora.BARUERI,
                    Enumeradores.Prestadora.BHISSDIGITAL,
                    Enumeradores.Prestadora.BH_WS,
                    Enumeradores.Prestadora.CURITIBA,
                    Enumeradores.Prestadora.DB_SELLER,
                    Enumeradores.Prestadora.DEMMS,
                    Enumeradores.Prestadora.DIRETRIZ_XML,
                    Enumeradores.Prestadora.DMSE,
                    Enumeradores.Prestadora.EISSNFE,
                    Enumeradores.Prestadora.EL_ISSONLINE,
                    Enumeradores.Prestadora.EQUIPLANO,
                    Enumeradores.Prestadora.FISSLEX,
                    Enumeradores.Prestadora.GEFISCO_WS,
                    Enumeradores.Prestadora.GISS,
                    Enumeradores.Prestadora.GNOTA,
                    Enumeradores.Prestadora.ISSINTEL,
                    Enumeradores.Prestadora.ISSINTEL_WS,
                    Enumeradores.Prestadora.ISSINTEL_XML,
                    Enumeradores.Prestadora.ISS_ELETRONICO,
                    Enumeradores.Prestadora.LEXSOM,
                    Enumeradores.Prestadora.MEMORY,
                    Enumeradores.Prestadora.METROPOLIS_WEB,
                    Enumeradores.Prestadora.MODERNA,
                    Enumeradores.Prestadora.PORTO_ALEGRE,
                    Enumeradores.Prestadora.PRONIM,
                    Enumeradores.Prestadora.RECIFE,
                    Enumeradores.Prestadora.RESENDE,
                    Enumeradores.Prestadora.RIO_DE_JANEIRO,
                    Enumeradores.Prestadora.SALVADOR,
                    Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS,
                    Enumeradores.Prestadora.SAO_PAULO_SP,
                    Enumeradores.Prestadora.SEMUT,
                    Enumeradores.Prestadora.SEMUT_WS,
                    Enumeradores.Prestadora.SPEEDGOV,
                    Enumeradores.Prestadora.TINUS,
                    Enumeradores.Prestadora.TINUS_XML,
                    Enumeradores.Prestadora.VVISS_WS,
                    Enumeradores.Prestadora.WEBFISCO
                ' CURITIBA, EL_ISSONLINE, ALEGRETE, ISSINTEL and ISSINTEL_XML share this list but
                ' each has its own tax-regime Case. Sharing operation-nature options here does not
                ' mean sharing regime options.
                Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaNaturezaOperacaoPadraoAbrasfv100()

            ' Providers with no Case above get a new empty dictionary instead of Nothing, so
            ' callers can enumerate the result without a null check.
            Case Else
                ' Values that have a tax-regime list but no Case here also land here, for example
                ' ASPEC, INFISC, INFISC_XML, DATAPUBLIC, SIAPNET, RLZ, CAMPOS_DO_JORDAO, GIAP and
                ' PUBLICA_XML. Each call builds a fresh empty dictionary.
                Return New Dictionary(Of String, String)
        End Select
    End Function

    ''' <summary>
    ''' Builds the receipt-type options for the given provider. Key formats differ by provider: "R1"
    ''' for SIGEP, "RPS"/"RPS-M"/"RPS-C" for SAO_PAULO_WS, and numeric strings for most others.
    ''' Unlisted providers get an empty dictionary.
    ''' </summary>
    Public Shared Function RetornaTipoRPS(ByVal prestador As Enumeradores.Prestadora, ibge As String) As Dictionary(Of String, String)
        ' ibge is never read in this method. The result depends only on prestador and, for AGILI,
        ' on the UtilizaLayoutV100 flag, so a Nothing ibge is harmless here.
        Select Case prestador
            ' SIGEP's keys begin with "R", so a numeric receipt code such as "1" stored for
            ' another provider is not found here.
            Case Enumeradores.Prestadora.SIGEP
                Return New Dictionary(Of String, String) From {
                        {"R1", "R1 - RPS"},
                        {"R2", "R2 - Nota Fiscal Conjugada (Mista)"},
                        {"R3", "R3 - Cupom"}
                     }
            ' Keys contain a hyphen, for example "RPS-M". The match is exact and case-sensitive,
            ' so "RPS M" or "rps-m" finds nothing.
            Case Enumeradores.Prestadora.SAO_PAULO_WS
                Return New Dictionary(Of String, String) From {
                        {"RPS", "RPS - Recibo Provisório de Serviços"},
                        {"RPS-M", "RPS-M - Recibo Provisório de Serviços proveniente de Nota Fiscal Conjugada (Mista)"},
                        {"RPS-C", "RPS-C - Cupom"}
                     }
            ' The only key here is the text "RPS", not a number.
            Case Enumeradores.Prestadora.ATENDE_NET, Enumeradores.Prestadora.DSF, Enumeradores.Prestadora.DSF_NEW,
                 Enumeradores.Prestadora.DSF_XML, Enumeradores.Prestadora.IPM, Enumeradores.Prestadora.IPM_SISTEMAS, Enumeradores.Prestadora.LINHARES
                ' For these seven providers the single value equals its key, so a list control
                ' shows and stores the same string "RPS".
                Return New Dictionary(Of String, String) From {
                        {"RPS", "RPS"}
                     }
            Case Enumeradores.Prestadora.SOFTPLAN
                ' Texts add NFPS or NFPS-F after the code, so the two receipt types are told apart
                ' by code alone.
                Return New Dictionary(Of String, String) From {
                        {"1", "1 - NORMAL (NFPS)"},
                        {"2", "2 - FATURA (NFPS-F)"}
                     }
            ' TRIBUTUS numbers receipt types from "0", while its operation nature uses letters.
            ' The two lists cannot be confused by key.
            Case Enumeradores.Prestadora.TRIBUTUS
                Return New Dictionary(Of String, String) From {
                        {"0", "0 - RPS normal"},
                        {"1", "1 - RPS - M: RPS de Nota Mista/Conjugada"}
                    }
            Case Enumeradores.Prestadora.AGILI
                ' Under V100 the keys are 2, 4 and 5, with no 1 or 3. Otherwise the only key is
                ' "1". A code saved under one layout is not present in the other layout's list.
                If (ServiceNFSe.Integracoes.Agili.UtilizaLayoutV100) Then
                    ' Here RPS is key "2", whereas in the other numeric receipt lists in this
                    ' method that name RPS it is "1", or "0" for TRIBUTUS.
                    Return New Dictionary(Of String, String) From {
                            {"2", "2 - RPS"},
                            {"4", "4 - Nota Fiscal Conjugada (Mista)"},
                            {"5", "5 - Cupom"}
                        }
                Else
                    ' A single key "1" whose text has no code prefix, unlike the V100 entries.
                    Return New Dictionary(Of String, String) From {
                            {"1", "RPS"}
                        }
                End If
            ' These seventeen providers all get the one-entry list with key "1". That list is the
            ' same as AGILI's list outside V100.
            Case Enumeradores.Prestadora.COPLAN, Enumeradores.Prestadora.COPLAN_V203, Enumeradores.Prestadora.CURITIBA, Enumeradores.Prestadora.EL,
                 Enumeradores.Prestadora.GOV_DIGITAL, Enumeradores.Prestadora.JOAO_PESSOA, Enumeradores.Prestadora.LONDRINA, Enumeradores.Prestadora.NEA,
                 Enumeradores.Prestadora.NFSD, Enumeradores.Prestadora.SAATRI, Enumeradores.Prestadora.SEPRORGS, Enumeradores.Prestadora.SIGCORP,
                 Enumeradores.Prestadora.SMARAPD, Enumeradores.Prestadora.SUPERNOVA, Enumeradores.Prestadora.VILAVELHA_WS, Enumeradores.Prestadora.VITORIA_WS, Enumeradores.Prestadora.VITORIA_XML
                ' The value has no code prefix, so text built from it shows "RPS" without a code.
                Return New Dictionary(Of String, String) From {
                            {"1", "RPS"}
                        }
            ' These providers add key 4, Nota Fiscal Série Única. BAUHAUS and CENTI stop at 3.
            Case Enumeradores.Prestadora.ELOTECH, Enumeradores.Prestadora.ELOTECH_WS, Enumeradores.Prestadora.RIO_BRANCO
                ' Values here have no "code - " prefix, unlike most lists in this class, so a code
                ' cannot be recovered from the displayed text.
                Return New Dictionary(Of String, String) From {
                            {"1", "RPS"},
                            {"2", "Nota Fiscal Conjugada (Mista)"},
                            {"3", "Cupom"},
                            {"4", "Nota Fiscal Série Única"}
                        }
            ' Same as the ELOTECH list without key "4". BAUHAUS and CENTI are both in
            ' UtilizaEnvioRPSUnico's array.
            Case Enumeradores.Prestadora.BAUHAUS, Enumeradores.Prestadora.CENTI
                Return New Dictionary(Of String, String) From {
                            {"1", "RPS"},
                            {"2", "Nota Fiscal Conjugada (Mista)"},
                            {"3", "Cupom"}
                        }
            ' All these providers share the Abrasf receipt-type list. A provider missing here and
            ' from the Cases above gets an empty list.
            Case Enumeradores.Prestadora.ABACO, Enumeradores.Prestadora.ABASE, Enumeradores.Prestadora.ACTCON, Enumeradores.Prestadora.ALEGRETE, Enumeradores.Prestadora.AWATAR,
                    Enumeradores.Prestadora.BARUERI, Enumeradores.Prestadora.BETHA, Enumeradores.Prestadora.BHISSDIGITAL, Enumeradores.Prestadora.BH_WS, Enumeradores.Prestadora.CONAM,
                    Enumeradores.Prestadora.CONAM_WS, Enumeradores.Prestadora.D2TI, Enumeradores.Prestadora.DB_SELLER, Enumeradores.Prestadora.DEMMS, Enumeradores.Prestadora.DIGIFRED,
                    Enumeradores.Prestadora.DIRETRIZ_XML, Enumeradores.Prestadora.DMSE, Enumeradores.Prestadora.DSF_ABRASF, Enumeradores.Prestadora.EISSNFE, Enumeradores.Prestadora.EL_ISSONLINE,
                    Enumeradores.Prestadora.EL_NFSE, Enumeradores.Prestadora.EQUIPLANO, Enumeradores.Prestadora.ERECEITA, Enumeradores.Prestadora.ERECHIM, Enumeradores.Prestadora.ETHERIUMTECH,
                    Enumeradores.Prestadora.FINTEL, Enumeradores.Prestadora.FISCO, Enumeradores.Prestadora.FISSLEX, Enumeradores.Prestadora.GEFISCO_WS, Enumeradores.Prestadora.GESTAO_ISS,
                    Enumeradores.Prestadora.GINFES, Enumeradores.Prestadora.GISS, Enumeradores.Prestadora.GNOTA, Enumeradores.Prestadora.GOIANIA, Enumeradores.Prestadora.IIBRASIL,
                    Enumeradores.Prestadora.INFISC_NEW, Enumeradores.Prestadora.INFOGOV, Enumeradores.Prestadora.IPM_SISTEMAS_ABRASF, Enumeradores.Prestadora.ISANETO, Enumeradores.Prestadora.ISSINTEL,
                    Enumeradores.Prestadora.ISSINTEL_WS, Enumeradores.Prestadora.ISSINTEL_XML, Enumeradores.Prestadora.ISSNET, Enumeradores.Prestadora.ISSWEB_WS, Enumeradores.Prestadora.ISS_ELETRONICO,
                    Enumeradores.Prestadora.JANELA_UNICA, Enumeradores.Prestadora.LEXSOM, Enumeradores.Prestadora.LIBRE, Enumeradores.Prestadora.MEMORY, Enumeradores.Prestadora.METROPOLIS_WEB,
                    Enumeradores.Prestadora.MGA, Enumeradores.Prestadora.MODERNA, Enumeradores.Prestadora.MODERNIZACAO_PUBLICA, Enumeradores.Prestadora.PORTAL_FACIL, Enumeradores.Prestadora.PORTAL_TRIBUTARIO,
                    Enumeradores.Prestadora.PORTO_ALEGRE, Enumeradores.Prestadora.PREFEITURA_RAPIDA, Enumeradores.Prestadora.PRONIM, Enumeradores.Prestadora.PRONIM_WS, Enumeradores.Prestadora.PUBLICA,
                    Enumeradores.Prestadora.PUBLICA_XML, Enumeradores.Prestadora.QUATRO_R, Enumeradores.Prestadora.RECIFE, Enumeradores.Prestadora.RESENDE, Enumeradores.Prestadora.RIO_DE_JANEIRO,
                    Enumeradores.Prestadora.RLZ_INFORMATICA, Enumeradores.Prestadora.SALVADOR, Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS, Enumeradores.Prestadora.SAO_PAULO_SP, Enumeradores.Prestadora.SEMFAZ_ONLINE,
                    Enumeradores.Prestadora.SEMUT, Enumeradores.Prestadora.SEMUT_WS, Enumeradores.Prestadora.SIAPNET_WS, Enumeradores.Prestadora.SIAPPA, Enumeradores.Prestadora.SIAPSISTEMAS,
                    Enumeradores.Prestadora.SIAT, Enumeradores.Prestadora.SIGCORP_ABRASF, Enumeradores.Prestadora.SIL_TECNOLOGIA, Enumeradores.Prestadora.SIL_TECNOLOGIA_V204, Enumeradores.Prestadora.SIMPLISS,
                    Enumeradores.Prestadora.SIMPLISS_ABRASF, Enumeradores.Prestadora.SINSOFT, Enumeradores.Prestadora.SINTESE, Enumeradores.Prestadora.SOLUCAO_PUBLICA, Enumeradores.Prestadora.SPEEDGOV,
                    Enumeradores.Prestadora.SYSTEM, Enumeradores.Prestadora.TCHE_INFORMATICA, Enumeradores.Prestadora.TECNOS, Enumeradores.Prestadora.THEMA, Enumeradores.Prestadora.TINUS,
                    Enumeradores.Prestadora.TINUS_XML, Enumeradores.Prestadora.TIPLAN, Enumeradores.Prestadora.UDIGITAL, Enumeradores.Prestadora.VVISS_WS, Enumeradores.Prestadora.WEBFISCO,
                    Enumeradores.Prestadora.WEBISS, Enumeradores.Prestadora.WEBISS_WS, Enumeradores.Prestadora.WEB_GOVERNO, Enumeradores.Prestadora.GISSONLINE
                ' Shared Abrasf receipt-type list.
                Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaTipoRPS()

            ' Providers with operation-nature lists but no Case here, such as GEFISCO,
            ' NFSE_NACIONAL, SIGISS, SIGISSWEB, GOVERNA and DEISS, get this empty dictionary.
            Case Else
                Return New Dictionary(Of String, String)

        End Select
    End Function

    ''' <summary>
    ''' Builds the tax-regime options for the given provider. ibge is only read by the DIGIFRED
    ''' branch, through Select Case, so a Nothing ibge does not throw in this method. Unlisted
    ''' providers get an empty dictionary.
    ''' </summary>
    Public Shared Function RetornarRegimeTributacao(ByVal prestador As Enumeradores.Prestadora, ibge As String) As Dictionary(Of String, String)
        ' Select Case takes the first Case that matches. A provider listed in two Cases only ever
        ' gets the earlier result, so moving a provider to a new list means removing it from the
        ' old Case first.
        Select Case prestador
            ' ELOTECH and ELOTECH_WS share this tax-regime list even though their operation-nature
            ' lists differ. ABASE and MGA, handled separately further down, return the same eight
            ' entries.
            Case Enumeradores.Prestadora.ABASE, Enumeradores.Prestadora.ELOTECH, Enumeradores.Prestadora.ELOTECH_WS
                ' Key "0" (Nenhum) lets a company state no special regime. RIO_BRANCO's copy below
                ' lacks that key, so "0" is not valid there.
                Return New Dictionary(Of String, String) From {
                            {"0", "0 - Nenhum"},
                            {"1", "1 - Microempresa municipal"},
                            {"2", "2 - Estimativa"},
                            {"3", "3 - Sociedade de profissionais"},
                            {"4", "4 - Cooperativa"},
                            {"5", "5 - Microempresário Individual (MEI)"},
                            {"6", "6 - Microempresário e Empresa de Pequeno Porte (ME EPP)"},
                            {"7", "7 - Optante pelo Simples Nacional"}
                        }

            ' Same as the list above without key 0, so Nenhum cannot be chosen for RIO_BRANCO.
            Case Enumeradores.Prestadora.RIO_BRANCO
                ' Keys "1"–"7" carry the same texts as the list above, so any code other than "0"
                ' means the same thing for both.
                Return New Dictionary(Of String, String) From {
                                        {"1", "1 - Microempresa municipal"},
                                        {"2", "2 - Estimativa"},
                                        {"3", "3 - Sociedade de profissionais"},
                                        {"4", "4 - Cooperativa"},
                                        {"5", "5 - Microempresário Individual (MEI)"},
                                        {"6", "6 - Microempresário e Empresa de Pequeno Porte (ME EPP)"},
                                        {"7", "7 - Optante pelo Simples Nacional"}
                                    }
            ' Runs 0–10, and 0 means Tributação Normal, not Nenhum.
            Case Enumeradores.Prestadora.EL_ISSONLINE
                ' EL_ISSONLINE's operation nature is the Abrasf 1.00 list and its receipt type the
                ' Abrasf list. Only its tax regime is specific to it.
                Return New Dictionary(Of String, String) From {
                        {"0", "0 - Tributação Normal"},
                        {"1", "1 - Microempresa Municipal (ME)"},
                        {"2", "2 - Estimativa"},
                        {"3", "3 - Sociedade de Profissionais"},
                        {"4", "4 - Cooperativa"},
                        {"5", "5 - Microempresário Individual (MEI)"},
                        {"6", "6 - Empresa de Pequeno Porte (EPP)"},
                        {"7", "7 - Autônomo"},
                        {"8", "8 - Média Empresa"},
                        {"9", "9 - Grande Empresa"},
                        {"10", "10 - Empresa Individual de Responsabilidade Limitada (EIRELI)"}
                    }
            ' These four providers offer only keys 0 and 3. Any other regime code is absent.
            Case Enumeradores.Prestadora.NFSE_NACIONAL, Enumeradores.Prestadora.RLZ, Enumeradores.Prestadora.CAMPOS_DO_JORDAO, Enumeradores.Prestadora.GIAP
                ' Key "3" is Sociedade Simples here, whereas in the ABASE-style lists "3" is
                ' Sociedade de profissionais. Codes cannot be copied between the two.
                Return New Dictionary(Of String, String) From {
                        {"0", "0 - Nenhum"},
                        {"3", "3 - Sociedade Simples"}
                     }

            ' INFISC and INFISC_XML have no operation-nature or receipt-type Case. INFISC_NEW is a
            ' separate value that gets Abrasf lists in all three methods.
            Case Enumeradores.Prestadora.INFISC, Enumeradores.Prestadora.INFISC_XML
                ' Key "3" is Normal here but Sociedade in several other lists, so codes cannot be
                ' copied between providers.
                Return New Dictionary(Of String, String) From {
                        {"1", "1 - Simples Nacional"},
                        {"2", "2 - SIMEI"},
                        {"3", "3 - Normal"}
                     }
            Case Enumeradores.Prestadora.SEMFAZ_ONLINE
                ' MEI is "6" here, whereas in the ABASE-style lists "5" is MEI and "6" is ME EPP.
                ' A stored regime code changes meaning if a company moves between these providers.
                Return New Dictionary(Of String, String) From {
                            {"1", "1 - Movimento Mensal"},
                            {"2", "2 - Estimativa"},
                            {"3", "3 - Sociedade de Profissionais"},
                            {"4", "4 - Cooperativa"},
                            {"5", "5 - Microempresário e Empresa de Pequeno Porte (ME EPP)"},
                            {"6", "6 - Micro Empreendedor Individual (MEI)"},
                            {"7", "7 - ISSQN Profissionais Autônomos"},
                            {"8", "8 - ISSQN de Sociedade de Profissionais PJ"}
                        }
            ' Only keys 1 and 9 are offered.
            Case Enumeradores.Prestadora.SIAPPA
                ' SIAPPA also appears in the Abrasf Case at the end, but this earlier Case answers
                ' first, so SIAPPA never gets the Abrasf regime list.
                Return New Dictionary(Of String, String) From {
                            {"1", "1 - Faturamento"},
                            {"9", "9 - Nota Fiscal Avulsa"}
                        }
            ' These four share a 0–4 list. ISSNET also returns it for cities outside its array,
            ' through the recursive call further down.
            Case Enumeradores.Prestadora.ALEGRETE, Enumeradores.Prestadora.VVISS_WS,
                 Enumeradores.Prestadora.ISSINTEL, Enumeradores.Prestadora.ISSINTEL_XML
                Return New Dictionary(Of String, String) From {
                                        {"0", "0 - Nenhum"},
                                        {"1", "1 - Microempresa municipal"},
                                        {"2", "2 - Estimativa"},
                                        {"3", "3 - Sociedade de profissionais"},
                                        {"4", "4 - Cooperativa"}
                                    }
            ' ASPEC offers only these four uppercase entries. It has no operation-nature or
            ' receipt-type Case, though it is in UtilizaEnvioRPSUnico's array.
            Case Enumeradores.Prestadora.ASPEC
                ' Key "2" and key "3" split professional partnerships into monthly and yearly
                ' filing, a choice the other lists do not offer.
                Return New Dictionary(Of String, String) From {
                                            {"0", "0 - NORMAL"},
                                            {"1", "1 - MICROEMPRESARIO INDIVIDUAL (MEI)"},
                                            {"2", "2 - SOCIEDADE DE PROFISSIONAIS - MENSAL"},
                                            {"3", "3 - SOCIEDADE DE PROFISSIONAIS - ANUAL"}
                                        }
            Case Enumeradores.Prestadora.BETHA
                ' Layout 2.02 uses the Abrasf regime list. Otherwise only keys 0–4 are offered.
                If (ServiceNFSe.Integracoes.Betha.UtilizaLayout202) Then
                    Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaRegimeTributacaoPadraoAbrasf
                Else
                    ' Same five entries as the ALEGRETE list, so "5" and above are not valid for
                    ' BETHA outside layout 2.02.
                    Return New Dictionary(Of String, String) From {
                                        {"0", "0 - Nenhum"},
                                        {"1", "1 - Microempresa municipal"},
                                        {"2", "2 - Estimativa"},
                                        {"3", "3 - Sociedade de profissionais"},
                                        {"4", "4 - Cooperativa"}
                                    }
                End If
            ' The rates in these texts are display text only. Nothing in this method calculates
            ' with them.
            Case Enumeradores.Prestadora.LINHARES
                ' Five keys, 0–4, and "4" is Simples Nacional. Codes "1" and "2" differ only in
                ' the rate shown in their text.
                Return New Dictionary(Of String, String) From {
                    {"0", "0 - Não-Optante pelo Simples Federal nem Municipal"},
                    {"1", "1 - Optante p/ Simples Federal (Alíquota de 1,0%)"},
                    {"2", "2 - Optante p/ Simples Federal (Alíquota de 0,5%)"},
                    {"3", "3 - Optante p/ Simples Municipal"},
                    {"4", "4 - Optante p/ Simples Nacional"}
                }
            ' DSF regime uses letters A–D and J. DSF operation nature also uses letters, but a
            ' different set with its own meanings.
            Case Enumeradores.Prestadora.DSF, Enumeradores.Prestadora.DSF_NEW, Enumeradores.Prestadora.DSF_XML
                ' Only the letter "C" appears in both DSF lists, with nearly the same meaning. A,
                ' B, D and J exist only here.
                Return New Dictionary(Of String, String) From {
                            {"A", "A - Sem Dedução"},
                            {"B", "B - Com Dedução/Materiais"},
                            {"C", "C - Imune/Isenta de ISSQN"},
                            {"D", "D - Devolução/Simples Remessa"},
                            {"J", "J - Intermediação"}
                        }
            ' Key 4 is absent; the codes jump from 3 to 5.
            Case Enumeradores.Prestadora.DATAPUBLIC, Enumeradores.Prestadora.SIAPNET
                ' DATAPUBLIC and SIAPNET have no Case in the other two methods. SIAPNET_WS is a
                ' separate value that uses the Abrasf lists.
                Return New Dictionary(Of String, String) From {
                            {"1", "1 - Tributável"},
                            {"2", "2 - Exigibilidade Suspensa Decisão Judicial"},
                            {"3", "3 - Exigibilidade Suspensa Processo Admnistrativo"},
                            {"5", "5 - Tributável Simples Nacional"},
                            {"6", "6 - Isento ISS"},
                            {"7", "7 - Não Incidência no Município"},
                            {"8", "8 - Tributável MEI"},
                            {"9", "9 - Imune"}
                        }
            Case Enumeradores.Prestadora.CURITIBA
                ' Only keys "0"–"2". A CURITIBA company with another regime has no code to choose
                ' here.
                Return New Dictionary(Of String, String) From {
                        {"0", "0 - Nenhum"},
                        {"1", "1 - Microempresa municipal"},
                        {"2", "2 - Estimativa"}
                    }
            ' Same keys and texts as the IPM operation-nature list, here offered as ATENDE_NET's
            ' regime.
            Case Enumeradores.Prestadora.ATENDE_NET
                ' Twelve keys, "0"–"11". Code "0" here is Tributada Integralmente, while
                ' ATENDE_NET's operation-nature "0" is Conforme Cadastro do Cliente.
                Return New Dictionary(Of String, String) From {
                        {"0", "0 - Tributada Integralmente"},
                        {"1", "1 - Tributada Integralmente com ISSRF"},
                        {"2", "2 - Tributada Integralmente e sujeita à Substituição Tributária"},
                        {"3", "3 - Tributada com redução na base de cálculo"},
                        {"4", "4 - Tributada com redução da base de cálculo com ISSRF"},
                        {"5", "5 - Tributada com redução da base de cálculo e sujeita a Substituição Tributária"},
                        {"6", "6 - Isenta"},
                        {"7", "7 - Imune"},
                        {"8", "8 - Não Tributada – ISS regime Fixo"},
                        {"9", "9 - Não Tributada – ISS regime Estimativa"},
                        {"10", "10 - Não Tributada – ISS Construção Civil recolhido antecipadamente"},
                        {"11", "11 - Não Tributada"}
                    }
            ' Only keys 3, 5 and 6 are offered.
            Case Enumeradores.Prestadora.LONDRINA
                ' "5" and "6" keep the same meanings as in the ABASE list, so codes stored for
                ' either are read alike.
                Return New Dictionary(Of String, String) From {
                        {"3", "3 - Sociedade de Profissionais"},
                        {"5", "5 - Microempresário Individual (MEI)"},
                        {"6", "6 - Microempresário e Empresa de Pequeno Porte (ME EPP)"}
                     }
            Case Enumeradores.Prestadora.NFSD
                ' Key "1" is Simples Nacional and "2" is Normal here. NFSD gets Abrasf 2.00 for
                ' operation nature and "1" for receipt type.
                Return New Dictionary(Of String, String) From {
                            {"1", "1 - Simples Nacional"},
                            {"2", "2 - Normal"},
                            {"3", "3 - Especial"},
                            {"4", "4 - Estimativa"},
                            {"5", "5 - Sociedade Uniprofissional"},
                            {"6", "6 - Microempresário Individual (MEI)"},
                            {"7", "7 - Profissional Autônomo"}
                        }
            ' Unlike operation nature and single-RPS sending, this list does not depend on the
            ' SimplIss 2.03 layout flag.
            Case Enumeradores.Prestadora.SIMPLISS
                ' There is no key "0". Keys "8"–"12" use an en dash after the number, and "1"–"7"
                ' use a hyphen.
                Return New Dictionary(Of String, String) From {
                            {"1", "1 - Microempresa municipal"},
                            {"2", "2 - Estimativa"},
                            {"3", "3 - Sociedade de profissionais"},
                            {"4", "4 - Cooperativa"},
                            {"5", "5 - Microempresário Individual (MEI)"},
                            {"6", "6 - Microempresário e Empresa de Pequeno Porte (ME EPP)"},
                            {"7", "7 - Tributação por Faturamento (Variável)"},
                            {"8", "8 – Fixo"},
                            {"9", "9 – Isenção"},
                            {"10", "10 – Imune"},
                            {"11", "11 – Exigibilidade suspensa por decisão judicial"},
                            {"12", "12 – Exigibilidade suspensa por procedimento administrativo"}
                        }
            ' Same six texts as GEFISCO's operation-nature list, but keyed by letters instead of
            ' 1–6.
            Case Enumeradores.Prestadora.GEFISCO_WS
                ' Example: Simples Nacional is "S" here and "2" in GEFISCO's operation-nature
                ' list. Letters are uppercase and matched case-sensitively.
                Return New Dictionary(Of String, String) From {
                               {"N", "N - Normal"},
                               {"S", "S - Simples Nacional"},
                               {"I", "I - Isento"},
                               {"R", "R - ISS Retido"},
                               {"P", "P - Pago em Outro Município"},
                               {"T", "T - Substituição Tributária"}
                           }
            ' As with ISSNET's operation nature, only the ten cities get this list; the others get
            ' ALEGRETE's list (keys 0–4).
            Case Enumeradores.Prestadora.ISSNET
                ' Not reverses the Contains result. For example, Cidade "CUIABA" is found, so the
                ' 0–6 list below is returned, while "Cuiabá", or Nothing, is not found and gets
                ' ALEGRETE's list.
                If Not (New String() {"BRASILIA", "MACAPA", "DUQUE DE CAXIAS", "CRUZ ALTA", "ITAUNA", "PRAIA GRANDE", "CUIABA", "APARECIDA DE GOIANIA", "SANTA MARIA", "RIBEIRAO PRETO"}).Contains(Util.Funcoes.dadosEmpresa.Cidade) Then
                    ' The ALEGRETE Case returns directly, so this recursion goes one level deep.
                    ' The ibge passed along is not read there.
                    Return RetornarRegimeTributacao(Enumeradores.Prestadora.ALEGRETE, ibge)
                End If
                ' This list is the ABASE list without "7", so Simples Nacional has no regime code
                ' for these ISSNET cities.
                Return New Dictionary(Of String, String) From {
                           {"0", "0 - Nenhum"},
                           {"1", "1 - Microempresa municipal"},
                           {"2", "2 - Estimativa"},
                           {"3", "3 - Sociedade de profissionais"},
                           {"4", "4 - Cooperativa"},
                           {"5", "5 - Microempresário Individual (MEI)"},
                           {"6", "6 - Microempresário e Empresa de Pequeno Porte (ME EPP)"}
                       }
            ' Starts at 1; there is no Nenhum entry.
            Case Enumeradores.Prestadora.DEISS, Enumeradores.Prestadora.LIBRE
                ' LIBRE also appears in the Abrasf Case at the end, but this earlier Case answers
                ' first, so LIBRE always gets these six entries.
                Return New Dictionary(Of String, String) From {
                           {"1", "1 - Microempresa municipal"},
                           {"2", "2 - Estimativa"},
                           {"3", "3 - Sociedade de profissionais"},
                           {"4", "4 - Cooperativa"},
                           {"5", "5 - Microempresário Individual (MEI)"},
                           {"6", "6 - Microempresário e Empresa de Pequeno Porte (ME EPP)"}
                       }

            ' AGILI also appears in the Abrasf Case at the end, but this Case answers first. Its
            ' Else branch returns that same Abrasf list anyway.
            Case Enumeradores.Prestadora.AGILI
                ' The same UtilizaLayoutV100 flag also picks AGILI's operation-nature and
                ' receipt-type lists, so all three lists follow one layout.
                If (ServiceNFSe.Integracoes.Agili.UtilizaLayoutV100) Then
                    ' Cidade.Equals calls a method on Cidade, so a Nothing city throws
                    ' NullReferenceException here. The array Contains checks elsewhere in this
                    ' class just return False instead. The match is exact and case-sensitive:
                    ' "JUARA" only.
                    If (ServiceNFSe.Util.Funcoes.dadosEmpresa.Cidade.Equals("JUARA")) Then
                        ' JUARA's list is the one below without key 7. Neither list has keys 0 or
                        ' 3, and "1" means Nenhum here, not a microenterprise as in the
                        ' Abrasf-style lists.
                        Return New Dictionary(Of String, String) From {
                                {"1", "1 - Nenhum"},
                                {"2", "2 - Estimativa"},
                                {"4", "4 - Cooperativa"},
                                {"5", "5 - Microempresário Individual (MEI)"},
                                {"6", "6 - Microempresário e Empresa de Pequeno Porte (ME EPP)"}
                            }
                    Else
                        ' Keys "1", "2", "4", "5", "6" and "7". Only "7", MEI optante pelo SIMEI,
                        ' is missing from JUARA's list.
                        Return New Dictionary(Of String, String) From {
                                {"1", "1 - Nenhum"},
                                {"2", "2 - Estimativa"},
                                {"4", "4 - Cooperativa"},
                                {"5", "5 - Microempresário Individual (MEI)"},
                                {"6", "6 - Microempresário e Empresa de Pequeno Porte (ME EPP)"},
                                {"7", "7 - Microempresário individual (MEI) optante pelo SIMEI"}
                            }
                    End If
                Else
                    ' Outside V100 AGILI gets the same Abrasf regime list as the providers in the
                    ' last Case, with no city check, so a Nothing Cidade does not throw on this
                    ' path.
                    Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaRegimeTributacaoPadraoAbrasf
                End If
            Case Enumeradores.Prestadora.D2TI
                ' Three regime codes describing how the tax is collected. They do not line up with
                ' D2TI's operation-nature codes "1"–"9".
                Return New Dictionary(Of String, String) From {
                          {"1", "1 - PRÓPRIO"},
                          {"2", "2 - RETIDO"},
                          {"3", "3 - ISENTO DE RECOLHIMENTO"}
                      }
            ' Only exact ibge "4310009" adds keys 7 (Lucro Real) and 8 (Lucro Presumido). Every
            ' other value, including Nothing, gets the Abrasf regime list.
            Case Enumeradores.Prestadora.DIGIFRED
                ' ibge here is compared against a single literal. Padding or a different format
                ' falls to Case Else, just as a wrong city would.
                Select Case ibge
                    Case "4310009"
                        Return New Dictionary(Of String, String) From {
                                {"0", "0 - Nenhum"},
                                {"1", "1 - Microempresa municipal"},
                                {"2", "2 - Estimativa"},
                                {"3", "3 - Sociedade de profissionais"},
                                {"4", "4 - Cooperativa"},
                                {"5", "5 - Microempresário Individual (MEI)"},
                                {"6", "6 - Microempresário e Empresa de Pequeno Porte (ME EPP)"},
                                {"7", "7 - Lucro Real"},
                                {"8", "8 - Lucro Presumido"}
                            }
                    Case Else
                        ' Any other ibge, including Nothing, gets the Abrasf regime list.
                        Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaRegimeTributacaoPadraoAbrasf
                End Select
            Case Enumeradores.Prestadora.SIGISSWEB
                ' "C" here is Simples Nacional Caixa, while "C" in SIGISS's operation-nature list
                ' is Cancelada. The two providers' letters are unrelated.
                Return New Dictionary(Of String, String) From {
                        {"C", "C - Simples Nacional Caixa"},
                        {"S", "S - Simples Nacional"},
                        {"V", "V - Variável"},
                        {"M", "M - M.E.I."},
                        {"L", "L - Especial"}
                     }
            ' Key 4 is absent, and key 2 marks a cancelled or lost invoice.
            Case Enumeradores.Prestadora.ACESSOR_PUBLICO
                ' Keys "1"–"9" without "4". Key "9" combines Simples Nacional with fixed ISS,
                ' which keys "5" and "8" express separately.
                Return New Dictionary(Of String, String) From {
                        {"1", "1 - Normal"},
                        {"2", "2 - Cancelada/Extraviada"},
                        {"3", "3 - Isenta/Imune"},
                        {"5", "5 - Simples Nacional"},
                        {"6", "6 - Não-tributável"},
                        {"7", "7 - MEI"},
                        {"8", "8 - ISS Fixo"},
                        {"9", "9 - Simples Nacional - ISS Fixo"}
                     }
            ' Same entries as the ABASE/ELOTECH list.
            Case Enumeradores.Prestadora.MGA
                ' MGA has its own Case here and is not in the Abrasf Case at the end. Editing the
                ' ABASE list above does not change MGA's result.
                Return New Dictionary(Of String, String) From {
                        {"0", "0 - Nenhum"},
                        {"1", "1 - Microempresa municipal"},
                        {"2", "2 - Estimativa"},
                        {"3", "3 - Sociedade de profissionais"},
                        {"4", "4 - Cooperativa"},
                        {"5", "5 - Microempresário Individual (MEI)"},
                        {"6", "6 - Microempresário e Empresa de Pequeno Porte (ME EPP)"},
                        {"7", "7 - Optante pelo Simples Nacional"}
                     }
            ' Keys 7 and 10 are absent.
            Case Enumeradores.Prestadora.MODERNIZACAO_PUBLICA
                ' Twelve entries. Keys "8"–"13" add company types, such as Sociedade Limitada,
                ' that the ABASE list does not offer.
                Return New Dictionary(Of String, String) From {
                        {"0", "0 - Nenhum"},
                        {"1", "1 - Microempresa municipal"},
                        {"2", "2 - Estimativa"},
                        {"3", "3 - Sociedade de profissionais"},
                        {"4", "4 - Cooperativa"},
                        {"5", "5 - Microempresário Individual (MEI)"},
                        {"6", "6 - Microempresário e Empresa de Pequeno Porte (ME EPP)"},
                        {"8", "8 - Sociedade Limitada"},
                        {"9", "9 - Sociedade anônima"},
                        {"11", "11 - Empresa Individual de Resp. Limitada (EIRELI)"},
                        {"12", "12 - Empresa de Pequeno Porte (EPP)"},
                        {"13", "13 - Microempresário"}
                     }
            ' These two-digit keys differ in meaning from GOVERNA's operation-nature keys: "02" is
            ' Cancelado here but Recolhimento Antecipado there. Read a key against the method that
            ' produced it.
            Case Enumeradores.Prestadora.GOVERNA
                ' Nine entries with gaps at "01", "05", "06" and "10". A lookup of "01" finds
                ' nothing here, although "01" is valid in GOVERNA's operation-nature list.
                Return New Dictionary(Of String, String) From {
                        {"00", "00 - Movimento"},
                        {"02", "02 - Cancelado"},
                        {"03", "03 - Isento"},
                        {"04", "04 - Imune"},
                        {"07", "07 - Não Incidência"},
                        {"08", "08 - Estimativa"},
                        {"09", "09 - Soc. Liberal"},
                        {"11", "11 - Simples Nacional"},
                        {"12", "12 - M.E.I"}
                     }
            ' This list belongs to PADRAO_NFSE_NACIONAL. NFSE_NACIONAL is a separate enum value
            ' that uses the two-entry list above.
            Case Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL
                ' Keys "0"–"6". "3" is Microempresa Municipal here, unlike the ABASE-style lists
                ' where "1" has that meaning.
                Return New Dictionary(Of String, String) From {
                        {"0", "0 - Nenhum"},
                        {"1", "1 - Ato Cooperado (Cooperativa)"},
                        {"2", "2 - Estimativa"},
                        {"3", "3 - Microempresa Municipal"},
                        {"4", "4 - Notário ou Registrador"},
                        {"5", "5 - Profissional Autônomo"},
                        {"6", "6 - Sociedade de Profissionais"}
                    }
            ' Outside version 2.03 this returns an empty list, the same result an unsupported
            ' provider gets, so callers cannot tell the two apart.
            Case Enumeradores.Prestadora.SIL_TECNOLOGIA
                ' SIL_TECNOLOGIA_V204 is in the Abrasf Case below and does not read this flag, so
                ' it always gets the Abrasf regime list.
                If (ServiceNFSe.Integracoes.SilTecnologia.UtilizaVersao203) Then
                    Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaRegimeTributacaoPadraoAbrasf
                Else
                    Return New Dictionary(Of String, String)
                End If
            ' Providers sharing the Abrasf tax-regime list. Entries already matched by an earlier
            ' Case in this method never reach this one.
            Case Enumeradores.Prestadora.THEMA, Enumeradores.Prestadora.PUBLICA, Enumeradores.Prestadora.PUBLICA_XML, Enumeradores.Prestadora.ABACO,
                    Enumeradores.Prestadora.BHISSDIGITAL, Enumeradores.Prestadora.DEMMS, Enumeradores.Prestadora.EQUIPLANO, Enumeradores.Prestadora.GINFES,
                    Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS, Enumeradores.Prestadora.GNOTA, Enumeradores.Prestadora.GISS, Enumeradores.Prestadora.DMSE,
                    Enumeradores.Prestadora.SEMUT, Enumeradores.Prestadora.SAO_PAULO_SP, Enumeradores.Prestadora.MEMORY, Enumeradores.Prestadora.BARUERI,
                    Enumeradores.Prestadora.PRONIM_WS, Enumeradores.Prestadora.RESENDE, Enumeradores.Prestadora.ISS_ELETRONICO, Enumeradores.Prestadora.PORTAL_FACIL,
                    Enumeradores.Prestadora.RIO_DE_JANEIRO, Enumeradores.Prestadora.SALVADOR, Enumeradores.Prestadora.DB_SELLER, Enumeradores.Prestadora.LEXSOM,
                    Enumeradores.Prestadora.WEB_GOVERNO, Enumeradores.Prestadora.ACTCON, Enumeradores.Prestadora.DIRETRIZ_XML, Enumeradores.Prestadora.PORTO_ALEGRE,
                    Enumeradores.Prestadora.TIPLAN, Enumeradores.Prestadora.BH_WS, Enumeradores.Prestadora.WEBFISCO, Enumeradores.Prestadora.QUATRO_R,
                    Enumeradores.Prestadora.SPEEDGOV, Enumeradores.Prestadora.TINUS, Enumeradores.Prestadora.SEMUT_WS, Enumeradores.Prestadora.TINUS_XML,
                    Enumeradores.Prestadora.RECIFE, Enumeradores.Prestadora.EISSNFE, Enumeradores.Prestadora.CONAM, Enumeradores.Prestadora.CONAM_WS,
                    Enumeradores.Prestadora.SIAPPA, Enumeradores.Prestadora.FISSLEX, Enumeradores.Prestadora.METROPOLIS_WEB, Enumeradores.Prestadora.MODERNA,
                    Enumeradores.Prestadora.TECNOS, Enumeradores.Prestadora.COPLAN, Enumeradores.Prestadora.COPLAN_V203, Enumeradores.Prestadora.SAATRI, Enumeradores.Prestadora.AGILI,
                    Enumeradores.Prestadora.ISSWEB_WS, Enumeradores.Prestadora.EL, Enumeradores.Prestadora.SMARAPD, Enumeradores.Prestadora.VITORIA_WS,
                    Enumeradores.Prestadora.NEA, Enumeradores.Prestadora.VITORIA_XML, Enumeradores.Prestadora.JOAO_PESSOA, Enumeradores.Prestadora.GOV_DIGITAL,
                    Enumeradores.Prestadora.SEPRORGS, Enumeradores.Prestadora.VILAVELHA_WS, Enumeradores.Prestadora.SUPERNOVA, Enumeradores.Prestadora.SIAPSISTEMAS,
                    Enumeradores.Prestadora.PRONIM, Enumeradores.Prestadora.WEBISS, Enumeradores.Prestadora.WEBISS_WS, Enumeradores.Prestadora.SAO_PAULO_WS,
                    Enumeradores.Prestadora.ERECHIM, Enumeradores.Prestadora.SYSTEM, Enumeradores.Prestadora.GOIANIA, Enumeradores.Prestadora.RLZ_INFORMATICA,
                    Enumeradores.Prestadora.SIAPNET_WS, Enumeradores.Prestadora.INFISC_NEW, Enumeradores.Prestadora.SIGCORP_ABRASF, Enumeradores.Prestadora.ETHERIUMTECH,
                    Enumeradores.Prestadora.ISSINTEL_WS, Enumeradores.Prestadora.INFOGOV, Enumeradores.Prestadora.ERECEITA, Enumeradores.Prestadora.DSF_ABRASF, Enumeradores.Prestadora.FINTEL, Enumeradores.Prestadora.SOLUCAO_PUBLICA, Enumeradores.Prestadora.JANELA_UNICA,
                    Enumeradores.Prestadora.SINSOFT, Enumeradores.Prestadora.ISANETO, Enumeradores.Prestadora.SIMPLISS_ABRASF, Enumeradores.Prestadora.PORTAL_TRIBUTARIO,
                    Enumeradores.Prestadora.FISCO, Enumeradores.Prestadora.EL_NFSE, Enumeradores.Prestadora.SINTESE, Enumeradores.Prestadora.SIL_TECNOLOGIA_V204, Enumeradores.Prestadora.IPM_SISTEMAS_ABRASF, Enumeradores.Prestadora.CENTI, Enumeradores.Prestadora.LIBRE, Enumeradores.Prestadora.GESTAO_ISS, Enumeradores.Prestadora.UDIGITAL, Enumeradores.Prestadora.TCHE_INFORMATICA, Enumeradores.Prestadora.GISSONLINE
                Return ServiceNFSe.Integracoes.PadraoAbrasf.ListaRegimeTributacaoPadraoAbrasf

            Case Else
                ' Providers with operation-nature lists but no Case here, such as SIGEP, GEFISCO,
                ' IPM, SOFTPLAN, TRIBUTUS and SIAT, get this empty dictionary.
                Return New Dictionary(Of String, String)

        End Select
    End Function

    ''' <summary>
    ''' True when the provider is in the fixed array below, or is SIMPLISS with the 2.03 layout
    ''' active. SIMPLISS on any other layout, and SIMPLISS_ABRASF, return False. Adding a provider
    ''' to single-RPS sending only needs an entry in the array.
    ''' </summary>
    Public Shared Function UtilizaEnvioRPSUnico(prestadoraAtual As Enumeradores.Prestadora) As Boolean

        ' The array is rebuilt on each call and compared by enum value. OrElse evaluates
        ' UtilizaLayoutV203 only when the provider is not in the array. AndAlso reads it only for
        ' SIMPLISS, so other providers never touch the SimplIss layout setting.
        Return New Enumeradores.Prestadora() {
                Enumeradores.Prestadora.SIGCORP,
                Enumeradores.Prestadora.EISSNFE,
                Enumeradores.Prestadora.IIBRASIL,
                Enumeradores.Prestadora.IPM,
                Enumeradores.Prestadora.BELSAVIK_INFORMATICA,
                Enumeradores.Prestadora.IPM_SISTEMAS,
                Enumeradores.Prestadora.GEMMAP,
                Enumeradores.Prestadora.BAUHAUS,
                Enumeradores.Prestadora.SINSOFT,
                Enumeradores.Prestadora.LENCOIS_PAULISTA,
                Enumeradores.Prestadora.CENTI,
                Enumeradores.Prestadora.ASPEC,
                Enumeradores.Prestadora.MEGASOFT,
                Enumeradores.Prestadora.E_NOTAFISCAL_WS,
                Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL,
                Enumeradores.Prestadora.SIG_ISS_WEB_WS,
                Enumeradores.Prestadora.BARUERI_WS
            }.Contains(prestadoraAtual) OrElse
                (prestadoraAtual.Equals(Enumeradores.Prestadora.SIMPLISS) AndAlso ServiceNFSe.Integracoes.SimplIss.UtilizaLayoutV203)

    End Function
End Class
