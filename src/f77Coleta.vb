' Form that lets the user pick a time clock and a range of record numbers (NSR) and walks that
' range. It also turns one fixed-width type-3 line into an o77AFDTR3, which it writes through the
' shared o77AFDGerenciador. Form_Load has to run first. It gives every collaborator the login's
' database class and connection, fills the clock list, and rearranges the layout so only the NSR
' range is shown. Exibe sets up the toolbar and stores the selection mode before showing the form.
' fImportaLinha fixes the line's pay period, checks its date, time and PIS, and logs each outcome
' through a CRGerenciadorResumos pointed at the temporary directory.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VBLibrary
Imports VB = Microsoft.VisualBasic
Friend Class f77Coleta
	Inherits VBLibrary.VB6Form

    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)

    Public Event Selecao(ByVal ooAFD03 As o77AFD003)

    Private oCadAFD03 As New o77CadAFD003
    Private oAFD03 As New o77AFD003
    Private oAudit As New Object
    Private sUsrPrivInd As String = ""

    ''' <summary>
    ''' True only while sCarregaObjeto runs, and reset on both its normal and error paths.
    ''' </summary>
    Private fLoading As Boolean
    Private fInclusao As Boolean
    Private fModoExibe As Boolean
    Private iCodigo As Short

    Private oCadDisp As New o77CadDispositivo
    Private oDisp As New o77Dispositivo

    ''' <summary>
    ''' Set in Form_Load from the registry parameters, together with sNomeArq, which embeds the
    ''' workstation number so each station gets its own NSR file name.
    ''' </summary>
    Private sCaminho As String = ""
    Private sNomeArq As String = ""
    ''' <summary>
    ''' Holds the log name built on each fImportaLinha call: "Log", the competence, "_" and the
    ''' current time as HHMMSS.
    ''' </summary>
    Private sArquivo As String = ""
    Private Buff As String = ""

    ''' <summary>
    ''' Gets its database settings in Form_Load, and fImportaLinha sets its Competencia before each
    ''' AFDGravaTR3 call.
    ''' </summary>
    Private oAFDMgr As New o77AFDGerenciador

    Public Sub MostraTituloTBar(ByVal Mostra As Boolean)
        CRTBAR1.CR_MostraTitulo(Mostra)
    End Sub

    ''' <summary>
    ''' Stores the mode and code before Me.Show so the form's handlers can read them. Show is called
    ''' with 0, so the form opens modeless and this method returns at once.
    ''' </summary>
    Public Sub Exibe(ByVal ModoSelecao As Boolean, ByVal pCodigo As Short)

        CRTBAR1.CR_MostraTitulo(CR77LibLogin.HSIS.MostraTituloTBar)

        CRTBAR1.CR_PermiteSelecao = ModoSelecao
        CRTBAR1.CR_SetBarra("1222220")
        fModoExibe = ModoSelecao
        iCodigo = pCodigo

        Me.Show(0, Nothing)

    End Sub
    ''' <summary>
    ''' Returns False unless the text reads as HHMM or HH:MM. Input longer than five characters is
    ''' cut to its first five, and fewer than four characters fails. Hours are the first two
    ''' characters and minutes the last two, so "12:30" and "1230" both pass. "24:00" is accepted,
    ''' but "24:01" and "12:60" are rejected.
    ''' </summary>
    Public Function ValidaHora(ByVal pHora As String) As Boolean
        Dim sHora As String = Trim(pHora)

        If Len6(Trim(sHora)) > 5 Then
            sHora = VB.Left(Trim(pHora), 5)
        End If

        If Len6(Trim(sHora)) < 4 Then
            Exit Function
        End If

        Dim hh As Short = CShort(VB.Left(sHora, 2))
        Dim mm As Short = CShort(VB.Right(sHora, 2))

        If hh < 0 Or hh > 24 Then
            Exit Function
        End If
        If mm < 0 Or mm > 59 Then
            Exit Function
        End If

        If hh = 24 And mm > 0 Then
            Exit Function
        End If

        ValidaHora = True

    End Function

    ''' <summary>
    ''' Checks the inputs for the selected mode, then steps through the NSR range, showing each
    ''' number in the status bar. The first failed check shows a notice and stops.
    ''' </summary>
    Private Sub cmdColeta_Click() Handles cmdColeta.Click

        Dim sFl As String = ""

        If opData.Value Then
            If mskInicio.ClipText = "" Then
                MsgBox6("Informe a data Inicial", MsgBoxStyle.Information + MsgBoxStyle.OKOnly, "AVISO")
                Exit Sub
            End If
            If mskFim.ClipText = "" Then
                MsgBox6("Informe a data Final", MsgBoxStyle.Information + MsgBoxStyle.OKOnly, "AVISO")
                Exit Sub
            End If
            If CDate6(mskInicio.Text) > CDate6(mskFim.Text) Then
                MsgBox6("Data Inicial não pode ser maior que a Data Final", MsgBoxStyle.Information + MsgBoxStyle.OKOnly, "AVISO")
                Exit Sub
            End If
        Else
            If Trim(txNSRinicio.Text) = "" Then
                MsgBox6("Informe o NSR Inicial", MsgBoxStyle.Information + MsgBoxStyle.OKOnly, "AVISO")
                Exit Sub
            End If
            If Trim(txNSRfim.Text) = "" Then
                MsgBox6("Informe o NSR Final", MsgBoxStyle.Information + MsgBoxStyle.OKOnly, "AVISO")
                Exit Sub
            End If
            If Val(txNSRinicio.Text) > Val(txNSRfim.Text) Then
                MsgBox6("NSR Inicial não pode ser maior que o NSR Final", MsgBoxStyle.Information + MsgBoxStyle.OKOnly, "AVISO")
                Exit Sub
            End If
            ' Limits the range to 100 numbers: start 1 with end 100 passes, because 1 + 99 is not
            ' below 100, but end 101 is rejected.
            If Val(txNSRinicio.Text) + 99 < Val(txNSRfim.Text) Then
                MsgBox6("o intervalo permitido o de NSR, é no máximo de 100", MsgBoxStyle.Information + MsgBoxStyle.OKOnly, "AVISO")
                Exit Sub
            End If

        End If


        ' Chooses a code by mode, "39" for the date mode and "33" for the NSR mode.
        If opData.Value Then
            sFl = "39"
        Else
            sFl = "33"
        End If

        stBar.Panels(1).Text = "Iniciando Comunicação..."

        Dim x As Integer
        Dim oRelogio As Object = Nothing
        Dim Buff As String = ""
        Dim xCancelado As Boolean = False

        Dim defNSRinicio As Integer
        Dim defNSRfim As Integer

        If opNSR.Value Then
            defNSRinicio = CInt(Val(txNSRinicio.Text))
            defNSRfim = CInt(Val(txNSRfim.Text))
        Else
            If opData.Value Then
                defNSRinicio = CInt(Val(txNSRinicio.Text))
                defNSRfim = CInt(Val(txNSRfim.Text))
            End If
        End If

        ' The cancel flag is tested at the top of each pass, so setting it ends the walk before
        ' the next number.
        For x = defNSRinicio To defNSRfim
            If xCancelado Then
                Exit For
            End If
            stBar.Panels(1).Text = "Leitura do NSR: " & x
            On Error GoTo L1
        Next

L0:
        Exit Sub

' Any error raised after the loop sets the handler is shown under the "Comunicação REP" title, and
' control then leaves through L0.
L1:
        CR77Lib.CR_s77ExibeMsg(Err(), "Comunicação REP")
        Resume L0

    End Sub

    ''' <summary>
    ''' Imports one line and returns True only when the TR3 record was written. Blank lines and
    ''' lines whose 10th character is not "3" return False with nothing logged. Bad dates, times or
    ''' unknown PIS are logged but do not stop the write.
    ''' </summary>
    Public Function fImportaLinha(ByRef sLinha As String) As Boolean
        On Error GoTo L1

        fImportaLinha = False
        Dim xAux As String = sLinha

        Dim oCadPessoa As New o77CadPessoa
        Dim oPessoa As o77Pessoa
        Dim oPer As New o77Periodo
        Dim oHor As New o77CadHorario
        Dim oAFDTR3 As New o77AFDTR3

        Dim fIni As Integer
        Dim xPIS As String = ""
        Dim LastPIS As String = ""
        Dim DT As String = ""
        Dim HR As String = ""
        Dim cn As Integer
        Dim DTCompIni As String = ""
        Dim DTCompFim As String = ""
        Dim DTCompListar As String = ""

        If Trim(xAux) = "" Then
            Exit Function
        End If

        If Mid$(xAux, 10, 1) <> "3" Then
            Exit Function
        End If

        ' Fixed-width layout: characters 1 to 9 are the NSR, 11 to 18 the date, 19 to 22 the HHMM
        ' time and 23 to 34 the PIS.
        DTCompListar = L_LIB.CR_f77FormataData(Mid$(xAux, 11, 8))

        fIni = Format6(DTCompListar, "YYYYMM", 0, 0)

        With oCadPessoa
            .BDConexao = CR77LibLogin.HSIS.BDConexao
            .BDClasse = CR77LibLogin.HSIS.BDClasse
        End With

        ' The period is built for the line's own month first. If the date falls before its start,
        ' it is rebuilt for the previous month, and if after its end, for the next month, so fIni
        ' ends up naming the competence that holds the date.
        With oPer
            '----> Monta Intervalo principal
            .Monta(fIni, L_LIB.oRegParam.DiaFechamPonto)
            DTCompIni = Format6(.DataInicio, "dd/mm/yyyy", 0, 0)
            DTCompFim = Format6(.DataTermino, "dd/mm/yyyy", 0, 0)

            If CDate6(DTCompListar) >= CDate6(DTCompIni) And CDate6(DTCompListar) <= CDate6(DTCompFim) Then
                '-> Ok...
            ElseIf CDate6(DTCompListar) < CDate6(DTCompIni) Then
                '-> Periodo Anterior
                fIni = Format6(DateAdd6("m", -1, DTCompListar), "YYYYMM", 0, 0)
                .Monta(fIni, L_LIB.oRegParam.DiaFechamPonto)
                DTCompIni = Format6(.DataInicio, "dd/mm/yyyy", 0, 0)
                DTCompFim = Format6(.DataTermino, "dd/mm/yyyy", 0, 0)
            ElseIf CDate6(DTCompListar) > CDate6(DTCompFim) Then
                '-> Periodo Posterior
                fIni = Format6(DateAdd6("m", 1, DTCompListar), "YYYYMM", 0, 0)
                .Monta(fIni, L_LIB.oRegParam.DiaFechamPonto)
                DTCompIni = Format6(.DataInicio, "dd/mm/yyyy", 0, 0)
                DTCompFim = Format6(.DataTermino, "dd/mm/yyyy", 0, 0)
            End If
        End With

        Dim oGerRes As New CRResMgr80.CRGerenciadorResumos
        With oGerRes
            .CR_DirTemp = CR77LibLogin.HSIS.DiretorioTemp
            sArquivo = "Log" & fIni & "_" & Format6(TimeOfDay, "HHMMSS", 0, 0)
            .CR_NomeArquivo = sArquivo
            .CR_Formato = CRResMgr80.crEnumRESNomeArquivo.crRESNomeInclLote
            .CR_NroEstacao = CR77LibLogin.HSIS.NroEstacao
        End With

        ' The manager's competence must be set before AFDGravaTR3 is called below.
        oAFDMgr.Competencia = fIni

        cn = 0
        ' LastPIS is local and cleared here, so each call looks the PIS up again.
        LastPIS = ""
        DT = L_LIB.CR_f77FormataData(Mid$(xAux, 11, 8))
        If Not CR77Lib.oLib.CR_fIsDate(DT) Then
            oGerRes.CR_GravaTexto("* Data mal formada: " & DT & "  (" & xAux & ")")
        End If
        HR = Mid$(xAux, 19, 4)

        ' Uses o77CadHorario's ValidaHora, not the one on this form.
        If Not oHor.ValidaHora(HR) = True Then
            oGerRes.CR_GravaTexto("* Hora mal formada: " & HR & "  (" & xAux & ")")
        End If

        xPIS = L_LIB.CR_f77TrataPIS(Mid$(xAux, 23, 12))
        If xPIS <> LastPIS Then
            oPessoa = oCadPessoa.BuscaPIS(xPIS)
            If oPessoa Is Nothing Then
                oGerRes.CR_GravaTexto("* PIS inexistente: " & xPIS & "  (" & xAux & ")")
            End If
            LastPIS = xPIS
        End If


        ' The record's Competencia is adjusted by the same one-month rule as the period above, and
        ' compared against DTCompIni and DTCompFim of the period finally built.
        With oAFDTR3
            .Competencia = fIni
            .DataMarcacao = DT
            .NroFabricaREP = String6(17, " ")
            If CDate6(.DataMarcacao) >= CDate6(DTCompIni) And CDate6(.DataMarcacao) <= CDate6(DTCompFim) Then
                '--> OK 2009/06
            ElseIf CDate6(.DataMarcacao) < CDate6(DTCompIni) Then
                .Competencia = Format6(DateAdd6("m", -1, .DataMarcacao), "YYYYMM", 0, 0)
            ElseIf CDate6(.DataMarcacao) > CDate6(DTCompFim) Then
                .Competencia = Format6(DateAdd6("m", 1, .DataMarcacao), "YYYYMM", 0, 0)
            End If
            .HoraMarcacao = HR
            .NroPIS = xPIS
        End With

        oAFDMgr.AFDGravaTR3(oAFDTR3)

        cn = cn + 1
        fImportaLinha = True

        oGerRes.CR_GravaTexto("Importados: " & cn & " - NSR: " & VB.Left(xAux, 9))

L0:
        Exit Function

' oGerRes is created partway through the method, so an error before that point leaves it Nothing,
' and the check skips the detail log.
L1:
        CR77Lib.CR_s77ExibeMsg(Err(), "Importação")
        If Not oGerRes Is Nothing Then
            oGerRes.CR_GravaTexto("*  NSR: " & VB.Left(xAux, 9) & ", PIS: " & xPIS & ", DataMarcacao: " & DT & ", Hora: " & HR)
        End If
        Resume L0
        Resume

    End Function

	Private Sub CRDater1_Click()
		mskInicio.Text = CRDater1.Data
	End Sub

	Private Sub CRDater2_Click()
		mskFim.Text = CRDater2.Data
	End Sub

	''' <summary>
	''' Only the "SAI" key unloads the form. Every other key falls through to L0, which only
	''' restores the mouse pointer.
	''' </summary>
	Private Sub CRTBAR1_Clicado(ByVal Button As Object)
		On Error GoTo L1
		
		Select Case Button.Key
		Case "SAI"
			Unload6(Me)
			Exit Sub
		End Select
		
L0: 
		MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbDefault
		Exit Sub
		
L1: 
		CR77Lib.CR_s77ExibeMsg(Err(), "Operação")
		Resume L0
		
	End Sub
	
	''' <summary>
	''' Copies the first AFD003 item into oAFD03 when the collection exists, with the hourglass
	''' shown and fLoading set meanwhile.
	''' </summary>
	Private Sub sCarregaObjeto()

        On Error GoTo L1

        Me.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbHourglass

        fLoading = True

        With oCadAFD03
            If Not .AFDS003 Is Nothing Then
                oAFD03 = .Item(1)
                With oAFD03
                End With
            End If
        End With

L0:
        fLoading = False

        Me.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbDefault

        Exit Sub

L1:     CR77Lib.CR_s77ExibeMsg(Err(), "Busca Dados")
        Resume L0

    End Sub
	
	''' <summary>
	''' Wires the login's database class and connection into each collaborator before anything loads
	''' data.
	''' </summary>
	Private Sub Form_Load() Handles MyBase.Load

        Me.Icon = CR77LibView.FMDI.Icon
        CR77Lib.CR_s77SetLeftPos(Me, 0)


        CRTBAR1.CR_SetBarra("0000000")

        sCaminho = L_LIB.oRegParam.DiretorioConex
        sNomeArq = "NSR" & CR77LibLogin.HSIS.NroEstacao & ".TXT"

        With oCadAFD03
            .BDClasse = CR77LibLogin.HSIS.BDClasse
            .BDConexao = CR77LibLogin.HSIS.BDConexao
        End With

        With oAudit
            .CR_iClasseBD = CR77LibLogin.HSIS.BDClasse
            .CR_iConexao = CR77LibLogin.HSIS.BDConexao
        End With


        With oCadDisp
            .BDClasse = CR77LibLogin.HSIS.BDClasse
            .BDConexao = CR77LibLogin.HSIS.BDConexao
        End With


        With oAFDMgr
            .BDClasse = CR77LibLogin.HSIS.BDClasse
            .BDConexao = CR77LibLogin.HSIS.BDConexao
        End With

        With oCadDisp
            '--> inicializa coleção de dispositivos
            '--> Chave 
            '-->     0: so obtem os MREP-A
            '-->     1: so obtem os MREP-C
            '-->    -1: obtem os MREP-A mais os MREP-C
            .Carrega(0, False)
            ' Only devices with an IP address are listed. The name is padded to 150 characters so
            ' the IP always starts at the same column after the four-digit code.
            For Each oDisp In .Dispositivos
                If Trim(oDisp.EndIP) <> "" Then
                    cbRelogio.AddItem(Format6(oDisp.Codigo, "000#", 0, 0) & " - " & VB.Left(oDisp.Denominacao & Space(150), 150) & oDisp.EndIP, -1)
                End If
            Next

        End With

        If cbRelogio.ListCount > 0 Then cbRelogio.ListIndex = 0

        frmData.Visible = False
        opData.Visible = False

        ' Widening by the gap between the two frames' left edges and then moving the NSR frame
        ' onto the date frame keeps its right edge where it was.
        frmNSR.Width += frmNSR.Left - frmData.Left
        frmNSR.Height -= txNSRinicio.Height

        Label3.Left = frmNSR.Width / 2
        txNSRfim.Left = Label3.Left + Label3.Width * 2
        txNSRfim.Top = txNSRinicio.Top
        Label3.Top = txNSRfim.Top
        frmNSR.Left = frmData.Left
        opNSR.Left = opData.Left
        ' Sets NSR mode, so the hidden date option is never the one in effect after load.
        opNSR.Value = True

    End Sub
	
	''' <summary>
	''' Errors are ignored here so the unload always completes. The left position is passed with 1
	''' here, against 0 at load, and the owned objects are released.
	''' </summary>
	Private Sub Form_Unload(ByRef Cancel As Short) Handles MyBase.Unload

        On Error Resume Next

        CR77Lib.CR_s77SetLeftPos(Me, 1)

        oCadAFD03 = Nothing
        oAFD03 = Nothing
        oAudit = Nothing

    End Sub
	
	''' <summary>
	''' Switching modes enables one frame and clears the other mode's inputs, so stale values from
	''' the inactive mode are not read by cmdColeta_Click.
	''' </summary>
	Private Sub opData_Click() Handles opData.Click
		frmData.Enabled = True
		frmNSR.Enabled = False
		txNSRinicio.Text = ""
		txNSRfim.Text = ""
	End Sub
	
    Private Sub opNSR_Click() Handles opNSR.Click
        frmData.Enabled = False
		frmNSR.Enabled = True
        CR77Lib.CR_sLimpaMaskEdit(mskInicio.Object)
        CR77Lib.CR_sLimpaMaskEdit(mskFim.Object)
    End Sub


End Class
