' Supplies IBPT tax-burden rates for a service code, together with a value derived from the
' national rate. ObtemDescricao picks the source: the IBPT web API when configuration and a
' company token allow it, else the local TabelaAcspServiços table. The API path falls back to the
' table whenever the response has no code or the call throws. The shared flag records an API
' failure, so later calls in the same process go straight to the table.
Imports System.Data.SqlClient
Imports ServiceNFSe.Util
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text

Namespace Models

Public Class Ibpt

    Public Property CodServico As Integer
    Public Property AliquotaNacional As Decimal
    Public Property AliquotaMunicipal As Decimal
    Public Property AliquotaEstadual As Decimal
    Public Property AliquotaImposto As Decimal
    Public Property ValorLiquido As Decimal

    ''' <summary>
    ''' Starts True and is set to False after an API exception; nothing in this class sets it back,
    ''' so one failure disables the API for the rest of the process.
    ''' </summary>
    Public Shared _sucessoApiOlhoNoImposto As Boolean = True

    Public Shared Function ObtemDescricao(servico As Integer, valorServicos As Decimal, Optional ByRef aliquotaIbptMunicipal As String = "", Optional ByRef aliquotaIbptNacional As String = "", Optional usarApiOlhoNoImposto As Boolean = True) As Ibpt
        Dim resultado = New Ibpt

        ' The API is tried only when the configurator does not disable it, the company has a
        ' non-blank token, and no earlier call has failed.
        usarApiOlhoNoImposto = Not dadosConfigurador.NaoUtilizarApiDeOlhoNoImposto And
                                Not String.IsNullOrWhiteSpace(dadosEmpresa.TokenOlhoImposto) And
                                _sucessoApiOlhoNoImposto

        If usarApiOlhoNoImposto Then
            resultado = CarregarApiOlhoNoImposto(servico, valorServicos)
        Else
            resultado = Carregar(servico, valorServicos)
        End If

        ' The ByRef outputs receive the decimal rates converted to text, so callers get them
        ' alongside the returned object.
        aliquotaIbptMunicipal = resultado.AliquotaMunicipal
        aliquotaIbptNacional = resultado.AliquotaNacional

        Return resultado
    End Function

    ''' <summary>
    ''' Returns a new Ibpt with every rate zero when the code has no row or the query fails.
    ''' ValorLiquido uses only the national rate: 1000 at 13.45 gives 134.5.
    ''' </summary>
    Private Shared Function Carregar(servico As Integer, valorServicos As Decimal) As Ibpt
        Dim oDR As SqlDataReader = Nothing

        Try

            Using oComm As SqlCommand = New SqlCommand("SELECT TOP(1) CodServiço, aliqNac, alicMunicipal, alicEstadual, alicImp FROM TabelaAcspServiços WHERE CodServiço = @CodServico", strConn1)

                oComm.Parameters.AddWithValue("@CodServico", servico)

                oDR = oComm.ExecuteReader

                If oDR.HasRows Then
                    Dim resultado = New Ibpt

                    Do While oDR.Read
                        resultado.CodServico = CInt(NZ(oDR("CodServiço"), 0.0))
                        resultado.AliquotaNacional = CDec(NZ(oDR("aliqNac"), 0.0))
                        resultado.AliquotaMunicipal = CDec(NZ(oDR("alicMunicipal"), 0.0))
                        resultado.AliquotaEstadual = CDec(NZ(oDR("alicEstadual"), 0.0))
                        resultado.AliquotaImposto = CDec(NZ(oDR("alicImp"), 0.0))
                        resultado.ValorLiquido = valorServicos * (resultado.AliquotaNacional / 100)
                    Loop

                    Return resultado
                End If

            End Using

        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "Ibpt.Carregar()"), MsgBoxStyle.Information, "Atenção")
        Finally
            ' Finally runs even after the early Return inside Using, so the reader is closed on
            ' every path.
            If oDR IsNot Nothing AndAlso oDR.IsClosed = False Then oDR.Close()
        End Try

        Return New Ibpt

    End Function

    ''' <summary>
    ''' The integer code arrives as text and is padded to four digits, e.g. 7 becomes "0007". The
    ''' value is sent with two decimals and a dot separator, e.g. 1234.5 becomes "1234.50", whatever
    ''' the machine culture.
    ''' </summary>
    Private Shared Function CarregarApiOlhoNoImposto(servico As String, valorServicos As Decimal) As Ibpt

        servico = servico.PadLeft(4, "0")
        Dim valorServ = valorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture)

        Dim url As String = $"https://apidoni.ibpt.org.br/api/v1/servicos?token={dadosEmpresa.TokenOlhoImposto}&cnpj={dadosEmpresa.CNPJ}&codigo={servico}&uf={dadosEmpresa.Estado}&descricao=IBPT&unidadeMedida=UN&valor={valorServ}"
        Try
            Using wc As New WebClient
                ConfigurarPROXY(wc)
                Dim json As String = System.Text.Encoding.UTF8.GetString(wc.DownloadData(url))

                Dim jss As New JavaScriptSerializer()
                Dim dynamicObject = jss.Deserialize(Of Object)(json)

                ' When Codigo is not the text null, the rates are read from the response;
                ' otherwise control falls through to the table lookup below.
                If Not dynamicObject("Codigo").ToString() = "null" Then
                    Dim resultado = New Ibpt
                    resultado.CodServico = CInt(dynamicObject("Codigo"))
                    resultado.AliquotaNacional = CDec(NZ(dynamicObject("Nacional"), 0.0))
                    resultado.AliquotaMunicipal = CDec(NZ(dynamicObject("Municipal"), 0.0))
                    resultado.AliquotaEstadual = CDec(NZ(dynamicObject("Estadual"), 0.0))
                    resultado.AliquotaImposto = CDec(NZ(dynamicObject("Importado"), 0.0))
                    resultado.ValorLiquido = valorServicos * (resultado.AliquotaNacional / 100)
                    Return resultado
                End If

            End Using

        Catch ex As Exception

            MsgBox($"API de Olho No Imposto com indisponibilidade/instabilidade ou foram enviados dados incorretos!{vbCrLf}Será utilizado a tabela IBPT padrão do Service", MsgBoxStyle.Information, "Atenção")

            ' Clearing the shared flag makes later ObtemDescricao calls skip the API entirely.
            _sucessoApiOlhoNoImposto = False
        End Try

        ' The padded code is converted back to an integer here, so "0007" queries the table for 7.
        Return Carregar(servico, valorServicos)

    End Function

End Class
End Namespace
