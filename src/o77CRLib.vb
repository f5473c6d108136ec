' Reads and writes payroll and eSocial records by building SQL text from the arguments and running
' it on CR77LibLogin.HSIS.BDConexao. Text arguments are embedded with their single quotes doubled,
' and date arguments are passed through the CR77Lib.oLib date helpers together with a database
' class. Each method sends errors to its own label, which jumps to a shared exit label that
' releases the recordset. A failure therefore ends in a fixed fallback result instead of an
' exception: False, empty text, 0 or -1, depending on the method. No method changes state another
' method reads, so they can be called in any order. The largest routine asks the user for
' confirmation, then rebuilds the GPRS totals from GPS_VALORES.
Imports ADODB

Partial Friend Class o77CRLib
    Private mvarCn As ADODB.Connection 'local copy
    Private mvarEsquema As String = ""
    Private mvarNroModulo As Short
    Private mvarNroEstacoes As Short
    Private mvarNroWSAtual As Short
    Private mvarNrolicenca As Integer
    Private mvarCodEmpresa As String = ""
    Private mvarCodEmpTab As String = ""
    Private mvarEmpNome As String = ""
    Private mvarUsrNome As String = ""
    Private mvarUsrNivel As Short
    Private mvarTipoBanco As Short
    Private mvarNomePessoa As String = ""
    Private mvarNomeUsuario As String = ""
    Private mvarNroMatricula As Integer
    Private mvarTipoPessoa As String = ""
    Private mvarClasseRef As String = ""
    Private mvarDirSistema As String = ""
    Private mvarTipoRestricao As Short
    Private mvarValorPassagem As Double
    Private mvarCustomID As String = ""
    Private mvarInclusao As Short
    Private mvarAprovAdmissao As Short
    Private mvarVerExisteCtrlGerEvt As Boolean
    Private mvarTabExisteCtrlGerEvt As Boolean

    'Sistema de Folha de Pagamento.
    Function CR_f77GetVlrRubFF(pCodPessoa As Integer, pCompet As Integer, pTipoFolha As String, pTipoFolhaSecund As String, pDtInicVigencia As String, pCaracFolha As Short, pCodRub As Short, ByRef rValor As Double) As Boolean

        ' Looks up one rubric value on a person's financial record by exact competence, payroll
        ' type, secondary type, validity start date, characteristic and rubric code. Returns True
        ' when the query ran, whether or not a row matched; on failure a critical message is shown
        ' and False is returned.
        On Error GoTo CR_f77GetVlrRubFF_Error

        Dim rst As ADODB.Recordset
        Dim mSQL As String
        Dim mRet As Boolean

        mSQL = "SELECT finValorMonetario"
        mRet = False
        ' rValor is reset before the query runs, so after no match or an error the caller gets 0
        ' and never a value left over from an earlier call.
        rValor = 0

        mSQL = mSQL & " FROM FICHAFINANC_DETALHE"
        mSQL = mSQL & " WHERE fihCodPessoa=" & pCodPessoa
        mSQL = mSQL & " AND fihDataCompet=" & pCompet
        mSQL = mSQL & " AND finTipoFolha = '" & Replace(pTipoFolha, "'", "''") & "'"
        mSQL = mSQL & " AND finTipoFolhaSecund = '" & Replace(pTipoFolhaSecund, "'", "''") & "'"
        ' This date is formatted using mvarTipoBanco, the value held by this instance.
        mSQL = mSQL & " AND finDtInicVigencia = " & CR77Lib.oLib.CR_FormatData(pDtInicVigencia, mvarTipoBanco)
        mSQL = mSQL & " AND finCaracFolha = " & pCaracFolha
        mSQL = mSQL & " AND finCodigoRubrica=" & pCodRub

        rst = CR77LibLogin.HSIS.BDConexao.Execute(mSQL)
        If Not rst.EOF Then
            ' Only the first matching row is read; any further rows with the same key are ignored.
            rValor = CR77Lib.oLib.CR_fFormataValor(rst.Fields("finValorMonetario").Value)
        End If

        mRet = True

CR_f77GetVlrRubFF_Fim:
        ' rst is still Nothing when Execute itself failed, so this check keeps the exit path from
        ' raising a second error.
        If Not rst Is Nothing Then
            rst.Close()
        End If
        rst = Nothing
        CR_f77GetVlrRubFF = mRet
        Exit Function

CR_f77GetVlrRubFF_Error:
        Call CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, vbCritical + vbOKOnly, "Busca Valor Rubrica Ficha Financeira", 0)
        mRet = False
        Resume CR_f77GetVlrRubFF_Fim
    End Function

    Function CR_f77GetCodSuspProcesso(pCodEmpresa As String, pNroProcesso As String) As String
        ' Returns eprCodSusp for the company's process number. The result is empty text when no
        ' row matches or any error occurs, and errors are not shown to the user.
        On Error GoTo CR_f77GetCodSuspProcesso_Error

        Dim rst As ADODB.Recordset
        Dim mSQL As String
        Dim mRet As String

        mSQL = "SELECT eprCodSusp" &
               " FROM ESO_PROCESSO_ESOCIAL "
        mRet = ""

        mSQL = mSQL & " WHERE eprCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
        mSQL = mSQL & " AND  eprNrProcesso = '" & Replace(pNroProcesso, "'", "''") & "'"
        rst = CR77LibLogin.HSIS.BDConexao.Execute(mSQL)

        If Not rst.EOF Then
            ' Prefixing with an empty string turns a null column into empty text.
            mRet = "" & rst.Fields("eprCodSusp").Value
        End If

CR_f77GetCodSuspProcesso_Fim:
        If Not rst Is Nothing Then
            rst.Close()
        End If
        rst = Nothing

        CR_f77GetCodSuspProcesso = mRet
        Exit Function

CR_f77GetCodSuspProcesso_Error:
        mRet = ""
        Resume CR_f77GetCodSuspProcesso_Fim
    End Function

    Function CR_f77GetTpProcesso(pCodEmpresa As String, pNroProcesso As String) As Short
        ' Returns eprTpProcesso for the company's process number as a Short, or 0 when there is no
        ' row or on any error, with nothing shown to the user.
        On Error GoTo CR_f77GetTpProcesso_Error

        Dim rst As ADODB.Recordset
        Dim mSQL As String
        Dim mRet As Short

        mSQL = "SELECT * FROM ESO_PROCESSO_ESOCIAL "
        mRet = 0

        mSQL = mSQL & " WHERE eprCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
        mSQL = mSQL & " AND  eprNrProcesso = '" & Replace(pNroProcesso, "'", "''") & "'"
        rst = CR77LibLogin.HSIS.BDConexao.Execute(mSQL)

        If Not rst.EOF Then
            ' The value is joined to the text "0" and then converted to Short. A stored 2 gives
            ' "02" and so 2, and a null gives "0" and so 0. Non-numeric text or a value too large
            ' for a Short raises an error, which returns 0.
            mRet = 0 & rst.Fields("eprTpProcesso").Value
        End If

CR_f77GetTpProcesso_Fim:
        If Not rst Is Nothing Then
            rst.Close()
        End If
        rst = Nothing

        CR_f77GetTpProcesso = mRet
        Exit Function

CR_f77GetTpProcesso_Error:
        mRet = 0
        Resume CR_f77GetTpProcesso_Fim
    End Function

    Function CR_f77GetNroVinculos(pCodEmpresa As String, pgTipoAmbAtualeSocial As Integer, ByRef pNroVinculos As Integer) As Boolean
        ' Counts the registrations (matricula) in ESO_CAD_TRABALHADOR for the company and eSocial
        ' environment that have a return receipt and whose most recent record has Exportado set
        ' and different from "E". The count comes back in pNroVinculos. The function returns False
        ' only on error, and pNroVinculos then stays 0.
        On Error GoTo CR_f77GetNroVinculos_Error

        Dim rst As ADODB.Recordset
        Dim mSQL As String
        Dim mNroVinculos As Integer = 0
        ' Holds the last matricula seen, so each group of rows is judged only once.
        Dim mMatriculaAntes As Integer = 0

        Dim mRet As Boolean
        mRet = True

        pNroVinculos = 0

        mSQL = "SELECT matricula, Exportado from ESO_CAD_TRABALHADOR"

        mSQL = mSQL & " WHERE codempresa='" & Replace(pCodEmpresa, "'", "''") & "'"
        mSQL = mSQL & " AND tpAmb = " & pgTipoAmbAtualeSocial

        ' Oracle stores an empty string as NULL, so there the IS NULL test already rejects empty
        ' receipts. Other databases also need the explicit <> '' test. Both branches close the
        ' parenthesis opened here.
        mSQL = mSQL & " AND (not nrReciboRetorno is null "

        If Not CR77LibLogin.HSIS.BDClasse = HConst.ConstBaseOracle Then
            mSQL += " and nrReciboRetorno <> '')"
        Else
            mSQL += ")"
        End If

        ' Sorting by matricula, then newest DataGeracao and HoraGeracao first, puts each
        ' registration's latest record at the head of its group, and the loop relies on this.
        mSQL = mSQL & " ORDER BY matricula, DataGeracao DESC, HoraGeracao DESC"

        rst = CR77LibLogin.HSIS.BDConexao.Execute(mSQL)
        If Not rst.EOF Then

            Do While Not rst.EOF
                ' Only the first row of each matricula group is examined; the rest of the group is
                ' skipped. Example: for 10, a newest row with "E" and an older row with "S" add
                ' nothing, while for 11, a newest "S" and an older "E" add one.
                If Not (rst.Fields("matricula").Value = mMatriculaAntes) Then
                    ' A null Exportado is not counted, but the matricula is still recorded as
                    ' seen, so its older rows cannot be counted instead.
                    If Not IsDBNull(rst.Fields("Exportado").Value) Then
                        If Not rst.Fields("Exportado").Value = "E" Then
                            mNroVinculos = mNroVinculos + 1
                        End If
                    End If

                    mMatriculaAntes = rst.Fields("matricula").Value
                End If

                rst.MoveNext()
            Loop
        End If

        pNroVinculos = mNroVinculos

CR_f77GetNroVinculos_Fim:
        If Not rst Is Nothing Then
            rst.Close()
        End If
        rst = Nothing

        CR_f77GetNroVinculos = mRet
        Exit Function

CR_f77GetNroVinculos_Error:
        mRet = False
        Resume CR_f77GetNroVinculos_Fim
    End Function

    Public Property CR_Cnx() As ADODB.Connection
        Get
            ' Returns the connection object stored by the setter; the setter keeps whatever
            ' reference it is given.
            CR_Cnx = mvarCn
        End Get
        Set(ByVal vData As ADODB.Connection)
            mvarCn = vData
        End Set
    End Property

    ''' <summary>
    ''' These write-only properties just store the value in their field; they have no getter.
    ''' </summary>
    Public WriteOnly Property CR_AprovAdmissao() As Short
        Set(ByVal vData As Short)
            mvarAprovAdmissao = vData
        End Set
    End Property

    Public WriteOnly Property CR_CustomID() As String
        Set(ByVal vData As String)
            mvarCustomID = vData
        End Set
    End Property

    Public WriteOnly Property CR_DirSistema() As String
        Set(ByVal vData As String)
            mvarDirSistema = vData
        End Set
    End Property

    Public WriteOnly Property CR_DBEsquema() As String
        Set(ByVal vData As String)
            mvarEsquema = vData
        End Set
    End Property

    Public WriteOnly Property CR_CodEmpTabela() As String
        Set(ByVal vData As String)
            mvarCodEmpTab = vData
        End Set
    End Property

    Public Property CR_CodEmpresa() As String
        Get
            ' Unlike the write-only settings above, the company code can also be read back.
            CR_CodEmpresa = mvarCodEmpresa
        End Get
        Set(ByVal vData As String)
            mvarCodEmpresa = vData
        End Set
    End Property

    Function CR_f760047(pCodPessoa As Integer, p1 As String, p2 As String, P3 As Integer) As Short
        ' Sums the days, both ends included, during which the person's leave records in
        ' HIST_AFASTAMENTO overlap the period from p1 to p2. When P3 is 1, only leave types with
        ' tafAfetaFerias 1 or 3 count. Returns 0 when nothing overlaps. On error a critical
        ' message is shown and the 0 set at the start is returned.
        On Error GoTo CR_f760047_Error

        Dim rst As ADODB.Recordset
        Dim mSQL As String
        Dim mResp As Short
        Dim mDias As Single = 0
        Dim mDataIni As String
        Dim mDataFim As String

        mSQL = "SELECT hafDataInicioAfast, hafDataRetorno"
        CR_f760047 = 0

        mSQL = mSQL & " FROM HIST_AFASTAMENTO"
        If CShort(P3) = 1 Then
            mSQL = mSQL & " ,TIPO_AFASTAMENTO"
            mSQL = mSQL & " WHERE hafTipoAfastamento=tafTipoAfastamento"
            mSQL = mSQL & " AND (tafAfetaFerias=1 OR tafAfetaFerias=3)"
            mSQL = mSQL & " AND hafCodPessoa=" & pCodPessoa
        Else
            mSQL = mSQL & " WHERE hafCodPessoa=" & pCodPessoa
        End If
        ' Together, these conditions select every record that overlaps the period: it starts on or
        ' before p2, and either has no return date or returns on or after p1.
        mSQL = mSQL & " AND hafDataInicioAfast <= " & CR77Lib.oLib.CR_FormatData(p2, CR77LibLogin.HSIS.BDClasse)
        mSQL = mSQL & " AND (hafDataRetorno is Null or hafDataRetorno >=" & CR77Lib.oLib.CR_FormatData(p1, CR77LibLogin.HSIS.BDClasse) & ")"
        mSQL = mSQL & " ORDER BY hafDataInicioAfast ASC"

        rst = CR77LibLogin.HSIS.BDConexao.Execute(mSQL)
        If rst.EOF Then
            CR_f760047 = 0
        Else
            Do While Not rst.EOF
                ' DateDiff6 with "d" gives the second date minus the first, in days. A negative
                ' result here means the leave began before p1, so its start is clipped to p1.
                If VBLibrary.VB6VariantMethods.DateDiff6("d", CDate(p1), rst.Fields("hafDataInicioAfast").Value, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) < 0 Then
                    mDataIni = p1
                Else
                    mDataIni = rst.Fields("hafDataInicioAfast").Value
                End If

                ' A leave without a return date is treated as running until p2.
                If IsDBNull(rst.Fields("hafDataRetorno").Value) Then
                    mDataFim = p2
                Else
                    ' A negative difference means the return date is after p2, so the end is
                    ' clipped to p2.
                    If VBLibrary.VB6VariantMethods.DateDiff6("d", rst.Fields("hafDataRetorno").Value, CDate(p2), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) < 0 Then
                        mDataFim = p2
                    Else
                        mDataFim = rst.Fields("hafDataRetorno").Value
                    End If
                End If

                ' Adding 1 counts both ends of the range. Example: with the period 1 Jan to 31
                ' Jan, a leave from 20 Dec to 10 Jan clips to 1 Jan to 10 Jan, giving 9+1 = 10
                ' days. A second leave starting 25 Jan with no return adds 6+1 = 7, for a total of
                ' 17. Each record is added on its own.
                mDias += VBLibrary.VB6VariantMethods.DateDiff6("d", CDate(mDataIni), CDate(mDataFim), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                rst.MoveNext()
            Loop
            ' CShort raises an error when the total does not fit in a Short; the handler then
            ' leaves the result at 0.
            CR_f760047 = CShort(mDias)
        End If

CR_f760047_Fim:
        If Not rst Is Nothing Then
            rst.Close()
        End If
        rst = Nothing
        Exit Function

CR_f760047_Error:
        mResp = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, vbCritical + vbOKOnly, "DiasAfastados", 0)
        Resume CR_f760047_Fim
    End Function

    Function CR_f76AtualizaValoresGPS(pCodEmpresa As String, pCompetIni As Integer, pCompetFim As Integer, pCompet13S As Integer) As Boolean
        ' Rebuilds the totals in GPRS from GPS_VALORES for the given competences. An empty
        ' pCodEmpresa works on every company. If GPRS already holds rows with a nonzero
        ' grpCompetRet, the user may cancel, which returns False. Otherwise the totals are zeroed,
        ' recomputed per company and GPS code, and written back. Returns True on success; errors
        ' go to CR_TrataErros and return False.
        Dim mSQL As String = ""
        Dim mResp As Short
        Dim mValorRet As Double
        Dim mVlrPgCoop As Double
        Dim mVlrFatTom As Double
        Dim mValor1 As Double
        Dim mMsg As String = ""
        Dim rst As ADODB.Recordset

        On Error GoTo CR_f76AtualizaValoresGPS_Error

        ' A nonzero grpCompetRet triggers the warning below. The final updates write a nonzero
        ' grpCompetRet whenever pCompetIni or pCompet13S is nonzero, so those rows meet this test
        ' on the next call.
        mSQL = "SELECT * FROM GPRS"
        If Trim(pCodEmpresa) <> "" Then
            mSQL = mSQL & " WHERE grpCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
            mSQL = mSQL & " AND grpCompetRet Is Not Null AND grpCompetRet <> 0"
        Else
            mSQL = mSQL & " WHERE grpCompetRet Is Not Null AND grpCompetRet <> 0"
        End If

        rst = CR77LibLogin.HSIS.BDConexao.Execute(mSQL)
        If Not rst.EOF Then
            mMsg = "Há algum processo (Emissão GPS, Geração SEFIP, Resumo Empresa, Resumo GPS) em andamento"
            If Trim(pCodEmpresa) <> "" Then
                mMsg = mMsg & " para a empresa selecionada!"
            Else
                mMsg = mMsg & " para a empresa selecionada ou outra empresa da base!"
            End If
            mMsg = mMsg & " Certifique-se de que não haja nenhum outro processo em execução antes de prosseguir."
            mMsg = mMsg & " Cancela execução para verificação?"
            ' Yes cancels with False before anything is written. No continues, and the reset below
            ' then clears grpCompetRet on the affected rows.
            If VBLibrary.VB6Methods.MsgBox6(mMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Confirmação") = MsgBoxResult.Yes Then
                CR_f76AtualizaValoresGPS = False
                GoTo CR_f76AtualizaValoresGPS_Fim
            End If
        End If
        ' The check recordset is closed here so rst can be reused for the totals query; the cancel
        ' path leaves it for the exit label instead.
        rst.Close()
        rst = Nothing

        ' Running the reset first leaves zeros, not old values, on GPRS rows that have no matching
        ' GPS_VALORES group. Each statement is executed separately, so an error later on leaves
        ' the rows already reset or updated as they are.
        mSQL = "UPDATE GPRS SET "
        mSQL = mSQL & "grpValorRet = 0,"
        mSQL = mSQL & "grpVlrPgCoop = 0,"
        mSQL = mSQL & "grpVlrFatTom = 0,"
        mSQL = mSQL & "grpCompetRet = 0,"
        mSQL = mSQL & "grpValor1 = 0"
        If Trim(pCodEmpresa) <> "" Then
            mSQL = mSQL & " WHERE grpCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
        End If
        CR77LibLogin.HSIS.BDConexao.Execute(mSQL)

        mSQL = "SELECT gpsCodEmpresa, gpsCodGPS, "
        mSQL = mSQL & " sum(gpsValorRet) AS ValorRet,"
        mSQL = mSQL & " sum(gpsVlrPgCoop) AS VlrPgCoop, "
        mSQL = mSQL & " sum(gpsVlrFatTom) AS VlrFatTom,"
        mSQL = mSQL & " sum(gpsValor1) AS Valor1"
        mSQL = mSQL & " FROM GPS_VALORES"
        ' With pCompetFim 0, the filter matches whichever of pCompetIni and pCompet13S are
        ' nonzero. Otherwise it matches the range pCompetIni to pCompetFim, plus pCompet13S when
        ' nonzero. Example: 5, 7, 13 gives WHERE ((gpsCompet >= 5 AND gpsCompet <= 7) OR gpsCompet
        ' = 13), and 5, 0, 0 gives WHERE (gpsCompet = 5).
        If pCompetFim = 0 Then
            If pCompetIni <> 0 Then
                mSQL = mSQL & " WHERE (gpsCompet = " & pCompetIni
                If pCompet13S <> 0 Then
                    mSQL = mSQL & " OR gpsCompet = " & pCompet13S
                End If
                mSQL = mSQL & ")"
            Else
                If pCompet13S <> 0 Then
                    mSQL = mSQL & " WHERE gpsCompet = " & pCompet13S
                End If
            End If
        Else
            If pCompet13S <> 0 Then
                mSQL = mSQL & " WHERE ((gpsCompet >= " & pCompetIni
                mSQL = mSQL & " AND gpsCompet <= " & pCompetFim & ")"
                mSQL = mSQL & " OR gpsCompet = " & pCompet13S & ")"
            Else
                mSQL = mSQL & " WHERE (gpsCompet >= " & pCompetIni
                mSQL = mSQL & " AND gpsCompet <= " & pCompetFim & ")"
            End If
        End If
        ' If all three competences are 0, no WHERE has been written. In that case the company
        ' filter starts the WHERE itself instead of adding an AND.
        If Trim(pCodEmpresa) <> "" Then
            mSQL = mSQL & If(InStr(mSQL, " WHERE ") > 0, " AND", " WHERE") & " gpsCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
        End If
        mSQL = mSQL & " GROUP BY gpsCodEmpresa, gpsCodGPS"
        mSQL = mSQL & " ORDER BY gpsCodEmpresa, gpsCodGPS"

        rst = CR77LibLogin.HSIS.BDConexao.Execute(mSQL)
        If Not rst.EOF Then
            Do While Not rst.EOF
                ' SUM yields null when a group has no non-null values, so each total falls back to
                ' 0.
                If Not IsDBNull(rst.Fields("ValorRet").Value) Then
                    mValorRet = CR77Lib.oLib.CR_fFormataValor(rst.Fields("ValorRet").Value)
                Else
                    mValorRet = 0
                End If
                If Not IsDBNull(rst.Fields("VlrPgCoop").Value) Then
                    mVlrPgCoop = CR77Lib.oLib.CR_fFormataValor(rst.Fields("VlrPgCoop").Value)
                Else
                    mVlrPgCoop = 0
                End If
                If Not IsDBNull(rst.Fields("VlrFatTom").Value) Then
                    mVlrFatTom = CR77Lib.oLib.CR_fFormataValor(rst.Fields("VlrFatTom").Value)
                Else
                    mVlrFatTom = 0
                End If
                If Not IsDBNull(rst.Fields("Valor1").Value) Then
                    mValor1 = CR77Lib.oLib.CR_fFormataValor(rst.Fields("Valor1").Value)
                Else
                    mValor1 = 0
                End If

                mSQL = "UPDATE GPRS SET "
                ' Each total is turned to text with CStr and passed through CR_DesformatVlr before
                ' it is placed in the SQL.
                mSQL = mSQL & "grpValorRet = " & CR77Lib.oLib.CR_DesformatVlr(CStr(mValorRet)) & ","
                mSQL = mSQL & "grpVlrPgCoop = " & CR77Lib.oLib.CR_DesformatVlr(CStr(mVlrPgCoop)) & ","
                mSQL = mSQL & "grpVlrFatTom = " & CR77Lib.oLib.CR_DesformatVlr(CStr(mVlrFatTom)) & ","
                mSQL = mSQL & "grpValor1 = " & CR77Lib.oLib.CR_DesformatVlr(CStr(mValor1)) & ","
                ' grpCompetRet receives pCompetIni, or pCompet13S when pCompetIni is 0; when both
                ' are 0 it stays 0.
                If pCompetIni <> 0 Then
                    mSQL = mSQL & "grpCompetRet = " & pCompetIni
                Else
                    mSQL = mSQL & "grpCompetRet = " & pCompet13S
                End If
                mSQL = mSQL & " WHERE "
                ' The company and GPS code come from the grouped row, so each update targets the
                ' GPRS row for that group. A group without a GPRS row updates nothing and raises
                ' no error.
                mSQL = mSQL & (" grpCodEmpresa ='" & rst.Fields("gpsCodEmpresa").Value & "'")
                mSQL = mSQL & (" AND grpCodGRPS = " & rst.Fields("gpsCodGPS").Value)

                CR77LibLogin.HSIS.BDConexao.Execute(mSQL)
                rst.MoveNext()
            Loop
        End If

        CR_f76AtualizaValoresGPS = True

CR_f76AtualizaValoresGPS_Fim:
        If Not rst Is Nothing Then
            rst.Close()
        End If
        rst = Nothing
        Exit Function

CR_f76AtualizaValoresGPS_Error:
        mResp = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Atualiza Valores GPS")
        CR_f76AtualizaValoresGPS = False
        Resume CR_f76AtualizaValoresGPS_Fim
    End Function

    Function CR_f77GravaHistSalarialDocumentos(pCodPessoa As Integer, pDataAlteracao As String, pCodMotivo As String, pNroDoc As String, pTipoDoc As String, pDataDoc As String, pObservacaoDoc As String) As Short
        ' Stores the document number, type, date and observation on the salary history row
        ' identified by person, change date and motive code. Returns 0 once the update has run,
        ' even if no row matched, and -1 on any error.
        Dim rst As ADODB.Recordset

        On Error GoTo CR_f77GravaHistSalarialDocumentos_Error

        Dim mSQL As String

        mSQL = "UPDATE RGL_HISTORICO_SALARIAL SET "
        mSQL = mSQL & " NroDocumento = '" & Replace(pNroDoc, "'", "''") & "'"
        mSQL = mSQL & " ,TipoDocumento = '" & Replace(pTipoDoc, "'", "''") & "'"
        mSQL = mSQL & " ,DataDocumento = " & CR77Lib.oLib.CR_fFormatData(pDataDoc, CR77LibLogin.HSIS.BDClasse)
        mSQL = mSQL & " , ObservacaoDocumento = '" & Replace(pObservacaoDoc, "'", "''") & "'"
        mSQL = mSQL & " WHERE "
        mSQL = mSQL & " CodPessoa = " & pCodPessoa
        mSQL = mSQL & " AND DataAlteracao = " & CR77Lib.oLib.CR_fFormatData(pDataAlteracao, CR77LibLogin.HSIS.BDClasse)
        mSQL = mSQL & " AND CodMotivo = '" & Replace(pCodMotivo, "'", "''") & "'"

        CR77LibLogin.HSIS.BDConexao.Execute(mSQL)

        CR_f77GravaHistSalarialDocumentos = 0

CR_f77GravaHistSalarialDocumentos_Fim:
        If Not rst Is Nothing Then
            rst.Close()
        End If
        rst = Nothing
        Exit Function

CR_f77GravaHistSalarialDocumentos_Error:
        CR_f77GravaHistSalarialDocumentos = -1
        Resume CR_f77GravaHistSalarialDocumentos_Fim
    End Function

    Function CR_f77HistSalGravaDataAltOriginal(pCodPessoa As Integer, pDataAlteracao As String, pCodMotivo As String, pDataAltOriginal As String) As Short
        ' Writes DataAltOriginal on the salary history row with the same person, change date and
        ' motive key. Returns 0 once the update has run and -1 on error.
        On Error GoTo CR_f77HistSalGravaDataAltOriginal_Error

        Dim rst As ADODB.Recordset
        Dim mSQL As String

        mSQL = "UPDATE RGL_HISTORICO_SALARIAL SET "
        mSQL = mSQL & " DataAltOriginal = " & CR77Lib.oLib.CR_fFormatData(pDataAltOriginal, CR77LibLogin.HSIS.BDClasse)
        mSQL = mSQL & " WHERE "
        mSQL = mSQL & " CodPessoa = " & pCodPessoa
        mSQL = mSQL & " AND DataAlteracao = " & CR77Lib.oLib.CR_fFormatData(pDataAlteracao, CR77LibLogin.HSIS.BDClasse)
        mSQL = mSQL & " AND CodMotivo = '" & Replace(pCodMotivo, "'", "''") & "'"

        CR77LibLogin.HSIS.BDConexao.Execute(mSQL)

        CR_f77HistSalGravaDataAltOriginal = 0

CR_f77HistSalGravaDataAltOriginal_Fim:
        rst = Nothing
        Exit Function

CR_f77HistSalGravaDataAltOriginal_Error:
        CR_f77HistSalGravaDataAltOriginal = -1
        Resume CR_f77HistSalGravaDataAltOriginal_Fim
    End Function

    Function CR_f77BuscaHistSalarialDocumentos(pCodPessoa As Integer, pDataAlteracao As String, pCodMotivo As String, ByRef pNroDoc As String, ByRef pTipoDoc As String, ByRef pDataDoc As String, ByRef pObservacaoDoc As String) As Short
        ' Reads the four document fields of the salary history row into the ByRef arguments. When
        ' no row matches, the arguments keep what the caller passed in and the result is still 0;
        ' -1 means an error occurred.
        On Error GoTo CR_f77BuscaHistSalarialDocumentos_Error

        Dim rst As ADODB.Recordset
        Dim mSQL As String

        mSQL = "SELECT NroDocumento, TipoDocumento, DataDocumento, ObservacaoDocumento"
        mSQL = mSQL & " FROM RGL_HISTORICO_SALARIAL "
        mSQL = mSQL & " WHERE "
        mSQL = mSQL & " CodPessoa = " & pCodPessoa
        mSQL = mSQL & " AND DataAlteracao = " & CR77Lib.oLib.CR_fFormatData(pDataAlteracao, CR77LibLogin.HSIS.BDClasse)
        mSQL = mSQL & " AND CodMotivo = '" & Replace(pCodMotivo, "'", "''") & "'"

        rst = CR77LibLogin.HSIS.BDConexao.Execute(mSQL)
        If Not rst.EOF Then
            ' The "" & prefix turns null columns into empty text; DataDocumento comes back as the
            ' text form of the stored value.
            pNroDoc = "" & rst.Fields("NroDocumento").Value
            pTipoDoc = "" & rst.Fields("TipoDocumento").Value
            pDataDoc = "" & rst.Fields("DataDocumento").Value
            pObservacaoDoc = "" & rst.Fields("ObservacaoDocumento").Value
        End If

        CR_f77BuscaHistSalarialDocumentos = 0

CR_f77BuscaHistSalarialDocumentos_Fim:
        If Not rst Is Nothing Then
            rst.Close()
        End If
        rst = Nothing
        Exit Function

CR_f77BuscaHistSalarialDocumentos_Error:
        CR_f77BuscaHistSalarialDocumentos = -1
        Resume CR_f77BuscaHistSalarialDocumentos_Fim
    End Function

    Function CR_f77HistSalBuscaDataAltOriginal(pCodPessoa As Integer, pDataAlteracao As String, pCodMotivo As String, ByRef pDataAltOriginal As String) As Short
        ' Reads DataAltOriginal for the salary history row, using the same 0 and -1 results as the
        ' methods above. pDataAltOriginal is left unchanged when no row matches.
        On Error GoTo CR_f77HistSalBuscaDataAltOriginal_Error

        Dim rst As ADODB.Recordset
        Dim mSQL As String

        mSQL = "SELECT DataAltOriginal"
        mSQL = mSQL & " FROM RGL_HISTORICO_SALARIAL "
        mSQL = mSQL & " WHERE "
        mSQL = mSQL & " CodPessoa = " & pCodPessoa
        mSQL = mSQL & " AND DataAlteracao = " & CR77Lib.oLib.CR_fFormatData(pDataAlteracao, CR77LibLogin.HSIS.BDClasse)
        mSQL = mSQL & " AND CodMotivo = '" & Replace(pCodMotivo, "'", "''") & "'"

        rst = CR77LibLogin.HSIS.BDConexao.Execute(mSQL)
        If Not rst.EOF Then
            pDataAltOriginal = "" & rst.Fields("DataAltOriginal").Value
        End If

        CR_f77HistSalBuscaDataAltOriginal = 0

CR_f77HistSalBuscaDataAltOriginal_Fim:
        If Not rst Is Nothing Then
            rst.Close()
        End If
        rst = Nothing
        Exit Function

CR_f77HistSalBuscaDataAltOriginal_Error:
        CR_f77HistSalBuscaDataAltOriginal = -1
        Resume CR_f77HistSalBuscaDataAltOriginal_Fim
    End Function

End Class
