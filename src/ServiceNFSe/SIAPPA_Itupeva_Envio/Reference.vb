Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SIAPPA_Itupeva_Envio

    ''' <summary>
    ''' SOAP client of the SIAPPA service of Itupeva that issues one NFS-e from the RPS data. The
    ''' caller does not set Url, so the address is the application setting.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ws_gera_nfse_x_pnfseSoapBinding", [Namespace]:="PNFSE")>  _
    Partial Public Class ws_gera_nfse_x_pnfse
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The endpoint starts as the application setting of this reference; callers that keep the
        ''' address in the company's parameters replace Url before calling.
        ''' </summary>
        Public Sub New()
            ' Base setup precedes the Url assignment, so the setting wins over any base default.
            ' Timeout, Credentials and Proxy remain as the base leaves them unless the caller sets
            ' them.
            MyBase.New
            ' The value is copied from the setting once, here, so a client kept alive keeps its
            ' address even if the setting changes. Global prevents SIAPPA_Itupeva_Envio from
            ' shadowing ServiceNFSe.
            Me.Url = Global.ServiceNFSe.My.MySettings.Default.ServiceNFSe_SIAPPA_Itupeva_Envio_ws_gera_nfse_x_pnfse
        End Sub

        ''' <summary>
        ''' Sends the input SDT and returns the output SDT; the service issues one NFS-e from the
        ''' RPS data.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("PNFSEaction/AWS_GERA_NFSE_X_PNFSE.Execute", RequestElementName:="ws_gera_nfse_x_pnfse.Execute", ResponseElementName:="ws_gera_nfse_x_pnfse.ExecuteResponse", RequestNamespace:="PNFSE", ResponseNamespace:="PNFSE", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Execute(ByVal Sdt_ws_001_in_gera_nfse_x_pnfse As sdt_ws_001_in_gera_nfse_x_pnfse) As <System.Xml.Serialization.XmlElementAttribute("Sdt_ws_001_out_gera_nfse_x_pnfse")> sdt_ws_001_out_gera_nfse_x_pnfse
            ' Invoke resolves metadata by name, so renaming this function requires changing the
            ' string too. The request, holding every member of this input type, goes out as one
            ' wrapped element, and a fault or HTTP error throws instead of returning. Because a
            ' timeout exception carries no reply, it does not tell the caller whether the service
            ' acted on the request.
            Dim results() As Object = Me.Invoke("Execute", New Object() {Sdt_ws_001_in_gera_nfse_x_pnfse})
            ' Only the return value is in the array. A reply without the result element yields
            ' Nothing, so the caller must check before reading the number or status.
            Return CType(results(0),sdt_ws_001_out_gera_nfse_x_pnfse)
        End Function

    End Class

    ''' <summary>
    ''' Input of Execute. Money and rates travel as the text the program formats.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="PNFSE")>  _
    Partial Public Class sdt_ws_001_in_gera_nfse_x_pnfse

        ''' <summary>
        ''' Always sent as xs:int, as 0 when unassigned. The same holds for every Integer and Short
        ''' member of this type.
        ''' </summary>
        Private ws_001_in_prest_insc_seqField As Integer

        ''' <summary>
        ''' Nothing omits the element. Every String member below follows this rule, and none is
        ''' trimmed, padded or length-checked here.
        ''' </summary>
        Private ws_001_in_prest_cnpjField As String

        Private ws_001_in_pnfse_senhaField As String

        ''' <summary>
        ''' The query input carries the same pair as ws_003_in_pnfse_bloco_seq and
        ''' ws_003_in_pnfse_det_seq, so values sent here can be reused there unchanged.
        ''' </summary>
        Private ws_001_in_pnfse_bloco_seqField As Integer

        Private ws_001_in_pnfse_det_seqField As Integer

        ''' <summary>
        ''' Present in all three inputs as String, so the same text can be copied between them.
        ''' </summary>
        Private ws_001_in_pnfse_det_cod_valField As String

        ''' <summary>
        ''' Sent as text, so whatever code the caller assigns goes out unchecked; no enum restricts
        ''' it here.
        ''' </summary>
        Private ws_001_in_tom_natField As String

        ''' <summary>
        ''' Text rather than a number, so leading zeros survive: "0123" stays "0123", where an
        ''' Integer would send 123.
        ''' </summary>
        Private ws_001_in_tom_cpf_cnpjField As String

        ''' <summary>
        ''' Long names pass through unchanged; this class does not cut them to any length.
        ''' </summary>
        Private ws_001_in_tom_nome_rsoField As String

        Private ws_001_in_tom_end_log_tipField As String

        Private ws_001_in_tom_end_log_desField As String

        Private ws_001_in_tom_end_nroField As String

        ''' <summary>
        ''' May stay Nothing, in which case no element for it is sent at all.
        ''' </summary>
        Private ws_001_in_tom_end_complField As String

        Private ws_001_in_tom_end_bairroField As String

        Private ws_001_in_tom_end_cidadeField As String

        ''' <summary>
        ''' Held as free text; no check limits it to any fixed length or set of values.
        ''' </summary>
        Private ws_001_in_tom_end_ufField As String

        ''' <summary>
        ''' Text, so a hyphenated value and a digits-only value both pass untouched; any formatting
        ''' rule is the caller's.
        ''' </summary>
        Private ws_001_in_tom_end_cepField As String

        Private ws_001_in_tom_e_mailField As String

        ''' <summary>
        ''' Short, written as xs:short, with a range of -32768 to 32767. The issue reply returns it
        ''' as String under ws_001_out_nfse_codigo_atividade.
        ''' </summary>
        Private ws_001_in_nfse_cod_atividadeField As Short

        Private ws_001_in_nfse_desc_resumidaField As String

        ''' <summary>
        ''' No length limit is applied here. Long text is serialized whole, and characters such as
        ''' &amp; and &lt; are written as &amp;amp; and &amp;lt; by the serializer rather than
        ''' breaking the XML.
        ''' </summary>
        Private ws_001_in_nfse_desc_detalhadaField As String

        ''' <summary>
        ''' Sent exactly as the caller formats it. With no numeric type, the serializer applies no
        ''' culture, so a value built with a comma decimal separator, such as 1234,50, reaches the
        ''' service with the comma.
        ''' </summary>
        Private ws_001_in_nfse_valor_brutoField As String

        ''' <summary>
        ''' Text, not validated here; Nothing leaves the element out.
        ''' </summary>
        Private ws_001_in_nfse_local_retencaoField As String

        ''' <summary>
        ''' Treated the same way as the gross value: there is no parsing or rounding here, so "2.5"
        ''' and "2,50" travel as written.
        ''' </summary>
        Private ws_001_in_nfse_aliquota_aplicadaField As String

        ''' <summary>
        ''' Also present in the query input; the cancel input has no such member.
        ''' </summary>
        Private ws_001_in_nfse_opcao_envio_e_mailField As String

        ''' <summary>
        ''' Present in the cancel input too, as ws_002_in_opcao_execucao; the query input has none.
        ''' </summary>
        Private ws_001_in_opcao_execucaoField As String

        '''<remarks/>
        Public Property ws_001_in_prest_insc_seq() As Integer
            Get
                Return Me.ws_001_in_prest_insc_seqField
            End Get
            Set
                ' Stores any value unchecked, so a bad value is found only when the service
                ' replies.
                Me.ws_001_in_prest_insc_seqField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_prest_cnpj() As String
            Get
                Return Me.ws_001_in_prest_cnpjField
            End Get
            Set
                Me.ws_001_in_prest_cnpjField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_pnfse_senha() As String
            Get
                Return Me.ws_001_in_pnfse_senhaField
            End Get
            Set
                Me.ws_001_in_pnfse_senhaField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_pnfse_bloco_seq() As Integer
            Get
                Return Me.ws_001_in_pnfse_bloco_seqField
            End Get
            Set
                Me.ws_001_in_pnfse_bloco_seqField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_pnfse_det_seq() As Integer
            Get
                Return Me.ws_001_in_pnfse_det_seqField
            End Get
            Set
                Me.ws_001_in_pnfse_det_seqField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_pnfse_det_cod_val() As String
            Get
                Return Me.ws_001_in_pnfse_det_cod_valField
            End Get
            Set
                Me.ws_001_in_pnfse_det_cod_valField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_tom_nat() As String
            Get
                Return Me.ws_001_in_tom_natField
            End Get
            Set
                Me.ws_001_in_tom_natField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_tom_cpf_cnpj() As String
            Get
                Return Me.ws_001_in_tom_cpf_cnpjField
            End Get
            Set
                Me.ws_001_in_tom_cpf_cnpjField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_tom_nome_rso() As String
            Get
                Return Me.ws_001_in_tom_nome_rsoField
            End Get
            Set
                Me.ws_001_in_tom_nome_rsoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_tom_end_log_tip() As String
            Get
                Return Me.ws_001_in_tom_end_log_tipField
            End Get
            Set
                Me.ws_001_in_tom_end_log_tipField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_tom_end_log_des() As String
            Get
                Return Me.ws_001_in_tom_end_log_desField
            End Get
            Set
                Me.ws_001_in_tom_end_log_desField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_tom_end_nro() As String
            Get
                Return Me.ws_001_in_tom_end_nroField
            End Get
            Set
                Me.ws_001_in_tom_end_nroField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_tom_end_compl() As String
            Get
                Return Me.ws_001_in_tom_end_complField
            End Get
            Set
                Me.ws_001_in_tom_end_complField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_tom_end_bairro() As String
            Get
                Return Me.ws_001_in_tom_end_bairroField
            End Get
            Set
                Me.ws_001_in_tom_end_bairroField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_tom_end_cidade() As String
            Get
                Return Me.ws_001_in_tom_end_cidadeField
            End Get
            Set
                Me.ws_001_in_tom_end_cidadeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_tom_end_uf() As String
            Get
                Return Me.ws_001_in_tom_end_ufField
            End Get
            Set
                Me.ws_001_in_tom_end_ufField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_tom_end_cep() As String
            Get
                Return Me.ws_001_in_tom_end_cepField
            End Get
            Set
                Me.ws_001_in_tom_end_cepField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_tom_e_mail() As String
            Get
                Return Me.ws_001_in_tom_e_mailField
            End Get
            Set
                Me.ws_001_in_tom_e_mailField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_nfse_cod_atividade() As Short
            Get
                Return Me.ws_001_in_nfse_cod_atividadeField
            End Get
            Set
                Me.ws_001_in_nfse_cod_atividadeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_nfse_desc_resumida() As String
            Get
                Return Me.ws_001_in_nfse_desc_resumidaField
            End Get
            Set
                Me.ws_001_in_nfse_desc_resumidaField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_nfse_desc_detalhada() As String
            Get
                Return Me.ws_001_in_nfse_desc_detalhadaField
            End Get
            Set
                Me.ws_001_in_nfse_desc_detalhadaField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_nfse_valor_bruto() As String
            Get
                Return Me.ws_001_in_nfse_valor_brutoField
            End Get
            Set
                Me.ws_001_in_nfse_valor_brutoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_nfse_local_retencao() As String
            Get
                Return Me.ws_001_in_nfse_local_retencaoField
            End Get
            Set
                Me.ws_001_in_nfse_local_retencaoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_nfse_aliquota_aplicada() As String
            Get
                Return Me.ws_001_in_nfse_aliquota_aplicadaField
            End Get
            Set
                Me.ws_001_in_nfse_aliquota_aplicadaField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_nfse_opcao_envio_e_mail() As String
            Get
                Return Me.ws_001_in_nfse_opcao_envio_e_mailField
            End Get
            Set
                Me.ws_001_in_nfse_opcao_envio_e_mailField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_in_opcao_execucao() As String
            Get
                Return Me.ws_001_in_opcao_execucaoField
            End Get
            Set
                Me.ws_001_in_opcao_execucaoField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Output of Execute.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="PNFSE")>  _
    Partial Public Class sdt_ws_001_out_gera_nfse_x_pnfse

        ''' <summary>
        ''' All twelve reply members are String and stay Nothing when the reply omits their element.
        ''' VB's = treats such a Nothing as empty, but calling a method on it throws.
        ''' </summary>
        Private ws_001_out_status_retornoField As String

        ''' <summary>
        ''' The cancel reply has no code member, only status and message.
        ''' </summary>
        Private ws_001_out_codigo_retornoField As String

        Private ws_001_out_msg_retornoField As String

        ''' <summary>
        ''' Text, so feeding it into the cancel input's Long member needs a conversion, and CLng of
        ''' a value with non-digits throws InvalidCastException.
        ''' </summary>
        Private ws_001_out_nfse_numeroField As String

        ''' <summary>
        ''' Text in both this reply and the cancel input, so it can be copied across without
        ''' conversion.
        ''' </summary>
        Private ws_001_out_nfse_codigo_validacaoField As String

        ''' <summary>
        ''' Raw text. The class parses nothing, so the caller chooses the format and culture when
        ''' converting.
        ''' </summary>
        Private ws_001_out_nfse_data_horaField As String

        ''' <summary>
        ''' The cancel input takes this as SByte: "9" converts to 9, while text above 127 throws
        ''' OverflowException.
        ''' </summary>
        Private ws_001_out_nfse_mes_p_aField As String

        ''' <summary>
        ''' The cancel input takes this as Short, so a conversion is needed before reuse.
        ''' </summary>
        Private ws_001_out_nfse_ano_p_aField As String

        ''' <summary>
        ''' Spelled codigo_atividade here but cod_atividade in the query reply, so mapping code
        ''' cannot use one property name for both.
        ''' </summary>
        Private ws_001_out_nfse_codigo_atividadeField As String

        Private ws_001_out_nfse_codigo_especieField As String

        ''' <summary>
        ''' Text in the service's own number format, so parsing it needs a culture that matches its
        ''' decimal separator.
        ''' </summary>
        Private ws_001_out_nfse_valor_issqnField As String

        ''' <summary>
        ''' Stored as received; nothing here checks that it is a well-formed address.
        ''' </summary>
        Private ws_001_out_nfse_url_emissaoField As String

        '''<remarks/>
        Public Property ws_001_out_status_retorno() As String
            Get
                Return Me.ws_001_out_status_retornoField
            End Get
            Set
                ' The serializer fills this through the setter while reading the reply. Without a
                ' setter, the member would stay Nothing even when the element is present.
                Me.ws_001_out_status_retornoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_out_codigo_retorno() As String
            Get
                Return Me.ws_001_out_codigo_retornoField
            End Get
            Set
                Me.ws_001_out_codigo_retornoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_out_msg_retorno() As String
            Get
                Return Me.ws_001_out_msg_retornoField
            End Get
            Set
                Me.ws_001_out_msg_retornoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_out_nfse_numero() As String
            Get
                Return Me.ws_001_out_nfse_numeroField
            End Get
            Set
                Me.ws_001_out_nfse_numeroField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_out_nfse_codigo_validacao() As String
            Get
                Return Me.ws_001_out_nfse_codigo_validacaoField
            End Get
            Set
                Me.ws_001_out_nfse_codigo_validacaoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_out_nfse_data_hora() As String
            Get
                Return Me.ws_001_out_nfse_data_horaField
            End Get
            Set
                Me.ws_001_out_nfse_data_horaField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_out_nfse_mes_p_a() As String
            Get
                Return Me.ws_001_out_nfse_mes_p_aField
            End Get
            Set
                Me.ws_001_out_nfse_mes_p_aField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_out_nfse_ano_p_a() As String
            Get
                Return Me.ws_001_out_nfse_ano_p_aField
            End Get
            Set
                Me.ws_001_out_nfse_ano_p_aField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_out_nfse_codigo_atividade() As String
            Get
                Return Me.ws_001_out_nfse_codigo_atividadeField
            End Get
            Set
                Me.ws_001_out_nfse_codigo_atividadeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_out_nfse_codigo_especie() As String
            Get
                Return Me.ws_001_out_nfse_codigo_especieField
            End Get
            Set
                Me.ws_001_out_nfse_codigo_especieField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_out_nfse_valor_issqn() As String
            Get
                Return Me.ws_001_out_nfse_valor_issqnField
            End Get
            Set
                Me.ws_001_out_nfse_valor_issqnField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_001_out_nfse_url_emissao() As String
            Get
                Return Me.ws_001_out_nfse_url_emissaoField
            End Get
            Set
                ' Like every other member, this one can also be assigned by the caller; the class
                ' does not make reply data read-only.
                Me.ws_001_out_nfse_url_emissaoField = value
            End Set
        End Property

    End Class

End Namespace
