' Shared state of the framework stand-ins (internal): the last sign-in made through the sign-in
' stand-in, which the audit trail uses when its own properties are not set.

Namespace CRComum

    ''' <summary>
    ''' The session of the last sign-in: its connection (or the connection string to open one),
    ''' database class, user, station name and module. The sign-in stand-in fills it when it gives
    ''' a profile and clears the user on logout.
    ''' </summary>
    Friend NotInheritable Class SessaoLogin

        Private Shared ReadOnly mTrava As New Object()
        Private Shared mConexao As ADODB.Connection
        Private Shared mCnxString As String = ""
        Private Shared mClasseBD As Short
        Private Shared mUserID As String = ""
        Private Shared mNomeEstacao As String = ""
        Private Shared mNroModulo As Short

        Private Sub New()
        End Sub

        Friend Shared Sub Registra(ByVal conexao As ADODB.Connection, ByVal cnxString As String, ByVal classeBD As Short,
                                   ByVal userID As String, ByVal nomeEstacao As String, ByVal nroModulo As Short)
            SyncLock mTrava
                mConexao = conexao
                mCnxString = If(cnxString, "")
                mClasseBD = classeBD
                mUserID = If(userID, "")
                mNomeEstacao = If(nomeEstacao, "")
                mNroModulo = nroModulo
            End SyncLock
        End Sub

        ''' <summary>Ends the signed-in user's session; the database settings are kept.</summary>
        Friend Shared Sub Encerra()
            SyncLock mTrava
                mUserID = ""
            End SyncLock
        End Sub

        Friend Shared ReadOnly Property Conexao() As ADODB.Connection
            Get
                SyncLock mTrava
                    Return mConexao
                End SyncLock
            End Get
        End Property

        Friend Shared ReadOnly Property CnxString() As String
            Get
                SyncLock mTrava
                    Return mCnxString
                End SyncLock
            End Get
        End Property

        Friend Shared ReadOnly Property ClasseBD() As Short
            Get
                SyncLock mTrava
                    Return mClasseBD
                End SyncLock
            End Get
        End Property

        Friend Shared ReadOnly Property UserID() As String
            Get
                SyncLock mTrava
                    Return mUserID
                End SyncLock
            End Get
        End Property

        Friend Shared ReadOnly Property NomeEstacao() As String
            Get
                SyncLock mTrava
                    Return mNomeEstacao
                End SyncLock
            End Get
        End Property

        Friend Shared ReadOnly Property NroModulo() As Short
            Get
                SyncLock mTrava
                    Return mNroModulo
                End SyncLock
            End Get
        End Property

    End Class

End Namespace
