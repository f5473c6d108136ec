'************************************************************************************
'Função: Declara variáveis globais e registra funções públicas
'
'Alterações:   14/03/98
'************************************************************************************
Imports System.Runtime.InteropServices
Imports VBLibrary
Module CR77LibLogin

 Public HSIS As TD_HUMANUS
 Public ZENTATRA As TD_HUMANUS
 Public oLogin As New CRLgnMgr80.CRGerenciadorLogin
 Public oConexaoAtiva As CRCnxMgr80.TD_ConexaoAtiva 'Ini 64-Bits
 'Alteraçoes para a reutilização da conexão e login na importação 
 Public HConexLoginAtivo As CRLgnMgr80.CRGerenciadorLogin.TD_ConexLoginAtivo
 Public Structure TD_ConexLoginAtivo 'Alteraçoes para a reutilização da conexão e login na importação
     Dim CodEmpresa As String
     Dim FonteDados As String
     Dim NroEstacao As Short
     Dim UserID As String
     Dim UsrNivel As Short
 End Structure

 'Entrada: estrutura  HSIS
 'Saída  : Verdadeiro se login com sucesso
 '         Falso se login falhou

 Function CR_f77Login(ByVal pGerenciador As Boolean, Optional ByVal pLoginSilencioso As Boolean = False, Optional ByRef pComando As String = "") As Boolean
     On Error GoTo TrataErro
     Dim cUserNome As String = "", rPerfil As CRLgnMgr80.CRPerfil, nResult As Short
     Dim CR_iNroEstacao As Short, CR_vrecbToolBar As String = "", CR_flagToolBar As Boolean = False
     Dim CR_voperainstToolBar As Short

     oFAD.CR_ClasseBD = HSIS.BDClasse
     oFAD.CR_StrConexao = HSIS.BDCnxString
     CR_flagToolBar = oFAD.CR_fGetOpcaoModulo(9, 12, CR_vrecbToolBar)

     If Trim(CR_vrecbToolBar) = "1" And pLoginSilencioso = False Then
         CR_voperainstToolBar = 1
     Else
         CR_voperainstToolBar = 0
     End If


     CR_f77Login = False
     HSIS.NomeEstacao = CR_fGetNomeComputador()
     With oLogin
         .CR_BDClasse = HSIS.BDClasse
         .CR_BDCnxStr = HSIS.BDCnxString
         .CR_NomeEstacao = HSIS.NomeEstacao
         .CR_NroModulo = HSIS.NroModulo
         .CR_DefUserID = HSIS.DefaultUserName

         If CR_voperainstToolBar = 1 Then

             If VB6VariantMethods.IsMissing6(pComando) Then pComando = ""
             If Trim(pComando) = "" Then
                 If Environ("USERNAME") <> "" Then
                     cUserNome = UCase(Environ("USERNAME"))
                     CR_flagToolBar = CR_fGetUsuarioSistema(cUserNome, CR_vrecbToolBar)
                     If Trim(CR_vrecbToolBar) = "" Then
                         cUserNome = ""
                     End If
                 Else
                     cUserNome = ""
                 End If
             Else
                 cUserNome = pComando
                 CR_flagToolBar = CR_fGetUsuarioSistema(cUserNome, CR_vrecbToolBar)
                 If Trim(CR_vrecbToolBar) = "" Then
                     cUserNome = ""
                 End If
             End If

             If pGerenciador Then
                 .CR_NroModulo = 9
                 rPerfil = .CR_LoginGerenciador()
             Else
                 'se tem nome de usuário, tenta buscar o nivel de privilégio
                 If cUserNome <> "" Then
                     CR_iNroEstacao = CR_f77GetIDEstacao(cUserNome, HSIS.NomeEstacao)
                     rPerfil = .CR_BuscaPrivPerfil(cUserNome)
                 Else
                     'quando for tentar apresentar a tela de login de operador, restaura o 
                     'número do módulo atual (diferente do gerenciador)
                     .CR_NroModulo = HSIS.NroModulo
                     'condição abaixo é para a reutilização do Login na Importação
                     If Not IsNothing(HConexLoginAtivo.FonteDados) Then
                         rPerfil = .CR_LoginOperador(HConexLoginAtivo)
                     Else
                         rPerfil = .CR_LoginOperador()
                     End If
                 End If
             End If
         Else
             If pLoginSilencioso Then
                 .CR_NroModulo = HSIS.NroModulo
                 rPerfil = .CR_BuscaPrivPerfil(HSIS.DefaultUserName)
             Else
                 If pGerenciador Then
                     .CR_NroModulo = 9
                     rPerfil = .CR_LoginGerenciador()
                 Else
                     'quando for tentar apresentar a tela de login de operador, restaura o 
                     'número do módulo atual (diferente do gerenciador)
                     .CR_NroModulo = HSIS.NroModulo
                     If Not IsNothing(HConexLoginAtivo.FonteDados) Then
                         rPerfil = .CR_LoginOperador(HConexLoginAtivo)
                     Else
                         rPerfil = .CR_LoginOperador()
                     End If
                 End If
             End If
         End If

         '----------------------

         If Not rPerfil Is Nothing Then
             If IsNothing(HConexLoginAtivo.FonteDados) Then 'Condição para reutilização do Login na Importação
                 HConexLoginAtivo.FonteDados = HSIS.BDDSN
                 HConexLoginAtivo.NroEstacao = .CR_NroEstacao
                 HConexLoginAtivo.UserID = rPerfil.CR_UserID
                 HConexLoginAtivo.UsrNivel = rPerfil.CR_UserNivel
                 HConexLoginAtivo.CodEmpresa = HSIS.CodEmpresa
             End If
         End If
     End With
     If rPerfil Is Nothing Then
         Exit Function
     End If
     If rPerfil.CR_UserID = "" Then
         'n funcionou ---> cancel
         Exit Function
     Else
         'Inicio WTI-1191
         HSIS.UsrNivel = rPerfil.CR_UserNivel
         HSIS.UsrNome = rPerfil.CR_UserID
         'Fim WTI-1191
         HSIS.UsrNomeNivel = rPerfil.CR_UserNomeNivel
         HSIS.UsrPrivilegioNivel = rPerfil.CR_UserPrivilegioNivel
         HSIS.SysAdmin = rPerfil.CR_SysAdmin
         If CR_voperainstToolBar = 1 And cUserNome <> "" And Not pGerenciador Then
             HSIS.NroEstacao = CR_iNroEstacao
             HSIS.PrimeiroLogin = True
         Else
             HSIS.NroEstacao = oLogin.CR_NroEstacao
             HSIS.PrimeiroLogin = oLogin.CR_PrimeiroLogin
         End If
     End If

     If HSIS.UsrNivel = 0 Then 'Supervisor
         HSIS.UsrPrivilegioNivel = "1111"
         HSIS.UsrNomeNivel = "Supervisor"
     End If

     CR_f77Login = True
     Exit Function

TrataErro:
     nResult = oErr.CR_TrataErros(Err.Number, Err.Description, 16, "LoginIn")
     Resume LoginOut
LoginOut:
     CR_f77Login = False
     HSIS.BDConexao = Nothing
End Function

 Sub CR_s77LogOut()
     'Entrada: estrutura  HSIS
     'Saída  : Informa saída do sistema
     'Rotina : usada para bloquear a saída indevida do sistema

     On Error GoTo TrataErro
     Dim nResult As Short
     If HSIS.BDAberto Then
         oLicMgr.CR_BDClasse = HSIS.BDClasse
         SetaConexao(oLicMgr.CR_BDConexao)
         oLicMgr.LogOutEstacao(HSIS.NroEstacao)
         oLogin.CR_EfetuaLogout()
     End If

     HSIS.UsrNivel = -1
     HSIS.UsrNome = ""
     HSIS.UsrNomeNivel = ""
     HSIS.UsrPrivilegioNivel = ""
     HSIS.SysAdmin = False
LogOutOut:
     Exit Sub

TrataErro:
     nResult = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "LogOut", 1)
     Resume LogOutOut
End Sub

 Sub SetaConexaoNova(ByRef pBDConexaoDestino As ADODB.Connection) 'Ini 64-Bits
     fSetaConexao(pBDConexaoDestino, True)
End Sub

 Sub SetaConexao(ByRef pBDConexaoDestino As ADODB.Connection)
     fSetaConexao(pBDConexaoDestino, False)
 End Sub

 Private Sub fSetaConexao(ByRef pBDConexaoDestino As ADODB.Connection, ByVal pNova As Boolean)

     If pNova Then
         If IsNothing(pBDConexaoDestino) Then
             pBDConexaoDestino = New ADODB.Connection
         End If
         With pBDConexaoDestino
             If .State <> ADODB.ObjectStateEnum.adStateOpen Then
                 .ConnectionTimeout = 300
                 .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                 .Open(HSIS.BDCnxString, "", "", -1)
             End If
             'tratamento para ajuste no formato de data a partir da base de dados, até que seja revisto
             'procedimentos de formato de data e hora futuramente
             If HSIS.BDClasse = HConst.ConstBaseOracle Then
                 .Execute("ALTER SESSION SET NLS_DATE_FORMAT='DD/MM/YYYY'", , -1)
             End If
         End With
     Else
         pBDConexaoDestino = HSIS.BDConexao
     End If
 End Sub
End Module
