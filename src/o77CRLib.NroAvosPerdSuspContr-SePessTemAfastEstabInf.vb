' Reads a person's absence history (HIST_AFASTAMENTO joined to TIPO_AFASTAMENTO, only types with
' tafIndEstabilidade = 9) to work out the effect of contract-suspending absences on monthly
' fractions ("avos") and on the acquisition period. The first function counts the monthly slots
' lost to such absences. The second builds a day-by-day table from pDataI to pDataF, marks absent
' days, and counts slots with at least 15 present days until 12 are reached, giving the period's
' end date. The third checks whether an absence of a given type is in force on a date. Each
' function sends errors to oErr.CR_TrataErros and closes its recordset at a shared finalization
' label.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VBLibrary.VB6Types
Imports VBLibrary.VB6Methods
Imports VBLibrary.VB6VariantMethods
Imports VBLibrary.VB6FileMethods
Imports ADODB
Imports VBLibrary
Partial Friend Class o77CRLib

    ''' <summary>
    ''' Monthly slots start on the day-of-month of pDataI. Each absence is walked slot by slot, and
    ''' a slot counts as lost when the absence covers at least 15 of its days. Returns 0 when there
    ''' are no rows and -1 on error.
    ''' </summary>
    Function CR_f77NroAvosPerdSuspContr(ByVal pCodPessoa As Integer, ByVal pDataI As String, ByVal pDataF As String) As Short
        Dim sSql As String = ""
        Dim rs As ADODB.Recordset
        Dim msgErro As Short
        Dim DtInicio As Object = Nothing
        Dim DtFim As Object = Nothing
        Dim DataAquis As Object = Nothing
        Dim DiasTrab As Short
        Dim NroAvosPerdSuspContr As Short
        Dim DataLimiteConajur As Object = Nothing
        Dim DataFimAfast As Object = Nothing
        Dim DataInicio As Object = Nothing
        Dim DifDiasAfast As Short

        On Error GoTo ERRO_CR_f77NroAvosPerdSuspContr

        'pesquisa os afastamentos do empregado que suspendem o contrato no período
        sSql = "SELECT * FROM HIST_AFASTAMENTO, TIPO_AFASTAMENTO WHERE"
        sSql = sSql & " hafCodPessoa=" & pCodPessoa
        sSql = sSql & " AND hafDataInicioAfast <= " & oLib.CR_FormatData(pDataF, CR77LibLogin.ZENTATRA.BDClasse)
        sSql = sSql & " AND hafDataRetorno >=" & oLib.CR_FormatData(pDataI, CR77LibLogin.ZENTATRA.BDClasse)
        sSql = sSql & " AND hafTipoAfastamento = tafTipoAfastamento"
        sSql = sSql & " AND tafIndEstabilidade = 9"

        rs = CR77LibLogin.ZENTATRA.BDConexao.Execute(sSql, , 0)

        ' With no matching absence the function keeps its default result of 0.
        If rs.EOF Then
            GoTo FINALIZAR_CR_f77NroAvosPerdSuspContr
        End If

        NroAvosPerdSuspContr = 0

        While Not rs.EOF
            'determina data de inicio do afastamento
            If DateDiff6("d", pDataI, rs.Fields("hafDataInicioAfast").Value, VB.FirstDayOfWeek.Sunday, VB.FirstWeekOfYear.Jan1) < 0 Then
                DataInicio = pDataI
            Else
                DataInicio = rs.Fields("hafDataInicioAfast").Value
            End If

            DataFimAfast = rs.Fields("hafDataRetorno").Value

            DtFim = DataInicio
            ' DataAquis becomes the start of the slot containing DataInicio. With pDataI
            ' 10/03/2020 and DataInicio 25/05/2020, day 10 <= 25, so it is 10/05/2020. With
            ' DataInicio 05/05/2020, DateDiff "m" gives 2, minus 1 gives 1 month, so it is
            ' 10/04/2020.
            If VB.Day(pDataI) <= VB.Day(DataInicio) Then
                DataAquis = CStr(VB.Day(pDataI)) & "/" & Format6(VB.Month(DataInicio), "0#", 0, 0) & "/" & CStr(VB.Year(DataInicio))
                DataAquis = CDate(DataAquis).ToString("dd/MM/yyyy")
            Else
                DataAquis = DateAdd("m", DateDiff("m", pDataI, DataInicio) - 1, pDataI)
                DataAquis = CDate(DataAquis).ToString("dd/MM/yyyy")
            End If

            ' DifDiasAfast counts slots visited, not days, so the value 1 marks the slot where the
            ' absence starts.
            DifDiasAfast = 0
            Do While DateDiff("d", DtFim, DataFimAfast) >= 0
                DifDiasAfast = DifDiasAfast + 1
                'determina data limite do CONAJUR
                DataLimiteConajur = DateAdd("d", -1, DateAdd("m", DateDiff("m", pDataI, DataAquis) + 1, pDataI))
                If DateDiff("d", DataLimiteConajur, DataFimAfast) < 0 Then
                    DataLimiteConajur = DataFimAfast
                End If
                ' In the first slot the loss counts only if fewer than 15 days had passed before
                ' the absence began. Example: slot 10/05–09/06 with the absence from 20/05 gives
                ' 10 days worked and 21 absent days inclusive, so one avo is lost.
                If DifDiasAfast = 1 Then
                    'com o acerto para o CONAJUR, o periodo de afastamento agora pode terminar antes do COMEÇO do ano base
                    DiasTrab = DateDiff("d", DataAquis, DtFim)
                    If DiasTrab < 15 Then
                        DiasTrab = DateDiff("d", DtFim, DataLimiteConajur) + 1
                        If DiasTrab >= 15 Then
                            NroAvosPerdSuspContr = NroAvosPerdSuspContr + 1
                        End If
                    End If
                Else
                    ' In later slots, absent days run inclusively from the slot start to the slot
                    ' end or the return date.
                    DiasTrab = DateDiff("d", DtFim, DataLimiteConajur) + 1
                    If DiasTrab >= 15 Then
                        NroAvosPerdSuspContr = NroAvosPerdSuspContr + 1
                    End If
                End If
                ' Moves to the next slot start, stored as a dd/MM/yyyy string so the loop test
                ' compares dates from the same format.
                DataAquis = DateAdd("m", DateDiff("m", pDataI, DataAquis) + 1, pDataI)
                DtFim = DataAquis
                DtFim = CDate(DtFim).ToString("dd/MM/yyyy")
            Loop

            rs.MoveNext()
        End While

        CR_f77NroAvosPerdSuspContr = NroAvosPerdSuspContr

FINALIZAR_CR_f77NroAvosPerdSuspContr:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        sSql = ""

        Exit Function

ERRO_CR_f77NroAvosPerdSuspContr:
        ' The error is reported, -1 is returned, and control resumes at cleanup so the recordset
        ' is still closed.
        msgErro = oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Perda de Avos em Função de Suspensão de Contrato")
        CR_f77NroAvosPerdSuspContr = -1
        Resume FINALIZAR_CR_f77NroAvosPerdSuspContr

    End Function

    ''' <summary>
    ''' Writes into pDataFimPA the end of the 12th monthly slot from pDataI that has at least 15
    ''' days not marked absent. The return value is set only on error (-1), otherwise it stays at
    ''' its default 0.
    ''' </summary>
    Public Function CR_f77DeterFimPerAqs(ByVal pCodPessoa As Integer, ByVal pDataI As String, ByVal pDataF As String, ByRef pDataFimPA As String) As Short
        Dim i As Integer, x, y, z As Short
        Dim Text As String = ""
        Dim msgErro As Short
        Dim DtInicio As Object = Nothing
        Dim DataAqs As Object = Nothing
        Dim DataAqsFim As Object = Nothing
        Dim DtLimite As Object = Nothing
        Dim DataConv As Object = Nothing
        Dim DataFimAfast As Object = Nothing
        Dim DataInicio As Object = Nothing
        Dim SoOutSit As Boolean
        Dim rs As ADODB.Recordset
        Dim vAjust() As TD_AjustPA

        On Error GoTo ERRO_CR_f77DeterFimPerAqs

        ReDim vAjust(0)

        'zera as variaveis referente a nro de afastamentos
        ' ****************************************
        i = 0
        ' Pre-sizes vAjust to 21*13*32 = 8736 zeroed entries. NrGeral = 0 marks an unused entry,
        ' which the later scans use as their end marker.
        For x = 0 To 20
            For y = 0 To 12
                For z = 0 To 31
                    i = i + 1
                    ReDim Preserve vAjust(i)
                    vAjust(i).NrGeral = 0
                    vAjust(i).Ano = 0
                    vAjust(i).Mes = 0
                    vAjust(i).Dia = 0
                    vAjust(i).Data = ""
                    vAjust(i).status = 0
                Next z
            Next y
        Next x

        'carrega objeto com as datas que serão trabalhadas
        '***************************************************
        DtInicio = pDataI
        DtLimite = pDataF

        DataConv = DtInicio
        i = 0
        ' Fills one entry per day from pDataI, with status 1 meaning "in period". The loop exits
        ' only when CStr(DataConv) equals CStr(DtLimite).
        While True
            i = i + 1
            vAjust(i).NrGeral = i
            vAjust(i).Ano = Year(DataConv)
            vAjust(i).Mes = Month(DataConv)
            vAjust(i).Dia = Day(DataConv)
            vAjust(i).Data = Format6(Format6(Day(DataConv), "0#", 0, 0) & "/" & Format6(Month(DataConv), "0#", 0, 0) & "/" & Year(DataConv), "dd/mm/yyyy", 0, 0)
            vAjust(i).status = 1
            If CStr(DataConv) = CStr(DtLimite) Then
                Exit While
            End If
            DataConv = DateAdd6("d", 1, DataConv)
        End While

        'pesquisa os afastamentos do empregado que suspendem o contrato no período
        Text = "SELECT * " & _
               "FROM HIST_AFASTAMENTO, TIPO_AFASTAMENTO WHERE"
        Text = Text & " hafCodPessoa=" & pCodPessoa
        Text = Text & " AND hafDataInicioAfast <= " & oLib.CR_FormatData(pDataF, CR77LibLogin.ZENTATRA.BDClasse)
        Text = Text & " AND hafDataRetorno >=" & oLib.CR_FormatData(pDataI, CR77LibLogin.ZENTATRA.BDClasse)
        Text = Text & " AND hafTipoAfastamento = tafTipoAfastamento"
        Text = Text & " AND tafIndEstabilidade = 9"
        Text = Text & " ORDER BY hafDataInicioAfast ASC"

        rs = CR77LibLogin.ZENTATRA.BDConexao.Execute(Text, , 0)
        ' Only the first row, the earliest absence given the ORDER BY, is applied.
        If Not rs.EOF Then
            'determina data de inicio do afastamento
            If DateDiff6("d", pDataI, rs.Fields("hafDataInicioAfast").Value, VB.FirstDayOfWeek.Sunday, VB.FirstWeekOfYear.Jan1) < 0 Then
                DataInicio = pDataI
            Else
                DataInicio = rs.Fields("hafDataInicioAfast").Value
            End If

            'determina data de fim do afastamento
            DataFimAfast = rs.Fields("hafDataRetorno").Value

            'exclui todas as datas que o empregado teve férias ou SU
            '*******************************************************
            DataConv = DataInicio
            ' Each absence day gets status 2. A day found in the table is updated in place, and a
            ' day past pDataF is appended at the first unused entry. Each lookup scans from index
            ' 1.
            While True
                i = 0
                While True
                    i = i + 1
                    If vAjust(i).NrGeral = 0 Then
                        vAjust(i).NrGeral = i
                        vAjust(i).Ano = Year(DataConv)
                        vAjust(i).Mes = Month(DataConv)
                        vAjust(i).Dia = Day(DataConv)
                        vAjust(i).Data = Format6(Format6(Day(DataConv), "0#", 0, 0) & "/" & Format6(Month(DataConv), "0#", 0, 0) & "/" & Year(DataConv), "dd/mm/yyyy", 0, 0)
                        vAjust(i).status = 2
                        Exit While
                    Else
                        If CStr(DataConv) = vAjust(i).Data Then
                            vAjust(i).status = 2
                            Exit While
                        End If
                    End If
                End While
                If CStr(DataConv) = CStr(DataFimAfast) Then
                    Exit While
                End If
                DataConv = DateAdd6("d", 1, DataConv)
            End While
        End If

        ' *************** ANO/MES REFERENCIA *********************************************************
        'determina data de inicio anoaquisito (Dia que foi contratado)
        DataAqs = pDataI

        'determina data de fim ano aquisitivo
        DataAqsFim = DateAdd6("m", 1, DataAqs)
        ' The first slot runs from pDataI to one month later minus a day, for example 10/03 to
        ' 09/04.
        DataAqsFim = DateAdd6("d", -1, DataAqsFim)

        'determina periodo aquisitivo, mes a mes
        '***************************************
        i = 0
        x = 0
        y = 0
        SoOutSit = False

        ' i is not reset between slots, so the inner loop resumes where the previous slot ended.
        ' It counts status 1 days in x and stops at the slot's end date, at an unused entry, or at
        ' the first status 1 day right after a status 2 day (the return). The return sets
        ' SoOutSit. At i = 1, entry 0 has status 0, so no return is detected.
        While True

            If vAjust(i + 1).NrGeral = 0 Then
                Exit While
            End If
            While True
                i = i + 1
                If vAjust(i).NrGeral = 0 Then
                    Exit While
                End If
                If vAjust(i).status = 1 Then
                    If vAjust(i - 1).status = 2 Then
                        SoOutSit = True
                        Exit While
                    End If
                    x = x + 1
                End If
                If vAjust(i).Data = CStr(DataAqsFim) Then
                    Exit While
                End If
            End While

            If SoOutSit Then
                Exit While
            End If

            ' A slot with 15 or more present days counts toward the 12 needed.
            If x >= 15 Then
                y = y + 1
            End If

            x = 0
            If y = 12 Then
                pDataFimPA = DataAqsFim
                Exit While
            End If

            DataAqs = DateAdd6("d", 1, DataAqsFim)
            DataAqsFim = DateAdd6("m", 1, DataAqs)
            DataAqsFim = DateAdd6("d", -1, DataAqsFim)
        End While

        ' If fewer than 12 good slots were found, the slot grid restarts. After a return it
        ' restarts at the return day (vAjust(i)); otherwise it restarts the day after the last
        ' entry reached.
        If y < 12 Then
            'determina data de inicio anoaquisito
            If SoOutSit Then
                DataAqs = vAjust(i).Data
            Else
                DataAqs = vAjust(i - 1).Data
                If vAjust(i).NrGeral <> 0 Then DataAqs = vAjust(i).Data
                DataAqs = DateAdd6("d", 1, DataAqs)
            End If

            'determina data de fim ano aquisitivo
            DataAqsFim = DateAdd6("m", 1, DataAqs)
            DataAqsFim = DateAdd6("d", -1, DataAqsFim)

            'determina periodo aquisitivo, mes a mes
            '***************************************
            DataConv = DataAqs
            x = 0
            ' The remaining 12 - y slots are counted day by day without checking absences. A
            ' month-long slot spans 28 to 31 days, which reaches the 15-day mark, so each one adds
            ' to y. For example, y = 9 leads to three more slots.
            For z = 1 To 12 - y
                While True
                    x = x + 1
                    If DataConv = CStr(DataAqsFim) Then
                        Exit While
                    End If
                    DataConv = DateAdd6("d", 1, DataConv)
                End While
                If x >= 15 Then
                    y = y + 1
                End If
                x = 0
                ' The loop exits before advancing, so pDataFimPA receives the 12th slot's end
                ' date.
                If y = 12 Then
                    Exit For
                End If

                'determina data de inicio anoaquisito
                DataAqs = DateAdd6("d", 1, DataAqsFim)
                DataAqsFim = DateAdd6("m", 1, DataAqs)
                DataAqsFim = DateAdd6("d", -1, DataAqsFim)

                DataConv = DataAqs
            Next

            pDataFimPA = DataAqsFim
        End If


FINALIZA_CR_f77DeterFimPerAqs:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Text = ""

        Exit Function

ERRO_CR_f77DeterFimPerAqs:
        ' The error is reported, -1 is returned, and control resumes at cleanup.
        msgErro = oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Determina Fim de Período Aquisitivo")
        CR_f77DeterFimPerAqs = -1
        Resume FINALIZA_CR_f77DeterFimPerAqs
        Resume

    End Function

    ''' <summary>
    ''' Returns True when the person has an absence of type pTipoAfastamento that started on or
    ''' before pData and either returns on or after pData or has no return date. Returns False
    ''' otherwise and on error.
    ''' </summary>
    Function CR_fSePessTemAfastEstabInf(ByVal pCodPessoa As Integer, ByVal pTipoAfastamento As String, ByVal pData As String) As Boolean
        Dim sSql As String = ""
        Dim rs As ADODB.Recordset
        Dim msgErro As Short

        On Error GoTo ERRO_CR_fSePessTemAfastEstabInf

        CR_fSePessTemAfastEstabInf = False

        'pesquisa afastamento do tipo informado vigente na data
        sSql = "SELECT * FROM HIST_AFASTAMENTO WHERE"
        sSql = sSql & " hafCodPessoa=" & pCodPessoa
        sSql = sSql & " AND hafDataInicioAfast <= " & oLib.CR_FormatData(pData, CR77LibLogin.ZENTATRA.BDClasse)
        ' Doubling single quotes keeps a quote inside the type code from ending the SQL string
        ' literal.
        sSql = sSql & " AND hafTipoAfastamento = '" & VB.Replace(pTipoAfastamento, "'", "''") & "'"
        sSql = sSql & " AND (hafDataRetorno >=" & oLib.CR_FormatData(pData, CR77LibLogin.ZENTATRA.BDClasse)
        sSql = sSql & " OR hafDataRetorno is Null)"
        sSql = sSql & " ORDER BY hafDataInicioAfast DESC"
        rs = CR77LibLogin.ZENTATRA.BDConexao.Execute(sSql, , 0)

        ' Any matching row is enough, so the ORDER BY does not affect the result.
        If Not rs.EOF Then
            CR_fSePessTemAfastEstabInf = True
        End If

FINALIZAR_CR_fSePessTemAfastEstabInf:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        sSql = ""

        Exit Function

ERRO_CR_fSePessTemAfastEstabInf:
        msgErro = oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Verifica Afastamento/Estabilidade")
        CR_fSePessTemAfastEstabInf = False
        Resume FINALIZAR_CR_fSePessTemAfastEstabInf

    End Function

End Class
