' Shared state and helpers for the application's modules: Win32 declarations for window and
' process control, service objects created once when the module loads, and many public fields that
' forms read and write as global context. The functions build date text for SQL in several
' database modes, look up address data by postal code, find a job function by walking up the
' lotação hierarchy, resolve the help-file path from the registry, pad lotação codes, and load the
' company's startup parameters into the P_ fields. Several functions depend on HSIS, oModObj and
' oErr being set up before they are called.
Imports VBLibrary.VB6Methods
Imports VBLibrary.VB6VariantMethods

Partial Module CR77Lib

    ''' <summary>
    ''' Handles and process ids are declared as 32-bit Integer, matching the kernel32 signatures as
    ''' this module uses them.
    ''' </summary>
    Public Declare Function CloseHandle Lib "kernel32" Alias "CloseHandle" (ByVal hObject As Integer) As Integer
    ''' <summary>
    ''' Access right to pass to OpenProcess when the handle will be given to TerminateProcess.
    ''' </summary>
    Private Const PROCESS_TERMINATE As Short = 1
    Public Declare Function OpenProcess Lib "kernel32" Alias "OpenProcess" (ByVal dwDesiredAccess As Integer, ByVal bInheritHandle As Integer, ByVal dwProcessId As Integer) As Integer
    Public Declare Function TerminateProcess Lib "kernel32" Alias "TerminateProcess" (ByVal hProcess As Integer, ByVal uExitCode As Integer) As Integer

    ''' <summary>
    ''' The module uses this only through AlwaysOnTop, which keeps the window's position and size
    ''' and changes only its Z-order.
    ''' </summary>
    Private Declare Function SetWindowPos Lib "user32" Alias "SetWindowPos" (ByVal hWnd As Integer, _
                                         ByVal hWndInsertAfter As Integer, _
                                         ByVal X As Integer, _
                                         ByVal y As Integer, _
                                         ByVal CX As Integer, _
                                         ByVal CY As Integer, _
                                         ByVal wFlags As Integer) As Integer
    ''' <summary>
    ''' Aliased to GetTickCount, so it returns milliseconds since the system started as a 32-bit
    ''' value that wraps around, not a time of day.
    ''' </summary>
    Public Declare Function GetCurrentTime Lib "kernel32" Alias "GetTickCount" () As Integer
    ''' <summary>
    ''' Returns True when SetWindowPos reports success (a nonzero result). Flags 3 combine
    ''' SWP_NOSIZE and SWP_NOMOVE, so the zero coordinates and sizes are ignored.
    ''' </summary>
    Public Function AlwaysOnTop(ByRef FrmID As VBLibrary.VB6Form, ByVal OnTop As Boolean) As Boolean
        If OnTop Then
            ' -1 is HWND_TOPMOST, which places the form above all non-topmost windows.
            AlwaysOnTop = SetWindowPos(FrmID.hWnd, -1, 0, 0, 0, 0, 3)
        Else
            ' -2 is HWND_NOTOPMOST, which returns the form to normal stacking.
            AlwaysOnTop = SetWindowPos(FrmID.hWnd, -2, 0, 0, 0, 0, 3)
        End If
    End Function
    Public gsCommand As String
    ''' <summary>
    ''' Dynamic array with no storage until it is ReDim'd elsewhere; CR_iCustPtr sits beside it.
    ''' </summary>
    Public CR_vCustom() As String
    Public CR_iCustPtr As Short
    Public CR_oRegConexao As CRCfgMgr80.CRRegConexao
    Public CR_oLicencaUso As CRLicMgr80.CRLicencaUso
    Public vgTmpIni As String = ""
    ''' <summary>
    ''' Not created here; CR_fGetFuncao and CR_f76FormataCodLotacao call it, so it must be assigned
    ''' before they run.
    ''' </summary>
    Public oModObj As o77CRLib
    ''' <summary>
    ''' Each of these service objects is created once when the module is first used and shared by
    ''' all callers in the process.
    ''' </summary>
    Public oEmp As New CREmpMgr80.CRGerenciadorEmpresas
    Public oErr As New CRErro80.CRGerenciadorDeErros
    Public oLib As New CRLib80.CRBiblioteca
    Public oFAD As New CRLibFAD80.CRFncAccessoDados
    Public oSegMgr As New CRSegMgr80.CRGerenciadorSeguranca
    Public oCnxMgr As New CRCnxMgr80.CRGerenciadorConexao
    Public oLicMgr As New CRLicMgr80.CRGerenciadorLicenca
    Public oRegistry As New CRRegMgr80.CRRegistry
    Public oAudit As New CRAudit80.CRTrilhaAuditoria
    Public oSQL As New CRSql80.CRSql
    Public oCustomMgr As New CRCustom80.CRGerenciadorCustomizacao
    Public oProgresso As New CRProg80.CRProgresso
    Public oCalend As New CRCalUnv80.CRCalendarioUniversal
    ''' <summary>
    ''' Return slots, one per data type: Integer, Object, Double, String and Boolean. No code in
    ''' this module reads or writes them.
    ''' </summary>
    Public I_lArgRet As Integer
    Public I_dArgRet As Object
    Public I_nArgRet As Double
    Public I_sArgRet As String = ""
    Public I_fArgRet As Boolean
    Public FLASH_lCodPessoa As Integer

    ''' <summary>
    ''' Privilege flags kept as strings; this module only declares them.
    ''' </summary>
    Public P_PrivFatGraus As String = ""
    Public I_PrivHistSal As String = ""
    Public I_PrivCad As String = ""
    Public I_PrivFoto As String = ""
    Public I_PrivAbaResc As String = ""
    Public I_PrivAdmCand As String = ""
    ''' <summary>
    ''' RP_ position and size values are stored as Short.
    ''' </summary>
    Public RP_iTop As Short
    Public RP_iLeft As Short
    Public RP_iHeight As Short
    Public RP_iWidth As Short
    Public I_fCadEmpVazio As Boolean

    Public PC_sTpFolha As String = ""
    Public PC_sNomeFolha As String = ""
    Public PC_sTpFolApr As String = ""
    Public PC_sNomeColab As String = ""
    Public PC_sTipoPessoa As String = ""
    Public PC_lCompetencia As Integer
    ''' <summary>
    ''' Dates in this group are held as String, not Date, so callers must format or parse them.
    ''' </summary>
    Public PC_dDtIniVig As String
    Public PC_dDtFimVig As String
    Public PC_dDtPagto As String
    Public PC_iFolhaComplem As Short
    Public PC_iValidade As Short
    Public PC_iTipoFlCalc As Short
    Public PC_lCompetOrig As Integer
    Public PC_dDtIniVigOrig As String
    Public PC_dDtFimVigOrig As String
    Public PC_fFolhaFechada As Boolean

    Public I_fSelEmpOK As Boolean
    Public I_lNroMatricula As Integer
    Public I_sNomePessoa As String = ""
    Public I_sTpPessoa As String = ""
    Public I_sProcesso As String = ""
    Public I_ModoArredonda As Short
    Public I_IntervArredondam As Short
    Public I_iNroFilial As Short
    Public I_iProcessoCancelado As Short

    Public I_sCodPIS As String = ""
    Public I_sCodRG As String = ""
    Public I_dDtVigTbFaixas As String = ""
    Public I_sCodTbFaixas As String = ""

    ''' <summary>
    ''' Module-level structure instance; its fields are not set here.
    ''' </summary>
    Public vT As TD_ValeTransp
    Public I_fContinua As Boolean
    ''' <summary>
    ''' In VB.NET a bound of 32 gives 33 elements, indexes 0 through 32.
    ''' </summary>
    Public CR_vModulo(32) As TD_Modulo

    ''' <summary>
    ''' P_InsCIPA and P_InsNumMatr receive the numeric content of startup parameters 11 and 14.
    ''' P_InsControleMatricula and P_InsMatriculaPorAgrupamento default to 1 and accept only 1 or 2.
    ''' </summary>
    Public P_InsCIPA As Short
    Public P_InsNumMatr As Short
    Public P_InsControleMatricula As Short
    Public P_InsMatriculaPorAgrupamento As Short
    ''' <summary>
    ''' Each P_Emp field holds the company code used when reading a shared table: "000" when the
    ''' startup parameter says the table is shared, otherwise HSIS.CodEmpresa. P_EmpLotac and
    ''' P_EmpCargo are passed to MontaSet in CR_fGetFuncao.
    ''' </summary>
    Public P_EmpRubrica As String = ""
    Public P_EmpLotac As String = ""
    Public P_EmpCCusto As String = ""
    Public P_EmpCargo As String = ""
    Public P_EmpTabSalar As String = ""
    Public P_EmpPrest As String = ""
    Public P_EmpPlnContbl As String = ""
    Public P_EmpTpFolha As String = ""
    Public P_EmpHorar As String = ""
    Public P_EmpBenef As String = ""
    Public P_EmpEquip As String = ""
    Public P_EmpExMed As String = ""
    Public P_EmpCurso As String = ""

    Public I_EmprSelec As String = ""
    Public I_AdmRecr As Boolean
    Public I_FilSelec As Short
    Public I_fAprovAdm As Boolean
    Public I_fAprovResc As Boolean
    Public I_fConsultaCadBasico As Boolean
    Public I_fCadFuncOK As Boolean
    Public I_fCadCandOK As Boolean
    Public IdAltStatusColab As Short
    Public I_AprovAdmissao As Short
    Public I_TempoMaxInatividade As Short
    Public I_ModBloqInatRestAcesso As Boolean
    Public I_RestricaoHorario As Short
    Public I_ProcGeracaoAtivo As Short
    Public I_TempoAnterior As Integer

    Public I_VincMovimQuadroVagas As Short
    Public I_UtilObrigReqPessoal As Short

    ''' <summary>
    ''' Values for the load/unload mode kept by callers.
    ''' </summary>
    Public Const CT_Load As Short = 0
    Public Const CT_Unload As Short = 1
    Public J_LPos As Single
    Public J_TPos As Single
    ''' <summary>
    ''' Unallocated until a caller ReDims it.
    ''' </summary>
    Public vIDCustomizados() As Integer
    ''' <summary>
    ''' Shared structure of the same type CR_f77BuscaLogradouro fills through its ByRef parameter.
    ''' </summary>
    Public I_LogrCep As TD_LogrCep
    Public I_CurriculoAberto As Boolean
    Public I_IdExisteDtFalecDepend As Boolean
    Public P_LatPartAtingida As Short
    Public I_TpMatrESocial As Short

    Public M_sRdUnc As String = ""
    Public gVersaoLicenca As String = ""

    Public I_PacRelTime As Short = 0

    '-----------------------------------------------------------------------
    '--- Finalidade: Formata Data de forma Padrão para uso em SELECT
    '--- Parâmetros: pNomeCampoData -> Campo data, Formato numérico 
    '                pModo -> 0=>SQL Server; 1=>Oracle / 2=>Fontes Geradores / 3 => Padrão do Sistema
    '--- Retorno:    Data limitadora para uso em outra instrução SQL
    '--- Criação.....: 02/12/1999
    '--- Modificação.: 09/08/2007 - Corrigido segundos no modo 1
    '-----------------------------------------------------------------------
    Function CR_fFormatDataSelectORA(ByVal pNomeCampoData As Object, ByVal pModo As Short) As String

        Dim vRes As String = ""

        ' Trimming means a name made only of spaces also raises the error. No On Error is active
        ' here, so the raised error goes straight to the caller and the empty return value is
        ' never seen.
        If Trim(CStr(pNomeCampoData)) = "" Then
            CR_fFormatDataSelectORA = ""
            Call Err().Raise(Number:=22, Source:="Lib:FormatDataORA", Description:="", HelpFile:="HUMANUS")
            Exit Function
        End If

        Select Case pModo
            Case 0 'SQL SERVER
                ' Mode 0 formats the argument as a date, month first, and wraps it in #
                ' delimiters.
                vRes = "#" & Format6(pNomeCampoData, "mm/dd/yyyy") & "#"
            Case 1 'ORACLE
                ' The field name appears twice: once inside TO_CHAR and again after it as the
                ' column alias. For DT_ADM the result is "TO_CHAR(DT_ADM,'DD/MM/YYYY HH24:MI:SS')
                ' DT_ADM", so the result set keeps the original column name.
                vRes = "TO_CHAR(" & Trim(CStr(pNomeCampoData)) & ",'DD/MM/YYYY HH24:MI:SS') " & pNomeCampoData
            Case 2 'FONTES GERADORES
                ' Modes 2, 3 and any unknown mode return the trimmed field name with no
                ' conversion.
                vRes = Trim(CStr(pNomeCampoData))
            Case 3 'SQL SERVER (Formato Humanus)
                vRes = Trim(CStr(pNomeCampoData))
            Case Else
                vRes = Trim(CStr(pNomeCampoData))
        End Select

        CR_fFormatDataSelectORA = vRes

    End Function

    '-----------------------------------------------------------------------
    '--- Finalidade: Formata data de forma padrão para uso em comando de EDIÇÃO
    '--- Parâmetros: pData -> Data a ser formatada
    '                pHora -> Hora a ser formatada
    '                pModo -> 0=>SQLServer; 1=>Oracle
    '--- Retorno:    Data formatada - String pronta para comandar UPDATE ou INSERT
    '--- Criação.....: 02/12/1999
    '-----------------------------------------------------------------------
    Function CR_fFormatDataEditORA(ByVal pData As String, ByVal pHora As String, ByVal pModo As Short, Optional ByVal pMask As String = "") As String
        ' Resume Next means a formatting failure does not stop the function; it can return the
        ' last assigned value or an empty string.
        On Error Resume Next
        Dim MaskTmp As String = ""

        ' verificar se a data é valida, se nao for entao o retorno sera NULL
        If Not IsDate6(pData) Then
            ' Returns the SQL literal NULL, without quotes, so the result can be put straight into
            ' an INSERT or UPDATE.
            Return "NULL"
        End If


        ' The default mask is day first. Mode 2 replaces it with its own month-first default, and
        ' mode 1 does not use it.
        If IsMissing6(pMask) Or Trim(pMask) = "" Then
            MaskTmp = "dd/mm/yyyy"
        Else
            MaskTmp = pMask
        End If

        Select Case pModo
            Case 0
                CR_fFormatDataEditORA = "'" & Format6(ex:=pData, mymask:=MaskTmp) & "'"

            Case 1
                ' A missing or blank time becomes midnight, so the Oracle expression always has a
                ' full hh24:mi:ss part.
                If IsDBNull(pHora) Then
                    pHora = "00:00:00"
                ElseIf Trim(pHora) = "" Then
                    pHora = "00:00:00"
                Else
                    ' Four characters are read as hours and minutes: they are formatted with the
                    ' 00:00 mask and ":00" seconds are added. Six characters get the full 00:00:00
                    ' mask. Any other length is passed through unchanged.
                    If Len6(pHora) = 4 Then
                        pHora = Format6(ex:=pHora, mymask:="00:00") & ":00"
                    ElseIf Len6(pHora) = 6 Then
                        pHora = Format6(ex:=pHora, mymask:="00:00:00")
                    End If
                End If
                ' For 15/03/2020 with time 0830 the result is TO_DATE('2020/03/15 08:30:00',
                ' 'yyyy/mm/dd hh24:mi:ss'). The year-first format does not depend on the server's
                ' date settings.
                CR_fFormatDataEditORA = "TO_DATE('" & Trim(Format6(ex:=pData, mymask:="yyyy/mm/dd") & " " & pHora) & "', 'yyyy/mm/dd hh24:mi:ss')"

            Case 2
                If Trim(pMask) <> "" Then
                    MaskTmp = pMask
                Else
                    ' Without a caller mask, mode 2 uses month first, unlike the day-first default
                    ' used by mode 0 and unknown modes.
                    MaskTmp = "mm/dd/yyyy"
                End If
                CR_fFormatDataEditORA = "'" & Format6(ex:=pData, mymask:=MaskTmp) & "'"

            Case 3
                ' Mode 3 always uses day first and ignores pMask.
                CR_fFormatDataEditORA = "'" & Format6(ex:=pData, mymask:="dd/mm/yyyy") & "'"
            Case Else

                ' An unknown mode uses the caller mask or the day-first default, like mode 0.
                CR_fFormatDataEditORA = "'" & Format6(ex:=pData, mymask:=MaskTmp) & "'"       '...Modo que não existe é montado no formato default do sistema
        End Select
    End Function


    '===============================================================================
    '==== Objetivo: Buscar descrição de um logradouro a partir do CEP
    '==== Parâmetros: Ent -> Código do logradouro
    '============ Sai -> TpLogr, NoLogr, Bairro, Cidade, UnidFed, CodMun
    '==== Retorna: Logico
    '==== Alterações : 25/09/2002
    ''' <param name="pLogr">Logradouro</param>
    ''' <param name="pCEP">Número do CEP</param>
    ''' <param name="pLogrCep">Retorna TpLogr, NoLogr, Bairro, Cidade, UnidFed, CodMun</param>
    ''' <returns>Logico</returns>
    Function CR_f77BuscaLogradouro(ByVal pLogr As String, ByVal pCEP As String, ByRef pLogrCep As TD_LogrCep) As Boolean
        ' Stays Nothing until the first Execute, so the cleanup at L_EndFunc must check it before
        ' closing.
        Dim o As ADODB.Recordset
        Dim sSQL As String = ""
        On Error GoTo L_Err
        ' All six outputs are cleared first, so every False path leaves the structure empty apart
        ' from partial values from an error.
        pLogrCep.TpLogr = ""
        pLogrCep.NoLogr = ""
        pLogrCep.Bairro = ""
        pLogrCep.Cidade = ""
        pLogrCep.UnidFed = ""
        pLogrCep.CodMun = ""
        ' Lookup is by postal code only. Any non-blank pLogr makes the function return False
        ' without querying.
        If Trim(pLogr) <> "" Then
            'Parametro do Logradouro está fora do padrão
            CR_f77BuscaLogradouro = False
        Else
            If Trim(pCEP) = "" Then
                CR_f77BuscaLogradouro = False
            Else
                'Select
                sSQL = "SELECT LO.TLO_TX, LO.LOG_NO, BA.BAI_NO, CI.LOC_NO, LO.UFE_SG, CI.MUN_NU"
                sSQL = sSQL & " FROM CAD_END_LOGRADOURO LO,CAD_END_BAIRRO BA, CAD_END_LOCALIDADE CI"
                sSQL = sSQL & " WHERE LO.LOC_NU = CI.LOC_NU"
                sSQL = sSQL & " AND LO.BAI_NU_INI = BA.BAI_NU"
                ' Single quotes in the code are doubled so the value stays inside the SQL literal.
                sSQL = sSQL & " AND LO.CEP = '" & Replace(pCEP, "'", "''") & "'"
                o = HSIS.BDConexao.Execute(sSQL, , 0)
                ' Only the first row is read when the postal code matches several streets.
                If o.EOF Then
                    'Logradouro com código inexistente
                    CR_f77BuscaLogradouro = False
                Else
                    pLogrCep.TpLogr = "" & o.Fields("TLO_TX").Value
                    pLogrCep.NoLogr = "" & o.Fields("LOG_NO").Value
                    pLogrCep.Bairro = "" & o.Fields("BAI_NO").Value
                    pLogrCep.Cidade = "" & o.Fields("LOC_NO").Value
                    pLogrCep.UnidFed = "" & o.Fields("UFE_SG").Value
                    pLogrCep.CodMun = "" & o.Fields("MUN_NU").Value
                    'Select
                    sSQL = "SELECT cadCodDetAssunto FROM TPLOGRAD"
                    ' A second query replaces the street-type text from the first query with its
                    ' code from TPLOGRAD.
                    sSQL = sSQL & " WHERE cadDenominacao='" & Replace(pLogrCep.TpLogr, "'", "''") & "'"
                    ' The first recordset is closed before the variable is reused, so only the
                    ' second one is left for the cleanup block.
                    o.Close()
                    o = Nothing
                    o = HSIS.BDConexao.Execute(sSQL, , 0)
                    If Not o.EOF Then
                        pLogrCep.TpLogr = "" & o.Fields("cadCodDetAssunto").Value
                    Else
                        ' An unknown street type leaves TpLogr empty but still returns True,
                        ' because the address itself was found.
                        pLogrCep.TpLogr = ""
                    End If
                    CR_f77BuscaLogradouro = True
                End If
            End If
        End If
L_EndFunc:
        If Not o Is Nothing Then
            o.Close()
        End If
        o = Nothing
        Exit Function

L_Err:
        ' Any database or field error turns into a plain False; the error is not shown to the
        ' user.
        CR_f77BuscaLogradouro = False
        Resume L_EndFunc
    End Function

    '------------------------------------------------------------------------
    ' Função: CR_f77VerificaAtualizacao
    ' Objetivo: Preparar o verificador de versão dos componentes
    ' Criação: 22/11/2004
    '------------------------------------------------------------------------

    Public Function CR_f77VerificaAtualizacao() As Short
        On Error GoTo L_Err1
        Dim objVersao As New CRChkVer80.CRVerificadorVersao
        Dim DirRootEstacao As String = ""
        Dim vRetorno As Short = 0
        Dim vFlagErro As Short = 0
        ' Reads the application's key under HKEY_LOCAL_MACHINE, read-only. If the key is missing,
        ' DirRootEstacao stays empty.
        Dim regSistema As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Humanus\\8.0\\Aplicativo", False)
        If Not IsNothing(regSistema) Then
            DirRootEstacao = regSistema.GetValue("DirComp")
            regSistema.Close()
            If InIDE() Then
                ' When running inside the IDE with HSIS.NroEstacao equal to 21, the function
                ' returns 0 without configuring the checker.
                If HSIS.NroEstacao = 21 Then
                    GoTo L_Sair_Function
                End If
            End If
            vFlagErro = 0
            ' Adds a trailing backslash only to a non-empty path, so paths can later be joined by
            ' simple concatenation.
            If (Right(DirRootEstacao, 1) <> "\") And (Trim(DirRootEstacao) <> "") Then
                DirRootEstacao += "\"
            End If
        End If
        ' The flag marks the part that touches the checker component. An error while setting its
        ' properties is reported as an outdated component and returns 1.
        vFlagErro = 1
        With objVersao
            .CR_DirRepositorio = HSIS.DiretorioRoot
            .CR_DirRootEstacao = DirRootEstacao
            .CR_Versao = "8.0"
            .CR_MostraMensagem = True
        End With
        vFlagErro = 0
L_Sair_Function:
        ' Returns 0 on success or skip, 1 for a checker component error, and -1 for any other
        ' error.
        CR_f77VerificaAtualizacao = vRetorno
        objVersao = Nothing
        Exit Function
L_Err1:
        If vFlagErro = 1 Then
            MsgBox6("Atualize o componente de verificação de atualização (CRChkVer80.dll) no diretório de componentes de sua estação de trabalho! Verificação não efetuada.", MsgBoxStyle.Critical, "Verificação")
            vRetorno = 1
        Else
            ' Errors outside the flagged block show the error number and description and return
            ' -1.
            MsgBox6("" & Err().Number & "-" & Err().Description, MsgBoxStyle.Critical, "Verificação")
            vRetorno = -1
        End If
        Resume L_Sair_Function
    End Function

    Public Function CR_fGetFuncao(ByVal pCodEmp As String, ByVal PNroFilial As Short, ByVal pCodLotacao As String, ByVal pCodcargo As String, ByVal pCodPessoa As Integer, ByRef pCodFuncao As Short, ByRef pNomeFuncao As String) As Boolean
        Dim vAchou As Boolean
        Dim oFX As New o76SauLotacCargo
        Dim vRetorno As Short
        Dim vQtdTot, vFlag As Short
        ' Only vPosLoc is an array; vInd and vPos are Short scalars.
        Dim vPosLoc(), vInd, vPos As Short
        On Error GoTo L_Erro
        ' Outputs are reset first, so a caller gets 0 and an empty name whenever no match is
        ' found.
        pCodFuncao = 0
        pNomeFuncao = ""
        With oFX
            SetaConexao(.BD)
            .TipoBanco = HSIS.BDClasse
        End With
        CR_fGetFuncao = False
        ' Number of levels in the lotação structure. With zero levels the search is skipped and
        ' the function returns False.
        vQtdTot = oModObj.CR_fNroQbrLot()
        If vQtdTot = 0 Then GoTo L_Sair_Function
        ReDim vPosLoc(vQtdTot)
        For vInd = 1 To vQtdTot
            ' Fills the array in reverse level order. If levels 1 to 3 end at positions 2, 4 and
            ' 6, vPosLoc(1..3) becomes 6, 4, 2, so the longest code prefix is tried first.
            vPosLoc(vInd) = oModObj.CR_fNroPosLot(vQtdTot - vInd + 1)
        Next vInd
        With oFX
            .CodEmpresa = pCodEmp
            ' First pass uses the given branch; the second pass uses branch 0. A setting specific
            ' to the branch wins over the general one.
            For vFlag = 1 To 2
                .NroFilial = CShort(If(vFlag = 1, PNroFilial, 0))
                For vPos = 1 To vQtdTot
                    ' Cuts the lotação code to the current level. With code 010203 the tries are
                    ' 010203, then 0102, then 01.
                    .CodLotacao = Left(pCodLotacao, vPosLoc(vPos))
                    .CodCargo = pCodcargo
                    .TotalSet = False
                    .MontaSet(P_EmpLotac, P_EmpCargo)
                    ' Retorno 0 means MontaSet found a row. The first hit ends both loops, so no
                    ' later prefix or branch can override it.
                    If .Retorno = 0 Then
                        pCodFuncao = oFX.CodFuncao
                        pNomeFuncao = oFX.DenominacaoFuncao
                        CR_fGetFuncao = True
                        vAchou = True
                        Exit For
                    End If
                Next vPos
                If vAchou Then Exit For
            Next vFlag
        End With
L_Sair_Function:
        oFX = Nothing
        Exit Function

L_Erro:
        ' Errors are passed to the shared error handler and return False, with outputs already
        ' reset.
        vRetorno = oErr.CR_TrataErros(Err().Number, ErrorToString(), 0, "Busca Função")
        CR_fGetFuncao = False
        Resume L_Sair_Function
    End Function


    '------------------------------------------------------------------------
    ' Função : CR_f76SetCaminhoAjuda
    ' Objetivo : Buscar o caminho dos arquivos de Ajuda
    '               conforme o diretório de componentes registrado
    '------------------------------------------------------------------------
    Function CR_f76SetCaminhoAjuda(ByVal pNomeArq As String) As String
        On Error GoTo L_Err
        Dim vRetorno As Short
        Dim DirComp As String = ""
        ' The components directory comes from the registry value DirComp. If the key is missing
        ' the path is empty, and the Help\ lookup below becomes relative.
        Dim vRegSYS As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Humanus\\8.0\\Aplicativo", False)
        If Not IsNothing(vRegSYS) Then
            DirComp = vRegSYS.GetValue("DirComp")
            vRegSYS.Close()
        End If
        If (Right(DirComp, 1) <> "\") And (Trim(DirComp) <> "") Then
            DirComp += "\"
        End If
        ' Side effect: the global components directory is overwritten every time this runs.
        HSIS.DiretorioComponentes = DirComp
        ' Prefers the Help folder under the components directory and falls back to HELP under the
        ' root directory when the file is not there. The chosen path is stored in HSIS.HelpFile
        ' and returned.
        If Dir6(HSIS.DiretorioComponentes & "Help\" & pNomeArq) <> "" Then
            HSIS.HelpFile = HSIS.DiretorioComponentes & "Help\" & pNomeArq
        Else
            HSIS.HelpFile = HSIS.DiretorioRoot & "HELP\" & pNomeArq
        End If
        CR_f76SetCaminhoAjuda = HSIS.HelpFile
L_Sair_Function:
        Exit Function

L_Err:
        ' On error the function returns no path and HSIS.HelpFile keeps whatever was last
        ' assigned.
        vRetorno = oErr.CR_TrataErros(Err().Number, Err().Description, 16, "SetCaminhoAjuda")
        Resume L_Sair_Function
    End Function

    '------------------------------------------------------------------------
    ' Função: CR_f76FormataCodLotacao
    ' Objetivo: Formatar o Código da Lotação do Colaborador
    '           em função da Parametrização do Cliente
    ' Parâmetros: Entrada - pCodigo -> Código "sujo" da Lotação
    '            Retorno - Código "limpo" da Lotação
    ' Criação: 06/11/2002
    '------------------------------------------------------------------------
    Function CR_f76FormataCodLotacao(ByVal pCodigo As String, ByVal pCodLotEstruturado As String) As String
        On Error GoTo L_Erro
        Dim vQtdPos As Short
        Dim vTotalPos As Short
        CR_f76FormataCodLotacao = ""
        ' CBool on the string accepts "True"/"False" or numeric text, where nonzero means True.
        ' Any other text raises an error, and the error handler returns "".
        If Not CBool(pCodLotEstruturado) Then
            CR_f76FormataCodLotacao = pCodigo
        Else
            CR_f76FormataCodLotacao = ""
            vTotalPos = 0
            ' In structured mode an empty code returns "" without reading the total length.
            If pCodigo = "" Then Exit Function
            vTotalPos = oModObj.CR_f76LotacaoTotalPosicoes()
            vQtdPos = CType(Len6(pCodigo), Short)
            If vQtdPos < vTotalPos Then
                ' Short codes are right-padded with zeros to the full structure length. For code
                ' 0102 and a total of 8 positions the result is 01020000. Longer codes are
                ' returned unchanged, not cut.
                CR_f76FormataCodLotacao = pCodigo & String6(vTotalPos - vQtdPos, "0")
            Else
                CR_f76FormataCodLotacao = pCodigo
            End If
        End If
L_Sair_Function:
        Exit Function

L_Erro:
        Dim vRetorno As Short
        vRetorno = oErr.CR_ExibeErros(Err().Number, Err().Description, 16, "Formata Código Lotação", 0)
        CR_f76FormataCodLotacao = ""
        Resume L_Sair_Function
    End Function

    '------------------------------------------------------------------------
    ' Função: CR_f76LeParamInicializacao
    ' Objetivo: Carrega parâmetros de inicialização da empresa selecionada
    ' Parâmetros: Nenhum
    ' Criação: 13/11/2002
    '------------------------------------------------------------------------
    Function CR_f76LeParamInicializacao() As Boolean
        On Error GoTo L_Erro
        ' Reads parameter rows through Abre and LeProximo until Retorno is nonzero. Each row
        ' updates one global chosen by NroParam.
        Dim oPI As New o76ParametroInicializacao
        Dim vRetorno As Short
        CR_f76LeParamInicializacao = False
        With oPI
            SetaConexao(.BDConexao)
            .BDClasse = HSIS.BDClasse
            .Abre()
            If .Retorno <> 0 Then
                ' Failing to open the parameters shows error 732 and returns False, leaving the P_
                ' globals as they were.
                vRetorno = oErr.CR_ExibeErros(732, "", 16, "Parâm. de Inicialização", 1)
            Else
                ' Defaults applied before reading, because parameters 15 and 16 only overwrite
                ' them with 1 or 2.
                P_InsControleMatricula = 1
                P_InsMatriculaPorAgrupamento = 1
                Do While .Retorno = 0
                    Select Case .NroParam
                        Case 1 'Lotação
                            ' Content "1" means the table is shared and read with company code
                            ' "000"; any other value means it belongs to the current company.
                            If .Conteudo = "1" Then
                                P_EmpLotac = "000"
                            Else
                                P_EmpLotac = HSIS.CodEmpresa
                            End If
                        Case 2 'Ccusto
                            If .Conteudo = "1" Then
                                P_EmpCCusto = "000"
                            Else
                                P_EmpCCusto = HSIS.CodEmpresa
                            End If
                        Case 3 'Cargo
                            If .Conteudo = "1" Then
                                P_EmpCargo = "000"
                            Else
                                P_EmpCargo = HSIS.CodEmpresa
                            End If
                            ' The salary table follows the same company code as the cargo.
                            P_EmpTabSalar = P_EmpCargo
                        Case 4 'Curso
                            If .Conteudo = "1" Then
                                P_EmpCurso = "000"
                            Else
                                P_EmpCurso = HSIS.CodEmpresa
                            End If
                        Case 5 'Prestador
                            If .Conteudo = "1" Then
                                P_EmpPrest = "000"
                            Else
                                P_EmpPrest = HSIS.CodEmpresa
                            End If
                        Case 6 'Plano Contábil
                            If .Conteudo = "1" Then
                                P_EmpPlnContbl = "000"
                            Else
                                P_EmpPlnContbl = HSIS.CodEmpresa
                            End If
                        Case 7 'Rúbrica
                            If .Conteudo = "1" Then
                                P_EmpRubrica = "000"
                            Else
                                P_EmpRubrica = HSIS.CodEmpresa
                            End If
                        Case 8 'Tipo Folha
                            If .Conteudo = "1" Then
                                P_EmpTpFolha = "000"
                            Else
                                P_EmpTpFolha = HSIS.CodEmpresa
                            End If
                        Case 9 'Horário
                            If .Conteudo = "1" Then
                                P_EmpHorar = "000"
                            Else
                                P_EmpHorar = HSIS.CodEmpresa
                            End If
                        Case 10 'Benefícios
                            If .Conteudo = "1" Then
                                P_EmpBenef = "000"
                            Else
                                P_EmpBenef = HSIS.CodEmpresa
                            End If
                        Case 11 'Insalubridade e CIPA
                            ' Conversion fails on non-numeric content and jumps to L_Erro, ending
                            ' the read with False.
                            P_InsCIPA = CType(.Conteudo, Short)
                        Case 12 'Equipamentos
                            If .Conteudo = "1" Then
                                P_EmpEquip = "000"
                            Else
                                P_EmpEquip = HSIS.CodEmpresa
                            End If
                        Case 13 'Exame Médico
                            If .Conteudo = "1" Then
                                P_EmpExMed = "000"
                            Else
                                P_EmpExMed = HSIS.CodEmpresa
                            End If
                        Case 14 'Número da Matrícula
                            P_InsNumMatr = CType(.Conteudo, Short)
                        Case 15 'Controle da Matrícula
                            ' Values other than 1 or 2 are ignored and the default of 1 stays in
                            ' place.
                            If Val(.Conteudo) = 1 Or Val(.Conteudo) = 2 Then
                                P_InsControleMatricula = CType(.Conteudo, Short)
                            End If
                        Case 16 'Matrícula por Empresa / Matriz
                            If Val(.Conteudo) = 1 Or Val(.Conteudo) = 2 Then
                                P_InsMatriculaPorAgrupamento = CType(.Conteudo, Short)
                            End If
                    End Select
                    ' Advances to the next row. The loop ends when Retorno becomes nonzero, and
                    ' the function then returns True.
                    .LeProximo()
                Loop
                CR_f76LeParamInicializacao = True
            End If
        End With
L_Sair_Function:
        oPI = Nothing
        Exit Function

L_Erro:
        ' The error is shown to the user and the function returns False. Globals set before the
        ' failing row keep their new values.
        vRetorno = oErr.CR_ExibeErros(Err().Number, Err().Description, 16, "Parâm. de Inicialização", 0)
        Resume L_Sair_Function
        Resume
    End Function

    '------------------------------------------------------------------------
    ' Função: CR_fGetTipoAfastam
    ' Objetivo: Montando um tipo de Afastamento, ou seja,
    '           Carrega a denominação de um tipo de Afastamento
    ' Parâmetro Entrada: strings com o código do tipo de Afastamento
    ' Parâmetro Saída: tipo 
    ' Retorno: Short
    '------------------------------------------------------------------------
    Function CR_fGetTipoAfastam(ByVal pCodAfast As String, ByRef IA As TD_TipoAfast) As Short
        ' Returns 0 with IA.Denom filled when the code is found, and -1 when it is not found or on
        ' error. On error IA is left unchanged.
        On Error GoTo L_Erro
        Dim oA As New oTipoAfast
        With oA
            SetaConexao(.BD)
            .TipoBanco = HSIS.BDClasse
            .TipoAfastamento = pCodAfast
            .TotalSet = False
            ' TotalSet False before MontaSet follows the same lookup pattern as CR_fGetFuncao.
            .MontaSet()
            If .Retorno <> 0 Then
                ' A code that is not found clears the output name, so callers do not keep a stale
                ' denomination.
                IA.Denom = ""
                CR_fGetTipoAfastam = -1
            Else
                IA.Denom = .Denominacao
                CR_fGetTipoAfastam = 0
            End If
        End With
L_Sair_Function:
        Exit Function

L_Erro:
        CR_fGetTipoAfastam = -1
        Resume L_Sair_Function
    End Function

End Module
