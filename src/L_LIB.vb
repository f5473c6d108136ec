' Shared helpers for a time-and-attendance program. They load point parameters into
' o77RegParametro records, rebuild the per-station occurrence table and switch off FMDI menu
' entries the user may not see. They also look up absences, person situations and competences, and
' convert date, time, PIS and IP text. Database work goes through HSIS.BDConexao with SQL built as
' text, and results come back as return values, ByRef arguments or module state such as oRegParam,
' A_Priv and vFolha. oRegParam must hold a record, for example one returned by
' CR_f77GetParamPonto, before sGeraTabDetalhe or CR_f77GetParamPontoSind run. sCarregaVetorFolha
' fills vFolha from a grid laid out by sMontaGridFolha, and fGetVetorFolha and fQtdVetorFolha read
' it back.
Option Strict Off
Option Explicit On

Imports System.Management
Imports VBLibrary.VB6Methods
Imports VBLibrary.VB6FileMethods
Imports VBLibrary.VB6ArrayMethods
Imports VBLibrary.VB6VariantMethods
Imports VBLibrary.VB6Support

Module L_LIB

    ''' <summary>
    ''' Reach of the occurrences (o77RegParametro.TipoAbragOcor): enLotDP spreads them by lotação
    ''' through CPA_LOTACAO.depara, as sGeraTabDetalhe does for the value 2.
    ''' </summary>
    Public Enum enTipoAbragOcor As Short
        enLotDP = 2
    End Enum

    ''' <summary>
    ''' Parameter record shared across the module: sGeraTabDetalhe reads its TipoAbragOcor and
    ''' CR_f77GetParamPontoSind overwrites some of its fields, so both need it assigned first.
    ''' </summary>
    Public oRegParam As o77RegParametro
    ''' <summary>
    ''' Receives per-resource privileges from L_fVerificaAcesso; unlike A_Rec it is not erased when
    ''' that function ends, so its values remain for later readers.
    ''' </summary>
    Public A_Priv As TD_Privilegio
    ''' <summary>
    ''' Working table of 48 resource codes and privileges; L_fVerificaAcesso sizes it, fills it and
    ''' erases it within one call.
    ''' </summary>
    Public A_Rec() As TD_Recurso
    Public P_horIndGrpHorPrincipal As Boolean
    Public P_horHorasFisicas As Single
    Public P_horHorasSemanais As Single
    Public P_horHorasDiaPadrao As Single
    Public P_horDiasValeTransp As Single
    Public P_horDiasValeRefeicao As Short
    Public P_horDiaSemana As Short
    Public P_horHorasDia As Single
    Public P_horDescanso As Short
    Public P_horData As Object
    Public P_horTipoOcor As Short
    Public P_horTipoTransp As Short
    Public P_horCodRubrica As Short
    Public P_horReferenciaRub As Double
    Public P_horValorRub As Double
    Public P_horTipoJornada As Short
    Public P_ModoOperacao As Short
    Public P_CodRetorno As Short
    Public P_ListNrPrEmp As Short
    Public P_ListNrPrGlo As Short
    Public P_ListNrPrFil As Short
    Public P_grpCodGRPS As Short
    Public P_grpNroSeql As Short
    Public P_grpCompet As Integer
    Public P_hcgCodPessoa As Integer
    Public P_hcgDataCodigo As Object
    Public P_hcgNroFilial As Short
    Public P_hcgNroMatricula As Integer
    Public P_hafFilial As Short

    ''' <summary>
    ''' Shell calls used only by arqLog. SHGetSpecialFolderLocation returns an item-id list pointer,
    ''' SHGetPathFromIDList writes that item's path into a preallocated ANSI buffer, and
    ''' CoTaskMemFree releases the pointer.
    ''' </summary>
    Private Declare Function SHGetSpecialFolderLocation Lib "shell32.dll" (ByVal hwndOwner As Integer, ByVal nFolder As Integer, ByRef pidl As Integer) As Integer
    Private Declare Function SHGetPathFromIDList Lib "shell32.dll" Alias "SHGetPathFromIDListA" (ByVal pidl As Integer, ByVal pszPath As String) As Integer
    Private Declare Sub CoTaskMemFree Lib "ole32.dll" (ByVal pv As Integer)

    Public DataDesconsiderada As String = ""
    Public HoraDesconsiderada As String = ""
    Public MotivoDesconsiderada As String = ""

    Public P_horCodGrupo As String = ""
    Public P_horCodHorario As String = ""
    Public P_horUsrPrivInd As String = ""
    Public P_horDescricao As String = ""
    Public P_horHoraInicM As String = ""
    Public P_horHoraFimM As String = ""
    Public P_horHoraInicT As String = ""
    Public P_horHoraFimT As String = ""
    Public P_horCodFolha As String = ""
    Public P_horDenomTpFolha As String = ""
    Public P_horDenomRub As String = ""

    Public P_grpNomeParam As String = ""
    Public P_grpContParam As String = ""
    Public P_grpCompetTx As String = ""

    Public I_sPrivilegiosCustom As String = ""

    Public P_hcgCodAgrupMatr As String = ""

    ''' <summary>
    ''' Returns CodLotacao from the first CPA_DISPOSITIVO row whose NroFabricacaoREP equals the
    ''' trimmed argument. Single quotes are doubled so the value stays inside the SQL literal, e.g.
    ''' O'1 is sent as 'O''1'. A Null field becomes "" through the "" &amp; concatenation, and no
    ''' matching row also gives "".
    ''' </summary>
    Public Function fBuscaLotREP(ByRef pNroFabricacaoREP As String) As String
        Dim wSQL As String = "select CodLotacao from CPA_DISPOSITIVO where NroFabricacaoREP='" & Replace(Trim(pNroFabricacaoREP), "'", "''") & "'"
        Dim rsRec As ADODB.Recordset = HSIS.BDConexao.Execute(wSQL, , ADODB.CommandTypeEnum.adCmdText + ADODB.FieldAttributeEnum.adFldUnspecified)
        If Not rsRec.EOF Then
            fBuscaLotREP = "" & rsRec.Fields("CodLotacao").Value
        Else
            fBuscaLotREP = ""
        End If
        rsRec = Nothing
    End Function

    ''' <summary>
    ''' Folha selection built by sCarregaVetorFolha. Entries use indexes 1 to count and index 0
    ''' stays empty, so the upper bound equals the number of selected rows.
    ''' </summary>
    Private vFolha() As TFolha

    Public Function fGetVetorFolha() As TFolha()
        ' Index 0 of the returned array is the empty slot; selected entries start at 1, and
        ' fQtdVetorFolha gives the last index.
        fGetVetorFolha = CloneArray6(vFolha, False)
    End Function

    Public Function fQtdVetorFolha() As Short
        ' If vFolha was never dimensioned, UBound6 raises an error that Resume Next swallows,
        ' leaving 0, the same answer as an empty selection after ReDim vFolha(0).
        On Error Resume Next
        fQtdVetorFolha = UBound6(vFolha, 1)
    End Function

    ''' <summary>
    ''' Appends one line to a per-day file named Log, then the current date as yyyymmdd, then .txt,
    ''' inside the folder the shell returns for special-folder id 0. Resume Next suppresses every
    ''' error, so a failed lookup, open or write never reaches the caller; the line is simply lost.
    ''' </summary>
    Public Sub arqLog(ByRef texto As String)

        'Consiste Diretorios
        Dim sDir As String
        Dim sTXT As String
        Dim wTipoLog As Short
        Dim arq As Short

        On Error Resume Next
        'Criar Log na pasta documentos and settings
        sDir = ""
        Dim lRet As Integer
        Dim pidl As Integer
        Dim lpPath As String
        Dim sFolder As String

        lRet = SHGetSpecialFolderLocation(0, 0, pidl)
        If lRet = 0 Then
            ' SHGetPathFromIDList writes a null-terminated string into this 260-character buffer;
            ' only the text before the first vbNullChar is the path.
            lpPath = Space(260)
            lRet = SHGetPathFromIDList(pidl, lpPath)
            If lRet <> 0 Then
                If InStr(lpPath, vbNullChar) > 0 Then
                    sFolder = Microsoft.VisualBasic.Left(lpPath, InStr(lpPath, vbNullChar) - 1)
                End If
                CoTaskMemFree(pidl)
            End If
        End If
        'Criar Log na pasta documentos and settings
        sDir = sFolder & "\Log" & Format6(Now, "yyyymmdd", 0, 0) & ".txt"

        sDir = Replace(sDir, "//", "/")

        ' FreeFile6 supplies an unused file number so this append cannot clash with another open
        ' file; the file is closed right after the single write.
        arq = FreeFile6(0)

        FileOpen6(arq, sDir, OpenMode.Append, OpenAccess.Default, OpenShare.Default, -1)
        FilePrintLine6(arq, texto)
        FileClose6(arq)
    End Sub

    ''' <summary>
    ''' Returns the day name from oLib.CR_fDiaDaSemana, except that any text whose first three
    ''' letters are "INV", in any case, is replaced by "Normal".
    ''' </summary>
    Public Function L_fGetDiaSemana(ByVal pDia As Short) As String
        L_fGetDiaSemana = oLib.CR_fDiaDaSemana(pDia)
        If Left(UCase(L_fGetDiaSemana), 3) = "INV" Then L_fGetDiaSemana = "Normal"
    End Function

    ''' <summary>
    ''' Returns the two-digit situation code in force for the person on pData. It takes the latest
    ''' SITUACAO_PESSOA row that started on or before pData. If that row has no end date, or ends on
    ''' or after pData, its code is formatted with "0#", so 3 becomes "03"; otherwise the result is
    ''' "01". A blank date or no matching row also yields "01".
    ''' </summary>
    Public Function CR_f77GetSituacaoPessoa(ByVal pCodPessoa As Object, ByVal pData As String) As String
        Dim rsRec As ADODB.Recordset
        On Error GoTo L1
        Dim wSQL As String = ""

        CR_f77GetSituacaoPessoa = "01"
        If Trim(pData) = "" Then
        Else
            wSQL = "SELECT * FROM SITUACAO_PESSOA"
            wSQL &= " WHERE sitCodPessoa=" & pCodPessoa
            wSQL &= " AND sitDataInicio <= " & oLib.CR_FormatData(pData, HSIS.BDClasse)
            wSQL &= " ORDER BY sitCodPessoa ASC, sitDataInicio DESC"

            rsRec = HSIS.BDConexao.Execute(wSQL, , ADODB.CommandTypeEnum.adCmdText + ADODB.FieldAttributeEnum.adFldUnspecified)
            If Not rsRec.EOF Then
                If IsNull6(rsRec.Fields("sitDataFim").Value) Then
                    CR_f77GetSituacaoPessoa = Format6(rsRec.Fields("sitCodSituacao").Value, "0#", 0, 0)
                Else
                    ' Both dates are formatted as yyyy/mm/dd so that a text comparison follows
                    ' calendar order; an end date equal to pData still counts as in force.
                    If Format6(rsRec.Fields("sitDataFim").Value, "yyyy/mm/dd", 0, 0) < Format6(pData, "yyyy/mm/dd", 0, 0) Then
                        CR_f77GetSituacaoPessoa = "01"
                    Else
                        CR_f77GetSituacaoPessoa = Format6(rsRec.Fields("sitCodSituacao").Value, "0#", 0, 0)
                    End If
                End If
            End If
        End If
L0:
        ' rsRec stays Nothing when pData is blank and no query runs, so the check is needed before
        ' Close.
        If Not rsRec Is Nothing Then rsRec.Close()
        rsRec = Nothing
        Exit Function
L1:
        ' After showing the message, the function returns whatever code was assigned before the
        ' failure, which is the default "01" unless a row had already been read.
        CR_s77ExibeMsg(Err, "Busca Situação da Pessoa")
        Resume L0
    End Function

    ''' <summary>
    ''' Disables FMDI menu entries and toolbar buttons the current user may not view, and copies
    ''' per-resource privileges into A_Priv. A user with HSIS.UsrNivel 0 skips every check. The
    ''' result is False only when the security lookup reports Retorno 2, and True otherwise,
    ''' including when errors are skipped.
    ''' </summary>
    Public Function L_fVerificaAcesso() As Boolean
        On Error GoTo L194
        Dim wQtdPriv As Short
        Dim wSQL As String
        Dim wAux As Short
        Dim wRes As Short
        Dim I As Short

        Dim oSeg As CRSegMgr80.RecursoSistema
        oSeg = New CRSegMgr80.RecursoSistema

        ' True is set first so that the UsrNivel 0 shortcut and the error path both return True.
        L_fVerificaAcesso = True

        ' Reseta os controles
        If HSIS.UsrNivel = 0 Then
            '--- As permissoes não precisam ser checadas
            GoTo L0
        End If
        ' Each resource starts at the user's general privilege level, so any resource the security
        ' lookup does not return keeps that level. Indexes 0 to 47 must match the CodRecurso list
        ' below and both loops; adding a resource means raising all three bounds and adding its
        ' Case lines.
        ReDim A_Rec(47) '--- Dimensiona privilégio
        For I = 0 To 47
            A_Rec(I).Privilegio = HSIS.UsrPrivilegioNivel
            DoEvents6()
        Next

        ' CADASTROS
        DoEvents6()
        ' The order matters in the second loop. Each group header (CADASTRO, OPERACAO, UTILITS,
        ' RELAT) must come before its members, because the header's result in wAux decides whether
        ' the members are checked at all.
        A_Rec(0).CodRecurso = "CADASTRO"
        A_Rec(1).CodRecurso = "COLAB"
        A_Rec(2).CodRecurso = "GRPHORAR"
        A_Rec(3).CodRecurso = "HORARIO"
        A_Rec(4).CodRecurso = "JORNADA"
        A_Rec(5).CodRecurso = "CRACHA"
        A_Rec(6).CodRecurso = "LOCAISACC"
        A_Rec(7).CodRecurso = "FABRICREP"
        A_Rec(8).CodRecurso = "REPS"
        A_Rec(9).CodRecurso = "OCORRPTO"
        A_Rec(10).CodRecurso = "MOTIVOAFDT"
        A_Rec(11).CodRecurso = "DIAPONTE"

        ' OPERACIONAL
        A_Rec(12).CodRecurso = "OPERACAO"
        A_Rec(13).CodRecurso = "IMPARQAFD"
        A_Rec(14).CodRecurso = "LSTMRCIMP"
        A_Rec(15).CodRecurso = "PROCESSAM"

        ' CONSULTAS
        A_Rec(16).CodRecurso = "LISTAOCORR"
        A_Rec(17).CodRecurso = "MENSAL"
        A_Rec(18).CodRecurso = "LISTAAPURA"
        A_Rec(19).CodRecurso = "EXPFOLHA"
        A_Rec(20).CodRecurso = "BCOHORAS"
        A_Rec(21).CodRecurso = "CPONTO"

        ' PARAMETROS
        A_Rec(22).CodRecurso = "PARAM"

        ' ESCALA
        A_Rec(23).CodRecurso = "ESCALA"
        A_Rec(24).CodRecurso = "TURMAESCAL"
        A_Rec(25).CodRecurso = "ESCSRVTURM"
        A_Rec(26).CodRecurso = "ESCSRV"

        ' COLABORADOR
        A_Rec(27).CodRecurso = "HISTHORAR"
        A_Rec(28).CodRecurso = "ABONOCOLET"
        A_Rec(29).CodRecurso = "COMPET"
        A_Rec(30).CodRecurso = "ALTCOLHOR"
        A_Rec(31).CodRecurso = "MARCPENDTE"

        ' UTILITARIOS
        A_Rec(32).CodRecurso = "UTILITS"
        A_Rec(33).CodRecurso = "GERACRACHA"
        A_Rec(34).CodRecurso = "ATRBCRACHA"
        A_Rec(35).CodRecurso = "IMPCRACHA"
        A_Rec(36).CodRecurso = "GERARQAFDT"

        A_Rec(37).CodRecurso = "GERAACJEF"
        A_Rec(38).CodRecurso = "GERAHISHOR"
        A_Rec(39).CodRecurso = "CONVNAOREP"

        ' Relatorio
        A_Rec(40).CodRecurso = "RELAT"
        A_Rec(41).CodRecurso = "RELOCOR"
        A_Rec(42).CodRecurso = "RELIMGCP"
        A_Rec(43).CodRecurso = "RELBCOHORA"
        A_Rec(44).CodRecurso = "RELAUSEN"
        A_Rec(45).CodRecurso = "RELJORN"
        A_Rec(46).CodRecurso = "RELAUDIT"
        A_Rec(47).CodRecurso = "RELESP"

        ' Segurança
        With oSeg
            .CustomID = HSIS.CustomID
            .NroModulo = HSIS.NroModulo
            .CodUsuario = HSIS.UsrNome
            ' BuscaRecurso(6) starts enumerating the user's stored privileges; while Retorno is 0,
            ' ItemID and PrivilegioIndividual describe the current item.
            .BuscaRecurso(6)
        End With

        ' Retorno 2 ends the function with False before any control is touched; A_Rec is still
        ' erased at L0.
        If oSeg.Retorno = 2 Then
            L_fVerificaAcesso = False
            GoTo L0
        End If

        ' Each returned item whose ItemID matches a code overrides that resource's default
        ' privilege. ItemIDs not in the list are ignored, and BuscaProximo advances until Retorno
        ' is no longer 0.
        Do While oSeg.Retorno = 0

            Select Case oSeg.ItemID
                Case "CADASTRO"
                    A_Rec(0).Privilegio = oSeg.PrivilegioIndividual
                Case "COLAB"
                    A_Rec(1).Privilegio = oSeg.PrivilegioIndividual
                Case "GRPHORAR"
                    A_Rec(2).Privilegio = oSeg.PrivilegioIndividual
                Case "HORARIO"
                    A_Rec(3).Privilegio = oSeg.PrivilegioIndividual
                Case "JORNADA"
                    A_Rec(4).Privilegio = oSeg.PrivilegioIndividual
                Case "CRACHA"
                    A_Rec(5).Privilegio = oSeg.PrivilegioIndividual
                Case "LOCAISACC"
                    A_Rec(6).Privilegio = oSeg.PrivilegioIndividual
                Case "FABRICREP"
                    A_Rec(7).Privilegio = oSeg.PrivilegioIndividual
                Case "REPS"
                    A_Rec(8).Privilegio = oSeg.PrivilegioIndividual
                Case "OCORRPTO"
                    A_Rec(9).Privilegio = oSeg.PrivilegioIndividual
                Case "MOTIVOAFDT"
                    A_Rec(10).Privilegio = oSeg.PrivilegioIndividual
                Case "DIAPONTE"
                    A_Rec(11).Privilegio = oSeg.PrivilegioIndividual

                Case "OPERACAO"
                    A_Rec(12).Privilegio = oSeg.PrivilegioIndividual
                Case "IMPARQAFD"
                    A_Rec(13).Privilegio = oSeg.PrivilegioIndividual
                Case "LSTMRCIMP"
                    A_Rec(14).Privilegio = oSeg.PrivilegioIndividual
                Case "PROCESSAM"
                    A_Rec(15).Privilegio = oSeg.PrivilegioIndividual

                Case "LISTAOCORR"
                    A_Rec(16).Privilegio = oSeg.PrivilegioIndividual
                Case "MENSAL"
                    A_Rec(17).Privilegio = oSeg.PrivilegioIndividual
                Case "LISTAAPURA"
                    A_Rec(18).Privilegio = oSeg.PrivilegioIndividual
                Case "EXPFOLHA"
                    A_Rec(19).Privilegio = oSeg.PrivilegioIndividual
                Case "BCOHORAS"
                    A_Rec(20).Privilegio = oSeg.PrivilegioIndividual
                Case "CPONTO"
                    A_Rec(21).Privilegio = oSeg.PrivilegioIndividual

                Case "PARAM"
                    A_Rec(22).Privilegio = oSeg.PrivilegioIndividual

                Case "ESCALA"
                    A_Rec(23).Privilegio = oSeg.PrivilegioIndividual
                Case "TURMAESCAL"
                    A_Rec(24).Privilegio = oSeg.PrivilegioIndividual
                Case "ESCSRVTURM"
                    A_Rec(25).Privilegio = oSeg.PrivilegioIndividual
                Case "ESCSRV"
                    A_Rec(26).Privilegio = oSeg.PrivilegioIndividual

                Case "HISTHORAR"
                    A_Rec(27).Privilegio = oSeg.PrivilegioIndividual
                Case "ABONOCOLET"
                    A_Rec(28).Privilegio = oSeg.PrivilegioIndividual
                Case "COMPET"
                    A_Rec(29).Privilegio = oSeg.PrivilegioIndividual
                Case "ALTCOLHOR"
                    A_Rec(30).Privilegio = oSeg.PrivilegioIndividual
                Case "MARCPENDTE"
                    A_Rec(31).Privilegio = oSeg.PrivilegioIndividual

                Case "UTILITS"
                    A_Rec(32).Privilegio = oSeg.PrivilegioIndividual
                Case "GERACRACHA"
                    A_Rec(33).Privilegio = oSeg.PrivilegioIndividual
                Case "ATRBCRACHA"
                    A_Rec(34).Privilegio = oSeg.PrivilegioIndividual
                Case "IMPCRACHA"
                    A_Rec(35).Privilegio = oSeg.PrivilegioIndividual
                Case "GERARQAFDT"
                    A_Rec(36).Privilegio = oSeg.PrivilegioIndividual

                Case "GERAACJEF"
                    A_Rec(37).Privilegio = oSeg.PrivilegioIndividual
                Case "GERAHISHOR"
                    A_Rec(38).Privilegio = oSeg.PrivilegioIndividual
                Case "CONVNAOREP"
                    A_Rec(39).Privilegio = oSeg.PrivilegioIndividual

                Case "RELAT"
                    A_Rec(40).Privilegio = oSeg.PrivilegioIndividual
                Case "RELOCOR"
                    A_Rec(41).Privilegio = oSeg.PrivilegioIndividual
                Case "RELIMGCP"
                    A_Rec(42).Privilegio = oSeg.PrivilegioIndividual
                Case "RELBCOHORA"
                    A_Rec(43).Privilegio = oSeg.PrivilegioIndividual
                Case "RELAUSEN"
                    A_Rec(44).Privilegio = oSeg.PrivilegioIndividual
                Case "RELJORN"
                    A_Rec(45).Privilegio = oSeg.PrivilegioIndividual
                Case "RELAUDIT"
                    A_Rec(46).Privilegio = oSeg.PrivilegioIndividual
                Case "RELESP"
                    A_Rec(47).Privilegio = oSeg.PrivilegioIndividual
            End Select

            oSeg.BuscaProximo(6)

            DoEvents6()
        Loop

        ' Second pass over A_Rec in index order. A header that fails the priVisualização check
        ' disables its whole menu and sets wAux to 1, so the members after it skip their own
        ' checks and, in most cases, their A_Priv assignment. A header that passes sets wAux back
        ' to 0 for its group.
        For I = 0 To 47
            Select Case A_Rec(I).CodRecurso
                Case "CADASTRO"
                    If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                        CType(FMDI, VBLibrary.VB6Form).Controls6("mnuCadastros").Enabled = False
                        CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("PESSOA").Enabled = False
                        CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("GRPHORARIO").Enabled = False
                        CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("HORARIO").Enabled = False
                        CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("JORNADA").Enabled = False
                        CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("CRACHA").Enabled = False
                        CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("DISPOSITIVO").Enabled = False
                        CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("OCORRENCIA").Enabled = False
                        wAux = 1
                    Else
                        wAux = 0
                    End If
                ' Example: when CADASTRO fails, mnuCadastros and the listed toolbar buttons are
                ' disabled and wAux becomes 1, so COLAB through DIAPONTE leave their A_Priv fields
                ' untouched.
                Case "COLAB"
                    If wAux = 0 Then
                        A_Priv.CadColab = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Priv.CadColab, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuCadOpc", 0).Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("PESSOA").Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperOpc", 17).Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuCadOpc", 16).Enabled = False
                        End If
                    End If
                Case "GRPHORAR"
                    If wAux = 0 Then
                        A_Priv.CadGrupoHorario = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Priv.CadGrupoHorario, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuCadOpc", 1).Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("GRPHORARIO").Enabled = False
                        End If
                    End If

                Case "HORARIO"
                    If wAux = 0 Then
                        A_Priv.CadHorario = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Priv.CadHorario, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuCadOpc", 2).Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("HORARIO").Enabled = False
                        End If
                    End If
                Case "JORNADA"
                    If wAux = 0 Then
                        A_Priv.CadJornada = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Priv.CadJornada, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuCadOpc", 3).Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("JORNADA").Enabled = False
                        End If
                    End If

                Case "CRACHA"
                    If wAux = 0 Then
                        A_Priv.CadCracha = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Priv.CadCracha, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuCadOpc", 5).Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("CRACHA").Enabled = False
                        End If
                    End If
                Case "LOCAISACC"
                    If wAux = 0 Then
                        A_Priv.CadLocais = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Priv.CadLocais, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuCadOpc", 7).Enabled = False
                        End If
                    End If
                Case "FABRICREP"
                    If wAux = 0 Then
                        A_Priv.CadFabricantes = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Priv.CadFabricantes, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuCadOpc", 8).Enabled = False
                        End If
                    End If
                Case "REPS"
                    If wAux = 0 Then
                        A_Priv.CadDispositivos = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Priv.CadDispositivos, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuCadOpc", 9).Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("DISPOSITIVO").Enabled = False
                        End If
                    End If
                Case "OCORRPTO"
                    If wAux = 0 Then
                        A_Priv.CadOcorrPonto = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Priv.CadOcorrPonto, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuCadOpc", 10).Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("OCORRENCIA").Enabled = False
                        End If
                    End If
                Case "MOTIVOAFDT"
                    If wAux = 0 Then
                        A_Priv.CadMotivoAFDT = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Priv.CadMotivoAFDT, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuCadOpc", 11).Enabled = False
                        End If
                    End If
                Case "DIAPONTE"
                    If wAux = 0 Then
                        A_Priv.CadDiaPonte = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Priv.CadDiaPonte, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuCadOpc", 12).Enabled = False
                        End If
                    End If

                Case "OPERACAO"
                    If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                        CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperacao").Enabled = False
                        CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("IMPORTAAFD").Enabled = False
                        CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("PROCESSA").Enabled = False
                        CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("CPONTO").Enabled = False
                        CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("PARAMETRO").Enabled = False
                        CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("COMPET").Enabled = False
                        wAux = 1
                    Else
                        wAux = 0
                    End If
                Case "IMPARQAFD"
                    If wAux = 0 Then
                        A_Priv.Parametros = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperOpc", 0).Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("IMPORTAAFD").Enabled = False
                        End If
                    End If

                Case "LSTMRCIMP"
                    ' LSTMRCIMP is copied into A_Priv before the wAux test, so the field is filled
                    ' even when the OPERACAO group is closed. ESCSRVTURM, ESCSRV and HISTHORAR
                    ' through MARCPENDTE do the same.
                    A_Priv.LSTMRCIMP = A_Rec(I).Privilegio
                    If wAux = 0 Then
                        A_Priv.LSTMRCIMP = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperOpc", 1).Enabled = False
                        End If
                    End If

                Case "PROCESSAM"
                    If wAux = 0 Then
                        A_Priv.PROCESSAM = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperOpc", 2).Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("PROCESSA").Enabled = False
                        End If
                    End If

                Case "LISTAOCORR"
                    If wAux = 0 Then
                        A_Priv.LISTAOCORR = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperOpc", 3).Enabled = False
                        End If
                    End If
                ' MENSAL acts as a sub-header. wRes becomes 1 when it fails, or when the OPERACAO
                ' group is already closed, and LISTAAPURA, EXPFOLHA and BCOHORAS are then skipped.
                Case "MENSAL"
                    If wAux = 0 Then
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperOpc", 5).Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("LISTAPURA").Enabled = False
                            wRes = 1
                        Else
                            wRes = 0
                        End If
                    Else
                        wRes = 1
                    End If
                Case "LISTAAPURA"
                    If wRes = 0 Then
                        A_Priv.LISTAAPURA = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperProcOpc", 0).Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("LISTAPURA").Enabled = False
                        End If
                    End If
                Case "EXPFOLHA"
                    If wRes = 0 Then
                        A_Priv.EXPFOLHA = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperProcOpc", 1).Enabled = False
                        End If
                    End If
                Case "BCOHORAS"
                    If wRes = 0 Then
                        A_Priv.BancoHoras = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperProcOpc", 2).Enabled = False
                        End If
                    End If
                ' CPONTO goes back to wAux, so it depends only on the OPERACAO header and not on
                ' the MENSAL result in wRes.
                Case "CPONTO"
                    If wAux = 0 Then
                        A_Priv.CPONTO = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperOpc", 7).Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("CPONTO").Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuRelatOpc", 14).Enabled = False
                        End If
                    End If

                Case "PARAM"
                    If wAux = 0 Then
                        ' PARAM writes A_Priv.Parametros, the same field IMPARQAFD wrote earlier,
                        ' so when both run the PARAM value is the one that remains.
                        A_Priv.Parametros = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperOpc", 8).Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("PARAMETRO").Enabled = False
                        End If
                    End If

                ' ESCALA recomputes wRes for its own members TURMAESCAL, ESCSRVTURM and ESCSRV, in
                ' the same way MENSAL does for its group.
                Case "ESCALA"
                    If wAux = 0 Then
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperOpc", 10).Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("ESCALA").Enabled = False
                            wRes = 1
                        Else
                            wRes = 0
                        End If
                    Else
                        wRes = 1
                    End If
                Case "TURMAESCAL"
                    If wRes = 0 Then
                        A_Priv.TurmaEscala = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperEscOpc", 0).Enabled = False
                        End If
                    End If
                Case "ESCSRVTURM"
                    A_Priv.EscServTurma = A_Rec(I).Privilegio
                    If wRes = 0 Then
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperEscOpc", 1).Enabled = False
                        End If
                    End If
                Case "ESCSRV"
                    A_Priv.EscServ = A_Rec(I).Privilegio
                    If wRes = 0 Then
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperEscOpc", 2).Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("ESCALA").Enabled = False
                        End If
                    End If

                Case "HISTHORAR"
                    A_Priv.HISTHORAR = A_Rec(I).Privilegio
                    If wAux = 0 Then
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperOpc", 12).Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperOpc", 19).Enabled = False
                        End If
                    End If
                Case "ABONOCOLET"
                    A_Priv.ABONOCOLET = A_Rec(I).Privilegio
                    If wAux = 0 Then
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperOpc", 13).Enabled = False
                        End If
                    End If
                Case "COMPET"
                    A_Priv.Competencia = A_Rec(I).Privilegio
                    If wAux = 0 Then
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperOpc", 16).Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("Toolbar").Buttons("COMPET").Enabled = False
                        End If
                    End If
                Case "ALTCOLHOR"
                    A_Priv.ALTCOLHOR = A_Rec(I).Privilegio
                    If wAux = 0 Then
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperOpc", 17).Enabled = False
                        End If
                    End If
                Case "MARCPENDTE"
                    A_Priv.MARCPENDTE = A_Rec(I).Privilegio
                    If wAux = 0 Then
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuOperOpc", 18).Enabled = False
                        End If
                    End If

                Case "UTILITS"
                    ' UTILITS starts a new group and resets wAux, so a closed OPERACAO group has
                    ' no effect on the utility entries.
                    If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                        CType(FMDI, VBLibrary.VB6Form).Controls6("mnuUtilitarios").Enabled = False
                        wAux = 1
                    Else
                        wAux = 0
                    End If

                Case "GERACRACHA"
                    If wAux = 0 Then
                        A_Priv.GERACRACHA = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuUtilOpc", 1).Enabled = False
                        End If
                    End If
                Case "ATRBCRACHA"
                    If wAux = 0 Then
                        A_Priv.ATRBCRACHA = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuUtilOpc", 2).Enabled = False
                        End If
                    End If
                Case "IMPCRACHA"
                    If wAux = 0 Then
                        A_Priv.IMPCRACHA = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuUtilOpc", 3).Enabled = False
                        End If
                    End If
                Case "GERARQAFDT"
                    If wAux = 0 Then
                        A_Priv.GERARQAFDT = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuUtilOpc", 5).Enabled = False
                        End If
                    End If

                Case "GERAACJEF"
                    If wAux = 0 Then
                        A_Priv.GERAACJEF = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuUtilOpc", 6).Enabled = False
                        End If
                    End If
                Case "GERAHISHOR"
                    If wAux = 0 Then
                        A_Priv.GERAHISHOR = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuUtilOpc", 7).Enabled = False
                        End If
                    End If
                Case "CONVNAOREP"
                    If wAux = 0 Then
                        A_Priv.CONVNAOREP = A_Rec(I).Privilegio
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuUtilOpc", 9).Enabled = False
                        End If
                    End If

                Case "RELAT"
                    If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priVisualização, 1) Then
                        CType(FMDI, VBLibrary.VB6Form).Controls6("mnuRelat").Enabled = False

                        wAux = 1
                    Else
                        wAux = 0
                    End If
                Case "RELOCOR"
                    ' Report members are checked against priListagem, while the RELAT header
                    ' itself uses priVisualização.
                    If wAux = 0 Then
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priListagem, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuRelatOpc", 1).Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuRelatOpc", 9).Enabled = False
                        End If
                    End If
                Case "RELIMGCP"
                    If wAux = 0 Then
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priListagem, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuRelatOpc", 3).Enabled = False
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuRelatOpc", 13).Enabled = False
                        End If
                    End If
                Case "RELBCOHORA"
                    If wAux = 0 Then
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priListagem, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuRelatOpc", 5).Enabled = False
                        End If
                    End If
                Case "RELAUSEN"
                    If wAux = 0 Then
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priListagem, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuRelatOpc", 6).Enabled = False
                        End If
                    End If
                Case "RELJORN"
                    If wAux = 0 Then
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priListagem, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuRelatOpc", 8).Enabled = False
                        End If
                    End If
                Case "RELAUDIT"
                    If wAux = 0 Then
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priListagem, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuRelatOpc", 10).Enabled = False
                        End If
                    End If
                Case "RELESP"
                    If wAux = 0 Then
                        If Not CR_f76ChecaUsrPriv(A_Rec(I).Privilegio, priListagem, 1) Then
                            CType(FMDI, VBLibrary.VB6Form).Controls6("mnuRelatOpc", 16).Enabled = False
                        End If
                    End If
            End Select

            DoEvents6()
        Next I
L0:
        oSeg = Nothing
        ' A_Rec is erased on every exit path, so only A_Priv and the control states persist after
        ' this function.
        Erase6(A_Rec)
        Exit Function
L194:
        ' Any error, such as an unknown control or button name, resumes at the next statement, so
        ' the remaining checks still run and the result stays True.
        Resume Next
    End Function

    Public Function CR_f77ValidaIP(ByVal pEndIP As String) As Boolean
        Dim wTamStr As Short
        Dim wPosI As Short
        Dim wPosPonto As Short
        Dim wVetStr(4) As String
        Dim wOk As Boolean
        Dim wAux As String
        Dim wInd As Short

        wTamStr = Len6(pEndIP)
        wAux = ""

        If wTamStr = 0 Then
            CR_f77ValidaIP = False
            Exit Function
        End If

        wOk = True
        wPosI = 1
        wInd = 0

        Do While True
            wPosPonto = InStr(wPosI, pEndIP, ".")

            If wPosPonto <> 0 Then
                wVetStr(wInd) = Mid(pEndIP, wPosI, wPosPonto - wPosI)
                wInd = wInd + 1
                wPosI = wPosPonto + 1
            Else
                ' The text after the last dot runs to the end of the string: wTamStr + 1 - wPosI
                ' is exactly the count of remaining characters.
                wVetStr(wInd) = Mid(pEndIP, wPosI, wTamStr + 1 - wPosI)
                Exit Do
            End If

            ' Stopping once wInd passes 3 ends the scan for inputs with more than three dots; the
            ' wInd = 3 test below then rejects them.
            If wInd > 3 Then
                Exit Do
            End If
        Loop

        If wInd = 3 Then
            For wPosI = 0 To 3
                If Not IsNumeric6(wVetStr(wPosI)) Then
                    wOk = False
                    Exit For
                End If
                ' CDbl takes any numeric part, so a value outside 0 to 255, such as 40000, gives
                ' False.
                If CDbl(wVetStr(wPosI)) < 0 Or CDbl(wVetStr(wPosI)) > 255 Then
                    wOk = False
                    Exit For
                End If
            Next wPosI
        Else
            wOk = False
        End If

        CR_f77ValidaIP = wOk
    End Function

    ''' <summary>
    ''' Builds a point-parameter record for a company from o77CadParametro. If the company has no
    ''' stored parameters, a record with fixed defaults is returned. Otherwise each parameter's
    ''' Codigo selects the field that receives its Valor, and fields with no stored row keep what a
    ''' new o77RegParametro holds. On error the message is shown and the function returns Nothing,
    ''' because the final assignment is skipped.
    ''' </summary>
    Public Function CR_f77GetParamPonto(ByRef pCodEmp As String) As o77RegParametro
        On Error GoTo L1

        Dim wCadParam As New o77CadParametro
        Dim wRegParam As New o77RegParametro
        Dim wParam As o77Parametro

        ' pCodEmp is ByRef, so an empty code also becomes "000" in the caller's variable.
        If pCodEmp = "" Then
            pCodEmp = "000"
        End If

        With wCadParam
            .BDClasse = HSIS.BDClasse
            .BDConexao = HSIS.BDConexao
            .Carrega(pCodEmp, 0)
            If .Parametros.Count = 0 Then
                ' Default set: AtrasoMaximo and the three early/late maximums are 5,
                ' CrachaNumDigitos is 20, TempoAtualizacao is 10, DiretorioAtualizacao is
                ' HSIS.DiretorioTemp and ESCALAHorasNormalExtra is 1. Most other flags are 0 and
                ' most text fields are empty.
                wRegParam = New o77RegParametro
                wRegParam.AtrasoMaximo = 5
                wRegParam.CrachaNumDigitos = 20
                wRegParam.CrachaUsaDV = 0
                wRegParam.DiaFechamPonto = 0
                wRegParam.RubricaContFaltas = 0
                wRegParam.GeraPerdaDSR = 0
                wRegParam.FormasPerdaDSR = 0
                wRegParam.EntradaAntecipadaMáxima = 5
                wRegParam.SaídaAntecipadaMáxima = 5
                wRegParam.SaídaPostergadaMáxima = 5
                wRegParam.DiretorioAtualizacao = HSIS.DiretorioTemp
                wRegParam.TempoAtualizacao = 10
                wRegParam.UsaServidorAtualizacao = 0
                wRegParam.UsaIdentFolgaEferiado = 0
                wRegParam.UsaIdentIntervaloNusu = 0
                wRegParam.ESCALAHorasNormalExtra = 1
                wRegParam.UsaContadorDiasDSRFolga = 0
                wRegParam.PrazoEdMarcacoes = 0
                wRegParam.TipoAbragOcor = 0
                wRegParam.DescontaInterv = 0
                wRegParam.HorasMinDesc = 0
                wRegParam.HorasAdescontar = 0
                wRegParam.UsaRateio = 0
                wRegParam.UsaGpsPWEB = 0
                wRegParam.PrazoEdMarcacoesFim = 0
                wRegParam.UsaIdentIntervaloNusuFlex = 0
                wRegParam.GrupodeRubricasEspelhoPto = 0
                wRegParam.Owner = ""
                wRegParam.DiretorioConex = ""
                wRegParam.HoraNotInicio = 1320
                wRegParam.HoraNotFim = 300
                wRegParam.UsaHorNotExtendida = 0
                wRegParam.BcoHorasFolha = ""
                wRegParam.BcoHorasSaldoNeg = ""
                wRegParam.BcoHorasSaldoPos = ""
                wRegParam.BcoHorasAtualNeg = ""
                wRegParam.BcoHorasAtualPos = ""
                wRegParam.BcoHorasPagoNeg = ""
                wRegParam.BcoHorasPagoPos = ""
                wRegParam.ExcluiOcor34 = 0
                wRegParam.UsaToleranciaFlexivel = 0
                wRegParam.ToleranciaFlexAtraso = 0
                wRegParam.ToleranciaFlexExtra = 0
                wRegParam.UsaToleranciaDiaria = 0
                wRegParam.ToleranciaDiaria = 0
                wRegParam.JustificativaPadrao = 0
                wRegParam.UsaToleranciaDiariaTotal = 0
                wRegParam.DependeAprovacaoPWEB = 0
                wRegParam.DependeAprovacaoPortal = 0
                wRegParam.HorasCompAtualNeg = ""
                wRegParam.HorasCompAtualPos = ""
                wRegParam.HorasCompPagoNeg = ""
                wRegParam.HorasCompPagoPos = ""
                wRegParam.HorasCompSaldoNeg = ""
                wRegParam.HorasCompSaldoPos = ""
                wRegParam.GeraInterjornada = 0
                wRegParam.IntervaloNotFixo = 0
                wRegParam.JustificativaAutomatica = 0
                wRegParam.ToleranciaMudaFlexFixo = 0
                wRegParam.TipoInterPreAssinalado = 0
                wRegParam.SeparaIntervaloNusu = 0
                wRegParam.UsaLimiteCHDiaria = 0
                wRegParam.HorasLimiteCHDiaria = 0
                wRegParam.FaltasDetalhadasMov = 0
                wRegParam.GeraAdicNotEstFlex = 0
                wRegParam.GrupoRubricaBH = 0
                wRegParam.UsaQuadroBHComp = 0
                wRegParam.PermiteProcFuturo = 0
                wRegParam.GeraInterjornadaEscala = 0
            Else
                ' Codes 35 and 72, and any code above 74, have no Case and are ignored. Numeric
                ' fields go through CShort, so a non-numeric or out-of-range Valor raises an error
                ' that ends at L1.
                For Each wParam In .Parametros
                    Select Case wParam.Codigo
                        Case 1
                            wRegParam.CrachaNumDigitos = CShort(wParam.Valor)
                        Case 2
                            wRegParam.CrachaUsaDV = CShort(wParam.Valor)
                        Case 3
                            wRegParam.DiaFechamPonto = CShort(wParam.Valor)
                        Case 4
                            wRegParam.AtrasoMaximo = CShort(wParam.Valor)
                        Case 5
                            wRegParam.RubricaContFaltas = CShort(wParam.Valor)
                        Case 6
                            wRegParam.GeraPerdaDSR = CShort(wParam.Valor)
                        Case 7
                            wRegParam.FormasPerdaDSR = CShort(wParam.Valor)
                        Case 8
                            wRegParam.CompensaIntervalo = CShort(wParam.Valor)
                        Case 9
                            wRegParam.IntervaloEntreMarcas = CShort(wParam.Valor)
                        Case 10
                            wRegParam.SaídaAntecipadaMáxima = CShort(wParam.Valor)
                        Case 11
                            wRegParam.EntradaAntecipadaMáxima = CShort(wParam.Valor)
                        Case 12
                            wRegParam.SaídaPostergadaMáxima = CShort(wParam.Valor)
                        Case 13
                            wRegParam.DiretorioAtualizacao = wParam.Valor
                        Case 14
                            wRegParam.TempoAtualizacao = CShort(wParam.Valor)
                        Case 15
                            wRegParam.UsaServidorAtualizacao = CShort(wParam.Valor)
                        Case 16
                            wRegParam.UsaIdentFolgaEferiado = CShort(wParam.Valor)
                        Case 17
                            wRegParam.UsaIdentIntervaloNusu = CShort(wParam.Valor)
                        Case 18
                            wRegParam.ESCALAHorasNormalExtra = CShort(wParam.Valor)
                        Case 19
                            wRegParam.UsaContadorDiasDSRFolga = CShort(wParam.Valor)
                        Case 20
                            wRegParam.PrazoEdMarcacoes = CShort(wParam.Valor)
                        Case 21
                            wRegParam.TipoAbragOcor = CShort(wParam.Valor)
                        Case 22
                            wRegParam.DescontaInterv = CShort(wParam.Valor)
                        Case 23
                            wRegParam.HorasMinDesc = CShort(wParam.Valor)
                        Case 24
                            wRegParam.HorasAdescontar = CShort(wParam.Valor)
                        Case 25
                            wRegParam.UsaRateio = CShort(wParam.Valor)
                        Case 26
                            wRegParam.PrazoEdMarcacoesFim = CShort(wParam.Valor)
                        Case 27
                            wRegParam.UsaIdentIntervaloNusuFlex = CShort(wParam.Valor)
                        Case 28
                            wRegParam.UsaIdentIntervaloExtrapolado = CShort(wParam.Valor)
                        Case 29
                            wRegParam.GrupodeRubricasEspelhoPto = CShort(wParam.Valor)
                        Case 30
                            wRegParam.Owner = wParam.Valor
                        Case 31
                            wRegParam.DiretorioConex = wParam.Valor
                        Case 32
                            wRegParam.HoraNotInicio = CShort(wParam.Valor)
                        Case 33
                            wRegParam.HoraNotFim = CShort(wParam.Valor)
                        Case 34
                            wRegParam.UsaHorNotExtendida = CShort(wParam.Valor)
                        Case 36
                            wRegParam.BcoHorasFolha = wParam.Valor
                        Case 37
                            wRegParam.BcoHorasSaldoNeg = wParam.Valor
                        Case 38
                            wRegParam.BcoHorasSaldoPos = wParam.Valor
                        Case 39
                            wRegParam.BcoHorasAtualNeg = wParam.Valor
                        Case 40
                            wRegParam.BcoHorasAtualPos = wParam.Valor
                        Case 41
                            wRegParam.ExcluiOcor34 = CShort(wParam.Valor)
                        Case 42
                            wRegParam.UsaToleranciaFlexivel = CShort(wParam.Valor)
                        Case 43
                            wRegParam.ToleranciaFlexAtraso = CShort(wParam.Valor)
                        Case 44
                            wRegParam.ToleranciaFlexExtra = CShort(wParam.Valor)
                        Case 45
                            wRegParam.BcoHorasPagoNeg = wParam.Valor
                        Case 46
                            wRegParam.BcoHorasPagoPos = wParam.Valor
                        Case 47
                            wRegParam.UsaToleranciaDiaria = CShort(wParam.Valor)
                        Case 48
                            wRegParam.ToleranciaDiaria = CShort(wParam.Valor)
                        Case 49
                            wRegParam.JustificativaPadrao = CShort(wParam.Valor)
                        Case 50
                            wRegParam.UsaToleranciaDiariaTotal = CShort(wParam.Valor)
                        Case 51
                            wRegParam.DependeAprovacaoPWEB = CShort(wParam.Valor)
                        Case 52
                            wRegParam.DependeAprovacaoPortal = CShort(wParam.Valor)
                        Case 53
                            wRegParam.HorasCompSaldoNeg = wParam.Valor
                        Case 54
                            wRegParam.HorasCompSaldoPos = wParam.Valor
                        Case 55
                            wRegParam.HorasCompAtualNeg = wParam.Valor
                        Case 56
                            wRegParam.HorasCompAtualPos = wParam.Valor
                        Case 57
                            wRegParam.HorasCompPagoNeg = wParam.Valor
                        Case 58
                            wRegParam.HorasCompPagoPos = wParam.Valor
                        Case 59
                            wRegParam.GeraInterjornada = CShort(wParam.Valor)
                        Case 60
                            wRegParam.IntervaloNotFixo = CShort(wParam.Valor)
                        Case 61
                            wRegParam.JustificativaAutomatica = CShort(wParam.Valor)
                        Case 62
                            wRegParam.ToleranciaMudaFlexFixo = CShort(wParam.Valor)
                        Case 63
                            wRegParam.TipoInterPreAssinalado = CShort(wParam.Valor)
                        Case 64
                            wRegParam.SeparaIntervaloNusu = CShort(wParam.Valor)
                        Case 65
                            wRegParam.UsaLimiteCHDiaria = CShort(wParam.Valor)
                        Case 66
                            wRegParam.HorasLimiteCHDiaria = CShort(wParam.Valor)
                        Case 67
                            wRegParam.FaltasDetalhadasMov = CShort(wParam.Valor)
                        Case 68
                            wRegParam.GeraAdicNotEstFlex = CShort(wParam.Valor)
                        Case 69
                            wRegParam.GrupoRubricaBH = CShort(wParam.Valor)
                        Case 70
                            wRegParam.UsaQuadroBHComp = CShort(wParam.Valor)
                        Case 71
                            wRegParam.UsaGpsPWEB = CShort(wParam.Valor)
                        Case 73
                            wRegParam.PermiteProcFuturo = CShort(wParam.Valor)
                        Case 74
                            wRegParam.GeraInterjornadaEscala = CShort(wParam.Valor)
                    End Select
                Next wParam
            End If
        End With
        CR_f77GetParamPonto = wRegParam
L0:
        wCadParam = Nothing
        Exit Function
L1:
        CR_s77ExibeMsg(Err, "Busca Parâmetros do Ponto")
        Resume L0
        Resume
    End Function

    ''' <summary>
    ''' Overlays the parameters that CarregaSind loads for pCodSind onto the shared oRegParam. Only
    ''' codes 4, 8 to 12, 22 to 24, 32 and 33 are applied; all other fields keep the values loaded
    ''' for the company. The function works by side effect, so oRegParam must already hold a record.
    ''' </summary>
    Public Function CR_f77GetParamPontoSind(ByVal pCodSind As String) As Object
        On Error GoTo L1

        Dim wCadParam As New o77CadParametro
        Dim wParam As o77Parametro

        With wCadParam
            .BDClasse = HSIS.BDClasse
            .BDConexao = HSIS.BDConexao
            .CarregaSind(pCodSind)
            ' When CarregaSind finds no rows, oRegParam is left exactly as it was.
            If .Parametros.Count > 0 Then
                For Each wParam In .Parametros
                    Select Case wParam.Codigo
                        Case 4
                            oRegParam.AtrasoMaximo = CShort(wParam.Valor)
                        Case 8
                            oRegParam.CompensaIntervalo = CShort(wParam.Valor)
                        Case 9
                            oRegParam.IntervaloEntreMarcas = CShort(wParam.Valor)
                        Case 10
                            oRegParam.SaídaAntecipadaMáxima = CShort(wParam.Valor)
                        Case 11
                            oRegParam.EntradaAntecipadaMáxima = CShort(wParam.Valor)
                        Case 12
                            oRegParam.SaídaPostergadaMáxima = CShort(wParam.Valor)
                        Case 22
                            oRegParam.DescontaInterv = CShort(wParam.Valor)
                        Case 23
                            oRegParam.HorasMinDesc = CShort(wParam.Valor)
                        Case 24
                            oRegParam.HorasAdescontar = CShort(wParam.Valor)
                        Case 32
                            oRegParam.HoraNotInicio = CShort(wParam.Valor)
                        Case 33
                            oRegParam.HoraNotFim = CShort(wParam.Valor)
                    End Select
                Next wParam
            End If
        End With
L0:
        wCadParam = Nothing
        Exit Function
L1:
        ' On error the message is shown, and any fields already overwritten keep their new values.
        CR_s77ExibeMsg(Err, "Busca Parâmetros do Ponto (Sindicato)")
        Resume L0
        Resume
    End Function

    ''' <summary>
    ''' Turns eight characters laid out as ddmmyyyy into dd/mm/yyyy. Input shorter than 8 characters
    ''' comes back trimmed. Longer input is cut to 8, so the year is whatever four characters follow
    ''' the month.
    ''' </summary>
    Public Function CR_f77FormataData(ByVal pData As String) As String
        Dim wData As String
        Dim wAux, wDia, wMes, wAno As String

        CR_f77FormataData = ""
        wData = Trim(pData)
        wDia = ""
        wMes = ""
        wAno = ""
        CR_f77FormataData = wData
        If Len6(wData) < 8 Or wData = "" Then
            Exit Function
        End If
        If Len6(wData) > 8 Then wData = Left(wData, 8)
        wDia = Format6(Left(wData, 2), "0#", 0, 0)
        ' If any part is not numeric, the result is the trimmed but uncut input assigned at the
        ' start.
        If Not IsNumeric6(wDia) Then GoTo L0
        wMes = Format6(Mid(wData, 3, 2), "0#", 0, 0)
        If Not IsNumeric6(wMes) Then GoTo L0
        wAno = Mid(wData, 5)
        If Not IsNumeric6(wAno) Then GoTo L0
        CR_f77FormataData = wDia & "/" & wMes & "/" & wAno
        ' A result that oLib.CR_fIsDate rejects is replaced by the 8-character cut input; e.g.
        ' "12345678" gives "12/34/5678", fails the check, and "12345678" is returned.
        If Not oLib.CR_fIsDate(CR_f77FormataData) Then CR_f77FormataData = wData
L0:
    End Function

    ''' <summary>
    ''' Reverse of CR_f77FormataData: text of at least 10 characters with slashes at positions 3 and
    ''' 6 loses the slashes and becomes ddmmyyyy, after being cut to 10 characters. Text that is too
    ''' short or lacks the slashes comes back trimmed.
    ''' </summary>
    Public Function CR_f77DesformataData(ByVal pData As String) As String
        Dim wData As String
        Dim wAux, wDia, wMes, wAno As String

        CR_f77DesformataData = ""
        wData = Trim(pData)
        wDia = ""
        wMes = ""
        wAno = ""
        CR_f77DesformataData = wData
        If Len6(wData) < 10 Or wData = "" Then
            Exit Function
        End If
        If Mid(wData, 3, 1) <> "/" Or Mid(wData, 6, 1) <> "/" Then GoTo L0
        If Len6(wData) > 10 Then wData = Left(wData, 10)

        ' This assignment only stands when a later part is not numeric. Numeric parts are returned
        ' without slashes even if CR_fIsDate rejected them, so "12/34/5678" gives "12345678".
        If Not oLib.CR_fIsDate(wData) Then CR_f77DesformataData = wData

        wDia = Format6(Left(wData, 2), "0#", 0, 0)
        If Not IsNumeric6(wDia) Then GoTo L0
        wMes = Format6(Mid(wData, 4, 2), "0#", 0, 0)
        If Not IsNumeric6(wMes) Then GoTo L0
        wAno = Mid(wData, 7)
        If Not IsNumeric6(wAno) Then GoTo L0
        CR_f77DesformataData = wDia & wMes & wAno

L0:
    End Function

    ''' <summary>
    ''' Changes only text longer than 11 characters that starts with "0": the first character is
    ''' dropped and the next 11 are kept, so "012345678901" becomes "12345678901". A 13-character
    ''' input also loses its last character. All other input passes through unchanged.
    ''' </summary>
    Public Function CR_f77TrataPIS(ByVal pPIS As String) As String
        ' Tira o zero da inicio qdo existir

        If Len6(pPIS) > 11 And Left(pPIS, 1) = "0" Then
            CR_f77TrataPIS = Mid(pPIS, 2, 11)
        Else
            CR_f77TrataPIS = pPIS
        End If

    End Function

    ''' <summary>
    ''' Returns a time as four digits hhmm: "08:30" and "08:30:15" both give "0830", and a
    ''' four-character "0830" is first rebuilt as "08:30". Lengths are measured on the untrimmed
    ''' argument. Text shorter than 5 characters with ":" in position 3 jumps to L0 before any
    ''' assignment, so the function returns Nothing.
    ''' </summary>
    Public Function CR_f77DesformataHora(ByVal pHora As String) As String
        Dim wHora As String
        Dim wAux, wHoras, wMinutos As String

        wAux = ""
        wHora = Trim(pHora)
        wHoras = ""
        wMinutos = ""
        wAux = wHora
        If Len6(pHora) < 5 Then
            If Mid(pHora, 3, 1) <> ":" Then
                wHora = Left(pHora, 2) & ":" & Right(pHora, 2)
            Else
                GoTo L0
            End If
        Else
            If Len6(pHora) > 5 Then wHora = Left(pHora, 5)
        End If
        wHoras = Left(wHora, 2)
        wMinutos = Right(wHora, 2)
        wAux = Format6(wHoras, "0#", 0, 0) & Format6(wMinutos, "0#", 0, 0)
        CR_f77DesformataHora = wAux
L0:
    End Function

    ''' <summary>
    ''' Lays out a seven-column grid of folhas. The row count is the control height divided by 255,
    ''' so a height of 2550 gives 10 rows. Column 3 ("?") is the cell sCarregaVetorFolha compares
    ''' with picOk to find selected rows, and that routine reads columns 0, 1, 4, 5 and 6 by
    ''' position, so the two must stay in step.
    ''' </summary>
    Public Sub sMontaGridFolha(ByRef pObj As Object)
        pObj.Rows = pObj.Height / 255
        pObj.Cols = 7
        pObj.ColWidth(0) = 750
        pObj.ColWidth(1) = 750
        pObj.ColWidth(2) = 4500
        pObj.ColWidth(3) = 300
        pObj.ColWidth(4) = 1245
        pObj.ColWidth(5) = 1245
        pObj.ColWidth(6) = 770

        pObj.FixedAlignment(0) = 4
        pObj.FixedAlignment(1) = 4
        pObj.FixedAlignment(2) = 2
        pObj.FixedAlignment(3) = 2
        pObj.FixedAlignment(4) = 4
        pObj.FixedAlignment(5) = 4
        pObj.FixedAlignment(6) = 4

        pObj.Row = 0
        pObj.Col = 0
        pObj.Text = "Empresa"
        pObj.Col = 1
        pObj.Text = "Folha"
        pObj.Col = 2
        pObj.Text = "Denominação"
        pObj.Col = 3
        pObj.Text = "?"
        pObj.Col = 4
        pObj.Text = "Inic. Vig."
        pObj.Col = 5
        pObj.Text = "Fim Vig."
        pObj.Col = 6
        pObj.Text = "Carac."
    End Sub

    ''' <summary>
    ''' Rebuilds vFolha from pFrm.grCot, taking every row below the header whose column-3 picture is
    ''' the form's picOk picture. Each marked row adds one entry, so three marked rows leave indexes
    ''' 1 to 3. pFrm is used late-bound and must expose grCot and picOk.
    ''' </summary>
    Public Sub sCarregaVetorFolha(ByRef pFrm As VBLibrary.VB6Form)
        On Error GoTo L1
        Dim wI As Short
        Dim wQtd As Short
        Dim wCodRetorno As Short
        wQtd = 0
        ' ReDim discards the previous selection; index 0 is never filled.
        ReDim vFolha(0)

        For wI = 1 To CObj(pFrm).grCot.Rows - 1
            CObj(pFrm).grCot.Row = wI
            CObj(pFrm).grCot.Col = 3
            If CObj(pFrm).grCot.CellPicture = CObj(pFrm).picOk.Picture Then
                wQtd = wQtd + 1
                ReDim Preserve vFolha(wQtd)
                CObj(pFrm).grCot.Col = 0
                vFolha(wQtd).CodEmpresa = CObj(pFrm).grCot.Text
                CObj(pFrm).grCot.Col = 1
                ' Dots are stripped from the folha code, so "1.2" is stored as "12";
                ' CR_fGetTipoFolha then receives the trimmed result.
                vFolha(wQtd).TipoFolhaSecund = Replace(CObj(pFrm).grCot.Text, ".", "")
                CObj(pFrm).grCot.Col = 4
                vFolha(wQtd).DtInicVigencia = CObj(pFrm).grCot.Text
                CObj(pFrm).grCot.Col = 5
                vFolha(wQtd).DtFimVigencia = CObj(pFrm).grCot.Text
                CObj(pFrm).grCot.Col = 6 'Atributos numéricos
                ' TipoFolha must be set before CaracFolha because CR_fCaracFolhaNum takes it as
                ' input; Col was moved to 6 just above, so Text reads the characteristics cell.
                vFolha(wQtd).TipoFolha = oModObj.CR_fGetTipoFolha(P_EmpTpFolha, Trim(vFolha(wQtd).TipoFolhaSecund))
                vFolha(wQtd).CaracFolha = CR_fCaracFolhaNum(CObj(pFrm).grCot.Text, vFolha(wQtd).TipoFolha)
            End If
        Next wI
L0:
        Exit Sub
L1:
        ' If oErr.CR_TrataErros answers Ignorar, the failing statement is skipped and loading
        ' continues; any other answer stops the loop and keeps the entries already added.
        wCodRetorno = oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Sub: sCarregaVetorFolha")
        If wCodRetorno = CR_RetDesc.Ignorar Then Resume Next
        Resume L0
    End Sub

    ''' <summary>
    ''' Rebuilds this station's rows of CPA_OCORRENCIA_TMP from CPA_OCORRENCIA rows with Habilitado
    ''' = 0, in steps from least to most specific so that later steps overwrite earlier ones. Base
    ''' rows, with SINDICATO 'XXX' and TpPessoa 'XX', are inserted for every combination. Rows
    ''' specific in one key then update all their matching combinations, and rows specific in both
    ''' keys update their exact combination last. oRegParam must be set, since TipoAbragOcor picks
    ''' the variant.
    ''' </summary>
    Public Sub sGeraTabDetalhe(Optional ByRef NroEst As Integer = 0)
        On Error GoTo L1

        Dim rsRec1 As ADODB.Recordset
        Dim rsRec2 As ADODB.Recordset
        Dim rsRec3 As ADODB.Recordset
        Dim rsRec4 As ADODB.Recordset
        Dim wSQL As String = ""
        Dim wIns As String = ""
        Dim wTexto As String = ""
        Dim NroEstacao As Integer

        ' A positive NroEst selects that station; 0 or less uses HSIS.NroEstacao. Rows of other
        ' stations are never touched.
        If NroEst > 0 Then
            NroEstacao = NroEst
        Else
            NroEstacao = HSIS.NroEstacao
        End If

        ' Deleting first makes each call start from an empty set for the station, so rebuilding
        ' twice gives the same table.
        wSQL = "Delete from CPA_OCORRENCIA_TMP where NroEstacao = " & CStr(NroEstacao)

        HSIS.BDConexao.Execute(wSQL, , ADODB.ExecuteOptionEnum.adOptionUnspecified)

        ' The cross joins copy each base row once per TIPO_PESSOA code and once per CPA_LOTACAO
        ' depara value (enLotDP) or per sindicato code (other settings). For example, 3 base rows,
        ' 4 person types and 5 sindicatos give 60 rows.
        If oRegParam.TipoAbragOcor = enTipoAbragOcor.enLotDP Then
            wSQL = "Insert into CPA_OCORRENCIA_TMP (NroEstacao,Codigo,Sindicato,TpPessoa,Descricao,Duracao,Opcional,CodRubrica,CausaExcecao) "
            wSQL = wSQL & " select " & CStr(NroEstacao) & ", Codigo, depara, tppCodTipoPessoa, Descricao, Duracao, Opcional, CodRubrica, CausaExcecao "
            wSQL = wSQL & " from CPA_OCORRENCIA, TIPO_PESSOA, CPA_LOTACAO where SINDICATO = 'XXX' and TpPessoa = 'XX'"
            wSQL = wSQL & " and Habilitado = 0"
        Else
            wSQL = "Insert into CPA_OCORRENCIA_TMP (NroEstacao,Codigo,Sindicato,TpPessoa,Descricao,Duracao,Opcional,CodRubrica,CausaExcecao) "
            wSQL = wSQL & " select " & CStr(NroEstacao) & ", Codigo, sinCodSindicato, tppCodTipoPessoa, Descricao, Duracao, Opcional, CodRubrica, CausaExcecao "
            wSQL = wSQL & " from CPA_OCORRENCIA, TIPO_PESSOA, SINDICATO where SINDICATO = 'XXX' and TpPessoa = 'XX'"
            wSQL = wSQL & " and Habilitado = 0"
        End If
        HSIS.BDConexao.Execute(wSQL, , ADODB.ExecuteOptionEnum.adOptionUnspecified)

        ' Source of the second step: with TipoAbragOcor 0 or enLotDP, rows with a specific
        ' SINDICATO and the base TpPessoa; with any other value, rows with the base SINDICATO and
        ' a specific TpPessoa.
        wSQL = "Select * from CPA_OCORRENCIA "
        If oRegParam.TipoAbragOcor = 0 Then
            wSQL = wSQL & " where SINDICATO <> 'XXX' and TpPessoa = 'XX'"
        Else
            If oRegParam.TipoAbragOcor = enTipoAbragOcor.enLotDP Then
                wSQL = wSQL & " where SINDICATO <> 'XXX' and TpPessoa = 'XX'"
            Else
                wSQL = wSQL & " where SINDICATO = 'XXX' and TpPessoa <> 'XX'"
            End If
        End If
        wSQL = wSQL & " and Habilitado = 0"

        rsRec1 = HSIS.BDConexao.Execute(wSQL, , ADODB.CommandTypeEnum.adCmdText + ADODB.FieldAttributeEnum.adFldUnspecified)

        Do While Not rsRec1.EOF
            ' Each sindicato-specific row is written to every person type under its SINDICATO.
            ' Under enLotDP, that SINDICATO is matched against the depara values inserted above.
            If oRegParam.TipoAbragOcor = 0 Or oRegParam.TipoAbragOcor = enTipoAbragOcor.enLotDP Then
                wSQL = "Select * from TIPO_PESSOA"
                rsRec2 = HSIS.BDConexao.Execute(wSQL, , ADODB.CommandTypeEnum.adCmdText + ADODB.FieldAttributeEnum.adFldUnspecified)
                Do While Not rsRec2.EOF
                    wSQL = "Update CPA_OCORRENCIA_TMP set Descricao = '" & Replace("" & rsRec1.Fields("Descricao").Value, "'", "''") & "',"
                    wSQL = wSQL & " Duracao = " & rsRec1.Fields("Duracao").Value & ","
                    wSQL = wSQL & " Opcional = " & rsRec1.Fields("Opcional").Value & ","
                    wSQL = wSQL & " CodRubrica = " & rsRec1.Fields("CodRubrica").Value & ","
                    wSQL = wSQL & " CausaExcecao = " & rsRec1.Fields("CausaExcecao").Value
                    wSQL = wSQL & " where NroEstacao = " & CStr(NroEstacao)
                    wSQL = wSQL & " And Codigo = " & rsRec1.Fields("Codigo").Value
                    wSQL = wSQL & " and SINDICATO = '" & rsRec1.Fields("Sindicato").Value & "'"
                    wSQL = wSQL & " and TpPessoa = '" & rsRec2.Fields("tppCodTipoPessoa").Value & "'"

                    ' For Oracle and SQL Server the updates are joined with ";" into one text and
                    ' sent in batches; other database classes run each statement immediately.
                    If HSIS.BDClasse = HConst.ConstBaseOracle Or HSIS.BDClasse = HConst.ConstBaseMSSQLSrv Then
                        wTexto = wTexto & wSQL & ";"
                    Else
                        HSIS.BDConexao.Execute(wSQL, , ADODB.ExecuteOptionEnum.adOptionUnspecified)
                    End If

                    rsRec2.MoveNext()

                    ' A batch is sent once it passes 14000 characters. For Oracle it is wrapped in
                    ' BEGIN ... END; so the statements run as one block.
                    If Len6(wTexto) > 14000 Then
                        wIns = ""
                        If HSIS.BDClasse = HConst.ConstBaseOracle Then
                            wIns = "BEGIN " & wTexto & " END;"
                        Else
                            wIns = wTexto
                        End If
                        HSIS.BDConexao.Execute(wIns, , ADODB.ExecuteOptionEnum.adOptionUnspecified)
                        wTexto = ""
                    End If
                Loop
            Else
                ' Each person-type-specific row is written to every sindicato code listed in the
                ' sindicato table.
                wSQL = "Select * from sindicato"
                rsRec3 = HSIS.BDConexao.Execute(wSQL, , ADODB.CommandTypeEnum.adCmdText + ADODB.FieldAttributeEnum.adFldUnspecified)
                Do While Not rsRec3.EOF
                    wSQL = "Update CPA_OCORRENCIA_TMP set Descricao = '" & Replace("" & rsRec1.Fields("Descricao").Value, "'", "''") & "',"
                    wSQL = wSQL & " Duracao = " & rsRec1.Fields("Duracao").Value & ","
                    wSQL = wSQL & " Opcional = " & rsRec1.Fields("Opcional").Value & ","
                    wSQL = wSQL & " CodRubrica = " & rsRec1.Fields("CodRubrica").Value & ","
                    wSQL = wSQL & " CausaExcecao = " & rsRec1.Fields("CausaExcecao").Value
                    wSQL = wSQL & " where NroEstacao = " & CStr(NroEstacao)
                    wSQL = wSQL & " And Codigo = " & rsRec1.Fields("Codigo").Value
                    wSQL = wSQL & " and SINDICATO = '" & rsRec3.Fields("sinCodSindicato").Value & "'"
                    wSQL = wSQL & " and TpPessoa = '" & rsRec1.Fields("TpPessoa").Value & "'"

                    If HSIS.BDClasse = HConst.ConstBaseOracle Or HSIS.BDClasse = HConst.ConstBaseMSSQLSrv Then
                        wTexto = wTexto & wSQL & ";"
                    Else
                        HSIS.BDConexao.Execute(wSQL, , ADODB.ExecuteOptionEnum.adOptionUnspecified)
                    End If

                    rsRec3.MoveNext()

                    If Len6(wTexto) > 14000 Then
                        wIns = ""
                        If HSIS.BDClasse = HConst.ConstBaseOracle Then
                            wIns = "BEGIN " & wTexto & " END;"
                        Else
                            wIns = wTexto
                        End If
                        HSIS.BDConexao.Execute(wIns, , ADODB.ExecuteOptionEnum.adOptionUnspecified)
                        wTexto = ""
                    End If
                Loop
            End If
            rsRec1.MoveNext()
        Loop

        ' The rest of the batch is flushed here, so the one-key updates reach the table before the
        ' two-key updates that must overwrite them.
        If Len6(wTexto) > 0 Then
            wIns = ""
            If HSIS.BDClasse = HConst.ConstBaseOracle Then
                wIns = "BEGIN " & wTexto & " END;"
            Else
                wIns = wTexto
            End If
            HSIS.BDConexao.Execute(wIns, , ADODB.ExecuteOptionEnum.adOptionUnspecified)
            wTexto = ""
        End If

        ' Rows specific in both keys are applied last, so their values win over both base and
        ' one-key values for that combination.
        wSQL = "Select * from CPA_OCORRENCIA where SINDICATO <> 'XXX' and TpPessoa <> 'XX'"
        wSQL = wSQL & " and Habilitado = 0"
        rsRec1 = HSIS.BDConexao.Execute(wSQL, , ADODB.CommandTypeEnum.adCmdText + ADODB.FieldAttributeEnum.adFldUnspecified)

        Do While Not rsRec1.EOF
            wSQL = "Update CPA_OCORRENCIA_TMP set Descricao = '" & Replace("" & rsRec1.Fields("Descricao").Value, "'", "''") & "',"
            wSQL = wSQL & " Duracao = " & rsRec1.Fields("Duracao").Value & ","
            wSQL = wSQL & " Opcional = " & rsRec1.Fields("Opcional").Value & ","
            wSQL = wSQL & " CodRubrica = " & rsRec1.Fields("CodRubrica").Value & ","
            wSQL = wSQL & " CausaExcecao = " & rsRec1.Fields("CausaExcecao").Value
            wSQL = wSQL & " where NroEstacao = " & CStr(NroEstacao)
            wSQL = wSQL & " And Codigo = " & rsRec1.Fields("Codigo").Value
            wSQL = wSQL & " and SINDICATO = '" & rsRec1.Fields("Sindicato").Value & "'"
            wSQL = wSQL & " and TpPessoa = '" & rsRec1.Fields("TpPessoa").Value & "'"
            If HSIS.BDClasse = HConst.ConstBaseOracle Or HSIS.BDClasse = HConst.ConstBaseMSSQLSrv Then
                wTexto = wTexto & wSQL & ";"
            Else
                HSIS.BDConexao.Execute(wSQL, , ADODB.ExecuteOptionEnum.adOptionUnspecified)
            End If

            rsRec1.MoveNext()
            If Len6(wTexto) > 14000 Then

                wIns = ""
                If HSIS.BDClasse = HConst.ConstBaseOracle Then
                    wIns = "BEGIN " & wTexto & " END;"
                Else
                    wIns = wTexto
                End If
                HSIS.BDConexao.Execute(wIns, , ADODB.ExecuteOptionEnum.adOptionUnspecified)
                wTexto = ""
            End If
        Loop

        ' Final flush of any updates still held in the batch text.
        If Len6(wTexto) > 0 Then
            wIns = ""
            If HSIS.BDClasse = HConst.ConstBaseOracle Then
                wIns = "BEGIN " & wTexto & " END;"
            Else
                wIns = wTexto
            End If
            HSIS.BDConexao.Execute(wIns, , ADODB.ExecuteOptionEnum.adOptionUnspecified)
            wTexto = ""
        End If

        rsRec1 = Nothing
        rsRec2 = Nothing
        rsRec3 = Nothing
        rsRec4 = Nothing
L0:
        Exit Sub
' Any error shows a message and abandons the rebuild. Pending batched text is dropped, and the table
' keeps whatever was written so far.
L1:
        ' Any error shows a message and abandons the rebuild.
        CR_s77ExibeMsg(Err, "Gera Tabela de Ocorrências")
        Resume L0

    End Sub

    ''' <summary>
    ''' Checks the cpa_competencia row for HSIS.CodEmpresa and Compet. A row with sit = 0 always
    ''' gives False. A missing row gives False when pViaProcessa is 0, but True when pViaProcessa is
    ''' nonzero. Any other existing row gives True.
    ''' </summary>
    Public Function fVerificaCompetencia(ByRef Compet As Integer, Optional ByRef pViaProcessa As Short = 0) As Boolean
        Dim wSQL As String
        Dim rsRec As ADODB.Recordset

        wSQL = "Select * from cpa_competencia where codempresa ='" & HSIS.CodEmpresa & "'"
        fVerificaCompetencia = True
        wSQL = wSQL & " and competencia = " & Compet
        rsRec = HSIS.BDConexao.Execute(wSQL, , ADODB.CommandTypeEnum.adCmdText + ADODB.FieldAttributeEnum.adFldUnspecified)
        If pViaProcessa = 0 Then
            If Not rsRec.EOF Then
                If rsRec.Fields("sit").Value = 0 Then
                    fVerificaCompetencia = False
                End If
            Else
                fVerificaCompetencia = False
            End If
        Else
            If Not rsRec.EOF Then
                If rsRec.Fields("sit").Value = 0 Then
                    fVerificaCompetencia = False
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the Competencia of the first row with sit = 1 for HSIS.CodEmpresa. When there is
    ''' none, it returns the current year and month as a six-digit integer, year times 100 plus
    ''' month.
    ''' </summary>
    Public Function fBuscaCompAtiva() As Integer
        Dim wSQL As String
        Dim rsRec As ADODB.Recordset

        wSQL = "Select * from cpa_competencia where codempresa ='" & HSIS.CodEmpresa & "' and sit = 1"
        rsRec = HSIS.BDConexao.Execute(wSQL, , ADODB.CommandTypeEnum.adCmdText + ADODB.FieldAttributeEnum.adFldUnspecified)

        If Not rsRec.EOF Then
            fBuscaCompAtiva = rsRec.Fields("Competencia").Value
        Else
            fBuscaCompAtiva = CInt(Format6(Today, "YYYYMM", 0, 0))
        End If
    End Function

    ''' <summary>
    ''' Returns True when the cpa_parametro rows for code 3 do not all hold the same Valor, exiting
    ''' at the first difference; otherwise it repeats the test for code 21. The value 99 marks "no
    ''' previous row", so the first row is never compared. Example: values 5, 5, 10 for code 3 give
    ''' True at the third row.
    ''' </summary>
    Public Function fVerificaParametros() As Boolean
        Dim wSQL As String
        Dim wAux As Short
        Dim rsRec As ADODB.Recordset

        wSQL = "select * from cpa_parametro where codigo=3"
        rsRec = HSIS.BDConexao.Execute(wSQL, , ADODB.CommandTypeEnum.adCmdText + ADODB.FieldAttributeEnum.adFldUnspecified)

        wAux = 99
        fVerificaParametros = False
        Do While Not rsRec.EOF
            If wAux <> 99 Then
                If wAux <> Val("" & rsRec.Fields("Valor").Value) Then
                    fVerificaParametros = True
                    Exit Function
                End If
            End If
            wAux = rsRec.Fields("Valor").Value
            rsRec.MoveNext()
        Loop

        wSQL = "select * from cpa_parametro where codigo=21"
        rsRec = HSIS.BDConexao.Execute(wSQL, , ADODB.CommandTypeEnum.adCmdText + ADODB.FieldAttributeEnum.adFldUnspecified)

        wAux = 99
        ' The code-21 pass starts from False again and runs to the end; it returns True if any two
        ' consecutive rows differ.
        fVerificaParametros = False
        Do While Not rsRec.EOF
            If wAux <> 99 Then
                If wAux <> Val("" & rsRec.Fields("Valor").Value) Then
                    fVerificaParametros = True
                End If
            End If
            wAux = rsRec.Fields("Valor").Value
            rsRec.MoveNext()
        Loop

    End Function

    ''' <summary>
    ''' Looks up HIST_AFASTAMENTO rows for the person that overlap pDataI to pDataF, meaning they
    ''' start on or before pDataF and return on or after pDataI or have no return date. In
    ''' start-date order, the first row fills the _1 outputs and the second fills the _2 outputs;
    ''' later rows are ignored. Returns 1 when a row exists, 0 when none does, and -1 on error.
    ''' </summary>
    Public Function CR_fSePessTemAfast_Ponto(ByVal pCodPessoa As Integer, pDataI As Object, pDataF As Object, ByRef pHoras_1 As Object, ByRef pMin_1 As Object, ByRef Menor50_1 As Boolean, ByRef CodAfast_1 As Short, ByRef pHoras_2 As Object, ByRef pMin_2 As Object, ByRef Menor50_2 As Boolean, ByRef CodAfast_2 As Short) As Short
        Dim wSQL As String = ""
        Dim wI As Short
        Dim wCodErro As Short
        Dim rsRec As ADODB.Recordset
        Dim Oco As New o77CadOcorrenciaNew

        On Error GoTo L1

        CR_fSePessTemAfast_Ponto = 0
        ' Hours, minutes and CodAfast_2 are zeroed up front, but CodAfast_1 and both Menor50 flags
        ' are written only when a matching row exists, so callers should read them only after a
        ' result of 1.
        pHoras_1 = 0
        pHoras_2 = 0
        pMin_1 = 0
        pMin_2 = 0
        CodAfast_2 = 0
        wSQL = "SELECT * FROM HIST_AFASTAMENTO WHERE"
        wSQL &= " hafCodPessoa=" & pCodPessoa

        '------------------------------------------------------------
        'verifica naq data do inicio do afastamento até o final. Pode ser pelo empregador ou devido a Acidente de Trib (INSS)
        wSQL &= " AND hafDataInicioAfast <= " & oLib.CR_FormatData(pDataF, HSIS.BDClasse)
        wSQL &= " AND (hafDataRetorno >=" & oLib.CR_FormatData(pDataI, HSIS.BDClasse)
        wSQL &= " OR hafDataRetorno is Null)"
        '----------------------------------------------------------------------
        wSQL &= " ORDER BY hafDataInicioAfast ASC"

        rsRec = HSIS.BDConexao.Execute(wSQL, , ADODB.CommandTypeEnum.adCmdText + ADODB.FieldAttributeEnum.adFldUnspecified)

        If Not rsRec.EOF Then
            CR_fSePessTemAfast_Ponto = 1 'Existe
            ' Val(0 & field) turns Null into 0 and keeps numbers as they are: "0" & 8 gives "08",
            ' which is 8.
            pHoras_1 = Val(0 & rsRec.Fields("HAFHORASAFAST").Value)
            pMin_1 = Val(0 & rsRec.Fields("HAFMINUTOSAFAST").Value)

            ' Types below 50 are mapped through the table below: 3 becomes 605, 16 becomes 612 and
            ' 30 becomes 625. A type with no Case, such as 11 or 40, keeps its own number.
            If Val(0 & rsRec.Fields("hafTipoAfastamento").Value) < 50 Then
                Menor50_1 = True
                CodAfast_1 = Val(0 & rsRec.Fields("hafTipoAfastamento").Value)
                Select Case CodAfast_1
                    Case 1 To 4
                        CodAfast_1 = CodAfast_1 + 602 '603 a 606
                    Case 5 'Doença favorecidad por entidade publica. no AFDi Atestado médico
                        CodAfast_1 = 1
                    Case 6
                        CodAfast_1 = 607
                    Case 7 'gozo
                        CodAfast_1 = 2
                    Case 8
                        CodAfast_1 = 608
                    Case 9
                        CodAfast_1 = 23
                    Case 10 'Suspensao, no AFDt é permanencia
                        CodAfast_1 = 634
                    Case 12
                        CodAfast_1 = 609
                    Case 13
                        CodAfast_1 = 636
                    Case 23
                        CodAfast_1 = 637
                    Case 14 To 22
                        CodAfast_1 = CodAfast_1 + 596 '610 a 618
                    Case 24 To 38
                        CodAfast_1 = CodAfast_1 + 595 '619 a 633
                End Select
            Else
                Menor50_1 = False
                ' Types of 50 and above become 500 plus the type, so 55 gives 555. That code is
                ' then looked up with BuscaChave under "XXX" and "XX", and if the lookup fails the
                ' code falls back to 48.
                CodAfast_1 = 500 + Val(0 & rsRec.Fields("hafTipoAfastamento").Value)
                With Oco
                    .BDClasse = HSIS.BDClasse
                    .BDConexao = HSIS.BDConexao
                    If Not .BuscaChave(CodAfast_1, "XXX", "XX") Then
                        CodAfast_1 = 48
                    End If
                End With
            End If

            rsRec.MoveNext()
            ' The second overlapping row, if any, is mapped with the same rules into the _2
            ' outputs.
            If Not rsRec.EOF Then
                pHoras_2 = Val(0 & rsRec.Fields("HAFHORASAFAST").Value)
                pMin_2 = Val(0 & rsRec.Fields("HAFMINUTOSAFAST").Value)
                If Val(0 & rsRec.Fields("hafTipoAfastamento").Value) < 50 Then
                    Menor50_2 = True
                    CodAfast_2 = Val(0 & rsRec.Fields("hafTipoAfastamento").Value)
                    Select Case CodAfast_2
                        Case 1 To 4
                            CodAfast_2 = CodAfast_2 + 602 '603 a 606
                        Case 5 'Doença favorecidad por entidade publica. no AFDi Atestado médico
                            CodAfast_2 = 1
                        Case 6
                            CodAfast_2 = 607
                        Case 7 'gozo
                            CodAfast_2 = 2
                        Case 8
                            CodAfast_2 = 608
                        Case 9
                            CodAfast_2 = 23
                        Case 10 'Suspensao, no AFDt é permanencia
                            CodAfast_2 = 634
                        Case 12 'Convocado pela Justiça
                            CodAfast_2 = 609
                        Case 13 'Comissão
                            CodAfast_2 = 636
                        Case 23
                            CodAfast_2 = 637
                        Case 14 To 22
                            CodAfast_2 = CodAfast_2 + 596 '610 a 618
                        Case 24 To 38
                            CodAfast_2 = CodAfast_2 + 595 '619 a 633
                    End Select
                Else
                    Menor50_2 = False
                    CodAfast_2 = 500 + Val(0 & rsRec.Fields("hafTipoAfastamento").Value)
                    With Oco
                        .BDClasse = HSIS.BDClasse
                        .BDConexao = HSIS.BDConexao
                        If Not .BuscaChave(CodAfast_2, "XXX", "XX") Then
                            CodAfast_2 = 48
                        End If
                    End With
                End If
            End If
        End If
L0:
        ' The recordset is closed on both the normal path and the error path, because L1 resumes
        ' here.
        If Not rsRec Is Nothing Then rsRec.Close()
        rsRec = Nothing
        wSQL = ""
        Exit Function
L1:
        ' The answer from oErr.CR_TrataErros is not used; every error ends with -1.
        wCodErro = oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Verifica Afastamento Ponto")
        CR_fSePessTemAfast_Ponto = -1
        Resume L0
    End Function
End Module
