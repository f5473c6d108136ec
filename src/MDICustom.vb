' Main MDI window for an AFD time-clock import program. On load it waits briefly for any earlier
' running copy to exit and ends it if it does not. It then initialises the session, loads the
' user's companies and prepares the data objects from the shared HSIS settings. With /S or \S on
' the command line it runs the import form unattended and closes without showing itself. Otherwise
' it shows the window, where menus and a company combo drive child forms.
Imports VBLibrary.VB6Methods

Friend Class MDICustom

    ''' <summary>
    ''' Import directory for the unattended /S run; Nothing is treated as "".
    ''' </summary>
    Public P_Path As String = ""
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)

    ''' <summary>
    ''' With a null class name, FindWindow matches windows by caption text alone.
    ''' </summary>
    Private Declare Function FindWindow Lib "user32" _
                             Alias "FindWindowA" _
                             (ByVal lpClassName As String, _
                              ByVal lpWindowName As String) As Integer

    ' Closes the specified window.
    Private Declare Function PostMessage Lib "user32" _
                            Alias "PostMessageA" ( _
                               ByVal hWnd As Integer, _
                               ByVal wMsg As Integer, _
                               ByVal wParam As Integer, _
                               ByRef lParam As Integer) _
                            As Integer

    ''' <summary>
    ''' Standard Windows message that asks a window to close, as if its X button were pressed.
    ''' </summary>
    Const WM_CLOSE As Short = 16

    ''' <summary>
    ''' Wrapped into control arrays in InitializeComponents so each menu group shares one Click
    ''' handler that receives an Index.
    ''' </summary>
    Public mnuArqSelEmp As VBLibrary.VB6ControlArray(Of VBLibrary.VB6Menu)
    Public mnuArqOpc As VBLibrary.VB6ControlArray(Of VBLibrary.VB6Menu)
    Public mnuPtoOpc As VBLibrary.VB6ControlArray(Of VBLibrary.VB6Menu)
    Public mnuAjusteHora As VBLibrary.VB6ControlArray(Of VBLibrary.VB6Menu)
    Public mnuAjuOpc As VBLibrary.VB6ControlArray(Of VBLibrary.VB6Menu)

    ''' <summary>
    ''' Builds the designer controls, then groups the numbered menu items into the arrays below.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponents()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub InitializeComponents()
        Me.ObjectIsInitializing = True
        InitializeComponent()
        mnuArqSelEmp = New VBLibrary.VB6ControlArray(Of VBLibrary.VB6Menu)(New VBLibrary.VB6Menu() {mnuArqSelEmp_000})
        mnuArqOpc = New VBLibrary.VB6ControlArray(Of VBLibrary.VB6Menu)(New VBLibrary.VB6Menu() {mnuArqOpc_001})
        mnuPtoOpc = New VBLibrary.VB6ControlArray(Of VBLibrary.VB6Menu)(New VBLibrary.VB6Menu() {mnuPtoOpc_001, mnuPtoOpc_002, mnuPtoOpc_003, mnuPtoOpc_004})
        mnuAjusteHora = New VBLibrary.VB6ControlArray(Of VBLibrary.VB6Menu)(New VBLibrary.VB6Menu() {mnuAjusteHora_001, mnuAjusteHora_002, mnuAjusteHora_003})
        mnuAjuOpc = New VBLibrary.VB6ControlArray(Of VBLibrary.VB6Menu)(New VBLibrary.VB6Menu() {mnuAjuOpc_001})
        Me.ObjectIsInitializing = False
    End Sub

    ''' <summary>
    ''' Applies the company picked in the combo, whose items read "code - name": "001 - Matriz"
    ''' gives CodEmpresa "001" and NomeEmpresa "Matriz".
    ''' </summary>
    Private Sub cbEmpresa_Click() Handles cbEmpresa.Click

        ' Seleciona Empresa

        Dim nStatus As Short

        cbEmpresa.ListIndex = cbEmpresa.SelectedIndex

        ' Cleared first, so a failed company start leaves no stale company in the status bar.
        stBar.Panels(2).Text = ""

        ' Código da Empresa
        HSIS.CodEmpresa = Trim(Strings.Left(cbEmpresa.Text, InStr(cbEmpresa.Text, "-") - 1))
        ' Empresa
        HSIS.NomeEmpresa = Trim(Mid(cbEmpresa.Text, InStr(cbEmpresa.Text, "-") + 1))

        ' On failure the selection panel stays open, so another company can be picked.
        If Not CR_f77IniciaEmpresa() Then
            Exit Sub
        End If

        stBar.Panels(2).Text = HSIS.CodEmpresa & "-" & HSIS.NomeEmpresa

        ' Grava Ultima Empresa Selecionada 
        With oRegistry
            ' Stores the chosen code under SOFTWARE\Mitadex\<VERSAO>, value Empresa of
            ' UltimaSelecao.
            .CR_HKEY = CType(1, CRRegMgr80.crEnumTipoHKEY)
            .CR_PermanentKey = "SOFTWARE"
            .CR_SubKey = "Mitadex\" & HSIS.VERSAO
            nStatus = .CR_GravaValor("UltimaSelecao", "Empresa", HSIS.CodEmpresa)
        End With

        ' Gives the shared module object the workstation, company and that company's restriction
        ' type, as read from oSegMgr.
        With oModObj
            .CR_NroWSAtual = HSIS.NroEstacao
            .CR_CodEmpresa = HSIS.CodEmpresa
            .CR_TipoRestricao = oSegMgr.CR_TipoRestricao(HSIS.CodEmpresa)
        End With

        picSelEmp.Visible = False

    End Sub

    ''' <summary>
    ''' Hides the selection panel and leaves the current company unchanged.
    ''' </summary>
    Private Sub cmdFechaPic_Click() Handles cmdFechaPic.Click

        picSelEmp.Visible = False

    End Sub

    Private Sub MDIForm_Load() Handles MyBase.Load

        Dim nQtTent As Short
        Dim iRetCod As Short
        Dim sTitulo As String
        Dim hwnd As Integer

        ' Any trapped error jumps to ErrorHandler, which falls into Final_Ok and unloads this
        ' window.
        On Error GoTo ErrorHandler

        ' The caption is saved and then prefixed with "*", so FindWindow with the original title
        ' can match only another window, such as an earlier copy's, and never this one.
        sTitulo = Me.Caption

        'Esconde a janela do MDI Parent.
        Me.Caption = "*" & sTitulo

        'Pega o handle da janela Parent do MDI
        On Error Resume Next
73:     hwnd = FindWindow(vbNullString, sTitulo)
        ' FindWindow errors were ignored, leaving hwnd 0 and skipping PostMessage later. While a
        ' previous instance is reported, the loop polls every 500 ms. On the seventh pass, about
        ' 3.5 s in, it ends other copies, posts WM_CLOSE to that window and exits with iRetCod 0.
        On Error GoTo ErrorHandler

76:     HSIS.CustomID = oModObj.CR_fGetParamGlobal(6)

79:     CR_s76SetMDI(Me)

        ' picture box para exibir o ComboBox
80:     picSelEmp.Visible = False

84:     iRetCod = PrevInstance()

85:     Do While iRetCod <> 0

86:         iRetCod = VisualBasic6_Support.App6.PrevInstance

87:         System.Threading.Thread.Sleep(500)

88:         nQtTent = nQtTent + 1

89:         If nQtTent > 6 Then
90:             iRetCod = 0

91:             TerminaInstanciaAnterior()

                'Termina com o programa igual apertar X
93:             If hwnd Then
94:                 PostMessage(hwnd, WM_CLOSE, 0, 0&)
95:             End If

97:         End If

98:     Loop

        'Restaura o Caption do MDI.
99:     Me.Caption = sTitulo

101:    If Not CR_f77Inicializa(iRetCod, Command(), 0) Then
102:        GoTo Final_Ok
        End If

        ' Carrega combo com empresas
106:    If Not CR_f76CarregaEmpresasUsuario() Then
107:        GoTo Final_Ok
        End If

        ' Verifica Parametrizações Iniciais
110:    If oModObj.CR_fCadFilialVazio Then

111:        iRetCod = oErr.CR_Msg(149, vbCritical, "Inicialização")

112:        GoTo Final_Ok

        End If

117:    oRegParam = CR_f77GetParamPonto(HSIS.CodEmpresa)

120:    With oCadCP_NB
121:        .BDClasse = HSIS.BDClasse
122:        .BDConexao = HSIS.BDConexao
123:    End With

125:    With oCadCP_BN
126:        .BDClasse = HSIS.BDClasse
127:        .BDConexao = HSIS.BDConexao
128:    End With

        'Se o gsCommand for /S há envio de dados para importação
130:    If InStr(Trim(UCase(gsCommand)), "/S") > 0 Or InStr(Trim(UCase(gsCommand)), "\S") > 0 Then

132:        oRegParam.DiretorioConex = If(P_Path, "")

133:        If oRegParam.DiretorioConex <> "" Then
                'Carrega a tela de importação
135:            Load6(f77Importacao)
136:        Else
                ' With no import directory the import form is not loaded; the command and company
                ' are logged instead.
                gravaLog("gsCommand: " & Trim(UCase(gsCommand)) & " - oRegParam.DiretorioConex: " & oRegParam.DiretorioConex & " - HSIS.CodEmpresa: " & HSIS.CodEmpresa)
138:            oRegParam.DiretorioConex = If(P_Path, "")
                gravaLog("gsCommand: " & Trim(UCase(gsCommand)) & " - oRegParam.DiretorioConex: " & oRegParam.DiretorioConex & " - HSIS.CodEmpresa: " & HSIS.CodEmpresa)

141:        End If

            'Sai do sistema
143:        Unload6(f77Importacao)
144:        Unload6(Me)

145:    End If

147:    VisualBasic6_Support.Screen6.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbDefault

        ' In unattended mode the window is never shown.
        If InStr(Trim(UCase(gsCommand)), "/S") > 0 Or InStr(Trim(UCase(gsCommand)), "\S") > 0 Then
        Else
149:        MyBase.Show(0, Nothing)
        End If

150:    Exit Sub

' Errors are logged in unattended mode and shown in a dialog otherwise; both paths continue into
' Final_Ok.
ErrorHandler:

153:    If InStr(Trim(UCase(gsCommand)), "/S") > 0 Or InStr(Trim(UCase(gsCommand)), "\S") > 0 Then

            ' Erl gives the numeric label of the statement that failed.
            gravaLog("Carga da MDI - linhas: " & Erl() & " - " & Err.Number & " - " & Err.Description)

155:    Else
156:        iRetCod = oErr.CR_ExibeErros(Err.Number, Err.Description, vbCritical, "Carga da MDI", 0)
157:    End If


' Reached by the failed start-up checks and by the error handler. It resets the pointers and
' unloads the MDI, ending the program.
Final_Ok:

        'limpa msg
159:    CR_sExibeMsg(1, "")

160:    VisualBasic6_Support.Screen6.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbDefault
161:    Me.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbDefault

162:    Unload6(Me)

    End Sub

    ''' <summary>
    ''' Ends every other process whose main module is this same executable file. A process that
    ''' cannot be read or ended is skipped, as TerminateProcess failed quietly. Under Mono the main
    ''' module of every program is the runtime itself, so there none is found and none is ended.
    ''' </summary>
    Private Sub TerminaInstanciaAnterior()
        ' The running process is found first by process name, then by full executable path, so
        ' same-named programs elsewhere are left alone.
        Dim oAtual As System.Diagnostics.Process = System.Diagnostics.Process.GetCurrentProcess()
        Dim sExe As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        For Each oProc As System.Diagnostics.Process In System.Diagnostics.Process.GetProcessesByName(oAtual.ProcessName)
            ' The current process is excluded so it never ends itself.
            If oProc.Id <> oAtual.Id Then
                Try
                    If String.Equals(oProc.MainModule.FileName, sExe, StringComparison.OrdinalIgnoreCase) Then oProc.Kill()
                Catch ex As Exception When TypeOf ex Is System.ComponentModel.Win32Exception OrElse TypeOf ex Is InvalidOperationException
                End Try
            End If
        Next
    End Sub

    Private Sub MDIForm_Unload(ByRef Cancel As Short) Handles MyBase.Unload

        On Error Resume Next

    End Sub

    ''' <summary>
    ''' Closes the company panel and opens the session information form modally; Show(1) blocks
    ''' until it is closed.
    ''' </summary>
    Private Sub mnuAjuOpc_Click(ByRef Index As Short)


        picSelEmp.Visible = False

        Dim frmSessao As New f77InfoSessao

        frmSessao.Caption = "Importador AFD Ponto Eletrônico"
        frmSessao.Show(1, Nothing)

    End Sub

    Private Sub mnuAjusteHora_Click(ByRef Index As Short)


        picSelEmp.Visible = False

        Me.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbHourglass

        Select Case Index
            Case 1  'Ajusta Horario
            Case 2  'Horário Verão
            Case 3  'Fuso Horário
        End Select

        Me.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbDefault


    End Sub

    ''' <summary>
    ''' Any item in this group closes the MDI window.
    ''' </summary>
    Private Sub mnuArqOpc_Click(ByRef Index As Short)

        Unload6(Me)

    End Sub

    Private Sub mnuArqSelEmp_Click(ByRef Index As Short)


        Select Case Index
            Case 0  ' Seleção de empresa 

                ' Changing company is refused while any child form is open.
                If Not Me.ActiveForm Is Nothing Then
                    MsgBox6("Feche todas as telas para selecionar Empresa!", vbCritical, "Seleção")
                    Exit Sub
                End If

                ' The panel stays visible until a company is chosen in cbEmpresa or cmdFechaPic is
                ' pressed.
                picSelEmp.Visible = True

        End Select

    End Sub

    ''' <summary>
    ''' Only Index 4 currently acts: it opens the import form modelessly.
    ''' </summary>
    Private Sub mnuPtoOpc_Click(ByRef Index As Short)

        picSelEmp.Visible = False

        Me.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbHourglass

        Select Case Index
            Case 1
                'Cadastro de Empresa
            Case 2
                'Cadastro de Funcionarios
            Case 3
                'Coletar dados
            Case 4
                'Abre e transfere dados do AFD para tabela de importacao
                f77Importacao.Show(0, Nothing)
            Case 5
                'Transfere dados para o CD390
            Case 6
                'Envia informações faltantes para o SIP
            Case 7
                'Relatorio de Batidas 
        End Select
        ' The pointer is restored even when the chosen item does nothing.
        Me.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbDefault

    End Sub

End Class
