' Fills list boxes with person types and checks for pending salary-change requests and contracts
' that expire soon, plus several small helpers: a next-sequence value, parsing a service-pack
' number from the database version, rounding, a lotação "de para" lookup, and converting a time
' string to minutes. Every query runs through HSIS.BDConexao.Execute, and each recordset is closed
' before the routine leaves. The two list loaders read shared fields for user level, restriction
' type and user name, which the properties here expose, so those properties must be set before the
' loaders are called. The two check functions return 1 when matching rows exist and 0 otherwise.
' When called for report mode, they also write a summary through CRGerenciadorResumos and display
' it.
Option Strict Off
Option Explicit On

Imports CRResMgr80
Imports ADODB
Partial Friend Class o77CRLib



    ''' <summary>
    ''' Appends one "code-denomination" item per person type to the checked list box. pModo 0 keeps
    ''' rows with tppTipoFisJur = 1, mode 2 keeps all rows, and mode 4 also requires
    ''' tppPesFisCadastro = 1. Any other pModo leaves mSQL empty, so nothing is added. The list is
    ''' never cleared here, so repeated calls add duplicate items.
    ''' </summary>
    Public Sub CR_sCarregaTpPessLstBox(ByRef pLstTpPess As VBLibrary.VB6CheckedListBox, ByVal pModo As Short)

        ' With Resume Next, a failing parameter read, query or field access does not stop the
        ' routine. The list may then end up empty or only partly filled.
        On Error Resume Next

        Dim mSQL As String
        Dim mGEF As String
        Dim mDesmembraGEF As String
        Dim mTestaDesm As Short
        Dim rs As Recordset

        mSQL = ""
        mGEF = ""
        mDesmembraGEF = ""

        ' The value read into mGEF decides whether the company-specific parameter 609 is loaded
        ' into mDesmembraGEF for row filtering below. The returned status in mTestaDesm is not
        ' checked and is overwritten later.
        mTestaDesm = CR77Lib.oFAD.CR_fGetParamGEF(0, "", 0, 6, mGEF)
        If Trim(mGEF) = "CST0007" Then
            mTestaDesm = CR77Lib.oFAD.CR_fGetParamGEF(1, mvarCodEmpresa, 0, 609, mDesmembraGEF)
        End If


        ' Users at level 0, or users above level 0 whose restriction type is below 2, see every
        ' row matching the mode. All other users see only the person types linked through
        ' SIS_PERFIL_TIPOPESSOA to one of their own profiles in SIS_USUARIO_PERFIL.
        If mvarUsrNivel = 0 Or (mvarUsrNivel > 0 And mvarTipoRestricao < 2) Then
            Select Case pModo
                Case 0
                    mSQL = "SELECT * FROM TIPO_PESSOA WHERE tppTipoFisJur = 1"
                Case 2
                    mSQL = "SELECT * FROM TIPO_PESSOA"
                Case 4
                    mSQL = "SELECT * FROM TIPO_PESSOA WHERE tppTipoFisJur = 1 and tppPesFisCadastro = 1"
            End Select
        Else
            Select Case pModo
                Case 0
                    ' DISTINCT is needed because one person type can be linked to several profiles
                    ' of the same user, and the join would otherwise repeat it.
                    mSQL = "SELECT DISTINCT tppCodTipoPessoa, tppDenominacao FROM TIPO_PESSOA, SIS_PERFIL_TIPOPESSOA"
                    mSQL = mSQL & " WHERE tppCodTipoPessoa = CodTipoPessoa AND tppTipoFisJur = 1"
                    mSQL = mSQL & " AND CodPerfil IN"
                    mSQL = mSQL & " (SELECT CodPerfil FROM SIS_USUARIO_PERFIL"
                    ' The user name is upper-cased before matching CodUsuario, and single quotes
                    ' are doubled so a name such as O'NEIL stays inside the SQL literal.
                    mSQL = mSQL & " WHERE CodUsuario = '" & Replace(UCase(mvarUsrNome), "'", "''") & "')"
                Case 2
                    mSQL = "SELECT DISTINCT tppCodTipoPessoa, tppDenominacao FROM TIPO_PESSOA, SIS_PERFIL_TIPOPESSOA"
                    mSQL = mSQL & " WHERE tppCodTipoPessoa = CodTipoPessoa"
                    mSQL = mSQL & " AND CodPerfil IN"
                    mSQL = mSQL & " (SELECT CodPerfil FROM SIS_USUARIO_PERFIL"
                    mSQL = mSQL & " WHERE CodUsuario = '" & Replace(UCase(mvarUsrNome), "'", "''") & "')"
                Case 4
                    mSQL = "SELECT DISTINCT tppCodTipoPessoa, tppDenominacao FROM TIPO_PESSOA, SIS_PERFIL_TIPOPESSOA"
                    mSQL = mSQL & " WHERE tppCodTipoPessoa = CodTipoPessoa AND tppTipoFisJur = 1 and tppPesFisCadastro = 1"
                    mSQL = mSQL & " AND CodPerfil IN"
                    mSQL = mSQL & " (SELECT CodPerfil FROM SIS_USUARIO_PERFIL"
                    mSQL = mSQL & " WHERE CodUsuario = '" & Replace(UCase(mvarUsrNome), "'", "''") & "')"
            End Select
        End If

        rs = HSIS.BDConexao.Execute(mSQL, , 0)

        If Not rs Is Nothing AndAlso rs.EOF = False Then
            Do While rs.EOF = False
                If Trim(mGEF) = "CST0007" Then
                    ' Only for the "CST0007" setting: a row is kept when its code occurs anywhere
                    ' in mDesmembraGEF. For example, with "01,05" the code "05" is found at
                    ' position 4 and added, while "07" gives 0 and is skipped. The match is on
                    ' substrings, not whole entries.
                    mTestaDesm = InStr(mDesmembraGEF, rs.Fields("tppCodTipoPessoa").Value)
                    If mTestaDesm = 0 Then
                        GoTo PROXIMODETPP
                    End If
                End If
                pLstTpPess.AddItem(rs.Fields("tppCodTipoPessoa").Value & "-" & rs.Fields("tppDenominacao").Value, -1)
PROXIMODETPP:
                rs.MoveNext()
            Loop
        End If

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing

    End Sub

    ''' <summary>
    ''' Same queries, mode rules and "CST0007" filtering as the checked-list version, but it fills a
    ''' plain list box. A change to either routine has to be repeated in the other.
    ''' </summary>
    Public Sub CR_sCarregaTpPessLstBox2(ByRef pLstTpPess As VBLibrary.VB6ListBox, ByVal pModo As Short)

        On Error Resume Next

        Dim mSQL As String
        Dim mGEF As String
        Dim mDesmembraGEF As String
        Dim mTestaDesm As Short
        Dim rs As Recordset

        mSQL = ""
        mGEF = ""
        mDesmembraGEF = ""

        mTestaDesm = CR77Lib.oFAD.CR_fGetParamGEF(0, "", 0, 6, mGEF)
        If Trim(mGEF) = "CST0007" Then
            mTestaDesm = CR77Lib.oFAD.CR_fGetParamGEF(1, mvarCodEmpresa, 0, 609, mDesmembraGEF)
        End If


        If mvarUsrNivel = 0 Or (mvarUsrNivel > 0 And mvarTipoRestricao < 2) Then
            Select Case pModo
                Case 0
                    mSQL = "SELECT * FROM TIPO_PESSOA WHERE tppTipoFisJur = 1"
                Case 2
                    mSQL = "SELECT * FROM TIPO_PESSOA"
                Case 4
                    mSQL = "SELECT * FROM TIPO_PESSOA WHERE tppTipoFisJur = 1 and tppPesFisCadastro = 1"
            End Select
        Else
            Select Case pModo
                Case 0
                    mSQL = "SELECT DISTINCT tppCodTipoPessoa, tppDenominacao FROM TIPO_PESSOA, SIS_PERFIL_TIPOPESSOA"
                    mSQL = mSQL & " WHERE tppCodTipoPessoa = CodTipoPessoa AND tppTipoFisJur = 1"
                    mSQL = mSQL & " AND CodPerfil IN"
                    mSQL = mSQL & " (SELECT CodPerfil FROM SIS_USUARIO_PERFIL"
                    mSQL = mSQL & " WHERE CodUsuario = '" & Replace(UCase(mvarUsrNome), "'", "''") & "')"
                Case 2
                    mSQL = "SELECT DISTINCT tppCodTipoPessoa, tppDenominacao FROM TIPO_PESSOA, SIS_PERFIL_TIPOPESSOA"
                    mSQL = mSQL & " WHERE tppCodTipoPessoa = CodTipoPessoa"
                    mSQL = mSQL & " AND CodPerfil IN"
                    mSQL = mSQL & " (SELECT CodPerfil FROM SIS_USUARIO_PERFIL"
                    mSQL = mSQL & " WHERE CodUsuario = '" & Replace(UCase(mvarUsrNome), "'", "''") & "')"
                Case 4
                    mSQL = "SELECT DISTINCT tppCodTipoPessoa, tppDenominacao FROM TIPO_PESSOA, SIS_PERFIL_TIPOPESSOA"
                    mSQL = mSQL & " WHERE tppCodTipoPessoa = CodTipoPessoa AND tppTipoFisJur = 1 and tppPesFisCadastro = 1"
                    mSQL = mSQL & " AND CodPerfil IN"
                    mSQL = mSQL & " (SELECT CodPerfil FROM SIS_USUARIO_PERFIL"
                    mSQL = mSQL & " WHERE CodUsuario = '" & Replace(UCase(mvarUsrNome), "'", "''") & "')"
            End Select
        End If

        rs = HSIS.BDConexao.Execute(mSQL, , 0)

        If Not rs Is Nothing AndAlso rs.EOF = False Then
            Do While rs.EOF = False
                If Trim(mGEF) = "CST0007" Then
                    mTestaDesm = InStr(mDesmembraGEF, rs.Fields("tppCodTipoPessoa").Value)
                    If mTestaDesm = 0 Then
                        GoTo PROXIMODETPP
                    End If
                End If
                pLstTpPess.AddItem(rs.Fields("tppCodTipoPessoa").Value & "-" & rs.Fields("tppDenominacao").Value, -1)
PROXIMODETPP:
                rs.MoveNext()
            Loop
        End If

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing

    End Sub

    ''' <summary>
    ''' Restriction type read by both list loaders. A value below 2 lets a user above level 0 bypass
    ''' the profile filter.
    ''' </summary>
    Public Property CR_TipoRestricao() As Short
        Get
            CR_TipoRestricao = mvarTipoRestricao
        End Get
        Set(ByVal Value As Short)
            mvarTipoRestricao = Value
        End Set
    End Property


    Public WriteOnly Property CR_TpBanco() As Short
        Set(ByVal Value As Short)
            mvarTipoBanco = Value
        End Set
    End Property


    ''' <summary>
    ''' User level read by both list loaders. Level 0 always gets the unrestricted person-type list.
    ''' </summary>
    Public Property CR_UsrNivel() As Short
        Get
            CR_UsrNivel = mvarUsrNivel
        End Get
        Set(ByVal Value As Short)
            mvarUsrNivel = Value
        End Set
    End Property


    ''' <summary>
    ''' User name that the restricted list queries upper-case and compare with
    ''' SIS_USUARIO_PERFIL.CodUsuario.
    ''' </summary>
    Public Property CR_UsrNome() As String
        Get
            CR_UsrNome = mvarUsrNome
        End Get
        Set(ByVal Value As String)
            mvarUsrNome = Value
        End Set
    End Property

    Public ReadOnly Property CR_ValorPassagem() As Double
        Get
            CR_ValorPassagem = mvarValorPassagem
        End Get
    End Property

    ''' <summary>
    ''' Returns MAX of the given column plus 1, or 1 when the table is empty and MAX yields NULL.
    ''' For example, a highest value of 41 gives 42. Table and column names are concatenated into
    ''' the SQL as they are, so they must be valid identifiers. On any error the result stays 0
    ''' after the error is shown.
    ''' </summary>
    Public Function f77SequenciaGenerica(ByVal pNomeTabela As String, ByVal pNomeCampo As String) As Integer

        On Error GoTo L_f77SequenciaGenerica_Erro

        Dim mSQL As String
        Dim rs As Recordset

        f77SequenciaGenerica = 0
        mSQL = ""

        mSQL = mSQL & " SELECT MAX(" & pNomeCampo & ") as MaxCod "
        mSQL = mSQL & " FROM " & pNomeTabela & " "

        rs = HSIS.BDConexao.Execute(mSQL, , 0)

        ' The If operator evaluates only the chosen branch, so a NULL maximum never reaches the
        ' addition.
        f77SequenciaGenerica = If(IsDBNull(rs.Fields("MaxCod").Value) = False, rs.Fields("MaxCod").Value + 1, 1)

L_f77SequenciaGenerica_Fim:

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function
L_f77SequenciaGenerica_Erro:

        ' Reports the error, then resumes at the cleanup label so the recordset is still closed;
        ' the function returns the 0 set at the start.
        Call CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Carga das Empresas SequenciaGenerica", 0)
        Resume L_f77SequenciaGenerica_Fim

    End Function

    ''' <summary>
    ''' Extracts the number between "SP" and the next ")" in the version string. For "ABC (SP12)",
    ''' "SP" is at 6 and ")" at 10, so Mid reads 2 characters from position 8 and returns 12. The
    ''' string must contain ")" after "SP"; without ")" the length passed to Mid is negative.
    ''' </summary>
    Public Function fGetNroPackAtual() As Integer

        Dim mPos As Short
        Dim mStr As String
        Dim mVersao As String

        mStr = ""
        mVersao = CR_f76GetDBVersao()

        ' mStr keeps the InStr position as text, and Option Strict Off turns it back into a number
        ' in the arithmetic below.
        mStr = InStr(mVersao, "SP")

        '**************************
        mPos = InStr(mVersao, ")")
        ' ** DEVE ANALISAR O RELEASE PARA SABER O TAMANHO DA STRING A SER RETIRADA
        fGetNroPackAtual = CShort(Val(Mid(mVersao, mStr + 2, mPos - (mStr + 2))))

    End Function

    ''' <summary>
    ''' Returns the ceiling of the absolute value. A positive value is negated so that Int, which
    ''' floors toward negative infinity, rounds its magnitude up, and Abs6 then restores the sign.
    ''' For example, 2.1 becomes -2.1, then -3, then 3, and -2.1 also gives 3, while 2.0 stays 2.
    ''' </summary>
    Public Function RoundUp(ByVal value As Double) As Integer

        If value > 0 Then value = value * -1

        'Bring the value of absolutly value
        value = Int(value)
        value = VBLibrary.VB6Methods.Abs6(value)

        RoundUp = value

    End Function

    ''' <summary>
    ''' Returns the DePara value of the first CPA_LOTACAO row for the code within HSIS.CodEmpresa,
    ''' or an empty string when there is none. There is no error handler, so failures reach the
    ''' caller.
    ''' </summary>
    Public Function CR_fBuscaLotPonto(ByVal pCod As String) As String
        ' Busca o código de lotaçao no controle de ponto, via De Para
        Dim rs As Recordset
        Dim mSQL As String

        mSQL = "select depara from CPA_LOTACAO where codlotacao = '" & Replace(pCod, "'", "''") & "'"
        mSQL = mSQL & " and codempresa = '" & HSIS.CodEmpresa & "'"
        rs = HSIS.BDConexao.Execute(mSQL, , 0)
        If rs.EOF = False Then
            CR_fBuscaLotPonto = rs.Fields("DePara").Value
        Else
            CR_fBuscaLotPonto = ""
        End If
        rs.Close()
        rs = Nothing

    End Function

    Public Function ConvHora2Inteiro(ByVal pHora As String) As Short

        ' 20/06/02
        Dim mHora As String
        Dim mHoras As Short
        Dim mMin As Short

        mHora = ""
        ' Zero is the result for blank, malformed or out-of-range input, which makes it
        ' indistinguishable from "00:00".
        ConvHora2Inteiro = 0

        If Trim(pHora) = "" Then Exit Function

        ' One or two digits are whole hours ("7" gives 420, "12" gives 720). Three or four characters
        ' without a colon in the third position are split into the first two and last two characters
        ' ("0830" gives 510); a colon in the second position is read as h:mm ("9:30" gives 570).
        ' Five characters are read as hh:mm ("13:45" gives 825), and longer text keeps only the
        ' first five, dropping seconds.
        If VBLibrary.VB6Methods.Len6(pHora) = 1 Then
            mHora = "0" & pHora & ":00"
        ElseIf VBLibrary.VB6Methods.Len6(pHora) = 2 Then
            mHora = pHora & ":00"
        ElseIf VBLibrary.VB6Methods.Len6(pHora) < 5 Then
            If Mid(pHora, 2, 1) = ":" Then
                mHora = "0" & pHora
            ElseIf Mid(pHora, 3, 1) <> ":" Then
                ' A three-character value without a colon overlaps its halves: "930" becomes
                ' "93:30", and the hour check then rejects it with 0.
                mHora = Left(pHora, 2) & ":" & Right(pHora, 2)
            Else
                ' Three or four characters with a colon in third position, such as "12:3", are
                ' rejected with 0.
                Exit Function
            End If
        Else
            If VBLibrary.VB6Methods.Len6(pHora) > 5 Then
                mHora = Left(pHora, 5)
            Else
                mHora = pHora
            End If
        End If

        ' CShort raises on non-numeric text such as "ab:cd". There is no handler here, so the
        ' error goes to the caller.
        mHoras = CShort(Left(mHora, 2))
        mMin = CShort(Right(mHora, 2))

        If mHoras < 0 Or mHoras > 24 Then Exit Function
        If mMin < 0 Or mMin > 59 Then Exit Function

        ' Minutes are dropped at hour 24, so "24:30" gives 1440, the end of the day.
        If mHoras = 24 Then mMin = 0

        ConvHora2Inteiro = CShort((mHoras * 60) + (mMin))

    End Function


    ''' <summary>
    ''' Counts SOLIC_ALTERACAO_SALARIO rows with sasSituacao = 0 and returns 1 if any exist. When
    ''' pTipoPesquisa is 2, it also lists each requester with the scheduled date in a summary and
    ''' displays it.
    ''' </summary>
    Public Function CR_fVerifSolicitacaoAltSalarial(ByVal pTipoPesquisa As Short) As Short

        ' Retorno = 0: Não há/houve solicitação
        ' Retorno = 1: Há solicitações pendentes

        On Error GoTo TrataErro

        Dim mSQL As String
        Dim mErr As Short
        Dim rs As Recordset
        Dim mDataProg As String
        Dim oResumo As CRResMgr80.CRGerenciadorResumos

        If (pTipoPesquisa = 2) Then

            ' The summary header is written before the query runs, but the summary is shown only
            ' if pending rows are found.
            oResumo = New CRResMgr80.CRGerenciadorResumos

            With oResumo
                .CR_DirTemp = HSIS.DiretorioTemp
                .CR_Formato = crEnumRESNomeArquivo.bExtContador
                .CR_NomeArquivo = "SolicAltSal"
                .CR_NroEstacao = HSIS.NroEstacao
                .CR_Titulo = "Relação das Solicitações de alt. salariais existentes"
                .CR_GravaTexto(HSIS.CodEmpresa & " - " & HSIS.NomeEmpresa)
                .CR_GravaTexto("Existem solicitações pendentes:")
                .CR_GravaTexto("Data da verificação: " & Today)
                .CR_GravaTexto("Arquivo: SolicAltSal")
                .CR_GravaTexto("*---------------------------------")
            End With

        End If

        CR_fVerifSolicitacaoAltSalarial = 0

        mSQL = "SELECT * FROM SOLIC_ALTERACAO_SALARIO"
        mSQL = mSQL & " WHERE "
        mSQL = mSQL & " sasSituacao = 0"

        rs = HSIS.BDConexao.Execute(mSQL, , 0)

        ' Leaves with 0 when nothing is pending, so no summary is displayed.
        If rs.EOF = True Then
            GoTo LeaveFunction
        End If

        If rs.EOF = True Then
            CR_fVerifSolicitacaoAltSalarial = 0
        Else
            CR_fVerifSolicitacaoAltSalarial = 1
        End If

        If pTipoPesquisa = 2 Then

            Do While rs.EOF = False

                mDataProg = ""

                ' A scheduled date that is not a valid date is printed as blank instead of failing
                ' the line.
                If VBLibrary.VB6Methods.IsDate6(rs.Fields("sasDataProgramada").Value) Then
                    mDataProg = VBLibrary.VB6Methods.Format6(rs.Fields("sasDataProgramada").Value, "dd/mm/yyyy", 0, 0)
                End If

                ' CLng on a NULL requester code raises an error, which sends control to the
                ' handler and returns 0 even though pending rows exist.
                oResumo.CR_GravaTexto(" Requisitante: " & CR77Lib.oModObj.CR_fGetNomePessoa(CLng(rs.Fields("sasCodRequisitante").Value)) & " Data Programada: " & mDataProg)

                rs.MoveNext()

            Loop

            oResumo.CR_ExibeResumo(True)

        End If

LeaveFunction:

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function

TrataErro:

        ' Any error resets the result to 0; the recordset is still closed after resuming at
        ' LeaveFunction.
        CR_fVerifSolicitacaoAltSalarial = 0

        mErr = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica Solicitações de Alt. Salarial")
        Resume LeaveFunction
        Resume

    End Function

    ''' <summary>
    ''' Fills the ByRef outputs from the first row joining the person's external registration,
    ''' personal, functional and lotação data, limited to lotações of P_EmpLotac, and returns 0. It
    ''' returns -1 when no row matches and then leaves the outputs unchanged. Errors are not
    ''' trapped.
    ''' </summary>
    Public Function CR_fGetDadosPessoa(ByVal CodPes As Integer, ByRef Matr As Integer, ByRef Nome As String, ByRef Filial As Short, ByRef TpPes As String, ByRef CodLotac As String, ByRef NomeLot As String, ByRef CodSind As String) As Short

        Dim mSQL As String
        Dim rs As Recordset

        mSQL = "Select mteNroMatrExterno, mteNomeExtenso, mteNroFilial, pesTipoPessoa, pfuCodLotacao, lotDenominacao, pffCodSindicato"
        mSQL = mSQL & " From matricula_externa, PESSOA_PESS, PESSOA_FUNC, LOTACAO, PESSOA_FIS_FUNC"
        mSQL = mSQL & " Where mteCodPessoa = pesCodPessoa"
        mSQL = mSQL & " and  mteCodPessoa=pfuCodPessoa"
        mSQL = mSQL & " and  mteCodPessoa=pffCodPessoa"
        mSQL = mSQL & " and pfuCodLotacao=lotCodlotacao"
        mSQL = mSQL & " and lotCodEmpresa='" & P_EmpLotac & "'"
        mSQL = mSQL & " and mteCodPessoa=" & CodPes


        rs = HSIS.BDConexao.Execute(mSQL, , 0)

        If rs.EOF = False Then
            Matr = rs.Fields("mteNroMatrExterno").Value
            Nome = rs.Fields("mteNomeExtenso").Value
            Filial = rs.Fields("mteNroFilial").Value
            TpPes = rs.Fields("pesTipoPessoa").Value
            CodLotac = rs.Fields("pfuCodLotacao").Value
            NomeLot = rs.Fields("lotDenominacao").Value
            ' Concatenating with "" turns a NULL union code into an empty string. The other fields
            ' have no such guard.
            CodSind = "" & rs.Fields("pffCodSindicato").Value
            rs.Close()
            Return (0)
        Else
            rs.Close()
            Return (-1)
        End If

    End Function


    ''' <summary>
    ''' Looks for contracts whose end date or extension end date falls within the next pDiasMens
    ''' days, counting today, while excluding last situation '3' and candidates. pTipoPesquisa 1
    ''' only returns the 1/0 flag. Value 2 also builds and shows a report ordered by branch and
    ''' name. Any other value takes the report branch without a report object, so the handler
    ''' returns 0.
    ''' </summary>
    Public Function CR_fVerifVctoContrato(ByVal pCodEmpresa As String,
                                          ByVal pTipoPesquisa As Short,
                                          ByVal pDiasMens As Short) As Short

        ' Retorno = 0: Não há contratos sob regime temporário, próximos
        ' Retorno = 1: Há contratos de regime temporário prestes a vencer

        Dim rs As Recordset

        Dim oResumo As CRResMgr80.CRGerenciadorResumos

        Dim mSQL As String
        Dim mErr As Short
        Dim mDataAtu As String
        Dim mDataFin As String

        Dim mDataTermino As String
        Dim mDataProrrogacao As String

        On Error GoTo TrataErro

        CR_fVerifVctoContrato = 0

        ' A window of 0 days means nothing to check, so the function returns 0 without querying.
        If pDiasMens = 0 Then
            GoTo LeaveFunction
        End If

        mDataAtu = Today
        ' The window is inclusive at both ends. For example, 30 days starting on 01/03 ends on
        ' 30/03, which is today plus 29. mDataAtu holds today as text, and CDate parses it back
        ' using the current culture.
        mDataFin = VBLibrary.VB6VariantMethods.DateAdd6("d", pDiasMens - 1, CDate(mDataAtu))

        If pTipoPesquisa = 2 Then

            oResumo = New CRResMgr80.CRGerenciadorResumos

            With oResumo
                .CR_DirTemp = HSIS.DiretorioTemp
                .CR_Formato = crEnumRESNomeArquivo.bExtContador
                .CR_NomeArquivo = "ContrVenc"
                .CR_NroEstacao = HSIS.NroEstacao
                .CR_Titulo = "Relação de Contratos a Vencer nos Próximos " & pDiasMens & " Dias"
                .CR_GravaTexto(HSIS.CodEmpresa & " - " & HSIS.NomeEmpresa)
                .CR_GravaTexto("Contratos a Vencer nos Próximos " & pDiasMens & " Dias")
                .CR_GravaTexto("Período de Verificação: " & mDataAtu & " a " & mDataFin)
                .CR_GravaTexto("Arquivo: ContrVenc")
                .CR_GravaTexto("*---------------------------------------")
            End With

        End If

        If pTipoPesquisa = 1 Then

            mSQL = "SELECT mteCodPessoa"
            mSQL = mSQL & " FROM MATRICULA_EXTERNA, PESSOA_FUNC"
            mSQL = mSQL & " WHERE mteCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
            mSQL = mSQL & " AND mteCodPessoa = pfuCodPessoa"
            ' BETWEEN includes both bounds. The date literals are built by CR_FormatData for the
            ' database class in HSIS.BDClasse.
            mSQL = mSQL & " AND (pfuDtTerminoContrato BETWEEN " & CR77Lib.oLib.CR_FormatData(mDataAtu, HSIS.BDClasse) & " AND " & CR77Lib.oLib.CR_FormatData(mDataFin, HSIS.BDClasse)
            mSQL = mSQL & " OR   pfuDtTermProrrogContr BETWEEN " & CR77Lib.oLib.CR_FormatData(mDataAtu, HSIS.BDClasse) & " AND " & CR77Lib.oLib.CR_FormatData(mDataFin, HSIS.BDClasse) & ")"
            mSQL = mSQL & " AND mteUltSituacao<>'3'"
            mSQL = mSQL & " AND mteCandidato = 0"

            rs = HSIS.BDConexao.Execute(mSQL, , 0)

            If rs.EOF Then
                CR_fVerifVctoContrato = 0
            Else
                CR_fVerifVctoContrato = 1
            End If

        Else

            mSQL = "SELECT mteCodEmpresa, mteNroFilial, mteNroMatrExterno, mteNomeExtenso, pfuCodLotacao, pesTipoPessoa, pfuDtTerminoContrato, pfuDtTermProrrogContr"
            mSQL = mSQL & " FROM MATRICULA_EXTERNA,  PESSOA_FUNC, PESSOA_PESS "
            mSQL = mSQL & " WHERE mteCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
            mSQL = mSQL & " AND mteCodPessoa = pfuCodPessoa"
            mSQL = mSQL & " AND mteCodPessoa = pesCodPessoa"
            mSQL = mSQL & " AND (pfuDtTerminoContrato BETWEEN " & CR77Lib.oLib.CR_FormatData(mDataAtu, HSIS.BDClasse) & " AND " & CR77Lib.oLib.CR_FormatData(mDataFin, HSIS.BDClasse)
            mSQL = mSQL & " OR   pfuDtTermProrrogContr BETWEEN " & CR77Lib.oLib.CR_FormatData(mDataAtu, HSIS.BDClasse) & " AND " & CR77Lib.oLib.CR_FormatData(mDataFin, HSIS.BDClasse) & ")"
            mSQL = mSQL & " AND mteUltSituacao<>'3'"
            mSQL = mSQL & " AND mteCandidato = 0"
            mSQL = mSQL & " ORDER BY mteNroFilial, mteNomeExtenso ASC"

            rs = HSIS.BDConexao.Execute(mSQL, , 0)

            If rs.EOF Then
                GoTo LeaveFunction
            End If

            CR_fVerifVctoContrato = 1

            Do While rs.EOF = False

                ' A missing date is replaced by ten spaces, the width of a dd/mm/yyyy date, so the
                ' following columns stay aligned.
                If IsDBNull(rs.Fields("pfuDtTerminoContrato").Value) Then
                    mDataTermino = Space(10)
                Else
                    mDataTermino = rs.Fields("pfuDtTerminoContrato").Value
                End If

                If IsDBNull(rs.Fields("pfuDtTermProrrogContr").Value) Then
                    mDataProrrogacao = Space(10)
                Else
                    mDataProrrogacao = rs.Fields("pfuDtTermProrrogContr").Value
                End If

                ' The branch number is zero-padded to four digits, so 7 prints as "0007". The
                ' registration number is padded to ten characters by the ten @ placeholders.
                oResumo.CR_GravaTexto("Fil.: " & VBLibrary.VB6Methods.Format6(rs.Fields("mteNroFilial").Value, "0000", 0, 0) & "  " &
                                      "Vcto.: " & mDataTermino & Space(1) &
                                      " Prorrog.: " & mDataProrrogacao & Space(1) &
                                      VBLibrary.VB6Methods.Format6(rs.Fields("mteNroMatrExterno").Value, "@@@@@@@@@@", 0, 0) & " " &
                                      rs.Fields("pesTipoPessoa").Value & "-" &
                                      rs.Fields("mteNomeExtenso").Value & " (" &
                                      "Lot.: " & rs.Fields("pfuCodLotacao").Value & ")")

                rs.MoveNext()

            Loop

            oResumo.CR_ExibeResumo(True)

        End If

LeaveFunction:

        If rs IsNot Nothing Then
            rs.Close()
        End If

        rs = Nothing
        Exit Function

TrataErro:

        ' Any error, including one while writing the report, returns 0; the recordset is closed
        ' after resuming at LeaveFunction.
        CR_fVerifVctoContrato = 0

        mErr = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica Contratos a Vencer")
        Resume LeaveFunction
        Resume

    End Function

End Class
