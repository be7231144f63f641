' Obtains the certificate the application signs with, and converts certificates to and from
' password-protected Base64 PFX text. RetornarCertificado uses the Base64 certificate in the
' configuration data when present, decoding it through ConverteBase64X509Certificate. Otherwise it
' lets the user pick one from the current user's personal store. RetornaCertificadoBase64 produces
' text that ConverteBase64X509Certificate reads back with the same password.
Imports System.Security.Cryptography.X509Certificates
Imports NFe_Util_2G.VariaveisPublicas.cOpenSSL
Imports ServiceNFSe.Forms

Namespace Util
Public Class Certificados
    Public Shared Function RetornarCertificado() As X509Certificate2
        Dim certificate As New X509Certificate2 '= Nothing
        ' Computed first, so the main form's checkbox is read only while that form is open.
        Dim temController As Boolean = Application.OpenForms.OfType(Of FrmPrincipal)().Any
        Try
            ' The null-conditional lets a missing configuration fall through to the store picker
            ' instead of throwing.
            If Not String.IsNullOrWhiteSpace(dadosConfigurador?.CertificadoBase64) Then
                Return ConverteBase64X509Certificate(dadosConfigurador.CertificadoBase64, dadosConfigurador.SenhaCertificado)
            Else
                Dim repositorio As New X509Store("MY", StoreLocation.CurrentUser)
                repositorio.Open(OpenFlags.OpenExistingOnly)
                ' A copy: Mono's Close empties the collection that Certificates returned.
                Dim certCollection As New X509Certificate2Collection(repositorio.Certificates)
                repositorio.Close()
                Dim sel As X509Certificate2Collection
                ' The configuration flag or the checkbox limits the list to certificates valid
                ' now; otherwise only signing certificates that also pass validation are listed.
                If (dadosConfigurador IsNot Nothing AndAlso dadosConfigurador.UtilizaCertificadoDataValidade) OrElse (temController AndAlso FrmPrincipal.cbCertificado.Checked) Then
                    ' SingleSelection yields zero or one item, so index 0 below is the choice.
                    sel = X509Certificate2UI.SelectFromCollection(certCollection.Find(X509FindType.FindByTimeValid, DateTime.Now, False), "Certificado(s) Digital(is) disponível(is)", "Selecione o certificado digital para uso no aplicativo", X509SelectionFlag.SingleSelection)
                Else
                    sel = X509Certificate2UI.SelectFromCollection(certCollection.Find(X509FindType.FindByKeyUsage, X509KeyUsageFlags.DigitalSignature, True), "Certificado(s) Digital(is) disponível(is)", "Selecione o certificado digital para uso no aplicativo", X509SelectionFlag.SingleSelection)
                End If
                If sel.Count = 0 Then
                    MsgBox("Nenhum certificado selecionado!", vbCritical, "Informação")
                Else
                    certificate = sel.Item(0)
                    Application.DoEvents()
                    Return certificate
                End If
            End If
        Catch ERR As Exception
            ' Bad Base64 or a wrong password also lands here, so callers must handle Nothing.
            MsgBox(ERR.Message & vbNewLine & "Método: retornarCertificado.", vbCritical, "Informação")
            Return Nothing
        End Try
        Return Nothing
    End Function

    Public Shared Function RetornaDataValidadeCertificado(ByVal certificadoBase64 As String, ByVal senhaCertificado As String) As DateTime
        ' Visual Basic's implicit conversion turns the expiration string into a DateTime.
        Return ConverteBase64X509Certificate(certificadoBase64, senhaCertificado).GetExpirationDateString
    End Function

    Public Shared Function ConverteBase64X509Certificate(ByVal certificadoBase64 As String, ByVal senhaCertificado As String) As X509Certificate2
        Dim byteCertificado As Byte()
        byteCertificado = Convert.FromBase64String(certificadoBase64)
        Return New X509Certificate2(byteCertificado, senhaCertificado)
    End Function

    Public Shared Function RetornaCertificadoBase64(ByVal certificado As X509Certificate2, ByVal senhaCertificado As String) As String
        Return Convert.ToBase64String(certificado.Export(X509ContentType.Pfx, senhaCertificado))
    End Function


End Class
End Namespace
