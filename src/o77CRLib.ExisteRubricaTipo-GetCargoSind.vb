Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports VBLibrary

Partial Friend Class o77CRLib

    '----------------------------------------------------------------------------------------
    Public Function CR_fExisteRubricaTipo(ByVal pEmp As String, ByVal pRubCod As Short, ByVal pTipo As String) As Boolean
        Dim Rec As ADODB.Recordset
        Dim vSql As String

        vSql = ""
        ' With On Error Resume Next, a failed Execute leaves Rec as Nothing. The EOF test then
        ' raises and is skipped, so any error returns the False set next.
        On Error Resume Next
        CR_fExisteRubricaTipo = False

        ' Only existence matters, so one column is enough. Any row for the company, code and type
        ' gives True.
        vSql = "SELECT rubCodigoRubrica FROM RUBRICA "
        vSql = vSql & " WHERE rubCodEmpresa ='" & VB.Replace(pEmp, "'", "''") & "'"
        ' pRubCod is a Short, so it is concatenated unquoted; only the two text values are
        ' escaped.
        vSql = vSql & " AND rubCodigoRubrica = " & CStr(pRubCod)
        vSql = vSql & " AND rubTipo = '" & VB.Replace(pTipo, "'", "''") & "'"
        Rec = HSIS.BDConexao.Execute(vSql)
        CR_fExisteRubricaTipo = (Rec.EOF = False)
        ' The Nothing check lets the cleanup run after a failed Execute without raising again.
        If Not Rec Is Nothing Then
            Rec.Close()
        End If
        Rec = Nothing
    End Function
    '----------------------------------------------------------------------------------------
    Public Function CR_fFinVerifFeriado(ByVal pCodCalend As String, ByVal pData As Object) As Boolean
        'só há rotina em fin, o demais programas consideram somente feriados nacionais
        Dim vSql As String
        Dim W_Err As Short
        Dim rec As ADODB.Recordset
        vSql = ""
        ' Errors go to L_1, which logs through oErr.CR_TrataErros and resumes into the cleanup at
        ' L_0. The result then stays at the False set on the next line.
        On Error GoTo L_1
        CR_fFinVerifFeriado = False

        ' An invalid date returns False without querying.
        If Not VB6Methods.IsDate6(pData) Then
            Exit Function
        End If

        ' Any row for the calendar on that exact day marks it as a holiday, giving True. No row
        ' gives False.
        vSql = "SELECT * FROM FIN_CALEND_DETALHE "
        vSql = vSql & " WHERE CodCalend = '" & VB.Replace(pCodCalend, "'", "''") & "'"
        ' The date literal is built for the database type.
        vSql = vSql & " AND Dia = " & oLib.CR_FormatData(CStr(pData), mvarTipoBanco)
        rec = HSIS.BDConexao.Execute(vSql)

        If Not rec.EOF Then
            CR_fFinVerifFeriado = True
        Else
            CR_fFinVerifFeriado = False
        End If

L_0:
        ' rec is still Nothing when Execute raised, so this check keeps the cleanup from failing
        ' again after the handler resumes here.
        If Not rec Is Nothing Then
            rec.Close()
        End If
        rec = Nothing
        Exit Function
L_1:

        W_Err = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica se data de vencimento do título é dia útil")
        Resume L_0
    End Function

    '-------------------------------------------------------------------------------

    Public Function CR_fGeraAfastSefip(ByVal pCodPessoa As Integer) As Boolean
        ' Reads one person's leave history in start order, merges qualifying pairs of consecutive
        ' records, and writes the results as new rows under person code 0. vStack holds return
        ' points for the jump-based subroutines below, and each number pushed matches one l_VoltaN
        ' label at l_pop.
        Dim vStack As Stack(Of Integer) = New Stack(Of Integer)
        Dim vSql As String = ""
        Dim W_Err As Short
        Dim ProxAfast As ADODB.Recordset
        ' The W_ variables hold the pending record, which is written only once it can no longer
        ' merge with the next row.
        Dim W_DtInicioAfast As String = ""
        Dim W_TipoAfast As String = ""
        Dim W_DataRet As String = ""
        Dim W_CodAfastREMAG As String = ""
        Dim W_CodAfastRetREMAG As String = ""

        'Verifica se afastamento tem mesma data de retorno da data de inicio do
        'proximo afastamento e se o tipo de afastamento é Férias
        On Error GoTo l_geraerro

        ' Merged records are written under person code 0, so rows left by the previous run are
        ' cleared first. The result holds only one person at a time.
        vSql = "DELETE FROM HIST_AFASTAMENTO WHERE"
        vSql = vSql & " hafCodPessoa = 0"

        HSIS.BDConexao.Execute(vSql)

        vSql = "SELECT * FROM HIST_AFASTAMENTO WHERE"
        vSql = vSql & " hafCodPessoa=" & pCodPessoa
        ' Ascending start order is what makes neighbouring rows the ones compared for merging.
        vSql = vSql & " ORDER BY hafDataInicioAfast ASC"
        ProxAfast = HSIS.BDConexao.Execute(vSql)

        ' A person with no leave rows returns True with nothing written, passing only through the
        ' cleanup at l_fim.
        If ProxAfast.EOF Then
            CR_fGeraAfastSefip = True
            GoTo l_fim
        End If

        ' The first row becomes the pending record. l_Volta1 then moves to the second row before
        ' the loop compares the two.
        vStack.Push(1)
        GoTo l_LeAfast

l_Volta1:
        ProxAfast.MoveNext()
        GoTo l_proximo

l_laco:
        ' Merges two records only when type 07 is followed by 02, or 08 by 03, and the next one
        ' starts the day after the current return date. Otherwise the pending record is written
        ' and the next one is read.
        If Not (W_DataRet <> "" AndAlso ((ProxAfast.Fields("hafTipoAfastamento").Value = "02" And W_TipoAfast = "07" And VB6VariantMethods.DateAdd6("d", -1, ProxAfast.Fields("hafDataInicioAfast").Value) = CDate(W_DataRet)) Or (ProxAfast.Fields("hafTipoAfastamento").Value = "03" And W_TipoAfast = "08" And VB6VariantMethods.DateAdd6("d", -1, ProxAfast.Fields("hafDataInicioAfast").Value) = CDate(W_DataRet)))) Then GoTo l_distinct

        ' On a merge, l_NotDistinct overwrites the pending fields from the current row and
        ' l_Volta2 moves on. The merged record's type is now 02 or 03, so it cannot start another
        ' merge.
        vStack.Push(2)
        GoTo l_NotDistinct
l_Volta2:
        ProxAfast.MoveNext()
        GoTo l_proximo

l_distinct:
        ' Without a merge, the steps run in this order: write the pending record, blank the
        ' fields, then read the current row as the new pending record before moving on.
        vStack.Push(3)
        GoTo l_insert
l_Volta3:
        vStack.Push(4)
        GoTo l_blank
l_Volta4:
        vStack.Push(5)
        GoTo l_LeAfast
l_Volta5:
        ProxAfast.MoveNext()

l_proximo:
        ' When the rows run out, one record is still pending, because each write happens only when
        ' a later row fails to merge.
        If Not ProxAfast.EOF Then GoTo l_laco

        ' Writes the last pending record unless its type is empty.
        If W_TipoAfast = "" Then GoTo l_final
        vStack.Push(6)
        GoTo l_insert
l_Volta6:
l_final:
        ' Reaching here means every step succeeded. Any error goes to l_geraerro instead, which
        ' logs it and returns False.
        CR_fGeraAfastSefip = True

l_fim:
        If Not ProxAfast Is Nothing Then
            ProxAfast.Close()
        End If
        ProxAfast = Nothing

        vSql = ""
        Exit Function

l_geraerro:
        W_Err = oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Gera Afastamentos Sefip")
        CR_fGeraAfastSefip = False
        Resume l_fim

l_LeAfast:
        ' l_LeAfast copies every field of the current row and turns nulls into "", so the merge
        ' test and the insert can treat missing values alike.
        If IsDBNull(ProxAfast.Fields("hafDataInicioAfast").Value) Then
            W_DtInicioAfast = ""
        Else
            W_DtInicioAfast = CStr(ProxAfast.Fields("hafDataInicioAfast").Value)
        End If
        If IsDBNull(ProxAfast.Fields("hafTipoAfastamento").Value) Then
            W_TipoAfast = ""
        Else
            W_TipoAfast = CStr(ProxAfast.Fields("hafTipoAfastamento").Value)
        End If
        If IsDBNull(ProxAfast.Fields("hafDataRetorno").Value) Then
            W_DataRet = ""
        Else
            W_DataRet = CStr(ProxAfast.Fields("hafDataRetorno").Value)
        End If
        If IsDBNull(ProxAfast.Fields("hafCodAfastREMAG").Value) Then
            W_CodAfastREMAG = ""
        Else
            W_CodAfastREMAG = CStr(ProxAfast.Fields("hafCodAfastREMAG").Value)
        End If
        If IsDBNull(ProxAfast.Fields("hafCodAfastRetREMAG").Value) Then
            W_CodAfastRetREMAG = ""
        Else
            W_CodAfastRetREMAG = CStr(ProxAfast.Fields("hafCodAfastRetREMAG").Value)
        End If
        GoTo l_pop

' The start date is deliberately not reread, so the merged record keeps the first start and takes
' type, return date and codes from the second. Example: 07 from 01/03 returning 10/03, then 02
' from 11/03 returning 20/03, gives one 02 from 01/03 returning 20/03.
l_NotDistinct:
        If IsDBNull(ProxAfast.Fields("hafTipoAfastamento").Value) Then
            W_TipoAfast = ""
        Else
            W_TipoAfast = CStr(ProxAfast.Fields("hafTipoAfastamento").Value)
        End If
        If IsDBNull(ProxAfast.Fields("hafDataRetorno").Value) Then
            W_DataRet = ""
        Else
            W_DataRet = CStr(ProxAfast.Fields("hafDataRetorno").Value)
        End If
        If IsDBNull(ProxAfast.Fields("hafCodAfastREMAG").Value) Then
            W_CodAfastREMAG = ""
        Else
            W_CodAfastREMAG = CStr(ProxAfast.Fields("hafCodAfastREMAG").Value)
        End If
        If IsDBNull(ProxAfast.Fields("hafCodAfastRetREMAG").Value) Then
            W_CodAfastRetREMAG = ""
        Else
            W_CodAfastRetREMAG = CStr(ProxAfast.Fields("hafCodAfastRetREMAG").Value)
        End If
        GoTo l_pop

l_blank:
        W_DtInicioAfast = ""
        W_TipoAfast = ""
        W_DataRet = ""
        W_CodAfastREMAG = ""
        W_CodAfastRetREMAG = ""
        GoTo l_pop

l_insert:
        vSql = "INSERT INTO  HIST_AFASTAMENTO"
        vSql = vSql & "(hafCodPessoa,hafDataInicioAfast,hafTipoAfastamento,"
        vSql = vSql & "hafDataRetorno,hafCodAfastREMAG,"
        vSql = vSql & "hafCodAfastRetREMAG) VALUES ("
        ' Always person code 0, matching the earlier DELETE.
        vSql = vSql & CStr(0) & ","
        ' Dates are formatted through CR_FormatDataEdit for the database type held in
        ' mvarTipoBanco.
        vSql = vSql & oLib.CR_FormatDataEdit(W_DtInicioAfast, mvarTipoBanco, "") & ","
        vSql = vSql & "'" & VB.Replace(W_TipoAfast, "'", "''") & "',"
        ' A blank return date is stored as NULL rather than as a formatted date.
        If VB.Trim(W_DataRet) = "" Then
            vSql = vSql & "NULL" & ","
        Else
            vSql = vSql & oLib.CR_FormatDataEdit(W_DataRet, mvarTipoBanco, "") & ","
        End If
        vSql = vSql & "'" & VB.Replace(W_CodAfastREMAG, "'", "''") & "',"
        vSql = vSql & "'" & VB.Replace(W_CodAfastRetREMAG, "'", "''") & "')"

        ' After the insert, control falls straight into l_pop, which returns to whichever step
        ' pushed 3 or 6.
        HSIS.BDConexao.Execute(vSql)

' Emulates GoSub/Return: each caller pushes its return point before jumping, and this pops it and
' jumps back. An empty stack raises error 3, which goes to the error handler and returns False.
l_pop:
        If vStack.Count = 0 Then
            Err.Raise(3)
        End If

        Select Case vStack.Pop()
            Case 1 : GoTo l_Volta1
            Case 2 : GoTo l_Volta2
            Case 3 : GoTo l_Volta3
            Case 4 : GoTo l_Volta4
            Case 5 : GoTo l_Volta5
            Case 6 : GoTo l_Volta6
        End Select

    End Function
    '-------------------------------------------------------------------------------
    Public Function CR_fGetAdmPendentes(ByVal pCodEmpresa As String, ByVal pTpPend As Short) As Boolean
        Dim vSql As String = ""
        Dim rSql As ADODB.Recordset

        ' Any error, including a failed query, goes to L_1 and returns False without showing a
        ' message.
        On Error GoTo L_1

        ' True means at least one MATRICULA_EXTERNA row exists for the company with mteCandidato
        ' equal to pTpPend. The row's content is not read.
        vSql = "SELECT * FROM MATRICULA_EXTERNA WHERE mteCodEmpresa = '" & VB.Replace(pCodEmpresa, "'", "''") & "'"
        vSql = vSql & " AND mteCandidato = " & CStr(pTpPend)
        rSql = HSIS.BDConexao.Execute(vSql)

        If Not rSql.EOF Then
            CR_fGetAdmPendentes = True
        Else
            CR_fGetAdmPendentes = False
        End If

L_0:
        ' rSql stays Nothing if Execute raised, so this check lets the cleanup run when L_1
        ' resumes here.
        If Not rSql Is Nothing Then
            rSql.Close()

        End If
        rSql = Nothing
        Exit Function

L_1:
        CR_fGetAdmPendentes = False
        Resume L_0
    End Function

    '-------------------------------------------------------------------------------

    Public Function CR_fGetAgrupEspMatr(ByVal pCodTpPes As String) As String

        Dim vSql As String
        Dim rSql As ADODB.Recordset
        Dim W_Err As Short

        vSql = ""
        On Error GoTo L_1
        ' The result is "" unless the person type exists and tppCodEspAgrupMatr is not null. An
        ' error also gives "".
        CR_fGetAgrupEspMatr = ""

        vSql = "SELECT * FROM TIPO_PESSOA "
        vSql = vSql & " WHERE tppCodTipoPessoa = '" & VB.Replace(pCodTpPes, "'", "''") & "'"
        rSql = HSIS.BDConexao.Execute(vSql)

        If Not rSql.EOF Then
            If Not IsDBNull(rSql.Fields("tppCodEspAgrupMatr").Value) Then
                CR_fGetAgrupEspMatr = rSql.Fields("tppCodEspAgrupMatr").Value
            End If
        End If

L_0:
        If Not rSql Is Nothing Then
            rSql.Close()
        End If

        rSql = Nothing
        Exit Function

L_1:
        CR_fGetAgrupEspMatr = ""
        Resume L_0
    End Function
    '-------------------------------------------------------------------------------
    Public Function CR_fGetAvosPessoa(ByVal pCodPessoa As Integer, ByVal pData As String, ByVal pTipo As Short) As Short
        ' Counts months, from 0 to 12, from the contract start up to pData. It returns 0 for an
        ' invalid date, a missing PESSOA_FUNC row or a start on or after pData. It returns -1 on
        ' an error, which is shown through oErr.CR_ExibeErros.
        On Error GoTo L_1
        Dim vSql As String = ""
        Dim rSql As ADODB.Recordset
        Dim W_Dias As Single
        Dim W_Meses As Short
        Dim W_DtAux As String = ""
        Dim W_DtInicio As String = ""
        Dim W_Err As Short

        CR_fGetAvosPessoa = 0
        If Not VB6Methods.IsDate6((pData)) Then
            ' An invalid pData shows error 22 and returns the 0 set above, without querying.
            W_Err = oErr.CR_ExibeErros(22, "", 16, "Função CR_fGetAvosPessoa", 1)
            Exit Function
        End If

        vSql = "SELECT pfuDtInicioContrato FROM PESSOA_FUNC WHERE"
        vSql = vSql & " pfuCodPessoa=" & pCodPessoa
        rSql = HSIS.BDConexao.Execute(vSql)

        If Not rSql.EOF Then
            W_DtInicio = VB6Methods.Format6(rSql.Fields("pfuDtInicioContrato").Value, "dd/mm/yyyy", 0, 0)
            ' Days from the contract start to pData. Zero or less means the contract had not
            ' started before pData, so there is nothing to count.
            W_Dias = VB6VariantMethods.DateDiff6("d", CDate(W_DtInicio), CDate(pData), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

            If W_Dias <= 0 Then
                CR_fGetAvosPessoa = 0
                GoTo L_0
            End If

            ' W_DtAux becomes pData minus one year. If the contract began on or before that day,
            ' the person has a full year and the result is 12 without looping.
            W_DtAux = CStr(VB6VariantMethods.DateAdd6("yyyy", -1, CDate(pData)))
            W_Dias = VB6VariantMethods.DateDiff6("d", CDate(W_DtInicio), CDate(W_DtAux), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

            If W_Dias >= 0 Then
                CR_fGetAvosPessoa = 12
                GoTo L_0
            End If

            ' W_DtAux starts one year back and the loop stops once it reaches pData. That gives at
            ' most twelve steps, so W_Meses never exceeds 12.
            W_Meses = 0

            ' Steps month by month from pData minus one year. Each step after the contract start
            ' counts once the contract is at least 15 days old at that step, or 1 day when pTipo
            ' is 9. Example: start 10/01, pData 20/06 gives steps 20/01 to 20/06. 20/01 is only 10
            ' days in, so the result is 5, or 6 when pTipo is 9.
            Do
                W_DtAux = CStr(VB6VariantMethods.DateAdd6("m", 1, CDate(W_DtAux)))

                ' yyyy/mm/dd strings sort in date order, so the string comparison orders the
                ' dates.
                If VB6Methods.Format6(CObj(W_DtAux), "yyyy/mm/dd", 0, 0) > VB6Methods.Format6(CObj(W_DtInicio), "yyyy/mm/dd", 0, 0) Then
                    W_Dias = VB6VariantMethods.DateDiff6("d", CDate(W_DtInicio), CDate(W_DtAux), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

                    If pTipo = 9 Then
                        If W_Dias >= 1 Then
                            W_Meses = W_Meses + 1
                        End If
                    Else
                        If W_Dias >= 15 Then
                            W_Meses = W_Meses + 1
                        End If
                    End If
                End If

            Loop While CDate(W_DtAux) < CDate(pData)

            CR_fGetAvosPessoa = W_Meses
        End If

L_0:
        If Not rSql Is Nothing Then
            rSql.Close()
        End If

        rSql = Nothing
        Exit Function

L_1:
        W_Err = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Função CR_fGetAvosPessoa", 0)
        CR_fGetAvosPessoa = -1
        Resume L_0
    End Function


    '-----------------------------------------------------------------------------------
    ' Retorna o número de avos de um período de meses
    Public Function CR_f77GetAvosEntreDatas(ByVal pDataIni As String, ByVal pDataFim As String) As Short

        ' Counts months between pDataIni and pDataFim. Each whole month that fits counts once, and
        ' a final partial month counts when it spans 15 days or more, both ends included. Errors
        ' such as an unparseable date are shown through oErr.CR_ExibeErros and return -1.
        On Error GoTo L_1
        Dim vSql As String
        Dim W_Dias As Single
        Dim W_Meses As Short
        Dim W_DtAux As String = ""
        Dim W_Err As Short

        vSql = ""
        CR_f77GetAvosEntreDatas = 0
        ' W_DtAux always runs one month ahead of pDataIni and marks the end of the month being
        ' tested.
        W_DtAux = CStr(VB6VariantMethods.DateAdd6("m", 1, CDate(pDataIni)))
        W_Meses = 0

        ' Example: 01/01 to 20/03. The months ending 01/02 and 01/03 fit, then 01/03 to 20/03 is
        ' 20 days, so the result is 3. Equal dates reach the Else branch with 1 day and give 0.
        Do
            ' calcula data auxiliar, acrescentando um mês à data de início da validade
            ' enquanto a data auxiliar for menor
            If VB6Methods.Format6(CObj(W_DtAux), "yyyy/mm/dd", 0, 0) <= VB6Methods.Format6(CObj(pDataFim), "yyyy/mm/dd", 0, 0) Then
                W_Meses = W_Meses + 1
            ElseIf VB6Methods.Format6(CObj(pDataIni), "yyyy/mm/dd", 0, 0) > VB6Methods.Format6(CObj(pDataFim), "yyyy/mm/dd", 0, 0) Then
                ' This is reachable only on the first pass, when pDataIni is already after
                ' pDataFim. The loop condition rules it out later, and the result is then 0.
                Exit Do
            Else
                ' The +1 counts both the first and the last day.
                W_Dias = VB6VariantMethods.DateDiff6("d", CDate(pDataIni), CDate(pDataFim), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                If W_Dias >= 15 Then
                    W_Meses = W_Meses + 1
                End If
            End If
            W_DtAux = CStr(VB6VariantMethods.DateAdd6("m", 1, CDate(W_DtAux)))
            ' pDataIni is ByVal, so moving it forward does not affect the caller.
            pDataIni = CStr(VB6VariantMethods.DateAdd6("m", 1, CDate(pDataIni)))

        Loop While CDate(pDataIni) < CDate(pDataFim)

        CR_f77GetAvosEntreDatas = W_Meses

L_0:
        Exit Function

L_1:
        W_Err = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Função CR_f77GetAvosEntreDatas", 0)
        CR_f77GetAvosEntreDatas = -1
        Resume L_0
    End Function

    '-------------------------------------------------------------------------------
    Public Function CR_fGetCadNorRed(ByVal pCodTpPes As String) As Short
        Dim rSql As ADODB.Recordset
        Dim vSql As String
        Dim W_Err As Short

        vSql = ""
        On Error GoTo L_1
        ' -1 means there is no such person type, or an error occurred. A null tppPesFisCadastro
        ' raises on assignment to Short and also ends as -1, logged through oErr.CR_TrataErros.
        CR_fGetCadNorRed = -1

        vSql = "SELECT * FROM TIPO_PESSOA "
        vSql = vSql & " WHERE tppCodTipoPessoa = '" & VB.Replace(pCodTpPes, "'", "''") & "'"
        rSql = HSIS.BDConexao.Execute(vSql)

        If Not rSql.EOF Then
            CR_fGetCadNorRed = rSql.Fields("tppPesFisCadastro").Value
        End If

L_0:
        If Not rSql Is Nothing Then
            rSql.Close()
        End If

        rSql = Nothing
        vSql = ""
        Exit Function

L_1:
        W_Err = oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Tipo de Cadastro")
        CR_fGetCadNorRed = -1
        Resume L_0
    End Function
    '------------------------------------------------------------------------------------
    Public Function CR_fGetCamFumTpDef(ByVal pCodPessoa As Integer, ByRef NroCamisa As Short, ByRef Fumante As Short, ByRef TipoDeficiencia As String) As Boolean
        Dim rSql As ADODB.Recordset
        Dim vSql As String

        vSql = ""
        On Error GoTo L_2
        ' The outputs are cleared first. With no row they hold 0, 0 and "", and a null column
        ' keeps its default even when the result is True.
        NroCamisa = 0
        Fumante = 0
        TipoDeficiencia = ""

        vSql = "SELECT * FROM PESSOA_FISICA WHERE pfiCodPessoa = " & CStr(pCodPessoa)
        rSql = HSIS.BDConexao.Execute(vSql)
        ' No matching person jumps to L_1, which falls through into L_0, so the result stays at
        ' its default of False.
        If rSql.EOF Then GoTo L_1
        If Not IsDBNull(rSql.Fields("pfiNroCamisa").Value) Then NroCamisa = rSql.Fields("pfiNroCamisa").Value
        If Not IsDBNull(rSql.Fields("pfiFumante").Value) Then Fumante = rSql.Fields("pfiFumante").Value
        If Not IsDBNull(rSql.Fields("pfiTipoDeficiencia").Value) Then TipoDeficiencia = rSql.Fields("pfiTipoDeficiencia").Value
        CR_fGetCamFumTpDef = True
        GoTo L_0
L_1:
L_0:
        If Not rSql Is Nothing Then
            rSql.Close()
        End If
        rSql = Nothing
        Exit Function
L_2:
        CR_fGetCamFumTpDef = False
        Resume L_0
    End Function
    '------------------------------------------------------------------------------------
    'Retorna conteúdo de campo de usuário
    Public Function CR_fGetCampoUsuario(ByVal pCodPes As Integer, ByVal pNroSeql As Short, ByRef pConteudo As String) As Short
        Dim vSql As String
        Dim rSql As ADODB.Recordset
        Dim W_TipoEd As Short
        Dim W_Tpe As Short
        Dim W_Err As Short

        vSql = ""
        On Error GoTo L_1
        pConteudo = ""
        ' oModObj.CR_fGetTipoCmpUsr returns the field's edit type in W_TipoEd and a further type
        ' code in W_Tpe. Together they choose which CAMPO_USUARIO column holds the value.
        W_Err = oModObj.CR_fGetTipoCmpUsr(pNroSeql, W_TipoEd, W_Tpe)

        ' The field type lookup failed, so nothing is read and the content stays empty.
        If W_Err = -1 Then
            CR_fGetCampoUsuario = -1
            Exit Function
        End If

        ' Edit type 0 reads the date column, 1 a numeric column and 2 the text column. For type 1,
        ' a W_Tpe above 9 selects the Double column and any other value the integer column.
        Select Case W_TipoEd
            Case 0
                vSql = "Select cusData"
            Case 1
                If W_Tpe > 9 Then
                    vSql = "Select cusValorDbl"
                Else
                    vSql = "Select cusValorInt"
                End If
            Case 2
                vSql = "Select cusString"
        End Select

        ' Any other edit type leaves the column list empty, so the query fails and the error path
        ' returns -1.
        vSql = vSql & " From CAMPO_USUARIO"
        vSql = vSql & " WHERE cusCodPessoa = " & pCodPes
        vSql = vSql & " AND cusUsuNroSeql = " & CStr(pNroSeql)

        rSql = HSIS.BDConexao.Execute(vSql)

        ' A missing row is not an error: the content stays "" and the result is 0.
        If rSql.EOF Then
            pConteudo = ""
        Else
            Select Case W_TipoEd
                Case 0 : pConteudo = rSql.Fields("cusData").Value
                Case 1
                    If W_Tpe > 9 Then
                        ' The number from CR_fFormataValor is converted to Double or Short and
                        ' back to text. A value outside Short range raises and goes to L_1, which
                        ' returns -1.
                        pConteudo = CStr(CDbl(oLib.CR_fFormataValor(rSql.Fields("cusValorDbl").Value)))
                    Else
                        pConteudo = CStr(CShort(oLib.CR_fFormataValor(rSql.Fields("cusValorInt").Value)))
                    End If
                Case 2 : pConteudo = VB.Trim(rSql.Fields("cusString").Value)
            End Select
        End If
        CR_fGetCampoUsuario = 0
L_0:
        If Not rSql Is Nothing Then
            rSql.Close()
        End If
        rSql = Nothing
        Exit Function
L_1:
        ' On any error the content is cleared, so the caller never receives a partial value with
        ' -1.
        CR_fGetCampoUsuario = -1
        pConteudo = ""

        W_Err = oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Conteúdo Campo de Usuário" & " Lin.: " & CStr(Erl))
        Resume L_0
    End Function
    '-------------------------------------------------------------
    Public Function CR_fGetCargoSind(ByVal pCodCargoSind As String) As String
        ' On Error Resume Next makes each failure return "". A failed query, a missing row and a
        ' null cadDenominacao all leave the value set below.
        On Error Resume Next
        Dim vSql As String
        Dim rSql As ADODB.Recordset

        vSql = "SELECT * FROM CARGOSIN WHERE "
        CR_fGetCargoSind = ""

        ' The code is matched against cadCodDetAssunto in CARGOSIN, and the matching row's
        ' cadDenominacao is returned.
        vSql = vSql & " cadCodDetAssunto = '" & VB.Replace(pCodCargoSind, "'", "''") & "'"
        rSql = HSIS.BDConexao.Execute(vSql)

        If Not rSql.EOF Then
            CR_fGetCargoSind = rSql.Fields("cadDenominacao").Value
        End If
        If Not rSql Is Nothing Then
            rSql.Close()
        End If

        rSql = Nothing
    End Function
    '-----------------------------------------------------------------------------------

End Class
