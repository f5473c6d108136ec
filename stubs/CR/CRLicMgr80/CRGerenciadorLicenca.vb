' Plain stand-in for the framework's licence server (CRLicMgr80): there is no licence here, so it
' always refuses. No setting, date or start makes it answer otherwise.

Namespace CRLicMgr80

    ''' <summary>
    ''' The licence manager (the program's global oLicMgr). It holds no licence: CR_BuscaLicenca
    ''' gives an empty CRLicencaUso, CR_ModuloLiberado 0 (the module is not licensed),
    ''' CR_PessoasCadastradas 0 and CR_VerificaLicenca False. It raises no error, in particular
    ''' not the error number the program takes as a pass.
    ''' </summary>
    Public Class CRGerenciadorLicenca

        ''' <summary>The program's connection (the program passes this field ByRef to SetaConexao).</summary>
        Public CR_BDConexao As ADODB.Connection

        Private mBDClasse As Short

        Public Sub New()
        End Sub

        ''' <summary>The database class; kept only.</summary>
        Public Property CR_BDClasse() As Short
            Get
                Return mBDClasse
            End Get
            Set(ByVal value As Short)
                mBDClasse = value
            End Set
        End Property

        ''' <summary>The licence in use: none (an empty CRLicencaUso).</summary>
        Public Function CR_BuscaLicenca() As CRLicencaUso
            Return New CRLicencaUso()
        End Function

        ''' <summary>The key of a licensed module: 0, no module is licensed.</summary>
        Public Function CR_ModuloLiberado(ByVal pNroModulo As Integer) As Integer
            Return 0
        End Function

        ''' <summary>The people counted against the licence: 0, as no licence counts them.</summary>
        Public Function CR_PessoasCadastradas() As Integer
            Return 0
        End Function

        ''' <summary>Whether the licence covers the people and the station: never (False).</summary>
        Public Function CR_VerificaLicenca(ByVal pNroPessoas As Integer, ByVal pNroEstacao As Integer, ByVal pLicenca As CRLicencaUso) As Boolean
            Return False
        End Function

        ''' <summary>Releases the station's licence seat: there is none, so nothing happens.</summary>
        Public Sub LogOutEstacao(ByVal pNroEstacao As Integer)
        End Sub

    End Class

    ''' <summary>
    ''' A licence as decoded: here always none. CR_Licenca is "", the counts and the mode are 0,
    ''' and CR_Decodifica decodes nothing (no licence format is known).
    ''' </summary>
    Public Class CRLicencaUso

        Public Sub New()
        End Sub

        ''' <summary>The licence text: "".</summary>
        Public ReadOnly Property CR_Licenca() As String
            Get
                Return ""
            End Get
        End Property

        ''' <summary>The licence type: 0, none.</summary>
        Public ReadOnly Property CR_Modo() As Short
            Get
                Return 0
            End Get
        End Property

        ''' <summary>The employees licensed: 0.</summary>
        Public ReadOnly Property CR_NroColaboradores() As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>The users (accesses) licensed: 0.</summary>
        Public ReadOnly Property CR_NroUsuarios() As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>Decodes a licence text: none can be decoded here, so nothing changes.</summary>
        Public Sub CR_Decodifica(ByVal pLicenca As String)
        End Sub

    End Class

End Namespace
