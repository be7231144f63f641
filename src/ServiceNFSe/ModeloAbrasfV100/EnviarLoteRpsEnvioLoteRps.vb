Imports System.Xml.Serialization

Namespace ModeloAbrasfV100

    ''' <summary>
    ''' The LoteRps element of EnviarLoteRpsEnvio (ABRASF 1.00). The program builds this message as
    ''' text elsewhere and reads no member of it, so it declares none.
    ''' </summary>
    <System.SerializableAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class EnviarLoteRpsEnvioLoteRps
    End Class

End Namespace
