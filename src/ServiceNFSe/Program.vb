Imports ServiceNFSe.Util

''' <summary>
''' The program's start: reads the Config.ini that the pointer file names, keeps its values in
''' My.Settings, opens both connections, creates or updates the NFS-e tables and runs the main
''' window. A wrong or missing Config.ini ends in the messages of BancoDeDados.
''' </summary>
Module Program

    <STAThread>
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        vNOMEUsuario = Environment.UserName
        Dim config As BancoDeDados.DadosConfigIni = BancoDeDados.DadosConfigIni.ObtemDadosConfigIni()
        BancoDeDados.AtualizarMySettings(config)
        If Not BancoDeDados.NovaConexao(config, 1) OrElse
           Not BancoDeDados.NovaConexao(BancoDeDados.DadosConfigIni.ObtemConexaoBancoMySettings(), 2) Then
            Exit Sub
        End If
        BancoDeDados.CriarTabelasParaNFSe(config.Banco)
        BancoDeDados.CriarColunasDB()

        Application.Run(New MDIPrincipal())
    End Sub

End Module
