' Replacement for the framework's application configuration (CRCfgMgr80): the folders, module and
' options of the installation, from the "[Aplicativo versao]" section of the settings file.

Imports System.Collections.Generic
Imports System.IO

Namespace CRCfgMgr80

    ''' <summary>
    ''' The installation settings of one version. Keys: DirSistema (a relative folder is taken
    ''' from the executable's folder), DirTemp (empty: the system's temporary folder), NroModulo,
    ''' NroChaveModKey, MostraTituloTBar, GeraTrilha, TipoPessoaPadrao.
    ''' </summary>
    Public Class CRCfgAplicativo

        Private ReadOnly mDirSistema As String = ""
        Private ReadOnly mDirTemp As String = ""
        Private ReadOnly mNroModulo As Short
        Private ReadOnly mNroChaveModKey As Integer
        Private ReadOnly mMostraTituloTBar As Boolean
        Private ReadOnly mGeraTrilha As Boolean
        Private ReadOnly mTipoPessoaPadrao As String = ""

        Friend Sub New(ByVal nomeSecao As String, ByVal secao As Dictionary(Of String, String))
            mDirSistema = ArquivoConfiguracao.LePasta(secao, "DirSistema")
            mDirTemp = ArquivoConfiguracao.LePasta(secao, "DirTemp")
            If mDirTemp = "" Then mDirTemp = Path.GetTempPath()
            mNroModulo = CShort(ArquivoConfiguracao.LeInteiro(secao, nomeSecao, "NroModulo"))
            mNroChaveModKey = ArquivoConfiguracao.LeInteiro(secao, nomeSecao, "NroChaveModKey")
            mMostraTituloTBar = ArquivoConfiguracao.LeLogico(secao, nomeSecao, "MostraTituloTBar")
            mGeraTrilha = ArquivoConfiguracao.LeLogico(secao, nomeSecao, "GeraTrilha")
            mTipoPessoaPadrao = ArquivoConfiguracao.LeTexto(secao, "TipoPessoaPadrao")
        End Sub

        ''' <summary>The installation folder ("" when the file leaves it empty).</summary>
        Public ReadOnly Property CR_DirSistema() As String
            Get
                Return mDirSistema
            End Get
        End Property

        ''' <summary>The folder for temporary files; the system's temporary folder when not set.</summary>
        Public ReadOnly Property CR_DirTemp() As String
            Get
                Return mDirTemp
            End Get
        End Property

        ''' <summary>This program's module number.</summary>
        Public ReadOnly Property CR_NroModulo() As Short
            Get
                Return mNroModulo
            End Get
        End Property

        ''' <summary>The module key factor of the licence check (0: the module key is not checked).</summary>
        Public ReadOnly Property CR_NroChaveModKey() As Integer
            Get
                Return mNroChaveModKey
            End Get
        End Property

        ''' <summary>Whether the toolbars show the window's title.</summary>
        Public ReadOnly Property CR_MostraTituloTBar() As Boolean
            Get
                Return mMostraTituloTBar
            End Get
        End Property

        ''' <summary>Whether the audit trail is kept.</summary>
        Public ReadOnly Property CR_GeraTrilha() As Boolean
            Get
                Return mGeraTrilha
            End Get
        End Property

        ''' <summary>The default person type.</summary>
        Public ReadOnly Property CR_TipoPessoaPadrao() As String
            Get
                Return mTipoPessoaPadrao
            End Get
        End Property

    End Class

End Namespace
