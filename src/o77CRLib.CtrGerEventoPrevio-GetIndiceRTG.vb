' Holds database lookups for the o77CRLib class, each building one SQL string, running it on the
' shared CR77LibLogin.HSIS.BDConexao connection as an ADODB recordset and returning its result
' through the return value or ByRef parameters. Two checks work from event codes: one warns when
' prerequisite events are still pending in the generation control table, the other finds an
' existing row for a receipt number. The rest read the first company, the salary extremes of the
' current reference table, profile and position degrees, and an index of a salary against the
' midpoint level. The class fields mvarCodEmpresa and mvarTipoBanco feed several queries. Each
' function closes its recordset at the TrataSaida label, which the error handler also resumes to.
Imports VBLibrary

Partial Friend Class o77CRLib

    'LOCAIS / VARIAVEIS INTERNAS

    Public Function CR_f77CtrGerEventoPrevio( _
                                        ByVal pCodEvento As String _
                                        ) As Boolean

        'Funcao verifica evento infra que deve ser gerado e enviado antes
        'de IMPLANTAÇÃO

        'pCodEvento - Codigo do Evento

        'Retorna Verdadeiro / Falso


        'ON ERROR
        On Error GoTo TrataErro

        Dim SQL As String = ""
        Dim rsPrevio As ADODB.Recordset
        Dim sEvento As String = ""
        Dim sMsgCrit As String = ""

        'INICIALIZA VARIAVEIS
        CR_f77CtrGerEventoPrevio = False


        ' When the parameter read with code 630 is not "1", the function ends here with False and
        ' no query is run. Exit Function skips TrataSaida, which is fine because no recordset is
        ' open yet.
        If CR77Lib.oModObj.CR_f77GetParamFilialESocial(CR77LibLogin.HSIS.CodEmpresa, Val(CR77Lib.oModObj.CR_f77GetParamEmpESocial(CR77LibLogin.HSIS.CodEmpresa, 1)), 630) <> "1" Then Exit Function

        sEvento = ""
        ' Maps the event being generated to the list of events that must precede it. Codes not
        ' listed, and S-1000 itself, leave sEvento empty. Some lists are built with a leading and
        ' trailing quote and some without, which is why the query trims quotes before wrapping the
        ' list.
        Select Case pCodEvento

            Case "S-1000"
                sEvento = ""

            Case "S-1005"
                sEvento = "S-1000"

            Case "S-1010"
                sEvento = "S-1000"

            Case "S-1020"
                sEvento = "S-1000"

            Case "S-1070"
                sEvento = "S-1000"

            Case "S-1200"
                ' Built in three appends only to keep the lines short. The result is one quoted,
                ' comma-separated list ready to go inside an IN clause.
                sEvento = "'S-1000','S-1010','S-1020','S-1070'," & _
                          "'S-2190','S-2200','S-2205','S-2206','S-2210','S-2220',"
                sEvento = sEvento & "'S-2230','S-2231','S-2240',"
                sEvento = sEvento & "'S-2300','S-2306'"


            Case "S-1202"
                sEvento = "'S-1000','S-1010','S-1020','S-1070'," & _
                          "'S-2190','S-2200','S-2205','S-2206','S-2210','S-2220',"
                sEvento = sEvento & "'S-2230','S-2231','S-2240'"

            Case "S-1207"
                sEvento = "'S-1000','S-1010','S-1020','S-1070'"

            Case "S-1210"
                sEvento = "'S-1000','S-1010','S-1020','S-1070'"

            Case "S-1260"
                sEvento = "'S-1000','S-1010','S-1020','S-1070'"

            Case "S-1270"
                sEvento = "'S-1000','S-1010','S-1020','S-1030','S-1035','S-1040','S-1050','S-1060','S-1070'"

            Case "S-1280"
                sEvento = "'S-1000','S-1010','S-1020','S-1030','S-1035','S-1040','S-1050','S-1060','S-1070'"

            Case "S-1298"
                sEvento = "S-1000"

            Case "S-1299"
                sEvento = "S-1000"

            Case "S-2190"
                sEvento = "S-1000"

            Case "S-2200"
                sEvento = "S-1000','S-1010','S-1020','S-1070','S-1080'"

            Case "S-2205"
                sEvento = "S-1000','S-1010','S-1020','S-1070'"

            Case "S-2206"
                sEvento = "S-1000','S-1010','S-1020','S-1070'"

            Case "S-2210"
                sEvento = "S-1000','S-1010','S-1020','S-1070'"

            Case "S-2220"
                sEvento = "S-1000','S-1010','S-1020','S-1070'"

            Case "S-2230"
                sEvento = "S-1000','S-1010','S-1020','S-1070'"

            Case "S-2231"
                sEvento = "S-1000','S-1010','S-1020','S-1070'"

            Case "S-2240"
                sEvento = "S-1000','S-1010','S-1020','S-1070'"

            Case "S-2298"
                sEvento = "S-1000','S-1010','S-1020','S-1070'"

            Case "S-2299"
                sEvento = "S-1000','S-1010','S-1020','S-1070'"

            Case "S-2300"
                sEvento = "S-1000','S-1010','S-1020','S-1070'"

            Case "S-2306"
                sEvento = "S-1000','S-1010','S-1020','S-1070'"

            Case "S-2399"
                sEvento = "S-1000','S-1010','S-1020','S-1070'"

            Case "S-2400"
                sEvento = "S-1000"

            Case "S-2405"
                sEvento = "S-1000"

            Case "S-2410"
                sEvento = "S-1000"

            Case "S-2416"
                sEvento = "S-1000"

            Case "S-2418"
                sEvento = "S-1000"

            Case "S-2420"
                sEvento = "S-1000"

        End Select

        'ABRE RECORDSET
        SQL = "SELECT * FROM ESO_CONTRL_GER_EVENTOS"

        ' Doubling single quotes keeps a quote inside the company code from ending the SQL
        ' literal. The same Replace is used on every string value put into SQL in this class.
        SQL = SQL & " WHERE CodEmpresa = '" & Replace(mvarCodEmpresa, "'", "''") & "'"

        SQL = SQL & " AND Situacao = 0"
        ' Trim removes outer quotes so the list can be wrapped again with one quote on each side.
        ' For example, "'S-1000','S-1010'" becomes "S-1000','S-1010", and the clause becomes IN
        ' ('S-1000','S-1010'). A single code like "S-1000" passes through unchanged.
        SQL = SQL & " And CodEvento in ('" & sEvento.Trim("'"c) & "')"


        rsPrevio = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

        ' Any row with Situacao = 0 among the prerequisite events triggers the warning. The
        ' message lists every prerequisite, not only the pending ones, and asks the user to check
        ' the generation control screen.
        If Not rsPrevio.EOF Then

            sMsgCrit = "Os seguintes eventos devem ser gerados e enviados ao ambiente do eSocial antes "
            sMsgCrit = sMsgCrit & "da geração do presente evento: " & sEvento & " Verifique quais estão pendentes "
            sMsgCrit = sMsgCrit & "no Controle de Geração! Prossegue mesmo assim!"

            ' True is returned only when pending rows exist and the user does not answer Yes. If
            ' the user answers Yes, or if nothing is pending, the result stays False.
            If VB6Methods.MsgBox6(sMsgCrit, vbQuestion + vbYesNo, "Crítica Evento - " & pCodEvento) <> vbYes Then
                CR_f77CtrGerEventoPrevio = True
            End If

        End If


' Both the normal path and the error handler end here. The Nothing test covers the cases where the
' query was never run or failed before a recordset was assigned.
TrataSaida:

        'FECHA RECORDSET
        If Not rsPrevio Is Nothing Then
            rsPrevio.Close()
            rsPrevio = Nothing
        End If

        Exit Function

TrataErro:

        ' Errors are not shown. Execution goes straight to cleanup, and the function returns
        ' whatever value it held at the time, usually False.
        Resume TrataSaida

    End Function

    ''' <summary>
    ''' Returns True when a row with the given receipt number already exists in the table for that
    ''' event code. Only S-1200, S-1202, S-1207, S-2299 and S-2399 are checked. Any other code runs
    ''' no query and returns False. As in the previous function, errors return the current value
    ''' without a message.
    ''' </summary>
    Public Function CR_f77VerifEventoRetificado(ByVal pCodEvento As String,
                                                ByVal pCodEmpresa As String,
                                                ByVal pReciboRetorno As String) As Boolean

        'Verifica existencia de Evento regurado ao executar uma "retificação"
        'Não permite a retificação se existir pagamentos após o fechamento

        Dim rsEvento As ADODB.Recordset

        'ON ERROR
        On Error GoTo TrataErro

        Dim SQL As String = ""

        'INICIALIZA VARIAVEIS
        CR_f77VerifEventoRetificado = False

        'SELECIONA O EVENTO
        Select Case pCodEvento
            Case "S-1200"
                SQL = "SELECT * FROM ESO_S1200_REMUN"
                SQL = SQL & " WHERE "
                SQL = SQL & " CodEmpresa ='" & Replace(pCodEmpresa, "'", "''") & "'"
                SQL = SQL & " AND nrRecibo ='" & Replace(pReciboRetorno, "'", "''") & "'"

                ' For this CustomID, an S-1200 row counts only when it was exported and already
                ' has a return receipt. The check for an empty receipt is skipped on Oracle
                ' because Oracle stores an empty string as NULL, and IS NOT NULL already excludes
                ' those rows.
                If CR77LibLogin.HSIS.CustomID = "CST0227" Then
                    SQL = SQL & " AND Exportado = 'S'"
                    SQL = SQL & " AND nrReciboRetorno Is not Null"
                    If CR77LibLogin.HSIS.BDClasse <> HConst.ConstBaseOracle Then
                        SQL = SQL & " AND nrReciboRetorno <> '' "
                    End If
                End If


                rsEvento = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

                If Not rsEvento.EOF Then
                    CR_f77VerifEventoRetificado = True
                End If

            Case "S-1202"
                SQL = "SELECT * FROM ESO_S1202_RMRPPS"
                SQL = SQL & " WHERE "
                SQL = SQL & " CodEmpresa ='" & Replace(pCodEmpresa, "'", "''") & "'"
                SQL = SQL & " AND nrRecibo ='" & Replace(pReciboRetorno, "'", "''") & "'"

                rsEvento = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

                If Not rsEvento.EOF Then
                    CR_f77VerifEventoRetificado = True
                End If

            Case "S-1207"
                SQL = "SELECT * FROM ESO_S1207_BEN_PREV"
                SQL = SQL & " WHERE "
                SQL = SQL & " CodEmpresa ='" & Replace(pCodEmpresa, "'", "''") & "'"
                SQL = SQL & " AND nrRecibo ='" & Replace(pReciboRetorno, "'", "''") & "'"

                rsEvento = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

                If Not rsEvento.EOF Then
                    CR_f77VerifEventoRetificado = True
                End If

            Case "S-2299"
                SQL = "SELECT * FROM ESO_S2299_REMUN"
                SQL = SQL & " WHERE "
                SQL = SQL & " CodEmpresa ='" & Replace(pCodEmpresa, "'", "''") & "'"
                SQL = SQL & " AND nrRecibo ='" & Replace(pReciboRetorno, "'", "''") & "'"

                rsEvento = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

                If Not rsEvento.EOF Then
                    CR_f77VerifEventoRetificado = True
                End If

            Case "S-2399"
                SQL = "SELECT * FROM ESO_S2399_REMUN"
                SQL = SQL & " WHERE "
                SQL = SQL & " CodEmpresa ='" & Replace(pCodEmpresa, "'", "''") & "'"
                SQL = SQL & " AND nrRecibo ='" & Replace(pReciboRetorno, "'", "''") & "'"

                rsEvento = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

                If Not rsEvento.EOF Then
                    CR_f77VerifEventoRetificado = True
                End If

        End Select


' rsEvento is still Nothing when the event code had no branch, so the test avoids calling Close on
' an object that was never assigned.
TrataSaida:

        'FECHA RECORDSET
        If Not rsEvento Is Nothing Then
            rsEvento.Close()
            rsEvento = Nothing
        End If

        Exit Function

TrataErro:

        Resume TrataSaida

    End Function

    '08-Obtem Empresa Default

    Public Function CR_f76GetEmpresaDefault(ByRef rCodigo As String,
                                            ByRef rNome As String) As Boolean

        ' Busca Empresa Default
        ' rCodigo    - Codigo da Empresa
        ' rNome - Nome Razao Social
        ' retorna verdadeiro / Falso

        'ON ERROR
        On Error GoTo TrataErro

        Dim SQL As String
        Dim rsEmp As ADODB.Recordset

        'INICIALIZA VARIAVEIS
        SQL = "SELECT empCodEmpresa, empRazaoSocial "
        ' The outputs are cleared before the query, so a caller sees False with empty strings when
        ' no company is found or an error occurs.
        CR_f76GetEmpresaDefault = False
        rCodigo = ""
        rNome = ""

        SQL = SQL & " FROM EMPRESA WHERE"
        ' The explicit IS NULL test is needed because in SQL a comparison with NULL is never true.
        ' Without it, companies with no reservation flag would be left out.
        SQL = SQL & " (empReserva Is Null Or empReserva <> '1')"
        SQL = SQL & " ORDER BY empCodEmpresa ASC "

        rsEmp = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

        ' Only the first row is read. Because of the ascending ORDER BY, that is the company with
        ' the lowest code that is not reserved.
        If Not rsEmp.EOF Then
            rCodigo = rsEmp.Fields("EmpCodEmpresa").Value
            rNome = rsEmp.Fields("empRazaoSocial").Value
            CR_f76GetEmpresaDefault = True
        End If


TrataSaida:

        'FECHA RECORDSET
        If Not rsEmp Is Nothing Then
            rsEmp.Close()
            rsEmp = Nothing
        End If

        Exit Function

TrataErro:

        Resume TrataSaida

    End Function

    'Obtem Extremos Salariais para Tabela de Referencia Cadastrada usando pCodGrupo - Código do Grupo
    Public Function CR_f76GetExtrTabSalRef(ByVal pCodGrupo As String,
                                            ByVal PCodClasse As String,
                                            ByRef pVlrInicial As Double,
                                            ByRef pVlrFinal As Double) As Boolean

        'Variáveis Locais
        Dim rs As ADODB.Recordset
        Dim SQL As String = ""
        Dim sCodTab As String = ""
        Dim sDtVigencia As String

        'On Error
        On Error GoTo TrataErro

        ' The outputs start at zero, so every early exit returns False with both extremes at 0.
        CR_f76GetExtrTabSalRef = False
        pVlrInicial = 0
        pVlrFinal = 0

        'Verifica Grupo de Tabela de Referencia
        If pCodGrupo = "" Then
            Exit Function
        End If

        'Encontra Tabela Vigente de Referencia
        If (CR_fGetTabSalVigente(1,
                                 pCodGrupo,
                                 sCodTab,
                                 sDtVigencia,
                                 0,
                                 "") = True _
            And sCodTab = "") Then

            ' The function stops only when the lookup reports success and still returns no table
            ' code. When the lookup returns False, the code goes on with whatever sCodTab and
            ' sDtVigencia hold.
            GoTo TrataSaida
        End If

        'obtem extremos
        SQL = "SELECT T.ValorNivel"
        SQL = SQL & " FROM CES_TABREF_NIVEL T,EMPRESA_DESCRITOR D"
        SQL = SQL & " WHERE T.CodEmpresa=D.dcrCodEmpCargo"
        SQL = SQL & " AND D.dcrCodEmpresa = '" & Replace(mvarCodEmpresa, "'", "''") & "' "
        SQL = SQL & " AND T.CodGrupo='" & Replace(pCodGrupo, "'", "''") & "'"
        SQL = SQL & " AND T.CodTabela='" & Replace(sCodTab, "'", "''") & "'"
        ' The date is not quoted here. CR_fFormatData receives the date and mvarTipoBanco, and its
        ' result is placed directly into the SQL.
        SQL = SQL & " AND T.DataVigencia=" & CR77Lib.oLib.CR_fFormatData(sDtVigencia, mvarTipoBanco)
        SQL = SQL & " AND T.CodClasse='" & Replace(PCodClasse, "'", "''") & "'"
        SQL = SQL & " ORDER BY T.NroNivel ASC"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

        If rs.EOF Then
            GoTo TrataSaida
        End If

        'Le resultados
        pVlrInicial = CR77Lib.oLib.CR_fFormataValor(rs.Fields("ValorNivel").Value)
        ' The first row, ordered by NroNivel, sets pVlrInicial. Every row then overwrites
        ' pVlrFinal, so it ends as the value of the last level. For example, with levels 1 to 3
        ' valued 1000, 1100 and 1200, the result is 1000 to 1200. The extremes follow level order,
        ' not the smallest and largest value. DoEvents6 keeps the UI responsive on long tables.
        Do While rs.EOF = False
            pVlrFinal = CR77Lib.oLib.CR_fFormataValor(rs.Fields("ValorNivel").Value)
            rs.MoveNext()
            VB6Methods.DoEvents6()
        Loop

        CR_f76GetExtrTabSalRef = True

TrataSaida:

        'FECHA RECORDSET
        If Not rs Is Nothing Then
            rs.Close()
            rs = Nothing
        End If

        Exit Function

TrataErro:
        Dim TrataErr As Short
        TrataErr = CR77Lib.oErr.CR_ExibeErros(Err.Number,
                                      Err.Description,
                                      16,
                                      "Busca Extremos Tab. Sal. Referência",
                                      0)
        ' Unlike the event checks, this handler shows the error through CR_ExibeErros before going
        ' to cleanup, and it forces the result to False.
        CR_f76GetExtrTabSalRef = False
        Resume TrataSaida


    End Function

    Public Function CR_f76GetGrauCrl(ByVal pCodPessoa As Integer,
                                     ByVal sCodGrupoFator As String,
                                     ByVal sCodFator As String,
                                     ByRef pNroGrau As Short) As Boolean

        'Objetivo..: Buscar Nro Grau da Ficha do Candidato

        'Variaveis Locais
        Dim rs As ADODB.Recordset
        Dim SQL As String

        ' The query text and pNroGrau are set before On Error. This means the output is already 0
        ' if anything fails later.
        SQL = "SELECT * FROM CRL_PESSOA_PERFIL "
        pNroGrau = 0

        'ON ERROR
        On Error GoTo TrataErro

        SQL = SQL & " WHERE CodPessoa=" & pCodPessoa
        SQL = SQL & " AND CodGrupoFator='" & Replace(sCodGrupoFator, "'", "''") & "'"
        SQL = SQL & " AND CodFator='" & Replace(sCodFator, "'", "''") & "'"
        ' With a descending sort, the first row holds the highest OrdemGrau recorded for this
        ' person and factor.
        SQL = SQL & " ORDER BY OrdemGrau DESC"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

        If Not rs.EOF Then
            If Not IsDBNull(rs.Fields("OrdemGrau").Value) Then
                ' Joins "0" in front of the value as text, then converts the result to Short. For
                ' example, a value of 5 becomes "05", which is then 5. NULL is tested first
                ' because joining with DBNull fails.
                pNroGrau = 0 & rs.Fields("OrdemGrau").Value
            End If
        End If

        ' True means only that the query ran. A person with no profile row still gets True with
        ' pNroGrau 0.
        CR_f76GetGrauCrl = True

TrataSaida:

        'FECHA RECORDSET
        If Not rs Is Nothing Then
            rs.Close()
            rs = Nothing
        End If

        Exit Function

TrataErro:
        Dim TrataErr As Short
        TrataErr = CR77Lib.oErr.CR_ExibeErros(Err.Number,
                                      Err.Description,
                                      16,
                                      "Busca Grau Fator", 0)
        CR_f76GetGrauCrl = False
        Resume TrataSaida

    End Function

    Public Function CR_f76GetGrauEspecificacao(pCodEmpresa As String,
                                               pCodcargo As String,
                                               ByVal sCodGrupoFator As String,
                                               ByVal sCodFator As String,
                                               ByRef pNroGrau As Short,
                                               ByRef pGapAceito As Short) As Boolean

        'Objetivo..: Buscar Nro Grau da Especificação do Cargo

        'Variaveis Locais
        Dim rs As ADODB.Recordset
        ' Same pattern as CR_f76GetGrauCrl, but it reads the position's required degree and the
        ' accepted gap for one factor. It also takes the company explicitly instead of using
        ' mvarCodEmpresa.
        Dim SQL As String = "SELECT * FROM CES_CARGO_ESPECIFICACAO"

        pNroGrau = 0
        pGapAceito = 0

        'ON ERROR
        On Error GoTo TrataErro

        SQL = SQL & " WHERE "
        SQL = SQL & " CodEmpresa ='" & Replace(pCodEmpresa, "'", "''") & "'"
        SQL = SQL & " AND CodCargo ='" & Replace(pCodcargo, "'", "''") & "'"
        SQL = SQL & " AND CodGrupoFator ='" & Replace(sCodGrupoFator, "'", "''") & "'"
        SQL = SQL & " AND CodFator ='" & Replace(sCodFator, "'", "''") & "'"
        ' The descending sort makes the first row the one with the highest NroGrau. GapAceito is
        ' taken from that same row.
        SQL = SQL & " ORDER BY NroGrau DESC"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

        If Not rs.EOF Then
            If Not IsDBNull(rs.Fields("NroGrau").Value) Then
                ' The value is turned into text and then converted to Short on assignment. A
                ' non-numeric value raises an error, which the handler reports.
                pNroGrau = "" & rs.Fields("NroGrau").Value
            End If
            If Not IsDBNull(rs.Fields("GapAceito").Value) Then
                pGapAceito = "" & rs.Fields("GapAceito").Value
            End If
        End If

        CR_f76GetGrauEspecificacao = True

TrataSaida:

        'FECHA RECORDSET
        If Not rs Is Nothing Then
            rs.Close()
            rs = Nothing
        End If

        Exit Function

TrataErro:
        Dim TrataErr As Short
        TrataErr = CR77Lib.oErr.CR_ExibeErros(Err.Number,
                                      Err.Description,
                                      16,
                                      "Busca Grau Fator", 0)
        CR_f76GetGrauEspecificacao = False
        Resume TrataSaida

    End Function

    ''' <summary>
    ''' Returns the salary as a percentage of the salary at the middle level of the current
    ''' reference table for the class, and passes that middle salary back through pSalMedio. Every
    ''' early exit returns 0 with pSalMedio 0.
    ''' </summary>
    Public Function CR_f76GetIndiceRTG(ByVal pCodGrupo As String,
                                       ByVal PCodClasse As String,
                                       ByVal pVlrSalario As Double,
                                       ByVal pRtgDecimal As Short,
                                       ByRef pSalMedio As Double) As Double

        'traz existencia de Indice RTG informado

        'Variáveis Locais
        Dim rs As ADODB.Recordset
        Dim SQL As String = ""
        Dim sCodTab As String = ""
        Dim sDtVigencia As String
        Dim pValorNivel As Double

        Dim pNroNivel As Short
        Dim pNroNivelMedio As Short

        'On Error
        On Error GoTo TrataErro

        CR_f76GetIndiceRTG = 0
        pSalMedio = 0

        'Verifica Grupo de Tabela de Referencia
        If pCodGrupo = "" Then
            Exit Function
        End If

        'Encontra Tabela Vigente de Referencia
        If (CR_fGetTabSalVigente(1,
                                 pCodGrupo,
                                 sCodTab,
                                 sDtVigencia,
                                 0,
                                 "") = True _
            And sCodTab = "") Then

            ' Same stop rule as CR_f76GetExtrTabSalRef: the function exits only when the lookup
            ' succeeds but gives no table code.
            GoTo TrataSaida
        End If

        'obtem extremos
        SQL = "SELECT T.NroNiveisPorClasse"
        SQL = SQL & " FROM CES_TABREF_HEADER T,EMPRESA_DESCRITOR D"
        SQL = SQL & " WHERE T.CodEmpresa=D.dcrCodEmpCargo"
        SQL = SQL & " AND D.dcrCodEmpresa = '" & Replace(mvarCodEmpresa, "'", "''") & "' "
        SQL = SQL & " AND T.CodGrupo='" & Replace(pCodGrupo, "'", "''") & "'"
        SQL = SQL & " AND T.CodTabela='" & Replace(sCodTab, "'", "''") & "'"

        ' The header query has no date filter, so only the first matching header row is used for
        ' the number of levels.
        rs = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

        If rs.EOF Then
            GoTo TrataSaida
        End If

        pNroNivel = CShort(rs.Fields("NroNiveisPorClasse").Value)

        ' CShort rounds halves to the nearest even number. With 5 levels, (1+5)/2 = 3. With 4
        ' levels, 2.5 rounds to 2. With 6 levels, 3.5 rounds to 4. So for an even count, the
        ' chosen middle level can be either the lower or the upper one.
        pNroNivelMedio = CShort((1 + pNroNivel) / 2)

        SQL = "SELECT T.ValorNivel"
        SQL = SQL & " FROM CES_TABREF_NIVEL T,EMPRESA_DESCRITOR D"
        SQL = SQL & " WHERE T.CodEmpresa=D.dcrCodEmpCargo"
        SQL = SQL & " AND D.dcrCodEmpresa = '" & Replace(mvarCodEmpresa, "'", "''") & "' "
        SQL = SQL & " AND T.CodGrupo='" & Replace(pCodGrupo, "'", "''") & "'"
        SQL = SQL & " AND T.CodTabela='" & Replace(sCodTab, "'", "''") & "'"
        SQL = SQL & " AND T.DataVigencia=" & CR77Lib.oLib.CR_fFormatData(sDtVigencia, mvarTipoBanco)
        SQL = SQL & " AND T.CodClasse='" & Replace(PCodClasse, "'", "''") & "'"
        SQL = SQL & " AND T.NroNivel=" & pNroNivelMedio

        ' The header recordset is closed before the variable is reused. Otherwise the first
        ' recordset would stay open, because TrataSaida only closes the last one assigned.
        rs.Close()
        rs = Nothing
        rs = CR77LibLogin.HSIS.BDConexao.Execute(SQL)

        If rs.EOF Then
            GoTo TrataSaida
        End If

        'Le resultado
        pValorNivel = CR77Lib.oLib.CR_fFormataValor(rs.Fields("ValorNivel").Value)

        ' A zero middle value would make the division below fail. The function instead returns 0
        ' and leaves pSalMedio at 0.
        If pValorNivel = 0 Then
            GoTo TrataSaida
        End If

        ' Example: salary 2500 against a middle value of 2000 gives 125.00 when pRtgDecimal is 1.
        ' For any other pRtgDecimal, Fix drops the fraction first, so 2550 against 2000 gives 127
        ' instead of 127.5.
        If pRtgDecimal = 1 Then

            CR_f76GetIndiceRTG = CDbl(VB6Methods.Format6(pVlrSalario * 100 / pValorNivel,
                                            "#,##0.00", 0, 0))
        Else
            CR_f76GetIndiceRTG = CDbl(VB6Methods.Format6(Fix(pVlrSalario * 100 / pValorNivel),
                                            "#.##0", 0, 0))
        End If

        ' pSalMedio is set only after a successful calculation. A caller can therefore treat a
        ' nonzero pSalMedio as proof that the index was computed.
        pSalMedio = pValorNivel

TrataSaida:

        'FECHA RECORDSET
        If Not rs Is Nothing Then
            rs.Close()
            rs = Nothing
        End If

        Exit Function

TrataErro:
        Dim TrataErr As Short
        TrataErr = CR77Lib.oErr.CR_ExibeErros(Err.Number,
                                      Err.Description,
                                      16,
                                      "Cálculo índice RTG", 0)
        ' The result is not reset here. It keeps the value it had when the error occurred, which
        ' is 0 unless the error happened after the index was assigned.
        Resume TrataSaida

    End Function


End Class
