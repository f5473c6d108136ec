' Replacement for the framework's configuration manager (CRCfgMgr80): gives the application and
' connection configuration of a program version from the settings file beside the executable.

Namespace CRCfgMgr80

    ''' <summary>
    ''' The program's global oCfgMgr. Each call reads the settings file again: the version "8.0"
    ''' is configured by the sections "[Aplicativo 8.0]" and "[Conexao 8.0]".
    ''' </summary>
    Public Class CRGerenciadorConfiguracao

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The application configuration of the version, or Nothing when the settings file has no
        ''' "[Aplicativo versao]" section. A value that is not of its kind raises error 13.
        ''' </summary>
        Public Function CR_CarregaCfgAplicativo(ByVal versao As String) As CRCfgAplicativo
            Dim nome As String = "Aplicativo " & versao
            Dim secao As System.Collections.Generic.Dictionary(Of String, String) = ArquivoConfiguracao.Le().Secao(nome)
            If secao Is Nothing Then Return Nothing
            Return New CRCfgAplicativo(nome, secao)
        End Function

        ''' <summary>
        ''' The connection configuration of the version, or Nothing when the settings file has no
        ''' "[Conexao versao]" section.
        ''' </summary>
        Public Function CR_CarregaCfgConexao(ByVal versao As String) As CRCfgConexao
            Dim secao As System.Collections.Generic.Dictionary(Of String, String) = ArquivoConfiguracao.Le().Secao("Conexao " & versao)
            If secao Is Nothing Then Return Nothing
            Return New CRCfgConexao(ArquivoConfiguracao.LeTexto(secao, "DefaultUserID"), ArquivoConfiguracao.LeTexto(secao, "DSNRelatorios"))
        End Function

    End Class

End Namespace
