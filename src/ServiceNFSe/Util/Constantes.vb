Namespace Util
''' <summary>
''' Constants shared by the program's texts.
''' </summary>
Public Class Constantes
    Public Const QUEBRA_LINHA As String = vbCrLf
End Class
End Namespace

Namespace WebSiteFESS.Util
''' <summary>
''' Constants of the mail component (imported by Util/Funcoes.Email.vb).
''' </summary>
Public Class Constantes
    ' Licence code handed to EASendMail's SmtpMail. A placeholder: no licence key is held here.
    Public Const EASENDMAIL_LICENSECODE As String = "LICENCA-EASENDMAIL-NAO-CONFIGURADA"
End Class
End Namespace
