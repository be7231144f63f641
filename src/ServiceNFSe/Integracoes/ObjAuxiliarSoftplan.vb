' Serializable data holders: one object holds a list of records, each with a verification code,
' number and processing date.
Namespace Integracoes
<Serializable> _
Public Class ObjAuxiliarSoftplan
    ''' <summary>
    ''' Starts as Nothing, because no constructor here creates the list.
    ''' </summary>
    Public Property notas As List(Of ObjAuxiliarNotaSoftplan)
End Class

<Serializable> _
Public Class ObjAuxiliarNotaSoftplan
    Public Property cdVerificacao As String
    Public Property numero As String
    Public Property dataProcessamento As Date
End Class

End Namespace
