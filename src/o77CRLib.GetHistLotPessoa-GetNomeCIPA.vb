' Read-only lookups that answer single questions from the HR database through the shared ADODB
' connection in CR77LibLogin.HSIS.BDConexao. Each function builds one SQL string, executes it,
' reads at most the first row, and closes the recordset in a shared exit block. History lookups
' take a cutoff date, format it with oLib.CR_FormatData for the connection's database class, and
' sort newest first so the first row is the entry in effect at that date. Other functions return
' one column chosen by a numeric selector, a name looked up by code, or a flag. No match gives an
' empty string, False, 0 or 2 rather than an error. Text arguments are placed in quoted literals
' with their single quotes doubled, and CR_f77GetListaNegra relies on the private
' CR_f77ListaValoresSQL to build its IN list.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Text
Imports System
Imports ADODB
Imports CRDater80
Imports CRCalUnv80
Imports CRCnxMgr80
Imports CRErro80
Imports CRProg80
Imports CRSegMgr80
Imports CRLib80
Imports CRLicMgr80
Imports CRLibFAD80
Imports CREmpMgr80
Imports CRAudit80
Imports CR_URLCheck
Imports System.Management
Imports CRToolBar80
Imports CRChkVer80
Imports CRResMgr80
Imports CRCfgMgr80
Imports CRCustom80

Partial Friend Class o77CRLib

    '----------------------------------------------------------------------------------
    ' CLASSES E OBJETOS
    '----------------------------------------------------------------------------------
    ' Sessão: CLASSES E OBJETOS 
    ' Áreas : LOTAÇÃO, JORNADA
    '         BENEFÍCIOS, HIERARQUIA CARGOS, TABELA SALARIAL, REAJUSTE, QUADRO DE 
    '         EFETIVO
    '----------------------------------------------------------------------------------

    '27/10/2000
    Public Function CR_f77GetHistLotPessoa(ByVal pCodPessoa As Integer, _
                                           ByVal pDataF As String, _
                                           ByVal pCodEmp As String, _
                                           ByVal pNroFilial As Short, _
                                           ByRef pCodLotacao As String, _
                                           ByRef pDataEntrada As String) _
                                           As Boolean

        Dim SQL As String = ""

        ' Any error jumps to CR_Err, which blanks both outputs, reports through oErr.CR_TrataErros
        ' and returns False, then continues at CR_Exit so the recordset is still closed.
        On Error GoTo CR_Err

        ' Outputs are cleared before the query, so callers never see stale values from an earlier
        ' call, whether no row exists or an error happens partway.
        CR_f77GetHistLotPessoa = False
        pCodLotacao = ""
        pDataEntrada = ""

        SQL = "SELECT hltDataEntrada,hltCodLotacao "
        SQL = SQL & " FROM HIST_LOTACAO "
        SQL = SQL & " WHERE "
        SQL = SQL & " hltCodPessoa = " & pCodPessoa
        ' The "<=" keeps an entry dated exactly on pDataF. The literal's syntax comes from
        ' CR_FormatData and depends on BDClasse, so it works across the supported database types.
        SQL = SQL & " AND hltDataEntrada <= " & oLib.CR_FormatData(pDataF, CR77LibLogin.HSIS.BDClasse)
        ' Newest first means the single row read is the latest lotação on or before pDataF. For
        ' example, entries on 1 March and 1 June with a cutoff in April give the March entry.
        SQL = SQL & " ORDER BY hltDataEntrada DESC"

        Dim oRs77 As ADODB.Recordset
        oRs77 = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

        ' EOF straight after Execute means there is no history up to the cutoff. The function
        ' still returns True with empty outputs, so True means the query ran, not that a row was
        ' found.
        If Not oRs77.EOF Then
            pCodLotacao = oRs77("hltCodLotacao").Value
            pDataEntrada = oRs77("hltDataEntrada").Value
        Else
            ' returns empty data if there is no history data
        End If

        CR_f77GetHistLotPessoa = True

CR_Exit:
        ' The Nothing check covers errors raised before the recordset was assigned, such as a
        ' failing Execute, because both the normal path and the error path reach this block.
        If Not oRs77 Is Nothing Then
            oRs77.Close()

        End If
        oRs77 = Nothing
        Exit Function

CR_Err:
        Dim iRetorno As Short

        iRetorno = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Busca Lotação Anterior do Colaborador")
        pCodLotacao = ""
        pDataEntrada = ""
        CR_f77GetHistLotPessoa = False
        ' Resume clears the error state and continues at the cleanup, leaving the result False.
        Resume CR_Exit

    End Function

    Public Function CR_f77GetHistSalAnterior(ByVal pCodPessoa As Integer, _
                                           ByVal pDataF As String, _
                                           ByVal pCodEmp As String, _
                                           ByVal pNroFilial As Short, _
                                           ByRef pCodcargo As String) _
                                           As Boolean

        Dim SQL As String = ""

        On Error GoTo CR_Err

        ' As in the other history lookups, the output is cleared first so that "no earlier record"
        ' reads as an empty code with a True result.
        CR_f77GetHistSalAnterior = False
        pCodcargo = ""


        SQL = "SELECT * FROM RGL_HISTORICO_SALARIAL "
        SQL = SQL & " WHERE "
        SQL = SQL & " CodPessoa = " & pCodPessoa
        ' Strict "<" here, unlike the "<=" in CR_f77GetHistSalPessoa, so a change dated exactly on
        ' pDataF is excluded and the row is the position held before it. For example, changes on
        ' the 10th and the 20th with pDataF on the 20th return the CodCargo from the 10th.
        SQL = SQL & " AND DataAlteracao < " & oLib.CR_FormatData(pDataF, CR77LibLogin.HSIS.BDClasse)
        SQL = SQL & " ORDER BY DataAlteracao DESC"

        Dim oRs77 As ADODB.Recordset
        oRs77 = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

        If Not oRs77.EOF Then
            ' Prefixing "" turns a DBNull CodCargo into an empty string instead of raising a
            ' conversion error.
            pCodcargo = "" & oRs77("CodCargo").Value
        End If
        CR_f77GetHistSalAnterior = True

CR_Exit:
        If Not oRs77 Is Nothing Then
            oRs77.Close()

        End If
        oRs77 = Nothing
        Exit Function

CR_Err:
        Dim iRetorno As Short

        iRetorno = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Busca Histórico de Cargo Anterior do Colaborador")
        pCodcargo = ""
        CR_f77GetHistSalAnterior = False
        Resume CR_Exit
    End Function

    Public Function CR_f77GetHistSalPessoa(ByVal pCodPessoa As Integer, _
                                         ByVal pDataF As String, _
                                         ByVal pCodEmp As String, _
                                         ByVal pNroFilial As Short, _
                                         ByRef pCodcargo As String, _
                                         ByRef pDenomCargo As String, _
                                         ByRef pDataAlteracao As String) _
                                         As Boolean

        Dim SQL As String = ""

        On Error GoTo CR_Err

        CR_f77GetHistSalPessoa = False
        pCodcargo = ""
        pDenomCargo = ""
        pDataAlteracao = ""


        SQL = "SELECT * FROM RGL_HISTORICO_SALARIAL "
        SQL = SQL & " WHERE "
        SQL = SQL & " CodPessoa = " & pCodPessoa
        ' "<=" counts a change made on pDataF itself, so the row describes the position in effect
        ' on that date.
        SQL = SQL & " AND DataAlteracao <= " & oLib.CR_FormatData(pDataF, CR77LibLogin.HSIS.BDClasse)
        SQL = SQL & " ORDER BY DataAlteracao DESC"

        Dim oRs77 As ADODB.Recordset
        oRs77 = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

        If Not oRs77.EOF Then
            pCodcargo = "" & oRs77("CodCargo").Value
            pDenomCargo = "" & oRs77("Denominacao").Value
            ' This field has no "" prefix, unlike the two above, so a null DataAlteracao raises an
            ' error. Control then goes to CR_Err, which blanks all three outputs and returns
            ' False.
            pDataAlteracao = oRs77("DataAlteracao").Value
        End If
        CR_f77GetHistSalPessoa = True

CR_Exit:
        If Not oRs77 Is Nothing Then
            oRs77.Close()

        End If
        oRs77 = Nothing
        Exit Function

CR_Err:
        Dim iRetorno As Short

        iRetorno = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Busca Hist. Sal. Anterior do Colaborador")
        pCodcargo = ""
        pDenomCargo = ""
        pDataAlteracao = ""
        CR_f77GetHistSalPessoa = False
        Resume CR_Exit
    End Function

    '27/10/2000
    Public Function CR_f77GetDataEntradaCargo(ByVal pCodEmpresa As String, _
                                             ByVal pNroFilial As Short, _
                                             ByVal pCodPessoa As Integer, _
                                             ByVal pDataF As String, _
                                             ByRef pDataAlteracao As String) _
                                             As Boolean

        Dim SQL As String = ""

        On Error GoTo CR_Err

        CR_f77GetDataEntradaCargo = False
        pDataAlteracao = ""

        SQL = "SELECT * FROM RGL_HISTORICO_SALARIAL "
        SQL = SQL & " WHERE "
        SQL = SQL & " CodPessoa = " & pCodPessoa
        ' Of the history lookups here, only this one also restricts by company and branch.
        ' Doubling the quotes keeps a company code that contains an apostrophe inside its literal.
        SQL = SQL & " AND CodEmpresa ='" & Replace(pCodEmpresa, "'", "''") & "'"
        SQL = SQL & " AND NroFilial =" & pNroFilial
        SQL = SQL & " AND DataAlteracao <= " & oLib.CR_FormatData(pDataF, CR77LibLogin.HSIS.BDClasse)
        SQL = SQL & " ORDER BY DataAlteracao DESC"

        Dim oRs77 As ADODB.Recordset
        oRs77 = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

        If Not oRs77.EOF Then
            ' The latest change on or before pDataF gives the date the position held at that
            ' cutoff took effect.
            pDataAlteracao = oRs77("DataAlteracao").Value
        End If
        CR_f77GetDataEntradaCargo = True

CR_Exit:
        If Not oRs77 Is Nothing Then
            oRs77.Close()

        End If
        oRs77 = Nothing
        Exit Function

CR_Err:
        Dim iRetorno As Short

        iRetorno = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "BuscaDataEntradaCargo")
        ' This error path does not reset pDataAlteracao. It keeps whatever was assigned before the
        ' error, normally the empty string set at the start.
        CR_f77GetDataEntradaCargo = False
        Resume CR_Exit
    End Function

    Public Function CR_f77GetInformacaoGrupoHorario(ByVal pCodEmpresa As String, _
                                                    ByVal pCodGrupo As String, _
                                                    ByVal pTipo As Short) _
                                                    As String
        ' Errors here are shown through CR_ExibeErros with code 16 rather than CR_TrataErros, and
        ' the function returns "".
        On Error GoTo CR_Err

        Dim oRs As ADODB.Recordset
        Dim SQL As New StringBuilder

        CR_f77GetInformacaoGrupoHorario = ""
        SQL.Clear()
        SQL.Append("SELECT * FROM RGL_GRUPO_HORARIO")
        SQL.Append(" WHERE CodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'")
        SQL.Append(" AND CodGrupo = '" & Replace(pCodGrupo, "'", "''") & "'")

        oRs = CR77LibLogin.HSIS.BDConexao.Execute(SQL.ToString)

        If Not oRs.EOF Then
            ' pTipo picks the single column returned from the matching group. For example, 5
            ' returns CHSemanal as text. Values outside 3 to 11 match no Case and leave the result
            ' "".
            Select Case pTipo
                Case 3
                    ' The "" prefix turns a DBNull into an empty string and numbers into their
                    ' text form, so every branch returns a String.
                    CR_f77GetInformacaoGrupoHorario = "" & oRs("Descricao").Value
                Case 4
                    CR_f77GetInformacaoGrupoHorario = "" & oRs("CHMensal").Value
                Case 5
                    CR_f77GetInformacaoGrupoHorario = "" & oRs("CHSemanal").Value
                Case 6
                    CR_f77GetInformacaoGrupoHorario = "" & oRs("CHDiaria").Value
                Case 7
                    CR_f77GetInformacaoGrupoHorario = "" & oRs("DiasValeTransporte").Value
                Case 8
                    CR_f77GetInformacaoGrupoHorario = "" & oRs("DiasValeRefeicao").Value
                Case 9
                    CR_f77GetInformacaoGrupoHorario = "" & oRs("IndGrpHorPrincipal").Value
                Case 10
                    CR_f77GetInformacaoGrupoHorario = "" & oRs("CodGrpHorPrincipal").Value
                Case 11
                    CR_f77GetInformacaoGrupoHorario = "" & oRs("CHTimeSheet").Value
            End Select
        Else
            'Não encontrou nada.
        End If

CR_Exit:
        ' Reached both after success and through Resume from CR_Err. The Nothing check guards
        ' against a recordset that was never assigned.
        If Not oRs Is Nothing Then
            oRs.Close()

        End If
        oRs = Nothing
        Exit Function

CR_Err:
        Dim iRetorno As Short
        iRetorno = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Func: CR_f77GetInformacaoGrupoHorario", 0)
        CR_f77GetInformacaoGrupoHorario = ""
        Resume CR_Exit
    End Function

    '09-Jan-2014
    ' verifica se o cargo é cargo de confiança
    ' entradas: pEmp: codEmpresa do cargo
    '           pCodcargo: codCargo
    '3.9
    Public Function CR_f77CargoConfianca(ByVal pEmp As String, _
                                         ByVal pCodcargo As String) _
                                         As Boolean
        On Error GoTo CR_Err

        ' ve se é cargo confianca
        Dim sSql As String

        sSql = "SELECT ElegivelFuncConf FROM CES_CARGO WHERE CodEmpresa = '" & Replace(pEmp, "'", "''") & "' "
        sSql = sSql & " AND CodCargo = '" & Replace(pCodcargo, "'", "''") & "'"
        ' The flag condition is part of the query, so the mere existence of a row is the answer
        ' and no column value needs reading.
        sSql = sSql & " AND ElegivelFuncConf=1"
        Dim oRs77 As ADODB.Recordset
        oRs77 = CR77LibLogin.HSIS.BDConexao.Execute(sSql)
        ' False covers both an unknown cargo and a cargo whose ElegivelFuncConf is not 1.
        If oRs77.EOF Then
            CR_f77CargoConfianca = False
        Else
            CR_f77CargoConfianca = True
        End If

CR_Exit:
        If Not oRs77 Is Nothing Then
            oRs77.Close()

        End If
        oRs77 = Nothing
        Exit Function

CR_Err:
        ' Failures are not reported, so a query error is indistinguishable from "not eligible".
        CR_f77CargoConfianca = False
        Resume CR_Exit
    End Function

    '06/12/2012: 3.63
    Public Function CR_f77GetInfoTabelaSalarial(ByVal pP_EmpCargo As String, _
                                                ByVal pCodcargo As String, _
                                                ByVal pCodTabSalario As String, _
                                                ByVal pTipo As Short) _
                                                As String
        On Error GoTo CR_Err
        Dim oRs As ADODB.Recordset

        Dim iRet As Short

        Dim bRet As Boolean

        Dim sSQL As String = ""

        CR_f77GetInfoTabelaSalarial = ""

        sSQL = "SELECT CES_TABSAL_VIGENCIA.*"

        sSQL = sSQL & " FROM "
        sSQL = sSQL & "CES_CLASSE_CARGO, CES_TABSAL_VIGENCIA"
        sSQL = sSQL & " WHERE "
        ' The join ties the cargo's class row to the validity rows of the same company and salary
        ' group.
        sSQL = sSQL & "CES_CLASSE_CARGO.CodEmpresa = CES_TABSAL_VIGENCIA.CodEmpresa"
        sSQL = sSQL & " AND "
        sSQL = sSQL & "CES_CLASSE_CARGO.CodGrupo = CES_TABSAL_VIGENCIA.CodGrupo"

        sSQL = sSQL & " AND "
        sSQL = sSQL & "CES_CLASSE_CARGO.CodEmpresa = '" & Replace(pP_EmpCargo, "'", "''") & "'"
        sSQL = sSQL & " AND "
        sSQL = sSQL & "CES_CLASSE_CARGO.CodCargo = '" & Replace(pCodcargo, "'", "''") & "'"
        sSQL = sSQL & " AND "

        ' se o módulo FAD.TAB_SALARIAL.GRUPO_SALARIAL estiver liberado
        ' então seleciona a partir do grupo salarial do cargo
        Dim sVal As String = ""
        ' Only the returned sVal is examined. When its trimmed value is "1", the group filter
        ' using pCodTabSalario is added; otherwise pCodTabSalario plays no part in the query.
        bRet = oFAD.CR_fGetOpcaoModulo(3, 3, sVal)
        If Trim(sVal) = "1" Then
            ' seleciona a partir do grupo salarial do cargo
            sSQL = sSQL & "CES_CLASSE_CARGO.CodGrupo = '" & Replace(pCodTabSalario, "'", "''") & "'"
            ' Each optional condition ends with " AND ", and the Ativa condition below always
            ' follows, so the WHERE clause is complete in both branches.
            sSQL = sSQL & " AND "
        End If

        ' Only validity rows marked active are considered.
        sSQL = sSQL & "CES_TABSAL_VIGENCIA.Ativa = 1"


        oRs = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)

        ' There is no ORDER BY, so when several active rows match, which one is read first is up
        ' to the database.
        If Not oRs.EOF Then
            ' 1 returns the salary group, 2 the table code and 3 the validity date as text. Any
            ' other pTipo returns "".
            Select Case pTipo
                Case 1
                    CR_f77GetInfoTabelaSalarial = "" & oRs("CodGrupo").Value
                Case 2
                    CR_f77GetInfoTabelaSalarial = "" & oRs("CodTabela").Value
                Case 3
                    CR_f77GetInfoTabelaSalarial = "" & oRs("DataVigencia").Value
            End Select
        End If

CR_Exit:
        If Not oRs Is Nothing Then
            oRs.Close()

        End If
        oRs = Nothing
        Exit Function

CR_Err:
        iRet = oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Func: CR_f77GetInfoTabelaSalarial")

        ' When CR_TrataErros returns 5, Resume Next continues at the statement after the one that
        ' failed. Any other return value ends the call with "".
        If iRet = 5 Then
            Resume Next
        End If
        CR_f77GetInfoTabelaSalarial = ""
        Resume CR_Exit
    End Function

    Public Function CR_f77GetListaNegra(ByVal sMotivos As String, _
                                          Optional ByVal sCPF As String = "", _
                                          Optional ByVal sPIS As String = "") _
                                          As Boolean
        Dim sSql As String = ""
        On Error GoTo CR_Err


        ' With neither identifier, the query would match anyone with a listed exit reason, so the
        ' function returns False without querying.
        If Trim(sCPF) = "" And Trim(sPIS) = "" Then
            CR_f77GetListaNegra = False
            Exit Function
        End If

        Dim oRs77 As ADODB.Recordset

        CR_f77GetListaNegra = False


        sSql = "SELECT pffCodMotivoSaida FROM PESSOA_FIS_FUNC, PESSOA_FISICA "
        sSql = sSql & " WHERE pfiCodPessoa = pffCodPessoa"

        ' These tests use the untrimmed values, so a CPF made only of spaces still enters the CPF
        ' branch and is compared literally. When both values are given, the OR is wrapped in
        ' parentheses so it does not absorb the surrounding AND conditions.
        If sCPF <> "" Then
            sSql = sSql & " And (pfiCPFNumeroDigito = '" & Replace(sCPF, "'", "''") & "'"
            If sPIS <> "" Then
                sSql = sSql & " or pfiPISNumeroDigito = '" & Replace(sPIS, "'", "''") & "')"
            Else
                sSql = sSql & ")"
            End If
        Else
            If sPIS <> "" Then
                sSql = sSql & " And pfiPISNumeroDigito = '" & Replace(sPIS, "'", "''") & "'"
            End If
        End If


        ' sMotivos is a comma-separated list converted into IN values. For example, "1, 5" becomes
        ' 1,5 and "A" becomes 'A'.
        sSql = sSql & " And pffCodMotivoSaida in (" & CR_f77ListaValoresSQL(sMotivos) & ")"

        oRs77 = CR77LibLogin.HSIS.BDConexao.Execute(sSql)

        ' Any matching person with one of the listed exit reasons makes the result True.
        If Not oRs77.EOF Then
            CR_f77GetListaNegra = True
        End If

CR_Exit:
        If Not oRs77 Is Nothing Then
            oRs77.Close()

        End If
        oRs77 = Nothing
        Exit Function

CR_Err:

        Dim iRetorno As Short

        iRetorno = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Func: CR_f77GetListaNegra")
        CR_f77GetListaNegra = False
        Resume CR_Exit
    End Function

    ' monta a lista de valores de uma cláusula IN a partir de itens separados por vírgula
    Private Function CR_f77ListaValoresSQL(ByVal pLista As String) As String
        Dim sRet As New StringBuilder
        Dim bPrimeiro As Boolean = True
        Dim nValor As Long
        ' Prefixing "" turns a Nothing list into "", which Split returns as a single empty item.
        For Each sItem As String In Split("" & pLista, ",")
            Dim s As String = Trim(sItem)
            ' A comma goes before every item except the first, so empty items keep their
            ' positions. For example, "1,,2" stays 1,,2, and an empty pLista yields an empty
            ' string.
            If Not bPrimeiro Then sRet.Append(",")
            bPrimeiro = False
            If s = "" Then
                ' item vazio permanece vazio
            ElseIf s.Length >= 2 AndAlso s.StartsWith("'") AndAlso s.EndsWith("'") Then
                ' An item already wrapped in quotes has the wrapper removed and its doubled quotes
                ' undone, then is re-escaped on the next line, so quotes end up doubled exactly
                ' once: 'O''Neil' gives O'Neil and then 'O''Neil'.
                s = Replace(s.Substring(1, s.Length - 2), "''", "'")
                sRet.Append("'" & Replace(s, "'", "''") & "'")
            ElseIf Long.TryParse(s, Globalization.NumberStyles.AllowLeadingSign, Globalization.CultureInfo.InvariantCulture, nValor) Then
                sRet.Append(s)
            Else
                ' Everything else is treated as text: quotes are doubled and the item is wrapped,
                ' for example A becomes 'A'.
                sRet.Append("'" & Replace(s, "'", "''") & "'")
            End If
        Next
        Return sRet.ToString()
    End Function

    '14/10/2014 
    'Pesquisa a modalidade da pessoa lá em PESSOA FUNC
    Public Function CR_f77GetMDOPFU(ByVal pCodPessoa As Integer) As String
        On Error GoTo CR_Err
        Dim sSQL As String = ""
        Dim oRs77 As ADODB.Recordset
        CR_f77GetMDOPFU = ""
        sSQL = "SELECT pfuCodMaoObra FROM PESSOA_FUNC "
        sSQL = sSQL & " WHERE pfuCodPessoa = " & pCodPessoa

        oRs77 = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)

        If Not oRs77.EOF Then
            ' A null column leaves the preset "". Otherwise the code is returned without
            ' surrounding spaces.
            If Not VB.IsDBNull(oRs77("pfuCodMaoObra").Value) Then
                CR_f77GetMDOPFU = VB.Trim(oRs77("pfuCodMaoObra").Value)
            End If
        End If

CR_Exit:

        If Not oRs77 Is Nothing Then
            oRs77.Close()

        End If
        oRs77 = Nothing
        Exit Function
CR_Err:
        ' Errors are not reported and give the same "" as a missing person.
        CR_f77GetMDOPFU = ""
        Resume CR_Exit

    End Function

    Public Function CR_f77GetMesDataBase(ByVal pCodSind As String) As Short
        ' Errors skip the failing statement instead of jumping to a handler. The result was preset
        ' to 0 before the query, so a failure before any later assignment still returns 0.
        On Error Resume Next
        Dim SQL As String
        Dim oRs77 As ADODB.Recordset

        SQL = "SELECT * FROM SINDICATO "
        CR_f77GetMesDataBase = 0
        SQL = SQL & " WHERE sinCodSindicato = '" & Replace(pCodSind, "'", "''") & "'"

        oRs77 = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

        If oRs77.EOF Then
            CR_f77GetMesDataBase = 0
        Else
            If Not IsDBNull(oRs77("sinDataDissidio").Value) Then
                ' Only the month number, 1 to 12, of the stored date is returned; day and year are
                ' dropped. For example, a date in March gives 3.
                CR_f77GetMesDataBase = Month(oRs77("sinDataDissidio").Value)
            Else
                CR_f77GetMesDataBase = 0
            End If
        End If

        If Not oRs77 Is Nothing Then
            oRs77.Close()
        End If
        oRs77 = Nothing
    End Function

    Public Function CR_f77GetmteCandidato(ByVal pCodPessoa As Integer) As Short
        On Error GoTo CR_Err

        Dim SQL As String
        Dim oRs77 As ADODB.Recordset

        SQL = "SELECT mteCandidato FROM MATRICULA_EXTERNA WHERE mteCodPessoa = " & pCodPessoa

        oRs77 = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

        If oRs77.EOF Then
            ' 2 is returned both when the person has no MATRICULA_EXTERNA row and, through CR_Err,
            ' on any error.
            CR_f77GetmteCandidato = 2
        Else
            ' Val reads the leading numeric part of the value's text, and the result is then
            ' stored in the Short return value.
            CR_f77GetmteCandidato = Val(oRs77("mteCandidato").Value)
        End If

CR_Exit:

        If Not oRs77 Is Nothing Then
            oRs77.Close()

        End If
        oRs77 = Nothing
        Exit Function


CR_Err:

        CR_f77GetmteCandidato = 2
        Resume CR_Exit
    End Function

    Public Function CR_f77GetNomeAgIntegracao(ByVal pCodigo As String) As String
        Dim SQL As String = ""

        On Error GoTo CR_Err
        SQL = "SELECT eaiNomeAgenteIntegr FROM ESO_AGENTE_INTEGRACAO "
        SQL = SQL & " WHERE eaiCodAgenteIntegr='" & Replace(pCodigo, "'", "''") & "'"

        Dim oRs77 As ADODB.Recordset
        oRs77 = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

        ' A missing code and any error both return "", so callers cannot tell the two apart.
        If oRs77.EOF Then
            CR_f77GetNomeAgIntegracao = ""
        Else
            ' The value is assigned without a "" prefix, so a null name raises an error and
            ' returns "" through CR_Err.
            CR_f77GetNomeAgIntegracao = oRs77("eaiNomeAgenteIntegr").Value
        End If

CR_Exit:
        If Not oRs77 Is Nothing Then
            oRs77.Close()

        End If
        oRs77 = Nothing
        Exit Function
CR_Err:

        CR_f77GetNomeAgIntegracao = ""
        Resume CR_Exit
    End Function

    Public Function CR_f77GetNomeAlojamento(ByVal pEmp As String, _
                                            ByVal pCodAlojamento As String) _
                                            As String
        Dim SQL As String = ""

        On Error GoTo CR_Err
        SQL = "SELECT alcRazaoSocial FROM ALJ_CAD_ALOJAMENTO "
        SQL = SQL & " WHERE alcCodEmpresa='" & Replace(pEmp, "'", "''") & "'"
        SQL = SQL & " AND alcCodAlojamento='" & Replace(pCodAlojamento, "'", "''") & "'"

        Dim oRs77 As ADODB.Recordset
        oRs77 = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

        ' Both company and code must match, and an unmatched pair returns "".
        If oRs77.EOF Then
            CR_f77GetNomeAlojamento = ""
        Else
            CR_f77GetNomeAlojamento = oRs77("alcRazaoSocial").Value
        End If
CR_Exit:
        If Not oRs77 Is Nothing Then
            oRs77.Close()

        End If
        oRs77 = Nothing
        Exit Function
CR_Err:
        CR_f77GetNomeAlojamento = ""
        Resume CR_Exit
    End Function

    Public Function CR_f77GetNomeBranch(ByVal pCodEmp As String, _
                                        ByVal pCodBranch As Short) _
                                        As String
        Dim SQL As String = ""
        ' With Resume Next, the result stays at the preset "" when the query or the read fails.
        On Error Resume Next
        CR_f77GetNomeBranch = ""
        SQL = "SELECT * FROM CAD_BRANCH WHERE brhCodBranch = " & pCodBranch

        Dim oRs77 As ADODB.Recordset
        oRs77 = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

        If Not oRs77.EOF Then
            CR_f77GetNomeBranch = oRs77("brhDescricao").Value
        End If

        ' Closed without a Nothing check because Resume Next lets an error here pass silently.
        oRs77.Close()
        oRs77 = Nothing

        SQL = ""

    End Function

    Public Function CR_f77GetNomeJobId(ByVal pCodJobID As Short) As String
        Dim SQL As String = ""
        ' Errors are skipped rather than reported, and the preset "" is returned when nothing is
        ' assigned.
        On Error Resume Next
        CR_f77GetNomeJobId = ""
        SQL = "SELECT * FROM CES_JOBID WHERE CodigoJobId = " & pCodJobID

        Dim oRs77 As ADODB.Recordset
        oRs77 = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

        If Not oRs77.EOF Then
            CR_f77GetNomeJobId = oRs77("Denominacao").Value
        End If

        oRs77.Close()
        oRs77 = Nothing

        SQL = ""

    End Function

    Public Function CR_f77GetNomeCNES(ByVal pCodCNES As String) As String
        Dim SQL As String = ""
        ' As in the other Resume Next lookups, "" is the result for both no match and failure.
        On Error Resume Next
        CR_f77GetNomeCNES = ""
        SQL = "SELECT * FROM CAD_CNES WHERE codCNES = '" & Replace(pCodCNES, "'", "''") & "'"

        Dim oRs77 As ADODB.Recordset
        oRs77 = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

        If Not oRs77.EOF Then
            CR_f77GetNomeCNES = oRs77("NomeUnidade").Value
        End If

        oRs77.Close()
        oRs77 = Nothing

        SQL = ""

    End Function

    Public Function CR_f77GetNomeInstrutor(ByVal pCodEmpresa As String, ByVal pCodInstrutor As String) As String
        Dim SQL As String = ""
        On Error Resume Next
        CR_f77GetNomeInstrutor = ""
        ' Instructor codes are scoped by company, so both must match for a name to be returned.
        SQL = "SELECT * FROM TRN_INSTRUTOR WHERE itrCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
        SQL = SQL & " AND itrCodInstrutor = '" & Replace(pCodInstrutor, "'", "''") & "'"

        Dim oRs77 As ADODB.Recordset
        oRs77 = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

        If Not oRs77.EOF Then
            CR_f77GetNomeInstrutor = oRs77("itrNome").Value
        End If

        oRs77.Close()
        oRs77 = Nothing

        SQL = ""

    End Function

    Public Function CR_f77GetNomeCIPA(ByVal pEmp As String, ByVal pCodCipa As String) As String
        Dim SQL As String = ""

        On Error GoTo CR_Err
        SQL = "SELECT cipDenominacao FROM SAU_CIPA "
        SQL = SQL & " WHERE cipCodEmpresa='" & Replace(pEmp, "'", "''") & "'"
        SQL = SQL & " AND cipCodCIPA='" & Replace(pCodCipa, "'", "''") & "'"

        Dim oRs77 As ADODB.Recordset
        oRs77 = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

        ' The committee is looked up by company and code, and an unmatched pair returns "".
        If oRs77.EOF Then
            CR_f77GetNomeCIPA = ""
        Else
            CR_f77GetNomeCIPA = oRs77("cipDenominacao").Value
        End If
CR_Exit:
        If Not oRs77 Is Nothing Then
            oRs77.Close()

        End If
        oRs77 = Nothing
        Exit Function
CR_Err:
        ' Errors, including a null cipDenominacao, return "" and still pass through the cleanup.
        CR_f77GetNomeCIPA = ""
        Resume CR_Exit
    End Function
End Class
