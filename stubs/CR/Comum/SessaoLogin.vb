' Shared state of the framework stand-ins (internal): the last sign-in made through the sign-in
' stand-in, which the audit trail uses when its own properties are not set.

Namespace CRComum

    ''' <summary>
    ''' The session of the last sign-in: its connection (or the connection string to open one),
    ''' database class, user, station name and module. The sign-in stand-in fills it when it gives
    ''' a profile and clears the user on logout.
    ''' </summary>
    Friend Module SessaoLogin

        Friend Conexao As ADODB.Connection
        Friend CnxString As String = ""
        Friend ClasseBD As Short
        Friend UserID As String = ""
        Friend NomeEstacao As String = ""
        Friend NroModulo As Short

        Friend Sub Registra(ByVal pConexao As ADODB.Connection, ByVal pCnxString As String, ByVal pClasseBD As Short,
                            ByVal pUserID As String, ByVal pNomeEstacao As String, ByVal pNroModulo As Short)
            Conexao = pConexao
            CnxString = If(pCnxString, "")
            ClasseBD = pClasseBD
            UserID = If(pUserID, "")
            NomeEstacao = If(pNomeEstacao, "")
            NroModulo = pNroModulo
        End Sub

        ''' <summary>Ends the signed-in user's session; the database settings are kept.</summary>
        Friend Sub Encerra()
            UserID = ""
        End Sub

    End Module

End Namespace
