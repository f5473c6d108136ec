Option Strict Off
Option Explicit On

Imports VBLibrary.VB6Methods
Imports VBLibrary.VB6FileMethods
Imports VBLibrary.VB6VariantMethods
''' <summary>
''' Keeps one database connection, a database-type flag, a company code, a Competencia number and a
''' text date range, all set through the properties below before any method is called. The methods
''' read and write the CPA_AFD*, CPA_AFDT*, CPA_ACJEF* and WEB_CPA_AFD_TR3 tables, mostly keyed by
''' Competencia. Two methods also write fixed-width text files: a header line, numbered detail lines
''' and a trailer. Most public methods first check the connection and database type. They build SQL
''' with %, $[...] and @ markers and let CR77Lib.oSQL.CR_Traduz produce the statement actually
''' executed.
''' </summary>
Friend Class o77AFDGerenciador
	'--- constantes ---
	'ident do objeto
	Private Const ctObj As String = "o77AFDGerenciador:"
    ''' <summary>
    ''' Passed in the HelpFile position of each Err.Raise in this class, next to a Source built from
    ''' ctObj plus the method name.
    ''' </summary>
    Private Const ctErr As String = "MITADEX"

	''' <summary>
	''' Shared by nearly every query and write. It must be assigned through BDConexao first, or the
	''' methods that check it raise error 1002.
	''' </summary>
	Private mCnx As ADODB.Connection
	''' <summary>
	''' Reused by the Busca* listing methods as their cursor. Each of them resets it at the start
	''' and closes it and sets it to Nothing at the end.
	''' </summary>
	Private mDset As ADODB.Recordset

	Private mOrdemSet As Short


	''' <summary>
	''' Compared with EBancoSQL.BancoNDefinido. The checking methods raise 1020 while it still holds
	''' that value, so BDClasse must be set before use.
	''' </summary>
	Private mTipoBanco As Short
	''' <summary>
	''' Read only by sACJEFGeraTR3, where it filters by the company descriptor. The other queries
	''' take the company from CR77LibLogin.HSIS.CodEmpresa instead.
	''' </summary>
	Private mCodEmpresa As String = ""
    ''' <summary>
    ''' The main filter for most queries. Methods that check it raise 535 while it is zero.
    ''' ACJEFGeraArquivo and sACJEFGeraTR2 overwrite it with the current year followed by a
    ''' two-digit month, so month 3 ends in "03".
    ''' </summary>
    Private mCompetencia As Integer

    ''' <summary>
    ''' Both dates are stored as text and placed straight after @ markers in queries. The file
    ''' headers pass them to CR_f77DesformataData, and the ACJEF code reformats them as year-month
    ''' to get a Competencia range.
    ''' </summary>
    Private mDataInicio As String = ""
    Private mDataFim As String = ""

	'------------
	'--- CRM ------------
	Public WriteOnly Property BDConexao() As ADODB.Connection
		Set(ByVal Value As ADODB.Connection)
			mCnx = New ADODB.Connection
			' After this line mCnx refers to the caller's own connection object, so that object's
			' open or closed state applies to every query made here.
			mCnx = Value
		End Set
	End Property

	''' <summary>
	''' Stores the database-type flag that the methods check against BancoNDefinido before they
	''' touch the database.
	''' </summary>
	Public WriteOnly Property BDClasse() As Short
		Set(ByVal Value As Short)
			mTipoBanco = Value
		End Set
	End Property

	Public WriteOnly Property CodEmpresa() As String
		Set(ByVal Value As String)
			mCodEmpresa = Value
		End Set
	End Property

    ''' <summary>
    ''' Write-only. ACJEFGeraArquivo and sACJEFGeraTR2 replace this value with the current
    ''' year-month, so a value set here does not survive those calls.
    ''' </summary>
    Public WriteOnly Property Competencia() As Integer
        Set(ByVal value As Integer)

            mCompetencia = value
        End Set
    End Property

    ''' <summary>
    ''' Read by sACJEFGeraTR3 in two ways: as a raw date in its @ filters, and through Format6
    ''' "YYYYMM" as the lower Competencia bound, both there and in ACJEFGeraArquivo.
    ''' </summary>
    Public Property DataInicio() As String
        Get
            '
            DataInicio = mDataInicio
            '
        End Get
        Set(ByVal value As String)
            '
            mDataInicio = value
            '
        End Set
    End Property

    Public Property DataFim() As String
        Get
            '
            DataFim = mDataFim
            '
        End Get
        Set(ByVal value As String)
            '
            mDataFim = value
            '
        End Set
    End Property


    ''' <summary>
    ''' Saves one daily ACJEF row, keyed by Competencia, NroPis and DataInicioJornada. It first
    ''' selects by that key, then inserts when nothing is found and updates otherwise, so a repeat
    ''' call overwrites the earlier values. sACJEFGeraTR3 calls it once per ponto image that has
    ''' occurrences.
    ''' </summary>
    Public Sub ACJEFGravaTR3(ByRef pACJEFTR3 As o77ACJEFTR3)
        '-------------------------------------------------------
        '-
        '------
        Dim tSQL As String
        Dim vlInt As Integer
        Dim aConta As Integer
        Dim dSet As ADODB.Recordset

        '
        tSQL = ""

        ' Guards against a missing connection before any SQL is built. Most public methods repeat
        ' this pair of checks.
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "ACJEFGravaTR3", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "ACJEFGravaTR3", , ctErr)
        End If
        '
        tSQL = "SELECT * FROM CPA_ACJEF_TR3" & " WHERE Competencia = %" & pACJEFTR3.Competencia & " AND NroPis = $[" & pACJEFTR3.NroPIS & "] AND DataInicioJornada =@" & pACJEFTR3.DataInicio
        '
        With CR77Lib.oSQL
            ' CR_Traduz returns True and fills CR_SQLGerado with the translated statement. On
            ' False, error 1019 carries both CR_MsgErro and the generated text so the failing SQL
            ' can be seen. The same pattern wraps every translated statement in this class.
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "ACJEFGravaTR3", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        If dSet.EOF Then
            ' The INSERT lists no columns, so values bind by position. The table's column order
            ' must match this sequence: Competencia, PIS, date, entry hour, schedule, diurnal,
            ' nocturnal, absences, four extra-hour triples, balance, compensation flag.
            tSQL = "INSERT INTO CPA_ACJEF_TR3 VALUES ("
            '
            tSQL = tSQL & "%" & pACJEFTR3.Competencia
            tSQL = tSQL & ",$[" & pACJEFTR3.NroPIS
            tSQL = tSQL & "],@" & pACJEFTR3.DataInicio
            tSQL = tSQL & ",$[" & pACJEFTR3.HoraInicio
            ' Numeric values take the % marker with no closing bracket. Text values take $[ ... ],
            ' and the "]" closing each one starts the next concatenation.
            tSQL = tSQL & "],%" & pACJEFTR3.CodHorario

            '
            tSQL = tSQL & ",$[" & pACJEFTR3.HorasDiurnas
            tSQL = tSQL & "],$[" & pACJEFTR3.HorasNoturnas
            tSQL = tSQL & "],$[" & pACJEFTR3.HorasFaltas
            '
            tSQL = tSQL & "],$[" & pACJEFTR3.HE1
            tSQL = tSQL & "],$[" & pACJEFTR3.HE1Perc
            tSQL = tSQL & "],$[" & pACJEFTR3.HE1Modo
            '
            tSQL = tSQL & "],$[" & pACJEFTR3.HE2
            tSQL = tSQL & "],$[" & pACJEFTR3.HE2Perc
            tSQL = tSQL & "],$[" & pACJEFTR3.HE2Modo
            '
            tSQL = tSQL & "],$[" & pACJEFTR3.HE3
            tSQL = tSQL & "],$[" & pACJEFTR3.HE3Perc
            tSQL = tSQL & "],$[" & pACJEFTR3.HE3Modo
            '
            tSQL = tSQL & "],$[" & pACJEFTR3.HE4
            tSQL = tSQL & "],$[" & pACJEFTR3.HE4Perc
            tSQL = tSQL & "],$[" & pACJEFTR3.HE4Modo
            '
            tSQL = tSQL & "],$[" & pACJEFTR3.SaldoHoras
            tSQL = tSQL & "],%" & pACJEFTR3.Compensacao & ")"
            '
        Else
            '
            'NAO SOMO MAIS HORAS FALTAS AQUI
            'horas sempre par ao sistema
            tSQL = "UPDATE CPA_ACJEF_TR3 SET"
            '
            tSQL = tSQL & " CodHorario =%" & pACJEFTR3.CodHorario

            '
            tSQL = tSQL & ",HoraEntrada = $[" & pACJEFTR3.HoraInicio
            '
            tSQL = tSQL & "],HorasDiurnas = $[" & pACJEFTR3.HorasDiurnas
            ' The UPDATE maps the object's fields to named columns. For example, HoraInicio goes
            ' to HoraEntrada and HorasFaltas goes to HorasFaltaAtrazos, and the key columns are
            ' left unchanged.
            tSQL = tSQL & "],HorasNoturnas = $[" & pACJEFTR3.HorasNoturnas
            tSQL = tSQL & "],HorasFaltaAtrazos = $[" & pACJEFTR3.HorasFaltas
            '
            tSQL = tSQL & "],HorasExtrasI =  $[" & pACJEFTR3.HE1
            tSQL = tSQL & "],HorasExtrasIPerc =$[" & pACJEFTR3.HE1Perc
            tSQL = tSQL & "],HorasExtrasIModo =$[" & pACJEFTR3.HE1Modo
            tSQL = tSQL & "],HorasExtrasII =$[" & pACJEFTR3.HE2
            tSQL = tSQL & "],HorasExtrasIIPerc = $[" & pACJEFTR3.HE2Perc
            tSQL = tSQL & "],HorasExtrasIIModo = $[" & pACJEFTR3.HE2Modo
            tSQL = tSQL & "],HorasExtrasIII = $[" & pACJEFTR3.HE3
            tSQL = tSQL & "],HorasExtrasIIIPerc = $[" & pACJEFTR3.HE3Perc
            tSQL = tSQL & "],HorasExtrasIIIModo = $[" & pACJEFTR3.HE3Modo
            tSQL = tSQL & "],HorasExtrasIV = $[" & pACJEFTR3.HE4
            tSQL = tSQL & "],HorasExtrasIVPerc = $[" & pACJEFTR3.HE4Perc
            tSQL = tSQL & "],HorasExtrasIVModo = $[" & pACJEFTR3.HE4Modo
            '
            tSQL = tSQL & "],SaldoHorasCompensar = $[" & pACJEFTR3.SaldoHoras
            tSQL = tSQL & "],SinalCompensacao = %" & pACJEFTR3.Compensacao
            '
            tSQL = tSQL & " WHERE Competencia = %" & pACJEFTR3.Competencia
            tSQL = tSQL & " AND NroPIS = $[" & pACJEFTR3.NroPIS
            tSQL = tSQL & "] AND DataInicioJornada =@" & pACJEFTR3.DataInicio
        End If

        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                ' Options -1 is ADO's adCmdUnspecified. The returned recordset is not kept, since
                ' INSERT and UPDATE return no rows.
                mCnx.Execute(.CR_SQLGerado, , -1)
            Else
                Err.Raise(1019, ctObj & "ACJEFGravaTR3", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        dSet.Close()
        dSet = Nothing
        '
    End Sub

    ''' <summary>
    ''' Writes a fixed-width text file. First comes a type 1 header built from the branch row and
    ''' the session company. Next, one type 2 line per CPA_AFDT_TR2 marking of type E, S or D in the
    ''' date range, for people registered in the given company and branch. Last comes a type 9
    ''' trailer. The rows are counted first only to scale the progress bar. On error the file is
    ''' closed, a message shows the last line built, and the error number is raised again.
    ''' </summary>
    Public Sub AFDTGeraArquivo(pArqNome As String, pFilial As Short)
        'rotina para gerar arquivo afd
        'Competencia, Filial assume
        '------------------------------
        Dim tArqID As Short
        Dim tSQL As String

        Dim tLinha As String

        Dim aConta As Integer
        Dim dSet As ADODB.Recordset

        Dim aX As Short
        Dim aPasso As Single
        Dim aContaProgresso As Object
        Const cNada = vbNullString

        On Error GoTo TrataErro
        ' FreeFile6 returns an unused file number. Both exit paths test tArqID > 0 before closing.
        tArqID = FreeFile6(0)
        '
        tLinha = ""
        '
        FileOpen6(tArqID, pArqNome, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
        '----
        'dados da filia!
        tSQL = "SELECT * FROM filial where filcodempresa='" & CR77LibLogin.HSIS.CodEmpresa & "' and filnrofilial = " & pFilial

        dSet = mCnx.Execute(tSQL)
        ' Format6 with "00000000#" yields nine digits, so 1 becomes "000000001". The record type
        ' "1" and the employer type from CR_fGetTipoEmpresa follow it.
        tLinha = Format6(1, "00000000#", 0, 0) & "1" & CR77Lib.oModObj.CR_fGetTipoEmpresa(CR77LibLogin.HSIS.CodEmpresa)
        ' Prefixing 14 zeros and keeping the rightmost 14 characters pads on the left. "12345"
        ' becomes "00000000012345", and longer values lose characters from the left.
        tLinha = tLinha & _
                 Right(String6(14, "0") & dSet.Fields("filCGCCompleto").Value, 14)
        ' Concatenating with "" turns a Null CEI into an empty string. Empty or blank values
        ' become twelve zeros, and other values are zero-padded to 12.
        If Trim("" & dSet.Fields("filCEINumero").Value) = cNada Then
            tLinha = tLinha & "000000000000"
        Else
            tLinha = tLinha & _
                     Right(String6(12, "0") & dSet.Fields("filCEINumero").Value, 12)
        End If
        ' The company name is followed by enough spaces to fill 150 characters. A 20-character
        ' name gets 130 spaces.
        aX = Len6(CR77LibLogin.HSIS.NomeEmpresa)
        tLinha = tLinha & CR77LibLogin.HSIS.NomeEmpresa & String6(150 - aX, " ")
        ' Period start, period end, then today's date and the current time, each turned into file
        ' text by the L_LIB helpers.
        tLinha = tLinha & L_LIB.CR_f77DesformataData(mDataInicio)
        tLinha = tLinha & L_LIB.CR_f77DesformataData(mDataFim)
        tLinha = tLinha & L_LIB.CR_f77DesformataData(Today())
        tLinha = tLinha & L_LIB.CR_f77DesformataHora(TimeOfDay)

        FilePrintLine6(tArqID, tLinha)


        '------------
        'segunda linha
        'Regitro tipo 2
        aConta = 2
        '
        tSQL = "select count(C.nropis) as total from cpa_afdt_tr2 c, pessoa_fisica p, matricula_externa m"
        ' The count query repeats the filters of the listing query below, so aPasso spreads the
        ' progress bar over the same number of rows that get written.
        tSQL = tSQL & " WHERE (c.DataMarcacao >= @" & mDataInicio
        tSQL = tSQL & " AND c.DataMarcacao <= @" & mDataFim & ")"
        ' The join goes from the marking's PIS to pessoa_fisica, then to matricula_externa. That
        ' limits the rows to people registered in the session company and the requested branch.
        tSQL = tSQL & " AND c.nropis = p.pfipisnumerodigito"
        tSQL = tSQL & " AND p.pficodpessoa = m.mtecodpessoa"
        tSQL = tSQL & " AND m.mtecodempresa = $" & CR77LibLogin.HSIS.CodEmpresa
        tSQL = tSQL & " AND m.mtenrofilial = %" & pFilial
        tSQL = tSQL & " AND (c.tipomarcacao = $E or c.tipomarcacao = $S or c.tipomarcacao = $D)"

        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "GeraAFDT", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        aPasso = 0
        ' aPasso stays 0 when the count is zero, so no division happens. With 400 rows it is 0.25
        ' per row.
        If Val(dSet.Fields("Total").Value) > 0 Then
            aPasso = 100 / dSet.Fields("Total").Value
        End If


        tSQL = "select c.* from cpa_afdt_tr2 c, pessoa_fisica p, matricula_externa m"
        tSQL = tSQL & " WHERE c.DataMarcacao >= @" & mDataInicio
        tSQL = tSQL & " AND c.DataMarcacao <= @" & mDataFim
        tSQL = tSQL & " AND c.nropis = p.pfipisnumerodigito"
        tSQL = tSQL & " AND p.pficodpessoa = m.mtecodpessoa"
        tSQL = tSQL & " AND m.mtecodempresa = $" & CR77LibLogin.HSIS.CodEmpresa
        tSQL = tSQL & " AND m.mtenrofilial = %" & pFilial
        tSQL = tSQL & " AND (c.tipomarcacao = $E or c.tipomarcacao = $S or c.tipomarcacao = $D)"
        ' Sorting by PIS, date and time keeps each person's markings together and in time order in
        ' the file.
        tSQL = tSQL & " ORDER BY c.NroPIS, c.DataMarcacao, c.HoraMarcacao"
        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "GeraAFDT", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        Do While dSet.EOF = False
            ' Each detail line starts with its nine-digit sequence number. aConta starts at 2
            ' because the header used 1. The record type "2" follows.
            tLinha = Format6(aConta, "00000000#", 0, 0) & "2"
            tLinha = tLinha & L_LIB.CR_f77DesformataData(dSet.Fields("DataMarcacao").Value)
            ' The time is appended as stored, with no padding or reformatting.
            tLinha = tLinha & dSet.Fields("HoraMarcacao").Value
            aX = Len6(dSet.Fields("NroPIS").Value)
            ' The PIS is zero-padded on the left to 12 characters.
            tLinha = tLinha & Right(String6(12, "0") & dSet.Fields("NroPIS").Value, 12)
            aX = Len6("" & dSet.Fields("NroFabREP").Value)
            ' The device number is right-padded with spaces to 17 characters. A Null value is
            ' written as 17 spaces.
            tLinha = tLinha & ("" & dSet.Fields("NroFabREP").Value) & String6(17 - aX, " ")
            tLinha = tLinha & "" & dSet.Fields("TipoMarcacao").Value 'marcação E/S/D (MBE/BEMA)
            ' The sequence number is kept to two digits, so 3 becomes "03".
            tLinha = tLinha & Right("00" & dSet.Fields("NroSeqEmpregado").Value, 2)
            tLinha = tLinha & "" & dSet.Fields("TipoOperacao").Value
            aX = Len6("" & dSet.Fields("Motivo").Value)
            ' The reason text is right-padded with spaces to 100 characters.
            tLinha = tLinha & dSet.Fields("Motivo").Value & String6(100 - aX, " ")
            '
            FilePrintLine6(tArqID, tLinha)
            ' Incremented after writing, so after the loop aConta already holds the next free
            ' sequence number, which the trailer uses.
            aConta = aConta + 1
            dSet.MoveNext()
            ' Lets the UI process events and repaint the progress bar during long exports.
            DoEvents6()
            '
            'Progresso
            aContaProgresso = CR77Lib.oProgresso.CR_SetProgresso("", aConta * aPasso)
        Loop
        '
        dSet.Close()
        dSet = Nothing

        '------------
        'Trailler
        'Regitro tipo 9
        tLinha = Format6(aConta, "00000000#", 0, 0) & "9"
        ' The trailer is only the next sequence number plus type "9". With 10 detail lines
        ' numbered 2 to 11, it reads "0000000129".
        FilePrintLine6(tArqID, tLinha)
        ' The file is closed on the normal path here, and in the handler below on the error path.
        If tArqID > 0 Then
            FileClose6(tArqID)
        End If
        Exit Sub
TrataErro:
        Dim aErr As Integer
        ' The number is saved before FileClose6 and MsgBox6 run, because they can reset Err.
        aErr = Err.Number
        If tArqID > 0 Then
            FileClose6(tArqID)
        End If
        MsgBox6("Erro: " & Err.Description & vbCrLf & tLinha, MsgBoxStyle.Critical, "Mensagem")
        ' Only the saved number is raised again. The original description was shown in the message
        ' box but is not passed on.
        Err.Raise(aErr)

    End Sub

    ''' <summary>
    ''' Builds the ACJEF file. It sets Competencia to the current month, then rebuilds CPA_ACJEF_TR2
    ''' and CPA_ACJEF_TR3 through the two private helpers. Next it writes the same type 1 header as
    ''' AFDTGeraArquivo, one type 2 line per schedule of this Competencia, one type 3 line per daily
    ''' row whose Competencia falls in the DataInicio..DataFim months, and a type 9 trailer. On
    ''' error it closes the file and raises the number again without a message.
    ''' </summary>
    Public Sub ACJEFGeraArquivo(pArqNome As String, pFilial As Short)
        'rotina para gerar arquivo afd
        'Competencia, Filial assume
        '------------------------------
        
        Dim tArqID As Short
        Dim tSQL As String

        Dim tLinha As String
        Dim oCadHorario As New o77CadHorario
        '
        Dim aConta As Integer
        Dim aX As Short
        Dim dSet As ADODB.Recordset

        On Error GoTo TrataErro
        '
        mCompetencia = CInt(Year(Today()) & Format6(Month(Today()), "00", 0, 0))

        ' TR2 is rebuilt before TR3, and both run before the file is opened, because the type 2
        ' and type 3 lines are read back from these tables.
        sACJEFGeraTR2()
        sACJEFGeraTR3(pFilial)
        '
        tArqID = FreeFile6(0)
        '
        FileOpen6(tArqID, pArqNome, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
        '----
        'dados da filia!
        tSQL = "SELECT * FROM filial where filcodempresa='" & CR77LibLogin.HSIS.CodEmpresa & "' and filnrofilial = " & pFilial

        ' The header is built exactly as in AFDTGeraArquivo, from the branch row and the session
        ' company.
        dSet = mCnx.Execute(tSQL)
        tLinha = Format6(1, "00000000#", 0, 0) & "1" & CR77Lib.oModObj.CR_fGetTipoEmpresa(CR77LibLogin.HSIS.CodEmpresa)
        tLinha = tLinha & _
                 Right(String6(14, "0") & dSet.Fields("filCGCCompleto").Value, 14)
        If Trim("" & dSet.Fields("filCEINumero").Value) = vbNullString Then
            tLinha = tLinha & "000000000000"
        Else
            tLinha = tLinha & _
                     Right(String6(12, "0") & dSet.Fields("filCEINumero").Value, 12)
        End If
        aX = Len6(CR77LibLogin.HSIS.NomeEmpresa)
        tLinha = tLinha & CR77LibLogin.HSIS.NomeEmpresa & String6(150 - aX, " ")
        tLinha = tLinha & L_LIB.CR_f77DesformataData(mDataInicio)
        tLinha = tLinha & L_LIB.CR_f77DesformataData(mDataFim)
        tLinha = tLinha & L_LIB.CR_f77DesformataData(Today())
        tLinha = tLinha & L_LIB.CR_f77DesformataHora(TimeOfDay)
        '
        FilePrintLine6(tArqID, tLinha)


        '------------
        'segunda linha
        'Regitro tipo 2
        aConta = 1
        '
        tSQL = "SELECT * FROM CPA_ACJEF_TR2"
        tSQL = tSQL & " WHERE Competencia =%" & mCompetencia
        tSQL = tSQL & " ORDER BY CodHorario"
        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "GeraACJEF", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        Do While dSet.EOF = False
            ' Incremented before writing, so the first schedule line is sequence 2, right after
            ' the header.
            aConta = aConta + 1
            '
            tLinha = Format6(aConta, "00000000#", 0, 0) & "2"
            ' "000#" pads the schedule code to four digits, so 7 becomes "0007". The four times
            ' follow as stored.
            tLinha = tLinha & Format6(dSet.Fields("CodHorario").Value, "000#", 0, 0)
            tLinha = tLinha & dSet.Fields("Entrada").Value
            tLinha = tLinha & dSet.Fields("IntervaloInicio").Value
            tLinha = tLinha & dSet.Fields("IntervaloFim").Value
            tLinha = tLinha & dSet.Fields("Saida").Value
            '
            FilePrintLine6(tArqID, tLinha)
            dSet.MoveNext()
            DoEvents6()
        Loop
        '
        dSet.Close()
        dSet = Nothing
        '
        tSQL = "SELECT * FROM CPA_ACJEF_TR3"
        ' Both dates are formatted as year-month, so every month touched by the range is selected
        ' in full. This is the same range that sACJEFGeraTR3 deleted and refilled.
        tSQL = tSQL & " WHERE Competencia >=%" & Format6(DataInicio, "YYYYMM", 0, 0) & " and Competencia <=% " & Format6(DataFim, "YYYYMM", 0, 0)
        tSQL = tSQL & " ORDER BY NroPIS, DataInicioJornada"
        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "GeraACJEF", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        Do While dSet.EOF = False
            ' Continues the numbering from the last schedule line, so the type 2 and type 3 lines
            ' share one sequence.
            aConta = aConta + 1
            '
            tLinha = Format6(aConta, "000000000", 0, 0) & "3"
            '
            tLinha = tLinha & Right(String6(12, "0") & dSet.Fields("NroPIS").Value, 12)
            ' The jornada date is converted with the same helper as the header dates. The entry
            ' time and four-digit schedule code follow it.
            tLinha = tLinha & L_LIB.CR_f77DesformataData(dSet.Fields("DataInicioJornada").Value)
            tLinha = tLinha & dSet.Fields("HoraEntrada").Value
            tLinha = tLinha & Format6(dSet.Fields("CodHorario").Value, "0000", 0, 0)
            ' fTestaValor makes each hour field at least four characters wide and turns empty
            ' values into "0000".
            tLinha = tLinha & fTestaValor(dSet.Fields("HorasDiurnas").Value & "")
            tLinha = tLinha & fTestaValor(dSet.Fields("HorasNoturnas").Value & "")
            '
            tLinha = tLinha & fTestaValor(dSet.Fields("HorasExtrasI").Value & "")
            tLinha = tLinha & fTestaValor(dSet.Fields("HorasExtrasIPerc").Value & "")
            ' An empty or Null mode is replaced by one space, so the line keeps its width.
            tLinha = tLinha & (If("" & dSet.Fields("HorasExtrasIModo").Value = "", " ", dSet.Fields("HorasExtrasIModo").Value))
            tLinha = tLinha & fTestaValor(dSet.Fields("HorasExtrasII").Value & "")
            tLinha = tLinha & fTestaValor(dSet.Fields("HorasExtrasIIPerc").Value & "")
            tLinha = tLinha & (If("" & dSet.Fields("HorasExtrasIIModo").Value = "", " ", dSet.Fields("HorasExtrasIIModo").Value))
            tLinha = tLinha & fTestaValor(dSet.Fields("HorasExtrasIII").Value & "")
            tLinha = tLinha & fTestaValor(dSet.Fields("HorasExtrasIIIPerc").Value & "")
            tLinha = tLinha & (If("" & dSet.Fields("HorasExtrasIIIModo").Value = "", " ", dSet.Fields("HorasExtrasIIIModo").Value))
            tLinha = tLinha & fTestaValor(dSet.Fields("HorasExtrasIV").Value & "")
            tLinha = tLinha & fTestaValor(dSet.Fields("HorasExtrasIVPerc").Value & "")
            tLinha = tLinha & (If("" & dSet.Fields("HorasExtrasIVModo").Value = "", " ", dSet.Fields("HorasExtrasIVModo").Value))
            '
            tLinha = tLinha & fTestaValor(dSet.Fields("HorasFaltaAtrazos").Value & "")
            ' The compensation flag is written as stored. A Null value adds nothing.
            tLinha = tLinha & "" & dSet.Fields("SinalCompensacao").Value
            tLinha = tLinha & fTestaValor(dSet.Fields("SaldoHorasCompensar").Value & "")
            '
            FilePrintLine6(tArqID, tLinha)
            dSet.MoveNext()
            DoEvents6()
        Loop
        '
        dSet.Close()
        dSet = Nothing

        '------------
        'Trailler
        'Regitro tipo 9
        tLinha = Format6(aConta + 1, "00000000#", 0, 0) & "9"
        FilePrintLine6(tArqID, tLinha)
        If tArqID > 0 Then
            FileClose6(tArqID)
        End If
        Exit Sub
' Same cleanup as AFDTGeraArquivo, except that no message is shown before the error is raised
' again.
TrataErro:
        Dim aErr As Integer
        aErr = Err.Number
        If tArqID > 0 Then
            FileClose6(tArqID)
        End If
        Err.Raise(aErr)
        Resume

    End Sub

    ''' <summary>
    ''' Returns the stored o77AFDTR3 markings for one badge in the current Competencia and date
    ''' range. The badge is first resolved to a PIS with a direct query on the session connection.
    ''' The CPA_AFD_TR3 rows are then read through mCnx in date and time order. An unknown badge
    ''' gives an empty collection, not Nothing.
    ''' </summary>
    Public Function BuscaMarcacoes(pCracha As String) As Collection
        'traz as marcações cadastradas para o crachá informado e periodo

        Dim tSQL As String

        '
        Dim ATR3 As o77AFDTR3
        Dim ATR3s As Collection
        '
        Dim tPIS As String
        Dim dSet As ADODB.Recordset

        '
        tSQL = ""
        tPIS = ""
        '
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "BuscaMarcacoes", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "BuscaMarcacoes", , ctErr)
        End If
        '
        If mCompetencia = 0 Then
            ' Requires Competencia, since the listing below filters on it.
            Err.Raise(535, ctObj & "BuscaMarcacoes", , ctErr)
        End If
        '
        mDset = Nothing
        ' The new recordset is replaced by the Execute result further down, so mDset ends up as
        ' the returned cursor.
        mDset = New ADODB.Recordset()
        ATR3s = New Collection()
        '
        Err.Clear()
        '
        tSQL = "SELECT pfiPISNumeroDigito" & _
               " FROM CPA_PESSOA P,PESSOA_FISICA" & _
               "  WHERE P.CodPessoa=pfiCodPessoa"
        ' Single quotes are doubled, so a badge containing an apostrophe stays inside the literal.
        ' This query skips CR_Traduz and uses a plain SQL string.
        tSQL = tSQL & "  AND P.Cracha = '" & Replace(pCracha, "'", "''") & "'"
        ' Uses CR77LibLogin.HSIS.BDConexao rather than mCnx, so the person lookup and the marking
        ' query can run on different connections.
        dSet = CR77LibLogin.HSIS.BDConexao.Execute(tSQL)
        ' No person for this badge: the empty collection created above is returned at once.
        If dSet.EOF Then
            dSet.Close()
            BuscaMarcacoes = ATR3s
            Exit Function
        End If
        ' Only the first matching row's PIS is used.
        tPIS = dSet.Fields("pfiPISNumeroDigito").Value
        '
        tSQL = "SELECT * FROM CPA_AFD_TR3"
        tSQL = tSQL & " WHERE Competencia =%" & mCompetencia
        tSQL = tSQL & " AND DataMarcacao >= @" & mDataInicio
        tSQL = tSQL & " AND DataMarcacao <= @" & mDataFim
        tSQL = tSQL & " AND NroPIS = $[" & tPIS & "]"
        tSQL = tSQL & " ORDER BY  DataMarcacao, HoraMarcacao"

        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "BuscaMarcacoes", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        Do While mDset.EOF = False
            ATR3 = New o77AFDTR3
            With ATR3
                .Competencia = mCompetencia
                ' The date is rewritten as dd/mm/yyyy text. The time is copied with Null turned
                ' into "".
                .DataMarcacao = Format6("" & mDset.Fields("DataMarcacao").Value, "dd/mm/yyyy", 0, 0)
                .HoraMarcacao = "" & mDset.Fields("HoraMarcacao").Value
                .NroPIS = mDset.Fields("NroPIS").Value
                ' Prefixing 0 turns Null or empty into the string "0", which Val reads as 0. A
                ' stored 1 becomes "01", which reads as 1.
                .Desconsidera = Val(0 & mDset.Fields("Desconsidera").Value)
                .PontoWEB = Val(0 & mDset.Fields("PontoWEB").Value)
                '
            End With
            ATR3s.Add(ATR3)
            mDset.MoveNext()
            DoEvents6()
        Loop
        '
        mDset.Close()
        mDset = Nothing
        ' 
        BuscaMarcacoes = ATR3s

    End Function

    ''' <summary>
    ''' Works like BuscaMarcacoes, but reads WEB_CPA_AFD_TR3 and also fills Situacao, TipoOperacao
    ''' and NroFabricaREP. An unknown badge again gives an empty collection.
    ''' </summary>
    Public Function BuscaMarcacoesPendentes(pCracha As String) As Collection
        'traz as marcações original enviadas remotamente
        'e ainda pendentes

        Dim tSQL As String

        '
        Dim ATR3 As o77AFDTR3
        Dim ATR3s As Collection
        '
        Dim tPIS As String
        Dim dSet As ADODB.Recordset

        '
        tSQL = ""
        tPIS = ""
        '
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "BuscaMarcacoesPendentes", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "BuscaMarcacoesPendentes", , ctErr)
        End If
        '
        If mCompetencia = 0 Then
            Err.Raise(535, ctObj & "BuscaMarcacoesPendentes", , ctErr)
        End If
        '
        mDset = Nothing
        mDset = New ADODB.Recordset()
        ATR3s = New Collection()
        '
        Err.Clear()
        '
        tSQL = "SELECT pfiPISNumeroDigito" & _
               " FROM CPA_PESSOA P,PESSOA_FISICA" & _
               "  WHERE P.CodPessoa=pfiCodPessoa"
        tSQL = tSQL & "  AND P.Cracha = '" & Replace(pCracha, "'", "''") & "'"
        dSet = CR77LibLogin.HSIS.BDConexao.Execute(tSQL)
        If dSet.EOF Then
            dSet.Close()
            BuscaMarcacoesPendentes = ATR3s
            Exit Function
        End If
        tPIS = dSet.Fields("pfiPISNumeroDigito").Value
        '
        tSQL = "SELECT * FROM WEB_CPA_AFD_TR3"
        tSQL = tSQL & " WHERE Competencia =%" & mCompetencia
        tSQL = tSQL & " AND DataMarcacao >= @" & mDataInicio
        tSQL = tSQL & " AND DataMarcacao <= @" & mDataFim
        tSQL = tSQL & " AND NroPIS = $[" & tPIS & "]"
        ' Within each date, rows with the higher TipoOperacao come first. No time ordering is
        ' applied.
        tSQL = tSQL & " ORDER BY  DataMarcacao, tipooperacao desc"

        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "BuscaMarcacoesPendentes", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        Do While mDset.EOF = False
            ATR3 = New o77AFDTR3
            With ATR3
                .Competencia = mCompetencia
                .DataMarcacao = Format6("" & mDset.Fields("DataMarcacao").Value, "dd/mm/yyyy", 0, 0)
                .HoraMarcacao = "" & mDset.Fields("HoraMarcacao").Value
                .NroPIS = mDset.Fields("NroPIS").Value
                .Desconsidera = Val(0 & mDset.Fields("Desconsidera").Value)
                .PontoWEB = Val(0 & mDset.Fields("PontoWEB").Value)
                .Situacao = Val(0 & mDset.Fields("Situacao").Value)
                ' TipoOperacao and Situacao go through Val(0 & ...), so a Null becomes 0.
                .TipoOperacao = Val(0 & mDset.Fields("TipoOperacao").Value)
                .NroFabricaREP = "" & mDset.Fields("NroFabricaREP").Value
                '
            End With
            ATR3s.Add(ATR3)
            mDset.MoveNext()
            DoEvents6()
        Loop
        '
        mDset.Close()
        mDset = Nothing
        ' 
        BuscaMarcacoesPendentes = ATR3s

    End Function

    ''' <summary>
    ''' Returns the CPA_AFDT_TR2 rows in the Competencia and date range whose TipoMarcacao is D or
    ''' whose TipoOperacao is I. With a badge it covers only that person's PIS. With an empty badge
    ''' it covers every PIS that has a CPA_PESSOA record. Results are ordered by PIS, date and time.
    ''' </summary>
    Public Function BuscaOcorrencias(pCracha As String) As Collection
        'traz as marcações cadastradas para o crachá informado e periodo

        Dim tSQL As String

        '
        Dim aTTR2 As o77AFDTTR2
        Dim aTTR2s As Collection
        '
        Dim tPIS As String
        '
        Dim dSet As ADODB.Recordset

        '
        tSQL = ""
        tPIS = ""
        '
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "BuscaOcorrencias", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "BuscaOcorrencias", , ctErr)
        End If
        '
        If mCompetencia = 0 Then
            Err.Raise(535, ctObj & "BuscaOcorrencias", , ctErr)
        End If
        '
        mDset = Nothing
        mDset = New ADODB.Recordset()
        aTTR2s = New Collection()
        '
        Err.Clear()
        '
        tSQL = "SELECT * FROM CPA_AFDT_TR2"
        tSQL = tSQL & " WHERE Competencia =%" & mCompetencia
        tSQL = tSQL & " AND DataMarcacao >= @" & mDataInicio
        tSQL = tSQL & " AND DataMarcacao <= @" & mDataFim
        tSQL = tSQL & " AND (TipoMarcacao = $[D] OR TipoOperacao = $[I])"
        tSQL = tSQL & " AND NroPIS IN "
        tSQL = tSQL & "  (SELECT pfiPISNumeroDigito" & _
               " FROM CPA_PESSOA P,PESSOA_FISICA" & _
               "  WHERE P.CodPessoa=pfiCodPessoa"
        ' The closing parenthesis of the subquery is added in both branches. With a badge it
        ' follows the badge filter.
        If pCracha <> "" Then
            tSQL = tSQL & "  AND P.Cracha = $[" & pCracha & "])"
        Else
            tSQL = tSQL & ")"
        End If
        tSQL = tSQL & " ORDER BY  NroPIS,DataMarcacao, HoraMarcacao"

        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "BuscaOcorrencias", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        Do While mDset.EOF = False
            aTTR2 = New o77AFDTTR2
            With aTTR2
                .Competencia = mCompetencia
                .DataMarcacao = Format6("" & mDset.Fields("DataMarcacao").Value, "dd/mm/yyyy", 0, 0)
                .HoraMarcacao = "" & mDset.Fields("HoraMarcacao").Value
                .NroPIS = mDset.Fields("NroPIS").Value
                ' These fields are assigned straight from the recordset without the "" & wrapper
                ' used for Motivo.
                .TipoMarcacao = mDset.Fields("TipoMarcacao").Value
                .NroSeqEmpregado = mDset.Fields("NroSeqEmpregado").Value
                .TipoOperacao = mDset.Fields("TipoOperacao").Value
                .Motivo = "" & mDset.Fields("Motivo").Value
                '
            End With
            aTTR2s.Add(aTTR2)
            mDset.MoveNext()
            DoEvents6()
        Loop
        '
        mDset.Close()
        mDset = Nothing
        ' 
        BuscaOcorrencias = aTTR2s

    End Function

    ''' <summary>
    ''' Returns a new o77Pessoa. It is filled with code, badge and full name when the badge matches,
    ''' and left with its defaults otherwise, so callers cannot tell "not found" from Nothing.
    ''' </summary>
    Public Function BuscaPessoa(pCracha As String) As o77Pessoa
        'busca um catadastro de pessoa trabalhador de acordo com o crachá informado

        Dim tSQL As String
        Dim oPessoa As New o77Pessoa
        '
        Dim dSet As ADODB.Recordset
        Dim aX As String
        Dim tErroNumer As Integer
        Dim tErroDescri As String
        '
        tSQL = ""
        '
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "BuscaPessoa", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "BuscaPessoa", , ctErr)
        End If
        '
        'monta sql
        '
        tSQL = "SELECT P.*, pesNomeExtenso " & _
               " FROM CPA_PESSOA P, PESSOA_PESS" & _
               " WHERE P.CodPessoa=pesCodPessoa" & _
               " AND P.Cracha = $[" & pCracha & "]"
        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "BuscaPessoa", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        ' Only the first matching row is read.
        If dSet.EOF = False Then
            With oPessoa
                .CodPessoa = dSet.Fields("CodPessoa").Value
                .Cracha = dSet.Fields("Cracha").Value
                .Nome = dSet.Fields("pesNomeExtenso").Value
            End With
        End If
        dSet.Close()
        BuscaPessoa = oPessoa
    End Function

    ''' <summary>
    ''' Saves the header row for one Competencia. An existing row is updated and a missing one is
    ''' inserted, so there is at most one header per Competencia. The INSERT is positional, while
    ''' the UPDATE names columns such as NroCadRF and NroCEI.
    ''' </summary>
    Public Sub AFDGravaTR1(oAFDTR1 As o77AFDTR1)
        'grava cabeçalho do afd
        '-----------------------
        Dim oPessoa As New o77Pessoa
        '
        Dim dSet As ADODB.Recordset
        '
        Dim tSQL As String
        '
        tSQL = ""
        '
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "AFDGravaTR1", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "AFDGravaTR1", , ctErr)
        End If

        tSQL = "SELECT * FROM CPA_AFD_TR1" & " WHERE Competencia = %" & oAFDTR1.Competencia

        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "AFDGravaTR1", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        If dSet.EOF Then
            tSQL = "INSERT INTO CPA_AFD_TR1 "
            tSQL = tSQL & " VALUES ("
            tSQL = tSQL & "%" & oAFDTR1.Competencia
            tSQL = tSQL & ",%" & oAFDTR1.TipoEmpregador & ","
            tSQL = tSQL & "$[" & oAFDTR1.CNPJCPF & "],"
            tSQL = tSQL & "$[" & oAFDTR1.CEI & "],"
            tSQL = tSQL & "$[" & oAFDTR1.RazaoSocial & "],"
            tSQL = tSQL & "$[" & oAFDTR1.NroFabREP & "],"
            tSQL = tSQL & "@" & oAFDTR1.DataInicial & ","
            tSQL = tSQL & "@" & oAFDTR1.DataFinal & ","
            tSQL = tSQL & "@" & oAFDTR1.DataGeracao & ","
            tSQL = tSQL & "$[" & oAFDTR1.HoraGeracao & "],"
            tSQL = tSQL & "%" & oAFDTR1.Sequencia & ")"
        Else
            tSQL = "UPDATE CPA_AFD_TR1 "
            tSQL = tSQL & " SET TipoEmpregador = %" & oAFDTR1.TipoEmpregador
            tSQL = tSQL & ", NroCadRF = $[" & oAFDTR1.CNPJCPF
            tSQL = tSQL & "],NroCEI = $[" & oAFDTR1.CEI
            tSQL = tSQL & "],RazaoSocial = $[" & oAFDTR1.RazaoSocial
            tSQL = tSQL & "],NroFabricaREP = $[" & oAFDTR1.NroFabREP
            tSQL = tSQL & "],Datainicial = @" & oAFDTR1.DataInicial
            tSQL = tSQL & ",DataFinal = @" & oAFDTR1.DataFinal
            tSQL = tSQL & ",DataGeracao = @" & oAFDTR1.DataGeracao
            tSQL = tSQL & ",HoraGeracao = $[" & oAFDTR1.HoraGeracao
            tSQL = tSQL & "],Sequencia = %" & oAFDTR1.Sequencia
            tSQL = tSQL & " WHERE Competencia = %" & oAFDTR1.Competencia
        End If
        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, , -1)
            Else
                ' This error message also appends the untranslated tSQL, after the generated SQL.
                Err.Raise(1019, ctObj & "AFDGravaTR1", .CR_MsgErro & vbCrLf & .CR_SQLGerado & vbCrLf & tSQL, ctErr)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Inserts a TR2 row only when no row exists for that Competencia and Sequencia. An existing
    ''' row is left untouched, with no update.
    ''' </summary>
    Public Sub AFDGravaTR2(ByRef oAFDTR2 As o77AFDTR2)
        'grava detalhe
        '-----------------------
        Dim oPessoa As New o77Pessoa
        '
        Dim dSet As ADODB.Recordset
        '
        Dim tSQL As String
        '
        tSQL = ""
        '
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "AFDGravaTR2", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "AFDGravaTR2", , ctErr)
        End If

        ' The key is Competencia plus Sequencia. A second call with the same pair does nothing.
        tSQL = "SELECT * FROM CPA_AFD_TR2" & " WHERE Competencia = %" & oAFDTR2.Competencia & " AND Sequencia =%" & oAFDTR2.Sequencia
        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "AFDGravaTR2", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        If dSet.EOF Then
            tSQL = "INSERT INTO CPA_AFD_TR2 "
            tSQL = tSQL & " VALUES ("
            tSQL = tSQL & "%" & oAFDTR2.Competencia & ","
            tSQL = tSQL & "%" & oAFDTR2.Sequencia & ","
            tSQL = tSQL & "@" & oAFDTR2.DataGravacao & ","
            tSQL = tSQL & "$[" & oAFDTR2.HoraGravacao & "],"
            '
            tSQL = tSQL & "%" & oAFDTR2.TipoEmpregador & ","
            tSQL = tSQL & "$[" & oAFDTR2.CNPJCPF & "],"
            tSQL = tSQL & "$[" & oAFDTR2.CEI & "],"
            tSQL = tSQL & "$[" & oAFDTR2.RazaoSocial & "],"
            tSQL = tSQL & "$[" & oAFDTR2.LocalPrestacao & "])"
            '
            With CR77Lib.oSQL
                If .CR_Traduz(tSQL, False) Then
                    mCnx.Execute(.CR_SQLGerado, , -1)
                Else
                    Err.Raise(1019, ctObj & "AFDGravaTR2", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
                End If
            End With
        End If

    End Sub

	''' <summary>
	''' Saves one marking. It does nothing if the date is empty, and rewrites "2400" as "0000" in
	''' the caller's object. If the same Competencia, date, time and PIS already exist and the new
	''' Motivo is empty, the stored row is kept. If Motivo is filled, AFDTExcluiTR2 deletes the old
	''' row before the insert. That delete filters on mCompetencia, not on the object's Competencia.
	''' </summary>
	Public Sub AFDTGravaTR2(ByRef oAFDTTR2 As o77AFDTTR2)
        'grava detalhe
        '-----------------------
        Dim oPessoa As New o77Pessoa
		'
		Dim dSet As ADODB.Recordset
		'
        Dim tSQL As String
        '
        tSQL = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "AFDTGravaTR2", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "AFDTGravaTR2", , ctErr)
        End If
        '
        If oAFDTTR2.DataMarcacao = "" Then
            Exit Sub
        End If
        '
        If oAFDTTR2.HoraMarcacao = "2400" Then
            oAFDTTR2.HoraMarcacao = "0000"
        End If
        '
        tSQL = "SELECT * FROM CPA_AFDT_TR2 " _
        & " WHERE Competencia = %" & oAFDTTR2.Competencia _
        & " AND DataMarcacao = @" & oAFDTTR2.DataMarcacao _
        & " AND HoraMarcacao = $[" & oAFDTTR2.HoraMarcacao _
        & "] AND NroPIS = $[" & oAFDTTR2.NroPIS & "]"
        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                ' On a translation failure the raw SQL is shown to the user before error 1019 is
                ' raised.
                MsgBox6(tSQL, MsgBoxStyle.OkOnly, Nothing)
                Err.Raise(1019, ctObj & "AFDTGravaTR2", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        If Not dSet.EOF Then
            'verifica se tem um motivo
            If oAFDTTR2.Motivo = "" Then
                ' A duplicate with no reason supplied keeps the stored row, so a plain repeat
                ' import does not change existing markings.
                Exit Sub
            End If
            'preenchido, apaga e insere novamente
            Call AFDTExcluiTR2 _
            (oAFDTTR2.DataMarcacao _
            , oAFDTTR2.HoraMarcacao _
            , oAFDTTR2.NroPIS)
            '
        End If
        'insere
        tSQL = "INSERT INTO CPA_AFDT_TR2 "
        ' The INSERT is positional: Competencia, date, time, PIS, device, marking type, employee
        ' sequence, operation type, reason, then the CJEF schedule code.
        tSQL = tSQL & " VALUES ("
        tSQL = tSQL & "%" & oAFDTTR2.Competencia & ","
        tSQL = tSQL & "@" & oAFDTTR2.DataMarcacao & ","
        tSQL = tSQL & "$[" & oAFDTTR2.HoraMarcacao & "],"
        tSQL = tSQL & "$[" & oAFDTTR2.NroPIS & "],"
        tSQL = tSQL & "$[" & oAFDTTR2.NroFabREP & "],"
        tSQL = tSQL & "$[" & oAFDTTR2.TipoMarcacao & "],"
        tSQL = tSQL & "%" & oAFDTTR2.NroSeqEmpregado & ","
        tSQL = tSQL & "$[" & oAFDTTR2.TipoOperacao & "],"
        tSQL = tSQL & "$[" & oAFDTTR2.Motivo & "],"
        tSQL = tSQL & "%" & oAFDTTR2.CodHorCJEF & ")"
        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, , -1)
            Else
                MsgBox6(tSQL, MsgBoxStyle.OkOnly, Nothing)
                Err.Raise(1019, ctObj & "AFDTGravaTR2", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
    End Sub

    ''' <summary>
    ''' Sets Motivo on every marking of the PIS on that date in mCompetencia, whatever its time.
    ''' Errors from this method report AFDTGravaTR2 as their source.
    ''' </summary>
    Public Sub AFDTAlteraMotivoTR2(pNroPis As String, pData As String, pMotivo As String)
        'grava detalhe
        '-----------------------
        Dim oPessoa As New o77Pessoa
        '
        Dim tSQL As String
        '
        tSQL = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "AFDTGravaTR2", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "AFDTGravaTR2", , ctErr)
        End If

        If mCompetencia = 0 Then
            Err.Raise(535, ctObj & "AFDTGravaTR2", , ctErr)
            Exit Sub
        End If

        tSQL = "UPDATE CPA_AFDT_TR2"
        tSQL = tSQL & " SET Motivo = $[" & pMotivo & "]"
        tSQL = tSQL & " WHERE Competencia = %" & mCompetencia
        tSQL = tSQL & " AND DataMarcacao = @" & pData
        tSQL = tSQL & " AND NroPIS = $[" & pNroPis & "]"
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, , -1)
            Else
                Err.Raise(1019, ctObj & "AFDTGravaTR2", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Changes the marking type and the employee sequence of one marking, identified by
    ''' mCompetencia, date, time and PIS.
    ''' </summary>
    Public Sub AFDTAlteraMarcacaoTR2(pNroPis As String, pData As String, pHora As String, pES As String, pSeq As Short)
        'grava detalhe
        '-----------------------
        Dim oPessoa As New o77Pessoa
        '
        Dim tSQL As String
        '
        tSQL = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "AFDTAlteraMarcacaoTR2", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "AFDTAlteraMarcacaoTR2", , ctErr)
        End If

        If mCompetencia = 0 Then
            Err.Raise(535, ctObj & "AFDTAlteraMarcacaoTR2", , ctErr)
            Exit Sub
        End If

        tSQL = "UPDATE CPA_AFDT_TR2"
        tSQL = tSQL & " SET TipoMarcacao = $[" & pES & "]"
        tSQL = tSQL & ", NroSeqEmpregado = %" & pSeq
        tSQL = tSQL & " WHERE Competencia = %" & mCompetencia
        tSQL = tSQL & " AND DataMarcacao = @" & pData
        tSQL = tSQL & " AND HoraMarcacao = $[" & pHora
        tSQL = tSQL & "] AND NroPIS = $[" & pNroPis & "]"
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, , -1)
            Else
                Err.Raise(1019, ctObj & "AFDTAlteraMarcacaoTR2", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Deletes the CPA_AFDT_TR2 rows of mCompetencia in a date range. An empty PIS clears every
    ''' person in the range. A nonzero pWeb keeps rows whose Motivo equals "WEB".
    ''' </summary>
    Public Sub AFDTLimpaTR2(pDataInicio As String, pDataFinal As String, pPIS As String, Optional ByRef pWeb As Short = 0)
        'limpa tr2 de acordo com o pis informado ou não
        '-----------------------
        '
        Dim tSQL As String
        '
        tSQL = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "AFDTLimpaTR2", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "AFDTLimpaTR2", , ctErr)
        End If
        '
        If mCompetencia = 0 Then
            Err.Raise(535, ctObj & "AFDTLimpaTR2", , ctErr)
            Exit Sub
        End If
        '
        tSQL = "DELETE FROM CPA_AFDT_TR2 WHERE Competencia = %" & mCompetencia
        tSQL = tSQL & " AND DataMarcacao >= @" & pDataInicio
        tSQL = tSQL & " AND DataMarcacao <= @" & pDataFinal
        ' Without a PIS the DELETE covers every person in the range.
        If pPIS <> "" Then
            tSQL = tSQL & " AND NroPIS = $[" & pPIS & "]"
        End If
        If pWeb <> 0 Then
            tSQL = tSQL & " AND Motivo <> $[WEB]"
        End If
        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, , -1)
            Else
                Err.Raise(1019, ctObj & "AFDTLimpaTR2", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Deletes one marking, identified by mCompetencia, date, time and PIS. AFDTGravaTR2 calls it
    ''' before reinserting a marking with a reason.
    ''' </summary>
    Public Sub AFDTExcluiTR2(pData As String, pHora As String, pNroPis As String)
        'exclui marcação
        '--------------
        Dim tSQL As String
        '
        tSQL = ""
        '
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "AFDTExcluiTR2", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "AFDTExcluiTR2", , ctErr)
        End If
        '
        If mCompetencia = 0 Then
            Err.Raise(535, ctObj & "AFDTExcluiTR2", , ctErr)
            Exit Sub
        End If
        '
        tSQL = "DELETE FROM CPA_AFDT_TR2 WHERE Competencia = %" & mCompetencia
        tSQL = tSQL & " AND DataMarcacao = @" & pData
        tSQL = tSQL & " AND HoraMarcacao = $[" & pHora
        tSQL = tSQL & "] AND NroPIS = $[" & pNroPis & "]"
        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, , -1)
            Else
                Err.Raise(1019, ctObj & "AFDTExcluiTR2", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
    End Sub

    ''' <summary>
    ''' Clears the stored file tables for mCompetencia: TR1, TR2 and TR3, then resets the web rows,
    ''' then TR4, TR5 and TR9. Each statement runs on its own with no transaction opened here, so an
    ''' error stops the sequence with the earlier deletes already applied.
    ''' </summary>
    Public Sub AFDLimpaTodo()
        'limpa tabelas do arquivo
        '-----------------------
        Dim tSQL As String
        '
        tSQL = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "AFDTLimpaTodo", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "AFDTLimpaTodo", , ctErr)
        End If
        '
        If mCompetencia = 0 Then
            Err.Raise(535, ctObj & "AFDTLimpaTodo", , ctErr)
            Exit Sub
        End If
        'Limpa TR1
        tSQL = "DELETE FROM CPA_AFD_TR1 WHERE Competencia = %" & mCompetencia

        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, , -1)
            Else
                Err.Raise(1019, ctObj & "AFDTLimpaTodo", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        'Limpa TR2
        tSQL = "DELETE FROM CPA_AFD_TR2 WHERE Competencia = %" & mCompetencia

        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, , -1)
            Else
                Err.Raise(1019, ctObj & "AFDTLimpaTodo", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        'Limpa TR3
        tSQL = "DELETE FROM CPA_AFD_TR3 WHERE Competencia = %" & mCompetencia

        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, , -1)
            Else
                Err.Raise(1019, ctObj & "AFDTLimpaTodo", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        'Atualiza situacao de possivel TR3 WEB
        tSQL = "UPDATE WEB_CPA_AFD_TR3 SET SITUACAO = 0 WHERE Competencia = %" & mCompetencia

        ' After the imported copies in CPA_AFD_TR3 are deleted, every web row of the Competencia
        ' gets Situacao 0.
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, , -1)
            Else
                Err.Raise(1019, ctObj & "AFDTLimpaTodo", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        'Limpa TR4
        tSQL = "DELETE FROM CPA_AFD_TR4 WHERE Competencia = %" & mCompetencia

        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, , -1)
            Else
                Err.Raise(1019, ctObj & "AFDTLimpaTodo", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        'Limpa TR5
        tSQL = "DELETE FROM CPA_AFD_TR5 WHERE Competencia = %" & mCompetencia

        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, , -1)
            Else
                Err.Raise(1019, ctObj & "AFDTLimpaTodo", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        'Limpa TR9
        tSQL = "DELETE FROM CPA_AFD_TR9 WHERE Competencia = %" & mCompetencia

        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, , -1)
            Else
                Err.Raise(1019, ctObj & "AFDTLimpaTodo", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
    End Sub

    ''' <summary>
    ''' Inserts one marking into CPA_AFD_TR3 if none exists for that Competencia, PIS, date and
    ''' time. Existing rows are left as they are. Desconsidera is written as 0 on insert. Unlike the
    ''' other inserts here, this one names its columns, so only those eight are filled.
    ''' </summary>
    Public Sub AFDGravaTR3(ByRef oAFDTR3 As o77AFDTR3)
        'grava registros TR3 do afd
        '-----------------------
        Dim oPessoa As New o77Pessoa
        '
        Dim dSet As ADODB.Recordset
        '
        Dim tSQL As String
        Dim tSQLINS As String
        Dim tSQLVALS As String, aX As Short
        '
        tSQL = ""
        tSQLINS = ""
        tSQLVALS = ""
        '
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "AFDGravaTR3", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "AFDGravaTR3", , ctErr)
        End If

        'busca por empregado+data+hora marcada
        If oAFDTR3.NroFabricaREP = "" Then
            ' An empty device number becomes 17 zeros, both in the row and in the caller's object.
            oAFDTR3.NroFabricaREP = String6(17, "0")
        End If
        tSQL = "SELECT * FROM CPA_AFD_TR3" _
            & " WHERE Competencia = %" & oAFDTR3.Competencia _
            & " AND NroPIS = $[" & oAFDTR3.NroPIS _
            & "]" _
            & " AND DataMarcacao = @" & oAFDTR3.DataMarcacao _
            & " AND HoraMarcacao = $[" & oAFDTR3.HoraMarcacao & "]"
        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "AFDGravaTR3", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        If dSet.EOF Then
            'INSERE
            tSQL = "INSERT INTO CPA_AFD_TR3 (Competencia, NroPIS, DataMarcacao, HoraMarcacao, Desconsidera, NroFabricaREP, PontoWEB, CodPessoa) "
            tSQL = tSQL & " VALUES ("
            tSQL = tSQL & "%" & oAFDTR3.Competencia & ","
            tSQL = tSQL & "$[" & oAFDTR3.NroPIS & "],"
            tSQL = tSQL & "@" & oAFDTR3.DataMarcacao & ","
            tSQL = tSQL & "$[" & oAFDTR3.HoraMarcacao & "],"
            tSQL = tSQL & "%0,"
            tSQL = tSQL & "$[" & oAFDTR3.NroFabricaREP & "],"
            ' PontoWEB is passed through Val(0 & ...), so an empty value is stored as 0.
            tSQL = tSQL & "%" & Val(0 & oAFDTR3.PontoWEB) & ","
            tSQL = tSQL & "%" & oAFDTR3.CodPessoa & ")"
            '
            With CR77Lib.oSQL
                If .CR_Traduz(tSQL, False) Then
                    mCnx.Execute(.CR_SQLGerado, , -1)
                Else
                    Err.Raise(1019, ctObj & "AFDGravaTR3", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
                End If
            End With
        End If


    End Sub

    ''' <summary>
    ''' Deletes CPA_AFD_TR3 rows of one PIS in the object's Competencia that carry the given
    ''' PontoWEB value. With pLimpa True the delete narrows to the object's date and time. With
    ''' False every such row of that PIS in the Competencia is removed.
    ''' </summary>
    Public Sub AFDExcluiTR3Web(ByRef oAFDTR3 As o77AFDTR3, ByRef pLimpa As Boolean)
        'exclui trs do web!
        '-----------------------
        Dim tSQL As String
        Dim dSet As ADODB.Recordset
        '
        tSQL = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "AFDExcluiTR3Web", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "AFDExcluiTR3Web", , ctErr)
        End If

        tSQL = "DELETE FROM CPA_AFD_TR3 " _
        & " WHERE Competencia = %" & oAFDTR3.Competencia _
        & " AND NroPIS = $[" & oAFDTR3.NroPIS & "]" _
        & " AND PontoWEB = %" & oAFDTR3.PontoWEB
        ' pLimpa adds the date and time to the filter, so a single marking is removed instead of
        ' all of them.
        If pLimpa Then
            tSQL = tSQL & " AND DataMarcacao = @" & oAFDTR3.DataMarcacao _
            & " AND HoraMarcacao = $[" & oAFDTR3.HoraMarcacao & "]"
        End If
        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "AFDExcluiTR3Web", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Inserts a TR4 row of before-adjustment and adjusted date and time when none exists for that
    ''' Competencia and Sequencia. Existing rows are not updated.
    ''' </summary>
    Public Sub AFDGravaTR4(ByRef oAFDTR4 As o77AFDTR4)
        'grava detalhe
        '-----------------------
        Dim oPessoa As New o77Pessoa
        '
        Dim dSet As ADODB.Recordset
        '
        Dim tSQL As String
        '
        tSQL = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "AFDGravaTR4", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "AFDGravaTR4", , ctErr)
        End If

        tSQL = "SELECT * FROM CPA_AFD_TR4" & " WHERE Competencia = %" & oAFDTR4.Competencia & " AND Sequencia =%" & oAFDTR4.Sequencia
        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "AFDGravaTR4", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        If dSet.EOF Then
            tSQL = "INSERT INTO CPA_AFD_TR4 "
            tSQL = tSQL & " VALUES ("
            tSQL = tSQL & "%" & oAFDTR4.Competencia & ","
            tSQL = tSQL & "%" & oAFDTR4.Sequencia & ","
            tSQL = tSQL & "@" & oAFDTR4.DataAntesAjuste & ","
            tSQL = tSQL & "$[" & oAFDTR4.HoraAntesAjuste & "],"
            tSQL = tSQL & "@" & oAFDTR4.DataAjustada & ","
            tSQL = tSQL & "$[" & oAFDTR4.HoraAjustada & "])"
            '
            With CR77Lib.oSQL
                If .CR_Traduz(tSQL, False) Then
                    mCnx.Execute(.CR_SQLGerado, , -1)
                Else
                    Err.Raise(1019, ctObj & "AFDGravaTR4", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' Inserts a TR5 row when none exists for that Competencia and Sequencia, with the operation,
    ''' PIS and employee name. Existing rows are not updated.
    ''' </summary>
    Public Sub AFDGravaTR5(ByRef oAFDTR5 As o77AFDTR5)
        'grava detalhe
        '-----------------------
        Dim oPessoa As New o77Pessoa
        '
        Dim dSet As ADODB.Recordset
        '
        Dim tSQL As String
        '
        tSQL = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "AFDGravaTR5", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "AFDGravaTR5", , ctErr)
        End If

        tSQL = "SELECT * FROM CPA_AFD_TR5" & " WHERE Competencia = %" & oAFDTR5.Competencia & " AND Sequencia =%" & oAFDTR5.Sequencia
        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "AFDGravaTR5", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        If dSet.EOF Then
            tSQL = "INSERT INTO CPA_AFD_TR5 "
            tSQL = tSQL & " VALUES ("
            tSQL = tSQL & "%" & oAFDTR5.Competencia & ","
            tSQL = tSQL & "%" & oAFDTR5.Sequencia & ","
            tSQL = tSQL & "@" & oAFDTR5.DataGravacao & ","
            tSQL = tSQL & "$[" & oAFDTR5.HoraGravacao & "],"
            tSQL = tSQL & "$[" & oAFDTR5.TipoOperacao & "],"
            tSQL = tSQL & "$[" & oAFDTR5.NroPIS & "],"
            '
            tSQL = tSQL & "$[" & oAFDTR5.NomeEmpregado & "])"
            '
            With CR77Lib.oSQL
                If .CR_Traduz(tSQL, False) Then
                    mCnx.Execute(.CR_SQLGerado, , -1)
                Else
                    Err.Raise(1019, ctObj & "AFDGravaTR5", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
                End If
            End With
        End If

    End Sub

	''' <summary>
	''' Inserts a TR9 row of record counts for TR2 to TR5 when none exists for that Competencia and
	''' Sequencia. Existing rows are not updated.
	''' </summary>
	Public Sub AFDGravaTR9(ByRef oAFDTR9 As o77AFDTR9)
		'grava detalhe
		'-----------------------
		Dim oPessoa As New o77Pessoa
		'
		Dim dSet As ADODB.Recordset
		'
        Dim tSQL As String
        '
        tSQL = ""

		If mCnx Is Nothing Then
			Err.Raise(1002, ctObj & "AFDGravaTR9", , ctErr)
		End If
		'
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
			Err.Raise(1020, ctObj & "AFDGravaTR9", , ctErr)
		End If
		
		tSQL = "SELECT * FROM CPA_AFD_TR9" & " WHERE Competencia = %" & oAFDTR9.Competencia & " AND Sequencia =%" & oAFDTR9.Sequencia
		'
		With CR77Lib.oSQL
			If .CR_Traduz(tSQL, False) Then
				dSet = mCnx.Execute(.CR_SQLGerado)
			Else
				Err.Raise(1019, ctObj & "AFDGravaTR9", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
			End If
		End With
		'
		If dSet.EOF Then
			tSQL = "INSERT INTO CPA_AFD_TR9 "
			tSQL = tSQL & " VALUES ("
			tSQL = tSQL & "%" & oAFDTR9.Competencia & ","
			tSQL = tSQL & "%" & oAFDTR9.Sequencia & ","
			tSQL = tSQL & "%" & oAFDTR9.QuantosTR2 & ","
			tSQL = tSQL & "%" & oAFDTR9.QuantosTR3 & ","
			tSQL = tSQL & "%" & oAFDTR9.QuantosTR4 & ","
			tSQL = tSQL & "%" & oAFDTR9.QuantosTR5 & ")"
			'
			With CR77Lib.oSQL
				If .CR_Traduz(tSQL, False) Then
					mCnx.Execute(.CR_SQLGerado, , -1)
				Else
					Err.Raise(1019, ctObj & "AFDGravaTR9", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
				End If
			End With
		End If

	End Sub

    ''' <summary>
    ''' Returns a new o77AFDTR1. It is filled from the CPA_AFD_TR1 row of mCompetencia when one
    ''' exists, and otherwise returned with its defaults.
    ''' </summary>
    Public Function BuscaAFDTR1() As o77AFDTR1
        'cabecalho
        '--------------------
        Dim dSet As ADODB.Recordset
        '
        Dim aX As String
        Dim tSQL As String
        Dim tErroNumer As Integer
        Dim tErroDescri As String
        '
        BuscaAFDTR1 = New o77AFDTR1
        tSQL = ""
        '
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "BuscaAFDTR1", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "BuscaAFDTR1", , ctErr)
        End If

        Err.Clear()
        '
        'monta sql
        '
        tSQL = "SELECT * FROM CPA_AFD_TR1 WHERE Competencia =%" & mCompetencia
        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "BuscaAFDTR1", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        If dSet.EOF = False Then
            With BuscaAFDTR1
                .Competencia = mCompetencia
                ' Prefixing 0 turns Null into "0". The string is then converted to the numeric
                ' property implicitly under Option Strict Off, so "2" arrives as "02", which
                ' becomes 2.
                .TipoEmpregador = 0 & dSet.Fields("TipoEmpregador").Value
                .CNPJCPF = "" & dSet.Fields("NroCadRF").Value
                .CEI = "" & dSet.Fields("NroCEI").Value
                .RazaoSocial = "" & dSet.Fields("RazaoSocial").Value
                .NroFabREP = "" & dSet.Fields("NroFabricaREP").Value
                ' DataInicial and DataGeracao are reformatted to dd/mm/yyyy. DataFinal is copied
                ' as returned.
                .DataInicial = Format6("" & dSet.Fields("DataInicial").Value, "dd/mm/yyyy", 0, 0)
                .DataFinal = "" & dSet.Fields("DataFinal").Value
                .DataGeracao = Format6("" & dSet.Fields("DataGeracao").Value, "dd/mm/yyyy", 0, 0)
                .HoraGeracao = "" & dSet.Fields("HoraGeracao").Value
                .Sequencia = 0 & dSet.Fields("Sequencia").Value
                '
            End With
            DoEvents6()
        End If
        dSet.Close()
        dSet = Nothing

    End Function

    ''' <summary>
    ''' Returns a new o77AFDTR9 whose QuantosTR3 is the sum of QuantRegTipo3 over every TR9 row of
    ''' mCompetencia. When no rows exist, SUM gives Null and Val("0") makes the result 0.
    ''' </summary>
    Public Function BuscaAFDTR9() As o77AFDTR9
        Dim dSet As ADODB.Recordset
        '
        Dim aX As String
        Dim tSQL As String
        Dim tErroNumer As Integer
        Dim tErroDescri As String
        '
        BuscaAFDTR9 = New o77AFDTR9
        tSQL = ""
        '
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "BuscaAFDTR9", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "BuscaAFDTR9", , ctErr)
        End If

        Err.Clear()
        '
        'monta sql
        '
        tSQL = "SELECT SUM(QuantRegTipo3) AS Q FROM CPA_AFD_TR9 WHERE Competencia =%" & mCompetencia
        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "BuscaAFDTR9", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        If dSet.EOF = False Then
            With BuscaAFDTR9
                .Competencia = mCompetencia
                ' Only Competencia and QuantosTR3 are filled. The other counts keep their
                ' defaults.
                .QuantosTR3 = Val(0 & dSet.Fields("Q").Value)
                '
            End With
            DoEvents6()
        End If
        dSet.Close()
        dSet = Nothing
    End Function

    ''' <summary>
    ''' Returns the markings of one PIS on one date in mCompetencia, ordered by time. An empty pHora
    ''' returns the whole day. When nothing matches the result is Nothing, not an empty collection.
    ''' </summary>
    Public Function AFDTBuscaTR2(pNroPis As String, pData As String, pHora As String) As Collection
        Dim aCol As New Collection
        Dim AFDTTR2 As o77AFDTTR2
        '
        Dim dSet As ADODB.Recordset
        Dim aX As String
        Dim tSQL As String
        '
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "AFDTBuscaTR2", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "AFDTBuscaTR2", , ctErr)
        End If
        '
        If mCompetencia = 0 Then
            Err.Raise(535, ctObj & "AFDTBuscaTR2", , ctErr)
            Exit Function
        End If
        '
        Err.Clear()
        '
        'monta sql
        aCol = Nothing
        '
        tSQL = "SELECT * FROM CPA_AFDT_TR2"
        tSQL = tSQL & " WHERE Competencia = %" & mCompetencia
        tSQL = tSQL & " AND DataMarcacao = @" & pData
        If pHora <> "" Then
            tSQL = tSQL & " AND HoraMarcacao = $[" & pHora & "]"
        End If
        tSQL = tSQL & " AND NroPIS = $[" & pNroPis & "]"
        tSQL = tSQL & " ORDER BY HoraMarcacao"
        '

        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "AFDTBuscaTR2", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        Do While dSet.EOF = False
            AFDTTR2 = New o77AFDTTR2
            With AFDTTR2
                .Competencia = mCompetencia
                ' NroPIS is taken from the parameter rather than from the row.
                .NroPIS = pNroPis
                .DataMarcacao = Format6("" & dSet.Fields("DataMarcacao").Value, "dd/mm/yyyy", 0, 0)
                .HoraMarcacao = "" & dSet.Fields("HoraMarcacao").Value
                .NroFabREP = "" & dSet.Fields("NroFabREP").Value
                .NroSeqEmpregado = dSet.Fields("NroSeqEmpregado").Value
                .TipoMarcacao = "" & dSet.Fields("TipoMarcacao").Value
                .TipoOperacao = "" & dSet.Fields("TipoOperacao").Value
                .Motivo = "" & dSet.Fields("Motivo").Value
                '
            End With
            ' The collection is created lazily on the first row, which is why an empty result
            ' stays Nothing.
            If aCol Is Nothing Then
                aCol = New Collection
            End If
            aCol.Add(AFDTTR2)
            dSet.MoveNext()
            DoEvents6()
        Loop
        '
        dSet.Close()
        dSet = Nothing
        AFDTBuscaTR2 = aCol


    End Function

    ''' <summary>
    ''' Returns the registered reasons. A positive code returns just that reason, and zero or a
    ''' negative code returns all of them ordered by code. When no row is found the result is
    ''' Nothing.
    ''' </summary>
    Public Function AFDTMotivos(pCodigo As Short) As Collection
        'retorna os motivos caastradoss
        '------------------------------
        Dim AFDTMotivo As o77AFDTMotivo
        '
        Dim dSet As ADODB.Recordset
        Dim aX As String
        Dim tSQL As String
        '
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "AFDTMotivos", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "AFDTMotivos", , ctErr)
        End If
        '
        Err.Clear()
        '
        'monta sql
        '
        tSQL = "SELECT *" & _
               " FROM CPA_AFDT_MOTIVO"
        ' A code filter skips the ORDER BY because at most the rows of that code are returned.
        If pCodigo > 0 Then
            tSQL = tSQL & " WHERE Codigo = %" & pCodigo
        Else
            tSQL = tSQL & " ORDER BY  Codigo"
        End If

        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "AFDTMotivos", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        If dSet.EOF = False Then
            AFDTMotivos = New Collection
            Do While dSet.EOF = False
                AFDTMotivo = New o77AFDTMotivo
                With AFDTMotivo
                    .Codigo = dSet.Fields("Codigo").Value
                    .Descricao = "" & dSet.Fields("Descricao").Value
                    '
                End With
                AFDTMotivos.Add(AFDTMotivo)
                dSet.MoveNext()
                DoEvents6()
            Loop
        Else
            AFDTMotivos = Nothing
        End If
        '
        dSet.Close()
        dSet = Nothing
        '

    End Function

    ''' <summary>
    ''' Saves a reason by code. The description of an existing code is updated, and a new code is
    ''' inserted.
    ''' </summary>
    Public Sub AFDTGravaMotivo(ByRef pMotivo As o77AFDTMotivo)
        'grava detalhe
        '-----------------------
        Dim dSet As ADODB.Recordset
        '
        Dim tSQL As String
        '
        tSQL = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "AFDTGravaMotivo", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "AFDTGravaMotivo", , ctErr)
        End If

        tSQL = "SELECT * FROM CPA_AFDT_MOTIVO" & " WHERE Codigo = %" & pMotivo.Codigo
        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "AFDTGravaMotivo", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        If dSet.EOF Then
            tSQL = "INSERT INTO CPA_AFDT_MOTIVO "
            tSQL = tSQL & " VALUES ("
            tSQL = tSQL & "%" & pMotivo.Codigo & ","
            tSQL = tSQL & "$[" & pMotivo.Descricao & "])"
        Else
            tSQL = "UPDATE CPA_AFDT_MOTIVO"
            tSQL = tSQL & " SET Descricao= $[" & pMotivo.Descricao & "]"
            tSQL = tSQL & " WHERE Codigo = %" & pMotivo.Codigo
        End If
        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, , -1)
            Else
                Err.Raise(1019, ctObj & "AFDTGravaMotivo", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        dSet = Nothing

    End Sub


    ''' <summary>
    ''' Deletes the reason with the given code. A code that does not exist deletes nothing and
    ''' raises no error.
    ''' </summary>
    Public Sub AFDTRemoveMotivo(pCodigo As Short)
        'exclui motivo
        '--------------
        Dim tSQL As String
        '
        tSQL = ""
        '
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "AFDTRemoveMotivo", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "AFDTRemoveMotivo", , ctErr)
        End If
        '
        tSQL = "DELETE FROM CPA_AFDT_MOTIVO WHERE Codigo = %" & pCodigo
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, , -1)
            Else
                Err.Raise(1019, ctObj & "AFDTRemoveMotivo", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
    End Sub

    ''' <summary>
    ''' Returns the highest reason code plus one. An empty table gives a Null MAX and the result 1,
    ''' and with a highest code of 7 the result is 8. -1 remains only if the query returns no row at
    ''' all.
    ''' </summary>
    Public Function AFDTProximoMotivo() As Short
        'proximo codigo de motivo
        '--------------
        Dim tSQL As String
        '
        tSQL = ""
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "AFDTProximoMotivo", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "AFDTProximoMotivo", , ctErr)
        End If
        '
        AFDTProximoMotivo = -1
        tSQL = "SELECT MAX(Codigo) as M FROM CPA_AFDT_MOTIVO"
        Dim dSet As ADODB.Recordset
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "AFDTProximoMotivo", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        If dSet.EOF = False Then
            If IsNull6(dSet.Fields("m").Value) Then
                AFDTProximoMotivo = 1
            Else
                AFDTProximoMotivo = dSet.Fields("m").Value + 1
            End If
        End If
        dSet = Nothing

    End Function

    ''' <summary>
    ''' Trims the text and makes it at least four characters. Empty text becomes "0000", and shorter
    ''' text gets zeros added on the right, so "12" becomes "1200" and "5" becomes "5000". Text of
    ''' four or more characters is returned trimmed but unchanged.
    ''' </summary>
    Private Function fTestaValor(pArg As String) As String
        Dim tRetorno As String
        tRetorno = Trim(pArg)
        If tRetorno = "" Then
            tRetorno = "0000"
        End If
        If Len6(tRetorno) < 4 Then
            tRetorno = tRetorno & String6(4 - Len6(tRetorno), "0")
        End If
        '
        fTestaValor = tRetorno
        '
    End Function

    ''' <summary>
    ''' Rebuilds CPA_ACJEF_TR2 for the current month. It sets mCompetencia, deletes that month's
    ''' rows, then reads every distinct schedule that has at least one nonzero turn time. One row is
    ''' inserted per CodigoCJEF. Since later duplicates fail the existence check, the first row for
    ''' each code in the sort order is the one kept.
    ''' </summary>
    Private Sub sACJEFGeraTR2()
        'prepara CPA_ACJEF_TR2
        Dim oCadHorario As New o77CadHorario

        Dim tSQL As String
        Dim dSet2 As ADODB.Recordset
        Dim dSet As ADODB.Recordset
        '
        tSQL = ""
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "sACJEFGeraTR2", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "sACJEFGeraTR2", , ctErr)
        End If
        '
        mCompetencia = CInt(Year(Today()) & Format6(Month(Today()), "00", 0, 0))
        'apaga 
        tSQL = "DELETE FROM CPA_ACJEF_TR2 WHERE Competencia =%" & mCompetencia
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, , -1)
            Else
                Err.Raise(1019, ctObj & "sACJEFGeraTR2", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With

        '
        tSQL = "select distinct c.CodHorario,c.CodigoCJEF,j.Turno1Inicio,j.Turno1Fim,j.Turno2Inicio,j.Turno2Fim"
        tSQL = tSQL & " from  CPA_HORARIO c, CPA_HORARIO_JORNADA j"
        tSQL = tSQL & " Where c.CodEmpHorario = j.CodEmpHorario"
        tSQL = tSQL & " and c.CodHorario=j.CodHorario"
        tSQL = tSQL & " and (j.Turno1Inicio>0 or j.Turno1Fim>0 or j.Turno2Inicio>0 or j.Turno2Fim>0)"
        ' The sort decides which turn times win for a code that appears several times: the lowest
        ' Turno1Inicio and Turno1Fim first, then the highest Turno2Inicio.
        tSQL = tSQL & " order by c.CodigoCJEF,j.Turno1Inicio,j.Turno1Fim,j.Turno2Inicio desc ,j.Turno2Fim"
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, True) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "sACJEFGeraTR2", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        While dSet.EOF = False
            tSQL = "Select * from CPA_ACJEF_TR2 where Competencia =%" & mCompetencia
            ' The existence check compares the table's CodHorario with the CodigoCJEF value, and
            ' the insert below stores CodigoCJEF in that second column.
            tSQL = tSQL & " and CodHorario=$[" & dSet.Fields("CodigoCJEF").Value & "]"
            With CR77Lib.oSQL
                If .CR_Traduz(tSQL, False) Then
                    dSet2 = mCnx.Execute(.CR_SQLGerado)
                Else
                    Err.Raise(1019, ctObj & "sACJEFGeraTR2", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
                End If
            End With
            If dSet2.EOF Then
                tSQL = "INSERT INTO CPA_ACJEF_TR2 VALUES("
                tSQL = tSQL & "%" & mCompetencia
                tSQL = tSQL & ",%" & dSet.Fields("CodigoCJEF").Value
                ' The integer turn times are converted to hour text by ConvInt2Hora before they
                ' are stored.
                tSQL = tSQL & ",$[" & oCadHorario.ConvInt2Hora(dSet.Fields("Turno1Inicio").Value, "")
                tSQL = tSQL & "],$[" & oCadHorario.ConvInt2Hora(dSet.Fields("Turno1Fim").Value, "")
                tSQL = tSQL & "],$[" & oCadHorario.ConvInt2Hora(dSet.Fields("Turno2Inicio").Value, "")
                tSQL = tSQL & "],$[" & oCadHorario.ConvInt2Hora(dSet.Fields("Turno2Fim").Value, "") & "])"
                With CR77Lib.oSQL
                    If .CR_Traduz(tSQL, False) Then
                        mCnx.Execute(.CR_SQLGerado, , -1)
                    Else
                        Err.Raise(1019, ctObj & "sACJEFGeraTR2", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
                    End If
                End With
            End If
            dSet.MoveNext()
            DoEvents6()
        End While
        dSet.Close()
        dSet = Nothing

    End Sub

    ''' <summary>
    ''' Rebuilds CPA_ACJEF_TR3 for the months of DataInicio..DataFim. It deletes those months, then
    ''' walks the ponto images of people in the mCodEmpresa company and the given branch, ordered by
    ''' person and Indice. For each image it reads the occurrences with the same person, Competencia
    ''' and Indice, and folds them into one o77ACJEFTR3. That row is saved through ACJEFGravaTR3
    ''' only when at least one occurrence exists.
    ''' </summary>
    Private Sub sACJEFGeraTR3(pFilial As Short)
        'prepara CPA_ACJEF_TR3
        Dim oCadHorario As New o77CadHorario
        Dim oTR3 As New o77ACJEFTR3
        '
        Dim tSQL As String
        Dim dSet As ADODB.Recordset
        Dim dSetAC As ADODB.Recordset
        Dim aX As Short
        Dim aConta As Integer
        Dim aPasso As Single
        Dim aContaProgresso As Object
        Dim aComponente As String
        '
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "sACJEFGeraTR3", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "sACJEFGeraTR3", , ctErr)
        End If
        '
        'apaga 
        tSQL = "DELETE FROM CPA_ACJEF_TR3 WHERE Competencia >=%" & Format6(DataInicio, "YYYYMM", 0, 0) & " and Competencia <=% " & Format6(DataFim, "YYYYMM", 0, 0)
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, , -1)
            Else
                Err.Raise(1019, ctObj & "sACJEFGeraTR3", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        tSQL = "SELECT COUNT(I.CodPessoa) as total "
        tSQL = tSQL & " FROM CPA_IMAGEM_PONTO I, CPA_HORARIO H, PESSOA_FISICA P,EMPRESA_DESCRITOR ED, MATRICULA_EXTERNA M"
        tSQL = tSQL & " WHERE I.CodHorario = H.CodHorario"
        tSQL = tSQL & " AND H.CodEmpHorario= ED.dcrCodEmpHorar"
        tSQL = tSQL & " AND I.CodPessoa=P.pfiCodPessoa"
        tSQL = tSQL & " AND I.CodPessoa=M.mteCodPessoa"
        tSQL = tSQL & " AND ED.dcrCodEmpresa=$[" & mCodEmpresa & "]"
        tSQL = tSQL & " AND M.mteNroFilial=%" & pFilial
        tSQL = tSQL & " AND (I.DataMarcada >=@" & DataInicio
        tSQL = tSQL & " AND I.DataMarcada <=@" & DataFim & ")"
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "sACJEFGeraTR3", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        aConta = 0
        ' aPasso keeps its default of 0 when there are no images. With 200 images each step adds
        ' 0.5.
        If Val(dSet.Fields("Total").Value) > 0 Then
            aPasso = 100 / dSet.Fields("Total").Value
        End If
        tSQL = "SELECT I.*, H.CodigoCJEF,P.pfiPISNumeroDigito "
        tSQL = tSQL & " FROM CPA_IMAGEM_PONTO I, CPA_HORARIO H, PESSOA_FISICA P,EMPRESA_DESCRITOR ED, MATRICULA_EXTERNA M"
        tSQL = tSQL & " WHERE I.CodHorario = H.CodHorario"
        tSQL = tSQL & " AND H.CodEmpHorario= ED.dcrCodEmpHorar"
        tSQL = tSQL & " AND I.CodPessoa=P.pfiCodPessoa"
        tSQL = tSQL & " AND I.CodPessoa=M.mteCodPessoa"
        tSQL = tSQL & " AND ED.dcrCodEmpresa=$[" & mCodEmpresa & "]"
        tSQL = tSQL & " AND M.mteNroFilial=%" & pFilial
        tSQL = tSQL & " AND (I.DataMarcada >=@" & DataInicio
        tSQL = tSQL & " AND I.DataMarcada <=@" & DataFim & ")"
        tSQL = tSQL & " ORDER BY I.CodPessoa,I.Indice"
        With CR77Lib.oSQL
            If .CR_Traduz(tSQL, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "sACJEFGeraTR3", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        Do While dSet.EOF = False
            tSQL = "SELECT O.*"
            tSQL = tSQL & " FROM CPA_OCORRENCIA_PONTO O"
            tSQL = tSQL & " WHERE O.CodPessoa = %" & dSet.Fields("CodPessoa").Value
            ' The Competencia and Indice come from the image row, so each occurrence lookup
            ' matches one image only.
            tSQL = tSQL & " AND O.Competencia=%" & dSet.Fields("Competencia").Value
            'cuidado com indice em diferentes mudancas de jornada NO MES
            tSQL = tSQL & " AND O.Indice = %" & dSet.Fields("Indice").Value
            tSQL = tSQL & " ORDER BY O.Indice, O.CodOcorrencia"
            With CR77Lib.oSQL
                If .CR_Traduz(tSQL, False) Then
                    dSetAC = mCnx.Execute(.CR_SQLGerado)
                Else
                    Err.Raise(1019, ctObj & "sACJEFGeraTR3", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
                End If
            End With
            ' The absence accumulator and the row object are reset for every image, so values
            ' never carry over between days.
            aX = 0
            oTR3 = New o77ACJEFTR3
            '
            If Not dSetAC.EOF Then
                'APENAS LINHA
                Do While dSetAC.EOF = False
                    ' The identifying fields are reassigned on each occurrence with the same
                    ' values from the image row. They are filled once at least one occurrence
                    ' exists.
                    With oTR3
                        .NroPIS = dSet.Fields("pfiPISNumeroDigito").Value
                        .Competencia = dSet.Fields("Competencia").Value
                        .DataInicio = dSet.Fields("DataMarcada").Value
                        .CodHorario = dSet.Fields("CodigoCJEF").Value
                        .HoraInicio = "" & dSet.Fields("T1Entrada").Value
                        '
                        aComponente = oCadHorario.ConvInt2Hora(dSetAC.Fields("ValorOcorrencia").Value, "")
                        ' Codes 4 and 5 set diurnal and nocturnal hours. Codes 3 and 6 add their
                        ' raw values to the absence total. Codes 8 to 11 fill extra-hour slots 1
                        ' to 4 with mode "D", and 12 to 15 fill the same slots with mode "N".
                        ' Because occurrences are ordered by code, code 12 overwrites a slot 1
                        ' filled by code 8. Other codes are ignored.
                        Select Case dSetAC.Fields("CodOcorrencia").Value
                            Case 4
                                .HorasDiurnas = aComponente
                            Case 5
                                .HorasNoturnas = aComponente
                            Case 3, 6
                                ' The raw values are summed before any conversion. Values 30 and
                                ' 15 give 45, which is converted once after the loop.
                                aX = aX + dSetAC.Fields("ValorOcorrencia").Value
                            Case 8
                                .HE1 = aComponente
                                .HE1Perc = 0
                                .HE1Modo = "D"
                            Case 9
                                .HE2 = aComponente
                                .HE2Perc = 0
                                .HE2Modo = "D"
                            Case 10
                                .HE3 = aComponente
                                .HE3Perc = 0
                                .HE3Modo = "D"
                            Case 11
                                .HE4 = aComponente
                                .HE4Perc = 0
                                .HE4Modo = "D"
                            Case 12
                                .HE1 = aComponente
                                .HE1Perc = 0
                                .HE1Modo = "N"
                            Case 13
                                .HE2 = aComponente
                                .HE2Perc = 0
                                .HE2Modo = "N"
                            Case 14
                                .HE3 = aComponente
                                .HE3Perc = 0
                                .HE3Modo = "N"
                            Case 15
                                .HE4 = aComponente
                                .HE4Perc = 0
                                .HE4Modo = "N"
                        End Select
                        ' Every row is saved with a zero balance and the crHorasAMaior
                        ' compensation flag.
                        .SaldoHoras = "0000"
                        .Compensacao = crEnumPtoCompensacao.crHorasAMaior
                    End With
                    dSetAC.MoveNext()
                    DoEvents6()
                Loop
                '
                'grava então
                oTR3.HorasFaltas = oCadHorario.ConvInt2Hora(aX, "")
                ACJEFGravaTR3(oTR3)
            End If
            '
            dSet.MoveNext()
            DoEvents6()
            '
            aConta = aConta + 1
            ' Progress advances once per image, including images that had no occurrences and were
            ' not saved.
            aContaProgresso = CR77Lib.oProgresso.CR_SetProgresso("", aConta * aPasso)
            '
        Loop
        dSet.Close()
        dSet = Nothing

    End Sub

    ''' <summary>
    ''' Sets Situacao on one web marking, identified by the object's Competencia, PIS, date and
    ''' time. Other web rows are left unchanged.
    ''' </summary>
    Public Sub AFDAtualizaTR3Web(ByRef oAFDTR3 As o77AFDTR3)
        'inclui registro na web
        '----------------------
        Dim dSet As ADODB.Recordset
        Dim tSql As String
        '
        tSql = ""
        '
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "AFDAtualizaTR3Web", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "AFDAtualizaTR3Web", , ctErr)
        End If
        '
        tSql = "Update WEB_CPA_AFD_TR3 set situacao = %" & oAFDTR3.Situacao
        tSql = tSql & " where Competencia = %" & oAFDTR3.Competencia
        tSql = tSql & " and NroPIS = $[" & oAFDTR3.NroPIS & "]"
        tSql = tSql & " and DataMarcacao = @" & oAFDTR3.DataMarcacao
        tSql = tSql & " and HoraMarcacao = $[" & oAFDTR3.HoraMarcacao & "]"
        '
        With CR77Lib.oSQL
            If .CR_Traduz(tSql, False) Then
                dSet = mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "AFDAtualizaTR3Web", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With

    End Sub

End Class
