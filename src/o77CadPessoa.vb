''' <summary>
''' Reads and writes person records through one ADODB connection that the caller supplies via
''' BDConexao, with BDClasse setting the database type that the main lookups and saves check first.
''' Most queries are built as strings with embedded markers, passed through oSQL.CR_Traduz, and run
''' from CR_SQLGerado; error 1019 is raised when translation fails. The lookups join CPA_PESSOA with
''' matrícula and person tables, copy the first row into an o77Pessoa, and attach the horário
''' through BuscaHorarioPessoa when a person is found. Salva and SalvaSomenteNovos use BuscaChave to
''' choose between insert and update, and other methods count or list people by filters.
''' </summary>
Friend Class o77CadPessoa
    Implements IDisposable
    '
    ' Atributos
    '
    Private Const ctObj As String = "o77CadCadPessoa:"
    ''' <summary>
    ''' ctObj is prefixed to the method name to form the error source, as in ctObj &amp; "Carrega".
    ''' ctErr goes in the fourth argument of every Err.Raise here, which is the HelpFile position.
    ''' </summary>
    Private Const ctErr As String = "MITADEX"

    Private mCodErro As Int32
    Private mDescErro As String
    Private mTipoErro As Int16

    ''' <summary>
    ''' Caller's connection, used by every query in the class. Nothing here opens or closes it.
    ''' While it is Nothing, the guarded methods raise 1002 before building any SQL.
    ''' </summary>
    Private mCnx As ADODB.Connection
    ''' <summary>
    ''' Recordset field reused by the six person lookups (Carrega, BuscaPessoa, BuscaImagem,
    ''' BuscaMatricula, BuscaPIS, BuscaCracha). Each one replaces it with its own query result and
    ''' closes it before returning. The other methods use a local recordset instead.
    ''' </summary>
    Private mDset As ADODB.Recordset
    Private mOrdemSet As Int16
    ''' <summary>
    ''' Database type set through BDClasse. New starts it at EBancoSQL.BancoNDefinido, and while it
    ''' keeps that value the guarded methods raise 1020.
    ''' </summary>
    Private mTipoBanco As Int16

    ''' <summary>
    ''' Records a horário change. A Nothing argument returns silently. Otherwise the change is first
    ''' inserted through o77CadHistoricoHorario and then PESSOA_FIS_FUNC.pffCodHorario is updated
    ''' for the person. No transaction wraps the two steps here, so if the update's translation
    ''' raises 1019, the history row is already written.
    ''' </summary>
    Public Sub AlteraHorario(ByRef pHistHorario As o77HistoricoHorario)

        Dim mCadHistHorario As o77CadHistoricoHorario
        Dim mSQL As String = ""
        '
        mCadHistHorario = New o77CadHistoricoHorario
        '
        If pHistHorario Is Nothing Then
            Exit Sub
        End If

        '
        ' Continua controlando o arquivo de histórico
        With mCadHistHorario
            ' The helper gets this class's database type and connection, so its insert runs on the
            ' same connection as the update below.
            .BDClasse = mTipoBanco
            .BDConexao = mCnx
            .Inclui(pHistHorario)
        End With
        '
        ' Atualiza a Pessoa com o horário indicado
        mSQL = "UPDATE PESSOA_FIS_FUNC"
        ' CodHorario goes inside the $[...] marker and CodPessoa after %. These are the marker
        ' forms CR_Traduz rewrites into the final SQL, which is then read back from CR_SQLGerado.
        mSQL = mSQL & " SET pffCodHorario = $[" & pHistHorario.CodHorario
        mSQL = mSQL & "] WHERE pffCodPessoa=%" & pHistHorario.CodPessoa
        With oSQL  'CRSql80.CRSql
            If .CR_Traduz(mSQL, False) Then
                Call mCnx.Execute(.CR_SQLGerado)
            Else
                Call Err.Raise(1019, ctObj & "AlteraHorario", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        mCadHistHorario = Nothing

    End Sub

    ''' <summary>
    ''' Must be set before any query runs. The stored reference ends up as the caller's Value, so
    ''' the connection is shared with the caller rather than owned here.
    ''' </summary>
    Public WriteOnly Property BDConexao() As ADODB.Connection
        Set(ByVal Value As ADODB.Connection)
            mCnx = New ADODB.Connection
            mCnx = Value
        End Set
    End Property

    ''' <summary>
    ''' Must receive a value other than EBancoSQL.BancoNDefinido before the guarded lookups and
    ''' saves will run. AlteraHorario also passes it on to o77CadHistoricoHorario.
    ''' </summary>
    Public WriteOnly Property BDClasse() As Int16
        Set(ByVal Value As Int16)
            mTipoBanco = Value
        End Set
    End Property
    Public WriteOnly Property OrdemSet() As Int16
        Set(ByVal Value As Int16)
            mOrdemSet = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns True when at least one CPA_PESSOA row has the given badge text and False when the
    ''' query returns no rows. Only EOF is tested, so any number of matches gives True. There is no
    ''' connection or database-type check, so BDConexao must already be set.
    ''' </summary>
    Public Function CrachaEmUso(ByVal pNroCracha As String) As Boolean
        Dim mSQL As String
        Dim rs As ADODB.Recordset

        mSQL = "SELECT * FROM CPA_PESSOA"
        mSQL = mSQL & " WHERE Cracha = $[" & pNroCracha & "]"

        '
        '
        With oSQL  'CRSql80.CRSql
            If .CR_Traduz(mSQL, False) Then
                rs = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Call Err.Raise(1019, ctObj & "CrachaEmUso", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        '
        '
        If rs.EOF Then
            CrachaEmUso = False
        Else
            CrachaEmUso = True
        End If

        rs.Close()
        rs = Nothing

    End Function
    ''' <summary>
    ''' Loads one person by CodPessoa from an inner join of CPA_PESSOA, MATRICULA_EXTERNA,
    ''' PESSOA_FISICA and PESSOA_FUNC, so a person missing from any of those tables is not found.
    ''' The result is never Nothing. Unlike BuscaPessoa, it fills CodEscala and Geolocalizacao but
    ''' not Matricula, NroFilial, or the sindicato and tipo fields.
    ''' </summary>
    Public Function Carrega(ByVal pCodPessoa As Int32) As o77Pessoa

        Dim mSQL As String = ""
        Dim mPessoa As o77Pessoa
        Dim mHorario As o77HorarioPessoa
        '
        ' Verificações básicas
        If mCnx Is Nothing Then
            Call Err.Raise(1002, ctObj & "Carrega", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Call Err.Raise(1020, ctObj & "Carrega", , ctErr)
        End If
        '
        Err.Clear()
        '
        ' Busca os dados da Pessoa
        mDset = Nothing
        mDset = New ADODB.Recordset
        mPessoa = New o77Pessoa
        ' Preset to 0 so that an empty result leaves the sentinel value that the horário step
        ' below and the caller both test.
        mPessoa.CodPessoa = 0
        mSQL = "SELECT P.*,mteNomeExtenso,pfiPISNumeroDigito,pfuCodLotacao "
        mSQL = mSQL & " FROM CPA_PESSOA P, MATRICULA_EXTERNA,PESSOA_FISICA,PESSOA_FUNC"
        mSQL = mSQL & " WHERE P.CodPessoa=mteCodPessoa"
        mSQL = mSQL & " AND P.CodPessoa=pfiCodPessoa"
        mSQL = mSQL & " AND P.CodPessoa=pfuCodPessoa"
        mSQL = mSQL & " AND P.CodPessoa = %" & pCodPessoa
        '
        '
        With oSQL  'CRSql80.CRSql
            If .CR_Traduz(mSQL, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Call Err.Raise(1019, ctObj & "Carrega", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        '
        '
        If mDset.EOF Then
        Else
            With mPessoa
                ' Numeric fields are read as "0" & Value and text fields as "" & Value, and VB
                ' concatenation treats DBNull as an empty string. So VIP 1 gives "01", stored as
                ' 1, while NULL gives "0", stored as 0, or "" for text.
                .CodPessoa = 0 & mDset("CodPessoa").Value
                .Nome = "" & mDset("mteNomeExtenso").Value
                .Cracha = "" & mDset("Cracha").Value
                .VIP = 0 & mDset("VIP").Value
                .TipoMarcacao = 0 & mDset("TipoMarcacao").Value
                .MarcaIntervalo = 0 & mDset("MarcaIntervalo").Value
                .TipoHorario = 0 & mDset("TipoHorario").Value
                .NroPIS = "" & mDset("pfiPISNumeroDigito").Value
                .CodLotacao = "" & mDset("pfuCodLotacao").Value
                .CodEscala = "" & mDset("CodEscala").Value
                .Geolocalizacao = 0 & mDset("Geolocalizacao").Value
            End With
        End If
        mDset.Close()
        '
        ' Se achou a Pessoa, carrega os dados do horário
        If mPessoa.CodPessoa <> 0 Then
            mPessoa.Horario = BuscaHorarioPessoa(pCodPessoa)
        End If
        Carrega = mPessoa
        '
        mDset = Nothing

    End Function
    ''' <summary>
    ''' Returns the row count of CPA_PESSOA, so 0 means the table is empty and any positive number
    ''' means it is not. The EOF branch returns 0 if the count query yields no row.
    ''' </summary>
    Public Function IsVazio() As Int32

        Dim mSQL As String = ""
        Dim rs As ADODB.Recordset

        '
        ' Verificações básicas
        If mCnx Is Nothing Then
            Call Err.Raise(1002, ctObj & "IsVazio", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Call Err.Raise(1020, ctObj & "IsVazio", , ctErr)
        End If
        '
        '
        mSQL = "SELECT count(CodPessoa) as Numero FROM CPA_PESSOA"
        '
        '
        With oSQL  'CRSql80.CRSql
            If .CR_Traduz(mSQL, False) Then
                rs = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Call Err.Raise(1019, ctObj & "IsVazio", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        '
        '
        If rs.EOF Then
            IsVazio = 0
        Else
            ' The alias Numero is read back as "numero"; ADO field lookup by name ignores case.
            IsVazio = rs("numero").Value
        End If
        rs.Close()
        rs = Nothing

    End Function
    ''' <summary>
    ''' Looks a person up by CodPessoa through a six-table inner join that also requires
    ''' PESSOA_FIS_FUNC and PESSOA_PESS rows. It fills the matrícula, filial, agrupamento, sindicato
    ''' and tipo fields but not CodEscala or Geolocalizacao. On a miss nothing is copied into the
    ''' new o77Pessoa, and the horário step runs only if its CodPessoa is nonzero.
    ''' </summary>
    Public Function BuscaPessoa(ByVal pIUP As Int32) As o77Pessoa

        Dim mSQL As String = ""
        Dim mPessoa As o77Pessoa
        Dim mHorario As o77HorarioPessoa
        '
        ' Verificações básicas
        If mCnx Is Nothing Then
            Call Err.Raise(1002, ctObj & "BuscaPessoa", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Call Err.Raise(1020, ctObj & "BuscaPessoa", , ctErr)
        End If
        '
        Err.Clear()
        '
        ' Busca os dados da Pessoa
        mDset = Nothing
        mDset = New ADODB.Recordset
        mPessoa = New o77Pessoa
        ' ME.* brings mteNroMatrExterno, mteNroFilial and mteCodAgrupMatr, which are read below by
        ' name.
        mSQL = "SELECT P.*,ME.*,pfiPISNumeroDigito,pfuCodLotacao,pffCodSindicato, pesTipoPessoa "
        mSQL = mSQL & " FROM CPA_PESSOA P, MATRICULA_EXTERNA ME,PESSOA_FISICA,PESSOA_FUNC, PESSOA_FIS_FUNC, PESSOA_PESS "
        mSQL = mSQL & " WHERE P.CodPessoa=ME.mteCodPessoa"
        mSQL = mSQL & " AND P.CodPessoa=pfuCodPessoa"
        mSQL = mSQL & " AND P.CodPessoa=pfiCodPessoa"
        mSQL = mSQL & " AND P.CodPessoa=pffCodPessoa"
        mSQL = mSQL & " AND P.CodPessoa=pesCodPessoa"
        mSQL = mSQL & " AND P.CodPessoa = %" & pIUP
        '
        '
        With oSQL  'CRSql80.CRSql
            If .CR_Traduz(mSQL, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Call Err.Raise(1019, ctObj & "BuscaPessoa", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        '
        '
        If mDset.EOF Then
        Else
            With mPessoa
                .CodPessoa = 0 & mDset("CodPessoa").Value
                .Nome = "" & mDset("mteNomeExtenso").Value
                .Cracha = "" & mDset("Cracha").Value
                .Matricula = 0 & mDset("mteNroMatrExterno").Value
                .CodLotacao = "" & mDset("pfuCodLotacao").Value
                .VIP = 0 & mDset("VIP").Value
                .TipoMarcacao = 0 & mDset("TipoMarcacao").Value
                .MarcaIntervalo = 0 & mDset("MarcaIntervalo").Value
                .TipoHorario = 0 & mDset("TipoHorario").Value
                .NroPIS = "" & mDset("pfiPISNumeroDigito").Value
                .NroFilial = 0 & mDset("mteNroFilial").Value
                .CodAgrupMatriculas = "" & mDset("mteCodAgrupMatr").Value
                .CodSindicato = "" & mDset("pffCodSindicato").Value
                .TpPes = "" & mDset("pesTipoPessoa").Value
                '
                If (L_LIB.oRegParam.TipoAbragOcor = L_LIB.enTipoAbragOcor.enLotDP) Then
                    .CodLotDP = CR77Lib.oModObj.CR_fBuscaLotPonto(CR77Lib.oModObj.CR_fGetCodLotPessoa(.CodPessoa))
                End If
            End With
        End If
        mDset.Close()
        mDset = Nothing
        '
        ' Se achou a Pessoa, carrega os dados do horário
        If mPessoa.CodPessoa <> 0 Then
            mPessoa.Horario = BuscaHorarioPessoa(mPessoa.CodPessoa)
        End If
        BuscaPessoa = mPessoa
        '
        If mDset Is Nothing Then
        Else
            mDset.Close()
        End If
        mDset = Nothing
    End Function
    ''' <summary>
    ''' Reads CPA_IMAGEM_PONTO for one person and competência. It returns an o77Pessoa holding only
    ''' CodPessoa, Cracha, the optional CodLotDP and the horário, with no name or matrícula.
    ''' CodPessoa is concatenated into the text, while Competencia is sent as an ADO parameter bound
    ''' to the ? marker.
    ''' </summary>
    Public Function BuscaImagem(ByVal pIUP As Int32, pCompet As String) As o77Pessoa

        Dim mSQL As String = ""
        Dim mPessoa As o77Pessoa
        Dim mHorario As o77HorarioPessoa
        '
        ' Verificações básicas
        If mCnx Is Nothing Then
            Call Err.Raise(1002, ctObj & "BuscaImagem", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Call Err.Raise(1020, ctObj & "BuscaImagem", , ctErr)
        End If
        '
        Err.Clear()
        '
        ' Busca os dados da Pessoa
        mDset = Nothing
        mDset = New ADODB.Recordset
        mPessoa = New o77Pessoa
        mSQL = "SELECT * FROM CPA_IMAGEM_PONTO where CodPessoa=" & pIUP
        mSQL = mSQL & " and Competencia = ?"

        '
        '
        With oSQL  'CRSql80.CRSql
            ' Here CR_Traduz gets True as its second argument. The translated text runs through an
            ' ADODB.Command so the ? can be bound, rather than being passed straight to
            ' Connection.Execute.
            If .CR_Traduz(mSQL, True) Then
                Dim mCmd As New ADODB.Command
                mCmd.ActiveConnection = mCnx
                mCmd.CommandText = .CR_SQLGerado
                ' The size is the string length but at least 1, which keeps it positive for a
                ' varchar parameter: "ABC" gives 3 and an empty string gives 1.
                mCmd.Parameters.Append(mCmd.CreateParameter("Competencia", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(pCompet)), pCompet))
                mDset = mCmd.Execute()
            Else
                Call Err.Raise(1019, ctObj & "BuscaImagem", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        '
        '
        If mDset.EOF Then
        Else
            With mPessoa
                .CodPessoa = 0 & mDset("CodPessoa").Value
                .Cracha = "" & mDset("Cracha").Value
                '
                If (L_LIB.oRegParam.TipoAbragOcor = L_LIB.enTipoAbragOcor.enLotDP) Then
                    .CodLotDP = CR77Lib.oModObj.CR_fBuscaLotPonto(CR77Lib.oModObj.CR_fGetCodLotPessoa(.CodPessoa))
                End If
            End With
        End If
        mDset.Close()
        mDset = Nothing
        '
        ' Se achou a Pessoa, carrega os dados do horário
        If mPessoa.CodPessoa <> 0 Then
            mPessoa.Horario = BuscaHorarioPessoa(mPessoa.CodPessoa)
        End If
        BuscaImagem = mPessoa
        '
        If mDset Is Nothing Then
        Else
            mDset.Close()
        End If
        mDset = Nothing

    End Function
    ''' <summary>
    ''' Finds a person by the external matrícula in PESSOA_PESS.pesMatrExterna; if several people
    ''' share it, the first row returned wins. The join leaves out PESSOA_FIS_FUNC, so CodSindicato
    ''' and TpPes are not filled. A miss returns an o77Pessoa with CodPessoa 0.
    ''' </summary>
    Public Function BuscaMatricula(ByVal pMatricula As Int32) As o77Pessoa

        Dim mSQL As String = ""
        Dim Mpessoa As o77Pessoa
        '
        ' Verificações básicas
        If mCnx Is Nothing Then
            Call Err.Raise(1002, ctObj & "BuscaMatricula", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Call Err.Raise(1020, ctObj & "BuscaMatricula", , ctErr)
        End If
        '
        Err.Clear()
        '
        ' Busca os dados da Pessoa
        mDset = Nothing
        mDset = New ADODB.Recordset
        Mpessoa = New o77Pessoa
        Mpessoa.CodPessoa = 0
        mSQL = "SELECT P.*,ME.*,pfiPISNumeroDigito,pfuCodLotacao"
        mSQL = mSQL & " FROM CPA_PESSOA P, MATRICULA_EXTERNA ME,PESSOA_PESS,PESSOA_FISICA,PESSOA_FUNC"
        mSQL = mSQL & " WHERE P.CodPessoa=ME.mteCodPessoa"
        mSQL = mSQL & " AND P.CodPessoa=pfiCodPessoa"
        mSQL = mSQL & " AND P.CodPessoa=pesCodPessoa"
        mSQL = mSQL & " AND P.CodPessoa=pfuCodPessoa"
        mSQL = mSQL & " AND pesMatrExterna = %" & pMatricula
        '
        '
        With oSQL  'CRSql80.CRSql
            If .CR_Traduz(mSQL, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Call Err.Raise(1019, ctObj & "BuscaMatricula", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        '
        '
        If mDset.EOF Then
        Else
            With Mpessoa
                .CodPessoa = 0 & mDset("CodPessoa").Value
                .Nome = "" & mDset("mteNomeExtenso").Value
                .Cracha = "" & mDset("Cracha").Value
                .Matricula = 0 & mDset("mteNroMatrExterno").Value
                .CodLotacao = "" & mDset("pfuCodLotacao").Value
                .VIP = 0 & mDset("VIP").Value
                .TipoMarcacao = 0 & mDset("TipoMarcacao").Value
                .MarcaIntervalo = 0 & mDset("MarcaIntervalo").Value
                .TipoHorario = 0 & mDset("TipoHorario").Value
                .NroPIS = "" & mDset("pfiPISNumeroDigito").Value
                .NroFilial = 0 & mDset("mteNroFilial").Value
                .CodAgrupMatriculas = "" & mDset("mteCodAgrupMatr").Value
            End With
        End If
        mDset.Close()
        mDset = Nothing
        '
        ' Se achou a Pessoa, carrega os dados do horário
        If Mpessoa.CodPessoa <> 0 Then
            Mpessoa.Horario = BuscaHorarioPessoa(Mpessoa.CodPessoa)
        End If
        BuscaMatricula = Mpessoa

    End Function
    ''' <summary>
    ''' Finds a person by the PIS text in PESSOA_FISICA.pfiPISNumeroDigito, compared exactly as
    ''' given with no trimming or formatting here. The result holds the same fields as BuscaPessoa
    ''' except CodLotDP, which this method never sets.
    ''' </summary>
    Public Function BuscaPIS(ByVal pPIS As String) As o77Pessoa

        Dim mSQL As String = ""
        Dim Mpessoa As o77Pessoa
        '
        ' Verificações básicas
        If mCnx Is Nothing Then
            Call Err.Raise(1002, ctObj & "BuscaPIS", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Call Err.Raise(1020, ctObj & "BuscaPIS", , ctErr)
        End If
        '
        Err.Clear()
        '
        ' Busca os dados da Pessoa
        mDset = Nothing
        mDset = New ADODB.Recordset
        Mpessoa = New o77Pessoa
        Mpessoa.CodPessoa = 0
        mSQL = "SELECT P.*,ME.*,pfiPISNumeroDigito,pfuCodLotacao, pffCodSindicato, pesTipoPessoa "
        mSQL = mSQL & " FROM CPA_PESSOA P, MATRICULA_EXTERNA ME,PESSOA_FISICA,PESSOA_FIS_FUNC,PESSOA_FUNC, PESSOA_PESS"
        mSQL = mSQL & " WHERE P.CodPessoa=ME.mteCodPessoa"
        mSQL = mSQL & " AND P.CodPessoa=pfiCodPessoa"
        mSQL = mSQL & " AND P.CodPessoa=pfuCodPessoa"
        mSQL = mSQL & " AND P.CodPessoa=pffCodPessoa"
        mSQL = mSQL & " AND P.CodPessoa=pesCodPessoa"
        mSQL = mSQL & " AND pfiPISNumeroDigito = $[" & pPIS & "]"
        '
        '
        With oSQL  'CRSql80.CRSql
            If .CR_Traduz(mSQL, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Call Err.Raise(1019, ctObj & "BuscaPIS", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        '
        '
        If mDset.EOF Then
        Else
            With Mpessoa
                .CodPessoa = 0 & mDset("CodPessoa").Value
                .Nome = "" & mDset("mteNomeExtenso").Value
                .Cracha = "" & mDset("Cracha").Value
                .Matricula = 0 & mDset("mteNroMatrExterno").Value
                .CodLotacao = "" & mDset("pfuCodLotacao").Value
                .VIP = 0 & mDset("VIP").Value
                .TipoMarcacao = 0 & mDset("TipoMarcacao").Value
                .MarcaIntervalo = 0 & mDset("MarcaIntervalo").Value
                .TipoHorario = 0 & mDset("TipoHorario").Value
                .NroPIS = "" & mDset("pfiPISNumeroDigito").Value
                .NroFilial = 0 & mDset("mteNroFilial").Value
                .CodAgrupMatriculas = "" & mDset("mteCodAgrupMatr").Value
                .CodSindicato = "" & mDset("pffCodSindicato").Value
                .TpPes = "" & mDset("pesTipoPessoa").Value
            End With
        End If
        mDset.Close()
        mDset = Nothing
        '
        ' Se achou a Pessoa, carrega os dados do horário
        If Mpessoa.CodPessoa <> 0 Then
            Mpessoa.Horario = BuscaHorarioPessoa(Mpessoa.CodPessoa)
        End If
        BuscaPIS = Mpessoa
        '

    End Function

    ''' <summary>
    ''' Finds a person by badge, limited to the company of the current login session,
    ''' CR77LibLogin.HSIS.CodEmpresa. The search is further narrowed by the clause
    ''' CR_GetSqlAplRestricao builds from that company, the filial and lotação column names, and the
    ''' module's restriction type. It is the only lookup that fills CodEscala together with the
    ''' sindicato and tipo fields.
    ''' </summary>
    Public Function BuscaCracha(ByVal pCracha As String) As o77Pessoa

        Dim mSQL As String = ""
        Dim Mpessoa As o77Pessoa
        '
        ' Verificações básicas
        If mCnx Is Nothing Then
            Call Err.Raise(1002, ctObj & "BuscaCracha", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Call Err.Raise(1020, ctObj & "BuscaCracha", , ctErr)
        End If
        '
        Err.Clear()
        '
        ' Busca os dados da Pessoa
        mDset = Nothing
        mDset = New ADODB.Recordset
        Mpessoa = New o77Pessoa
        Mpessoa.CodPessoa = 0
        mSQL = "SELECT P.*,ME.*,pfiPISNumeroDigito,pfuCodLotacao,pesTipoPessoa,pffCodSindicato"
        mSQL = mSQL & " FROM CPA_PESSOA P, MATRICULA_EXTERNA ME,PESSOA_FISICA, PESSOA_FUNC, PESSOA_FIS_FUNC, PESSOA_PESS "
        mSQL = mSQL & " WHERE P.CodPessoa=ME.mteCodPessoa"
        mSQL = mSQL & " AND P.CodPessoa=pfiCodPessoa"
        mSQL = mSQL & " AND P.CodPessoa=pfuCodPessoa"
        mSQL = mSQL & " AND P.CodPessoa=pffCodPessoa"
        mSQL = mSQL & " AND P.CodPessoa=pesCodPessoa"
        ' The badge and company code are written as quoted literals with each ' doubled, so a
        ' badge 12'3 becomes '12''3' inside the SQL.
        mSQL = mSQL & " AND P.Cracha = '" & Replace(pCracha, "'", "''") & "'"
        mSQL = mSQL & " AND ME.mteCodEmpresa = '" & Replace(CR77LibLogin.HSIS.CodEmpresa, "'", "''") & "'"

        ' The returned clause is appended as is, before translation, so CR_Traduz (called with
        ' True here) processes it as well. An empty return leaves the query unchanged.
        mSQL = mSQL & CR77Lib.CR_GetSqlAplRestricao(CR77LibLogin.HSIS.CodEmpresa, "mteNroFilial", "pfuCodLotacao", CR77Lib.oModObj.CR_TipoRestricao)
        '
        '
        With oSQL  'CRSql80.CRSql
            If .CR_Traduz(mSQL, True) Then
                mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Call Err.Raise(1019, ctObj & "BuscaCracha", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        '
        '
        If mDset.EOF Then
        Else
            With Mpessoa
                .CodPessoa = 0 & mDset("CodPessoa").Value
                .Nome = "" & mDset("mteNomeExtenso").Value
                .Cracha = "" & mDset("Cracha").Value
                .Matricula = 0 & mDset("mteNroMatrExterno").Value
                .CodLotacao = "" & mDset("pfuCodLotacao").Value
                .VIP = 0 & mDset("VIP").Value
                .TipoMarcacao = 0 & mDset("TipoMarcacao").Value
                .MarcaIntervalo = 0 & mDset("MarcaIntervalo").Value
                .TipoHorario = 0 & mDset("TipoHorario").Value
                .NroPIS = "" & mDset("pfiPISNumeroDigito").Value
                .NroFilial = 0 & mDset("mteNroFilial").Value
                .CodAgrupMatriculas = "" & mDset("mteCodAgrupMatr").Value
                .CodEscala = "" & mDset("CodEscala").Value
                .CodSindicato = "" & mDset("pffCodSindicato").Value
                .TpPes = "" & mDset("pesTipoPessoa").Value

                '
                If (L_LIB.oRegParam.TipoAbragOcor = L_LIB.enTipoAbragOcor.enLotDP) Then
                    .CodLotDP = CR77Lib.oModObj.CR_fBuscaLotPonto(CR77Lib.oModObj.CR_fGetCodLotPessoa(.CodPessoa))
                End If

            End With
        End If
        mDset.Close()
        mDset = Nothing
        '
        ' Se achou a Pessoa, carrega os dados do horário
        If Mpessoa.CodPessoa <> 0 Then
            Mpessoa.Horario = BuscaHorarioPessoa(Mpessoa.CodPessoa)
        End If
        '
        BuscaCracha = Mpessoa

    End Function
    ''' <summary>
    ''' Returns the person's horário by following PESSOA_FIS_FUNC.pffCodHorario into RGL_HORARIO and
    ''' its RGL_GRUPO_HORARIO row, matched on company and group. The SQL skips CR_Traduz and embeds
    ''' pIUP directly, which holds because it is an Int32 written as digits. On a miss, including a
    ''' missing group row, a fresh o77HorarioPessoa is returned with nothing copied, never Nothing.
    ''' </summary>
    Public Function BuscaHorarioPessoa(ByVal pIUP As Int32) As o77HorarioPessoa

        Dim rs As ADODB.Recordset
        Dim mHorario As New o77HorarioPessoa
        Dim mSQL As String = ""
        '
        mSQL = "SELECT pffCodHorario,H.CodEmpresa,H.Descricao,H.CodGrupo,GH.CHMensal,GH.CHSemanal"
        mSQL = mSQL & " FROM PESSOA_FIS_FUNC, RGL_HORARIO H, RGL_GRUPO_HORARIO GH"
        mSQL = mSQL & " WHERE pffCodHorario=H.CodHorario"
        mSQL = mSQL & " AND H.CodEmpresa = GH.CodEmpresa"
        mSQL = mSQL & " AND H.CodGrupo = GH.CodGrupo"
        mSQL = mSQL & " AND pffCodPessoa=" & pIUP
        '
        rs = mCnx.Execute(mSQL, ADODB.CursorTypeEnum.adOpenForwardOnly)
        '
        If rs.EOF Then
        Else
            With mHorario
                .CodEmpresa = "" & rs.Fields("CodEmpresa").Value
                .CodHorario = "" & rs.Fields("pffCodHorario").Value
                .Descricao = "" & rs.Fields("Descricao").Value
                ' The carga horária fields use the "0" & Value form, so NULL hours become 0.
                .CHMensal = 0 & rs.Fields("CHMensal").Value
                .CHSemanal = 0 & rs.Fields("CHSemanal").Value
                .CodGrupo = "" & rs.Fields("CodGrupo").Value
            End With
        End If
        rs.Close()
        rs = Nothing
        BuscaHorarioPessoa = mHorario

    End Function
    ''' <summary>
    ''' Reads one horário by code together with its group row. CodHorario is set from the argument
    ''' before the query, so even a miss returns an object carrying the requested code. The code is
    ''' quoted with ' doubled, and as in BuscaHorarioPessoa the text bypasses CR_Traduz.
    ''' </summary>
    Public Function BuscaHorario(ByVal pCodHorario As String) As o77HorarioPessoa

        Dim rs As ADODB.Recordset
        Dim mHorario As New o77HorarioPessoa
        Dim mSQL As String = ""
        '
        mSQL = "SELECT HR.Descricao as HDescricao,GH.*"
        mHorario.CodHorario = pCodHorario
        mSQL = mSQL & " FROM RGL_HORARIO HR, RGL_GRUPO_HORARIO GH"
        mSQL = mSQL & " WHERE HR.CodEmpresa = GH.CodEmpresa"
        mSQL = mSQL & " AND HR.CodGrupo = GH.CodGrupo"
        mSQL = mSQL & " AND HR.CodHorario = '" & Replace(pCodHorario, "'", "''") & "'"
        '
        rs = mCnx.Execute(mSQL, ADODB.CursorTypeEnum.adOpenForwardOnly)
        '
        If rs.EOF Then
        Else
            With mHorario
                .CodEmpresa = "" & rs.Fields("CodEmpresa").Value
                .Descricao = "" & rs.Fields("HDescricao").Value
                .CHMensal = 0 & rs.Fields("CHMensal").Value
                .CHSemanal = 0 & rs.Fields("CHSemanal").Value
                .CodGrupo = "" & rs.Fields("CodGrupo").Value
                .DescricaoGrupo = "" & rs.Fields("Descricao").Value
            End With
        End If
        rs.Close()
        rs = Nothing
        BuscaHorario = mHorario

    End Function
    ''' <summary>
    ''' Inserts or updates a CPA_PESSOA row depending on whether BuscaChave finds the CodPessoa. An
    ''' insert writes CarregadoREP as 0. An update leaves CarregadoREP and the key untouched and
    ''' rewrites the other seven columns. Errors here carry "Edita" in their source.
    ''' </summary>
    Public Sub Salva(ByVal pObjeto As o77Pessoa)

        Dim mSQL As String = ""
        '
        ' Verifica parâmetros básicos
        If mCnx Is Nothing Then
            Call Err.Raise(1002, ctObj & "Edita", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Call Err.Raise(1020, ctObj & "Edita", , ctErr)
        End If
        '
        ' Verifica se a chave já existe
        If BuscaChave(pObjeto.CodPessoa) = False Then
            '
            ' Banco
            mSQL = "INSERT INTO CPA_PESSOA("
            mSQL = mSQL & "CodPessoa,"
            mSQL = mSQL & "Cracha,"
            mSQL = mSQL & "VIP,"
            mSQL = mSQL & "TipoMarcacao,"
            mSQL = mSQL & "MarcaIntervalo,"
            mSQL = mSQL & "TipoHorario,"
            mSQL = mSQL & "CarregadoREP,"
            mSQL = mSQL & "CodEscala,"
            mSQL = mSQL & "Geolocalizacao)"
            mSQL = mSQL & " VALUES ("
            With pObjeto
                mSQL = mSQL & "%" & .CodPessoa & ","
                mSQL = mSQL & "$[" & .Cracha & "],"
                mSQL = mSQL & "%" & CStr(.VIP) & ","
                mSQL = mSQL & "%" & CStr(.TipoMarcacao) & ","
                mSQL = mSQL & "%" & CStr(.MarcaIntervalo) & ","
                ' The literal %0 after TipoHorario fills CarregadoREP, so every newly inserted
                ' person starts with 0 there.
                mSQL = mSQL & "%" & CStr(.TipoHorario) & ",%0,"
                mSQL = mSQL & "$[" & .CodEscala & "],"
                mSQL = mSQL & "%" & CStr(.Geolocalizacao) & ")"
            End With
        Else
            ' Banco
            With pObjeto
                mSQL = "UPDATE CPA_PESSOA SET "
                mSQL = mSQL & "VIP = %" & CStr(.VIP)
                mSQL = mSQL & ",Cracha = $[" & .Cracha & "]"
                mSQL = mSQL & ",TipoMarcacao = %" & CStr(.TipoMarcacao)
                mSQL = mSQL & ",MarcaIntervalo = %" & CStr(.MarcaIntervalo)
                mSQL = mSQL & ",TipoHorario = %" & CStr(.TipoHorario)
                mSQL = mSQL & ",CodEscala = $[" & .CodEscala & "]"
                mSQL = mSQL & ",Geolocalizacao = %" & CStr(.Geolocalizacao)
                mSQL = mSQL & " WHERE CodPessoa = %" & .CodPessoa
            End With
        End If
        '
        With oSQL  'CRSql80.CRSql
            If .CR_Traduz(mSQL, False) Then
                mCnx.Execute(.CR_SQLGerado)
            Else
                Call Err.Raise(1019, ctObj & "Edita", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Runs the same insert as Salva, but an existing CodPessoa is left unchanged and no error is
    ''' raised. Calling it twice for one person therefore writes only once.
    ''' </summary>
    Public Sub SalvaSomenteNovos(ByVal pObjeto As o77Pessoa)

        Dim mSQL As String = ""
        '
        ' Verifica parâmetros básicos
        If mCnx Is Nothing Then
            Call Err.Raise(1002, ctObj & "Edita", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Call Err.Raise(1020, ctObj & "Edita", , ctErr)
        End If
        '
        ' Verifica se a chave já existe
        If BuscaChave(pObjeto.CodPessoa) = False Then
            '
            ' Banco
            mSQL = "INSERT INTO CPA_PESSOA("
            mSQL = mSQL & "CodPessoa,"
            mSQL = mSQL & "Cracha,"
            mSQL = mSQL & "VIP,"
            mSQL = mSQL & "TipoMarcacao,"
            mSQL = mSQL & "MarcaIntervalo,"
            mSQL = mSQL & "TipoHorario,"
            mSQL = mSQL & "CarregadoREP,"
            mSQL = mSQL & "CodEscala,"
            mSQL = mSQL & "Geolocalizacao)"
            mSQL = mSQL & " VALUES ("
            With pObjeto
                mSQL = mSQL & "%" & .CodPessoa & ","
                mSQL = mSQL & "$[" & .Cracha & "],"
                mSQL = mSQL & "%" & CStr(.VIP) & ","
                mSQL = mSQL & "%" & CStr(.TipoMarcacao) & ","
                mSQL = mSQL & "%" & CStr(.MarcaIntervalo) & ","
                mSQL = mSQL & "%" & CStr(.TipoHorario) & ",%0,"
                mSQL = mSQL & "$[" & .CodEscala & "],"
                mSQL = mSQL & "%" & CStr(.Geolocalizacao) & ")"
            End With
            '
            With oSQL  'CRSql80.CRSql
                If .CR_Traduz(mSQL, False) Then
                    mCnx.Execute(.CR_SQLGerado)
                Else
                    Call Err.Raise(1019, ctObj & "Edita", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
                End If
            End With
        End If
        '
    End Sub
    ''' <summary>
    ''' Returns True when a CPA_PESSOA row with that CodPessoa exists. It selects whole rows but
    ''' only tests EOF.
    ''' </summary>
    Private Function BuscaChave(ByVal pCodPessoa As Int32) As Boolean

        Dim mSQL As String = ""
        Dim rs As ADODB.Recordset
        '
        ' Verifica parâmetros básicos
        If mCnx Is Nothing Then
            Call Err.Raise(1002, ctObj & "BuscaChave", , ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Call Err.Raise(1020, ctObj & "BuscaChave", , ctErr)
        End If
        '
        mSQL = "SELECT * FROM CPA_PESSOA"
        mSQL = mSQL & " WHERE CodPessoa = %" & pCodPessoa
        '
        With oSQL  'CRSql80.CRSql
            If .CR_Traduz(mSQL, False) Then
                rs = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Call Err.Raise(1019, ctObj & "BuscaChave", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        '
        '
        If rs.EOF Then
            BuscaChave = False
        Else
            BuscaChave = True
        End If
        rs.Close()
        rs = Nothing

    End Function
    ''' <summary>
    ''' Deletes every CPA_PESSOA_LOCAL row of the person; no rows is not an error. There is no
    ''' connection check before it runs.
    ''' </summary>
    Public Sub LimpaLocal(ByVal pIUP As Int32)

        Dim mSQL As String = ""

        ' Monta o SQL
        mSQL = "DELETE FROM CPA_PESSOA_LOCAL WHERE CodPessoa=%" & pIUP
        '
        With oSQL  'CRSql80.CRSql
            If .CR_Traduz(mSQL, False) Then
                mCnx.Execute(.CR_SQLGerado)
            Else
                Call Err.Raise(1019, ctObj & "LimpaLocal", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Adds one person-local pair to CPA_PESSOA_LOCAL. The INSERT has no column list, so the two
    ''' values go to the table's columns in their stored order. No duplicate check is made, and a
    ''' translation error names "BuscaLocais" as the method.
    ''' </summary>
    Public Sub SalvaLocal(ByVal pIUP As Int32, ByVal pCodLocal As Int16)

        Dim mSQL As String

        '
        ' Monta o SQL
        mSQL = "INSERT INTO CPA_PESSOA_LOCAL VALUES "
        mSQL = mSQL & "(%" & pIUP & ",%" & CStr(pCodLocal) & ")"
        '
        '
        '
        With oSQL  'CRSql80.CRSql
            If .CR_Traduz(mSQL, False) Then
                mCnx.Execute(.CR_SQLGerado)
            Else
                Call Err.Raise(1019, ctObj & "BuscaLocais", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Counts MATRICULA_EXTERNA rows whose mteUltSituacao differs from 3, the same situação rule
    ''' used by GetNroPessoas and GetPessoas. Rows with a NULL mteUltSituacao are not counted, since
    ''' &lt;&gt; against NULL is not true in SQL.
    ''' </summary>
    Public Function GetNroPessoasAtivas() As Int32

        Dim rs As ADODB.Recordset
        Dim mSQL As String
        '
        mSQL = "SELECT Count(mteCodPessoa) as Numero FROM MATRICULA_EXTERNA WHERE mteUltSituacao<> $[3]"
        With oSQL  'CRSql80.CRSql
            If .CR_Traduz(mSQL, False) Then
                rs = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Call Err.Raise(1019, ctObj & "GetNroPessoasAtivas", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        '
        '
        If rs.EOF Then
            GetNroPessoasAtivas = 0
        Else
            GetNroPessoasAtivas = rs("numero").Value
        End If
        rs.Close()
        rs = Nothing
    End Function
    ''' <summary>
    ''' Counts people across MATRICULA_EXTERNA, PESSOA_PESS, PESSOA_FUNC and PESSOA_FIS_FUNC under
    ''' the same situação rule, narrowed by optional filters. An empty lotação, cargo or horário
    ''' string skips that filter, and pListaTPes(0) = "*" skips the tipo filter. The filter steps
    ''' match GetPessoas exactly, so a change to one should be mirrored in the other.
    ''' </summary>
    Public Function GetNroPessoas(ByVal pCodLotacao As String, ByVal pCodcargo As String, ByVal pCodHorario As String, ByRef pListaTPes() As String) As Int32

        Dim rs As ADODB.Recordset
        Dim mSQL As String
        Dim i As Int16
        '
        mSQL = "SELECT Count(pesCodPessoa) as Numero FROM MATRICULA_EXTERNA,PESSOA_PESS,PESSOA_FUNC,PESSOA_FIS_FUNC WHERE mteCodPessoa=pesCodPessoa AND pesCodPessoa=pfuCodPessoa AND pfuCodPessoa=pffCodPessoa AND mteUltSituacao<> $[3]"
        '
        If pListaTPes(0) <> "*" Then
            mSQL = mSQL & " AND ("
            ' Each non-empty tipo adds an OR term. For {"A","","B"} the text becomes " AND (
            ' (pesTipoPessoa = $[A]) OR (pesTipoPessoa = $[B]) OR"; the trailing OR is cut below
            ' and ) closes the group. If every entry is empty, the result is " AND ()".
            For i = 0 To VBLibrary.VB6ArrayMethods.UBound6(pListaTPes, 1)
                If pListaTPes(i) <> "" Then
                    mSQL = mSQL & " (pesTipoPessoa = $[" & pListaTPes(i) & "]) OR"
                End If
            Next
            ' Right checks the last two characters, so the cut happens only when at least one term
            ' was added.
            If Right(mSQL, 2) = "OR" Then
                mSQL = Left(mSQL, VBLibrary.VB6Methods.Len6(mSQL) - 2)
            End If
            mSQL = mSQL & ")"
        End If
        '
        '
        If pCodLotacao <> "" Then
            mSQL = mSQL & " AND pfuCodLotacao = $[" & pCodLotacao & "]"
        End If
        '
        If pCodcargo <> "" Then
            mSQL = mSQL & " AND pffCodCargo = $[" & pCodcargo & "]"
        End If
        '
        If pCodHorario <> "" Then
            mSQL = mSQL & " AND pffCodHorario = $[" & pCodHorario & "]"
        End If
        '
        With oSQL  'CRSql80.CRSql
            If .CR_Traduz(mSQL, False) Then
                rs = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Call Err.Raise(1019, ctObj & "GetNroPessoas", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        '
        '
        If rs.EOF Then
            GetNroPessoas = 0
        Else
            GetNroPessoas = rs("numero").Value
        End If
        rs.Close()
        rs = Nothing
    End Function
    ''' <summary>
    ''' Lists the people GetNroPessoas counts, ordered by external matrícula and then tipo, as a
    ''' 1-based Microsoft.VisualBasic.Collection. Each o77Pessoa carries only CodPessoa and
    ''' Matricula; no horário is loaded. No match gives an empty collection, not Nothing.
    ''' </summary>
    Public Function GetPessoas(ByVal pCodLotacao As String, ByVal pCodcargo As String, ByVal pCodHorario As String, ByRef pListaTPes() As String) As Microsoft.VisualBasic.Collection

        Dim objPessoas As New Microsoft.VisualBasic.Collection
        Dim objPessoa As o77Pessoa
        Dim rs As ADODB.Recordset
        Dim mSQL As String
        Dim i As Int16
        '
        mSQL = "SELECT pesCodPessoa, pesMatrExterna, pesTipoPessoa FROM MATRICULA_EXTERNA,PESSOA_PESS,PESSOA_FUNC,PESSOA_FIS_FUNC WHERE mteCodPessoa=pesCodPessoa AND pesCodPessoa=pfuCodPessoa AND pfuCodPessoa=pffCodPessoa AND mteUltSituacao<> $[3]"
        '
        If pListaTPes(0) <> "*" Then
            mSQL = mSQL & " AND ("
            For i = 0 To VBLibrary.VB6ArrayMethods.UBound6(pListaTPes, 1)
                If pListaTPes(i) <> "" Then
                    mSQL = mSQL & " (pesTipoPessoa = $[" & pListaTPes(i) & "]) OR"
                End If
            Next
            If Right(mSQL, 2) = "OR" Then
                mSQL = Left(mSQL, VBLibrary.VB6Methods.Len6(mSQL) - 2)
            End If
            mSQL = mSQL & ")"
        End If
        '
        '
        If pCodLotacao <> "" Then
            mSQL = mSQL & " AND pfuCodLotacao = $[" & pCodLotacao & "]"
        End If
        '
        If pCodcargo <> "" Then
            mSQL = mSQL & " AND pffCodCargo = $[" & pCodcargo & "]"
        End If
        '
        If pCodHorario <> "" Then
            mSQL = mSQL & " AND pffCodHorario = $[" & pCodHorario & "]"
        End If
        '
        mSQL = mSQL & " ORDER BY pesMatrExterna, pesTipoPessoa"
        '
        With oSQL  'CRSql80.CRSql
            If .CR_Traduz(mSQL, False) Then
                rs = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Call Err.Raise(1019, ctObj & "GetPessoas", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        '
        '
        Do While rs.EOF = False
            ' A person who appears in several joined rows is added once per row, since Add is
            ' called without a key.
            objPessoa = New o77Pessoa
            objPessoa.CodPessoa = rs("pesCodPessoa").Value
            objPessoa.Matricula = rs("pesMatrExterna").Value
            objPessoas.Add(objPessoa)

            rs.MoveNext()
            VBLibrary.VB6Methods.DoEvents6()
        Loop
        rs.Close()
        rs = Nothing

        GetPessoas = objPessoas

    End Function
    ''' <summary>
    ''' Returns the extended name of the first person with the given badge, or an empty string when
    ''' none matches. Unlike BuscaCracha, it applies no company or restriction filter.
    ''' </summary>
    Public Function GetNomePessoa(ByVal pCracha As String) As String

        Dim mSQL As String
        Dim rs As ADODB.Recordset


        mSQL = "SELECT mteNomeExtenso FROM CPA_PESSOA, MATRICULA_EXTERNA WHERE CodPessoa=mteCodPessoa AND Cracha = $[" & pCracha & "]"

        '
        '
        With oSQL  'CRSql80.CRSql
            If .CR_Traduz(mSQL, False) Then
                rs = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Call Err.Raise(1019, ctObj & "GetNomePessoa", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        '
        '
        If rs.EOF Then
            GetNomePessoa = ""
        Else
            GetNomePessoa = rs("mteNomeExtenso").Value
        End If
        rs.Close()
        rs = Nothing

    End Function
    ''' <summary>
    ''' Returns the person's badge converted implicitly to Int32, or 0 when the CodPessoa has no
    ''' CPA_PESSOA row. Other methods handle Cracha as text.
    ''' </summary>
    Public Function GetCracha(ByVal pCodPes As Int32) As Int32

        Dim mSQL As String
        Dim rs As ADODB.Recordset

        mSQL = "SELECT cracha FROM CPA_PESSOA WHERE CodPessoa = %" & pCodPes

        '
        '
        With oSQL  'CRSql80.CRSql
            If .CR_Traduz(mSQL, False) Then
                rs = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Call Err.Raise(1019, ctObj & "GetCracha", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        '
        '
        If rs.EOF Then
            GetCracha = 0
        Else
            GetCracha = rs("Cracha").Value
        End If
        rs.Close()
        rs = Nothing

    End Function
    Private Sub Class_Initialize_VB6()
    End Sub
    ''' <summary>
    ''' Drops the field references with errors ignored. The connection itself is not closed here,
    ''' since it came from the caller.
    ''' </summary>
    Private Sub Class_Terminate_VB6()
        On Error Resume Next
        mDset = Nothing
        mCnx = Nothing
    End Sub
#Region "Inicializadores Compatibilidade VB6-VB.NET"
    ''' <summary>
    ''' Leaves the object with no connection and with BancoNDefinido, so BDConexao and BDClasse must
    ''' be set before the guarded methods will run.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        mDescErro = ""
        mCnx = Nothing
        mDset = Nothing
        mTipoBanco = EBancoSQL.BancoNDefinido
        Class_Initialize_VB6()
    End Sub
    ''' <summary>
    ''' Runs the teardown through Dispose(True) and tells the garbage collector that no finalizer
    ''' call is needed.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' The disposing flag is not consulted; either path only releases the two references through
    ''' Class_Terminate_VB6.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        Class_Terminate_VB6()
    End Sub
#End Region
End Class
