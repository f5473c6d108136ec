' Imports AFD punch-clock files from a folder and records each punch with the day it leaves
' pending for processing. A file is first re-encoded to plain text if it is UTF-8 or UTF-16. Its
' header line is then rebuilt and it is parsed line by line into header (TR1) and punch (TR3)
' records, which are written through oAFDMgr. Rows are added to CPA_PROC_PENDENTE, and the file is
' then moved to Processados or Inconsistentes. Form_Load must run first, because it gives the
' managers their connection and class. With /S on the command line the form runs unattended: it
' imports at load, writes messages with gravaLog and closes. The form can also register a Windows
' scheduled task that starts the program with /S, and it keeps the chosen folder in
' config.default.
Imports CRCnxMgr80.COLeitura
Imports CRLgnMgr80.LeAutentica
Imports CREmpMgr80.EMGerenciador
Imports CRLib80.CR77Lib
Imports CRLibFAD80.CR77LibFAD
Imports CRRegMgr80.REGerenciador
Imports CRResMgr80
Imports VBLibrary.VB6Methods
Imports VBLibrary.VB6FileMethods
Imports VBLibrary.VB6ArrayMethods
Imports VBLibrary.VB6VariantMethods
Imports VBLibrary.VB6ObsoleteMethods
Imports VBLibrary.VB6SpecialMethods
Imports VisualBasic6_Support

Imports ADODB

Partial Class f77Importacao

    Public Event Selecao(ByVal ooAFD03 As o77AFD003)

    ''' <summary>
    ''' Collection filled per selected device by Carrega in cmdImporta_Click2; its connection and
    ''' class are set in Form_Load.
    ''' </summary>
    Dim oCadAFD03 As New PontoImpAFD.o77CadAFD003
    ''' <summary>
    ''' Serves as the For Each variable over oCadAFD03.AFDS003, so after a loop it holds the last
    ''' record visited; sCarregaObjeto sets it to the first item.
    ''' </summary>
    Dim oAFD03 As New PontoImpAFD.o77AFD003
    Private oAudit As New CRAudit80.CRTrilhaAuditoria
    Private sUsrPrivInd As String = ""
    ''' <summary>
    ''' Set to True while sCarregaObjeto runs and set back to False on both its normal and error
    ''' exit paths.
    ''' </summary>
    Private fLoading As Boolean
    Private fInclusao As Boolean
    Private fModoExibe As Boolean
    Private iCodigo As Short
    Private oCadDisp As New PontoImpAFD.o77CadDispositivo
    Private oDisp As New PontoImpAFD.o77Dispositivo
    ''' <summary>
    ''' Folder read from oRegParam.DiretorioConex in Form_Load; under /S, cmdImporta_Click uses it
    ''' in place of txtdir. fImporta has a parameter of the same name that hides this field inside
    ''' that function.
    ''' </summary>
    Private sCaminho As String = ""
    Private sNomeArq As String = ""
    ''' <summary>
    ''' Reused: Form_Load stores the config.default path here, and fImporta later overwrites it with
    ''' the log file name.
    ''' </summary>
    Private sArquivo As String = ""
    ''' <summary>
    ''' Holds the first line of config.default when Form_Load reads it; fImporta declares its own
    ''' local Buff and does not touch this one.
    ''' </summary>
    Private Buff As String = ""
    ''' <summary>
    ''' Writes the TR1 and TR3 records; fImporta sets its Competencia before calling BuscaAFDTR1 so
    ''' the lookup uses the file's competence.
    ''' </summary>
    Private oAFDMgr As New o77AFDGerenciador
    ''' <summary>
    ''' One entry per imported punch: the person, the competence, the day index within that
    ''' competence's period and the punch date. The entries drive the CPA_PROC_PENDENTE rows.
    ''' </summary>
    Friend Structure TD_DiasProc
        Dim Codpes As Integer
        Dim Indice As Short
        Dim Data As String
        Dim Competencia As Integer
    End Structure
    Private Declare Function MultiByteToWideChar Lib "kernel32" (ByVal CodePage As Integer, ByVal dwFlags As Integer, ByVal lpMultiByteStr As Integer, ByVal cchMultiByte As Integer, ByVal lpWideCharStr As Integer, ByVal cchWideChar As Integer) As Integer
    Private Declare Function SetTimer Lib "user32" (ByVal hWnd As Integer, ByVal nIDEvent As Integer, ByVal uElapse As Integer, ByVal lpTimerFunc As Integer) As Integer
    ''' <summary>
    ''' Windows code page identifier for UTF-8.
    ''' </summary>
    Private Const CP_UTF8 = 65001

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        ' The base constructor runs first, then InitializeComponents builds the designer controls
        ' with ObjectIsInitializing raised around it.
        MyBase.New()
        InitializeComponents()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub InitializeComponents()
        MyBase.ObjectIsInitializing = True
        InitializeComponent()
        MyBase.ObjectIsInitializing = False
    End Sub

    ' Mapping for Unicode Character to UTF8 character set
    '   0x000000 - 0x00007F: * * * * * * * 0 b b b b b b b
    '   0x000080 - 0x0007FF: * * * * * b b 1 0 b b b b b b
    '   0x000800 - 0x00FFFF: * * * * b b b 1 1 0 b b b b b
    '   0x010000 - 0x10FFFF: * * * b b b b 1 1 1 0 b b b b
    Public Function sUTF8ToUni(ByRef bySrc() As Byte) As String
        ' The buffer is sized to the byte count. That is enough because UTF-8 never yields more
        ' UTF-16 code units than bytes (a 4-byte sequence gives 2 units). The result is then cut
        ' to the count of characters decoded. On any error the function returns without raising.
        On Error GoTo L1
10:
100:    Dim ilenr As Integer
        Dim nResult As Integer
        Dim ilenb As Integer

        ' Get the length of the byte array.
        ilenb = UBound6(bySrc, 1) - LBound6(bySrc, 1) + 1
105:    ilenr = ilenb
110:    sUTF8ToUni = String6(ilenr, ChrW(0))
115:    sUTF8ToUni = System.Text.Encoding.UTF8.GetString(bySrc, LBound6(bySrc, 1), ilenb) : nResult = Len(sUTF8ToUni)
120:    sUTF8ToUni = Strings.Left(sUTF8ToUni, nResult)
' The single exit. The error path resumes here too, so on failure the caller gets whatever the
' function held at that point: either nothing yet or the zero-filled buffer.
L0:     Exit Function
L1:
        Resume L0
        Resume
    End Function

    ''' <summary>
    ''' Purges old AFD files at most once a day. A .tmp marker in Processados records the last run,
    ''' and .txt files older than mDiasAfd days are deleted from Processados and Inconsistentes.
    ''' </summary>
    Sub RemoveAFDantigos(ByVal SPathFile As String)
        Dim DInfo As System.IO.DirectoryInfo


        ' Derives the folder from the file's own path. For example, C:\AFD\x.txt gives
        ' C:\AFD\Processados\.
        SPathFile = SPathFile.Substring(0, SPathFile.LastIndexOf("\")) + "\Processados\"
        DInfo = New System.IO.DirectoryInfo(SPathFile)
        If DInfo.GetFiles("*.tmp").Count > 0 Then
            ' OrderBy is ascending, so element 0 is the oldest marker; if even that one was
            ' written within the last day, the purge is skipped.
            If DInfo.GetFiles("*.tmp").OrderBy(Function(fi) fi.LastWriteTime).ElementAtOrDefault(0).LastWriteTime > Now.AddDays(-1) Then
                Exit Sub
            End If
        End If

        For Each finfo As System.IO.FileInfo In DInfo.GetFiles("*.txt").OrderBy(Function(fi) fi.LastWriteTime)
            ' mDiasAfd is converted to a number here; with a value of 30, any .txt last written
            ' more than 30 days ago is deleted.
            If finfo.LastWriteTime < Now.AddDays(-1 * mDiasAfd) Then
                System.IO.File.Delete(finfo.FullName)
            End If
        Next

        ' Every old marker is removed and a single new one is written, named from the current time
        ' with slashes and colons stripped, so the next call sees a fresh timestamp.
        For Each finfo As System.IO.FileInfo In DInfo.GetFiles("*.tmp").OrderBy(Function(fi) fi.LastWriteTime)
            System.IO.File.Delete(finfo.FullName)
        Next
        System.IO.File.WriteAllText(SPathFile + Now.ToString.Replace("/", "").Replace(":", "") & ".tmp", Now)

        ' Applies the same retention to the Inconsistentes folder, which is a sibling of
        ' Processados.
        SPathFile = SPathFile.Replace("Processados", "Inconsistentes")
        DInfo = New System.IO.DirectoryInfo(SPathFile)
        For Each finfo As System.IO.FileInfo In DInfo.GetFiles("*.txt").OrderBy(Function(fi) fi.LastWriteTime)
            If finfo.LastWriteTime < Now.AddDays(-1 * mDiasAfd) Then
                System.IO.File.Delete(finfo.FullName)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Rewrites the file in place as decoded text when it looks UTF-8 encoded. That is when it
    ''' starts with one of the marks below, or when some byte of 192 or more is followed by one from
    ''' 128 to 191. A file with no byte above 128 is left untouched.
    ''' </summary>
    Sub ConvertUTF8File(ByRef sUTF8File As String)
1:      On Error GoTo L1
        Dim b1 As Byte
        Dim b2 As Byte
        Dim iFile As Integer
        Dim byBuf() As Byte
        Dim sResult As String = ""
        Dim nLen As Integer
        Dim oFs As Object = Nothing
        Dim bUnicode As Boolean
        Dim bUtf8 As Boolean
        Dim i As Integer
        Dim sText As String = ""
10:     bUnicode = False
        bUtf8 = False
20:     FileOpen6(1, sUTF8File, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)
        ' Only the first two bytes are read here, to test for a byte-order mark; the full read
        ' below takes a free file unit.
        FileGet6(1, b1, -1, False, False)
        FileGet6(1, b2, -1, False, False)
        FileClose6(1)
30:     If (b1 = 255 And b2 = 254) Or (b1 = 254 And b2 = 255) Or (b1 = 239 And b2 = 187) Then bUnicode = True : bUtf8 = True
        ' A zero-length file goes to the Else branch and is left as it is.
        nLen = FileLen(sUTF8File)
40:     If nLen > 0 Then
41:         ReDim byBuf(0 To nLen - 1)
42:
44:         iFile = FreeFile6(0)
45:         FileOpen6(iFile, sUTF8File, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)
46:         FileGet6(iFile, byBuf, -1, False, False)
47:         FileClose6(iFile)
50:         If Not bUnicode Then
51:             For i = 0 To UBound6(byBuf, 1) - 1
52:                 If byBuf(i) >= 192 Then
53:                     If byBuf(i + 1) >= 128 And byBuf(i + 1) < 192 Then
54:                         bUtf8 = True
                        End If
                    End If
                Next i
            End If
60:         If bUtf8 Then
                ' The two marks checked first select the UTF-16 decoder (little or big endian);
                ' anything else flagged as UTF-8 goes through sUTF8ToUni.
                If b1 = 255 And b2 = 254 Then
                    sText = System.Text.Encoding.Unicode.GetString(byBuf)
                ElseIf b1 = 254 And b2 = 255 Then
                    sText = System.Text.Encoding.BigEndianUnicode.GetString(byBuf)
                Else
61:                 sText = sUTF8ToUni(byBuf)
                End If
                ' The whole buffer is decoded, including the mark, so the mark becomes one leading
                ' character that Mid(sText, 2) removes. A three-byte UTF-8 mark likewise decodes
                ' to a single character.
                If bUnicode Then
65:                 sText = Mid(sText, 2)
                End If
69:             iFile = FreeFile6(0)
70:             FileOpen6(iFile, sUTF8File, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
71:             FilePrintLine6(iFile, sText)
72:             FileClose6(iFile)
            End If
        Else
            sText = ""
        End If

L0:     Exit Sub

' Logs the numeric label that failed (from Erl) to lstLog and returns, leaving the file unchanged
' if the failure came before the rewrite.
L1:
        lstLog.AddItem("ConvertUTF8File - Linha:" & Erl())
        Resume L0
        Resume

    End Sub


    Public Sub MostraTituloTBar(ByVal Mostra As Boolean)
        CRTBAR1.CR_MostraTitulo(Mostra)
    End Sub

    ''' <summary>
    ''' Sets up the toolbar for display or selection mode and keeps the mode and code in fModoExibe
    ''' and iCodigo before showing the form.
    ''' </summary>
    Public Sub Exibe(ByVal ModoSelecao As Boolean, ByVal pCodigo As Short)
        CRTBAR1.CR_MostraTitulo(HSIS.MostraTituloTBar)
        CRTBAR1.CR_PermiteSelecao = ModoSelecao
        CRTBAR1.CR_SetBarra("1222220")
        fModoExibe = ModoSelecao
        iCodigo = pCodigo
        Me.Show(0, Nothing)
    End Sub

    ''' <summary>
    ''' Imports punches from the device records loaded into oCadAFD03 rather than from files. Each
    ''' selected device's records are parsed, validated and written as TR3. Every visited record is
    ''' passed to Edita, including the ones that were skipped.
    ''' </summary>
    Private Sub cmdImporta_Click2()
        Dim afd As New o77AFDTR3
        Dim Peri As New o77Periodo
        Dim Pes As New PontoImpAFD.o77CadPessoa
        Dim pessoa As PontoImpAFD.o77Pessoa
        Dim DInicio As String = ""
        Dim DTermino As String = ""
        Dim Data As String = ""
        Dim Hora As String = ""
        Dim Pis As String = ""
        Dim PisOld As String = ""
        Dim contador As Integer
        Dim index As Short

        With Pes
            .BDConexao = HSIS.bdconexao
            .BDClasse = HSIS.BDClasse
        End With


        lstLog.Clear()
        If Me.lstEquipamentos.SelCount = 0 Then
            MsgBox6("Selecione o(s) relógio(s) a ser(em) importado(s)", MsgBoxStyle.Information, "Aviso")
            Exit Sub
        Else
            For index = 0 To lstEquipamentos.ListCount - 1
                If Me.lstEquipamentos.Selected(index) Then
                    lstEquipamentos.ListIndex = index
                    contador = 1
                    PisOld = ""
                    With Me.oCadAFD03
                        ' The key is the last 15 characters of the list text, which Form_Load
                        ' builds as code, denomination padded to 150, then EndIP. For an
                        ' 8-character IP, that is the IP plus 7 padding characters, which Trim
                        ' removes when they are spaces.
                        .Carrega(Trim(Strings.Right(Me.lstEquipamentos.Text, 15)))
                        lstLog.AddItem("Relógio : " & Strings.Left(Me.lstEquipamentos.Text, 100))
                        If .AFDS003 Is Nothing Then
                            lstLog.AddItem("Nenhum registro novo gerado em REPAFD003")
                        Else
                            For Each Me.oAFD03 In .AFDS003
                                With afd
                                    Me.stBar.Panels.ITEM(1).Text = "Importando... " & CStr(contador)
                                    DoEvents6()
                                    ' Fixed positions in INFORM: an 8-character date from 11, a
                                    ' 4-character HHMM time from 19, and an 11-character PIS from
                                    ' 24.
                                    Data = CR_f77FormataData(Mid(Me.oAFD03.INFORM, 11, 8))
                                    Hora = Mid(Me.oAFD03.INFORM, 19, 4)
                                    Pis = Mid(Me.oAFD03.INFORM, 24, 11)

                                    If Not ValidaHora(Hora) Then
                                        lstLog.AddItem("Hora mal formada: " & Hora)
                                        ' The jump goes to proximo, so a rejected record is still
                                        ' passed to Edita and counted, but no TR3 is written for
                                        ' it.
                                        GoTo proximo
                                    End If

                                    ' Consecutive records with the same PIS reuse the previous
                                    ' lookup. PisOld changes only on a hit, so an unknown PIS is
                                    ' looked up again each time it appears.
                                    If Pis <> PisOld Then
                                        pessoa = Pes.BuscaPIS(Pis)
                                        If pessoa.CodPessoa = 0 Then
                                            lstLog.AddItem("PIS inexistente: " & Pis)
                                            GoTo proximo
                                        End If
                                        PisOld = Pis
                                    End If

                                    ' The period is built from the punch's own month and the
                                    ' closing day. A punch before DInicio is booked to the month
                                    ' before the punch date, and one after DTermino to the month
                                    ' after it; for example, a punch dated in 202406 but past
                                    ' DTermino gets 202407.
                                    Peri.Monta(Format6(Data, "YYYYMM", 0, 0), oRegParam.DiaFechamPonto)
                                    DInicio = Format6(Peri.DataInicio, "dd/mm/yyyy", 0, 0)
                                    DTermino = Format6(Peri.DataTermino, "dd/mm/yyyy", 0, 0)


                                    .Competencia = Format6(Data, "YYYYMM", 0, 0)
                                    .DataMarcacao = Data
                                    If (CDate6(.DataMarcacao) >= CDate6(DInicio) And CDate6(.DataMarcacao) <= CDate6(DTermino)) Then
                                    Else
                                        If CDate6(.DataMarcacao) < CDate6(DInicio) Then
                                            .Competencia = Format6(DateAdd6("m", -1, .DataMarcacao), "YYYYMM", 0, 0)
                                        ElseIf CDate6(.DataMarcacao) > CDate6(DTermino) Then
                                            .Competencia = Format6(DateAdd6("m", 1, .DataMarcacao), "YYYYMM", 0, 0)
                                        End If
                                    End If

                                    .HoraMarcacao = Hora
                                    .NroPIS = Pis
                                    ' Appending "" turns a missing REP value into an empty string.
                                    .NroFabricaREP = Me.oAFD03.REP & ""

                                End With
                                oAFDMgr.AFDGravaTR3(afd)
proximo:
                                ' Passes every record visited to Edita, whether it was imported or
                                ' skipped.
                                .Edita(Me.oAFD03)
                                contador = contador + 1
                            Next
                        End If
                    End With
                End If
            Next
            Me.stBar.Panels.ITEM(1).Text = "Importação Concluída."
        End If

    End Sub

    ''' <summary>
    ''' Accepts HHMM or HH:MM: input is cut to 5 characters and anything under 4 is rejected. The
    ''' hour must be 0 to 24 and the minute 0 to 59, with 24 allowed only as 2400.
    ''' </summary>
    Function ValidaHora(ByVal pHora As String) As Boolean
        Dim xHora As String = Trim(pHora)
        Dim xMinuto As Short
        Dim xHr As Short
        ValidaHora = False

        If Len6(Trim(xHora)) > 5 Then xHora = Strings.Left(Trim(pHora), 5)
        If Len6(Trim(xHora)) < 4 Then
            Exit Function
        End If

        ' Hour and minute are the first and last two characters, so "0730" and "07:30" both give 7
        ' and 30. CShort raises on non-digits, and with no handler here the error passes to the
        ' caller.
        xHr = CShort(Strings.Left(pHora, 2))
        xMinuto = CShort(Strings.Right(pHora, 2))
        If xHr < 0 Or xHr > 24 Then
            Exit Function
        End If
        If xMinuto < 0 Or xMinuto > 59 Then
            Exit Function
        End If
        If xHr = 24 And xMinuto > 0 Then
            Exit Function
        End If

        ValidaHora = True
    End Function

    ''' <summary>
    ''' Lays Frame3 exactly over Frame2 and fills it with defaults: this executable, today, the
    ''' current time and a 10-minute interval. Command1 then passes these to
    ''' subCriarTareaProgramada.
    ''' </summary>
    Private Sub cmdAgendar_Click() Handles cmdAgendar.Click
        Me.Frame3.Visible = True
        Me.Frame3.Top = Me.Frame2.Top
        Me.Frame3.Left = Me.Frame2.Left
        Me.Frame3.Width = Me.Frame2.Width
        Me.Frame3.Height = Me.Frame2.Height
        Me.txtCaminho.Text = App6.Path & "\" & App6.EXEName & ".exe"
        Me.txtData.Text = Today
        Me.txtHora.Text = TimeOfDay
        Me.txtIntervalo.Text = 10
    End Sub

    ''' <summary>
    ''' Processes every .txt file in the folder: fImporta imports each one, and the file is then
    ''' copied to Processados or Inconsistentes and removed from the source folder.
    ''' </summary>
    Private Sub cmdImporta_Click() Handles cmdImporta.Click
        On Error GoTo Trata_Erro
        Dim caminho As String = ""
        Dim CaminhoProcessados As String = ""
        Dim CaminhoInconsistentes As String = ""
        Dim CaminhoAFD As String
        lstLog.Clear()

        lstLog.AddItem("Importação por AFD em: " & caminho)


        ' Unattended runs use the registry folder in sCaminho rather than the typed one.
        If InStr(Trim(UCase(gsCommand)), "/S") > 0 Then
            Me.txtdir.Text = sCaminho
        End If

        If Me.txtdir.Text = "" Then
            lstLog.AddItem("Caminho da Pasta vazio !!!")
            MsgBox6("Verifique o caminho do arquivo AFD!")
            Exit Sub
        End If

        caminho = Me.txtdir.Text

        If InStr(Trim(UCase(gsCommand)), "/S") > 0 Then
            caminho = sCaminho
        End If
        ' Ensures a trailing backslash so that the concatenations below form valid paths.
        If Strings.Right(caminho, 1) <> "\" Then
            caminho = caminho & "\"
        End If

        caminho = caminho
        CaminhoProcessados = caminho & "Processados"

        CaminhoInconsistentes = caminho & "Inconsistentes"
        ' Dir6 with vbDirectory returns empty for a missing folder; the two output folders are
        ' created when absent.
        If Dir6(caminho, vbDirectory) = "" Then
            MsgBox6("Diretório dos arquivos AFD inválido!(" & caminho & ")")
            Exit Sub
        End If
        If Dir6(CaminhoProcessados, vbDirectory) = "" Then
            MkDir(CaminhoProcessados)
        End If
        If Dir6(CaminhoInconsistentes, vbDirectory) = "" Then
            MkDir(CaminhoInconsistentes)
        End If


        ' Dir6 is asked afresh for the first .txt on each pass. Because each handled file is
        ' deleted with Kill, the next call returns another file, and the loop ends when none
        ' remain.
        While Dir6(caminho & "*.txt", FileAttribute.Archive) <> ""
            CaminhoAFD = caminho & Dir6(caminho & "*.txt", FileAttribute.Archive)

            ' True means fImporta reached its end; False (bad header date or a trapped error)
            ' routes the file to Inconsistentes and writes a gravaLog entry.
            If fImporta(CaminhoAFD) Then
                FileCopy(caminho & Dir6(caminho & "*.txt", FileAttribute.Archive), CaminhoProcessados & "\" & Dir6(caminho & "*.txt", FileAttribute.Archive))
                If Dir6(CaminhoProcessados & "\*.txt", FileAttribute.Archive) <> "" Then
                    lstLog.AddItem("Registros importados do arquivo " & Dir6(caminho & "\*.txt", FileAttribute.Archive))
                    Kill(caminho & Dir6(caminho & "*.txt", FileAttribute.Archive))
                End If
            Else
                FileCopy(caminho & Dir6(caminho & "*.txt", FileAttribute.Archive), CaminhoInconsistentes & "\" & Dir6(caminho & "*.txt", FileAttribute.Archive))
                If Dir6(CaminhoInconsistentes & "\*.txt", FileAttribute.Archive) <> "" Then
                    lstLog.AddItem("Arquivo " & Dir6(CaminhoInconsistentes & "\*.txt", FileAttribute.Archive) & " movido para inconsistentes. Verifique Layout !  ")
                    CaminhoAFD = "Arquivo " & Dir6(CaminhoInconsistentes & "\*.txt", FileAttribute.Archive) & " movido para inconsistentes. Verifique Layout !  "
                    ' CaminhoAFD is reused here to hold the log message text.
                    gravaLog(CaminhoAFD)
                    Kill(caminho & Dir6(caminho & "*.txt", FileAttribute.Archive))
                End If
            End If
        End While

        lstLog.AddItem("Processo concluído")
        Exit Sub

' Any error ends the whole run after writing a gravaLog entry; there is no Resume, so the
' remaining files wait for the next run.
Trata_Erro:
        CaminhoAFD = "Erro: linha " & Erl()
        gravaLog(CaminhoAFD)


    End Sub

    ''' <summary>
    ''' Returns True only after every line has been read and the pending-day rows have been
    ''' inserted. An invalid header date returns False early, and a trapped error returns False
    ''' through L5 and L3.
    ''' </summary>
    Function fImporta(ByRef sCaminho As String) As Boolean
        Dim i As Integer
10000:  On Error GoTo L5
10005:  fImporta = False
10010:  Dim Pes As New o77CadPessoa
10015:  Dim Pessoa As o77Pessoa
10020:  Dim Peri As New PontoImpAFD.o77Periodo
        ' A separate period object, so that Peri keeps the header period while PeriDia is rebuilt
        ' for each punch's competence.
        Dim PeriDia As New PontoImpAFD.o77Periodo
10025:  Dim Horario As New PontoImpAFD.o77CadHorario
10030:  Dim afdTR1 As New PontoImpAFD.o77AFDTR1
10035:  Dim afdTR2 As New PontoImpAFD.o77AFDTR2
10040:  Dim afdTR3 As New PontoImpAFD.o77AFDTR3
10045:  Dim afdTR4 As New PontoImpAFD.o77AFDTR4
10050:  Dim afdTR5 As New PontoImpAFD.o77AFDTR5
10055:  Dim afdTR9 As New PontoImpAFD.o77AFDTR9
10060:  Dim iFile As Short
        Dim sDErros As String = ""
        Dim saQuivo As String = ""
10065:  Dim combinacao As String = ""
10070:  Dim Buff As String = ""
10075:  Dim Tipo As String = ""
10080:
10085:  Dim SN As Integer
        Dim indR3 As Integer
        Dim indPI As Integer
        Dim NSR As Integer
        Dim PisOld As String = ""
10090:  Dim Sl As String = ""
10095:  Dim Pis As String = ""
10100:  Dim col8 As String = ""
10105:  Dim Data As String = ""
        Dim Hora As String = ""
10110:  Dim Pessoal As String = ""
10115:
10120:
10125:
10130:  Dim Competencia As Integer
        Dim Sf As Integer
        Dim DInicio As String = ""
10135:  Dim DTermino As String = ""
10140:
10145:  Dim CompM As String = ""
10150:  Dim pessoas As List(Of TD_DiasProc) = New List(Of TD_DiasProc)
        ' TD_DiasProc is a Structure, so pessoas.Add stores a copy and reusing diaProc for the
        ' next punch leaves earlier entries unchanged.
        Dim diaProc As TD_DiasProc
        Dim Sql As String
        Dim Prc As Recordset
        Dim sCabecalho As String
        ' Last key inserted or checked; together they skip the lookup for consecutive entries with
        ' the same person, index and competence.
        Dim CodPessoaOld As Long
        Dim IndicePessoaOld As Short
        Dim CompetenciaOld As Integer

        'Converte caso esteja em UTF8

        ConvertUTF8File(sCaminho)

        ' An empty mDiasAfd turns the purge of old files off.
        If mDiasAfd <> "" Then
            RemoveAFDantigos(sCaminho)
        End If

10155:  iFile = FreeFile6(0)
10160:  FileOpen6(iFile, sCaminho, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)
10165:  saQuivo = FileLineInput6(iFile)
        ' The first line is read and the file closed, but saQuivo is replaced at once by the
        ' rebuilt header.
        FileClose6(iFile)
        saQuivo = remontaAFDheader(sCaminho)
        ' Kept so that the loop below can substitute it for the file's first line.
        sCabecalho = saQuivo
10195:  CompM = CR_f77FormataData(Mid(saQuivo, 205, 8))
        ' Val reads only leading digits, so a formatted header start date that begins with zero or
        ' a non-digit is rejected.
        If Val(CR_f77FormataData(Mid(saQuivo, 205, 8))) Then
        Else
            ' /S or \S on the command line means unattended: messages go to gravaLog instead of a
            ' message box. The same test is repeated throughout this function.
            If InStr(Trim(UCase(gsCommand)), "/S") > 0 Or InStr(Trim(UCase(gsCommand)), "\S") > 0 Then
                gravaLog("Data Inválida no arquivo! Verifique.")
            Else
                MsgBox6("Data Inválida no arquivo! Verifique.")
            End If
            Exit Function
        End If

        ' A formatted date with no slash is also rejected before the IsDate test.
        If InStr(1, CompM, "/") = 0 Then
            If InStr(Trim(UCase(gsCommand)), "/S") > 0 Or InStr(Trim(UCase(gsCommand)), "\S") > 0 Then
                gravaLog("Data Inválida no arquivo! Verifique.")
            Else
                MsgBox6("Data Inválida no arquivo! Verifique.")
            End If
            Exit Function
        End If

10200:  If IsDate6(CompM) Then
10205:
        Else
            ' Jumps to L3, which closes the file and returns False.
            GoTo L3
10210:
        End If
10215:  Competencia = Format6(CompM, "YYYYMM", 0, 0)
10220:  If iFile > 0 Then FileClose6(iFile)
10225:  With Pes
10230:      .BDConexao = HSIS.bdconexao
10235:      .BDClasse = HSIS.BDClasse
10240:
        End With
10245:  With Peri
10250:      .Monta(Competencia, oRegParam.DiaFechamPonto)
10255:      DInicio = Format6(.DataInicio, "dd/mm/yyyy", 0, 0)
10260:      DTermino = Format6(.DataTermino, "dd/mm/yyyy", 0, 0)
10265:      If (CDate6(CompM) >= CDate6(DInicio) And CDate6(CompM) <= CDate6(DTermino)) Then
10270:
            Else
                ' For a header date before the period, Competencia becomes the month before the
                ' header's month and Peri is rebuilt. For example, 202406 becomes 202405, so
                ' DInicio and DTermino describe 202405. The After case moves to the next month the
                ' same way.
                If CDate6(CompM) < CDate6(DInicio) Then
10275:              Competencia = Format6(DateAdd6("m", -1, CompM), "YYYYMM", 0, 0)
10280:              .Monta(Competencia, oRegParam.DiaFechamPonto)
10285:              DInicio = Format6(.DataInicio, "dd/mm/yyyy", 0, 0)
10290:              DTermino = Format6(.DataTermino, "dd/mm/yyyy", 0, 0)
10295:
                ElseIf CDate6(CompM) > CDate6(DTermino) Then
10300:              Competencia = Format6(DateAdd6("m", 1, CompM), "YYYYMM", 0, 0)
10305:              .Monta(Competencia, oRegParam.DiaFechamPonto)
10310:              DInicio = Format6(.DataInicio, "dd/mm/yyyy", 0, 0)
10315:              DTermino = Format6(.DataTermino, "dd/mm/yyyy", 0, 0)
10320:
                End If
            End If
10325:
        End With
10330:  Dim oArqLog As New CRResMgr80.CRGerenciadorResumos
10335:  With oArqLog
10340:      .CR_DirTemp = HSIS.DiretorioTemp
10345:      Me.sArquivo = "Log" & Competencia & "_" & Format6(TimeOfDay, "HHMMSS", 0, 0)
10350:      .CR_NomeArquivo = Me.sArquivo
10355:      .CR_Formato = CRResMgr80.crEnumRESNomeArquivo.crNOMERESLogico
10360:      .CR_NroEstacao = HSIS.NroEstacao
10365:
        End With
10370:
10375:  oAFDMgr.Competencia = Competencia
10380:  afdTR1 = oAFDMgr.BuscaAFDTR1()
10385:  If afdTR1.Competencia = 0 Then
10390:      Sf = 1
10395:
        Else
10400:      Sf = afdTR1.Sequencia + 1
10405:
        End If
10410:  iFile = FreeFile6(0)
10415:  FileOpen6(iFile, sCaminho, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)
10420:  indR3 = 0
10425:  SN = 0
10430:  indPI = 0
10435:  NSR = 0
10440:  col8 = ""
10445:  While Not EOF6(iFile)
10450:      saQuivo = FileLineInput6(iFile)
10455:      i = i + 1
            If i = 1 Then
                saQuivo = sCabecalho
            End If
10460:      Buff = Strings.Left(saQuivo, 9)
10465:      If Buff = "000000000" Then
10470:          With afdTR1
10475:              .TipoEmpregador = Mid(saQuivo, 11, 1)
10480:              .CNPJCPF = Mid(saQuivo, 12, 14)
10485:              .CEI = Mid(saQuivo, 26, 12)
10490:              .RazaoSocial = Trim(Mid(saQuivo, 38, 150))
10495:              .NroFabREP = Mid(saQuivo, 188, 17)
10500:              .DataInicial = CR_f77FormataData(Mid(saQuivo, 205, 8))
10505:              .DataFinal = CR_f77FormataData(Mid(saQuivo, 213, 8))
10510:              .DataGeracao = CR_f77FormataData(Mid(saQuivo, 221, 8))
10515:              .HoraGeracao = Mid(saQuivo, 229, 4)
10520:              .Competencia = Competencia
10525:              .Sequencia = Sf
10530:
                End With
10535:          oAFDMgr.AFDGravaTR1(afdTR1)
10540:
            Else
                ' The trailer line is ignored. Other lines are dispatched on character 10, and
                ' only type 3 is processed.
                If Buff = "999999999" Then
10545:
10550:
10555:
10560:
10565:
10570:
10575:
10580:
10585:
10590:
                Else
10595:              Tipo = Mid(saQuivo, 10, 1)
10600:              If Tipo = "3" Then
                        ' Lines too short to hold a full punch skip to L1 and are neither stored
                        ' nor counted.
                        If Len6(saQuivo) < 34 Then
                            GoTo L1
                        End If
10700:                  Data = CR_f77FormataData(Mid(saQuivo, 11, 8))
10705:                  If Not CR77Lib.oLib.CR_fIsDate(Data) Then
10710:
10715:
                        End If
10720:                  Hora = Mid(saQuivo, 19, 4)
10725:                  If Not Horario.ValidaHora(Hora) Then
10730:
10735:
                        End If
10740:                  Pis = CR_f77TrataPIS(Mid(saQuivo, 23, 12))
                        ' Looked up for every punch; the PIS is the 12 characters from position
                        ' 23, passed through CR_f77TrataPIS.
                        Pessoa = Pes.BuscaPIS(Pis)
                        If Pessoa Is Nothing Then
                            If InStr(Trim(UCase(gsCommand)), "/S") > 0 Or InStr(Trim(UCase(gsCommand)), "\S") > 0 Then
                                gravaLog("* PIS inexistente: " & Pis & "  (" & saQuivo & ")")
                            Else
                                MsgBox("* PIS inexistente: " & Pis & "  (" & saQuivo & ")")
                            End If
                        End If
10780:                  With afdTR3
10785:                      .Competencia = Competencia
10790:                      .DataMarcacao = Data
10795:                      If (CDate6(.DataMarcacao) >= CDate6(DInicio) And CDate6(.DataMarcacao) <= CDate6(DTermino)) Then
10800:
                            Else
                                ' A punch outside the header period is booked to the adjacent
                                ' competence: the month before or after the period's end.
                                If CDate6(.DataMarcacao) < CDate6(DInicio) Then
10805:                              .Competencia = Format6(DateAdd6("m", -1, DTermino), "YYYYMM", 0, 0)
10810:
                                ElseIf CDate6(.DataMarcacao) > CDate6(DTermino) Then
10815:                              .Competencia = Format6(DateAdd6("m", 1, DTermino), "YYYYMM", 0, 0)
10820:
                                End If
                            End If
10825:                      .HoraMarcacao = Hora
10830:                      .NroPIS = Pis
10835:
                        End With
10840:                  oAFDMgr.AFDGravaTR3(afdTR3)
10845:                  diaProc.Codpes = Pessoa.CodPessoa
                        ' Index of the punch day within the period built from the punch
                        ' competence.
                        PeriDia.Monta(afdTR3.Competencia, oRegParam.DiaFechamPonto)
                        ' GetIndice gives the punch day's position within PeriDia, which was built
                        ' just above for the competence stored with the punch.
                        diaProc.Indice = PeriDia.GetIndice(Data)
                        diaProc.Competencia = afdTR3.Competencia
                        diaProc.Data = Data
                        pessoas.Add(diaProc)

                        ' Counts the stored punches.
                        SN = SN + 1
10985:
                    End If
10990:
                End If
            End If
' Target for the short-line skip; the loop continues with the next line.
L1:
10995:
        End While

        ' The trackers start at 0, so the first entry is checked unless its person, index and
        ' competence are all 0.
        CodPessoaOld = 0
        IndicePessoaOld = 0

        'PROC_PENDENTE

        If pessoas.Count > 0 Then
            For index As Integer = 0 To pessoas.Count - 1
                diaProc = pessoas(index)
                If CodPessoaOld <> diaProc.Codpes Or IndicePessoaOld <> diaProc.Indice Or CompetenciaOld <> diaProc.Competencia Then
                    CodPessoaOld = diaProc.Codpes
                    IndicePessoaOld = diaProc.Indice
                    CompetenciaOld = diaProc.Competencia
                    ' There is one lookup for each change of person, competence or day index, so
                    ' consecutive punches of the same person on the same index share it. The select
                    ' stops repeats that are not consecutive from inserting a second row. The
                    ' competence is the one stored with each punch.
                    Sql = String.Format("Select indice FROM CPA_PROC_PENDENTE WHERE CodPessoa = {0} And Competencia = {1} And Indice = {2}", diaProc.Codpes, diaProc.Competencia, diaProc.Indice)
                    ' Execute returns a recordset, and EOF on it means no pending row exists yet
                    ' for this person, competence and index.
                    Prc = HSIS.bdconexao.Execute(Sql, , 0)
                    If Prc.EOF Then
                        ' Origem is fixed at 3 for this import, and the day is formatted for the
                        ' database class by CR_fFormatData.
                        Sql = String.Format("INSERT INTO CPA_PROC_PENDENTE (Competencia, CodPessoa, Indice, DiaPendente, Origem) VALUES ({0}, {1},{2}, {3}, 3)", diaProc.Competencia, diaProc.Codpes, diaProc.Indice, CR77Lib.oLib.CR_fFormatData(diaProc.Data, HSIS.BDClasse))
                        HSIS.bdconexao.Execute(Sql)
                    End If
                    Prc.Close()
                End If
            Next
        End If

11000:  fImporta = True
11005:
11010:
11015:
11020:
11025:
' Common exit: closes the input file when a unit was taken. fImporta is still False unless the
' loop and the inserts completed.
L3:
11030:  If iFile > 0 Then
11035:      FileClose6(iFile)
11040:
        End If
11045:  Exit Function
11050:
' Error 62 is the Visual Basic input-past-end-of-file error; it is logged and the function returns
' False without a message box.
L5:
        If Err.Number = 62 Then
            gravaLog("Err.Number = 62")
            Resume L3
        End If
        ' Unattended runs only log; interactive runs show the message and also log it. Both then
        ' resume at L3.
        If InStr(Trim(UCase(gsCommand)), "/S") > 0 Or InStr(Trim(UCase(gsCommand)), "\S") > 0 Then
            gravaLog("Carga da MDI - " & Err.Number & " - linha: " & Erl() & " - " & Err.Description)
        Else
11055:      CR_s77ExibeMsg(Err, "Importação" & ", linha: " & Erl())
11060:      gravaLog("Carga da MDI - " & Err.Number & " - linha: " & Erl() & " - " & Err.Description)
        End If

11065:  Resume L3
11070:  Resume

    End Function

    ''' <summary>
    ''' Builds a 232-character header from the first line. It writes 0000000001 at position 1, the
    ''' first punch date at 205 and the last punch date at 213. The file's timestamp digits go at
    ''' 221. The first line is read before the loop, so it is never treated as a punch.
    ''' </summary>
    Private Function remontaAFDheader(ByRef sCaminho As String) As String
        Dim linha As String = ""
        Dim pLinha As String
        Dim pPos As Short
        Dim iFile As Short = FreeFile6(0)
        Dim cabecalho As String = ""
        Dim sLinhaBase As String = ""
        FileOpen6(iFile, sCaminho, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)
        linha = FileLineInput6(iFile)
        ' Pads or cuts to 232 characters so that every fixed position up to 232 exists.
        sLinhaBase = Strings.Left(linha & String6(232, " "), 232)
        While Not EOF6(iFile)
            linha = FileLineInput6(iFile)

            If Mid(linha, 10, 1) = "3" Then
                ' cabecalho is empty only before the first type-3 line, so the start date comes
                ' from the first punch; the end date at 213 is overwritten by each punch and ends
                ' as the last one.
                If cabecalho = "" And Mid(linha, 10, 1) = "3" Then
                    pLinha = "0000000001"
                    pPos = 1
                    cabecalho = trataLinha(sLinhaBase, pLinha, pPos)
                    pLinha = Mid(linha, 11, 8)
                    pPos = 205
                    cabecalho = trataLinha(cabecalho, pLinha, pPos)
                End If
                pLinha = Mid(linha, 11, 8)
                pPos = 213
                cabecalho = trataLinha(cabecalho, pLinha, pPos)
            End If

        End While

        ' A file with no punches keeps its own header fields. Start and end dates that read as
        ' zero are replaced by the first 8 characters of the current date and time with slashes
        ' removed.
        If cabecalho = "" Then
            pLinha = "0000000001"
            pPos = 1
            cabecalho = trataLinha(sLinhaBase, pLinha, pPos)
            If Val(Mid(cabecalho, 205, 8)) = 0 Then
                pLinha = Strings.Left(Replace(Now, "/", ""), 8)
                pPos = 205
                cabecalho = trataLinha(cabecalho, pLinha, pPos)
            End If
            If Val(Mid(cabecalho, 213, 8)) = 0 Then
                pLinha = Strings.Left(Replace(Now, "/", ""), 8)
                pPos = 213
                cabecalho = trataLinha(cabecalho, pLinha, pPos)
            End If

        End If

        FileClose6(iFile)

        ' The file timestamp with slashes, colons and spaces removed, cut to 12 characters, fits
        ' exactly into 221 to 232.
        pLinha = Strings.Left(Replace(Replace(Replace(FileDateTime6(sCaminho), "/", ""), ":", ""), " ", ""), 12)

        pPos = 221
        cabecalho = trataLinha(cabecalho, pLinha, pPos)

        Return cabecalho
    End Function

    ''' <summary>
    ''' Overwrites characters in place from pPos and keeps the length. For example, "ABCDEFGH" with
    ''' "xy" at 3 gives "AB" + "xy" + Right 4 = "ABxyEFGH". A blank line, an empty value or a zero
    ''' position returns the line unchanged.
    ''' </summary>
    Private Function trataLinha(ByRef pLinha As String, ByRef pNovoValor As String, ByRef pPos As Short) As String
        If Trim(pLinha) = "" Or pNovoValor = "" Or Val(pPos) = 0 Then
            Return pLinha
        Else
            Return Strings.Left(pLinha, pPos - 1) & pNovoValor & Strings.Right(pLinha, Len6(pLinha) - (pPos + Len6(pNovoValor) - 1))
        End If
    End Function

    ''' <summary>
    ''' CDate and CShort raise on invalid text, and with no handler here the error leaves this
    ''' handler.
    ''' </summary>
    Private Sub Command1_Click() Handles Command1.Click
        Dim caminho As String
        Dim DataInicial As Date
        Dim HoraInicial As Date
        Dim Intervalo As Short
        caminho = Me.txtCaminho.Text
        DataInicial = CDate(ByVal6(Me.txtData.Text))
        HoraInicial = CDate(ByVal6(Me.txtHora.Text))
        Intervalo = CShort(ByVal6(Me.txtIntervalo.Text))
        subCriarTareaProgramada(caminho, DataInicial, HoraInicial, Intervalo)

    End Sub

    Private Sub Command2_Click() Handles Command2.Click
        Me.Frame3.Visible = False
    End Sub


    ''' <summary>
    ''' Registers a scheduled task that runs the program with /S every pIntervalo minutes at the
    ''' highest run level, from the given date and time. /f replaces an existing task of the same
    ''' name. The task's verbose details are then appended to log.txt.
    ''' </summary>
    Public Sub subCriarTareaProgramada(Optional ByVal pCaminho As String = "", Optional ByRef pDataInicial As Date = #12/30/1899#, Optional ByRef pHoraInicial As Date = #12/30/1899#, Optional ByRef pIntervalo As Short = 0)
        On Error GoTo trataErro
        Dim sCmd As String = ""
        If pCaminho = "" Then
            pCaminho = App6.Path & "\" & App6.EXEName & ".exe"
        End If
        ' Quotes are removed because the path is wrapped in single quotes inside the /TR argument.
        pCaminho = Replace(pCaminho, """", "")

        If Not IsDate6(pDataInicial) Then
            pDataInicial = Today
        End If
        If Not IsDate6(pHoraInicial) Then
            pHoraInicial = TimeOfDay
        End If
        ' Intervals below 1 minute fall back to 10.
        If pIntervalo < 1 Then
            pIntervalo = 10
        End If

        pDataInicial = Format6(pDataInicial, "dd/mm/yyyy", 0, 0)
        pHoraInicial = Format6(pHoraInicial, "hh:mm:ss", 0, 0)

        sCmd = "schtasks /create /TN ""Humanus\ImportaAFD"" /TR ""'" & pCaminho & "' /S"" /SC MINUTE /rl HIGHEST /MO " & pIntervalo & " /st " & pHoraInicial & " /f /sd " & pDataInicial & " "
        ' Shell starts the command without waiting for it to finish.
        Shell(sCmd, AppWinStyle.MinimizedFocus)
        Shell("cmd /c schtasks /query /tn ""Humanus\ImportaAFD"" /v /fo LIST >> log.txt", AppWinStyle.MinimizedFocus)

        Exit Sub

trataErro:
        ' Re-raises the error with this routine as its source, leaving handling to the caller.
        Err.Raise(Err.Number, "subCriarTareaProgramada", Err.Description)

    End Sub

    Private Sub Text1_Change()

    End Sub

    Private Sub Text3_Change()

    End Sub


    ''' <summary>
    ''' Every edit rewrites config.default with the current text as its only line; Form_Load reads
    ''' that line back on the next start.
    ''' </summary>
    Private Sub txtdir_Change() Handles txtdir.Change
        Dim iFile As Short
        iFile = FreeFile6(0)


        FileOpen6(iFile, App6.Path & "\config.default", OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
        FilePrintLine6(iFile, txtdir.Text)
        FileClose6(iFile)
    End Sub

    ''' <summary>
    ''' Uses a save dialog as a folder picker. After it closes, the chosen folder is read from the
    ''' process's current directory. The directory saved in Pasta beforehand is restored at the end.
    ''' </summary>
    Private Sub txtdir_Click() Handles txtdir.Click
        Dim Pasta As String = ""


        On Error Resume Next
        Pasta = CurDir6("")
        CommonDialog1.DialogTitle = "Selecione uma pasta"
        CommonDialog1.InitDir = txtdir.Text
        CommonDialog1.Flags = &H104
        CommonDialog1.Filter = "Diretórios|*~#~"
        CommonDialog1.FileName = "Selecione uma Pasta"
        CommonDialog1.CancelError = True
        CommonDialog1.ShowSave()
        ' 32755 is the dialog's cancel error, raised because CancelError is True; On Error Resume
        ' Next lets the code continue here to test it.
        If Err.Number = 32755 Then
            ' Se for cancelada
        Else
            ' Se não for
            txtdir.Text = CurDir6("")
        End If
        cmdImporta.SetFocus()
        ChDir(Pasta)
    End Sub

    ''' <summary>
    ''' Any key press moves focus to cmdImporta.
    ''' </summary>
    Private Sub txtdir_KeyPress(ByRef KeyAscii As Short) Handles txtdir.KeyPress
        cmdImporta.SetFocus()
    End Sub

    Private Sub cmdSelTodos_Click() Handles cmdSelTodos.Click
        Dim index As Short
        For index = 0 To lstEquipamentos.ListCount - 1
            Me.lstEquipamentos.Selected(index) = True
        Next

    End Sub

    Private Sub Command4_Click() Handles Command4.Click
        Dim index As Short
        For index = 0 To lstEquipamentos.ListCount - 1
            Me.lstEquipamentos.Selected(index) = False
        Next
    End Sub
    ''' <summary>
    ''' Only the exit key has an action; any other key falls through to L0, which restores the mouse
    ''' pointer.
    ''' </summary>
    Private Sub CRTBAR1_Clicado(ByVal Button As Object) Handles CRTBAR1.Clicado
        On Error GoTo L1
        Select Case Button.Key
            Case "SAI"
                ' Unloading the Form
                Unload6(Me)
                Exit Sub
            Case Else
        End Select
L0:     Me.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbDefault
        Exit Sub
L1:
        CR_s77ExibeMsg(Err, "Operação")
        Resume L0
    End Sub

    ''' <summary>
    ''' Takes the first item of the loaded collection (index 1) into oAFD03 while fLoading is
    ''' raised, and restores the pointer on both exit paths.
    ''' </summary>
    Private Sub sCarregaObjeto()

        On Error GoTo L1

        Me.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbHourglass

        fLoading = True

        With oCadAFD03

            If .AFDS003 IsNot Nothing Then

                Me.oAFD03 = .Item(1)

                With Me.oAFD03

                End With


            End If
        End With

L0:
        fLoading = False
        Me.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbDefault
        Exit Sub
L1:
        CR_s77ExibeMsg(Err, "Busca Dados")
        Resume L0

    End Sub

    ' Setting up Form
    Private Sub Form_Load() Handles MyBase.Load
        Me.Icon = CR77LibView.FMDI.Icon
        ' Shrinks the form to three quarters of its designed height.
        Me.Height = (Me.Height / 4) * 3

        Dim iFile As Short

        CR_s77SetLeftPos(Me, 0)

        ' Setting Menu Options
        CRTBAR1.CR_SetBarra("0000000")

        sCaminho = oRegParam.DiretorioConex
        sNomeArq = "NSR" & HSIS.NroEstacao & ".TXT"

        ' The managers need their connection and class before Carrega and the imports below use
        ' them.
        With Me.oCadAFD03
            .BDClasse = HSIS.BDClasse
            .BDConexao = HSIS.bdconexao
        End With

        With Me.oAudit
            SetaConexao(.CR_iConexao)
            .CR_iClasseBD = HSIS.BDClasse
        End With

        With Me.oCadDisp
            .BDClasse = HSIS.BDClasse
            .BDConexao = HSIS.bdconexao
        End With

        With Me.oAFDMgr
            .BDClasse = HSIS.BDClasse
            .BDConexao = HSIS.bdconexao
        End With

        ' Lists only devices with an IP: a 4-digit code (7 becomes 0007), " - ", the denomination
        ' padded or cut to 150, then the IP. cmdImporta_Click2 relies on this layout.
        With Me.oCadDisp
            Call .Carrega(0, False)
            For Each Me.oDisp In .Dispositivos
                If Trim(Me.oDisp.EndIP & "") <> "" Then
                    Me.lstEquipamentos.AddItem((Format6(Me.oDisp.Codigo, "000#", 0, 0) & " - " & Strings.Left(Me.oDisp.Denominacao & Space(150), 150)) & Me.oDisp.EndIP)
                End If
            Next
        End With

        ' Unattended start: selects every device and imports at once. This happens before
        ' config.default is loaded into txtdir, which the /S path replaces with sCaminho anyway.
        If InStr(Trim(UCase(gsCommand)), "/S") > 0 Then
            cmdSelTodos_Click()
            cmdImporta_Click()
        End If

        iFile = FreeFile6(0)

        sArquivo = App6.Path & "\config.default"

        ' On first run, the file is created holding the application folder, so the read below
        ' always finds a line.
        If Dir6(sArquivo, FileAttribute.Normal) = "" Then
            FileOpen6(iFile, sArquivo, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
            FilePrintLine6(iFile, App6.Path)
            FileClose6(iFile)
        End If
        FileOpen6(iFile, sArquivo, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)
        Buff = FileLineInput6(iFile)
        FileClose6(iFile)
        ' Assigning txtdir raises txtdir_Change, which writes the same line back to
        ' config.default.
        Me.txtdir.Text = Buff
        Me.Frame1.Caption = "Pasta origem dos arquivos AFD"

        ' Closes the form once the unattended import has finished.
        If gsCommand.Contains("/S") Then
            Me.Close()
        End If

    End Sub

    ' Unloading Form
    Private Sub Form_Unload(ByRef Cancel As Short) Handles MyBase.Unload
        On Error Resume Next
        ' Passes 1 to CR_s77SetLeftPos where Form_Load passed 0, then releases the form's objects.
        CR_s77SetLeftPos(Me, 1)
        oCadAFD03 = Nothing
        oAFD03 = Nothing
        oAudit = Nothing
    End Sub

    Private Sub f77Importacao_FormClosing(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FormClosing

    End Sub


End Class
