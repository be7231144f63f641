' Fills a ComboBox with the labels of the NFS-e routines this form offers for the provider held in
' vPrestadora, such as sending a batch, querying, cancelling, substituting, exporting files or
' importing return files. One long If/ElseIf chain picks a fixed list of labels for each provider
' value. Some branches narrow the list further by the city name or IBGE code in dadosEmpresa, or
' by a Boolean returned from an Integracoes helper. The chosen labels are wrapped in
' ClassItemDoCbx entries whose code is the label's one-based position, and those entries are bound
' as the combo's data source. vPrestadora and dadosEmpresa must already be filled when the method
' runs, and only the first matching branch is used.
Imports System
Imports System.Collections.Generic
Imports System.Collections
Imports System.Linq
Imports System.Net.Mail
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Windows.Forms
Imports System.Xml

Imports Microsoft.VisualBasic
Imports BetterEditBox
Imports Inside.Lib.ComboBox
Imports Inside.Service.Arquivos

Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraReports.Parameters

Imports Newtonsoft.Json.Linq
Imports ServiceNFSe.Forms.FrmPrincipal
Imports DevExpress.XtraPrinting
Imports DevExpress.Data
Imports System.Security.Cryptography
Imports MessagingToolkit.QRCode.Codec
Imports Inside.Integradocs
Imports DevExpress.Drawing
Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports NFe.Utils
Imports System.Data.SqlClient
Imports ServiceNFSe.DTO.ABRASF
Imports ServiceNFSe.Util

Namespace Forms

    Partial Public Class FrmPrincipal
        Inherits Form

        ''' <summary>
        ''' Gets the target combo from the caller, so any ComboBox can be filled by the same logic;
        ''' apart from that control, the choice rests only on vPrestadora, dadosEmpresa and the
        ''' Integracoes helpers. The combo ends up bound to a new ArrayList, or is left untouched
        ''' when no label is chosen.
        ''' </summary>
        Public Sub CarregarComboBox(ByVal combo As ComboBox)

            ' Collects the ClassItemDoCbx entries that become the DataSource. It is created fresh
            ' on each call, so binding it replaces whatever list the combo showed before instead
            ' of adding to it.
            Dim listaItens As New ArrayList
            ' Starts as an empty list rather than Nothing, so the numbering loop and the Count
            ' check below still work when no branch matches, for example a provider value not
            ' listed here, or ASPEC in any city but its one named case.
            Dim listaTipoRotinas As New List(Of String)

            If vPrestadora = Enumeradores.Prestadora.COPLAN OrElse vPrestadora = Enumeradores.Prestadora.EQUIPLANO OrElse vPrestadora = Enumeradores.Prestadora.RESENDE OrElse
               vPrestadora = Enumeradores.Prestadora.RIO_DE_JANEIRO OrElse vPrestadora = Enumeradores.Prestadora.VITORIA_WS OrElse vPrestadora = Enumeradores.Prestadora.WEB_GOVERNO OrElse
               vPrestadora = Enumeradores.Prestadora.GOV_DIGITAL OrElse vPrestadora = Enumeradores.Prestadora.SEPRORGS OrElse vPrestadora = Enumeradores.Prestadora.SEMUT_WS OrElse
               vPrestadora = Enumeradores.Prestadora.SMARAPD OrElse vPrestadora = Enumeradores.Prestadora.RECIFE OrElse
               vPrestadora = Enumeradores.Prestadora.SIGCORP_ABRASF OrElse vPrestadora = Enumeradores.Prestadora.ETHERIUMTECH Then

                ' First group: five routines that include the plain NFS-e query but no
                ' substitution. The array order fixes the codes: Enviar "1", Consultar Lote "2",
                ' Consultar NFS-e por Rps "3", Consultar NFS-e "4", Cancelar "5". Any provider
                ' added to this condition gets exactly these codes.
                listaTipoRotinas = {"Enviar Lote Rps", "Consultar Lote Rps", "Consultar NFS-e por Rps", "Consultar NFS-e", "Cancelar NFS-e"}.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.INFISC OrElse vPrestadora = Enumeradores.Prestadora.INFISC_NEW OrElse vPrestadora = Enumeradores.Prestadora.NFSD OrElse
               vPrestadora = Enumeradores.Prestadora.MODERNIZACAO_PUBLICA OrElse vPrestadora = Enumeradores.Prestadora.NFSD OrElse vPrestadora = Enumeradores.Prestadora.METROPOLIS_WEB OrElse
               vPrestadora = Enumeradores.Prestadora.SIAPNET_WS OrElse vPrestadora = Enumeradores.Prestadora.INFOGOV OrElse vPrestadora = Enumeradores.Prestadora.TINUS OrElse
               vPrestadora = Enumeradores.Prestadora.INFISC_NEW OrElse vPrestadora = Enumeradores.Prestadora.NEA OrElse vPrestadora = Enumeradores.Prestadora.VILAVELHA_WS OrElse
               vPrestadora = Enumeradores.Prestadora.MEMORY OrElse vPrestadora = Enumeradores.Prestadora.SINSOFT OrElse vPrestadora = Enumeradores.Prestadora.ISANETO OrElse
               vPrestadora = Enumeradores.Prestadora.PORTAL_TRIBUTARIO OrElse vPrestadora = Enumeradores.Prestadora.FISCO OrElse vPrestadora = Enumeradores.Prestadora.SINTESE OrElse
               vPrestadora = Enumeradores.Prestadora.EL OrElse vPrestadora = Enumeradores.Prestadora.EL_NFSE OrElse vPrestadora = Enumeradores.Prestadora.GESTAO_ISS OrElse
               vPrestadora = Enumeradores.Prestadora.PRIMAX Then

                ' Second group: Substituir NFS-e takes the place of the plain NFS-e query, so
                ' Cancelar becomes "4" here but is "5" in the first group. Codes follow position
                ' in the list, not the routine, so the same label can carry different codes from
                ' one provider to another.
                listaTipoRotinas = {"Enviar Lote Rps", "Consultar Lote Rps", "Consultar NFS-e por Rps", "Cancelar NFS-e", "Substituir NFS-e"}.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.GISSONLINE Then
                ' GISSONLINE gets four entries, with no substitution and no plain NFS-e query;
                ' Cancelar is "4".
                listaTipoRotinas = {"Enviar Lote Rps", "Consultar Lote Rps", "Consultar NFS-e por Rps", "Cancelar NFS-e"}.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.TCHE_INFORMATICA Then
                ' TCHE_INFORMATICA has its own branch but receives the same four entries, in the
                ' same order, as GISSONLINE.
                listaTipoRotinas = {"Enviar Lote Rps", "Consultar Lote Rps", "Consultar NFS-e por Rps", "Cancelar NFS-e"}.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.SIL_TECNOLOGIA_V204 Then
                ' For SIL_TECNOLOGIA_V204 the IBGE code in dadosEmpresa decides the list.
                ' String.Equals is an ordinal, case-sensitive match, and IBGE must not be Nothing
                ' here, because calling Equals on Nothing raises NullReferenceException.
                If dadosEmpresa.IBGE.Equals("3516200") Then
                    ' The matching IBGE code gets the four standard entries, with no Substituir.
                    listaTipoRotinas = {"Enviar Lote Rps", "Consultar Lote Rps", "Consultar NFS-e por Rps", "Cancelar NFS-e"}.ToList()
                Else
                    ' Any other IBGE code also gets Substituir NFS-e as its fifth entry, code "5".
                    listaTipoRotinas = {"Enviar Lote Rps", "Consultar Lote Rps", "Consultar NFS-e por Rps", "Cancelar NFS-e", "Substituir NFS-e"}.ToList()
                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.UDIGITAL Then
                ' UDIGITAL combines the first two groups into six entries: both NFS-e queries,
                ' Cancelar "5" and Substituir "6".
                listaTipoRotinas = {"Enviar Lote Rps", "Consultar Lote Rps", "Consultar NFS-e por Rps", "Consultar NFS-e", "Cancelar NFS-e", "Substituir NFS-e"}.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.BETHA Then
                ' BETHA narrows the list by the city name in dadosEmpresa. Each Case compares
                ' against the literal names written here, so a city stored with a different
                ' spelling falls through to Case Else.
                Select Case dadosEmpresa.Cidade
                    Case "DOURADOS", "PRIMAVERA DO LESTE"
                        ' These two cities get only the send routine and the two queries; no
                        ' Cancelar entry is offered.
                        listaTipoRotinas = {"Enviar Lote Rps", "Consultar Lote Rps", "Consultar NFS-e por Rps"}.ToList()
                    Case Else
                        ' Every other BETHA city also gets Cancelar NFS-e as code "4".
                        listaTipoRotinas = {"Enviar Lote Rps", "Consultar Lote Rps", "Consultar NFS-e por Rps", "Cancelar NFS-e"}.ToList()
                End Select

            ElseIf vPrestadora = Enumeradores.Prestadora.RLZ_INFORMATICA Then
                ' RLZ_INFORMATICA picks its list by city name, with one exception case and a
                ' default.
                Select Case dadosEmpresa.Cidade
                    Case "VOTUPORANGA"
                        ' VOTUPORANGA lists Consultar NFS-e before Consultar NFS-e por Rps. That
                        ' makes the plain query "3" and the per-RPS query "4", the reverse of
                        ' their positions elsewhere. No cancel entry is offered.
                        listaTipoRotinas = {"Enviar Lote Rps", "Consultar Lote Rps", "Consultar NFS-e", "Consultar NFS-e por Rps"}.ToList()
                    Case Else
                        ' All other RLZ_INFORMATICA cities get the standard four entries, with
                        ' Cancelar as "4".
                        listaTipoRotinas = {"Enviar Lote Rps", "Consultar Lote Rps", "Consultar NFS-e por Rps", "Cancelar NFS-e"}.ToList()
                End Select

            ElseIf vPrestadora = Enumeradores.Prestadora.PUBLICA Then
                ' PUBLICA adds a batch-status query only for the city named in the first Case.
                Select Case dadosEmpresa.Cidade
                    Case "MAFRA"
                        ' Putting Consultar Situação do Lote Rps second shifts every later code by
                        ' one: Consultar Lote becomes "3", the per-RPS query "4" and Cancelar "5".
                        listaTipoRotinas = {"Enviar Lote Rps",
                                            "Consultar Situação do Lote Rps",
                                            "Consultar Lote Rps",
                                            "Consultar NFS-e por Rps",
                                            "Cancelar NFS-e"}.ToList()
                    Case Else
                        ' Other PUBLICA cities leave out the status query, so Cancelar drops back
                        ' to "4".
                        listaTipoRotinas = {"Enviar Lote Rps",
                                            "Consultar Lote Rps",
                                            "Consultar NFS-e por Rps",
                                            "Cancelar NFS-e"}.ToList()
                End Select

            ElseIf vPrestadora = Enumeradores.Prestadora.SPEEDGOV Then
                ' Both SPEEDGOV lists include the batch-status query as "2", and neither offers
                ' Cancelar NFS-e.
                Select Case dadosEmpresa.Cidade
                    Case "SOBRAL"
                        ' SOBRAL stops after the per-RPS query, four entries in all.
                        listaTipoRotinas = {"Enviar Lote Rps",
                                            "Consultar Situação do Lote Rps",
                                            "Consultar Lote Rps",
                                            "Consultar NFS-e por Rps"
                                           }.ToList()
                    Case Else
                        ' Every other SPEEDGOV city also gets Consultar NFS-e as code "5".
                        listaTipoRotinas = {"Enviar Lote Rps",
                                            "Consultar Situação do Lote Rps",
                                            "Consultar Lote Rps",
                                            "Consultar NFS-e por Rps",
                                            "Consultar NFS-e"
                                           }.ToList()
                End Select

            ElseIf vPrestadora = Enumeradores.Prestadora.ELOTECH_WS Then
                ' For ELOTECH_WS the Boolean from Integracoes.ElotechWs.PermiteSubstituicao only
                ' decides whether Substituir NFS-e is added at the end. The first five entries,
                ' and their codes, are the same either way.
                If Integracoes.ElotechWs.PermiteSubstituicao() Then
                    ' True: six entries, with Substituir as "6".
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Consultar NFS-e",
                                        "Cancelar NFS-e",
                                        "Substituir NFS-e"
                                       }.ToList()
                Else
                    ' False: the same five entries without substitution.
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Consultar NFS-e",
                                        "Cancelar NFS-e"
                                       }.ToList()
                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.RIO_BRANCO Then
                ' RIO_BRANCO gets the same six entries as UDIGITAL, with Cancelar "5" and
                ' Substituir "6".
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e por Rps",
                                    "Consultar NFS-e",
                                    "Cancelar NFS-e",
                                    "Substituir NFS-e"
                                   }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.BARUERI_WS Then
                ' BARUERI_WS offers only three entries, send, batch status and batch query, with
                ' no per-RPS query and no cancel.
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Situação do Lote Rps",
                                    "Consultar Lote Rps"
                                   }.ToList()


            ElseIf vPrestadora = Enumeradores.Prestadora.PORTAL_FACIL Then
                ' PORTAL_FACIL gets the five entries of the first group, with Consultar NFS-e "4"
                ' and Cancelar "5".
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e por Rps",
                                    "Consultar NFS-e",
                                    "Cancelar NFS-e"
                                   }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.SIMPLISS AndAlso Integracoes.SimplIss.UtilizaLayoutV203() Then
                ' This branch has to stay above the general SIMPLISS branch. ElseIf stops at the
                ' first true condition, so a SIMPLISS provider on the V203 layout ends here, and
                ' only when UtilizaLayoutV203 returns False does SIMPLISS reach the next branch.
                ' AndAlso means the helper is called only when the provider is SIMPLISS.
                listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Cancelar NFS-e"
                                        }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.SIMPLISS OrElse vPrestadora = Enumeradores.Prestadora.CURITIBA Then
                ' SIMPLISS without the V203 layout, and CURITIBA, put the batch-status query
                ' second, so Cancelar ends up as "5".
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Situação do Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e por Rps",
                                    "Cancelar NFS-e"
                                   }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.SAO_PAULO_WS Then
                ' SAO_PAULO_WS adds an import of a return file (.xml/.txt) after the five
                ' first-group routines, as code "6".
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e por Rps",
                                    "Consultar NFS-e",
                                    "Cancelar NFS-e",
                                    "Importar Arquivo de Retorno (.xml/.txt)"
                                   }.ToList()
            ElseIf vPrestadora = Enumeradores.Prestadora.QUATRO_R Then
                ' QUATRO_R checks the city with String.Equals, which is exact and case-sensitive;
                ' Cidade must not be Nothing here, or the call raises NullReferenceException.
                If dadosEmpresa.Cidade.Equals("ANDRADINA") Then
                    ' ANDRADINA gets four entries, with no cancel.
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Consultar NFS-e"
                                       }.ToList()
                Else
                    ' Other QUATRO_R cities also get Cancelar NFS-e as "5".
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Consultar NFS-e",
                                        "Cancelar NFS-e"
                                       }.ToList()
                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.DSF OrElse vPrestadora = Enumeradores.Prestadora.DSF_NEW Then

                ' DSF and DSF_NEW both end their list with Consultar Sequencial RPS, and its code
                ' depends on whether Cancelar comes before it.
                Select Case dadosEmpresa.Cidade
                    Case "SAO LUIS", "NOVA IGUACU"
                        ' For these two cities there is no Cancelar, so Consultar Sequencial RPS
                        ' is code "5".
                        listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Consultar NFS-e",
                                        "Consultar Sequencial RPS"
                                       }.ToList()

                    Case Else
                        ' Other cities get Cancelar as "5", which pushes Consultar Sequencial RPS
                        ' to "6". The same label carries a different code under the same provider.
                        listaTipoRotinas = {"Enviar Lote Rps",
                                       "Consultar Lote Rps",
                                       "Consultar NFS-e por Rps",
                                       "Consultar NFS-e",
                                       "Cancelar NFS-e",
                                       "Consultar Sequencial RPS"
                                      }.ToList()
                End Select
            ElseIf vPrestadora = Enumeradores.Prestadora.ABASE Then

                ' ABASE chooses by the IBGE code text rather than the city name.
                Select Case dadosEmpresa.IBGE
                    Case "4318903"
                        ' The matching code gets only the four standard entries.
                        listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Cancelar NFS-e"
                                       }.ToList()

                    Case Else
                        ' Other ABASE codes add three extra routines: Consultar Contribuinte "5",
                        ' Consultar Protocolo "6" and Testar Assinatura "7".
                        listaTipoRotinas = {"Enviar Lote Rps",
                                       "Consultar Lote Rps",
                                       "Consultar NFS-e por Rps",
                                       "Cancelar NFS-e",
                                       "Consultar Contribuinte",
                                       "Consultar Protocolo",
                                       "Testar Assinatura"
                                      }.ToList()
                End Select
            ElseIf vPrestadora = Enumeradores.Prestadora.ISSNET Then
                ' ISSNET splits on city: the seven named cities substitute directly, while the
                ' rest import a substitution XML instead.
                Select Case dadosEmpresa.Cidade
                    Case "BRASILIA", "MACAPA", "DUQUE DE CAXIAS", "CRUZ ALTA", "ITAUNA", "PRAIA GRANDE", "CUIABA"
                        ' For the named cities Substituir NFS-e is the fifth entry, code "5".
                        listaTipoRotinas = {"Enviar Lote Rps",
                                       "Consultar Lote Rps",
                                       "Consultar NFS-e por Rps",
                                       "Cancelar NFS-e",
                                       "Substituir NFS-e"
                                      }.ToList()
                    Case Else
                        ' Here the fifth entry is Importar XML de Substituição, so code "5" stands
                        ' for a different routine depending on the city.
                        listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e por Rps",
                                    "Cancelar NFS-e",
                                    "Importar XML de Substituição"
                                   }.ToList()
                End Select
            ElseIf vPrestadora = Enumeradores.Prestadora.PORTO_ALEGRE OrElse vPrestadora = Enumeradores.Prestadora.GNOTA OrElse vPrestadora = Enumeradores.Prestadora.BH_WS Then

                ' PORTO_ALEGRE, GNOTA and BH_WS share ISSNET's default list, with the
                ' substitution-XML import as "5".
                listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Cancelar NFS-e",
                                        "Importar XML de Substituição"
                                       }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.PRONIM_WS Then
                ' PRONIM_WS tests CEREJEIRAS first and then PORTO FELIZ, using exact,
                ' case-sensitive Equals; Cidade must not be Nothing for these calls.
                If dadosEmpresa.Cidade.Equals("CEREJEIRAS") Then
                    ' CEREJEIRAS offers direct substitution as "5" after Cancelar.
                    listaTipoRotinas = {"Enviar Lote Rps",
                                       "Consultar Lote Rps",
                                       "Consultar NFS-e por Rps",
                                       "Cancelar NFS-e",
                                       "Substituir NFS-e"
                                      }.ToList()

                ElseIf dadosEmpresa.Cidade.Equals("PORTO FELIZ") Then
                    ' PORTO FELIZ has no Cancelar, so Substituir NFS-e moves up to code "4".
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Substituir NFS-e"
                                       }.ToList()
                Else
                    ' Other PRONIM_WS cities import a substitution XML as "5" instead of
                    ' substituting directly.
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Cancelar NFS-e",
                                        "Importar XML de Substituição"
                                       }.ToList()

                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.GINFES Then

                ' GINFES tests the city first, so for DIADEMA and UMUARAMA
                ' Integracoes.Ginfes.CancelamentoAdministrativo is never called. Contains on the
                ' array uses default string equality, so the stored name must match exactly.
                If {"DIADEMA", "UMUARAMA"}.Contains(dadosEmpresa.Cidade) Then
                    ' The longest GINFES list has seven entries, with the batch-status query as
                    ' "4", after the per-RPS query, then Cancelar "5", Importar "6" and Substituir
                    ' "7".
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Consultar Situação do Lote Rps",
                                        "Cancelar NFS-e",
                                        "Importar XML de Substituição",
                                        "Substituir NFS-e"
                                       }.ToList()
                ElseIf Integracoes.Ginfes.CancelamentoAdministrativo() Then
                    ' When the helper returns True, Cancelar is left out, so Importar XML de
                    ' Substituição is "4" and Substituir "5".
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Importar XML de Substituição",
                                        "Substituir NFS-e"
                                       }.ToList()
                Else
                    ' Otherwise Cancelar is "4", Importar "5" and Substituir "6".
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Cancelar NFS-e",
                                        "Importar XML de Substituição",
                                        "Substituir NFS-e"
                                       }.ToList()
                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS Then
                ' SAO_JOSE_DOS_PINHAIS gets the same five entries as the GINFES branch without
                ' Cancelar.
                listaTipoRotinas = {"Enviar Lote Rps",
                                   "Consultar Lote Rps",
                                   "Consultar NFS-e por Rps",
                                   "Importar XML de Substituição",
                                   "Substituir NFS-e"
                                  }.ToList()


            ElseIf vPrestadora = Enumeradores.Prestadora.ABACO OrElse vPrestadora = Enumeradores.Prestadora.DIGIFRED OrElse vPrestadora = Enumeradores.Prestadora.MGA OrElse
                 vPrestadora = Enumeradores.Prestadora.FINTEL OrElse vPrestadora = Enumeradores.Prestadora.DB_SELLER OrElse
                 vPrestadora = Enumeradores.Prestadora.LIBRE Then
                ' These six providers share the second group's five entries, with Cancelar "4" and
                ' Substituir "5".
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e por Rps",
                                    "Cancelar NFS-e",
                                    "Substituir NFS-e"
                                   }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.DSF_ABRASF Then
                ' DSF_ABRASF asks Integracoes.DsfAbrasf.UtilizaVersao100, and only the
                ' substitution entry depends on the answer.
                If Integracoes.DsfAbrasf.UtilizaVersao100() Then
                    ' True: four entries, no substitution.
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Cancelar NFS-e"
                                        }.ToList()
                Else
                    ' False: Substituir NFS-e is added as "5".
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Cancelar NFS-e",
                                        "Substituir NFS-e"
                                        }.ToList()
                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.WEBISS_WS Then

                ' WEBISS_WS nests two helper checks. UtilizaCancelamentoAdministrativo is only
                ' called when UtilizaLayoutV202 returns True.
                If Integracoes.WebIssWs.UtilizaLayoutV202() Then
                    If Integracoes.WebIssWs.UtilizaCancelamentoAdministrativo() Then
                        ' With both True, Cancelar is dropped and Substituir NFS-e becomes "4".
                        listaTipoRotinas = {"Enviar Lote Rps",
                                            "Consultar Lote Rps",
                                            "Consultar NFS-e por Rps",
                                            "Substituir NFS-e"
                                            }.ToList()
                    Else
                        ' Layout V202 without the administrative setting keeps Cancelar as "4" and
                        ' Substituir as "5".
                        listaTipoRotinas = {"Enviar Lote Rps",
                                            "Consultar Lote Rps",
                                            "Consultar NFS-e por Rps",
                                            "Cancelar NFS-e",
                                            "Substituir NFS-e"
                                            }.ToList()
                    End If

                Else
                    ' Without layout V202 the list has four entries and no substitution, whatever
                    ' the second helper would return.
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Cancelar NFS-e"
                                        }.ToList()
                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.TIPLAN Then
                ' For TIPLAN both answers give five entries, but code "4" is Cancelar in the 203
                ' list and Consultar NFS-e in the other. The 203 list ends with Substituir; the
                ' other ends with Cancelar "5".
                If Integracoes.Tiplan.UtilizaLayout203() Then
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Cancelar NFS-e",
                                        "Substituir NFS-e"
                                       }.ToList()
                Else
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Consultar NFS-e",
                                        "Cancelar NFS-e"
                                       }.ToList()
                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.SIL_TECNOLOGIA Then
                ' For SIL_TECNOLOGIA, Integracoes.SilTecnologia.UtilizaVersao203 chooses between
                ' two lists of different shape.
                If Integracoes.SilTecnologia.UtilizaVersao203() Then
                    ' Version 203: the four standard entries.
                    listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e por Rps",
                                    "Cancelar NFS-e"
                                   }.ToList()
                Else
                    ' Otherwise Consultar Atividades takes code "3" in place of the per-RPS query,
                    ' Cancelar stays "4", and an import of a return file is "5".
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar Atividades",
                                        "Cancelar NFS-e",
                                        "Importar Arquivo de Retorno (.xml/.txt)"
                                       }.ToList()

                End If
            ElseIf vPrestadora = Enumeradores.Prestadora.EL_ISSONLINE Then
                ' EL_ISSONLINE has the longest list, twelve entries numbered "1" to "12". For
                ' example, Consultar Contribuinte is "12" here but "5" under ABASE's default list.
                listaTipoRotinas = {"Enviar Lote Rps",
                                   "Consultar Lote Rps",
                                   "Consultar NFS-e por Rps",
                                   "Consultar NFS-e",
                                   "Cancelar NFS-e",
                                   "Consultar Cnae",
                                   "Listar Serviços Municipais do Prestador",
                                   "Listar Serviços LC 116/2003",
                                   "Consultar Último Lote",
                                   "Consultar Último Rps",
                                   "Consultar Empresa",
                                   "Consultar Contribuinte"
                                   }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.LEXSOM OrElse vPrestadora = Enumeradores.Prestadora.THEMA OrElse vPrestadora = Enumeradores.Prestadora.FISSLEX OrElse
                 vPrestadora = Enumeradores.Prestadora.SIG_ISS_WEB_WS Then
                ' These four providers share the standard four entries, with Cancelar "4".
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e por Rps",
                                    "Cancelar NFS-e"
                                   }.ToList()


            ElseIf vPrestadora = Enumeradores.Prestadora.JOAO_PESSOA Then
                ' JOAO_PESSOA matches ISSNET's default list, with the substitution-XML import as
                ' "5".
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e por Rps",
                                    "Cancelar NFS-e",
                                    "Importar XML de Substituição"
                                    }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.SEMFAZ_ONLINE OrElse vPrestadora = Enumeradores.Prestadora.SALVADOR OrElse vPrestadora = Enumeradores.Prestadora.ACESSOR_PUBLICO OrElse
                   vPrestadora = Enumeradores.Prestadora.JANELA_UNICA OrElse vPrestadora = Enumeradores.Prestadora.GEMMAP OrElse
                   vPrestadora = Enumeradores.Prestadora.SIMPLISS_ABRASF Then
                ' These six providers get only the send routine and the two queries, with no
                ' cancel entry.
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e por Rps"
                                    }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.OSASCO Then
                ' OSASCO has a single export entry, code "1", and no web service routines. The
                ' Count check below still binds it, because one item is enough.
                listaTipoRotinas = {"Gerar Arquivo para Exportação"
                                    }.ToList()

            ElseIf vPrestadora.Equals(Enumeradores.Prestadora.CONAM_WS) OrElse vPrestadora.Equals(Enumeradores.Prestadora.D2TI) OrElse vPrestadora.Equals(Enumeradores.Prestadora.CENTI) OrElse
                   vPrestadora.Equals(Enumeradores.Prestadora.LENCOIS_PAULISTA) Then
                ' These four providers are compared with Equals on the enum value, which gives the
                ' same result as the = tests elsewhere. They get three entries, with Cancelar as
                ' "3".
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Cancelar NFS-e"
                                   }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.SOFTPLAN Then
                ' SOFTPLAN gets the four standard entries.
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e por Rps",
                                    "Cancelar NFS-e"
                                   }.ToList()
            ElseIf vPrestadora.Equals(Enumeradores.Prestadora.E_NOTAFISCAL_WS) Then
                ' E_NOTAFISCAL_WS offers the send routine and two queries only.
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e por Rps"
                                    }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.GEFISCO_WS Then
                ' GEFISCO_WS gets the four standard entries; the GEFISCO value without the suffix
                ' is handled in the file-export group further down.
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e por Rps",
                                    "Cancelar NFS-e"
                                   }.ToList()
            ElseIf vPrestadora = Enumeradores.Prestadora.GIAP Then
                ' GIAP uses the plain NFS-e query as "3" instead of the per-RPS query, and its
                ' import entry is labelled for .xml only, as "5".
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e",
                                    "Cancelar NFS-e",
                                    "Importar Arquivo de Retorno (.xml)"
                                   }.ToList()
            ElseIf vPrestadora = Enumeradores.Prestadora.SYSTEM Then
                ' SYSTEM puts Substituir before Cancelar, so Substituir is "4", Cancelar "5" and
                ' the import "6".
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e",
                                    "Substituir NFS-e",
                                    "Cancelar NFS-e",
                                    "Importar Arquivo de Retorno (.xml/.txt)"
                                   }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.IPM_SISTEMAS_ABRASF Then
                ' IPM_SISTEMAS_ABRASF gets four entries, with the plain NFS-e query as "3" and no
                ' per-RPS query.
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e",
                                    "Cancelar NFS-e"
                                   }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.ISSINTEL OrElse vPrestadora = Enumeradores.Prestadora.ISSINTEL_XML OrElse vPrestadora = Enumeradores.Prestadora.SIGISS OrElse
                 vPrestadora = Enumeradores.Prestadora.LINHARES OrElse vPrestadora = Enumeradores.Prestadora.SEMUT OrElse vPrestadora = Enumeradores.Prestadora.GISS OrElse
                 vPrestadora = Enumeradores.Prestadora.DEMMS OrElse vPrestadora = Enumeradores.Prestadora.DMSE OrElse vPrestadora = Enumeradores.Prestadora.PRONIM OrElse
                 vPrestadora = Enumeradores.Prestadora.AWATAR OrElse vPrestadora = Enumeradores.Prestadora.CONAM OrElse vPrestadora = Enumeradores.Prestadora.ALEGRETE OrElse
                 vPrestadora = Enumeradores.Prestadora.VVISS_WS OrElse vPrestadora = Enumeradores.Prestadora.VITORIA_XML OrElse vPrestadora = Enumeradores.Prestadora.RLZ Then
                ' These file-based providers offer no web service routines, only generating an
                ' export file ("1") and listing the batches generated ("2").
                listaTipoRotinas = {"Gerar Arquivo para Exportação",
                                    "Consultar Lotes Gerados"
                                   }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.TINUS_XML OrElse vPrestadora = Enumeradores.Prestadora.DEISS Then
                ' TINUS_XML and DEISS add a return-file import to the two export entries, as code
                ' "3".
                listaTipoRotinas = {"Gerar Arquivo para Exportação",
                                    "Consultar Lotes Gerados",
                                    "Importar Arquivo de Retorno (.xml/.txt)"
                                   }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.ATENDE_NET Then
                ' ATENDE_NET gets the same four entries as IPM: plain NFS-e query "3" and Cancelar
                ' "4".
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e",
                       "Cancelar NFS-e"
                      }.ToList()
            ElseIf vPrestadora = Enumeradores.Prestadora.IPM Then
                ' IPM gets four entries, with no per-RPS query.
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e",
                                    "Cancelar NFS-e"
                                   }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.BAUHAUS Then
                ' All three BAUHAUS cases assign the same five entries, so the city does not
                ' change any code. The order differs from the usual one: Consultar NFS-e "2",
                ' per-RPS query "3", batch query "4", Cancelar "5".
                Select Case dadosEmpresa.Cidade
                    Case "REDENCAO"
                        listaTipoRotinas = {"Enviar Lote Rps",
                                            "Consultar NFS-e",
                                            "Consultar NFS-e por Rps",
                                            "Consultar Lote Rps",
                                            "Cancelar NFS-e"
                                           }.ToList()
                    Case "ITAPEMA"
                        listaTipoRotinas = {"Enviar Lote Rps",
                                            "Consultar NFS-e",
                                            "Consultar NFS-e por Rps",
                                            "Consultar Lote Rps",
                                            "Cancelar NFS-e"
                                           }.ToList()
                    Case Else
                        ' Cities other than REDENCAO and ITAPEMA fall here and get the identical
                        ' list.
                        listaTipoRotinas = {"Enviar Lote Rps",
                                            "Consultar NFS-e",
                                            "Consultar NFS-e por Rps",
                                            "Consultar Lote Rps",
                                            "Cancelar NFS-e"
                                           }.ToList()
                End Select

            ElseIf vPrestadora = Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL Then
                ' PADRAO_NFSE_NACIONAL has no per-RPS query; Consultar NFS-e is "2", the batch
                ' query "3", Cancelar "4" and Substituir "5".
                listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar NFS-e",
                                        "Consultar Lote Rps",
                                        "Cancelar NFS-e",
                                        "Substituir NFS-e"
                                       }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.ASPEC Then

                ' ASPEC has a single Case and no Case Else. For any other city the list stays
                ' empty, the Count check skips binding, and the combo keeps whatever it showed
                ' before.
                Select Case dadosEmpresa.Cidade
                    Case "SANTANA DO ARAGUAIA"
                        ' SANTANA DO ARAGUAIA gets two entries: send "1" and batch query "2".
                        listaTipoRotinas = {"Enviar Lote Rps",
                                            "Consultar Lote Rps"
                                       }.ToList()
                End Select

            ElseIf vPrestadora = Enumeradores.Prestadora.IPM_SISTEMAS Then

                ' Both IPM_SISTEMAS cases assign the same four entries, so CASCAVEL ends with the
                ' same codes as every other city.
                Select Case dadosEmpresa.Cidade
                    Case "CASCAVEL"
                        listaTipoRotinas = {"Enviar Lote Rps",
                                            "Consultar Lote Rps",
                                            "Consultar NFS-e",
                                            "Cancelar NFS-e"
                                       }.ToList()
                    Case Else
                        listaTipoRotinas = {"Enviar Lote Rps",
                                            "Consultar Lote Rps",
                                            "Consultar NFS-e",
                                            "Cancelar NFS-e"
                                           }.ToList()
                End Select


            ElseIf vPrestadora = Enumeradores.Prestadora.ISSWEB OrElse vPrestadora = Enumeradores.Prestadora.SAO_PAULO_SP OrElse vPrestadora = Enumeradores.Prestadora.DIGITAL_ISS OrElse
                vPrestadora = Enumeradores.Prestadora.SIAT OrElse vPrestadora = Enumeradores.Prestadora.BARUERI OrElse vPrestadora = Enumeradores.Prestadora.ISS OrElse
                vPrestadora = Enumeradores.Prestadora.WEBISS OrElse vPrestadora = Enumeradores.Prestadora.NFSE_NACIONAL OrElse vPrestadora = Enumeradores.Prestadora.DSF_XML OrElse
                vPrestadora = Enumeradores.Prestadora.INFISC_XML OrElse vPrestadora = Enumeradores.Prestadora.ACTCON OrElse
                vPrestadora = Enumeradores.Prestadora.GEFISCO OrElse vPrestadora = Enumeradores.Prestadora.COLUMBIA OrElse
                vPrestadora = Enumeradores.Prestadora.DATAPUBLIC OrElse vPrestadora = Enumeradores.Prestadora.SIAPNET OrElse
                vPrestadora = Enumeradores.Prestadora.DIRETRIZ_XML OrElse vPrestadora = Enumeradores.Prestadora.MODERNA OrElse
                vPrestadora = Enumeradores.Prestadora.PUBLICA_XML OrElse vPrestadora = Enumeradores.Prestadora.CAMPOS_DO_JORDAO OrElse
                vPrestadora = Enumeradores.Prestadora.TRIBUTUS Then

                ' The large group above shares the export and batch-list entries as "1" and "2".
                ' Only MODERNA differs, and only in the label of the import entry, which stays at
                ' code "3".
                If vPrestadora = Enumeradores.Prestadora.MODERNA Then
                    ' MODERNA's import label names .xml/.RET files.
                    listaTipoRotinas = {"Gerar Arquivo para Exportação",
                                        "Consultar Lotes Gerados",
                                        "Importar Arquivo de Retorno (.xml/.RET)"
                                   }.ToList()
                Else
                    ' Every other provider in the group imports .xml/.txt return files.
                    listaTipoRotinas = {"Gerar Arquivo para Exportação",
                                    "Consultar Lotes Gerados",
                                    "Importar Arquivo de Retorno (.xml/.txt)"
                                   }.ToList()
                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.TECNOS Then
                ' TECNOS withholds substitution from the three named cities; the stored name must
                ' match one of them exactly for Contains to return True.
                If {"SAO MARCOS", "TAPEJARA", "MUCUM"}.Contains(dadosEmpresa.Cidade) Then
                    ' The named cities get the four standard entries.
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Cancelar NFS-e"
                                        }.ToList()
                Else
                    ' Other TECNOS cities also get Substituir NFS-e as "5".
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Cancelar NFS-e",
                                        "Substituir NFS-e"
                                        }.ToList()
                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.BHISSDIGITAL OrElse vPrestadora = Enumeradores.Prestadora.ERECHIM Then

                ' BHISSDIGITAL and ERECHIM combine the export entries with both imports: return
                ' file "3" and substitution XML "4".
                listaTipoRotinas = {"Gerar Arquivo para Exportação",
                                    "Consultar Lotes Gerados",
                                    "Importar Arquivo de Retorno (.xml/.txt)",
                                    "Importar XML de Substituição"
                                   }.ToList()
            ElseIf vPrestadora = Enumeradores.Prestadora.SATURNO Then
                ' SATURNO offers only send "1" and batch query "2".
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps"
                                   }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.SAATRI OrElse vPrestadora = Enumeradores.Prestadora.AGILI OrElse vPrestadora = Enumeradores.Prestadora.SIGEP OrElse
                vPrestadora = Enumeradores.Prestadora.WEBFISCO Then
                ' These four providers get the four standard entries.
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e por Rps",
                                    "Cancelar NFS-e"
                                   }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.LONDRINA OrElse vPrestadora = Enumeradores.Prestadora.ISSONLINE Then
                ' LONDRINA and ISSONLINE use the plain NFS-e query as "3" instead of the per-RPS
                ' query.
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e",
                                    "Cancelar NFS-e"
                                   }.ToList()

            ElseIf vPrestadora.Equals(Enumeradores.Prestadora.SIGCORP) Then
                ' SIGCORP builds its list in two steps: three base entries, then an optional Add.
                ' ToList turns the fixed-size array into a List(Of String), and that is what lets
                ' Add work on the next lines.
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e"
                                   }.ToList()
                ' Every city except CIANORTE gains Cancelar NFS-e at the end, as code "4";
                ' CIANORTE stays at three entries.
                If dadosEmpresa.Cidade <> "CIANORTE" Then
                    listaTipoRotinas.Add("Cancelar NFS-e")
                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.SIAPPA Then
                ' SIAPPA adds a return-file import after the four standard entries, as code "5".
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e por Rps",
                                    "Cancelar NFS-e",
                                    "Importar Arquivo de Retorno (.xml/.txt)"
                                   }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.ELOTECH OrElse vPrestadora = Enumeradores.Prestadora.ISSINTEL_WS OrElse vPrestadora = Enumeradores.Prestadora.SUPERNOVA Then
                ' ELOTECH, ISSINTEL_WS and SUPERNOVA get the second group's five entries, ending
                ' with Substituir "5".
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e por Rps",
                                    "Cancelar NFS-e",
                                    "Substituir NFS-e"
                                   }.ToList()
            ElseIf vPrestadora = Enumeradores.Prestadora.SIAPSISTEMAS Then
                ' SIAPSISTEMAS offers only send and batch query.
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps"
                                   }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.EISSNFE OrElse vPrestadora = Enumeradores.Prestadora.ISS_ELETRONICO OrElse vPrestadora = Enumeradores.Prestadora.OBARATEC OrElse vPrestadora = Enumeradores.Prestadora.PREFEITURA_RAPIDA Then
                ' These four providers get three entries, with Cancelar as "3" and no per-RPS
                ' query.
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Cancelar NFS-e"
                                   }.ToList()
            ElseIf vPrestadora.Equals(Enumeradores.Prestadora.SIGISSWEB) OrElse vPrestadora.Equals(Enumeradores.Prestadora.SOLUCAO_PUBLICA) Then
                ' SIGISSWEB and SOLUCAO_PUBLICA get the export entries plus an .xml return import
                ' as "3".
                listaTipoRotinas = {"Gerar Arquivo para Exportação",
                                        "Consultar Lotes Gerados",
                                        "Importar Arquivo de Retorno (.xml)"}.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.IIBRASIL Then
                ' A one-element array with Contains amounts to an equality test against that
                ' single IBGE code text.
                If {"3550704"}.Contains(dadosEmpresa.IBGE) Then
                    ' The matching IBGE code loses the per-RPS query and keeps two entries.
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps"
                                       }.ToList()
                Else
                    ' Every other IBGE code gets the per-RPS query as "3".
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps"
                                       }.ToList()
                End If


            ElseIf vPrestadora = Enumeradores.Prestadora.GOIANIA Then
                ' GOIANIA offers send and two queries, three entries in all.
                listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps"
                                       }.ToList()
            ElseIf vPrestadora = Enumeradores.Prestadora.GOVERNA Then
                ' GOVERNA adds an AIDF file import after Cancelar, as code "5".
                listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Cancelar NFS-e",
                                        "Importar Arquivo AIDF (.AIDF)"}.ToList()

            ElseIf vPrestadora.Equals(Enumeradores.Prestadora.ISSWEB_WS) Then
                ' ISSWEB_WS leaves out cancellation for the three listed cities, matched exactly
                ' by Contains.
                If {"ASSIS", "SIDROLANDIA", "PEDREIRA"}.Contains(dadosEmpresa.Cidade) Then
                    ' The listed cities get three entries.
                    listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e por Rps"
                                   }.ToList()
                Else
                    ' Other cities add Cancelar NFS-e as "4".
                    listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e por Rps",
                                    "Cancelar NFS-e"
                                   }.ToList()
                End If

            ElseIf vPrestadora.Equals(Enumeradores.Prestadora.ERECEITA) Then
                ' ERECEITA checks the city with exact Equals, so Cidade must not be Nothing here.
                ' VICOSA has no Cancelar, which moves Substituir from "5" to "4".
                If dadosEmpresa.Cidade.Equals("VICOSA") Then
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Substituir NFS-e"
                                   }.ToList()
                Else
                    ' Other ERECEITA cities get both Cancelar "4" and Substituir "5".
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Consultar NFS-e por Rps",
                                        "Cancelar NFS-e",
                                        "Substituir NFS-e"
                                       }.ToList()
                End If
            ElseIf vPrestadora.Equals(Enumeradores.Prestadora.BELSAVIK_INFORMATICA) Then
                ' Here the exception works the other way: only the listed cities gain Cancelar,
                ' and every other BELSAVIK_INFORMATICA city gets just send and batch query.
                If {"CAMPOS DO JORDAO", "ARTUR NOGUEIRA"}.Contains(dadosEmpresa.Cidade) Then
                    ' For these two cities Cancelar NFS-e is code "3".
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps",
                                        "Cancelar NFS-e"
                                   }.ToList()
                Else
                    listaTipoRotinas = {"Enviar Lote Rps",
                                        "Consultar Lote Rps"
                                       }.ToList()
                End If
            ElseIf vPrestadora = Enumeradores.Prestadora.MEGASOFT Then
                ' MEGASOFT offers send and two queries.
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e por Rps"
                                   }.ToList()

            ElseIf vPrestadora = Enumeradores.Prestadora.COPLAN_V203 Then
                ' COPLAN_V203 gets six entries, including Substituir "6", while plain COPLAN in
                ' the first group gets five entries and no substitution.
                listaTipoRotinas = {"Enviar Lote Rps",
                                    "Consultar Lote Rps",
                                    "Consultar NFS-e por Rps",
                                    "Consultar NFS-e",
                                    "Cancelar NFS-e",
                                    "Substituir NFS-e"
                                   }.ToList()

            End If

            ' The zero-based index i turns into the one-based code i + 1. When the list is empty
            ' the range 0 To -1 runs no iterations, so listaItens stays empty.
            For i As Integer = 0 To listaTipoRotinas.Count - 1
                ' Each entry pairs a label with its position as text, "1", "2" and so on. Because
                ' the code comes only from position, inserting or moving a label renumbers every
                ' label after it for that provider, and anything that reads the selected code then
                ' sees a different routine.
                listaItens.Add(New ClassItemDoCbx(listaTipoRotinas(i), CStr(i + 1)))
            Next

            ' Binds only when at least one entry exists. Otherwise the combo's DataSource,
            ' DisplayMember and ValueMember are left as they were before the call.
            If listaItens.Count > 0 Then
                ' Assigning the new ArrayList replaces the previous binding, so the combo shows
                ' exactly the entries built in this call.
                combo.DataSource = listaItens
                ' DisplayMember and ValueMember are property names that data binding looks up on
                ' each ClassItemDoCbx item, so they must match the names that class exposes.
                combo.DisplayMember = "descreveItem"
                ' SelectedValue then returns the positional code string, for example "4" when
                ' Cancelar NFS-e is picked under GISSONLINE.
                combo.ValueMember = "codigoItem"
            End If
        End Sub

    End Class
End Namespace
