' Builds report data for issued service invoices and turns stored codes into display text.
' ListarNotaDadosRelatorioVisualizacao selects the rows for one invoice number of one company. The
' private helpers translate CNAE codes, service item codes, taxation nature, exigibility and
' operation nature into descriptions, returning an empty string for unknown codes. ValidaValor and
' ValidaPercentual read the same UtilizarDevExpress setting, so deduction amounts and rates change
' together when that flag changes.
Imports BetterEditBox
Imports ClosedXML.Excel
Imports ServiceNFSe.SharedClasses
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Imports Newtonsoft.Json.Linq
Imports ServiceNFSe.Models
Imports ServiceNFSe.Classes
Imports Ixnevel.ISS
Imports Newtonsoft.Json
Imports DevExpress.XtraPrinting
Imports System.Web
Imports System.Globalization

Namespace Models
Partial Public Class NotaDadosRelatorio

#Region "ROTINAS RELATÓRIO"

    ''' <summary>
    ''' Both arguments must be numeric text. CInt throws InvalidCastException on non-numeric text,
    ''' and Long.Parse throws FormatException or OverflowException, before any query is built.
    ''' </summary>
    Public Shared Function ListarNotaDadosRelatorioVisualizacao(codEmpresa As String, ultimaNota As String) As List(Of NotaDadosRelatorio)
        Dim empresa As Integer = CInt(codEmpresa)
        Dim numeroNota As Long = Long.Parse(ultimaNota, NumberStyles.Integer, CultureInfo.InvariantCulture)
        ' The parsed numbers are formatted with the invariant culture, so only digits and an
        ' optional minus sign reach the filter text. The filter names columns through the RPS
        ' alias, so the query that ListarNotaDadosRelatorio appends it to must expose that alias.
        Dim wheres As String = $"WHERE RPS.CodEmpresa = {empresa.ToString(CultureInfo.InvariantCulture)} AND RPS.NumeroNfse = {numeroNota.ToString(CultureInfo.InvariantCulture)}"
        Return ListarNotaDadosRelatorio(empresa, wheres)
    End Function

    ''' <summary>
    ''' The input must not be Nothing, because PadLeft is called on it directly. Matching is exact
    ''' text comparison against the seven-character codes below.
    ''' </summary>
    Private Shared Function RetornaDescricaoCnae(codigoCnae As String) As String

        ' Short codes are left-padded with zeros and long ones cut to seven characters. For
        ' example, "80111010" becomes "8011101" and matches, while "802000" becomes "0802000" and
        ' matches nothing.
        codigoCnae = Left(codigoCnae.PadLeft(7, "0"c), 7)
        Select Case codigoCnae
            Case "8011101"
                Return "Atividades de vigilância e segurança privada"
            Case "8020000"
                Return "Atividades de monitoramento de sistemas de segurança"
            Case "8020001"
                Return "Atividades de monitoramento de sistemas de segurança eletrônico"
            Case "8020002"
                Return "Outras atividades de serviços de segurança"
            Case "6399200"
                Return "Outras atividades de prestação de serviços de informação não especificadas anteriormente"
            Case "7020400"
                Return "Atividades de consultoria em gestão empresarial, exceto consultoria técnica específica"
            Case "7490199"
                Return "Outras atividades profissionais, científicas e técnicas não especificadas anteriormente"
            Case "9609299"
                Return "Outras atividades de serviços pessoais não especificadas anteriormente"
            Case "3312102"
                Return "Manutenção e reparação de aparelhos e instrumentos de medida, teste e controle"
            Case "3312103"
                Return "Manutenção e reparação de aparelhos eletromédicos e eletroterapêuticos e equipamentos de irradiação"
            Case "3312104"
                Return "Manutenção e reparação de equipamentos e instrumentos ópticos"
            Case "3313901"
                Return "Manutenção e reparação de geradores, transformadores e motores elétricos"
            Case "3313902"
                Return "Manutenção e reparação de baterias e acumuladores elétricos, exceto para veículos"
            Case "3314701"
                Return "Manutenção e reparação de máquinas motrizes não-elétricas"
            Case "3314702"
                Return "Manutenção e reparação de equipamentos hidráulicos e pneumáticos, exceto válvulas"
            Case "3314710"
                Return "Manutenção e reparação de máquinas e equipamentos para uso geral não especificados anteriormente"
            Case "3314713"
                Return "Manutenção e reparação de máquinas-ferramenta"
            Case "3314721"
                Return "Manutenção e reparação de máquinas e aparelhos para a indústria de celulose, papel e papelão e artefatos"
            Case "4322303"
                Return "Instalações de sistema de prevenção contra incêndio"
            Case "4321500"
                Return "Instalação e manutenção elétrica"
            Case "4329103"
                Return "Instalação, manutenção e reparação de elevadores, escadas e esteiras rolantes, exceto de fabricação própria"
            Case "4751202"
                Return "Recarga de cartuchos para equipamentos de informática"
            Case "9529105"
                Return "Reparação de artigos do mobiliário"
            Case "3313999"
                Return "Manutenção e reparação de máquinas, aparelhos e materiais elétricos não especificados anteriormente"
            Case "3319800"
                Return "Manutenção e reparação de equipamentos e produtos não especificados anteriormente"
            Case "4520007"
                Return "Serviços de instalação, manutenção e reparação de acessórios para veículos automotores"
            Case "6190699"
                Return "Outras atividades de telecomunicações não especificadas anteriormente"
            Case "9512600"
                Return "Reparação e manutenção de equipamentos de comunicação"
            Case "9521500"
                Return "Reparação e manutenção de equipamentos eletroeletrônicos de uso pessoal e doméstico"
            Case "9529199"
                Return "Reparação e manutenção de outros objetos e equipamentos pessoais e domésticos não especificados anteriormente"
            Case "3329599"
                Return "Instalação de outros equipamentos não especificados anteriormente"
            Case "8121400"
                Return "Limpeza em prédios e em domicílios"
            Case "3702900"
                Return "Atividades relacionadas a esgoto, exceto a gestão de redes"
            Case "8129000"
                Return "Atividades de limpeza não especificadas anteriormente"
            Case "8211300"
                Return "Serviços combinados de escritório e apoio administrativo"
            Case "4329105"
                Return "Tratamentos térmicos, acústicos ou de vibração"
            Case "5320201"
                Return "Serviços de malote não realizados pelo correio nacional"
            Case "3101007"
                Return "Instalações elétricas em bens imóveis"
            Case "1401001"
                Return "Lubrificação, limpeza, lustração, revisão, conserto, restauração, blindagem, manutenção e conservação de motores, máquinas, aparelhos, equipamentos ou de qualquer objeto (exceto peças e partes empregadas, que ficam sujeitas ao ICMS)."
            Case "8111700"
                Return "Serviço de Recepção Em Prédios"
            Case "8130300"
                Return "Atividades paisagísticas, pode ser MEI de acordo com as leis atuais."
            Case "7739099"
                Return "Aluguel de Outras Máquinas e Equipamentos Comerciais e Industriais Não Especificados Anteriormente, Sem Operador"
            Case "4789099"
                Return "Comércio varejista de outros produtos não especificados anteriormente, pode ser MEI de acordo com as leis atuais."
            Case "8299799"
                Return "Serviços de Administração Em Geral"
            Case "4751201"
                Return "Comércio Varejista Especializado de Equipamentos e Suprimentos de Informática"
            ' An unlisted code yields an empty description rather than an error.
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' When UtilizarDevExpress is off, the value comes back unchanged whatever deduz says. When it
    ''' is on, a value that is not deducted becomes 0. With the flag on, (False, 150) gives 0 and
    ''' (True, 150) gives 150. With the flag off, both give 150.
    ''' </summary>
    Private Shared Function ValidaValor(deduz As Boolean, valor As Double) As Double

        If Not Util.Funcoes.dadosConfigurador.UtilizarDevExpress Then Return valor
        If Not deduz Then Return 0
        Return valor
    End Function

    ''' <summary>
    ''' The value is zeroed first by ValidaValor and then, only in DevExpress mode, turned into a
    ''' fraction when it is positive. With the flag on, (True, 5) gives 0.05 and (False, 5) gives 0.
    ''' With the flag off, 5 stays 5. Zero and negative values are never divided.
    ''' </summary>
    Private Shared Function ValidaPercentual(deduz As Boolean, valor As Double) As Double
        valor = ValidaValor(deduz, valor)
        If Util.Funcoes.dadosConfigurador.UtilizarDevExpress AndAlso valor > 0 Then
            Return valor / 100
        End If
        Return valor
    End Function

    ''' <summary>
    ''' Dots are removed only for the hard-coded comparison. For example, "14.01" becomes "1401" and
    ''' is answered without a database query.
    ''' </summary>
    Public Shared Function RetornarDescricaoServico(codigo As String) As String
        Dim codigoLimpo As String = codigo.Replace(".", "")

        Select Case codigoLimpo
            Case "1102" : Return "Vigilância, segurança ou monitoramento de bens e pessoas"
            Case "1009" : Return "Representação de qualquer natureza, inclusive comercial"
            Case "2801" : Return "Serviços de avaliação de bens e serviços de qualquer natureza"
            Case "1401" : Return "Lubrificação, limpeza, lustração, revisão, carga e recarga, conserto, restauração, blindagem, manutenção e conservação de máquinas, veículos, aparelhos, equipamentos, motores, elevadores ou de qualquer objeto (exceto peças e partes empregadas, que ficam sujeitas ao ICMS)"
            Case Else
                ' The original text, dots included, is what gets parsed, so "7.02" becomes the
                ' decimal 7.02. Text with more than one dot, or with a thousands separator, throws
                ' FormatException.
                Dim codigoNumerico As Decimal = Decimal.Parse(codigo, NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture)
                ' The lookup takes the first matching row of TipoServiços. The NOLOCK hint reads
                ' without taking shared locks.
                Return CStr(Util.Funcoes.pesquisa("TOP 1 Descrição", "TipoServiços WITH (NOLOCK)", $"Código = {codigoNumerico.ToString(CultureInfo.InvariantCulture)}"))
        End Select
    End Function

    ''' <summary>
    ''' The argument must not be Nothing, since Equals is called on it before the blank check. Empty
    ''' or whitespace text is treated like "1". Comparison is exact, so "01" or " 2" fall through to
    ''' an empty string.
    ''' </summary>
    Private Shared Function RetornaNaturezaTributacao(natureza As String) As String
        If natureza.Equals("1") OrElse String.IsNullOrWhiteSpace(natureza) Then
            Return "Tributação no município"
        ElseIf natureza.Equals("2") Then
            Return "Tributação fora do município"
        ElseIf natureza.Equals("3") Then
            Return "Isenção"
        ElseIf natureza.Equals("4") Then
            Return "Imune"
        ElseIf natureza.Equals("5") Then
            Return "Exigibilidade suspensa por decisão judicial"
        ElseIf natureza.Equals("6") Then
            Return "Exigibilidade suspensa por procedimento administrativo"
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' The same rules apply as for the taxation nature: blank counts as "1", Nothing is not
    ''' accepted, and only the exact texts "1" to "7" produce a description.
    ''' </summary>
    Private Shared Function RetornaNaturezaExigibilidade(natureza As String) As String
        If natureza.Equals("1") OrElse String.IsNullOrWhiteSpace(natureza) Then
            Return "Exigível"
        ElseIf natureza.Equals("2") Then
            Return "Não incidência"
        ElseIf natureza.Equals("3") Then
            Return "Isenção"
        ElseIf natureza.Equals("4") Then
            Return "Exportação"
        ElseIf natureza.Equals("5") Then
            Return "Imunidade"
        ElseIf natureza.Equals("6") Then
            Return "Exigibilidade suspensa por decisão judicial"
        ElseIf natureza.Equals("7") Then
            Return "Exigibilidade suspensa por procedimento administrativo"
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' The set of valid natures and their wording depend on the provider and the municipality's
    ''' IBGE code, both passed to ParametrosNFSE.RetornaNaturezaOperacao.
    ''' </summary>
    Private Shared Function RetornaNaturezaDescricao(natureza As String, prestadora As Enumeradores.Prestadora, ibge As String) As String
        Dim dicNatureza = ParametrosNFSE.RetornaNaturezaOperacao(prestadora, ibge)
        ' Checking the key first makes an unknown nature return an empty string instead of raising
        ' KeyNotFoundException from Item.
        If Not dicNatureza.Keys.Contains(natureza) Then Return String.Empty
        Return dicNatureza.Item(natureza)
    End Function
#End Region

End Class
End Namespace
