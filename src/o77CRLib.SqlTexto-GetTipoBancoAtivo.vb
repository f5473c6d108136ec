' Lookup helpers that each build one SQL statement, run it on the shared connection
' CR77LibLogin.HSIS.BDConexao and turn the first returned row, if any, into a single value. Every
' text argument goes through CR_fSqlTexto before it is placed inside a quoted literal. Most
' methods set a fallback result first, then execute, then test EOF, and finish at a Fim label that
' closes and releases the recordset. Their error handlers set a fallback, sometimes report through
' CR77Lib.oErr.CR_ExibeErros, and Resume Fim so that cleanup still runs. Three methods read, check
' and write the cadCodRAIS code of TPEQUIP rows.
Imports System.Math
Imports PontoImpAFD.CR77Lib
Imports PontoImpAFD.CR77Const
Imports PontoImpAFD.CR77Shared

Partial Friend Class o77CRLib

    ''' <summary>
    ''' Doubles every single quote so the value stays inside the surrounding '...' literal, e.g. a'b
    ''' becomes a''b; callers add the outer quotes themselves.
    ''' </summary>
    Private Function CR_fSqlTexto(ByVal pValor As String) As String

        CR_fSqlTexto = Microsoft.VisualBasic.Strings.Replace(pValor, "'", "''")

    End Function

    ''' <summary>
    ''' pTpInf chooses which column to return, and only 1 (CHSemanal) is mapped, so any other value
    ''' yields 0 even when the group exists. A missing group, a null CHSemanal and an error also
    ''' yield 0, so callers cannot tell these apart from a real zero.
    ''' </summary>
    Public Function CR_f76GetInfGrupoHorario(ByVal pEmp As String, ByVal pCodGrpHor As String, ByVal pTpInf As Short) As Double

        On Error GoTo Erro_GetInfGrupoHorario

        Dim SQL As String
        Dim rs As ADODB.Recordset

        SQL = "SELECT * FROM RGL_GRUPO_HORARIO WHERE CodEmpresa='" & CR_fSqlTexto(pEmp) & "'"

        ' Set before Execute so every path that never reaches an assignment below still returns 0.
        CR_f76GetInfGrupoHorario = 0#

        SQL = SQL & " AND CodGrupo='" & CR_fSqlTexto(pCodGrpHor) & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(SQL, , 0)

        If Not rs.EOF Then

            If pTpInf = 1 Then
                If Not IsDBNull(rs.Fields("CHSemanal").Value) Then
                    CR_f76GetInfGrupoHorario = rs.Fields("CHSemanal").Value
                Else
                    CR_f76GetInfGrupoHorario = 0#
                End If

            End If

        End If

Fim:
        ' Reached by normal flow and by Resume Fim; if Execute raised, rs is still Nothing and
        ' Close is skipped.
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro_GetInfGrupoHorario:

        ' Reports the error to the user, then falls back to the same 0 as a missing group.
        Call CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Informações Grupo Horário", 0)

        CR_f76GetInfGrupoHorario = 0#
        Resume Fim

    End Function

    ''' <summary>
    ''' Returns the trimmed Denominacao of the cargo with exactly this company code, or "" when no
    ''' row matches.
    ''' </summary>
    Public Function CR_f76GetNomeCargo(ByVal pEmp As String, ByVal pCodcargo As String) As String

        On Error GoTo Erro_GetNomeCargo

        Dim SQL As String
        Dim rs As ADODB.Recordset

        SQL = "SELECT Denominacao FROM CES_CARGO "
        CR_f76GetNomeCargo = ""

        SQL = SQL & " WHERE CodEmpresa = '" & CR_fSqlTexto(pEmp) & "' "

        SQL = SQL & " AND CodCargo ='" & CR_fSqlTexto(pCodcargo) & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(SQL, , 0)

        If Not rs.EOF Then

            ' A null Denominacao makes CStr raise, which sends control to the handler, so the
            ' cargo code is returned instead of a name.
            CR_f76GetNomeCargo = If(Trim(CStr(rs.Fields("Denominacao").Value)), "")

        End If

Fim:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro_GetNomeCargo:

        ' On failure the caller gets the code itself, so a screen can still show something in
        ' place of the name.
        CR_f76GetNomeCargo = pCodcargo
        Resume Fim

    End Function


    ''' <summary>
    ''' Unlike CR_f76GetNomeCargo, the company is resolved through EMPRESA_DESCRITOR: the cargo is
    ''' looked up under the company that pEmp's descriptor row points to in dcrCodEmpCargo, not
    ''' under pEmp directly.
    ''' </summary>
    Public Function CR_f77GetNomeCargo(ByVal pEmp As String, ByVal pCodcargo As String) As String

        On Error GoTo Erro_GetNomeCargo

        Dim SQL As String
        Dim rs As ADODB.Recordset

        SQL = "SELECT * FROM CES_CARGO, EMPRESA_DESCRITOR "
        CR_f77GetNomeCargo = ""

        SQL = SQL & " WHERE dcrCodEmpresa = '" & CR_fSqlTexto(pEmp) & "'"
        ' Join condition; without it every descriptor row would pair with every cargo having this
        ' code.
        SQL = SQL & " And dcrCodEmpCargo = CodEmpresa"
        SQL = SQL & " AND CodCargo ='" & CR_fSqlTexto(pCodcargo) & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(SQL, , 0)

        If Not rs.EOF Then

            CR_f77GetNomeCargo = If(Trim(CStr(rs.Fields("Denominacao").Value)), "")

        End If

Fim:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro_GetNomeCargo:

        CR_f77GetNomeCargo = pCodcargo
        Resume Fim

    End Function
    ''' <summary>
    ''' Returns eqiDenominacao for the company's equipment, or "" when the row is missing or any
    ''' step fails; nothing is reported.
    ''' </summary>
    Public Function CR_f76GetNomeEquipamento(ByVal pEmp As String, ByVal pCodEquipamento As String) As String

        On Error GoTo Erro_CR_f76GetNomeEquipamento

        Dim SQL As String
        Dim rs As ADODB.Recordset

        SQL = "SELECT * FROM EQUIPAMENTO"
        CR_f76GetNomeEquipamento = ""
        SQL = SQL & " WHERE eqiCodEmpresa = '" & CR_fSqlTexto(pEmp) & "'"
        SQL = SQL & " AND eqiCodEquipamento = '" & CR_fSqlTexto(pCodEquipamento) & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(SQL, , 0)

        If rs.EOF Then
            GoTo Fim
        End If

        CR_f76GetNomeEquipamento = rs.Fields("eqiDenominacao").Value

Fim:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro_CR_f76GetNomeEquipamento:

        CR_f76GetNomeEquipamento = ""

        Resume Fim

    End Function

    ''' <summary>
    ''' Follows the equipment's eqiTipoEquipamento to its TPEQUIP row and returns that type's
    ''' cadCodRAIS, or "" if either row is missing or an error occurs.
    ''' </summary>
    Public Function CR_f77GetEquipamentoEpiEpc(ByVal pEmp As String, ByVal pCodEquipamento As String) As String

        On Error GoTo Erro_CR_f77GetEquipamentoEpiEpc

        Dim SQL As String
        Dim rs As ADODB.Recordset

        SQL = "SELECT * FROM EQUIPAMENTO, TPEQUIP"
        CR_f77GetEquipamentoEpiEpc = ""
        SQL = SQL & " WHERE eqiCodEmpresa = '" & CR_fSqlTexto(pEmp) & "'"
        SQL = SQL & " AND eqiCodEquipamento = '" & CR_fSqlTexto(pCodEquipamento) & "'"
        ' Links each equipment to its type row; the other two conditions narrow the result to one
        ' equipment.
        SQL = SQL & " AND eqiTipoEquipamento = cadCodDetAssunto"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(SQL, , 0)

        If rs.EOF Then
            GoTo Fim
        End If

        CR_f77GetEquipamentoEpiEpc = rs.Fields("cadCodRAIS").Value


Fim:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro_CR_f77GetEquipamentoEpiEpc:

        CR_f77GetEquipamentoEpiEpc = ""

        Resume Fim

    End Function

    ''' <summary>
    ''' Scans every TPEQUIP row and returns True only if each one has cadCodRAIS equal to 1, 2 or 9
    ''' after trimming. An empty table returns True, and any failure returns False.
    ''' </summary>
    Public Function CR_f77VerifEquipamentoEpiEpc() As Boolean

        On Error GoTo Erro_CR_f77VerifEquipamentoEpiEpc

        Dim SQL As String
        Dim rs As ADODB.Recordset

        SQL = "SELECT * FROM TPEQUIP"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(SQL, , 0)

        ' Starts as True so that a table with no rows passes; the loop can only turn it to False.
        CR_f77VerifEquipamentoEpiEpc = True

        Do While Not rs.EOF

            ' A null code fails the check; testing it first keeps CStr from ever seeing DBNull.
            If IsDBNull(rs.Fields("cadCodRAIS").Value) Then
                CR_f77VerifEquipamentoEpiEpc = False
                Exit Do
            ElseIf Trim(CStr(rs.Fields("cadCodRAIS").Value)) <> "1" And Trim(CStr(rs.Fields("cadCodRAIS").Value)) <> "2" And Trim(CStr(rs.Fields("cadCodRAIS").Value)) <> "9" Then
                CR_f77VerifEquipamentoEpiEpc = False
                Exit Do
            End If

            rs.MoveNext()

        Loop

Fim:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro_CR_f77VerifEquipamentoEpiEpc:

        CR_f77VerifEquipamentoEpiEpc = False

        Resume Fim

    End Function


    ''' <summary>
    ''' Writes pTipoEquipamentoEpiEpc into cadCodRAIS of every TPEQUIP row whose cadCodDetAssunto
    ''' equals pTipoEquipamento. It returns True unless Execute raises, which includes the case
    ''' where no row matches.
    ''' </summary>
    Public Function CR_f77SetEquipamentoEpiEpc(ByVal pTipoEquipamento As String, ByVal pTipoEquipamentoEpiEpc As String) As Boolean

        On Error GoTo Erro_CR_f77SetEquipamentoEpiEpc

        Dim SQL As String
        Dim rs As ADODB.Recordset

        SQL = "UPDATE TPEQUIP SET "
        CR_f77SetEquipamentoEpiEpc = True
        SQL = SQL & "cadCodRAIS = '" & CR_fSqlTexto(pTipoEquipamentoEpiEpc) & "'"
        SQL = SQL & " WHERE cadCodDetAssunto = '" & CR_fSqlTexto(pTipoEquipamento) & "'"

        ' Run only for its side effect; the returned recordset is not kept.
        CR77LibLogin.HSIS.BDConexao.Execute(SQL, , ADODB.CommandTypeEnum.adCmdUnspecified)

Fim:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro_CR_f77SetEquipamentoEpiEpc:

        CR_f77SetEquipamentoEpiEpc = False

        Resume Fim

    End Function

    ''' <summary>
    ''' Builds the path of a report file from rldNomeExt. A name holding both a backslash and a
    ''' colon is used as it stands; any other name is placed under mvarDirSistema &amp; "RELATS\".
    ''' </summary>
    Public Function CR_f76GetNomeExtRel(ByVal pCodIdent As String, ByVal pCodRelat As String) As String

        On Error GoTo Erro_GetNomeExtRel

        Dim SQL As String
        Dim rs As ADODB.Recordset
        Dim mNomeExt As String

        SQL = "SELECT * FROM RELDOC_DETAL "
        ' Stays "" when no row matches, so a missing report still produces the bare RELATS folder
        ' path and not "".
        mNomeExt = ""
        CR_f76GetNomeExtRel = ""

        SQL = SQL & " WHERE rldCodIdent = '" & CR_fSqlTexto(pCodIdent) & "'"
        SQL = SQL & " AND  rldCodDetal = '" & CR_fSqlTexto(pCodRelat) & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(SQL, , 0)
        If Not rs.EOF Then
            mNomeExt = rs.Fields("rldNomeExt").Value
        End If

        ' E.g. "Rel01.rpt" has neither character and becomes mvarDirSistema & "RELATS\Rel01.rpt".
        If InStr(mNomeExt, "\") And InStr(mNomeExt, ":") Then
            CR_f76GetNomeExtRel = mNomeExt
        Else
            CR_f76GetNomeExtRel = mvarDirSistema & "RELATS\" & mNomeExt
        End If

Fim:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro_GetNomeExtRel:

        CR_f76GetNomeExtRel = ""
        Resume Fim

    End Function
    ''' <summary>
    ''' Returns the lowest rldCodDetal for the identifier, using the ascending sort and reading only
    ''' the first row, or "" when there is none or on error.
    ''' </summary>
    Public Function CR_f77GetCodRel(ByVal pCodIdent As String) As String

        On Error GoTo Erro_CR_f77GetCodRel

        Dim SQL As String
        Dim rs As ADODB.Recordset
        Dim mNomeExt As String

        SQL = "SELECT * FROM RELDOC_DETAL "
        mNomeExt = ""
        CR_f77GetCodRel = ""

        SQL = SQL & " WHERE rldCodIdent = '" & CR_fSqlTexto(pCodIdent) & "'"
        SQL = SQL & " ORDER BY  rldCodDetal ASC"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(SQL, , 0)
        If Not rs.EOF Then
            ' Prefixing "" makes the field value a String before it is returned.
            CR_f77GetCodRel = "" & rs.Fields("rldCodDetal").Value
        End If

Fim:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro_CR_f77GetCodRel:

        CR_f77GetCodRel = ""
        Resume Fim

    End Function

    ''' <summary>
    ''' Returns the trimmed group name or ""; the handler only resumes, so an error leaves the ""
    ''' set before Execute.
    ''' </summary>
    Public Function CR_f76GetNomeGrupoCursos(ByVal pCodGrupoCurso As String) As String

        On Error GoTo Erro_CR_f76GetNomeGrupoCursos

        Dim SQL As String
        Dim rs As ADODB.Recordset

        SQL = "SELECT gcfDenominacao FROM CRL_GRUPO_FE "
        CR_f76GetNomeGrupoCursos = ""

        SQL = SQL & " WHERE gcfCodGrupo = '" & CR_fSqlTexto(pCodGrupoCurso) & "' "

        rs = CR77LibLogin.HSIS.BDConexao.Execute(SQL, , 0)

        If Not rs.EOF Then

            CR_f76GetNomeGrupoCursos = If(Trim(CStr(rs.Fields("gcfDenominacao").Value)), "")

        End If

Fim:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro_CR_f76GetNomeGrupoCursos:

        Resume Fim

    End Function

    ''' <summary>
    ''' Runs under On Error Resume Next, so a failing statement is skipped and execution goes on,
    ''' with no label or separate cleanup path. No default is assigned up front, so the result comes
    ''' only from the EOF test below.
    ''' </summary>
    Public Function CR_f76GetNomeGrupoFator(ByVal pCodGrupo As String) As String

        On Error Resume Next

        Dim mstrSQL As String
        Dim mrstRegistro As ADODB.Recordset

        mstrSQL = "SELECT G.DenominacaoGrupo"
        mstrSQL = mstrSQL & " FROM CAD_GRUPO_FATOR G"
        mstrSQL = mstrSQL & " WHERE G.CodGrupoFator = '" & CR_fSqlTexto(pCodGrupo) & "'"

        mrstRegistro = CR77LibLogin.HSIS.BDConexao.Execute(mstrSQL, , 0)

        If mrstRegistro.EOF Then
            CR_f76GetNomeGrupoFator = ""
        Else
            ' Prefixing "" makes the value a String for the String result.
            CR_f76GetNomeGrupoFator = "" & mrstRegistro.Fields("DenominacaoGrupo").Value
        End If

        If Not mrstRegistro Is Nothing Then mrstRegistro.Close()
        mrstRegistro = Nothing

    End Function

    ''' <summary>
    ''' Returns Descricao of the schedule group or ""; a null Descricao is checked first and also
    ''' leaves "".
    ''' </summary>
    Public Function CR_f76GetNomeGrupoHorario(ByVal pEmp As String, ByVal pCodGrpHor As String) As String

        On Error GoTo Erro_GetNomeGrupoHorario

        Dim SQL As String
        Dim rs As ADODB.Recordset

        SQL = "SELECT * FROM RGL_GRUPO_HORARIO WHERE CodEmpresa='" & CR_fSqlTexto(pEmp) & "'"
        CR_f76GetNomeGrupoHorario = ""

        SQL = SQL & " AND CodGrupo='" & CR_fSqlTexto(pCodGrpHor) & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(SQL, , 0)

        If Not rs.EOF Then

            If Not IsDBNull(rs.Fields("Descricao").Value) Then
                CR_f76GetNomeGrupoHorario = rs.Fields("Descricao").Value
            End If

        End If


Fim:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro_GetNomeGrupoHorario:

        CR_f76GetNomeGrupoHorario = ""
        Resume Fim

    End Function


    ''' <summary>
    ''' Looks up a salary table header by company, group and table code and returns its Denominacao,
    ''' or "" when the row is missing or anything fails.
    ''' </summary>
    Public Function CR_f76GetNomeTabSal(ByVal pEmp As String, ByVal pCodGrupo As String, ByVal pCodTab As String) As String

        On Error GoTo Erro_GetNomeTabSal

        Dim SQL As String
        Dim rs As ADODB.Recordset

        SQL = "SELECT Denominacao FROM CES_TABSAL_HEADER "
        SQL = SQL & " WHERE CodEmpresa = '" & CR_fSqlTexto(pEmp) & "'"
        SQL = SQL & " AND CodGrupo = '" & CR_fSqlTexto(pCodGrupo) & "'"
        SQL = SQL & " AND CodTabela = '" & CR_fSqlTexto(pCodTab) & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(SQL, , 0)

        If rs.EOF Then
            CR_f76GetNomeTabSal = ""
        Else
            CR_f76GetNomeTabSal = rs.Fields("Denominacao").Value
        End If

Fim:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro_GetNomeTabSal:

        CR_f76GetNomeTabSal = ""
        Resume Fim

    End Function


    ''' <summary>
    ''' Same lookup as CR_f76GetNomeTabSal, but against CES_TABREF_HEADER and keyed by CodTabelaRef.
    ''' </summary>
    Public Function CR_f76GetNomeTabSalRef(ByVal pEmp As String, ByVal pCodGrupo As String, ByVal pCodTab As String) As String

        On Error GoTo Erro_GetNomeTabSalRef

        Dim SQL As String
        Dim rs As ADODB.Recordset

        SQL = "SELECT Denominacao FROM CES_TABREF_HEADER "
        SQL = SQL & " WHERE CodEmpresa = '" & CR_fSqlTexto(pEmp) & "'"
        SQL = SQL & " AND CodGrupo = '" & CR_fSqlTexto(pCodGrupo) & "'"
        SQL = SQL & " AND CodTabelaRef = '" & CR_fSqlTexto(pCodTab) & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(SQL, , 0)

        If rs.EOF Then
            CR_f76GetNomeTabSalRef = ""
        Else
            CR_f76GetNomeTabSalRef = rs.Fields("Denominacao").Value
        End If

Fim:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

Erro_GetNomeTabSalRef:

        CR_f76GetNomeTabSalRef = ""
        Resume Fim

    End Function

    ''' <summary>
    ''' Returns the agency number with digit stored for this agency code; "" covers a missing row, a
    ''' null column and errors, and errors are also reported.
    ''' </summary>
    Public Function CR_f76GetNroAgencia(ByVal pCodBanco As String) As String

        On Error GoTo Erro_BCO_GetNroAgencia

        Dim mstrSQL As String
        Dim mrstRegistro As ADODB.Recordset

        mstrSQL = "SELECT bcoNroAgenciaDigito FROM BANCO_AGENCIA"
        CR_f76GetNroAgencia = ""
        mstrSQL = mstrSQL & " WHERE bcoCodBancoAgencia='" & CR_fSqlTexto(pCodBanco) & "'"

        mrstRegistro = CR77LibLogin.HSIS.BDConexao.Execute(mstrSQL, , 0)

        If Not mrstRegistro.EOF Then
            If Not IsDBNull(mrstRegistro.Fields("bcoNroAgenciaDigito").Value) Then
                CR_f76GetNroAgencia = mrstRegistro.Fields("bcoNroAgenciaDigito").Value
            End If
        End If

Fim:
        If Not mrstRegistro Is Nothing Then mrstRegistro.Close()
        mrstRegistro = Nothing

        Exit Function

Erro_BCO_GetNroAgencia:

        Call CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Bancos: Nro. Agencia", 0)
        CR_f76GetNroAgencia = ""
        Resume Fim

    End Function

    ''' <summary>
    ''' Returns bcoCodBanco of the agency record, or "" if the row is missing, the value is null or
    ''' an error is reported.
    ''' </summary>
    Public Function CR_f76GetNroBanco(ByVal pCodBanco As String) As String

        On Error GoTo Erro_BCO_GetNroBanco

        Dim mstrSQL As String
        Dim mrstRegistro As ADODB.Recordset

        mstrSQL = "SELECT bcoCodBanco FROM BANCO_AGENCIA"
        CR_f76GetNroBanco = ""
        mstrSQL = mstrSQL & " WHERE bcoCodBancoAgencia='" & CR_fSqlTexto(pCodBanco) & "'"

        mrstRegistro = CR77LibLogin.HSIS.BDConexao.Execute(mstrSQL, , 0)

        If Not mrstRegistro.EOF Then
            If Not IsDBNull(mrstRegistro.Fields("bcoCodBanco").Value) Then
                CR_f76GetNroBanco = "" & mrstRegistro.Fields("bcoCodBanco").Value
            End If
        End If

Fim:
        If Not mrstRegistro Is Nothing Then mrstRegistro.Close()
        mrstRegistro = Nothing

        Exit Function

Erro_BCO_GetNroBanco:

        Call CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Bancos: Tipo de Banco", 0)
        CR_f76GetNroBanco = ""
        Resume Fim

    End Function

    ''' <summary>
    ''' Same as CR_f76GetNroBanco but only for enabled records: a row whose bcoHabilitado is neither
    ''' 0 nor null is treated as missing and yields "".
    ''' </summary>
    Public Function CR_f76GetNroBancoAtivo(ByVal pCodBanco As String) As String

        On Error GoTo Erro_BCO_GetNroBancoAtivo

        Dim mstrSQL As String
        Dim mrstRegistro As ADODB.Recordset

        mstrSQL = "SELECT bcoCodBanco FROM BANCO_AGENCIA"
        CR_f76GetNroBancoAtivo = ""
        mstrSQL = mstrSQL & " WHERE bcoCodBancoAgencia='" & CR_fSqlTexto(pCodBanco) & "'"
        ' The parentheses keep the OR inside the filter; without them every row with a null
        ' bcoHabilitado would match whatever the agency code.
        mstrSQL = mstrSQL & " AND (bcoHabilitado = 0 OR bcoHabilitado Is Null)"

        mrstRegistro = CR77LibLogin.HSIS.BDConexao.Execute(mstrSQL, , 0)

        If Not mrstRegistro.EOF Then
            If Not IsDBNull(mrstRegistro.Fields("bcoCodBanco").Value) Then
                CR_f76GetNroBancoAtivo = "" & mrstRegistro.Fields("bcoCodBanco").Value
            End If
        End If

Fim:
        If Not mrstRegistro Is Nothing Then mrstRegistro.Close()
        mrstRegistro = Nothing

        Exit Function

Erro_BCO_GetNroBancoAtivo:

        Call CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Bancos: Tipo de Banco", 0)
        CR_f76GetNroBancoAtivo = ""
        Resume Fim

    End Function
    ''' <summary>
    ''' Finds the salary to use at a wage-agreement date in two steps. First it looks for a record
    ''' dated exactly pDataDissidio with the agreement reason. Failing that, it takes the earliest
    ''' record with the admission reason dated on or after pDataDissidio and before
    ''' pDataProxDissidio. The value comes back through rSalario.
    ''' </summary>
    Public Function CR_f76GetSalarioDoHistorico(ByVal pCodPessoa As Integer, ByVal pCodHistDissidio As String, ByVal pDataDissidio As String, ByVal pCodHistAdmissao As String, ByVal pDataProxDissidio As String, ByRef rSalario As Double) As Boolean

        On Error GoTo Erro_GetSalarioDoHistorico

        Dim SQL As String
        Dim rs As ADODB.Recordset

        SQL = "SELECT ValorSalario"
        CR_f76GetSalarioDoHistorico = False
        ' Cleared first so that every path that finds nothing leaves 0 in the ByRef output.
        rSalario = 0#

        SQL = SQL & " FROM RGL_HISTORICO_SALARIAL"
        ' The numeric person code is concatenated unquoted; only the text arguments go through
        ' CR_fSqlTexto.
        SQL = SQL & " WHERE CodPessoa = " & pCodPessoa
        ' Dates are turned into literals by CR77Lib.oLib.CR_FormatData according to mvarTipoBanco,
        ' not quoted here.
        SQL = SQL & " AND DataAlteracao = " & CR77Lib.oLib.CR_FormatData(pDataDissidio, mvarTipoBanco)
        SQL = SQL & " AND CodMotivo = '" & CR_fSqlTexto(pCodHistDissidio) & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(SQL, , 0)
        If Not rs.EOF Then
            rSalario = CR77Lib.oLib.CR_fFormataValor(rs.Fields("ValorSalario").Value)
            CR_f76GetSalarioDoHistorico = True
        Else
            SQL = "SELECT ValorSalario"
            SQL = SQL & " FROM RGL_HISTORICO_SALARIAL"
            SQL = SQL & " WHERE CodPessoa = " & pCodPessoa
            SQL = SQL & " AND DataAlteracao >= " & CR77Lib.oLib.CR_FormatData(pDataDissidio, mvarTipoBanco)
            SQL = SQL & " AND DataAlteracao < " & CR77Lib.oLib.CR_FormatData(pDataProxDissidio, mvarTipoBanco)
            SQL = SQL & " AND CodMotivo = '" & CR_fSqlTexto(pCodHistAdmissao) & "'"
            ' The ascending sort plus reading only the first row picks the earliest admission
            ' record in the window.
            SQL = SQL & " ORDER BY DataAlteracao ASC"
            ' The first recordset is closed before the variable is reused, so Fim only has the
            ' second one to close.
            rs.Close()
            rs = Nothing

            rs = CR77LibLogin.HSIS.BDConexao.Execute(SQL, , 0)
            If Not rs.EOF Then
                rSalario = CR77Lib.oLib.CR_fFormataValor(rs.Fields("ValorSalario").Value)
            End If
            ' Set to True even when the window has no record, so True with rSalario = 0 means
            ' "searched, nothing found"; only an error returns False.
            CR_f76GetSalarioDoHistorico = True
        End If

Fim:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function

Erro_GetSalarioDoHistorico:

        Call CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Histórico Salarial do Coloaborador", 0)
        rSalario = 0#
        CR_f76GetSalarioDoHistorico = False
        Resume Fim

    End Function


    ''' <summary>
    ''' Returns pffValorSalario for the person, or -1 when the person has no row or an error occurs,
    ''' so a stored salary of 0 stays distinguishable.
    ''' </summary>
    Public Function CR_f77GetSalario(ByVal pCodPessoa As Integer) As Double

        On Error GoTo Erro_CR_f77GetSalario

        Dim SQL As String
        Dim rs As ADODB.Recordset

        SQL = "SELECT pffValorSalario"
        CR_f77GetSalario = -1#

        SQL = SQL & " FROM PESSOA_FIS_FUNC"
        SQL = SQL & " WHERE pffCodPessoa = " & pCodPessoa

        rs = CR77LibLogin.HSIS.BDConexao.Execute(SQL, , 0)

        If Not rs.EOF Then
            ' A null salary cannot convert to Double, so it raises and ends in the handler, which
            ' reports it and returns -1.
            CR_f77GetSalario = rs.Fields("pffValorSalario").Value
        End If

Fim:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function

Erro_CR_f77GetSalario:

        CR_f77GetSalario = -1#
        Call CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "CR_f77GetSalario", 0)
        Resume Fim

    End Function

    ''' <summary>
    ''' Three outcomes: the agency's type code, 0 when the agency code is not found, and -1 after an
    ''' error has been reported.
    ''' </summary>
    Public Function CR_f76GetTipoBanco(ByVal pCodBanco As String) As Short

        On Error GoTo Erro_BCO_GetTipoBanco

        Dim mstrSQL As String
        Dim mrstRegistro As ADODB.Recordset

        mstrSQL = "SELECT bcoTipoBancoAgencia FROM BANCO_AGENCIA"
        CR_f76GetTipoBanco = 0
        mstrSQL = mstrSQL & " WHERE bcoCodBancoAgencia='" & CR_fSqlTexto(pCodBanco) & "'"

        mrstRegistro = CR77LibLogin.HSIS.BDConexao.Execute(mstrSQL, , 0)

        If Not mrstRegistro.EOF Then
            CR_f76GetTipoBanco = mrstRegistro.Fields("bcoTipoBancoAgencia").Value
        End If

Fim:
        If Not mrstRegistro Is Nothing Then mrstRegistro.Close()
        mrstRegistro = Nothing

        Exit Function

Erro_BCO_GetTipoBanco:

        Call CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Bancos: Tipo de Banco", 0)
        CR_f76GetTipoBanco = -1
        Resume Fim

    End Function

    ''' <summary>
    ''' Same as CR_f76GetTipoBanco limited to enabled records; a disabled agency returns 0, just
    ''' like a missing one, and -1 still means an error.
    ''' </summary>
    Public Function CR_f76GetTipoBancoAtivo(ByVal pCodBanco As String) As Short

        On Error GoTo Erro_GetTipoBancoAtivo

        Dim mstrSQL As String
        Dim mrstRegistro As ADODB.Recordset

        mstrSQL = "SELECT bcoTipoBancoAgencia FROM BANCO_AGENCIA"
        CR_f76GetTipoBancoAtivo = 0
        mstrSQL = mstrSQL & " WHERE bcoCodBancoAgencia='" & CR_fSqlTexto(pCodBanco) & "'"
        mstrSQL = mstrSQL & " AND (bcoHabilitado = 0 OR bcoHabilitado Is Null)"

        mrstRegistro = CR77LibLogin.HSIS.BDConexao.Execute(mstrSQL, , 0)

        If Not mrstRegistro.EOF Then
            CR_f76GetTipoBancoAtivo = mrstRegistro.Fields("bcoTipoBancoAgencia").Value
        End If

Fim:
        If Not mrstRegistro Is Nothing Then mrstRegistro.Close()
        mrstRegistro = Nothing

        Exit Function

Erro_GetTipoBancoAtivo:

        Call CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Bancos: Tipo de Banco Ativos", 0)
        CR_f76GetTipoBancoAtivo = -1
        Resume Fim

    End Function

End Class
