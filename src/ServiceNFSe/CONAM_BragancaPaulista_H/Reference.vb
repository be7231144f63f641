Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace CONAM_BragancaPaulista_H

    ''' <summary>
    ''' SOAP client of the CONAM (aws_nfe) service of Bragança Paulista (homologation). Each
    ''' operation wraps its SDT in ws_nfe.<OPERATION> of the NFe namespace, with the same element
    ''' names and actions as the hand-built requests of the other CONAM cities.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ws_nfeSoapBinding", [Namespace]:="NFe")>  _
    Partial Public Class ws_nfe
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The endpoint starts as the application setting of this reference; callers that keep the
        ''' address in the company's parameters replace Url before calling.
        ''' </summary>
        Public Sub New()
            ' The base constructor must come first in a VB constructor, before the endpoint is
            ' set.
            MyBase.New
            ' The address is read from the application settings when the instance is built.
            ' Assigning Url later on the instance overrides it for each following Invoke.
            Me.Url = Global.ServiceNFSe.My.MySettings.Default.ServiceNFSe_CONAM_BragancaPaulista_H_ws_nfe
        End Sub

        ''' <summary>
        ''' Sends a lot of RPS; returns its protocol.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("NFeaction/AWS_NFE.PROCESSARPS", RequestElementName:="ws_nfe.PROCESSARPS", ResponseElementName:="ws_nfe.PROCESSARPSResponse", RequestNamespace:="NFe", ResponseNamespace:="NFe", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PROCESSARPS(ByVal Sdt_processarpsin As Sdt_ProcessarpsIn) As <System.Xml.Serialization.XmlElementAttribute("Sdt_processarpsout")> Sdt_ProcessarpsOut
            ' The single argument is written as a child of the ws_nfe.PROCESSARPS wrapper in the
            ' NFe namespace. In wrapped literal style the child is named after the parameter,
            ' Sdt_processarpsin, so renaming the parameter changes the request XML. The SOAPAction
            ' header comes from the action in the attribute. Invoke resolves the method through
            ' the name string, which must stay equal to the function name.
            Dim results() As Object = Me.Invoke("PROCESSARPS", New Object() {Sdt_processarpsin})
            ' Slot 0 holds the Sdt_processarpsout element, read into Sdt_ProcessarpsOut. If the
            ' reply lacks that element the result is Nothing, so a caller checks it before reading
            ' Protocolo or Retorno. Faults are thrown by Invoke and never reach this cast.
            Return CType(results(0),Sdt_ProcessarpsOut)
        End Function

        ''' <summary>
        ''' Situation of a protocol.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("NFeaction/AWS_NFE.CONSULTAPROTOCOLO", RequestElementName:="ws_nfe.CONSULTAPROTOCOLO", ResponseElementName:="ws_nfe.CONSULTAPROTOCOLOResponse", RequestNamespace:="NFe", ResponseNamespace:="NFe", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CONSULTAPROTOCOLO(ByVal Sdt_consultaprotocoloin As SDT_ConsultaProtocoloIn) As <System.Xml.Serialization.XmlElementAttribute("Sdt_consultaprotocoloout")> SDT_ConsultaProtocoloOut
            ' The protocol query sends its SDT_ConsultaProtocoloIn under the element
            ' Sdt_consultaprotocoloin, taken from the parameter name, inside the
            ' ws_nfe.CONSULTAPROTOCOLO wrapper.
            Dim results() As Object = Me.Invoke("CONSULTAPROTOCOLO", New Object() {Sdt_consultaprotocoloin})
            ' The situation answer comes back typed. It is Nothing when the
            ' Sdt_consultaprotocoloout element is missing from the reply.
            Return CType(results(0),SDT_ConsultaProtocoloOut)
        End Function

        ''' <summary>
        ''' Notes generated for a protocol.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("NFeaction/AWS_NFE.CONSULTANOTASPROTOCOLO", RequestElementName:="ws_nfe.CONSULTANOTASPROTOCOLO", ResponseElementName:="ws_nfe.CONSULTANOTASPROTOCOLOResponse", RequestNamespace:="NFe", ResponseNamespace:="NFe", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CONSULTANOTASPROTOCOLO(ByVal Sdt_consultanotasprotocoloin As SDT_ConsultaProtocoloIn) As <System.Xml.Serialization.XmlElementAttribute("Sdt_consultanotasprotocoloout")> SDT_ConsultaNotasProtocoloOut
            ' This operation reuses the SDT_ConsultaProtocoloIn type, but the parameter name makes
            ' the element Sdt_consultanotasprotocoloin. The same filled object can therefore serve
            ' both protocol operations, while the wire name still differs between them.
            Dim results() As Object = Me.Invoke("CONSULTANOTASPROTOCOLO", New Object() {Sdt_consultanotasprotocoloin})
            ' The list of notes for the protocol is read into SDT_ConsultaNotasProtocoloOut from
            ' the Sdt_consultanotasprotocoloout element.
            Return CType(results(0),SDT_ConsultaNotasProtocoloOut)
        End Function

        ''' <summary>
        ''' Cancels one note.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("NFeaction/AWS_NFE.CANCELANOTAELETRONICA", RequestElementName:="ws_nfe.CANCELANOTAELETRONICA", ResponseElementName:="ws_nfe.CANCELANOTAELETRONICAResponse", RequestNamespace:="NFe", ResponseNamespace:="NFe", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CANCELANOTAELETRONICA(ByVal Sdt_cancelanfe As Sdt_CancelaNFE) As <System.Xml.Serialization.XmlElementAttribute("Sdt_retornocancelanfe")> Sdt_RetornoCancelaNFE
            ' The cancel request goes out as the element Sdt_cancelanfe, named after the
            ' parameter, inside the ws_nfe.CANCELANOTAELETRONICA wrapper, with its own action
            ' header.
            Dim results() As Object = Me.Invoke("CANCELANOTAELETRONICA", New Object() {Sdt_cancelanfe})
            ' The cancellation answer is read from Sdt_retornocancelanfe. It is Nothing when that
            ' element is absent.
            Return CType(results(0),Sdt_RetornoCancelaNFE)
        End Function

    End Class

    ''' <summary>
    ''' Lot of RPS sent by PROCESSARPS: the login and the SDTRPS block.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="NFe")>  _
    Partial Public Class Sdt_ProcessarpsIn

        ''' <summary>
        ''' XmlSerializer writes each public property of this class as a child element of the same
        ''' name in the NFe namespace. A property left Nothing is omitted from the request rather
        ''' than sent empty, so a lot without Login carries no login element at all.
        ''' </summary>
        Private loginField As Sdt_ProcessarpsInLogin

        ''' <summary>
        ''' SDTRPS holds the lot header, the notes and the totals. Everything the lot sends lives
        ''' below this one object.
        ''' </summary>
        Private sDTRPSField As Sdt_ProcessarpsInSDTRPS

        '''<remarks/>
        Public Property Login() As Sdt_ProcessarpsInLogin
            Get
                Return Me.loginField
            End Get
            Set
                ' The setter stores the reference it is given. Changes made to that Login object
                ' after assignment are still what gets serialized when PROCESSARPS runs.
                Me.loginField = value
            End Set
        End Property

        '''<remarks/>
        Public Property SDTRPS() As Sdt_ProcessarpsInSDTRPS
            Get
                Return Me.sDTRPSField
            End Get
            Set
                Me.sDTRPSField = value
            End Set
        End Property

    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="NFe")>  _
    Partial Public Class Sdt_ProcessarpsInLogin

        ''' <summary>
        ''' This login has the same two fields as the login types of the query and cancel requests,
        ''' but it is a distinct class. A filled instance of one cannot be assigned to another, so
        ''' each request builds its own login.
        ''' </summary>
        Private codigoUsuarioField As String

        ''' <summary>
        ''' Both login values are strings sent as written. An empty string yields an empty element,
        ''' while Nothing drops the element.
        ''' </summary>
        Private codigoContribuinteField As String

        '''<remarks/>
        Public Property CodigoUsuario() As String
            Get
                Return Me.codigoUsuarioField
            End Get
            Set
                Me.codigoUsuarioField = value
            End Set
        End Property

        '''<remarks/>
        Public Property CodigoContribuinte() As String
            Get
                Return Me.codigoContribuinteField
            End Get
            Set
                Me.codigoContribuinteField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Header of the lot, its notes (Reg20) and its totals (Reg90). Values travel as the text the
    ''' program formats.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="NFe")>  _
    Partial Public Class Sdt_ProcessarpsInSDTRPS

        ''' <summary>
        ''' Every header field is a String, so the year, month, dates and rate reach the service
        ''' exactly as the caller formatted them. Nothing here checks their format or range.
        ''' </summary>
        Private anoField As String

        Private mesField As String

        Private cPFCNPJField As String

        Private dTIniField As String

        Private dTFinField As String

        Private tipoTribField As String

        ''' <summary>
        ''' DtAdeSN and AlqIssSN_IP are separate elements whose names include the underscore and the
        ''' capitalisation shown. Renaming either property renames the element sent.
        ''' </summary>
        Private dtAdeSNField As String

        Private alqIssSN_IPField As String

        ''' <summary>
        ''' Versao goes out as text like the rest, so the caller supplies the exact version string
        ''' the service expects.
        ''' </summary>
        Private versaoField As String

        ''' <summary>
        ''' The notes are serialized as a Reg20 element holding one Reg20Item per array entry. Two
        ''' RPS give
        ''' &lt;Reg20&gt;&lt;Reg20Item&gt;…&lt;/Reg20Item&gt;&lt;Reg20Item&gt;…&lt;/Reg20Item&gt;&lt;/Reg20&gt;.
        ''' A Nothing array drops Reg20 altogether, an empty array sends it with no children, and
        ''' Nothing entries are skipped because IsNullable is false.
        ''' </summary>
        Private reg20Field As Sdt_ProcessarpsInSDTRPSReg20Item()

        ''' <summary>
        ''' Reg90 is filled on its own. Nothing in this class derives QtdRegNormal or the totals
        ''' from the Reg20 items, so the caller must keep them in step with the notes.
        ''' </summary>
        Private reg90Field As Sdt_ProcessarpsInSDTRPSReg90

        '''<remarks/>
        Public Property Ano() As String
            Get
                Return Me.anoField
            End Get
            Set
                Me.anoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Mes() As String
            Get
                Return Me.mesField
            End Get
            Set
                Me.mesField = value
            End Set
        End Property

        '''<remarks/>
        Public Property CPFCNPJ() As String
            Get
                Return Me.cPFCNPJField
            End Get
            Set
                Me.cPFCNPJField = value
            End Set
        End Property

        '''<remarks/>
        Public Property DTIni() As String
            Get
                Return Me.dTIniField
            End Get
            Set
                Me.dTIniField = value
            End Set
        End Property

        '''<remarks/>
        Public Property DTFin() As String
            Get
                Return Me.dTFinField
            End Get
            Set
                Me.dTFinField = value
            End Set
        End Property

        '''<remarks/>
        Public Property TipoTrib() As String
            Get
                Return Me.tipoTribField
            End Get
            Set
                Me.tipoTribField = value
            End Set
        End Property

        '''<remarks/>
        Public Property DtAdeSN() As String
            Get
                Return Me.dtAdeSNField
            End Get
            Set
                Me.dtAdeSNField = value
            End Set
        End Property

        '''<remarks/>
        Public Property AlqIssSN_IP() As String
            Get
                Return Me.alqIssSN_IPField
            End Get
            Set
                Me.alqIssSN_IPField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Versao() As String
            Get
                Return Me.versaoField
            End Get
            Set
                Me.versaoField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("Reg20Item", IsNullable:=false)>  _
        Public Property Reg20() As Sdt_ProcessarpsInSDTRPSReg20Item()
            Get
                Return Me.reg20Field
            End Get
            Set
                Me.reg20Field = value
            End Set
        End Property

        '''<remarks/>
        Public Property Reg90() As Sdt_ProcessarpsInSDTRPSReg90
            Get
                Return Me.reg90Field
            End Get
            Set
                Me.reg90Field = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' One RPS of the lot, with its withheld taxes (Reg30).
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="NFe")>  _
    Partial Public Class Sdt_ProcessarpsInSDTRPSReg20Item

        ''' <summary>
        ''' Each Reg20Item is one RPS, and every field is text. Money values such as VlNFS, VlDed,
        ''' VlBasCalc, VlIss and VlIssRet, and the rate AlqIss, are sent as the caller formatted
        ''' them, with no arithmetic done here.
        ''' </summary>
        Private tipoNFSField As String

        Private numRpsField As String

        Private serRpsField As String

        Private dtEmiField As String

        ''' <summary>
        ''' RetFonte is text, so whatever marker the caller uses for withholding is sent unchanged.
        ''' </summary>
        Private retFonteField As String

        Private codSrvField As String

        Private discrSrvField As String

        Private vlNFSField As String

        Private vlDedField As String

        Private discrDedField As String

        Private vlBasCalcField As String

        Private alqIssField As String

        Private vlIssField As String

        Private vlIssRetField As String

        ''' <summary>
        ''' The fields from CpfCnpTom on describe the service taker. The ones ending in LocPre
        ''' describe the place of service, with a parallel set of address elements.
        ''' </summary>
        Private cpfCnpTomField As String

        Private razSocTomField As String

        ''' <summary>
        ''' Element names follow the property spelling exactly, so the lowercase tom in TipoLogtom,
        ''' and the lowercase pre in SiglaUFLocpre further down, are part of the wire names.
        ''' </summary>
        Private tipoLogtomField As String

        Private logTomField As String

        Private numEndTomField As String

        Private complEndTomField As String

        Private bairroTomField As String

        Private munTomField As String

        Private siglaUFTomField As String

        Private cepTomField As String

        Private telefoneField As String

        Private inscricaoMunicipalField As String

        Private tipoLogLocPreField As String

        Private logLocPreField As String

        Private numEndLocPreField As String

        Private complEndLocPreField As String

        Private bairroLocPreField As String

        Private munLocPreField As String

        Private siglaUFLocpreField As String

        Private cepLocPreField As String

        ''' <summary>
        ''' The three e-mail addresses are separate optional elements. Any left Nothing is omitted,
        ''' so one address can be sent without the other two.
        ''' </summary>
        Private email1Field As String

        Private email2Field As String

        Private email3Field As String

        ''' <summary>
        ''' The withheld taxes of this RPS follow the same array rule as Reg20. Each entry becomes a
        ''' Reg30Item inside Reg30, Nothing entries are skipped, and a Nothing array omits Reg30.
        ''' </summary>
        Private reg30Field As Sdt_ProcessarpsInSDTRPSReg20ItemReg30Item()

        '''<remarks/>
        Public Property TipoNFS() As String
            Get
                Return Me.tipoNFSField
            End Get
            Set
                Me.tipoNFSField = value
            End Set
        End Property

        '''<remarks/>
        Public Property NumRps() As String
            Get
                Return Me.numRpsField
            End Get
            Set
                Me.numRpsField = value
            End Set
        End Property

        '''<remarks/>
        Public Property SerRps() As String
            Get
                Return Me.serRpsField
            End Get
            Set
                Me.serRpsField = value
            End Set
        End Property

        '''<remarks/>
        Public Property DtEmi() As String
            Get
                Return Me.dtEmiField
            End Get
            Set
                Me.dtEmiField = value
            End Set
        End Property

        '''<remarks/>
        Public Property RetFonte() As String
            Get
                Return Me.retFonteField
            End Get
            Set
                Me.retFonteField = value
            End Set
        End Property

        '''<remarks/>
        Public Property CodSrv() As String
            Get
                Return Me.codSrvField
            End Get
            Set
                Me.codSrvField = value
            End Set
        End Property

        '''<remarks/>
        Public Property DiscrSrv() As String
            Get
                Return Me.discrSrvField
            End Get
            Set
                Me.discrSrvField = value
            End Set
        End Property

        '''<remarks/>
        Public Property VlNFS() As String
            Get
                Return Me.vlNFSField
            End Get
            Set
                Me.vlNFSField = value
            End Set
        End Property

        '''<remarks/>
        Public Property VlDed() As String
            Get
                Return Me.vlDedField
            End Get
            Set
                Me.vlDedField = value
            End Set
        End Property

        '''<remarks/>
        Public Property DiscrDed() As String
            Get
                Return Me.discrDedField
            End Get
            Set
                Me.discrDedField = value
            End Set
        End Property

        '''<remarks/>
        Public Property VlBasCalc() As String
            Get
                Return Me.vlBasCalcField
            End Get
            Set
                Me.vlBasCalcField = value
            End Set
        End Property

        '''<remarks/>
        Public Property AlqIss() As String
            Get
                Return Me.alqIssField
            End Get
            Set
                Me.alqIssField = value
            End Set
        End Property

        '''<remarks/>
        Public Property VlIss() As String
            Get
                Return Me.vlIssField
            End Get
            Set
                Me.vlIssField = value
            End Set
        End Property

        '''<remarks/>
        Public Property VlIssRet() As String
            Get
                Return Me.vlIssRetField
            End Get
            Set
                Me.vlIssRetField = value
            End Set
        End Property

        '''<remarks/>
        Public Property CpfCnpTom() As String
            Get
                Return Me.cpfCnpTomField
            End Get
            Set
                Me.cpfCnpTomField = value
            End Set
        End Property

        '''<remarks/>
        Public Property RazSocTom() As String
            Get
                Return Me.razSocTomField
            End Get
            Set
                Me.razSocTomField = value
            End Set
        End Property

        '''<remarks/>
        Public Property TipoLogtom() As String
            Get
                Return Me.tipoLogtomField
            End Get
            Set
                Me.tipoLogtomField = value
            End Set
        End Property

        '''<remarks/>
        Public Property LogTom() As String
            Get
                Return Me.logTomField
            End Get
            Set
                Me.logTomField = value
            End Set
        End Property

        '''<remarks/>
        Public Property NumEndTom() As String
            Get
                Return Me.numEndTomField
            End Get
            Set
                Me.numEndTomField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ComplEndTom() As String
            Get
                Return Me.complEndTomField
            End Get
            Set
                Me.complEndTomField = value
            End Set
        End Property

        '''<remarks/>
        Public Property BairroTom() As String
            Get
                Return Me.bairroTomField
            End Get
            Set
                Me.bairroTomField = value
            End Set
        End Property

        '''<remarks/>
        Public Property MunTom() As String
            Get
                Return Me.munTomField
            End Get
            Set
                Me.munTomField = value
            End Set
        End Property

        '''<remarks/>
        Public Property SiglaUFTom() As String
            Get
                Return Me.siglaUFTomField
            End Get
            Set
                Me.siglaUFTomField = value
            End Set
        End Property

        '''<remarks/>
        Public Property CepTom() As String
            Get
                Return Me.cepTomField
            End Get
            Set
                Me.cepTomField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Telefone() As String
            Get
                Return Me.telefoneField
            End Get
            Set
                Me.telefoneField = value
            End Set
        End Property

        '''<remarks/>
        Public Property InscricaoMunicipal() As String
            Get
                Return Me.inscricaoMunicipalField
            End Get
            Set
                Me.inscricaoMunicipalField = value
            End Set
        End Property

        '''<remarks/>
        Public Property TipoLogLocPre() As String
            Get
                Return Me.tipoLogLocPreField
            End Get
            Set
                Me.tipoLogLocPreField = value
            End Set
        End Property

        '''<remarks/>
        Public Property LogLocPre() As String
            Get
                Return Me.logLocPreField
            End Get
            Set
                Me.logLocPreField = value
            End Set
        End Property

        '''<remarks/>
        Public Property NumEndLocPre() As String
            Get
                Return Me.numEndLocPreField
            End Get
            Set
                Me.numEndLocPreField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ComplEndLocPre() As String
            Get
                Return Me.complEndLocPreField
            End Get
            Set
                Me.complEndLocPreField = value
            End Set
        End Property

        '''<remarks/>
        Public Property BairroLocPre() As String
            Get
                Return Me.bairroLocPreField
            End Get
            Set
                Me.bairroLocPreField = value
            End Set
        End Property

        '''<remarks/>
        Public Property MunLocPre() As String
            Get
                Return Me.munLocPreField
            End Get
            Set
                Me.munLocPreField = value
            End Set
        End Property

        '''<remarks/>
        Public Property SiglaUFLocpre() As String
            Get
                Return Me.siglaUFLocpreField
            End Get
            Set
                Me.siglaUFLocpreField = value
            End Set
        End Property

        '''<remarks/>
        Public Property CepLocPre() As String
            Get
                Return Me.cepLocPreField
            End Get
            Set
                Me.cepLocPreField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Email1() As String
            Get
                Return Me.email1Field
            End Get
            Set
                Me.email1Field = value
            End Set
        End Property

        '''<remarks/>
        Public Property Email2() As String
            Get
                Return Me.email2Field
            End Get
            Set
                Me.email2Field = value
            End Set
        End Property

        '''<remarks/>
        Public Property Email3() As String
            Get
                Return Me.email3Field
            End Get
            Set
                Me.email3Field = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("Reg30Item", IsNullable:=false)>  _
        Public Property Reg30() As Sdt_ProcessarpsInSDTRPSReg20ItemReg30Item()
            Get
                Return Me.reg30Field
            End Get
            Set
                Me.reg30Field = value
            End Set
        End Property

    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="NFe")>  _
    Partial Public Class Sdt_ProcessarpsInSDTRPSReg20ItemReg30Item

        ''' <summary>
        ''' Each Reg30Item holds a tax code, rate and amount, all as text. Nothing here checks that
        ''' TributoValor agrees with TributoAliquota.
        ''' </summary>
        Private tributoSiglaField As String

        Private tributoAliquotaField As String

        Private tributoValorField As String

        '''<remarks/>
        Public Property TributoSigla() As String
            Get
                Return Me.tributoSiglaField
            End Get
            Set
                Me.tributoSiglaField = value
            End Set
        End Property

        '''<remarks/>
        Public Property TributoAliquota() As String
            Get
                Return Me.tributoAliquotaField
            End Get
            Set
                Me.tributoAliquotaField = value
            End Set
        End Property

        '''<remarks/>
        Public Property TributoValor() As String
            Get
                Return Me.tributoValorField
            End Get
            Set
                Me.tributoValorField = value
            End Set
        End Property

    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="NFe")>  _
    Partial Public Class Sdt_ProcessarpsInSDTRPSReg90

        ''' <summary>
        ''' The lot totals are plain strings. QtdRegNormal, QtdReg30 and the value sums are sent as
        ''' given, without being computed from the Reg20 or Reg30 arrays.
        ''' </summary>
        Private qtdRegNormalField As String

        Private valorNFSField As String

        Private valorISSField As String

        Private valorDedField As String

        Private valorIssRetTomField As String

        ''' <summary>
        ''' QtdReg30 counts tax lines across the lot, but no code here counts them. The caller has
        ''' to add up the Reg30 entries of every Reg20Item itself.
        ''' </summary>
        Private qtdReg30Field As String

        Private valorTributosField As String

        '''<remarks/>
        Public Property QtdRegNormal() As String
            Get
                Return Me.qtdRegNormalField
            End Get
            Set
                Me.qtdRegNormalField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ValorNFS() As String
            Get
                Return Me.valorNFSField
            End Get
            Set
                Me.valorNFSField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ValorISS() As String
            Get
                Return Me.valorISSField
            End Get
            Set
                Me.valorISSField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ValorDed() As String
            Get
                Return Me.valorDedField
            End Get
            Set
                Me.valorDedField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ValorIssRetTom() As String
            Get
                Return Me.valorIssRetTomField
            End Get
            Set
                Me.valorIssRetTomField = value
            End Set
        End Property

        '''<remarks/>
        Public Property QtdReg30() As String
            Get
                Return Me.qtdReg30Field
            End Get
            Set
                Me.qtdReg30Field = value
            End Set
        End Property

        '''<remarks/>
        Public Property ValorTributos() As String
            Get
                Return Me.valorTributosField
            End Get
            Set
                Me.valorTributosField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Answer to PROCESSARPS: the protocol, Retorno (true/false) and the messages.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="NFe")>  _
    Partial Public Class Sdt_ProcessarpsOut

        ''' <summary>
        ''' The PROCESSARPS answer is filled by the deserializer. An element missing from the reply
        ''' leaves its property Nothing rather than empty.
        ''' </summary>
        Private protocoloField As String

        ''' <summary>
        ''' Retorno is kept as text, so a caller tests it by string comparison rather than as a
        ''' Boolean.
        ''' </summary>
        Private retornoField As String

        ''' <summary>
        ''' Messages is Nothing when the reply has no Messages element, and an empty array when the
        ''' element is present with no Message children. Code that loops over it must allow for both
        ''' cases.
        ''' </summary>
        Private messagesField As Message()

        '''<remarks/>
        Public Property Protocolo() As String
            Get
                Return Me.protocoloField
            End Get
            Set
                Me.protocoloField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Retorno() As String
            Get
                Return Me.retornoField
            End Get
            Set
                Me.retornoField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("Message", IsNullable:=false)>  _
        Public Property Messages() As Message()
            Get
                Return Me.messagesField
            End Get
            Set
                Me.messagesField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' One message of an answer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="NFe")>  _
    Partial Public Class Message

        ''' <summary>
        ''' This message type is shared by all four answer types. Each entry carries an id, a type,
        ''' a description and LinErr, and all of them are text.
        ''' </summary>
        Private idField As String

        ''' <summary>
        ''' Type is an ordinary String property, unrelated to GetType. It is read and written as the
        ''' Type element.
        ''' </summary>
        Private typeField As String

        Private descriptionField As String

        ''' <summary>
        ''' LinErr is text. Turning it into a number is left to the caller.
        ''' </summary>
        Private linErrField As String

        '''<remarks/>
        Public Property Id() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Type() As String
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property

        '''<remarks/>
        Public Property LinErr() As String
            Get
                Return Me.linErrField
            End Get
            Set
                Me.linErrField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Protocol query, used by CONSULTAPROTOCOLO and CONSULTANOTASPROTOCOLO.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="NFe")>  _
    Partial Public Class SDT_ConsultaProtocoloIn

        ''' <summary>
        ''' This single request type serves both CONSULTAPROTOCOLO and CONSULTANOTASPROTOCOLO. Only
        ''' the element name around it changes between the two calls.
        ''' </summary>
        Private protocoloField As String

        ''' <summary>
        ''' The login is again a separate type of its own. It must be built for this request, as the
        ''' PROCESSARPS login cannot be assigned here.
        ''' </summary>
        Private loginField As SDT_ConsultaProtocoloInLogin

        '''<remarks/>
        Public Property Protocolo() As String
            Get
                Return Me.protocoloField
            End Get
            Set
                Me.protocoloField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Login() As SDT_ConsultaProtocoloInLogin
            Get
                Return Me.loginField
            End Get
            Set
                Me.loginField = value
            End Set
        End Property

    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="NFe")>  _
    Partial Public Class SDT_ConsultaProtocoloInLogin

        ''' <summary>
        ''' The login fields are the same as in the other login types, and the same rule applies:
        ''' Nothing omits an element, while an empty string sends it empty.
        ''' </summary>
        Private codigoUsuarioField As String

        Private codigoContribuinteField As String

        '''<remarks/>
        Public Property CodigoUsuario() As String
            Get
                Return Me.codigoUsuarioField
            End Get
            Set
                Me.codigoUsuarioField = value
            End Set
        End Property

        '''<remarks/>
        Public Property CodigoContribuinte() As String
            Get
                Return Me.codigoContribuinteField
            End Get
            Set
                Me.codigoContribuinteField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Situation of a protocol (PrtXSts) and the range it processed.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="NFe")>  _
    Partial Public Class SDT_ConsultaProtocoloOut

        ''' <summary>
        ''' Every field of the situation answer is a String, including those that read as counts or
        ''' sequence numbers. A caller must parse them before doing arithmetic.
        ''' </summary>
        Private retornoField As String

        ''' <summary>
        ''' PrtXSts holds the protocol situation as text. A caller compares it as a string.
        ''' </summary>
        Private prtXStsField As String

        Private prtCRps_1Field As String

        Private prtCRps_2Field As String

        Private prtLPrcIniField As String

        Private prtLFinGrvField As String

        ''' <summary>
        ''' PnfCNfe_1 and PnfCnfe_2 differ in case, and XmlSerializer matches element names
        ''' case-sensitively. Each property therefore binds only to the element with its exact
        ''' spelling.
        ''' </summary>
        Private pnfCNfe_1Field As String

        Private pnfCnfe_2Field As String

        ''' <summary>
        ''' This array is Nothing when the reply omits Messages. Check it before iterating.
        ''' </summary>
        Private messagesField As Message()

        '''<remarks/>
        Public Property Retorno() As String
            Get
                Return Me.retornoField
            End Get
            Set
                Me.retornoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property PrtXSts() As String
            Get
                Return Me.prtXStsField
            End Get
            Set
                Me.prtXStsField = value
            End Set
        End Property

        '''<remarks/>
        Public Property PrtCRps_1() As String
            Get
                Return Me.prtCRps_1Field
            End Get
            Set
                Me.prtCRps_1Field = value
            End Set
        End Property

        '''<remarks/>
        Public Property PrtCRps_2() As String
            Get
                Return Me.prtCRps_2Field
            End Get
            Set
                Me.prtCRps_2Field = value
            End Set
        End Property

        '''<remarks/>
        Public Property PrtLPrcIni() As String
            Get
                Return Me.prtLPrcIniField
            End Get
            Set
                Me.prtLPrcIniField = value
            End Set
        End Property

        '''<remarks/>
        Public Property PrtLFinGrv() As String
            Get
                Return Me.prtLFinGrvField
            End Get
            Set
                Me.prtLFinGrvField = value
            End Set
        End Property

        '''<remarks/>
        Public Property PnfCNfe_1() As String
            Get
                Return Me.pnfCNfe_1Field
            End Get
            Set
                Me.pnfCNfe_1Field = value
            End Set
        End Property

        '''<remarks/>
        Public Property PnfCnfe_2() As String
            Get
                Return Me.pnfCnfe_2Field
            End Get
            Set
                Me.pnfCnfe_2Field = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("Message", IsNullable:=false)>  _
        Public Property Messages() As Message()
            Get
                Return Me.messagesField
            End Get
            Set
                Me.messagesField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Notes generated for a protocol.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="NFe")>  _
    Partial Public Class SDT_ConsultaNotasProtocoloOut

        ''' <summary>
        ''' The notes answer pairs a Retorno flag and Messages with the list of generated notes.
        ''' </summary>
        Private retornoField As String

        Private messagesField As Message()

        ''' <summary>
        ''' Reg20 here is a different type from the Reg20 of the lot sent. Each entry maps one
        ''' generated note back to its RPS through NumRps.
        ''' </summary>
        Private reg20Field As SDT_ConsultaNotasProtocoloOutReg20Item()

        '''<remarks/>
        Public Property Retorno() As String
            Get
                Return Me.retornoField
            End Get
            Set
                Me.retornoField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("Message", IsNullable:=false)>  _
        Public Property Messages() As Message()
            Get
                Return Me.messagesField
            End Get
            Set
                Me.messagesField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("Reg20Item", IsNullable:=false)>  _
        Public Property Reg20() As SDT_ConsultaNotasProtocoloOutReg20Item()
            Get
                ' The getter returns Nothing when the reply had no Reg20 element, which can happen
                ' when no notes were generated. A caller checks this before reading entries.
                Return Me.reg20Field
            End Get
            Set
                Me.reg20Field = value
            End Set
        End Property

    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="NFe")>  _
    Partial Public Class SDT_ConsultaNotasProtocoloOutReg20Item

        ''' <summary>
        ''' Each item links a note number and series to its RPS number. The dates and the value are
        ''' kept as text, exactly as received.
        ''' </summary>
        Private numNfField As String

        Private serNfField As String

        Private codVernfField As String

        Private numRpsField As String

        Private dtEmiRPSField As String

        ''' <summary>
        ''' DtHrGerNf is a string, so any date parsing and its format are handled by the caller.
        ''' </summary>
        Private dtHrGerNfField As String

        Private vlNFSField As String

        Private razSocTomField As String

        '''<remarks/>
        Public Property NumNf() As String
            Get
                Return Me.numNfField
            End Get
            Set
                Me.numNfField = value
            End Set
        End Property

        '''<remarks/>
        Public Property SerNf() As String
            Get
                Return Me.serNfField
            End Get
            Set
                Me.serNfField = value
            End Set
        End Property

        '''<remarks/>
        Public Property CodVernf() As String
            Get
                Return Me.codVernfField
            End Get
            Set
                Me.codVernfField = value
            End Set
        End Property

        '''<remarks/>
        Public Property NumRps() As String
            Get
                Return Me.numRpsField
            End Get
            Set
                Me.numRpsField = value
            End Set
        End Property

        '''<remarks/>
        Public Property DtEmiRPS() As String
            Get
                Return Me.dtEmiRPSField
            End Get
            Set
                Me.dtEmiRPSField = value
            End Set
        End Property

        '''<remarks/>
        Public Property DtHrGerNf() As String
            Get
                Return Me.dtHrGerNfField
            End Get
            Set
                Me.dtHrGerNfField = value
            End Set
        End Property

        '''<remarks/>
        Public Property VlNFS() As String
            Get
                Return Me.vlNFSField
            End Get
            Set
                Me.vlNFSField = value
            End Set
        End Property

        '''<remarks/>
        Public Property RazSocTom() As String
            Get
                Return Me.razSocTomField
            End Get
            Set
                Me.razSocTomField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Cancellation request of one note.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="NFe")>  _
    Partial Public Class Sdt_CancelaNFE

        ''' <summary>
        ''' The cancel request nests a login and the note to cancel. Each is written as its own
        ''' child element, and a Nothing part is omitted.
        ''' </summary>
        Private loginField As Sdt_CancelaNFELogin

        Private notaField As Sdt_CancelaNFENota

        '''<remarks/>
        Public Property Login() As Sdt_CancelaNFELogin
            Get
                Return Me.loginField
            End Get
            Set
                Me.loginField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Nota() As Sdt_CancelaNFENota
            Get
                Return Me.notaField
            End Get
            Set
                Me.notaField = value
            End Set
        End Property

    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="NFe")>  _
    Partial Public Class Sdt_CancelaNFELogin

        ''' <summary>
        ''' The cancel login is one more separate type with the same two fields. It is built per
        ''' request.
        ''' </summary>
        Private codigoUsuarioField As String

        Private codigoContribuinteField As String

        '''<remarks/>
        Public Property CodigoUsuario() As String
            Get
                Return Me.codigoUsuarioField
            End Get
            Set
                Me.codigoUsuarioField = value
            End Set
        End Property

        '''<remarks/>
        Public Property CodigoContribuinte() As String
            Get
                Return Me.codigoContribuinteField
            End Get
            Set
                Me.codigoContribuinteField = value
            End Set
        End Property

    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="NFe")>  _
    Partial Public Class Sdt_CancelaNFENota

        ''' <summary>
        ''' Every field identifying the note is text: its series and number, the RPS series and
        ''' number, and the value. The service receives exactly what the caller set.
        ''' </summary>
        Private serieNotaField As String

        Private numeroNotaField As String

        Private serieRPSField As String

        Private numeroRpsField As String

        Private valorNotaField As String

        ''' <summary>
        ''' MotivoCancelamento is free text, sent as given. It is escaped automatically if it
        ''' contains XML characters.
        ''' </summary>
        Private motivoCancelamentoField As String

        ''' <summary>
        ''' PodeCancelarGuia is a string rather than a Boolean, so the caller supplies the literal
        ''' text the service expects.
        ''' </summary>
        Private podeCancelarGuiaField As String

        '''<remarks/>
        Public Property SerieNota() As String
            Get
                Return Me.serieNotaField
            End Get
            Set
                Me.serieNotaField = value
            End Set
        End Property

        '''<remarks/>
        Public Property NumeroNota() As String
            Get
                Return Me.numeroNotaField
            End Get
            Set
                Me.numeroNotaField = value
            End Set
        End Property

        '''<remarks/>
        Public Property SerieRPS() As String
            Get
                Return Me.serieRPSField
            End Get
            Set
                Me.serieRPSField = value
            End Set
        End Property

        '''<remarks/>
        Public Property NumeroRps() As String
            Get
                Return Me.numeroRpsField
            End Get
            Set
                Me.numeroRpsField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ValorNota() As String
            Get
                Return Me.valorNotaField
            End Get
            Set
                Me.valorNotaField = value
            End Set
        End Property

        '''<remarks/>
        Public Property MotivoCancelamento() As String
            Get
                Return Me.motivoCancelamentoField
            End Get
            Set
                Me.motivoCancelamentoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property PodeCancelarGuia() As String
            Get
                Return Me.podeCancelarGuiaField
            End Get
            Set
                Me.podeCancelarGuiaField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Answer to a cancellation.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="NFe")>  _
    Partial Public Class Sdt_RetornoCancelaNFE

        ''' <summary>
        ''' The cancellation answer has the same Retorno and Messages shape as the other answers,
        ''' read as text.
        ''' </summary>
        Private retornoField As String

        Private messagesField As Message()

        '''<remarks/>
        Public Property Retorno() As String
            Get
                Return Me.retornoField
            End Get
            Set
                Me.retornoField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("Message", IsNullable:=false)>  _
        Public Property Messages() As Message()
            Get
                ' The getter returns Nothing when the answer carried no Messages element, so a
                ' caller checks before looping over it.
                Return Me.messagesField
            End Get
            Set
                Me.messagesField = value
            End Set
        End Property

    End Class

End Namespace
