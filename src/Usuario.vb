Imports CR77Lib
''' <summary>
''' Privileges of a system user, from the profiles the user holds (SIS_USUARIO_PERFIL) and the
''' privilege text each profile gives on a resource (SIS_PERFIL_RECURSO).
''' </summary>
Friend Class Usuario

    ''' <summary>
    ''' The privilege text of pUsrNome on resource pCdRec, or "" when none of the user's profiles
    ''' gives one. With several profiles the one found first wins.
    ''' </summary>
    Public Function TemAcesso(ByVal pUsrNome As String, ByVal pCdRec As String) As String
        Dim lCmd As New ADODB.Command
        Dim lDset As ADODB.Recordset

        TemAcesso = ""
        With lCmd
            .ActiveConnection = CR77LibLogin.HSIS.BDConexao
            .CommandType = ADODB.CommandTypeEnum.adCmdText
            .CommandText = "SELECT PR.Privilegio FROM SIS_USUARIO_PERFIL UP, SIS_PERFIL_RECURSO PR WHERE UP.CodUsuario = ? AND PR.CodPerfil = UP.CodPerfil AND PR.CodRecurso = ? ORDER BY UP.CodPerfil"
            .Parameters.Append(.CreateParameter("pUsrNome", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(pUsrNome)), UCase(pUsrNome)))
            .Parameters.Append(.CreateParameter("pCdRec", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(pCdRec)), pCdRec))
            lDset = .Execute()
        End With
        If Not lDset.EOF Then
            TemAcesso = "" & lDset.Fields("Privilegio").Value
        End If
        lDset.Close()
    End Function

End Class
