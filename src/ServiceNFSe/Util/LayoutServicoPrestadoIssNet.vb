Namespace Util
''' <summary>
''' Options of the ISSNet export of services rendered.
''' </summary>
Public Class LayoutServicoPrestadoIssNet

    ''' <summary>
    ''' Cities (as in Empresas.Município, any letter case) whose ISSNet takes the export.
    ''' </summary>
    Public Shared ReadOnly Property ListaCidadesUtilizamExportacaoServicoIssNet As HashSet(Of String)
        Get
            Return New HashSet(Of String)({"PRAIA GRANDE", "RIBEIRÃO PRETO", "RIBEIRAO PRETO"}, StringComparer.OrdinalIgnoreCase)
        End Get
    End Property

    ''' <summary>
    ''' Document models of the export (code, description) for the configuration combo.
    ''' </summary>
    Public Shared Function ListaModelosDocumentosIssNet() As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {
            {"NFSE", "Nota Fiscal de Serviços Eletrônica"},
            {"RPS", "Recibo Provisório de Serviços"},
            {"NF", "Nota Fiscal de Serviços Convencional"},
            {"CF", "Cupom Fiscal"},
            {"REC", "Recibo"}}
    End Function

End Class
End Namespace
