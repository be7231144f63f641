' Holds one municipality's service settings per instance, plus a shared list of such records that
' the lookup function searches. RetonaItemPrefeitura calls CriarListaPrefeituras, filters the
' shared list by provider name and IBGE code, and falls back to a generic entry. It then reads one
' URL from the first match and empties the list. Each lookup sees only what the list holds after
' CriarListaPrefeituras runs, and leaves it empty afterwards.
Imports ServiceNFSe.Util

Namespace Util
Partial Public Class Prefeituras
    Private _NomeMunicipio As String
    Private _Ibge As String
    Private _NomePrestadora As String
    Private _WebServiceProducao As String
    Private _WebServiceHomologacao As String
    Private _UrlAutenticidadeProducao As String
    Private _UrlAutenticidadeHomologacao As String
    ''' <summary>
    ''' Compared with "Upload Arquivo" in the lookup, and entries with that value yield no URL.
    ''' </summary>
    Private _ImportacaoArquivo As String
    ''' <summary>
    ''' Shared by every instance and caller, and cleared at the end of every RetonaItemPrefeitura
    ''' call.
    ''' </summary>
    Private Shared _ListaPrefeituras As List(Of Prefeituras) = New List(Of Prefeituras)
    Public Property NomeMunicipio() As String
        Get
            Return _NomeMunicipio
        End Get
        Set(ByVal value As String)
            _NomeMunicipio = value
        End Set
    End Property
    Public Property Ibge() As String
        Get
            Return _Ibge
        End Get
        Set(ByVal value As String)
            _Ibge = value
        End Set
    End Property
    Public Property NomePrestadora() As String
        Get
            Return _NomePrestadora
        End Get
        Set(ByVal value As String)
            _NomePrestadora = value
        End Set
    End Property
    Public Property WebServiceProducao() As String
        Get
            Return _WebServiceProducao
        End Get
        Set(ByVal value As String)
            _WebServiceProducao = value
        End Set
    End Property
    Public Property WebServiceHomologacao() As String
        Get
            Return _WebServiceHomologacao
        End Get
        Set(ByVal value As String)
            _WebServiceHomologacao = value
        End Set
    End Property
    Public Property UrlAutenticidadeProducao() As String
        Get
            Return _UrlAutenticidadeProducao
        End Get
        Set(ByVal value As String)
            _UrlAutenticidadeProducao = value
        End Set
    End Property
    Public Property UrlAutenticidadeHomologacao() As String
        Get
            Return _UrlAutenticidadeHomologacao
        End Get
        Set(ByVal value As String)
            _UrlAutenticidadeHomologacao = value
        End Set
    End Property
    Public Property ImportacaoArquivo() As String
        Get
            Return _ImportacaoArquivo
        End Get
        Set(ByVal value As String)
            _ImportacaoArquivo = value
        End Set
    End Property

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Unless given, ImportacaoArquivo defaults to "Web Service", which lets the lookup return this
    ''' entry's URLs.
    ''' </summary>
    Public Sub New(nomeMunicipio As String, ibge As String, nomePrestadora As String, webServiceProducao As String, webServiceHomologacao As String, urlAutenticidadeProducao As String, urlAutenticidadeHomologacao As String, Optional importacaoArquivo As String = "Web Service")
        Me.NomeMunicipio = nomeMunicipio
        Me.Ibge = ibge
        Me.NomePrestadora = nomePrestadora
        Me.WebServiceProducao = webServiceProducao
        Me.WebServiceHomologacao = webServiceHomologacao
        Me.UrlAutenticidadeProducao = urlAutenticidadeProducao
        Me.UrlAutenticidadeHomologacao = urlAutenticidadeHomologacao
        Me.ImportacaoArquivo = importacaoArquivo
    End Sub

    ''' <summary>
    ''' The setter replaces the whole shared list, and the lookup reads and clears whichever list is
    ''' current.
    ''' </summary>
    Public Shared Property ListaPrefeituras() As List(Of Prefeituras)
        Get
            Return _ListaPrefeituras
        End Get
        Set
            _ListaPrefeituras = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string when no entry matches, when the first match is marked "Upload
    ''' Arquivo", or when the item is not one of the four URL kinds handled below.
    ''' </summary>
    Public Shared Function RetonaItemPrefeitura(ByVal item As Enumeradores.ItemPrefeitura) As String
        Dim retorno As String = String.Empty
        CriarListaPrefeituras()
        Dim _lista As List(Of Prefeituras)
        ' Ibge matching is substring containment, not equality, and And evaluates both conditions
        ' for every entry.
        _lista = ListaPrefeituras.FindAll(Function(p) p.NomePrestadora = vPrestadora And p.Ibge.Contains(dadosEmpresa.IBGE))
        If _lista.Count.Equals(0) Then
            ' Falls back to any entry of the same provider whose municipality name contains
            ' "GENÉRICO". For example, if no entry's Ibge contains the company code, the generic
            ' entry's URLs are used.
            _lista = ListaPrefeituras.FindAll(Function(p) p.NomePrestadora = vPrestadora And p.NomeMunicipio.Contains("GENÉRICO"))
        End If

        ' Only the first match is consulted, and later matches are ignored.
        If _lista.Any AndAlso (_lista.Count > 0 And Not _lista(0).ImportacaoArquivo.Equals("Upload Arquivo")) Then
            Select Case item
                Case Enumeradores.ItemPrefeitura.WebServiceProducao
                    retorno = _lista(0).WebServiceProducao.ToString
                Case Enumeradores.ItemPrefeitura.WebServiceHomologacao
                    retorno = _lista(0).WebServiceHomologacao.ToString
                Case Enumeradores.ItemPrefeitura.UrlAutenticidadeProducao
                    retorno = _lista(0).UrlAutenticidadeProducao.ToString
                Case Enumeradores.ItemPrefeitura.UrlAutenticidadeHomologacao
                    retorno = _lista(0).UrlAutenticidadeHomologacao.ToString
            End Select
        End If
        ' Clears the shared list even when nothing matched.
        ListaPrefeituras.Clear()
        Return retorno
    End Function
End Class
End Namespace
