Option Strict Off
Option Explicit On

Imports ADODB
Imports VBLibrary
Partial Friend Class o77CRLib

    ''' <summary>
    ''' The result and pSitReal are built from the situation rows that overlap the competence range,
    ''' excluding situation '1'. If there are no rows, both are "01". Otherwise each row overwrites
    ''' the outputs, so the last row read wins; because rows are ordered by start date, this is the
    ''' latest-starting one. pSitReal is always that row's code padded to two characters. The result
    ''' becomes "01" when that row's absence ends on or before pDtFim and its code is not "3". A
    ''' failure returns "".
    ''' </summary>
    Public Function CR_f77GetSitPessoa(ByVal pCodPessoa As Integer, ByVal pDtIni As String, ByVal pDtFim As String, ByRef pSitReal As String, ByRef pDtIniReal As String, ByRef pDtFimReal As String) As String

        'Finalidade: Identificar Situacao da Pessoa
        'Parametros: pCodPessoa - Codigo da Pessoa
        '            pDtIni     - Data Inicio Competencia
        '            pDtFim     - Data Fim Competencia
        'Retornos..: Codigo da situacao real (afastamento - conforme competencia informada),sem regra de negocio
        'Observacao: Na maioria dos casos, a competencia informada engloba um mes (rubr.automaticas)
        '            mas podemos ter casos especificos (competencia de menos de 30 dias, competencia de ferias, ...)
        Dim bSql As String
        Dim r77 As ADODB.Recordset, rRes As ADODB.Recordset
        Dim iRetorno As Short

        ' Any runtime error jumps to the handler, which reports it, returns "" and still runs the
        ' cleanup that closes both recordsets.
        On Error GoTo CR_f77GetSitPessoa_Erro
        bSql = "SELECT * FROM SITUACAO_PESSOA WHERE"
        ' The outputs are cleared before the query, so a caller never sees values left from an
        ' earlier call, even when there are no rows or the query fails.
        pSitReal = ""
        pDtIniReal = ""
        pDtFimReal = ""

        ' A row counts when it starts on or before pDtFim and either ends on or after pDtIni or
        ' has no end. For example, an absence from 20/02 to 05/03 is picked up for a competence
        ' from 01/03 to 31/03, and so is an open-ended absence starting 10/03.
        bSql = bSql & " sitCodPessoa=" & CStr(pCodPessoa)
        bSql = bSql & " AND sitDataInicio <= " & oLib.CR_FormatData(pDtFim, CR77LibLogin.HSIS.BDClasse)
        bSql = bSql & " AND (sitDataFim >=" & oLib.CR_FormatData(pDtIni, CR77LibLogin.HSIS.BDClasse)
        bSql = bSql & " OR sitDataFim is Null)"

        'Tratamento de afastamentos com situacao- Desligado e nao Foi Exonerado (Aguarda confirmacao Pessoal e RH)
        '(nao trazer o GFIP do exonerado e Advertencia e Suspensão dos que ficou pendente)
        bSql = bSql & " AND sitCodSituacao <> '1'" 'Desligados

        ' Ascending start order makes the final loop pass handle the latest-starting row, and that
        ' row decides the returned values.
        bSql = bSql & " ORDER BY sitDataInicio ASC"
        r77 = CR77LibLogin.HSIS.BDConexao.Execute(bSql, , 0)

        ' No overlapping absence means the person is in the normal situation, "01".
        If r77.EOF Then 'Normal
            CR_f77GetSitPessoa = "01"
            pSitReal = "01"
        Else
            Do While Not r77.EOF
                ' The dates are reset on every pass, so a row with null dates cannot inherit the
                ' previous row's dates.
                pDtIniReal = ""  'Data real inicio afastamento
                pDtFimReal = ""  'Data real fim afastamento
                'Na possibilidade de ter mais que 1 afastamento na competencia, devera trazer o ultimo
                'periodo, exceto afastamento demissional ou pendente de confirmar exoneração que devera abortar.
                'Verificar se a situacao e desligado
                If Not IsDBNull(r77!sitDataFim.Value) AndAlso VB6VariantMethods.DateDiff6("d", r77!sitDataFim, CDate(pDtFim), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) >= 0 AndAlso r77!sitCodSituacao <> "3" Then 'demissional
                    ' The absence has already ended within the competence, so the person counts as
                    ' normal again. For example, with sitDataFim 15/03 and pDtFim 31/03 the day
                    ' difference is 16, which is >= 0, so a code "5" row returns "01" while
                    ' pSitReal still gets "05". Code "3" never takes this branch and always
                    ' returns its own code.
                    CR_f77GetSitPessoa = "01"
                Else
                    ' A one-character code gets a leading zero, so "5" becomes "05", and a
                    ' two-character code is kept as it is.
                    CR_f77GetSitPessoa = If(VB6Methods.Len6(r77!sitCodSituacao) = "1", "0" & r77!sitCodSituacao, r77!sitCodSituacao)
                End If

                'Para nao misturar os afastamentos, capturaremos a ultima situacao (global)
                pSitReal = If(VB6Methods.Len6(r77!sitCodSituacao) = "1", "0" & r77!sitCodSituacao, r77!sitCodSituacao)
                ' The row's own absence dates are the default; a code "3" row replaces them just
                ' below.
                If Not IsDBNull(r77!sitDatainicio.Value) Then
                    pDtIniReal = r77!sitDatainicio
                Else
                    pDtIniReal = ""
                End If
                If Not IsDBNull(r77!sitDataFim.Value) Then
                    pDtFimReal = r77!sitDataFim
                Else
                    pDtFimReal = ""
                End If

                ' For situation "3", the notice period in SELECAO_RESCISAO replaces the absence
                ' dates. That table is filtered only by person, and only its first row is read.
                If r77!sitCodSituacao = "3" Then 'Verificar periodo de Aviso
                    bSql = "SELECT  * FROM SELECAO_RESCISAO WHERE "
                    bSql = bSql & " rscCodPessoa=" & CStr(pCodPessoa)
                    ' The loop may reach more than one code "3" row, so the recordset from an
                    ' earlier pass is closed before the query runs again.
                    If Not rRes Is Nothing Then rRes.Close()
                    rRes = Nothing
                    rRes = CR77LibLogin.HSIS.BDConexao.Execute(bSql, , 0)
                    ' No rescission selection yet, so both real dates are returned empty.
                    If rRes.EOF Then 'Situacao de desligado porem sem emissao de Liquido ou emissao de calculos provisórios
                        pDtIniReal = ""
                        pDtFimReal = ""
                    Else
                        If Not IsDBNull(rRes!rscInicAvisoPrevio.Value) Then
                            pDtIniReal = rRes!rscInicAvisoPrevio
                        Else
                            pDtIniReal = ""
                        End If
                        If Not IsDBNull(rRes!rscFimAvisoPrevio.Value) Then
                            pDtFimReal = rRes!rscFimAvisoPrevio
                        Else
                            pDtFimReal = ""
                        End If
                    End If
                End If

                ' Advances to the next row. The loop ends when the last overlapping row has
                ' overwritten the outputs.
                r77.MoveNext()
                VB6Methods.DoEvents6()
            Loop
        End If

' Both the normal path and the error handler end here, so each recordset that was opened gets
' closed exactly once.
CR_f77GetSitPessoa_Sair:
        If Not r77 Is Nothing Then
            r77.Close()
        End If
        r77 = Nothing
        If Not rRes Is Nothing Then
            rRes.Close()
        End If
        rRes = Nothing
        Exit Function

CR_f77GetSitPessoa_Erro:
        ' The error is passed to the shared handler, and the function then returns "" through the
        ' cleanup label.
        iRetorno = oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Identificação da Situação")
        CR_f77GetSitPessoa = ""
        Resume CR_f77GetSitPessoa_Sair
        Resume

    End Function

    ''' <summary>
    ''' Returns the phone of the first doctor row for the company and code, or "" when there is none
    ''' or the query fails.
    ''' </summary>
    Public Function CR_f77GetTelefMedico(ByVal pEmp As String, ByVal pCodMedico As Integer) As String
        'Objetivo: Buscar telefone do Medico
        'Parametros: - Empresa
        '            - Codigo do Medico
        'Retornos..: Telefone

        Dim bSql As String
        Dim r77 As ADODB.Recordset

        On Error GoTo CR_f77GetTelefMedico_Erro
        bSql = "SELECT * FROM SAU_MEDICO "
        CR_f77GetTelefMedico = ""
        ' Single quotes in the company code are doubled, so a quote cannot end the SQL literal
        ' early.
        bSql = bSql & " WHERE smdCodempresa = '" & Replace(pEmp, "'", "''") & "'"
        bSql = bSql & " AND smdCodMedico = " & CStr(pCodMedico)

        'Busca dados do Medico
        r77 = CR77LibLogin.HSIS.BDConexao.Execute(bSql, , 0)

        If Not r77.EOF Then
            CR_f77GetTelefMedico = r77!smdTelefone
        End If

CR_f77GetTelefMedico_Sair:
        If Not r77 Is Nothing Then r77.Close()
        r77 = Nothing
        Exit Function

CR_f77GetTelefMedico_Erro:
        CR_f77GetTelefMedico = ""
        Resume CR_f77GetTelefMedico_Sair

    End Function

    ''' <summary>
    ''' Returns the trimmed team code from the person's first PESSOA_FUNC row; a missing row, a null
    ''' column or an error all give "".
    ''' </summary>
    Public Function CR_f77GetTimePFU(ByVal pCodPessoa As Integer) As String
        'Finalidade: Buscar o time da Pessoa Fisica
        'Parametros: pCodPessoa - Codigo da Pessoa
        'Retorno...: Time da pessoa fisica
        '            '' - Pessoa nao tem time
        Dim sSql As String
        Dim r77 As ADODB.Recordset

        On Error GoTo CR_f77GetTimePFU_Erro

        CR_f77GetTimePFU = ""
        sSql = "SELECT pfuCodTime FROM PESSOA_FUNC "
        sSql = sSql & " WHERE pfuCodPessoa = " & CStr(pCodPessoa)
        r77 = CR77LibLogin.HSIS.BDConexao.Execute(sSql, , 0)
        If Not r77.EOF Then
            If Not IsDBNull(r77!pfuCodTime.Value) Then
                CR_f77GetTimePFU = Trim(r77!pfuCodTime)
            End If
        End If

CR_f77GetTimePFU_Sair:
        If Not r77 Is Nothing Then r77.Close()
        r77 = Nothing
        Exit Function

CR_f77GetTimePFU_Erro:
        CR_f77GetTimePFU = ""
        Resume CR_f77GetTimePFU_Sair

    End Function

    ''' <summary>
    ''' Finds people in the given lotation whose cargo is flagged as a secretary and whose last
    ''' situation is not '3', restricted to one company and branch. A code is returned only when
    ''' exactly one person matches; no match, several matches or an error all give Nothing, which is
    ''' 0 for an Integer result.
    ''' </summary>
    Public Function CR_f77BuscaSecretaria(ByVal pCodEmp As String, ByVal pNroFilial As Short, ByVal pCodLotacao As String) As Integer
        'Objetivo: Buscar Funcionario Ser Secretaria
        'Parametros: pCodEmp - Codigo da Empresa da Lotacao
        '            pNroFilial - Numero da Filial da Lotacao
        '            pCodLotacao - Codigo da Lotacao do funcionario responsavel
        'Retorno..: Codigo do Funcionario Responsavel

        Dim bSql As String
        Dim rFunc As ADODB.Recordset
        Dim iCont As Integer

        On Error GoTo CR_f77BuscaSecretaria_Erro

        CR_f77BuscaSecretaria = Nothing

        bSql = "SELECT mteCodPessoa FROM MATRICULA_EXTERNA, PESSOA_FUNC, PESSOA_FIS_FUNC, CES_CARGO "
        bSql = bSql & " WHERE mteCodPessoa = pfuCodPessoa"
        bSql = bSql & " AND mteCodPessoa = pffCodPessoa"
        bSql = bSql & " AND pffCodCargo = CodCargo"
        bSql = bSql & " AND IdSecretaria = 1"
        bSql = bSql & " AND pfuCodLotacao = '" & Replace(pCodLotacao, "'", "''") & "'"
        bSql = bSql & " AND mteUltSituacao <> '3'"
        ' Company and branch are bound as ADO parameters through the two ? placeholders, which are
        ' filled in the order the parameters are appended.
        bSql = bSql & " AND mteCodEmpresa = ? AND mteNroFilial = ?"

        Dim cmdFunc As New ADODB.Command
        cmdFunc.ActiveConnection = CR77LibLogin.HSIS.BDConexao
        cmdFunc.CommandText = bSql
        ' The size is at least 1, so an empty company code still produces a parameter with a
        ' positive size.
        cmdFunc.Parameters.Append(cmdFunc.CreateParameter("CodEmpresa", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(pCodEmp)), pCodEmp))
        cmdFunc.Parameters.Append(cmdFunc.CreateParameter("NroFilial", ADODB.DataTypeEnum.adSmallInt, ADODB.ParameterDirectionEnum.adParamInput, 2, pNroFilial))
        rFunc = cmdFunc.Execute()
        If rFunc.EOF Then
        Else
            iCont = 0
            Do While Not rFunc.EOF
                iCont = iCont + 1
                CR_f77BuscaSecretaria = rFunc!mteCodPessoa
                rFunc.MoveNext()
            Loop
            ' For example, two matching secretaries give iCont = 2, so the person code read last
            ' is discarded and 0 is returned.
            If iCont <> 1 Then
                CR_f77BuscaSecretaria = Nothing
            End If

        End If

CR_f77BuscaSecretaria_Sair:
        If Not rFunc Is Nothing Then
            rFunc.Close()
        End If
        rFunc = Nothing
        Exit Function

CR_f77BuscaSecretaria_Erro:
        CR_f77BuscaSecretaria = Nothing
        Resume CR_f77BuscaSecretaria_Sair

    End Function

    ''' <summary>
    ''' Performs two lookups. The person's contract type is read from PESSOA_FUNC and then mapped to
    ''' its TRCT code through TIPCONTR. A missing person, a null contract type or an error all give
    ''' "".
    ''' </summary>
    Public Function CR_f77GetTipoContrTRCT(ByVal pCodPessoa As Integer) As String
        'Objetivo: Buscar Tipo de Contrato TRCT
        'Parametros: pCodPessoa - Codigo da Pessoa
        'Retorno...: Tipo de Contrato TRCT

        Dim bSql As String
        Dim r77 As ADODB.Recordset

        On Error GoTo CR_f77GetTipoContrTRCT_Erro
        CR_f77GetTipoContrTRCT = ""
        bSql = "SELECT pfuTipoContrato FROM PESSOA_FUNC "
        bSql = bSql & " WHERE pfuCodPessoa = " & CStr(pCodPessoa)
        r77 = CR77LibLogin.HSIS.BDConexao.Execute(bSql, , 0)
        If Not r77.EOF Then
            If Not IsDBNull(r77!pfuTipoContrato.Value) Then
                bSql = "SELECT cadCodTipoContrTRCT FROM TIPCONTR "
                bSql = bSql & " WHERE cadCodDetAssunto = '" & Replace(CStr(r77!pfuTipoContrato), "'", "''") & "'"
                ' The first recordset is closed before its variable is reused for the mapping
                ' query, so that only the second one remains for cleanup.
                r77.Close()
                r77 = Nothing
                r77 = CR77LibLogin.HSIS.BDConexao.Execute(bSql, , 0)
                If IsDBNull(r77!cadCodTipoContrTRCT.Value) Then
                    CR_f77GetTipoContrTRCT = ""
                Else
                    CR_f77GetTipoContrTRCT = Trim(r77!cadCodTipoContrTRCT)
                End If
            End If

        End If

CR_f77GetTipoContrTRCT_Sair:
        If Not r77 Is Nothing Then r77.Close()
        r77 = Nothing
        Exit Function

CR_f77GetTipoContrTRCT_Erro:
        CR_f77GetTipoContrTRCT = ""
        Resume CR_f77GetTipoContrTRCT_Sair

    End Function

    ''' <summary>
    ''' Reads ESTipoIntervalo from the schedule row for the company and schedule. A missing row or a
    ''' null value gives 0. An error is shown through CR_ExibeErros and also gives 0.
    ''' </summary>
    Public Function CR_f77GetTipoIntervalo(ByVal pEmp As String, ByVal pCodHor As String) As Short
        'Objetivo: Buscar tipo de Intervalo
        'Parametros: - Empresa
        '            - Codigo do Horario
        'Retorno..: - Tipo de Intervalo ( 1- Faz Intervalo / 0- Nao Faz Intervalo)

        Dim bSql As String
        Dim iRetorno As Short
        Dim rHor1 As ADODB.Recordset

        On Error GoTo CR_f77GetTipoIntervalo_Erro

        bSql = "SELECT * FROM RGL_HORARIO" & _
               " WHERE CodEmpresa='" & Replace(pEmp, "'", "''") & "'"
        CR_f77GetTipoIntervalo = 0
        bSql = bSql & " AND CodHorario='" & Replace(pCodHor, "'", "''") & "'"
        rHor1 = CR77LibLogin.HSIS.BDConexao.Execute(bSql, , 0)

        If Not rHor1.EOF Then
            If IsDBNull(rHor1!ESTipoIntervalo.Value) Then
                CR_f77GetTipoIntervalo = 0
            Else
                CR_f77GetTipoIntervalo = rHor1!ESTipoIntervalo
            End If
        End If

CR_f77GetTipoIntervalo_Sair:
        If Not rHor1 Is Nothing Then rHor1.Close()
        rHor1 = Nothing
        Exit Function

CR_f77GetTipoIntervalo_Erro:
        iRetorno = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Tipo Intervalo", 0)
        CR_f77GetTipoIntervalo = 0
        Resume CR_f77GetTipoIntervalo_Sair

    End Function

    ''' <summary>
    ''' Works like CR_f77GetTipoIntervalo but reads TipoJornada. A missing row, a null value or an
    ''' error all give 0, and errors are shown to the user.
    ''' </summary>
    Public Function CR_f77GetTipoJornada(ByVal pEmp As String, ByVal pCodHor As String) As Short
        'Objetivo: Buscar tipo de jornada
        'Parametros: pEmp - Codigo da Empresa
        '            pCodHor - Codigo do Horario
        'Retorno..: Tipo de Jornada (1- Fixo/0- Flexivel)

        Dim bSql As String
        Dim iRetorno As Short
        Dim rHor1 As ADODB.Recordset

        On Error GoTo CR_f77GetTipoJornada_Erro

        bSql = "SELECT * FROM RGL_HORARIO" & _
               " WHERE CodEmpresa='" & Replace(pEmp, "'", "''") & "'"
        CR_f77GetTipoJornada = 0
        bSql = bSql & " AND CodHorario='" & Replace(pCodHor, "'", "''") & "'"
        rHor1 = CR77LibLogin.HSIS.BDConexao.Execute(bSql, , 0)

        If Not rHor1.EOF Then
            If IsDBNull(rHor1!TipoJornada.Value) Then
                CR_f77GetTipoJornada = 0
            Else
                CR_f77GetTipoJornada = rHor1!TipoJornada
            End If
        End If

CR_f77GetTipoJornada_Sair:
        If Not rHor1 Is Nothing Then rHor1.Close()
        rHor1 = Nothing
        Exit Function

CR_f77GetTipoJornada_Erro:
        iRetorno = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Tipo Jornada", 0)
        CR_f77GetTipoJornada = 0
        Resume CR_f77GetTipoJornada_Sair

    End Function

    ''' <summary>
    ''' Combines two module options into one choice. Option (6,13) equal to "1" or "2" sets
    ''' iTipoContab to nonzero. For option (6,35), "2" selects project/activity unless the table
    ''' check fails. Any other value selects project/activity only when iTipoContab is nonzero. For
    ''' example, "2" and "1" give True, and "" and "3" give False.
    ''' </summary>
    Public Function CR_f77GetTpContabilizacaoNova() As Boolean

        '-----------------------------------------------------------
        'Finalidade: Se Tipo de Contabilização = 2 - Analitica  e
        '                Tipo de Contabilização Global = 2 - Projeto/Atividade
        '                então True caso LCTO_CONTABIL_PORJ_ATIV com todos PROJETOS
        'Parametros: -
        'Retorno...: True/False
        '-----------------------------------------------------------

        Dim iRet As Short
        Dim sTipoContab As String
        Dim iTipoContab As Integer
        Dim iOpcao As Integer

        sTipoContab = ""
        ' sTipoContab is reused for the second option read below, so its first value is copied
        ' into iTipoContab before that call.
        iRet = CR77Lib.oFAD.CR_fGetOpcaoModulo(6, 13, sTipoContab)

        CR_f77GetTpContabilizacaoNova = False

        If Trim(sTipoContab) = "1" Then
            iTipoContab = 1
        ElseIf Trim(sTipoContab) = "2" Then
            iTipoContab = 2
        Else
            iTipoContab = 0
        End If

        iRet = CR77Lib.oFAD.CR_fGetOpcaoModulo(6, 35, sTipoContab)
        Select Case Trim(sTipoContab)
            Case "1"
                iOpcao = 1 ' Global
                If iTipoContab <> 0 Then
                    iOpcao = 2 ' Projeto/Atividade
                End If
            Case "2"
                iOpcao = 2 ' Projeto/Atividade
                ' Falls back to global when the check on LCTO_CONTABIL_PROJ_ATIV returns False.
                If Not CR77Lib.oModObj.CR_f77ExisteColunaTabela("LCTO_CONTABIL_PROJ_ATIV", "*") Then
                    iOpcao = 1
                End If
            Case Else
                iOpcao = 1 ' Global
                If iTipoContab <> 0 Then
                    iOpcao = 2 ' Projeto/Atividade
                End If
        End Select

        ' The result is True only when the choice ends at 2, project/activity.
        If iOpcao = 1 Then
            CR_f77GetTpContabilizacaoNova = False
        Else
            CR_f77GetTpContabilizacaoNova = True
        End If

    End Function

    ''' <summary>
    ''' Returns the CRM state abbreviation of the first doctor row for the company and code, or ""
    ''' when there is none or the query fails.
    ''' </summary>
    Public Function CR_f77GetUfCrmMedico(ByVal pEmp As String, ByVal pCodMedico As Integer) As String
        'Objetivo: Buscar Numero CRM Medico
        'Parametros: - Empresa
        '            - Codigo do Medico
        'Retornos..: Sigla Uf Numero CRM

        Dim bSql As String
        Dim r77 As ADODB.Recordset

        On Error GoTo CR_f77GetUfCrmMedico_Erro
        bSql = "SELECT * FROM SAU_MEDICO "
        CR_f77GetUfCrmMedico = ""
        bSql = bSql & " WHERE smdCodempresa = '" & Replace(pEmp, "'", "''") & "'"
        bSql = bSql & " AND smdCodMedico = " & CStr(pCodMedico)
        r77 = CR77LibLogin.HSIS.BDConexao.Execute(bSql, , 0)

        'Busca dados do Medico
        If Not r77.EOF Then
            CR_f77GetUfCrmMedico = r77!smdUFCRM
        End If

CR_f77GetUfCrmMedico_Sair:
        If Not r77 Is Nothing Then r77.Close()
        r77 = Nothing
        Exit Function

CR_f77GetUfCrmMedico_Erro:
        CR_f77GetUfCrmMedico = ""
        Resume CR_f77GetUfCrmMedico_Sair

    End Function

    ''' <summary>
    ''' Moves the user's current access data (date, time, station and failed attempts) into the
    ''' previous-access columns. It then stamps today's date, the current time and pEstacao as the
    ''' current access and resets the failed attempts to 0. The result is True only after the update
    ''' has run. A missing user returns False without a message.
    ''' </summary>
    Friend Function CR_f77GravaAcessoAtual(ByVal pUsrID As String, ByVal pEstacao As String) As Boolean
        'Objetivo: Obter acesso antigo e mover para o novo
        'Parametros: - Codigo do Usuario
        '            - Estacao
        'Retornos..: True ou False

        Dim sSql As String
        Dim iRet As Short
        Dim r77Nome As ADODB.Recordset
        Dim sDtnAcesso As String
        Dim sHraAcesso As String
        Dim sEstacao As String
        Dim iTenta As Short
        Dim iErro As Short

        On Error GoTo CR_f77GravaAcessoAtual_Erro

        ' The SQL uses the notation that oSQL.CR_Traduz converts into CR_SQLGerado. If the
        ' translation fails, the error is shown and the function returns False.
        sSql = "SELECT U.* FROM SIS_USUARIO U" & _
               " WHERE U.Codigo = $[" & UCase(pUsrID) & "]"

        CR_f77GravaAcessoAtual = False
        sDtnAcesso = ""
        sHraAcesso = ""
        sEstacao = ""
        If oSQL.CR_Traduz(sSql, False) Then
            r77Nome = CR77LibLogin.HSIS.BDConexao.Execute(oSQL.CR_SQLGerado, , 0)
        Else
            iRet = oErr.CR_ExibeErros(1019, oSQL.CR_MsgErro & Chr(13) & Chr(10) & oSQL.CR_SQLGerado, 16, "Login: CR_f77GravaAcessoAtual", 0)
            GoTo CR_f77GravaAcessoAtual_Sair
        End If

        If r77Nome.EOF Then
            'Usuario nao tem acesso - Mensagem ja foi emitida antes
        Else
            'Obter Dados do Usuario
            If IsDBNull(r77Nome!DataAcessoAtu.Value) Then
                sDtnAcesso = ""
            Else
                sDtnAcesso = r77Nome!DataAcessoAtu
            End If

            If IsDBNull(r77Nome!HoraAcessoAtu.Value) Then
                sHraAcesso = ""
            Else
                sHraAcesso = r77Nome!HoraAcessoAtu
            End If

            If IsDBNull(r77Nome!EstacaoAcessoAtu.Value) Then
                sEstacao = ""
            Else
                sEstacao = r77Nome!EstacaoAcessoAtu
            End If

            ' A null attempt count is carried over as 0.
            If IsDBNull(r77Nome!TentativasSemSucessoAtu.Value) Then
                iTenta = 0
            Else
                iTenta = r77Nome!TentativasSemSucessoAtu
            End If

            sSql = "UPDATE SIS_USUARIO "
            sSql = sSql & " SET DataAcessoAnt=@" & sDtnAcesso
            sSql = sSql & " ,HoraAcessoAnt=$[" & sHraAcesso
            sSql = sSql & "],EstacaoAcessoAnt=$[" & sEstacao

            sSql = sSql & "],TentativasSemSucessoAnt=%" & CStr(iTenta)
            ' The new access date and time are formatted as dd/mm/yyyy and hh:mm:ss before being
            ' placed in the translated SQL.
            sSql = sSql & " ,DataAcessoAtu=@" & VB6Methods.Format6(Today, "dd/mm/yyyy", 0, 0)
            sSql = sSql & " ,HoraAcessoAtu=$[" & VB6Methods.Format6(TimeOfDay, "hh:mm:ss", 0, 0)
            sSql = sSql & "],EstacaoAcessoAtu=$[" & pEstacao
            sSql = sSql & "],TentativasSemSucessoAtu=%0"
            sSql = sSql & " WHERE Codigo=$[" & UCase(pUsrID) & "]"

            If oSQL.CR_Traduz(sSql, False) Then
                ' iErro = 1 marks that the update is running, so an error raised there is reported
                ' together with the generated SQL.
                iErro = 1
                CR77LibLogin.HSIS.BDConexao.Execute(oSQL.CR_SQLGerado, , ADODB.CommandTypeEnum.adCmdUnspecified)
                iErro = 2
            Else
                iRet = oErr.CR_ExibeErros(1019, oSQL.CR_MsgErro & Chr(13) & Chr(10) & oSQL.CR_SQLGerado, 16, "Login: CR_f77GravaAcessoAtual", 0)
                GoTo CR_f77GravaAcessoAtual_Sair
            End If

            CR_f77GravaAcessoAtual = True
        End If

CR_f77GravaAcessoAtual_Sair:
        If Not r77Nome Is Nothing Then
            r77Nome.Close()
        End If
        r77Nome = Nothing
        Exit Function

CR_f77GravaAcessoAtual_Erro:
        ' Only an error raised during the update includes the SQL text. Earlier errors report just
        ' the description.
        If iErro = 1 Then
            iRet = oErr.CR_ExibeErros(Err.Number, Err.Description & "Sql.: " & oSQL.CR_SQLGerado, 16, "Login: CR_f77GravaAcessoAtual", 0)
        Else
            iRet = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: CR_f77GravaAcessoAtual", 0)
        End If
        CR_f77GravaAcessoAtual = False
        Resume CR_f77GravaAcessoAtual_Sair

    End Function

    ''' <summary>
    ''' Module option (7,13) decides whether the check applies. An empty value counts as 1, and 2
    ''' returns True with no query. Any other value runs the check, which returns True only when the
    ''' lotation is linked to the company and branch in SAU_LOTACAO_LOCAL and also exists in LOTACAO
    ''' for pEmpLotac.
    ''' </summary>
    Public Function CR_f77LotacaoUnidade(ByVal pEmpLocal As String, ByVal pFilial As Short, ByVal pEmpLotac As String, ByVal pCodLotacao As String) As Boolean
        'Objetivo: Verificar se a Lotacao eh do Tipo unidade
        'Parametros: - Empresa da Unidade de Trabalho
        '            - Codigo filial
        '            - Empresa da Lotacao
        '            - Codigo da Lotacao
        'Retorno..: True/False

        Dim bsql, sObrigar As String
        Dim r77 As ADODB.Recordset
        Dim iRet As Short
        Dim iOpcao As Short

        On Error GoTo CR_f77LotacaoUnidade_Erro

        bsql = ""

        sObrigar = ""
        iRet = CR77Lib.oFAD.CR_fGetOpcaoModulo(7, 13, sObrigar)

        CR_f77LotacaoUnidade = False
        If sObrigar = "" Then
            iOpcao = 1
        Else
            ' Val reads the leading number of the option. For example, a non-numeric value gives 0
            ' and falls through to the database check.
            iOpcao = CShort(Val(sObrigar))
        End If

        If iOpcao = 2 Then 'Não validar o aminosub sendo funcionarios com carteira comum
            CR_f77LotacaoUnidade = True
        Else

            ' The join requires the local lotation link and the lotation record to share the same
            ' code, so a lotation belonging to another company is not accepted.
            bsql = "SELECT lotCodLotacao"
            bsql = bsql & " FROM SAU_LOTACAO_LOCAL, LOTACAO WHERE sllCodEmpresa='" & Replace(pEmpLocal, "'", "''") & "'"
            bsql = bsql & " AND sllNroFilial = " & CStr(pFilial)
            bsql = bsql & " AND sllCodLotacao = lotCodLotacao"
            bsql = bsql & " AND lotCodEmpresa='" & Replace(pEmpLotac, "'", "''") & "'"
            bsql = bsql & " AND lotCodLotacao='" & Replace(pCodLotacao, "'", "''") & "'"

            'Processar SQL
            r77 = CR77LibLogin.HSIS.BDConexao.Execute(bsql, , 0)

            'Verificar se Leu o lancamento
            If Not r77.EOF Then
                CR_f77LotacaoUnidade = True
            End If
        End If

CR_f77LotacaoUnidade_Sair:
        ' When option 2 skips the query, r77 is never assigned, so the Nothing check avoids
        ' closing a recordset that does not exist.
        If Not r77 Is Nothing Then r77.Close()
        r77 = Nothing
        Exit Function

CR_f77LotacaoUnidade_Erro:
        ' An error is treated as "not a unit", and the function returns False.
        CR_f77LotacaoUnidade = False
        Resume CR_f77LotacaoUnidade_Sair

    End Function

End Class
