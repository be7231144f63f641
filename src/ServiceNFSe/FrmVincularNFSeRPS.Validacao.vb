' Checks a parsed NFS-e XML table against the company record and the values the caller passes in
' for the RPS. Only row 0 of the table is read, so it needs at least one row. Each mismatch adds a
' line to one error text. If any mismatch is found, the user sees a message box and the function
' returns Nothing; otherwise it returns the same table unchanged. It also rewrites the shared
' Funcoes.dadosEmpresa.IM value in place.
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json
Imports ServiceNFSe.Util

Partial Public Class FrmVincularNFSeRPS
    Inherits Form

#Region "Funções e métodos"
    Private Function ValidarInformacoes(tabelaNotasXML As DataTable, CGCCPFTomador As String,
                                        baseCalculo As Double, valorNota As Double, tomadorEstrangeiro As Boolean) As DataTable
        Dim erros As String = String.Empty

        Dim documentoPrestadorXML As String = Funcoes.LimpaCaracteres(tabelaNotasXML.Rows(0).Item("DocPrestador").ToString())
        Dim documentoTomadorXML As String = Funcoes.LimpaCaracteres(tabelaNotasXML.Rows(0).Item("DocTomador").ToString())
        Dim imPrestadorXML As String = Funcoes.LimpaCaracteres(tabelaNotasXML.Rows(0).Item("IMPrestador").ToString())

        ' The cleaned IM is written back to the shared company data, so later code reads it too.
        Funcoes.dadosEmpresa.IM = Funcoes.LimpaCaracteres(Funcoes.dadosEmpresa.IM)

        Dim baseCalculoXML As Double
        Dim valorNotaXML As Double
        Dim imPrestador As Double

        ' Val removes leading zeros, so "00123" becomes "123" and matches a company IM stored
        ' without padding.
        If IsNumeric(imPrestadorXML) Then
            imPrestador = Val(imPrestadorXML)
            imPrestadorXML = imPrestador.ToString
        End If

        If IsNumeric(Funcoes.dadosEmpresa.IM) Then
            imPrestador = Val(Funcoes.dadosEmpresa.IM)
            Funcoes.dadosEmpresa.IM = imPrestador.ToString
        End If
        ' The parse culture depends on whether there is a dot. "150,75" is read with
        ' Funcoes.CultureInfoBr and "150.75" with en-us, and both give 150.75.
        If Not tabelaNotasXML.Rows(0).Item("BaseCalculo").ToString.Contains(".") Then
            baseCalculoXML = Convert.ToDouble(tabelaNotasXML.Rows(0).Item("BaseCalculo"), Funcoes.CultureInfoBr)
        Else
            baseCalculoXML = Convert.ToDouble(tabelaNotasXML.Rows(0).Item("BaseCalculo"), CultureInfo.GetCultureInfo("en-us"))
        End If
        If Not tabelaNotasXML.Rows(0).Item("ValorNFSe").ToString.Contains(".") Then
            valorNotaXML = Convert.ToDouble(tabelaNotasXML.Rows(0).Item("ValorNFSe"), Funcoes.CultureInfoBr)
        Else
            valorNotaXML = Convert.ToDouble(tabelaNotasXML.Rows(0).Item("ValorNFSe"), CultureInfo.GetCultureInfo("en-us"))
        End If

        If documentoPrestadorXML <> Funcoes.dadosEmpresa.CNPJ Then
            erros &= String.Format("Doc. Prestador - XML: {0} - NF: {1};{2}", documentoPrestadorXML, Funcoes.dadosEmpresa.CNPJ, vbCrLf)
        End If

        ' For providers in this array, the IM comparison is skipped.
        Dim arrayPrestadoras = New Enumeradores.Prestadora() {Enumeradores.Prestadora.LENCOIS_PAULISTA}
        If Not arrayPrestadoras.Contains(Funcoes.vPrestadora) Then

            If imPrestadorXML <> Funcoes.dadosEmpresa.IM Then
                erros &= String.Format("IM Prestador - XML: {0} - NF: {1};{2}", imPrestadorXML, Funcoes.dadosEmpresa.IM, vbCrLf)
            End If

        End If

        If Not tomadorEstrangeiro Then
            ' Both documents are left-padded to 14 digits, so "123" and "00123" compare as equal.
            If documentoTomadorXML.PadLeft(14, "0"c) <> CGCCPFTomador.PadLeft(14, "0"c) Then
                erros &= String.Format("CPF/CNPJ Tomador - XML: {0} - NF: {1};{2}", documentoTomadorXML, CGCCPFTomador, vbCrLf)
            End If
        End If

        ' Values that differ only past two decimals pass, because F2 rounds both 100.004 and 100.0
        ' to "100.00".
        If baseCalculoXML <> baseCalculo Then
            If baseCalculoXML.ToString("F2", CultureInfo.InvariantCulture) <> baseCalculo.ToString("F2", CultureInfo.InvariantCulture) Then
                erros &= String.Format("Base de Cálculo - XML: {0} - NF: {1};{2}", baseCalculoXML, baseCalculo, vbCrLf)
            End If
        End If
        If valorNotaXML <> valorNota Then
            If valorNotaXML.ToString("F2", CultureInfo.InvariantCulture) <> valorNota.ToString("F2", CultureInfo.InvariantCulture) Then
                erros &= String.Format("Valor da Nota - XML: {0} - NF: {1};{2}", valorNotaXML, valorNota, vbCrLf)
            End If
        End If

        If Not String.IsNullOrWhiteSpace(erros) Then
            MsgBox(String.Format("Existem diferenças entre o arquivo XML e o Sistema, verifique:{0}{1}{2}{3}Não é possivel realizar a importação das notas",
                                 vbCrLf, vbCrLf, erros, vbCrLf),
                   vbInformation, "Atenção")
            ' Nothing tells the caller to stop the import.
            Return Nothing
        End If

        Return tabelaNotasXML
    End Function

#End Region

End Class
