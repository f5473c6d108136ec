' Reads person, bank and cost-center lookup data from the database through HSIS.BDConexao,
' covering current and historical lotação, edit masks and formats, external registration numbers,
' mão de obra of a lotação, and bank, agency, area and cost-center names. Each method builds a SQL
' string by concatenation, doubling single quotes in string parameters, executes it, reads the
' first row or loops over rows, and closes the recordset. Most methods use an On Error GoTo Erro /
' Sair pair that resets outputs, returns a failure value and still runs the cleanup. The mask and
' bank-name methods use On Error Resume Next and rely on the default set at their start. Several
' methods return data through ByRef parameters, and CR_fGetMatrOuPessoa also leaves the person's
' name in mvarNomePessoa.
Option Strict Off
Option Explicit On

Imports ADODB

Partial Friend Class o77CRLib

    ''' <summary>
    ''' Joins PESSOA_FUNC to LOTACAO on the lotação code, filtered by company and person. The return
    ''' value only signals that the query ran. A person with no matching row still gets True with
    ''' empty outputs, and False comes only from the error path, after oErr.CR_TrataErros has been
    ''' called.
    ''' </summary>
    Public Function CR_fGetLotacaoPessoa(ByVal pCodPessoa As Integer, ByVal pEmp As String, ByRef pCodLot As String, ByRef pNomeLot As String) As Boolean

        '----------------------------------------------------------------
        'Retorna a Lotação do Colaborador
        '----------------------------------------------------------------

        Dim rs As Recordset
        Dim vSQL As String = ""

        On Error GoTo Erro

        ' Outputs are cleared first so the caller sees empty strings when no row matches as well
        ' as when an error occurs.
        CR_fGetLotacaoPessoa = False
        pCodLot = ""
        pNomeLot = ""

        vSQL = "SELECT lotCodLotacao, lotDenominacao "
        vSQL = vSQL + " FROM PESSOA_FUNC, LOTACAO "
        vSQL = vSQL + " WHERE pfuCodLotacao=lotCodLotacao"
        ' Doubling apostrophes keeps the value inside the SQL literal. For example, A'B becomes
        ' 'A''B'.
        vSQL = vSQL + " AND lotCodEmpresa='" & Replace(pEmp, "'", "''") & "'"

        vSQL = vSQL & " AND pfuCodPessoa = " & pCodPessoa

        rs = HSIS.BDConexao.Execute(vSQL)

        ' Only the first row is read. A caller that needs to know whether a lotação exists must
        ' test pCodLot for "".
        If Not rs.EOF Then
            pCodLot = rs.Fields("lotCodlotacao").Value
            pNomeLot = rs.Fields("lotDenominacao").Value
        End If

        CR_fGetLotacaoPessoa = True

Sair:
        ' rs is still Nothing when Execute fails before assignment, so the close is guarded.
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro:
        Dim i As Short
        i = oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Busca Lotação do Coloaborador")

        pCodLot = ""
        pNomeLot = ""

        CR_fGetLotacaoPessoa = False

        ' Resume Sair clears the error state and runs the same cleanup as the normal path.
        Resume Sair

    End Function
    ''' <summary>
    ''' Finds the lotação in force on pDataF, which is the latest HIST_LOTACAO entry whose entry
    ''' date is not after pDataF. For example, with entries on 01/01 and 01/06 and pDataF 15/03, the
    ''' 01/01 row is returned. Returns True with empty outputs when no entry exists up to that date.
    ''' </summary>
    Public Function CR_fGetLotHistPessoa(ByVal pCodPessoa As Integer, ByVal pDataF As String, ByRef pCodLot As String, ByRef pNomeLot As String, ByRef pDataHist As String) As Boolean

        '----------------------------------------------------------------
        'Retorna a Lotação do Colaborador na data picada (histórico)
        '----------------------------------------------------------------

        Dim rs As Recordset
        Dim vSQL As String = ""

        On Error GoTo Erro

        CR_fGetLotHistPessoa = False
        pCodLot = ""
        pNomeLot = ""
        pDataHist = ""

        vSQL = "SELECT hltDataEntrada,hltCodLotacao,lotDenominacao "
        vSQL = vSQL + " FROM HIST_LOTACAO,LOTACAO "
        vSQL = vSQL + " WHERE hltCodLotacao=lotCodLotacao"
        ' The company filter comes from P_EmpLotac, not from a parameter, so that value must be
        ' set before this call.
        vSQL = vSQL + " AND lotCodEmpresa='" & Replace(P_EmpLotac, "'", "''") & "'"

        vSQL = vSQL & " AND hltCodPessoa = " & pCodPessoa
        ' The date literal is built by oLib.CR_FormatData for HSIS.BDClasse, so pDataF must be in
        ' a form that call accepts.
        vSQL = vSQL & " AND hltDataEntrada <= " & oLib.CR_FormatData(pDataF, HSIS.BDClasse)
        ' Descending order puts the most recent qualifying entry first, and only that row is read.
        vSQL = vSQL & " ORDER BY hltDataEntrada DESC"
        rs = HSIS.BDConexao.Execute(vSQL)

        If Not rs.EOF Then
            pCodLot = rs.Fields("hltCodLotacao").Value
            pNomeLot = rs.Fields("lotDenominacao").Value
            pDataHist = rs.Fields("hltDataEntrada").Value
        End If

        CR_fGetLotHistPessoa = True

Sair:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro:
        Dim i As Short
        i = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Busca Lotação do Colaborador")

        pCodLot = ""
        pNomeLot = ""
        pDataHist = ""

        CR_fGetLotHistPessoa = False

        Resume Sair

    End Function

    ''' <summary>
    ''' Returns through pDataHist the first HIST_LOTACAO entry date strictly after pDataF, for the
    ''' person only. Used with CR_fGetLotHistPessoa, it bounds the period of the lotação found
    ''' there. With entries on 01/01 and 01/06 and pDataF 15/03, it yields 01/06. pDataHist stays ""
    ''' when no later entry exists, and the result is still True.
    ''' </summary>
    Public Function CR_fGetLotProxHist(ByVal pCodPessoa As Integer, ByVal pDataF As String, ByRef pDataHist As String) As Boolean

        '----------------------------------------------------------------
        'Retorna a data da próxima Lotação do Colaborador (histórico)
        '----------------------------------------------------------------

        Dim rs As Recordset
        Dim vSQL As String = ""

        On Error GoTo Erro

        CR_fGetLotProxHist = False
        pDataHist = ""

        vSQL = "SELECT hltDataEntrada "
        vSQL = vSQL + " FROM HIST_LOTACAO "
        vSQL = vSQL + " WHERE"

        vSQL = vSQL & " hltCodPessoa = " & pCodPessoa
        ' Strictly greater, so an entry dated exactly pDataF belongs to CR_fGetLotHistPessoa and
        ' not here.
        vSQL = vSQL & " AND hltDataEntrada > " & oLib.CR_FormatData(pDataF, HSIS.BDClasse)
        vSQL = vSQL & " ORDER BY hltDataEntrada ASC"
        rs = HSIS.BDConexao.Execute(vSQL)

        If Not rs.EOF Then
            pDataHist = rs.Fields("hltDataEntrada").Value
        End If

        CR_fGetLotProxHist = True

Sair:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro:
        Dim i As Short

        i = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Busca Próxima Lotação do Colaborador")
        CR_fGetLotProxHist = False

        Resume Sair

    End Function

    ''' <summary>
    ''' Returns 0 when a mask is found and 1 otherwise, with pMascara and pFormato filled only on 0.
    ''' It first looks up MASCARA_EDICAO by field number and criterion. If that fails for field
    ''' numbers 1 to 3, it tries the bank's agency codes in code order as the criterion instead.
    ''' </summary>
    Public Function CR_fGetMascEdicao(ByVal pNMasc As Short, ByVal pCrit As String, ByRef pMascara As String, ByRef pFormato As String) As Short

        '----------------------------------------------------------------------
        ' Retorna Máscaras e Formatos para Telas de Edição
        '----------------------------------------------------------------------

        Dim rs, rsBco As ADODB.Recordset
        Dim vSQL, vBanco As String
        Dim i As Short

        ' With Resume Next, a failing statement is skipped instead of aborting, so the result
        ' falls back to the preset 1 unless a later assignment ran.
        On Error Resume Next

        ' The preset 1 covers every path that finds no mask.
        CR_fGetMascEdicao = 1

        pFormato = ""
        pMascara = ""

        vSQL = "SELECT masEdicaoFormat, masEdicaoMask FROM MASCARA_EDICAO "
        vSQL = vSQL & " WHERE masNroCampo=" & pNMasc
        vSQL = vSQL & " AND masCampoDesemp='" & Replace(pCrit, "'", "''") & "'"
        rs = HSIS.BDConexao.Execute(vSQL)

        If Not rs.EOF Then

            CR_fGetMascEdicao = 0

            pFormato = rs.Fields("masEdicaoFormat").Value
            pMascara = rs.Fields("masEdicaoMask").Value

        Else

            If pNMasc = 1 Or pNMasc = 2 Or pNMasc = 3 Then

                'Entrou por que é um banco e não tem máscara cadastrada para esse código de banco
                'Busca o primeiro COD_BANCO_BACEN desse código de banco para buscar a máscara

                vBanco = CR_f76GetNroBanco(pCrit)

                vSQL = "SELECT bcoCodBancoAgencia FROM BANCO_AGENCIA WHERE bcoCodBanco = '" & Replace(vBanco, "'", "''") & "'"
                vSQL = vSQL & " ORDER BY bcoCodBancoAgencia "

                ' The first recordset is closed before the variable is reused for the agency list.
                If Not rs Is Nothing Then rs.Close()
                rs = HSIS.BDConexao.Execute(vSQL)

                ' i counts the agency codes tried. On the 11th pass the loop stops, so at most 10
                ' codes are checked. A bank with 25 agencies and no mask on its first 10 returns
                ' 1.
                i = 0
                While Not rs.EOF
                    i = i + 1
                    If i = 11 Then
                        CR_fGetMascEdicao = 1
                        Exit While
                    End If

                    vSQL = "SELECT masEdicaoFormat, masEdicaoMask FROM MASCARA_EDICAO "
                    vSQL = vSQL & " WHERE masNroCampo=" & pNMasc
                    ' The stored agency code is trimmed so padding in BANCO_AGENCIA does not
                    ' prevent a match in MASCARA_EDICAO.
                    vSQL = vSQL & " AND masCampoDesemp ='" & Replace(Trim(rs.Fields("bcoCodBancoAgencia").Value), "'", "''") & "'"
                    ' The previous lookup's recordset is closed before each new Execute.
                    If Not rsBco Is Nothing Then rsBco.Close()
                    rsBco = HSIS.BDConexao.Execute(vSQL)

                    ' The first agency in code order that has a mask wins, and its format and mask
                    ' are returned.
                    If Not rsBco.EOF Then

                        CR_fGetMascEdicao = 0
                        pFormato = rsBco.Fields("masEdicaoFormat").Value
                        pMascara = rsBco.Fields("masEdicaoMask").Value

                        Exit While

                    Else

                        ' The row only advances on a miss. The found branch leaves the loop with
                        ' rs still positioned on the matching agency.
                        rs.MoveNext()

                    End If

                End While

            End If

        End If

        ' Both recordsets are closed here on every path, because there is no separate error exit.
        If Not rs Is Nothing Then rs.Close()
        If Not rsBco Is Nothing Then rsBco.Close()

        rs = Nothing
        rsBco = Nothing

    End Function

    ''' <summary>
    ''' Works like the fallback branch of CR_fGetMascEdicao, but pCrit is used directly as the bank
    ''' code. There is no direct mask lookup and no CR_f76GetNroBanco call. Returns 0 with outputs
    ''' filled when one of the first 10 agency codes, in code order, has a mask, and 1 otherwise.
    ''' </summary>
    Public Function CR_fGetMascEdicaoCodBcoBacen(ByVal pNMasc As Short, ByVal pCrit As String, ByRef pMascara As String, ByRef pFormato As String) As Short

        '----------------------------------------------------------------------
        ' Retorna Máscaras e Formatos para Telas de Edição
        ' Utiliza parametro COD_BCO_BACEN para pesquisa da máscara
        '----------------------------------------------------------------------

        Dim rs, rsBco As ADODB.Recordset
        Dim vSQL, vBanco As String
        Dim i As Short

        On Error Resume Next

        CR_fGetMascEdicaoCodBcoBacen = 1

        pFormato = ""
        pMascara = ""

        vBanco = pCrit

        vSQL = "SELECT bcoCodBancoAgencia FROM BANCO_AGENCIA WHERE bcoCodBanco = '" & Replace(vBanco, "'", "''") & "'"
        vSQL = vSQL & " ORDER BY bcoCodBancoAgencia "

        rs = HSIS.BDConexao.Execute(vSQL)

        i = 0
        While Not rs.EOF

            i = i + 1
            ' The same 10-code limit applies. The 11th pass ends the search with 1.
            If i = 11 Then
                CR_fGetMascEdicaoCodBcoBacen = 1
                Exit While
            End If

            vSQL = "SELECT masEdicaoFormat, masEdicaoMask FROM MASCARA_EDICAO "
            vSQL = vSQL & " WHERE masNroCampo=" & pNMasc
            vSQL = vSQL & " AND masCampoDesemp ='" & Replace(Trim(rs.Fields("bcoCodBancoAgencia").Value), "'", "''") & "'"
            If Not rsBco Is Nothing Then rsBco.Close()
            rsBco = HSIS.BDConexao.Execute(vSQL)

            If Not rsBco.EOF Then

                CR_fGetMascEdicaoCodBcoBacen = 0
                pFormato = rsBco.Fields("masEdicaoFormat").Value
                pMascara = rsBco.Fields("masEdicaoMask").Value

                Exit While

            Else

                rs.MoveNext()

            End If

        End While

        If Not rs Is Nothing Then rs.Close()
        If Not rsBco Is Nothing Then rsBco.Close()

        rs = Nothing
        rsBco = Nothing

    End Function


    ''' <summary>
    ''' Returns mteNroMatrExterno of the first MATRICULA_EXTERNA row for the person. The query
    ''' filters only by person code, so when several rows match, the one the database returns first
    ''' is used. 0 stands for both no row and an error.
    ''' </summary>
    Public Function CR_fGetMatrExterna(ByVal pCodPessoa As Integer) As Integer

        '----------------------------------------------------------------
        'Retorna o Número da Matrícula Externa
        '----------------------------------------------------------------

        Dim rs As Recordset
        Dim vSQL As String = ""

        On Error GoTo Erro

        vSQL = "SELECT * FROM MATRICULA_EXTERNA"

        vSQL = vSQL & " WHERE mteCodPessoa = " & pCodPessoa
        rs = HSIS.BDConexao.Execute(vSQL)

        If rs.EOF Then
            CR_fGetMatrExterna = 0
        Else
            CR_fGetMatrExterna = rs.Fields("mteNroMatrExterno").Value
        End If

Sair:

        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

' The error path returns 0 without calling oErr.CR_TrataErros, so failures are silent to the
' caller.
Erro:
        CR_fGetMatrExterna = 0

        Resume Sair

    End Function

    ''' <summary>
    ''' Returns the smallest registration number among rows matching company, filial chave,
    ''' agrupamento and candidate flag. Returns 1 when nothing matches and -1 on error.
    ''' </summary>
    Public Function CR_fGetMatrInicial(ByVal pEmp As String, ByVal pFilCh As Short, ByVal pFilial As Short, ByVal pCdAgr As String, ByVal pCand As Short, ByVal pDemit As Boolean) As Integer

        '----------------------------------------------------------------
        'Retorna o Número da Matrícula Externa Inicial
        '----------------------------------------------------------------

        Dim rs As Recordset
        Dim vSQL As String = ""

        On Error GoTo Erro

        vSQL = "SELECT Min(mteNroMatrExterno) as M FROM MATRICULA_EXTERNA "

        vSQL = vSQL & " WHERE mteCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        vSQL = vSQL & " AND mteNroFilialChave = " & pFilCh
        ' A pFilial of 0 or less skips the filial filter, so all filiais under the filial chave
        ' are included.
        If pFilial > 0 Then
            vSQL = vSQL & " AND mteNroFilial = " & pFilial
        End If
        vSQL = vSQL & " AND mteCodAgrupMatr = '" & Replace(pCdAgr, "'", "''") & "'"
        vSQL = vSQL & " AND mteCandidato =" & pCand
        ' When pDemit is False, rows whose mteUltSituacao is '3' are left out, matching the "Sem
        ' Demitidos" cases of CR_fGetMatrOuPessoa.
        If pDemit = False Then
            vSQL = vSQL & " AND mteUltSituacao<>'3'"
        End If
        rs = HSIS.BDConexao.Execute(vSQL)

        ' A MIN without GROUP BY returns one row even when no row matches, with a null value. So
        ' the IsDBNull test is what normally produces 1, and the EOF test is only a guard.
        If rs.EOF Then
            CR_fGetMatrInicial = 1
        Else

            If IsDBNull(rs.Fields("M").Value) = True Then
                CR_fGetMatrInicial = 1
            Else
                CR_fGetMatrInicial = rs.Fields("M").Value
            End If

        End If

Sair:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro:
        ' -1 keeps an error distinct from the no-match value 1.
        CR_fGetMatrInicial = -1
        Resume Sair

    End Function
    ''' <summary>
    ''' Looks up MATRICULA_EXTERNA by registration number or by person code, as chosen by pTipo1.
    ''' Returns the registration number when ptipo2 is 1, and the person code otherwise. Returns -1
    ''' when no row matches or on error. mvarNomePessoa is set to mteNomeExtenso on success and to
    ''' "" when no row matches. On error it keeps its previous value.
    ''' </summary>
    Public Function CR_fGetMatrOuPessoa(ByVal pCodEmpr As String, ByVal pFilialChave As Short, ByVal pCodAgr As String, ByVal pCand As Short, ByVal pCodPesq As Long, ByVal pTipo1 As Short, ByRef ptipo2 As Short) As Integer

        '-----------------------------------------------------------------------------------------------------------
        'Retorna a Matrícula (ptipo2 = 1) ou o Código da Pessoa
        '-----------------------------------------------------------------------------------------------------------

        Dim rs As Recordset
        Dim vSQL As String = ""

        On Error GoTo Erro

        ' For this custom ID with pTipo1 5, the query joins PESSOA_PESS and TIPO_PESSOA so the
        ' grouping filter uses tppCodEspAgrupMatr of the person's type instead of mteCodAgrupMatr.
        If mvarCustomID = "CST0007" And pTipo1 = 5 Then
            vSQL = "SELECT MATRICULA_EXTERNA.* FROM MATRICULA_EXTERNA, PESSOA_PESS, TIPO_PESSOA"
            ' The company filter applies when P_InsControleMatricula is 1 or pTipo1 is not 5.
            ' Inside this branch pTipo1 is always 5, so without control only the bare WHERE is
            ' emitted and all companies are searched.
            If P_InsControleMatricula = 1 Then
                vSQL = vSQL & " WHERE mteCodEmpresa = '" & Replace(pCodEmpr, "'", "''") & "' AND"
            Else
                If pTipo1 <> 5 Then
                    vSQL = vSQL & " WHERE mteCodEmpresa = '" & Replace(pCodEmpr, "'", "''") & "' AND"
                Else
                    ' Each variant ends in " AND" or a bare WHERE so the next condition can be
                    ' appended directly.
                    vSQL = vSQL & " WHERE"
                End If
            End If
            vSQL = vSQL & " mteCodPessoa = pesCodPessoa"
            vSQL = vSQL & " AND pesTipoPessoa = tppCodTipoPessoa"
            vSQL = vSQL & " AND mteNroFilialChave = " & pFilialChave
            If P_InsMatriculaPorAgrupamento = 1 Then vSQL = vSQL & " AND tppCodEspAgrupMatr='" & Replace(pCodAgr, "'", "''") & "'"

        Else

            vSQL = "SELECT * FROM MATRICULA_EXTERNA "
            If P_InsControleMatricula = 1 Then
                vSQL = vSQL & " WHERE mteCodEmpresa = '" & Replace(pCodEmpr, "'", "''") & "' AND"
            Else
                If pTipo1 <> 5 Then
                    vSQL = vSQL & " WHERE mteCodEmpresa = '" & Replace(pCodEmpr, "'", "''") & "' AND"
                Else
                    vSQL = vSQL & " WHERE"
                End If
            End If
            vSQL = vSQL & " mteNroFilialChave = " & pFilialChave
            If P_InsMatriculaPorAgrupamento = 1 Then vSQL = vSQL & " and mteCodAgrupMatr = '" & Replace(pCodAgr, "'", "''") & "'"

        End If

        ' Values 1 and 5 search by registration number and 2 by person code. Values 3 and 4 do the
        ' same but exclude situation '3'. Any other value adds no key, so the first row of the
        ' filtered set is used.
        Select Case pTipo1
            Case 1, 5  'Pesquisa pela Matricula 
                vSQL = vSQL & " and mteNroMatrExterno=" & pCodPesq
            Case 2  'Pesquisa pelo Código da Pessoa
                vSQL = vSQL & " and mteCodPessoa=" & pCodPesq
            Case 3  'Pesquisa pela Matricula (Sem Demitidos) 
                vSQL = vSQL & " and mteNroMatrExterno=" & pCodPesq
                vSQL = vSQL & " and mteUltSituacao<>'3'"
            Case 4  'Pesquisa pelo Código da Pessoa (Sem Demitidos)
                vSQL = vSQL & " and mteCodPessoa=" & pCodPesq
                vSQL = vSQL & " and mteUltSituacao<>'3'"
        End Select

        ' When I_AprovAdmissao and mvarInclusao are 1 and pCand is 0, rows with candidate flag 1
        ' are excluded instead of requiring flag 0. Otherwise pCand 0 or 1 filters exactly, and 2
        ' or more adds no candidate filter.
        If I_AprovAdmissao = 1 And pCand = 0 And mvarInclusao = 1 Then
            vSQL = vSQL & " and mteCandidato <> 1"
        Else
            If pCand < 2 Then
                vSQL = vSQL & " and mteCandidato =" & pCand
            End If
        End If

        rs = HSIS.BDConexao.Execute(vSQL)

        If rs.EOF Then

            CR_fGetMatrOuPessoa = -1
            mvarNomePessoa = ""

        Else

            ' ptipo2 is declared ByRef but is only read here.
            If ptipo2 = 1 Then 'SE FOR PASSADO TIPO2=1 RETORNAR O NÚMERO DA MATRÍCULA
                CR_fGetMatrOuPessoa = rs.Fields("mteNroMatrExterno").Value
            Else
                CR_fGetMatrOuPessoa = rs.Fields("mteCodPessoa").Value 'RETORNAR o código da pessoa
            End If


            ' The name is left in mvarNomePessoa for use after the call, alongside the numeric
            ' result.
            mvarNomePessoa = rs.Fields("mteNomeExtenso").Value

        End If

Sair:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro:
        CR_fGetMatrOuPessoa = -1

        Resume Sair

    End Function

    ''' <summary>
    ''' Lists the mão de obra entries linked to the lotação in the company. With exactly one entry,
    ''' its code and name are returned with True. With several, True is returned with empty outputs,
    ''' so the caller has to choose. With none, or on error, the result is False.
    ''' </summary>
    Public Function CR_fGetMDOPessoa(ByVal pEmp As String, ByVal pCodLot As String, ByRef pCodMDO As String, ByRef pDenomMDO As String) As Boolean

        '----------------------------------------------------------------
        'Retorna a Mão de Obra do Colaborador
        '----------------------------------------------------------------

        Dim rs As Recordset
        Dim vSQL As String = ""

        Dim i As Short
        Dim iCont As Short

        On Error GoTo Erro

        CR_fGetMDOPessoa = False

        pCodMDO = ""
        pDenomMDO = ""

        'Busca Mão de Obra do Colaborador
        vSQL = "SELECT * FROM LOTACAO_MDO, MAOOBRA"
        vSQL = vSQL & " WHERE "
        vSQL = vSQL & " lmoCodMaoObra = MAOOBRA.cadCodDetAssunto"
        vSQL = vSQL & " AND lmoCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        vSQL = vSQL & " AND lmoCodLotacao = '" & Replace(pCodLot, "'", "''") & "'"
        rs = HSIS.BDConexao.Execute(vSQL)

        If rs.EOF = False Then

            iCont = 0

            While Not rs.EOF

                iCont = iCont + 1

                ' Concatenating with "" turns a DBNull field into an empty string instead of
                ' raising on assignment.
                pCodMDO = "" & rs.Fields("lmoCodMaoObra").Value
                pDenomMDO = "" & rs.Fields("cadDenominacao").Value

                CR_fGetMDOPessoa = True
                rs.MoveNext()

            End While

            ' For example, two linked rows leave iCont at 2, so the values from the last row are
            ' discarded.
            If iCont > 1 Then

                'mais de uma MDO associada a lotação
                pCodMDO = ""
                pDenomMDO = ""
                CR_fGetMDOPessoa = True

            End If

        End If

Sair:

        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro:
        i = oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Busca Mão de Obra da Lotação")

        pCodMDO = ""
        pDenomMDO = ""

        CR_fGetMDOPessoa = False

        Resume Sair

    End Function

    ''' <summary>
    ''' Returns True when the company, lotação and mão de obra combination exists in LOTACAO_MDO
    ''' with a matching MAOOBRA row. Returns False when it does not, or after reporting an error.
    ''' </summary>
    Public Function CR_fGetMDOValida(ByVal pEmp As String, ByVal pCodLot As String, ByVal pCodMDO As String) As Boolean

        '----------------------------------------------------------------
        'Verifica se Mão de Obra do Colaborador é válida
        '----------------------------------------------------------------

        Dim rs As Recordset
        Dim vSQL As String = ""

        On Error GoTo Erro

        CR_fGetMDOValida = False

        vSQL = "SELECT * FROM LOTACAO_MDO, MAOOBRA"
        vSQL = vSQL & " WHERE lmoCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        vSQL = vSQL & " AND lmoCodLotacao = '" & Replace(pCodLot, "'", "''") & "'"
        vSQL = vSQL & " AND lmoCodMaoObra = '" & Replace(pCodMDO, "'", "''") & "'"

        vSQL = vSQL & " AND lmoCodMaoObra = cadCodDetAssunto"
        rs = HSIS.BDConexao.Execute(vSQL)

        If rs.EOF = False Then
            CR_fGetMDOValida = True
        End If

Sair:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro:
        Dim i As Short
        i = oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Valida Mão de Obra da Lotação")
        CR_fGetMDOValida = False

        Resume Sair

    End Function
    ''' <summary>
    ''' Returns bcoNomeAgencia for an exact bcoCodBancoAgencia match, or "" when none exists. Under
    ''' Resume Next, the preset "" is what the caller gets when a step fails.
    ''' </summary>
    Public Function CR_fGetNomeAgencia(ByVal pCodBanco As String) As String

        '---------------------------------------------------------------
        'Retorna o Nome da Agencia ou Agencia X Banco
        '---------------------------------------------------------------

        Dim rs As Recordset
        Dim vSQL As String = ""

        On Error Resume Next

        CR_fGetNomeAgencia = ""

        vSQL = "SELECT * FROM BANCO_AGENCIA WHERE bcoCodBancoAgencia = '" & Replace(pCodBanco, "'", "''") & "'"
        rs = HSIS.BDConexao.Execute(vSQL)

        If Not rs.EOF Then CR_fGetNomeAgencia = rs.Fields("bcoNomeAgencia").Value
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        vSQL = ""

    End Function
    ''' <summary>
    ''' Same lookup as CR_fGetNomeAgencia, but returns bcoNomeBanco of the matched row, with "" as
    ''' the default.
    ''' </summary>
    Public Function CR_fGetNomeBanco(ByVal pCodBanco As String) As String

        '---------------------------------------------------------------
        'Retorna o Nome do Banco ou Agencia X Banco
        '---------------------------------------------------------------

        Dim rs As Recordset
        Dim vSQL As String = ""

        On Error Resume Next

        CR_fGetNomeBanco = ""

        vSQL = "SELECT * FROM BANCO_AGENCIA WHERE bcoCodBancoAgencia = '" & Replace(pCodBanco, "'", "''") & "'"
        rs = HSIS.BDConexao.Execute(vSQL)

        If Not rs.EOF Then CR_fGetNomeBanco = rs.Fields("bcoNomeBanco").Value
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        vSQL = ""


    End Function
    ''' <summary>
    ''' Like CR_fGetNomeBanco, but only rows with bcoHabilitado 0 or null qualify. Any other
    ''' bcoHabilitado value yields "".
    ''' </summary>
    Public Function CR_fGetNomeBancoAtivo(ByVal pCodBanco As String) As String

        '---------------------------------------------------------------
        'Retorna o Nome do Banco ou Agencia X Banco, se estiver ativo
        '---------------------------------------------------------------

        Dim rs As Recordset
        Dim vSQL As String = ""

        On Error Resume Next

        CR_fGetNomeBancoAtivo = ""

        vSQL = "SELECT * FROM BANCO_AGENCIA WHERE bcoCodBancoAgencia = '" & Replace(pCodBanco, "'", "''") & "'"
        vSQL = vSQL & " AND (bcoHabilitado = 0 OR bcoHabilitado Is Null)"
        rs = HSIS.BDConexao.Execute(vSQL)

        If Not rs.EOF Then CR_fGetNomeBancoAtivo = rs.Fields("bcoNomeBanco").Value
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        vSQL = ""

    End Function
    ''' <summary>
    ''' Returns Denominacao from CAD_AREA for the company and area code. Returns "" when no row
    ''' matches or on error.
    ''' </summary>
    Public Function CR_fGetNomeCadArea(ByVal pEmp As String, ByVal pCodArea As String) As String

        '----------------------------------------------------------------
        'Retorna a denominação do Cadastro de Área
        '----------------------------------------------------------------

        Dim rs As Recordset
        Dim vSQL As String = ""

        On Error GoTo Erro

        CR_fGetNomeCadArea = ""

        vSQL = "SELECT * FROM CAD_AREA "
        vSQL = vSQL & " WHERE CodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        vSQL = vSQL & " AND CodArea = '" & Replace(pCodArea, "'", "''") & "'"
        rs = HSIS.BDConexao.Execute(vSQL)

        If Not rs.EOF Then CR_fGetNomeCadArea = rs.Fields("Denominacao").Value

Sair:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro:
        CR_fGetNomeCadArea = ""

        Resume Sair

    End Function

    ''' <summary>
    ''' Returns ccuDenominacao for the company and cost-center code. Returns "" when no row matches
    ''' or on error.
    ''' </summary>
    Public Function CR_fGetNomeCCusto(ByVal pEmp As String, ByVal pCodCCusto As String) As String

        '----------------------------------------------------------------
        'Retorna o Nome do Centro de Custo
        '----------------------------------------------------------------

        Dim rs As Recordset
        Dim vSQL As String = ""

        On Error GoTo Erro

        vSQL = "SELECT * FROM CENTRO_CUSTO "
        vSQL = vSQL & " WHERE ccuCodEmpresa = '" & Replace(pEmp, "'", "''") & "' "
        vSQL = vSQL & " AND ccuCodCentroCusto = '" & Replace(pCodCCusto, "'", "''") & "'"
        rs = HSIS.BDConexao.Execute(vSQL)

        If rs.EOF Then
            CR_fGetNomeCCusto = ""
        Else
            CR_fGetNomeCCusto = rs.Fields("ccuDenominacao").Value
        End If

Sair:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro:
        CR_fGetNomeCCusto = ""

        Resume Sair

    End Function

    ''' <summary>
    ''' Resolves the cost center through EMPRESA_DESCRITOR. pEmp is matched to dcrCodEmpresa, and
    ''' the cost center is searched under the company in dcrCodEmpCCusto. For example, if pEmp A is
    ''' linked to company B, the name of B's cost center is returned.
    ''' </summary>
    Public Function CR_f77GetNomeCCustoDescr(ByVal pEmp As String, ByVal pCodCCusto As String) As String

        '----------------------------------------------------------------
        'Retorna o Nome do Centro de Custo usado como descritor de empresa
        '-------------------------------------------------------------

        Dim rs As Recordset
        Dim vSQL As String = ""

        On Error GoTo Erro

        vSQL = "SELECT * FROM CENTRO_CUSTO, EMPRESA_DESCRITOR "
        vSQL = vSQL & " WHERE dcrCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        vSQL = vSQL & " And dcrCodEmpCCusto = ccuCodEmpresa"
        vSQL = vSQL & " AND ccuCodCentroCusto = '" & Replace(pCodCCusto, "'", "''") & "'"
        rs = HSIS.BDConexao.Execute(vSQL)

        If rs.EOF Then
            CR_f77GetNomeCCustoDescr = ""
        Else
            CR_f77GetNomeCCustoDescr = rs.Fields("ccuDenominacao").Value
        End If

Sair:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro:
        CR_f77GetNomeCCustoDescr = ""

        Resume Sair

    End Function
    ''' <summary>
    ''' Runs the same query as CR_fGetNomeCCusto and gives the same result for the same inputs. It
    ''' returns "" when no row matches or on error.
    ''' </summary>
    Public Function CR_f77GetNomeCCusto(ByVal pEmp As String, ByVal pCodCCusto As String) As String

        '----------------------------------------------------------------
        'Retorna o Nome do Centro de Custo
        '----------------------------------------------------------------

        Dim rs As Recordset
        Dim vSQL As String = ""

        On Error GoTo Erro

        vSQL = "SELECT * FROM CENTRO_CUSTO "
        vSQL = vSQL & " WHERE ccuCodEmpresa = '" & Replace(pEmp, "'", "''") & "' "
        vSQL = vSQL & " AND ccuCodCentroCusto = '" & Replace(pCodCCusto, "'", "''") & "'"
        rs = HSIS.BDConexao.Execute(vSQL)

        If rs.EOF Then
            CR_f77GetNomeCCusto = ""
        Else
            CR_f77GetNomeCCusto = rs.Fields("ccuDenominacao").Value
        End If

Sair:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro:
        CR_f77GetNomeCCusto = ""

        Resume Sair

    End Function


End Class
