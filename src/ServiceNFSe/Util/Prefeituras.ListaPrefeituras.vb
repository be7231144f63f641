Imports System.IO

Namespace Util
Partial Public Class Prefeituras

    ''' <summary>
    ''' Refills ListaPrefeituras from Dependencias\Prefeituras.csv beside the program: one line per
    ''' municipality, "Município;IBGE;Prestadora;WS produção;WS homologação;URL autenticidade produção;
    ''' URL autenticidade homologação[;Web Service|Upload Arquivo]", Prestadora by its name in
    ''' Enumeradores.Prestadora; lines starting with "#" are comments. No file leaves the list empty.
    ''' </summary>
    Public Shared Sub CriarListaPrefeituras()
        ListaPrefeituras.Clear()
        Dim arquivo As String = Path.Combine(Application.StartupPath, "Dependencias", "Prefeituras.csv")
        If Not File.Exists(arquivo) Then Exit Sub
        For Each linha In File.ReadAllLines(arquivo)
            If String.IsNullOrWhiteSpace(linha) OrElse linha.TrimStart().StartsWith("#") Then Continue For
            Dim campos = linha.Split(";"c).Select(Function(c) c.Trim()).ToList()
            Dim prestadora As Enumeradores.Prestadora
            If campos.Count < 7 OrElse Not [Enum].TryParse(campos(2), True, prestadora) Then Continue For
            ListaPrefeituras.Add(New Prefeituras(campos(0), campos(1), CInt(prestadora).ToString(), campos(3), campos(4), campos(5), campos(6),
                                                 If(campos.Count > 7 AndAlso campos(7) <> String.Empty, campos(7), "Web Service")))
        Next
    End Sub

End Class
End Namespace
