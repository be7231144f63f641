Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace FISSLEX_ConsultarNFSe

    ''' <summary>
    ''' Request of the FISSLEX NFS-e query (ABRASF 1.0 ConsultarNfseEnvio): the provider and the
    ''' emission period. Fisslex.ConsultarNfse builds it and Fisslex.TransmitirServicos sends it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.abrasf.org.br/ABRASF/arquivos/nfse.xsd"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.abrasf.org.br/ABRASF/arquivos/nfse.xsd", IsNullable:=false)>  _
    Partial Public Class ConsultarNfseEnvio

        ''' <summary>
        ''' Backing field for Prestador. XmlSerializer writes it as the Prestador element in the
        ''' ABRASF namespace, and leaves the element out of the request when the field is Nothing.
        ''' </summary>
        Private prestadorField As tcIdentificacaoPrestador

        ''' <summary>
        ''' Backing field for PeriodoEmissao. Its class is an anonymous schema type, so the XML
        ''' carries only the PeriodoEmissao element name and no type name of its own.
        ''' </summary>
        Private periodoEmissaoField As ConsultarNfseEnvioPeriodoEmissao

        '''<remarks/>
        Public Property Prestador() As tcIdentificacaoPrestador
            Get
                ' The accessors only pass the value through. No check or formatting happens here,
                ' so the request carries exactly what the caller assigned.
                Return Me.prestadorField
            End Get
            Set
                Me.prestadorField = value
            End Set
        End Property

        '''<remarks/>
        Public Property PeriodoEmissao() As ConsultarNfseEnvioPeriodoEmissao
            Get
                Return Me.periodoEmissaoField
            End Get
            Set
                Me.periodoEmissaoField = value
            End Set
        End Property

    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.abrasf.org.br/ABRASF/arquivos/nfse.xsd")>  _
    Partial Public Class tcIdentificacaoPrestador

        ''' <summary>
        ''' Plain text with no digit or length check here, so the CNPJ is serialized exactly as set.
        ''' A Nothing value omits the Cnpj element.
        ''' </summary>
        Private cnpjField As String

        ''' <summary>
        ''' A Nothing value likewise omits the InscricaoMunicipal element instead of writing an
        ''' empty one.
        ''' </summary>
        Private inscricaoMunicipalField As String

        '''<remarks/>
        Public Property Cnpj() As String
            Get
                Return Me.cnpjField
            End Get
            Set
                Me.cnpjField = value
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

    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.abrasf.org.br/ABRASF/arquivos/nfse.xsd")>  _
    Partial Public Class ConsultarNfseEnvioPeriodoEmissao

        ''' <summary>
        ''' Date is a value type, so an unset start date holds Date.MinValue and is still serialized
        ''' rather than omitted.
        ''' </summary>
        Private dataInicialField As Date

        ''' <summary>
        ''' Nothing in this class checks that DataFinal is not earlier than DataInicial.
        ''' </summary>
        Private dataFinalField As Date

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
        Public Property DataInicial() As Date
            Get
                ' The DataType "date" on this property makes XmlSerializer write only the
                ' yyyy-MM-dd part, so any time of day on the value is dropped from the request.
                Return Me.dataInicialField
            End Get
            Set
                Me.dataInicialField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
        Public Property DataFinal() As Date
            Get
                Return Me.dataFinalField
            End Get
            Set
                Me.dataFinalField = value
            End Set
        End Property

    End Class

End Namespace
