'************************************************************************************
'Função: Controle do Menu e carga dos formulários
'
'Alterações: 14/03/98
'************************************************************************************
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VBLibrary
Module CR77LibView

 Public FMDI As VB6MdiForm
 Public FMDINroTela As Short = 0

 Public Delegate Sub CR_sExibeMsgDelegate(ByVal pModo As Short, ByVal pMsg As String)

 'descrição: Verifica se existe última seleção de empresa e carrega se necessário.
 ' bug 1709, incluido modulo ao conteudo do registro

 Public Function CR_f76CarregaEmpresasUsuario() As Boolean
     ' Errors in the registry read or the company load are ignored, so the function returns False
     ' only when the company combo on the main form ends up empty after loading.
     On Error Resume Next
     Dim nResult As Short
     Dim strReg As String = ""
     CR_f76CarregaEmpresasUsuario = True

     'bug 1709
     Dim RegKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\\Humanus\\" + HSIS.VERSAO + "\\UltimaSelecao", True)
     If Not IsNothing(RegKey) Then
         strReg = RegKey.GetValue("Empresa")
         RegKey.Close()
     End If

     ' FMDI must already be set by CR_s76SetMDI, because the combo is reached late-bound through
     ' the main form.
     Call CR_sCarregaEmpresas(CObj(FMDI).cbEmpresa, HSIS.UsrNome, HSIS.UsrNivel, strReg)
     If CObj(FMDI).cbEmpresa.ListCount = 0 Then
         nResult = oErr.CR_Msg(519, 16, "Inicialização")
         CR_f76CarregaEmpresasUsuario = False
     End If

 End Function

 Public Function CR_fSetProgresso(ByRef pCap As String, _
                                  ByRef pModo As Short, _
                                  ByRef pProc As String, _
                                  ByRef pTitulo As String, _
                                  ByRef pPerc As Short) As Boolean

     On Error Resume Next

     With oProgresso
         ' Modes 0 and 2 start a process, so the window and process titles are set and progress is
         ' reset to 0 percent; mode 2 also stops the user from interrupting it. Any other mode is
         ' an update that sends pPerc as given.
         If pModo = 0 Or pModo = 2 Then
             .CR_iTituloJanela = pCap
             .CR_iTituloProcesso = pTitulo
             If pModo = 2 Then
                 .CR_iPermiteInterromper = False
             End If

             CR_fSetProgresso = .CR_SetProgresso(pProc, 0)
         Else
             .CR_iTituloJanela = pCap
             .CR_iTituloProcesso = pTitulo

             CR_fSetProgresso = .CR_SetProgresso(pProc, pPerc)
         End If

     End With

 End Function

 'Verifica quais customizações devem ser apresentadas através do menu (relatórios, em geral)
 Public Function CR_f77CarregaCustomizacoes() As Boolean
     On Error GoTo TrataErro
     Dim nCont As Short, nStatus As Short

     ' The menu and the custom list are rebuilt from scratch on each call, so entries from an
     ' earlier user or module are dropped.
     ReDim vIDCustomizados(0)
     CR_f77CarregaCustomizacoes = False
     CR_iCustPtr = 0
     With oCustomMgr
         .CR_ClasseBD = HSIS.BDClasse
         .CR_NroModulo = HSIS.NroModulo
         .CR_UserID = HSIS.UsrNome
         .CR_BuscaCustomizacao(True)
         ' A nonzero return from the first search means there is nothing to show; the function
         ' then returns False and leaves menu entry 0 as it was.
         If .CR_Retorno <> 0 Then
             Exit Function
         End If
         nCont = 0
         While .CR_Retorno = 0
             ReDim Preserve CR_vCustom(nCont)
             ' Entry 0 already exists in the menu control array, so it is only relabelled, while
             ' later entries are created with Load at the next index.
             If nCont = 0 Then
                 'Primeira carga da customização do menu
                 CObj(FMDI).mnuCustomOpc(0).Caption = .CR_Identificacao
                 CObj(FMDI).mnuCustomOpc(0).Tag = .CR_Identificacao
             Else
                 'Carrega dinamicamente as outras entradas no menu a partir da primeira
                 Call CObj(FMDI).mnuCustomOpc.Load(nCont)
                 CObj(FMDI).mnuCustomOpc(nCont).Caption = .CR_Identificacao
                 CObj(FMDI).mnuCustomOpc(nCont).Tag = .CR_Identificacao
             End If
             ' An entry is disabled when the customization is not released or when the first
             ' character of the user's privilege string is "0".
             If Not .CR_Liberada Or Left(.CR_PrivilegioUsuario, 1) = "0" Then
                 'Desabilita a entrada caso não tenha acesso ou não esteja liberada para acesso
                 CObj(FMDI).mnuCustomOpc(nCont).Enabled = False
             Else
                 'Habilita caso tenha acesso e esteja liberada para acesso
                 CObj(FMDI).mnuCustomOpc(nCont).Enabled = True
             End If
             nCont = nCont + 1
             Call .CR_LeProximo()
             ' DoEvents keeps the main window painting while many entries are loaded one by one.
             System.Windows.Forms.Application.DoEvents()
         End While
     End With
     CR_f77CarregaCustomizacoes = True
LeaveFunc:
     Exit Function
TrataErro:
     nStatus = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Carga de Customizações", 0)
     Resume LeaveFunc
     Resume
End Function

 Public Sub CR_s76SetMDI(ByVal pMDI As VB6MdiForm)
     'Entrada: MDI form
     'Saída  : Tamanho da janela default
     '-------
     'Rotina : Obtém o tamanho do Screen e ajusta a janela principal default com 95% do width x height
     'Ref    : Screen
     On Error Resume Next
     ' FMDI is the shared main form that the other routines in this module use, so it must be set
     ' before any of them run.
     FMDI = pMDI
     FMDI.Top = 120
     FMDI.Left = 120
     ' Width and height are set to 95% of the screen, and the window is placed 120 units from the
     ' top-left corner.
     FMDI.Height = VisualBasic6_Support.Screen6.Height * 0.95
     FMDI.Width = VisualBasic6_Support.Screen6.Width * 0.95
     CObj(FMDI).stBar_Panel1.Text = HSIS.BDDSN

     Dim imgfundo As String
     Dim retornocustimiz As Short
     ' Parameter 6 of the general parameters holds the background suffix, which is passed on to
     ' pick the image file.
     retornocustimiz = oFAD.CR_fGetParamGEF(0, CStr(0), 0, 6, imgfundo)
     Call CR_s76SetaImgFundo(IIf(Trim(imgfundo) <> "", imgfundo, ""))
 End Sub

 Public Function CR_s76SetaImgFundo(Optional ByVal pCST As String = "")

     On Error Resume Next
     Dim imgfundo As String = ""
     Dim strAppPath As String = ""
     Dim aspratio As String = ""
     If HSIS.DiretorioRoot = "" Then
         strAppPath = VisualBasic6_Support.App6.Path + "\"
     Else
         strAppPath = HSIS.DiretorioRoot + "BIN" + "\"
     End If

     ' The screen ratio becomes part of the file name. For example, 16:9 becomes "_16.9", and a
     ' 5:4 screen also uses the 16:9 images.
     aspratio = "_" & GetAspectRadio()
     aspratio = aspratio.Replace("5:4", "16:9")
     aspratio = aspratio.Replace("5:4", "16:9")
     aspratio = aspratio.Replace(":", ".")

     imgfundo = ""
     ' Files with the suffix are searched first, in the order JPG, GIF, BMP, PNG. Only if none of
     ' them exists are the same four types tried without the suffix.
     If Dir(strAppPath + "HUMANUS" & aspratio & "_" + pCST + ".JPG") <> "" Then
         imgfundo = strAppPath + "HUMANUS" & aspratio & "_" + pCST + ".JPG"
     Else
         If Dir(strAppPath + "HUMANUS" & aspratio & "_" + pCST + ".GIF") <> "" Then
             imgfundo = strAppPath + "HUMANUS" & aspratio & "_" + pCST + ".GIF"
         Else
             If Dir(strAppPath + "HUMANUS" & aspratio & "_" + pCST + ".BMP") <> "" Then
                 imgfundo = strAppPath + "HUMANUS" & aspratio & "_" + pCST + ".BMP"
             Else
                 If Dir(strAppPath + "HUMANUS" & aspratio & "_" + pCST + ".PNG") <> "" Then
                     imgfundo = strAppPath + "HUMANUS" & aspratio & "_" + pCST + ".PNG"
                 Else
                     If Dir(strAppPath + "HUMANUS" & aspratio & ".JPG") <> "" Then
                         imgfundo = strAppPath + "HUMANUS" & aspratio & ".JPG"
                     Else
                         If Dir(strAppPath + "HUMANUS" & aspratio & ".GIF") <> "" Then
                             imgfundo = strAppPath + "HUMANUS" & aspratio & ".GIF"
                         Else
                             If Dir(strAppPath + "HUMANUS" & aspratio & ".BMP") <> "" Then
                                 imgfundo = strAppPath + "HUMANUS" & aspratio & ".BMP"
                             Else
                                 If Dir(strAppPath + "HUMANUS" & aspratio & ".PNG") <> "" Then
                                     imgfundo = strAppPath + "HUMANUS" & aspratio & ".PNG"
                                 End If
                             End If
                         End If
                     End If
                 End If
             End If
         End If
     End If
     Dim elm As Object
     Dim foioprimeira As Boolean
     If Trim(imgfundo) <> "" Then
         ' The image goes onto every control named PicFundo. If the form has no such control, it
         ' becomes the form's own background, stretched.
         For Each elm In FMDI.Controls6
             If elm.Name = "PicFundo" Then
                 elm.BackgroundImage = VB6Methods.LoadPicture6(imgfundo, Nothing, Nothing, Nothing, Nothing)
                 foioprimeira = True
             End If
         Next
         If foioprimeira = False Then
             FMDI.BackgroundImage = VB6Methods.LoadPicture6(imgfundo, Nothing, Nothing, Nothing, Nothing)
             FMDI.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
         End If
     End If

 End Function

 Private Function GetAspectRadio() As String
     Dim ScrW, ScrH, Temp As Integer
     Dim x As Long
     Dim ScrWCD As Integer
     Dim ScrHCD As Integer

     If Screen.PrimaryScreen.Primary = True Then
         ScrW = Screen.PrimaryScreen.Bounds.Width
         ScrH = Screen.PrimaryScreen.Bounds.Height
     Else
         ScrW = Screen.AllScreens(1).Bounds.Width
         ScrH = Screen.AllScreens(1).Bounds.Height
     End If

     ' The loops below count up to LCM/ScrW and LCM/ScrH, which are the reduced height and width.
     ' For 1920x1080 the LCM is 17280, so the first loop stops at 9 and the second at 16, and the
     ' result is "16:9".
     x = LCM(ScrH, ScrW)
     Temp = 0
     ScrHCD = 0
     ScrWCD = 0

     Do Until ((x / Temp) = ScrW)
         ScrHCD = ScrHCD + 1
         Temp = Temp + 1
     Loop

     Temp = 0
     Do Until ((x / Temp) = ScrH)
         ScrWCD = ScrWCD + 1
         Temp = Temp + 1
     Loop

     Return ScrWCD & ":" & ScrHCD

 End Function

 Function LCM(ByVal n1 As Long, ByVal n2 As Long) As Long
     Dim troca As Long, dividendo As Long
     ' The product is divided by the greatest common divisor, which Euclid's swapping Mod loop
     ' leaves in n2. For 1080 and 1920 the divisor is 120, so 2073600 divided by 120 gives 17280.
     dividendo = n1 * n2
     Do
         If n1 <= n2 Then
             troca = n1
             n1 = n2
             n2 = troca
         End If
         n1 = n1 Mod n2
     Loop Until n1 = 0
     LCM = dividendo \ n2
 End Function

 'Centralizar o formulário passa por parâmetro
 Public Sub CR_s76CenterForm(ByRef pForm As VB6Form)
     'Entrada: pForm
     '-------
     'Rotina : Centraliza o formulário na MDI
     On Error Resume Next
     pForm.Top = 0
     ' The form is pinned to the top and centered horizontally. For example, an MDI width of 12000
     ' and a form width of 4000 give Left = 4000.
     pForm.Left = FMDI.Width / 2 - pForm.Width / 2
     pForm.Icon = FMDI.Icon
 End Sub

 Private Function fCriaVerificaInic() As Boolean

     Dim stream As System.IO.StreamWriter

     Try

         ' The batch file is written only when missing, so an existing one is kept. It starts
         ' HGravaTela.exe without a new window, from the current directory.
         If Not IO.File.Exists(HSIS.DiretorioRoot & "Bin\stg.bat") Then

             stream = My.Computer.FileSystem.OpenTextFileWriter(HSIS.DiretorioRoot & "Bin\stg.bat", True)
             stream.WriteLine("start /b /d ""%CD%\"" HGravaTela.exe".Replace("\\", "\"))
             stream.Close()

         End If

         ' True is returned only when the check or the write succeeds. On an exception the Catch
         ' block leaves the default False, which sAbreGravador turns into a message to the user.
         fCriaVerificaInic = True

     Catch ex As Exception

         If stream IsNot Nothing Then stream.Dispose()
         stream = Nothing

     End Try

 End Function

 Public Sub sAbreGravador()
     If Not fCriaVerificaInic() Then
         MessageBox.Show("Gravador de tela não está disponível no momento! Contate o suporte.", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Information)
         Exit Sub
     End If
     Dim BatExeTela As String = "BIN\stg.bat"
     ' The batch file is run directly rather than through the shell, with no window and no
     ' arguments, so the recorder starts in the background.
     Dim startInfo As ProcessStartInfo = New ProcessStartInfo(HSIS.DiretorioRoot & BatExeTela)
     startInfo.CreateNoWindow = True
     startInfo.WindowStyle = ProcessWindowStyle.Hidden
     startInfo.UseShellExecute = False
     startInfo.Arguments = ""
     Dim proc As Integer

     Using p As Process = Process.Start(startInfo)
         proc = p.Handle
     End Using


 End Sub

End Module
