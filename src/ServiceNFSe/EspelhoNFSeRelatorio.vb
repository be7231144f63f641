Imports System.IO
Imports System.Text
Imports DevExpress.XtraReports.UI

''' <summary>
''' The NFS-e mirror in the layout the user edits and keeps in the configuration
''' (ParametrosNFSe.RelatorioDevExpressArray); the data are NotaEspelhoView rows.
''' </summary>
Public Class EspelhoNFSeRelatorio
    Inherits DevExpress.XtraReports.UI.XtraReport

    ''' <summary>
    ''' Replaces the report's layout with the one saved in the configuration. When nothing is saved,
    ''' the report stays empty.
    ''' </summary>
    Public Sub CarregarLayout()
        If (Not Util.Funcoes.dadosConfigurador.RelatorioDevExpressArray Is Nothing) Then
            Using localstream = New MemoryStream(Encoding.UTF8.GetBytes(Encoding.UTF8.GetString(Util.Funcoes.dadosConfigurador.RelatorioDevExpressArray)))
                DevExpress.Utils.DeserializationSettings.RegisterTrustedClass(GetType(Models.NotaEspelhoView))
                MyBase.LoadLayoutFromXml(localstream, False)
            End Using
        End If
    End Sub
End Class
