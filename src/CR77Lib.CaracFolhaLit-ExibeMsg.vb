' Holds helpers for a payroll front end. They translate payroll-sheet characteristic codes to
' labels and back, and save and restore the payroll calculation parameters in a per-user registry
' key. They wrap the shared security, licence, error and customization managers for privilege,
' restriction and licence checks. The customization routines launch external programs through
' sAbreCustom and keep their titles in CR_vCustom and their process ids in vIDCustomizados.
' CR_s77FechaCustomizacoes later uses those lists to close each program and remove the user's
' module entry.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32

Imports CRCustom80
Imports CRErro80
Imports CRLib80
Imports CRLibFAD80
Imports CRLicMgr80
Imports CRProg80
Imports CRSegMgr80
Imports VBLibrary

Imports CRAudit80.CRAuditoria
Imports CRCnxMgr80.CRGerenciadorConexao
Imports CRCustom80.CRGerenciadorCustomizacao
Imports CRErro80.CRGerenciadorDeErros
Imports CRLib80.CRBiblioteca
Imports CRLibFAD80.CRFncAccessoDados
Imports CRLicMgr80.CRGerenciadorLicenca
Imports CRLicMgr80.CRLicencaUso
Imports CRLgnMgr80.CRGerenciadorLogin
Imports CRProg80.CRProgresso
Imports CRRelMgr80.CRGerenciadorRelatorios
Imports CRRelMgr80.CRRelatorio
Imports CRResMgr80.CRGerenciadorRegrasDeNegocios
Imports CRSegMgr80.CRGerenciadorSeguranca
Imports CRSegMgr80.CRSegurancaGenerica


Partial Module CR77Lib
    'Variaveis de CUSTOMIZACAO

    'GENERICO - Inicializacao Globais

    'Globais de BASE 

    'Variav·.4geis CR_Id2.4 relatórios da selec£o:

    Public Function CR_fCaracFolhaLit(ByVal pCarac As Short, ByVal pTipo As Short) As String
        ' Sheet types 1 and 3 to 6 treat code 0 as the regular sheet. Type 2 treats code 3 as
        ' regular and any other code as "Colet.". For any other pTipo nothing is assigned, so the
        ' function returns Nothing.
        Select Case pTipo
            Case 1, 3, 4, 5, 6
                If pCarac = 0 Then
                    CR_fCaracFolhaLit = "Normal"
                Else
                    CR_fCaracFolhaLit = "Compl."
                End If
            Case 2
                If pCarac = 3 Then
                    CR_fCaracFolhaLit = "Normal"
                Else
                    CR_fCaracFolhaLit = "Colet."
                End If
        End Select
    End Function

    ''' <summary>
    ''' This is the inverse of CR_fCaracFolhaLit, matched on the exact text "Normal". Type 6 has no
    ''' case here, so it falls to Case Else and returns 0 whatever the label. For example,
    ''' CR_fCaracFolhaNum("Colet.", 2) gives 4, and CR_fCaracFolhaNum("Compl.", 6) gives 0.
    ''' </summary>
    Public Function CR_fCaracFolhaNum(ByVal pCarac As String, ByVal pTipo As Short) As Short
        Select Case pTipo
            Case 1, 3, 4, 5
                If pCarac = "Normal" Then
                    CR_fCaracFolhaNum = 0
                Else
                    CR_fCaracFolhaNum = 1
                End If
            Case 2
                If pCarac = "Normal" Then
                    CR_fCaracFolhaNum = 3
                Else
                    CR_fCaracFolhaNum = 4
                End If
            Case Else
                CR_fCaracFolhaNum = 0
        End Select
    End Function

    Public Function CR_sGetIniParamCalc() As Boolean
        ' Registry errors are ignored, so a missing or unreadable value leaves the matching global
        ' at whatever Val or the assignment produces rather than aborting the load.
        On Error Resume Next

        Dim Site As String = ""
        Dim Ret As String = ""

        ' The result stays True when the key does not exist at all. False is returned only when
        ' the key exists but has no DataSelecao value, the marker that CR_sSetIniParamCalc writes
        ' on every save.
        CR_sGetIniParamCalc = True

        ' The key path is built from the session's version, model database and company code, so
        ' each company keeps its own saved parameters.
        Dim YourKey1 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\Mitadex\\" & CR77LibLogin.HSIS.VERSAO & "\\" & CR77LibLogin.HSIS.BDModelo & "\\" & CR77LibLogin.HSIS.CodEmpresa, True)

        If Not IsNothing(YourKey1) Then
            Ret = YourKey1.GetValue("DataSelecao")
            ' GetValue returns Nothing for an absent name, and in VB string comparison Nothing
            ' equals "". A key with no DataSelecao is therefore treated as never saved.
            If Ret = "" Then
                CR_sGetIniParamCalc = False
                YourKey1.Close()
                Exit Function
            End If
            Ret = YourKey1.GetValue("Competencia")
            PC_lCompetencia = Val(Ret)
            Ret = YourKey1.GetValue("TipoDeFolha")
            PC_sTpFolha = Ret
            Ret = YourKey1.GetValue("NomeFolha")
            PC_sNomeFolha = Ret
            Ret = YourKey1.GetValue("TipoDeFolhaAprop")
            PC_sTpFolApr = Ret
            Site = YourKey1.GetValue("FolhaComplementar")
            PC_iFolhaComplem = Val(Site)
            Site = YourKey1.GetValue("DataInicioVigencia")
            PC_dDtIniVig = Site
            Site = YourKey1.GetValue("DataFinalVigencia")
            PC_dDtFimVig = Site
            Site = YourKey1.GetValue("DataPagamento")
            PC_dDtPagto = Site
            Site = YourKey1.GetValue("DataInicioVigOrig")
            PC_dDtIniVigOrig = Site
            Ret = YourKey1.GetValue("Validade")
            PC_iValidade = Val(Ret)
            Site = YourKey1.GetValue("Filial")
            ' Filial is written zero-padded by CR_sSetIniParamCalc. Val drops the padding, so a
            ' stored "0012" is read back as 12.
            I_iNroFilial = Val(Site)
            Site = YourKey1.GetValue("TipoInterno")
            PC_iTipoFlCalc = Val(Site)
            Site = YourKey1.GetValue("Status")
            ' The closed flag is stored as the text "1" or "0". Any other content, or an absent
            ' value, reads as open.
            PC_fFolhaFechada = (Val(Site) = 1)
            YourKey1.Close()
        End If

    End Function

    ''' <summary>
    ''' The mask is removed before Text is cleared and then put back, so the box ends up empty but
    ''' keeps its original input mask.
    ''' </summary>
    Public Sub CR_sLimpaMaskEdit(ByRef pObj As VB6MaskEdBox)

        Dim vMask As String = ""

        vMask = pObj.Mask
        pObj.Mask = ""
        pObj.Text = ""
        pObj.Mask = vMask

    End Sub

    Public Sub CR_sSetIniParamCalc()

        ' Nothing is saved while no start-of-validity date is set, which keeps an unconfigured
        ' session from overwriting a previously saved parameter set.
        If PC_dDtIniVig = "" Then Exit Sub
        Dim ret As Short

        ' Each level of SOFTWARE\Mitadex\version\model\company is opened or created in turn. The
        ' key that CR_sGetIniParamCalc reads must exist before values are written.
        Dim YourKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\Mitadex", True)

        If IsNothing(YourKey) Then
            ' Each level is created from its parent and closed right away, then reopened writable
            ' on the next step. This avoids holding handles across levels.
            YourKey = Registry.CurrentUser.OpenSubKey("SOFTWARE", True)
            'AVISO: criando Chave Principal. Não pode excluí-la se existir alguma customização no registro
            YourKey.CreateSubKey("Mitadex").Close()
        End If
        YourKey.Close()

        YourKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\Mitadex\\" & CR77LibLogin.HSIS.VERSAO, True)

        If IsNothing(YourKey) Then
            YourKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\Mitadex", True)
            YourKey.CreateSubKey(CR77LibLogin.HSIS.VERSAO).Close()
        End If
        YourKey.Close()

        YourKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\Mitadex\\" & CR77LibLogin.HSIS.VERSAO, True)

        If Not IsNothing(YourKey) Then
            'Cria CHAVE DO BD MODELO
            Dim vPai As RegistryKey = YourKey
            ' vPai keeps the parent open so the child can be created from it if OpenSubKey returns
            ' Nothing. The parent is closed only after the child handle has been obtained.
            YourKey = YourKey.OpenSubKey(CR77LibLogin.HSIS.BDModelo, True)

            If IsNothing(YourKey) Then
                'vou incluir se não existir, senao denuncia um erro inexistente
                YourKey = vPai
                YourKey.CreateSubKey(CR77LibLogin.HSIS.BDModelo).Close()
                YourKey = YourKey.OpenSubKey(CR77LibLogin.HSIS.BDModelo, True)

            End If
            vPai.Close()

            vPai = YourKey
            YourKey = YourKey.OpenSubKey(CR77LibLogin.HSIS.CodEmpresa, True)

            If IsNothing(YourKey) Then
                YourKey = vPai
                YourKey.CreateSubKey(CR77LibLogin.HSIS.CodEmpresa).Close()
                YourKey = YourKey.OpenSubKey(CR77LibLogin.HSIS.CodEmpresa, True)
            End If
            vPai.Close()

            If Not IsNothing(YourKey) Then
                ' DataSelecao is written first with today's date. Its presence is what makes
                ' CR_sGetIniParamCalc return True on the next load.
                YourKey.SetValue("DataSelecao", VB6Methods.Format6(Today, ("dd/mm/yyyy"), 0, 0))
                YourKey.SetValue("Competencia", Trim(VB6Methods.Str6(PC_lCompetencia)))
                YourKey.SetValue("TipoDeFolha", PC_sTpFolha)
                YourKey.SetValue("NomeFolha", PC_sNomeFolha)
                YourKey.SetValue("TipoDeFolhaAprop", PC_sTpFolApr)
                YourKey.SetValue("FolhaComplementar", Trim(VB6Methods.Str6(PC_iFolhaComplem)))

                YourKey.SetValue("DataInicioVigencia", PC_dDtIniVig)
                YourKey.SetValue("DataFinalVigencia", PC_dDtFimVig)

                YourKey.SetValue("DataPagamento", PC_dDtPagto)

                YourKey.SetValue("DataInicioVigOrig", PC_dDtIniVigOrig)

                YourKey.SetValue("Validade", Trim(VB6Methods.Str6(PC_iValidade)))
                ' The branch number is passed to CR_fAjustaDireita with width 4 and fill "0",
                ' while the other numeric values are stored as trimmed Str6 text.
                YourKey.SetValue("Filial", Trim(oLib.CR_fAjustaDireita(CStr(I_iNroFilial), 4, "0")))
                YourKey.SetValue("TipoInterno", CStr(PC_iTipoFlCalc))
                ' The boolean is stored as "1" or "0" to match the Val(Site) = 1 test used when
                ' reading it back.
                YourKey.SetValue("Status", IIf(PC_fFolhaFechada, "1", "0"))
                YourKey.Close()
            End If
        End If
    End Sub

    Public Function CR_f76BuscaPrivilegios(ByVal pModulo As Short, _
                                           ByVal pCdRec As String, _
                                           Optional ByVal pQuieto As Short = 0) As String
        On Error GoTo TrataErro

        Dim i As Short
        Dim vCR_Privilegios As String = ""
        Dim vDummy As Short
        Dim vPrivilegioTotal As String = ""

        'Inicializa retorno
        Dim oUsr As New Usuario

        ' There are three outcomes: "" when the user level is 0 (checked before anything else),
        ' "**" when no privilege applies or an error occurs, and otherwise the privilege string
        ' returned by Usuario.TemAcesso.
        CR_f76BuscaPrivilegios = ""

        If CR77LibLogin.HSIS.UsrNivel = 0 Then Exit Function

        'Verifica se codigo recurso foi informado
        If Trim(pCdRec) = "" Then
            ' A blank resource code shows error 403 and is reported as "**", the same marker used
            ' for no access.
            i = oErr.CR_ExibeErros(403, "", 16, "Busca Privilégios", 1)
            CR_f76BuscaPrivilegios = "**"
            Exit Function
        End If

        'Verifica se Pedido de Confirmacao foi enviado
        If VB6VariantMethods.IsMissing6(pQuieto) Then
            vDummy = 0
        Else
            vDummy = pQuieto
        End If

        'Busca Privilegios
        With oUsr
            vPrivilegioTotal = .TemAcesso(CR77LibLogin.HSIS.UsrNome, pCdRec)
            ' An empty answer from TemAcesso is turned into "**", so callers can always tell a
            ' denied lookup from the level-0 empty result.
            If vPrivilegioTotal = "" Then
                CR_f76BuscaPrivilegios = "**"
            Else
                CR_f76BuscaPrivilegios = vPrivilegioTotal
            End If
        End With

TrataFim:
        Exit Function

TrataErro:
        i = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Privilégios", 0)
        CR_f76BuscaPrivilegios = "**"

        Resume TrataFim

    End Function

    Public Function CR_GetSqlAplRestricao(ByVal pEmp As String, _
                                          ByVal pTxFilial As String, _
                                          ByVal pTxLotacao As String, _
                                          ByVal pTipo As crEnumTipoRestricao) As String

        ' Both SQL-restriction helpers pass their arguments unchanged to the security manager. The
        ' Apl and Rel variants differ only in which manager method they call.
        With oSegMgr
            CR_GetSqlAplRestricao = .CR_GetSqlAplRestricao(pEmp, pTxFilial, pTxLotacao, pTipo)
        End With

    End Function

    Public Function CR_GetSqlRelRestricao(ByVal pEmp As String, _
                                          ByVal pTxFilial As String, _
                                          ByVal pTxLotacao As String, _
                                          ByVal pTipo As crEnumTipoRestricao) As String
        With oSegMgr
            CR_GetSqlRelRestricao = .CR_GetSqlRelRestricao(pEmp, pTxFilial, pTxLotacao, pTipo)
        End With

    End Function

    Public Function CR_f76ChecaUsrPriv(ByVal pUsrPriv As String, _
                                       ByVal pOper As crEnumPrivilegios, _
                                       Optional ByVal pQuieto As Short = 0) As Boolean
        Dim vDummy As Short

        With oSegMgr
            ' When the privilege is missing, message 470 is shown with the privilege's display
            ' name, unless pQuieto is 1. The result is False either way.
            If Not .CR_ValidaPrivilegioUsuario(pUsrPriv, pOper) Then
                CR_f76ChecaUsrPriv = False
                If pQuieto <> 1 Then
                    vDummy = oErr.CR_ExibeErros(470, "", 16, .CR_NomePrivilegio(pOper), 1)
                End If
            Else
                CR_f76ChecaUsrPriv = True
            End If
        End With

    End Function


    Public Function CR_GetAcessoLotacao(ByVal pEmp As String, _
                                ByVal pTxFilial As String, _
                                ByVal pTxLotacao As String, _
                                ByVal pTipo As crEnumTipoRestricao) As Boolean

        Dim vCodRet As Short


        With oSegMgr

            ' The security manager reports access as code 0. Any non-zero code, whatever its
            ' value, becomes False.
            vCodRet = .CR_GetAcesso(pEmp, pTxFilial, pTxLotacao, pTipo)
            If vCodRet = 0 Then
                CR_GetAcessoLotacao = True
            Else
                CR_GetAcessoLotacao = False
            End If

        End With

    End Function

    Public Function CR_GetAcessoTipoPessoa(ByVal pTipoPessoa As String, _
                                         ByVal pTipo As crEnumTipoRestricao) As Boolean

        Dim vCodRet As Short


        With oSegMgr

            ' This uses the same 0-means-allowed convention as CR_GetAcessoLotacao, applied to the
            ' person-type restriction.
            vCodRet = .CR_GetAcessoTipoPessoa(pTipoPessoa, pTipo)
            If vCodRet = 0 Then
                CR_GetAcessoTipoPessoa = True
            Else
                CR_GetAcessoTipoPessoa = False
            End If

        End With

    End Function

    Public Function CR_f76GetDadosPrograma(ByVal pPath As String, _
                                           ByVal pProgEXE As String) As Boolean
        On Error GoTo TrataErro

        Dim vData As String = ""
        Dim vTam As String = ""
        Dim vTamanho As Integer
        Dim vVersao As String = ""
        Dim vDataAtu As String = ""
        Dim vDataSis As String = ""
        Dim i As Short

        Dim VP As New o76VersaoPrograma

        ' The result starts as True, so a custom session, a missing executable or a file-not-found
        ' error all let the caller continue. False comes only from a refused alert or an
        ' unexpected error.
        CR_f76GetDadosPrograma = True
        CR77LibLogin.HSIS.DadosPrograma = ""

        If CR77LibLogin.HSIS.Custom Then
            'Custom no EXE gerou o erro no passado...
            'Verificacao esta causando mais problemas que seu beneficio... Retira ela no EXE e deixa em aberto para conferir SO no IDE:
        Else
            ' When Dir6 returns "", the executable is absent and nothing is recorded.
            ' DadosPrograma stays empty.
            If VB6Methods.Dir6(pPath & "\" & pProgEXE & ".exe", FileAttribute.Normal) = "" Then
            Else
                vData = VB6Methods.Format6(VB6Methods.FileDateTime6(pPath & "\" & pProgEXE & ".exe"), "dd/mm/yyyy hh:mm:ss", 0, 0)
                vTamanho = FileLen(pPath & "\" & pProgEXE & ".exe")
                vTam = VB6Methods.Format6(vTamanho, "#,##0", 0, 0)
                vVersao = VisualBasic6_Support.App6.Major & VisualBasic6_Support.App6.Minor & VisualBasic6_Support.App6.Revision

                ' DadosPrograma holds the formatted size and timestamp, for example "1,234,567 - "
                ' followed by the date and time, for display elsewhere.
                CR77LibLogin.HSIS.DadosPrograma = vTam & " - " & vData

                With VP
                    CR77LibLogin.SetaConexao(.BD)
                    ' The stored record is keyed by the first 8 characters of the program name, so
                    ' longer names that share those 8 characters share one record.
                    .NomePrograma = Left(pProgEXE, 8)
                    .MontaSet()
                    ' Retorno 0 means a record already exists. Only the date part (the first 10
                    ' characters) and the byte size are compared, so a rebuild on the same day
                    ' with the same size passes silently.
                    If .Retorno = 0 Then
                        'Dados ja foram gravados :
                        vDataAtu = Left(vData, 10)
                        vDataSis = Left(.DataHora, 10)
                        If vDataAtu <> vDataSis Or vTamanho <> .Tamanho Then
                            ' Style 36 asks a yes/no question. Only answer 6 (Yes) accepts the
                            ' changed executable and goes on to overwrite the stored data. Any
                            ' other answer returns False without saving.
                            If oErr.CR_Msg(573, 36, "Alerta") <> 6 Then
                                CR_f76GetDadosPrograma = False
                                GoTo TrataFim
                            End If
                        End If
                    ' Retorno 2 skips saving. Any other non-zero Retorno falls through and saves a
                    ' new record.
                    ElseIf .Retorno = 2 Then
                        'passa batido, senao tem registro
                        GoTo TrataFim
                    End If
                    .Tamanho = vTamanho
                    .DataHora = vData
                    .VERSAO = vVersao
                    .Salva()
                End With

            End If
        End If

TrataFim:
        VP = Nothing
        Exit Function

TrataErro:
        ' Error 53 (file not found) is ignored, which keeps the initial True result and whatever
        ' DadosPrograma already holds.
        If Err.Number = 53 Then
            Resume TrataFim
        End If
        i = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca dados do Programa", 0)
        CR77LibLogin.HSIS.DadosPrograma = ""
        CR_f76GetDadosPrograma = False
        Resume TrataFim
    End Function

    Public Function CR_f76ExisteModulo(ByVal pNroModulo As Short) As String

        ' The root directory and the module's Exec value are joined with no separator added. The
        ' result is the file name when it exists and "" otherwise, so callers test it for
        ' emptiness.
        CR_f76ExisteModulo = VB6Methods.Dir6(CR77LibLogin.HSIS.DiretorioRoot & CR_vModulo(pNroModulo).Exec, FileAttribute.Normal)

    End Function

    Public Sub CR_sResetProgresso()
        On Error Resume Next

        ' Errors are ignored, so this can be called even when no progress display is active.
        oProgresso.CR_Termina()

    End Sub

    <STAThread()> _
    Public Function CR_sExibeMsg(ByVal pModo As Short, Optional ByVal pMsg As String = "") As System.Threading.Thread
        On Error Resume Next

        With oErr
            ' Mode 0 shows the static message and returns the thread from the error manager, then
            ' pauses one second. Any other mode hides the message and returns Nothing.
            If pModo = 0 Then
                CR_sExibeMsg = .CR_ShowStaticMsg(pMsg)
                Threading.Thread.Sleep(1000)
            Else
                .CR_HideStaticMsg("")
                CR_sExibeMsg = Nothing
            End If
        End With

    End Function

    Public Function CR_f76GetSalario(ByVal IC As TD_InfoCargo) As Double
        On Error GoTo TrataErro

        Dim vVlrFaixa As Double
        Dim i As Short

        'Inicializa variaveis
        CR_f76GetSalario = 0

        ' Without a valid validity date the lookup is not attempted and the salary is 0.
        If VB6Methods.IsDate6(IC.Vigencia) = False Then
            Exit Function
        End If

        'GERACAO :
        With oModObj
            ' The value comes back through the vVlrFaixa ByRef argument and is used only when the
            ' lookup reports success. A failed lookup or an error leaves the result at 0.
            If .CR_f76GetValorNivel(IC.Grupo, IC.tabela, IC.Vigencia, IC.Classe, IC.Nivel, vVlrFaixa, 0, "") Then
                CR_f76GetSalario = vVlrFaixa
            End If
        End With

TrataFim:
        Exit Function

TrataErro:
        i = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Nível Salarial", 0)
        Resume TrataFim
    End Function

    Public Function CR_f77VerificaLicenca(Optional ByVal pNroModulo As Long = 0, Optional ByVal pNroChaveModKey As Long = 0) As Boolean
        On Error GoTo TrataErro

        Dim iDummy As Integer
        Dim vTipoConex As String = ""

        'Inicializa Variaveis
        CR_oLicencaUso = New CRLicencaUso
        CR_f77VerificaLicenca = False
        Dim vNumSerie, vRet As Integer

        With oLicMgr
            .CR_BDClasse = CR77LibLogin.HSIS.BDClasse
            CR77LibLogin.SetaConexao(.CR_BDConexao)

            CR_oLicencaUso = oLicMgr.CR_BuscaLicenca()
            CR_oLicencaUso.CR_Decodifica(CR_oLicencaUso.CR_Licenca)

            ' With a module number, only that module's release key is fetched into iDummy. Without
            ' one, the key for the session's own module is stored in HSIS.NroChaveModulo for the
            ' checks below.
            If pNroModulo > 0 Then
                iDummy = .CR_ModuloLiberado(pNroModulo)
            Else
                CR77LibLogin.HSIS.NroChaveModulo = .CR_ModuloLiberado(CR77LibLogin.HSIS.NroModulo)
            End If

            ' The serial number is taken from the first 8 characters of the licence text through
            ' CR_fCHex2Decimal. It feeds the module key formula.
            vNumSerie = oLib.CR_fCHex2Decimal(Left(CR_oLicencaUso.CR_Licenca, 8))

            CR77LibLogin.HSIS.NroPessoasCadastradas = .CR_PessoasCadastradas()
            CR77LibLogin.HSIS.NroPessoasContratadas = CR_oLicencaUso.CR_NroColaboradores
            CR77LibLogin.HSIS.TipoLicenca = CR_oLicencaUso.CR_Modo

        End With

        If pNroModulo > 0 Then
            If pNroChaveModKey > 0 Then
                ' Division binds tighter than addition, so the expected key is Int(serial / module
                ' + modkey). For example, serial 1001, module 8 and modkey 5 give Int(125.125 + 5)
                ' = 130, which must equal the released key.
                If Int(vNumSerie / pNroModulo + pNroChaveModKey) = iDummy Then
                    'Chave de Módulo Key PONTO x COMP é a mesma ? Então OK....
                Else
                    Exit Function
                End If
            End If
        Else
            ' The key checks and the headcount check below are skipped while running in the IDE.
            If Not InIDE() Then
                'Testa Chave de Modulo Nivel 1
                If CR77LibLogin.HSIS.NroChaveModKey > 0 Then
                    If CR77LibLogin.HSIS.NroChaveModulo = 0 Then
                        ' A configured key modifier with no released key for the module fails with
                        ' error 1039. A mismatch fails with 1040, and that message shows the key
                        ' found.
                        vRet = oErr.CR_ExibeErros(1039, "", 16, "Inicialização", 1)
                        Exit Function
                    Else
                        If Int(vNumSerie / CR77LibLogin.HSIS.NroModulo + CR77LibLogin.HSIS.NroChaveModKey) = CR77LibLogin.HSIS.NroChaveModulo Then
                            'Chave de Módulo Key PONTO x COMP é a mesma ? Então OK....
                        Else
                            vRet = oErr.CR_ExibeErros(1040, "", 16, "Inicialização: Chave = " & CR77LibLogin.HSIS.NroChaveModulo, 1)
                            Exit Function
                        End If
                    End If
                End If
            End If
        End If

        ' A call for a specific module stops here with success. The headcount check below applies
        ' only to the session's own module.
        If pNroModulo > 0 Then
            CR_f77VerificaLicenca = True
            Exit Function
        End If

        'Verifica se existe licenca ?
        If Not InIDE() Then
            If CR77LibLogin.HSIS.PrimeiroLogin Then
                ' On the first login, the number of registered people and the station are checked
                ' against the licence. Failure returns False so the login can question it.
                If Not oLicMgr.CR_VerificaLicenca(CR77LibLogin.HSIS.NroPessoasCadastradas, CR77LibLogin.HSIS.NroEstacao, CR_oLicencaUso) Then
                    Exit Function    'Nao passa, estoura a licencia, questiona no login
                End If
            End If
        End If

        CR_f77VerificaLicenca = True              'Passa, continua o Login

TrataFim:
        Exit Function

TrataErro:
        CR_s77ExibeMsg(Err, "Valida Licença")
        ' Error 1052 is still treated as success. Other errors pass only inside the IDE.
        If Err.Number = 1052 Then
            'Comando NOVO, não passa.... versao incompatível no BD
            CR_f77VerificaLicenca = True
        Else
            If InIDE() Then
                CR_f77VerificaLicenca = True
            Else
                CR_f77VerificaLicenca = False
            End If
        End If
        Resume TrataFim
        Resume
    End Function


    Public Function CR_f77VerificaSeColabAtivo(ByVal pCodPessoa As Integer) As Boolean
        Dim vRst As ADODB.Recordset
        Dim vSQL As String = ""
        Dim vAchou As Boolean = False


        CR_f77VerificaSeColabAtivo = False


        ' Active means not a candidate and with a last situation other than '3'. pCodPessoa is
        ' numeric, so it is concatenated without quotes.
        vSQL = "SELECT mteCodPessoa FROM MATRICULA_EXTERNA"
        vSQL = vSQL & " WHERE mteCandidato = 0 AND mteUltSituacao <> '3'"
        vSQL = vSQL & " AND mteCodPessoa = " & pCodPessoa


        vRst = CR77LibLogin.HSIS.BDConexao.Execute(vSQL, , 0)

        ' Finding any row at all is enough. The person code is not read back.
        If Not (vRst.EOF) Then
            vAchou = True
        End If

        If Not (vRst Is Nothing) Then vRst.Close()
        vRst = Nothing

        CR_f77VerificaSeColabAtivo = vAchou


    End Function

    Public Function CR_f77PessoasCadastradas() As Integer
        Dim vRst As ADODB.Recordset
        Dim vSQL As String = ""
        Dim vRet As Integer


        CR_f77PessoasCadastradas = 0


        vSQL = "SELECT Count(mteCodPessoa) as NP FROM MATRICULA_EXTERNA"
        vSQL = vSQL & " WHERE mteCandidato = 0 AND mteUltSituacao <> '3'"


        vRst = CR77LibLogin.HSIS.BDConexao.Execute(vSQL, , 0)

        If Not (vRst.EOF) Then
            ' Prefixing "0" with & turns a Null count into "0" before conversion to Integer. A
            ' count of 42 becomes "042", which is 42.
            vRet = 0 & vRst.Fields("NP").Value
        End If

        If Not (vRst Is Nothing) Then vRst.Close()
        vRst = Nothing

        CR_f77PessoasCadastradas = vRet

    End Function

    Public Sub CR_s77ExecutaCustomizacao(ByVal pModulo As Short, ByVal pIdent As String)
        On Error GoTo TrataErro

        Dim vIDCustom As Integer
        Dim Comando As String = ""
        Dim Param As String = ""
        Dim vTitulo As String = ""
        Dim vMsg As String

        'Inicializa variaveis
        If Trim(pIdent) = "" Then Exit Sub

        'Redimensiona array com lista de customizações
        ReDim Preserve CR_vCustom(CR_iCustPtr)

        vMsg = pIdent
        'Executa Customização

        VisualBasic6_Support.Screen6.MousePointer = VBRUN.MousePointerConstants.vbHourglass
        With oCustomMgr
            .CR_NroModulo = pModulo
            .CR_Identificacao = pIdent
            .CR_BuscaCustomizacao(False)

            If .CR_Retorno = 0 Then
                vTitulo = .CR_Titulo
                Comando = .CR_Executavel
                CR_vCustom(CR_iCustPtr) = vTitulo
                ' The command line gets a leading space only when present, so an empty one adds
                ' nothing to the arguments built by sAbreCustom.
                If .CR_LinhaComando = "" Then
                    Param = ""
                Else
                    Param = " " & .CR_LinhaComando
                End If

                'Incrementa ponteiro de  customizações
                CR_iCustPtr = CR_iCustPtr + 1
            Else
                vIDCustom = oErr.CR_Msg(254, 16, "Execução")
                GoTo TrataFim
            End If
        End With

        'Chama EXE do relatório
        sAbreCustom(vTitulo, Comando, Param)
        ' vIDUltimoCustom is reset to 0 by sAbreCustom, so a failed launch records a process id of
        ' 0.
        vIDCustom = vIDUltimoCustom

        VB6Methods.DoEvents6()

        ' A first entry of 0 is taken to mean the list is unused, and the id is written into the
        ' last slot (index 0 while the array has one element). Otherwise the array grows by one
        ' and the id is appended.
        If vIDCustomizados(0) = 0 Then
            vIDCustomizados(VB6ArrayMethods.UBound6(vIDCustomizados, 1)) = vIDCustom
        Else
            ReDim Preserve vIDCustomizados(VB6ArrayMethods.UBound6(vIDCustomizados, 1) + 1)
            vIDCustomizados(VB6ArrayMethods.UBound6(vIDCustomizados, 1)) = vIDCustom
        End If


TrataFim:
        VisualBasic6_Support.Screen6.MousePointer = VBRUN.MousePointerConstants.vbDefault
        Exit Sub

TrataErro:
        ' Errors 53 and 76 (file or path not found) get a plain information box naming the option
        ' and program. Everything else goes to the error manager.
        If Err.Number = 53 Or Err.Number = 76 Then
            Dim vMsgErro As String = "Opção: " & vTitulo & vbCrLf & "Programa '" & Comando & "' não responde!"
            VB6Methods.MsgBox6(vMsgErro, MsgBoxStyle.Information, "Execução de Programa")
        Else
            vIDCustom = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Execução de Programa", 0)
        End If
        Resume TrataFim

    End Sub

    Private vIDUltimoCustom As Integer

    ''' <summary>
    ''' Called on the Exited event, this disposes the Process object once the launched program ends.
    ''' </summary>
    Private Sub sLiberaProcesso(ByVal sender As Object, ByVal e As System.EventArgs)
        CType(sender, System.Diagnostics.Process).Dispose()
    End Sub

    Private Sub sAbreCustom(ByVal Tit As String, ByVal EXE As String, ByVal param As String)

        Dim result As Integer
        Dim i As Short = 0
        vIDUltimoCustom = 0

        Try
            Dim Parametros As String = ""
            i = 6
            ' The arguments are " /source /station /user /level " followed by param. For example,
            ' source BD1, station 3, user U1 and level 2 give " /BD1 /3 /U1 /2" plus the
            ' customization's own command line.
            With CR77LibLogin.oConexaoAtiva
                Parametros = " /" & CR77LibLogin.HConexLoginAtivo.FonteDados
                Parametros = Parametros & " /" & CR77LibLogin.HConexLoginAtivo.NroEstacao
                Parametros = Parametros & " /" & CR77LibLogin.HConexLoginAtivo.UserID
                Parametros = Parametros & " /" & CR77LibLogin.HConexLoginAtivo.UsrNivel
                Parametros = Parametros & " " & param


                Dim vNomeExe() As String = EXE.Split("\")


                Dim Start As System.Diagnostics.ProcessStartInfo
                ' A name with no backslash is resolved under the Bin folder of the root directory.
                ' The Replace collapses a doubled separator, so a root of D:\X\ yields D:\X\Bin\
                ' rather than D:\X\\Bin\.
                If UBound(vNomeExe) = 0 Then 'está sendo chamado apenas o EXE ou seja, dentro da pasta BIN
                    Start = New System.Diagnostics.ProcessStartInfo((CR77LibLogin.HSIS.DiretorioRoot & "\Bin\").Replace("\\Bin\", "\Bin\") & vNomeExe(UBound(vNomeExe)))
                Else 'deve ser mandado o path tb
                    Start = New System.Diagnostics.ProcessStartInfo(EXE)
                End If

                Start.WindowStyle = ProcessWindowStyle.Maximized
                ' Output redirection requires UseShellExecute to be False. Both redirected streams
                ' are then read asynchronously so the child's pipes are drained as it writes.
                Start.UseShellExecute = False
                Start.Arguments = Parametros
                Start.RedirectStandardOutput = True
                Start.RedirectStandardError = True
                Dim vProc As System.Diagnostics.Process = System.Diagnostics.Process.Start(Start)
                Dim pgm As IntPtr = vProc.Handle
                ' The process id is what CR_s77FechaCustomizacoes later passes to
                ' ProcessTerminate.
                vIDUltimoCustom = vProc.Id
                vProc.BeginOutputReadLine()
                vProc.BeginErrorReadLine()
                AddHandler vProc.Exited, AddressOf sLiberaProcesso
                ' Exited is raised only once EnableRaisingEvents is True. The handler is attached
                ' before that, so sLiberaProcesso receives the event.
                vProc.EnableRaisingEvents = True
                i = 7
                System.Windows.Forms.Application.DoEvents()

            End With
        Catch ex As Exception
            ' Any launch failure is shown with its stack trace and not rethrown, which leaves
            ' vIDUltimoCustom at 0.
            System.Windows.Forms.MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Public Sub CR_s77FechaCustomizacoes()
        ' With errors ignored, a Nothing CR_vCustom makes the UBound6 call fail silently, and the
        ' IsNothing test then exits.
        On Error Resume Next

        Dim i, vUBound As Short
        Dim vResp As Boolean
        Dim vUsrPriv As String = ""
        Dim vNumEstacao As String = ""

        vUBound = VB6ArrayMethods.UBound6(CR_vCustom, 1)

        If IsNothing(CR_vCustom) Then Exit Sub
        For i = 0 To vUBound
            'Verifica se customização está ativa (canal aberto)
            If CR_vCustom(i) <> "" Then
                ' Each launched customization is closed by its stored title. Empty slots from
                ' failed lookups are skipped.
                CR77LibWAPI.CR_sFechaModulo(CR_vCustom(i))
            End If
            VB6Methods.DoEvents6()
        Next

        'Remove custoMizações ativas da estação e usuário
        vUBound = VB6ArrayMethods.UBound6(vIDCustomizados, 1)
        For i = 0 To vUBound
            ' Every recorded process id is also terminated, including the 0 placeholder when no
            ' program was launched.
            ProcessTerminate(vIDCustomizados(i))
        Next i

        ' Option 9/11 decides whether the module entry is keyed per station. When it is "1",
        ' station 7 is appended as "00007" to the station name.
        vResp = oFAD.CR_fGetOpcaoModulo(9, 11, vUsrPriv)
        If Trim(vUsrPriv) = "1" Then
            vNumEstacao = VB6Methods.Format6(CR77LibLogin.HSIS.NroEstacao, "00000", 0, 0)
        Else
            vNumEstacao = ""
        End If

        vResp = oModObj.CR_f77RemoveEntradaModulo(CR77LibLogin.HSIS.UsrNome, _
                                                  CR77LibLogin.HSIS.NomeEstacao & vNumEstacao, _
                                                  CR77LibLogin.HSIS.NroModulo)

    End Sub

    Public Sub CR_s77ExibeMsg(ByVal objErr As ErrObject, ByVal Titulo As String)
        Dim iErr As Short
        Dim vTitulo As String = ""

        ' Errors whose HelpFile is "MITADEX" are passed to CR_ExibeErros with 1, all others with
        ' 0. The title gets the error source in brackets.
        If objErr.HelpFile = "MITADEX" Then
            iErr = 1
        Else
            iErr = 0
        End If

        vTitulo = Titulo & " [" & objErr.Source & "]"
        iErr = oErr.CR_ExibeErros(objErr.Number, objErr.Description, 16, vTitulo, iErr)

    End Sub

End Module
