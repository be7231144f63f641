Imports System.Xml.Serialization

Namespace ModeloAbrasfV100

    ''' <summary>
    ''' Acts as the XML root element for a batch send, holding one LoteRps child that XmlSerializer
    ''' reads and writes through the LoteRps property, which only stores and returns loteRpsField
    ''' with no checks.
    ''' </summary>
    <System.SerializableAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
     System.Xml.Serialization.XmlRootAttribute(IsNullable:=False)> _
    Public Class EnviarLoteRpsEnvio

        Private loteRpsField As EnviarLoteRpsEnvioLoteRps

        Public Property LoteRps() As EnviarLoteRpsEnvioLoteRps
            Get
                Return Me.loteRpsField
            End Get
            Set(value As EnviarLoteRpsEnvioLoteRps)
                Me.loteRpsField = value
            End Set
        End Property
    End Class

End Namespace
