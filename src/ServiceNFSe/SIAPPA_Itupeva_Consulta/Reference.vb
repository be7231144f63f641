Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SIAPPA_Itupeva_Consulta

    ''' <summary>
    ''' SOAP client of the SIAPPA service of Itupeva that returns the NFS-e issued for a block and
    ''' sequence of the RPS book. The caller does not set Url, so the address is the application
    ''' setting.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ws_consulta_nfse_x_pnfseSoapBinding", [Namespace]:="PNFSE")>  _
    Partial Public Class ws_consulta_nfse_x_pnfse
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The endpoint starts as the application setting of this reference; callers that keep the
        ''' address in the company's parameters replace Url before calling.
        ''' </summary>
        Public Sub New()
            ' Base setup runs before the Url is assigned, so the setting's value is the one in
            ' effect for the first call unless the caller replaces it.
            MyBase.New
            ' The value is read from the setting at construction time. Global keeps
            ' SIAPPA_Itupeva_Consulta from shadowing the ServiceNFSe root namespace.
            Me.Url = Global.ServiceNFSe.My.MySettings.Default.ServiceNFSe_SIAPPA_Itupeva_Consulta_ws_consulta_nfse_x_pnfse
        End Sub

        ''' <summary>
        ''' Sends the input SDT and returns the output SDT; the service returns the NFS-e issued for
        ''' a block and sequence of the RPS book.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("PNFSEaction/AWS_CONSULTA_NFSE_X_PNFSE.Execute", RequestElementName:="ws_consulta_nfse_x_pnfse.Execute", ResponseElementName:="ws_consulta_nfse_x_pnfse.ExecuteResponse", RequestNamespace:="PNFSE", ResponseNamespace:="PNFSE", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Execute(ByVal Sdt_ws_003_in_cons_nfse_x_pnfse As sdt_ws_003_in_cons_nfse_x_pnfse) As <System.Xml.Serialization.XmlElementAttribute("Sdt_ws_003_out_cons_nfse_x_pnfse")> sdt_ws_003_out_cons_nfse_x_pnfse
            ' The name string must match this function's name, because Invoke resolves the SOAP
            ' action and element names through it. The call is synchronous and throws
            ' SoapException on a SOAP fault and WebException on an HTTP failure or timeout.
            Dim results() As Object = Me.Invoke("Execute", New Object() {Sdt_ws_003_in_cons_nfse_x_pnfse})
            ' Index 0 is the only item because there are no ByRef parameters. A reply lacking the
            ' result element gives Nothing here.
            Return CType(results(0),sdt_ws_003_out_cons_nfse_x_pnfse)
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
    Partial Public Class sdt_ws_003_in_cons_nfse_x_pnfse

        ''' <summary>
        ''' Always sent as xs:int, with 0 sent when never assigned, since no Specified member lets
        ''' the serializer omit it.
        ''' </summary>
        Private ws_003_in_prest_insc_seqField As Integer

        ''' <summary>
        ''' Omitted from the request while Nothing. Set values are sent as typed, so any formatting
        ''' the service expects must be applied by the caller.
        ''' </summary>
        Private ws_003_in_prest_cnpjField As String

        Private ws_003_in_pnfse_senhaField As String

        ''' <summary>
        ''' Unlike the cancel input, this type has no nfse_numero member. This Integer and
        ''' ws_003_in_pnfse_det_seq are always sent, as 0 when unset.
        ''' </summary>
        Private ws_003_in_pnfse_bloco_seqField As Integer

        Private ws_003_in_pnfse_det_seqField As Integer

        Private ws_003_in_pnfse_det_cod_valField As String

        ''' <summary>
        ''' Of the three inputs, only this one and the issue input carry this member; the cancel
        ''' input has none. When Nothing, the element is omitted.
        ''' </summary>
        Private ws_003_in_nfse_opcao_envio_e_mailField As String

        '''<remarks/>
        Public Property ws_003_in_prest_insc_seq() As Integer
            Get
                Return Me.ws_003_in_prest_insc_seqField
            End Get
            Set
                ' The setter has no check: any text, including Nothing, is stored and later
                ' serialized as is.
                Me.ws_003_in_prest_insc_seqField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_003_in_prest_cnpj() As String
            Get
                Return Me.ws_003_in_prest_cnpjField
            End Get
            Set
                Me.ws_003_in_prest_cnpjField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_003_in_pnfse_senha() As String
            Get
                Return Me.ws_003_in_pnfse_senhaField
            End Get
            Set
                Me.ws_003_in_pnfse_senhaField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_003_in_pnfse_bloco_seq() As Integer
            Get
                Return Me.ws_003_in_pnfse_bloco_seqField
            End Get
            Set
                Me.ws_003_in_pnfse_bloco_seqField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_003_in_pnfse_det_seq() As Integer
            Get
                Return Me.ws_003_in_pnfse_det_seqField
            End Get
            Set
                Me.ws_003_in_pnfse_det_seqField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_003_in_pnfse_det_cod_val() As String
            Get
                Return Me.ws_003_in_pnfse_det_cod_valField
            End Get
            Set
                Me.ws_003_in_pnfse_det_cod_valField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_003_in_nfse_opcao_envio_e_mail() As String
            Get
                Return Me.ws_003_in_nfse_opcao_envio_e_mailField
            End Get
            Set
                Me.ws_003_in_nfse_opcao_envio_e_mailField = value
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
    Partial Public Class sdt_ws_003_out_cons_nfse_x_pnfse

        ''' <summary>
        ''' All reply members are String, so callers convert them. A member missing from the reply
        ''' stays Nothing.
        ''' </summary>
        Private ws_003_out_status_retornoField As String

        ''' <summary>
        ''' The cancel reply has no member like this one, so code shared between replies must not
        ''' assume it exists in all three.
        ''' </summary>
        Private ws_003_out_codigo_retornoField As String

        Private ws_003_out_msg_retornoField As String

        ''' <summary>
        ''' Returned as text, while the cancel input takes Long, so passing it on needs a
        ''' conversion: CLng("1234") gives 1234. Text with non-digits makes that conversion throw
        ''' InvalidCastException.
        ''' </summary>
        Private ws_003_out_nfse_numeroField As String

        ''' <summary>
        ''' Text both here and in the cancel input, so it can be copied across unchanged.
        ''' </summary>
        Private ws_003_out_nfse_codigo_validacaoField As String

        ''' <summary>
        ''' Kept as raw text. This class applies no date parsing, so the caller chooses the format
        ''' and culture when converting.
        ''' </summary>
        Private ws_003_out_nfse_data_horaField As String

        ''' <summary>
        ''' Text here but SByte in the cancel input: "12" converts to 12, while anything above 127
        ''' throws OverflowException at the conversion.
        ''' </summary>
        Private ws_003_out_nfse_mes_p_aField As String

        ''' <summary>
        ''' Text here but Short in the cancel input, so a value over 32767 cannot be passed on.
        ''' </summary>
        Private ws_003_out_nfse_ano_p_aField As String

        ''' <summary>
        ''' Named cod_atividade here, whereas the issue reply's corresponding member is
        ''' codigo_atividade, so code reading both replies must use each name.
        ''' </summary>
        Private ws_003_out_nfse_cod_atividadeField As String

        ''' <summary>
        ''' Text here but Short in the cancel input, so convert it before assigning.
        ''' </summary>
        Private ws_003_out_nfse_codigo_especieField As String

        ''' <summary>
        ''' Kept as the service's text. Parsing it as a number depends on the decimal separator the
        ''' service uses and on the culture passed to the conversion.
        ''' </summary>
        Private ws_003_out_nfse_valor_issqnField As String

        ''' <summary>
        ''' Stored exactly as received; nothing here checks that it is a well-formed address.
        ''' </summary>
        Private ws_003_out_nfse_url_emissaoField As String

        '''<remarks/>
        Public Property ws_003_out_status_retorno() As String
            Get
                Return Me.ws_003_out_status_retornoField
            End Get
            Set
                ' Assigned by the serializer while reading the reply, so removing the setter would
                ' leave this member Nothing even when the element is present.
                Me.ws_003_out_status_retornoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_003_out_codigo_retorno() As String
            Get
                Return Me.ws_003_out_codigo_retornoField
            End Get
            Set
                Me.ws_003_out_codigo_retornoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_003_out_msg_retorno() As String
            Get
                Return Me.ws_003_out_msg_retornoField
            End Get
            Set
                Me.ws_003_out_msg_retornoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_003_out_nfse_numero() As String
            Get
                Return Me.ws_003_out_nfse_numeroField
            End Get
            Set
                Me.ws_003_out_nfse_numeroField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_003_out_nfse_codigo_validacao() As String
            Get
                Return Me.ws_003_out_nfse_codigo_validacaoField
            End Get
            Set
                Me.ws_003_out_nfse_codigo_validacaoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_003_out_nfse_data_hora() As String
            Get
                Return Me.ws_003_out_nfse_data_horaField
            End Get
            Set
                Me.ws_003_out_nfse_data_horaField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_003_out_nfse_mes_p_a() As String
            Get
                Return Me.ws_003_out_nfse_mes_p_aField
            End Get
            Set
                Me.ws_003_out_nfse_mes_p_aField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_003_out_nfse_ano_p_a() As String
            Get
                Return Me.ws_003_out_nfse_ano_p_aField
            End Get
            Set
                Me.ws_003_out_nfse_ano_p_aField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_003_out_nfse_cod_atividade() As String
            Get
                Return Me.ws_003_out_nfse_cod_atividadeField
            End Get
            Set
                Me.ws_003_out_nfse_cod_atividadeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_003_out_nfse_codigo_especie() As String
            Get
                Return Me.ws_003_out_nfse_codigo_especieField
            End Get
            Set
                Me.ws_003_out_nfse_codigo_especieField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_003_out_nfse_valor_issqn() As String
            Get
                Return Me.ws_003_out_nfse_valor_issqnField
            End Get
            Set
                Me.ws_003_out_nfse_valor_issqnField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ws_003_out_nfse_url_emissao() As String
            Get
                Return Me.ws_003_out_nfse_url_emissaoField
            End Get
            Set
                Me.ws_003_out_nfse_url_emissaoField = value
            End Set
        End Property

    End Class

End Namespace
