Imports System.IO
Imports System.Text
Imports DevExpress.XtraReports.UI

''' <summary>
''' The risk-management report (Gestão de Risco): its layout is the one the user keeps in the
''' configuration (ParametrosNFSe.RelatorioGestaoRisco); the data are RelatorioGestaoRiscoView rows.
''' </summary>
Public Class RelatorioGestaoRisco
    Inherits DevExpress.XtraReports.UI.XtraReport

    ''' <summary>
    ''' Replaces the report's layout with the one saved in the configuration. When nothing is saved,
    ''' the report stays empty.
    ''' </summary>
    Public Sub CarregarLayout()
        If (Not Util.Funcoes.dadosConfigurador.RelatorioGestaoRisco Is Nothing) Then
            Using localstream = New MemoryStream(Encoding.UTF8.GetBytes(Encoding.UTF8.GetString(Util.Funcoes.dadosConfigurador.RelatorioGestaoRisco)))
                DevExpress.Utils.DeserializationSettings.RegisterTrustedClass(GetType(Models.RelatorioGestaoRiscoView))
                MyBase.LoadLayoutFromXml(localstream, False)
            End Using
        End If
    End Sub
End Class
