Option Strict Off
Option Explicit On

''' <summary>
''' Reads and writes rows of RGL_HISTORICO_HORARIO through a caller-supplied ADODB connection. Every
''' public data method first checks that BDConexao and BDClasse were set. It then builds SQL text
''' with marker prefixes, passes it through CR77Lib.oSQL.CR_Traduz, and executes only the SQL that
''' call returns. Carrega fills the internal collection read by Item, Contador and HistHorarios,
''' while BuscaIntervalo returns a separate collection.
''' </summary>
Friend Class o77CadHistoricoHorario
    Implements IDisposable
    '**-----------------------------------
    '** Cadastro de Historico do Horario
    '**-----------------------------------
    '** objeto...........: o77CadHistoricoHorario
    '** Tabela.................: RGL_HISTORICO_HORARIO
    '**-----------------------------------
    Private Const ctObj As String = "o77CadHistoricoHorario:"
    ''' <summary>
    ''' Passed as the fourth argument, the help file, of every Err.Raise in this class.
    ''' </summary>
    Private Const ctErr As String = "HUMANUS"

    '** Tratamento de Erros
    Private mCodErro As Integer
    Private mDescErro As String = ""
    Private mTipoErro As Short

    '** Controle de Banco de Dados
    Private mCnx As ADODB.Connection = Nothing
    ''' <summary>
    ''' Shared by BuscaIntervalo and Carrega; each replaces it, walks it to EOF and closes it before
    ''' returning normally, so it is not left open between those calls.
    ''' </summary>
    Private mDset As ADODB.Recordset = Nothing
    ''' <summary>
    ''' Filled only by Carrega and Nothing until then, so Item, Contador and HistHorarios need
    ''' Carrega to have run first.
    ''' </summary>
    Private mHistHorarios As Collection

    '** Variáveis de Instãncia na Classe
    Private mOrdemSet As Short
    ''' <summary>
    ''' Holds -1 until BDClasse is called; every data method raises error 1020 while it equals
    ''' EBancoSQL.BancoNDefinido.
    ''' </summary>
    Private mTipoBanco As Short = -1

    ''' <summary>
    ''' Stores the connection every query and command in the class runs on; all data methods raise
    ''' error 1002 while no connection has been set.
    ''' </summary>
    Public WriteOnly Property BDConexao() As ADODB.Connection
        Set(ByVal Value As ADODB.Connection)
            mCnx = New ADODB.Connection
            mCnx = Value
        End Set

    End Property

    Public WriteOnly Property BDClasse() As Short
        Set(ByVal Value As Short)
            mTipoBanco = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns a new collection with the person's rows dated on or before pDataLimite, sorted by
    ''' change date then schedule code, so the last item is the latest change not after the limit.
    ''' An empty collection means there are no such rows. Unlike Carrega, it leaves mHistHorarios
    ''' untouched.
    ''' </summary>
    Public Function BuscaIntervalo(ByVal pCodPessoa As Integer, ByVal pDataLimite As String) As Collection

        '*********************************************************************************
        '*** Função responsável por selecionar todas as linhas da tabela                  *
        '*** de histórico.                                                                *
        '*********************************************************************************

        Dim colecao As New Collection
        Dim histo As o77HistoricoHorario
        Dim lSQL As String = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, "o77CadHistoricoHorario:BuscaIntervalo", Nothing, ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, "o77CadHistoricoHorario:BuscaIntervalo", Nothing, ctErr)
        End If

        mDset = Nothing
        mDset = New ADODB.Recordset

        Err.Clear()

        lSQL = "SELECT * FROM RGL_HISTORICO_HORARIO"
        ' In this class the %, @ and $[ ] markers go before integer, date and text values.
        ' CR_Traduz turns the marked text into the statement actually executed, which is exposed
        ' as CR_SQLGerado.
        lSQL = lSQL & " WHERE CodPessoa = %" & pCodPessoa
        ' The <= comparison includes a change made on the limit date itself.
        lSQL = lSQL & " AND DataAlteracao <= @" & pDataLimite
        lSQL = lSQL & " Order By DataAlteracao, CodHorario "

        With CR77Lib.oSQL

            ' When translation fails nothing is executed, and error 1019 carries the translator's
            ' message followed by the generated SQL.
            If .CR_Traduz(lSQL, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado, Options:=0)
            Else
                Err.Raise(1019, "o77CadHistoricoHorario:BuscaIntervalo", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If

        End With

        Do While Not mDset.EOF
            histo = New o77HistoricoHorario

            With histo
                ' Concatenating with 0 or an empty string turns a null column into "0" or ""
                ' instead of failing; a non-null value such as 2 becomes the text "02" before
                ' assignment.
                .CodPessoa = 0 & mDset.Fields("CodPessoa").Value
                .DataAlteracao = "" & mDset.Fields("DataAlteracao").Value
                .CodHorario = "" & mDset.Fields("CodHorario").Value
                .Observacao = "" & mDset.Fields("Observacao").Value
                .TipoHorario = 0 & mDset.Fields("TipoHorario").Value
            End With

            colecao.Add(histo)

            mDset.MoveNext()

            ' Called once per row so pending events can be processed during a long read.
            VBLibrary.VB6Methods.DoEvents6()

        Loop

        mDset.Close()
        mDset = Nothing

        BuscaIntervalo = colecao

    End Function

    ''' <summary>
    ''' Seeds the history with one row per employee, using the contract start date and the schedule
    ''' code. With pMandatorio True the whole table is deleted first. Otherwise, if the table
    ''' already holds any row, the method only shows a message box and returns. pAtivos = 1
    ''' restricts the source to rows whose mteUltSituacao is not the text 3.
    ''' </summary>
    Public Sub CriaHistoricoInicial(ByVal pMandatorio As Boolean, ByVal pAtivos As Short)

        Dim histo As o77HistoricoHorario
        Dim rs As ADODB.Recordset = Nothing
        Dim lSQL As String = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, "o77CadHistoricoHorario:CriaHistoricoInicial", Nothing, ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, "o77CadHistoricoHorario:CriaHistoricoInicial", Nothing, ctErr)
        End If

        ' Se Mandatorio, zera toda a tabela
        If pMandatorio Then
            With CR77Lib.oSQL
                If .CR_Traduz("DELETE FROM RGL_HISTORICO_HORARIO", False) Then
                    mCnx.Execute(.CR_SQLGerado, Options:=ADODB.ExecuteOptionEnum.adOptionUnspecified)
                Else
                    Err.Raise(1019, "o77CadHistoricoHorario:CriaHistoricoInicial", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
                End If
            End With
        Else
            With CR77Lib.oSQL
                If .CR_Traduz("SELECT * FROM RGL_HISTORICO_HORARIO", False) Then
                    rs = mCnx.Execute(.CR_SQLGerado, Options:=0)
                Else
                    Err.Raise(1019, "o77CadHistoricoHorario:CriaHistoricoInicial", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
                End If
            End With

            ' Any existing row blocks the seeding: the user sees a message box and nothing is
            ' inserted.
            If Not rs.EOF Then
                rs.Close()
                VBLibrary.VB6Methods.MsgBox6("Existem informações na tabela RGL_HISTORICO_HORARIO, Histórico não atualizado.", MsgBoxStyle.OkOnly, Nothing)
                Exit Sub
            End If
            rs.Close()
        End If

        ' Joins the three employee tables on the person code, so a person with several matching
        ' rows yields several source rows.
        lSQL = "SELECT pfuCodPessoa,pfuDtInicioContrato,pffCodHorario"
        lSQL = lSQL & " FROM PESSOA_FUNC,PESSOA_FIS_FUNC,MATRICULA_EXTERNA"
        lSQL = lSQL & " WHERE pfuCodPessoa=pffCodPessoa"
        lSQL = lSQL & " AND pfuCodPessoa=mteCodPessoa"
        If pAtivos = 1 Then
            lSQL = lSQL & " AND mteUltSituacao <> $[3]"
        End If

        With CR77Lib.oSQL
            If .CR_Traduz(lSQL, False) Then
                rs = mCnx.Execute(.CR_SQLGerado, Options:=0)
            Else
                Err.Raise(1019, "o77CadHistoricoHorario:CriaHistoricoInicial", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With

        Do While Not rs.EOF
            ' Rows missing either the contract start date or the schedule code are skipped; the ""
            ' & prefix makes a null compare as empty.
            If (Not "" & rs.Fields("pfuDtInicioContrato").Value = "") And (Not "" & rs.Fields("pffCodHorario").Value = "") Then
                histo = New o77HistoricoHorario

                With histo
                    ' TipoHorario is not set, so the inserted row gets whatever value a new
                    ' o77HistoricoHorario starts with.
                    .CodPessoa = rs.Fields("pfuCodPessoa").Value
                    .DataAlteracao = rs.Fields("pfuDtInicioContrato").Value
                    .CodHorario = rs.Fields("pffCodHorario").Value
                    .Observacao = "Horário na admissão"
                End With

                ' Inclui checks the key on every row. If two source rows share a person and start
                ' date, the second call deletes the first insert and inserts again, leaving only
                ' the later row.
                Inclui(histo)
            End If

            rs.MoveNext()

            VBLibrary.VB6Methods.DoEvents6()

        Loop

        rs.Close()
        rs = Nothing
        histo = Nothing


    End Sub

    Public WriteOnly Property OrdemSet() As Short
        Set(ByVal Value As Short)

            '*** Define a ordem de classificação
            mOrdemSet = Value

        End Set
    End Property

    ''' <summary>
    ''' Returns the internal collection itself, so changes a caller makes to it also show through
    ''' Item and Contador.
    ''' </summary>
    Public ReadOnly Property HistHorarios() As Collection
        Get

            '*** Retorna a coleção interna da Classe
            HistHorarios = mHistHorarios

        End Get
    End Property

    ''' <summary>
    ''' The index is 1-based, matching Collection indexing. Any index outside 1..Contador, such as 0
    ''' or 4 with three items, returns Nothing instead of raising.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal pIndice As Short) As o77HistoricoHorario
        Get

            If pIndice >= 1 And pIndice <= mHistHorarios.Count Then
                Item = mHistHorarios.Item(pIndice)
            Else
                Item = Nothing
            End If

        End Get
    End Property

    ''' <summary>
    ''' Number of rows loaded by the last Carrega call.
    ''' </summary>
    Public ReadOnly Property Contador() As Short
        Get

            '*** Retorna o Contador de objetos contidos em VB_Historicos
            Contador = mHistHorarios.Count

        End Get
    End Property

    ''' <summary>
    ''' Replaces mHistHorarios with the person's rows, sorted by change date then schedule code. An
    ''' empty pDataAlteracao loads every date; otherwise only rows on that exact date are loaded.
    ''' The old collection is discarded before the query runs, so after a failed query the
    ''' collection is empty.
    ''' </summary>
    Public Sub Carrega(ByVal pCodPessoa As Integer, ByVal pDataAlteracao As String, ByVal pCodHorario As String)

        '*********************************************************************************
        '*** Função responsável por selecionar todas as linhas da tabela                  *
        '*** de histórico.                                                                *
        '*********************************************************************************

        Dim histo As o77HistoricoHorario
        Dim lSQL As String = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, "o77CadHistoricoHorario:Carrega", Nothing, ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, "o77CadHistoricoHorario:Carrega", Nothing, ctErr)
        End If

        '** Instancia os objetos
        '----------------------
        mDset = Nothing
        mDset = New ADODB.Recordset
        If Not mHistHorarios Is Nothing Then
            mHistHorarios = Nothing
        End If
        mHistHorarios = New Collection

        Err.Clear()

        lSQL = "SELECT * FROM RGL_HISTORICO_HORARIO"
        lSQL = lSQL & " WHERE CodPessoa = %" & pCodPessoa
        If pDataAlteracao <> "" Then
            lSQL = lSQL & " AND DataAlteracao = @" & pDataAlteracao
        End If

        lSQL = lSQL & " Order By DataAlteracao, CodHorario "

        '** Cria objeto deste tipo
        '-----------------------
        With CR77Lib.oSQL
            If .CR_Traduz(lSQL, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado, Options:=0)
            Else
                Err.Raise(1019, "o77CadHistoricoHorario:Carrega", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With

        '** Preenche a Collection com os historicos do PC
        '-----------------------------------------------
        Do While Not mDset.EOF
            histo = New o77HistoricoHorario

            With histo
                .CodPessoa = 0 & mDset.Fields("CodPessoa").Value
                .DataAlteracao = "" & mDset.Fields("DataAlteracao").Value
                .CodHorario = "" & mDset.Fields("CodHorario").Value
                .Observacao = "" & mDset.Fields("Observacao").Value
                .TipoHorario = 0 & mDset.Fields("TipoHorario").Value
            End With

            mHistHorarios.Add(histo)

            mDset.MoveNext()

            VBLibrary.VB6Methods.DoEvents6()

        Loop

        '** Encerra o Dynaset
        '-------------------
        mDset.Close()
        mDset = Nothing

    End Sub

    ''' <summary>
    ''' Writes one history row. If a row already exists for the same person and change date, it is
    ''' deleted first, so Inclui acts as insert-or-replace for that pair.
    ''' </summary>
    Public Sub Inclui(ByVal pObjeto As o77HistoricoHorario)

        '*********************************************************************************
        '*** Função responsável por inserir na tabela RGL_HISTORICO_HORARIO os            *
        '*** parâmetros passados pelo UserControl.                                        *
        '*********************************************************************************

        Dim lSQL As String = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, "o77CadHistoricoHorario:Inclui", Nothing, ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, "o77CadHistoricoHorario:Inclui", Nothing, ctErr)
        End If

        ' BuscaChave matches on person and date only, so an existing row for that date with a
        ' different schedule code is also replaced.
        If BuscaChave(pObjeto.CodPessoa, pObjeto.DataAlteracao, pObjeto.CodHorario) Then
            Exclui(pObjeto)
        End If

        '** Começa o SQL do Insert da Tabela
        '----------------------------------
        lSQL = "INSERT INTO RGL_HISTORICO_HORARIO("
        lSQL = lSQL & "CodPessoa,"
        lSQL = lSQL & "DataAlteracao,"
        lSQL = lSQL & "CodHorario,"
        lSQL = lSQL & "Observacao,"
        lSQL = lSQL & "TipoHorario)"
        lSQL = lSQL & " VALUES ("

        '** Preenche com os dados do Parâmetro
        '-------------------------------------
        With pObjeto
            lSQL = lSQL & "%" & .CodPessoa & ","
            lSQL = lSQL & "@" & .DataAlteracao & ","
            ' Text values are wrapped in $[ ] markers for CR_Traduz, with the text placed between
            ' them as given.
            lSQL = lSQL & "$[" & .CodHorario & "],"
            lSQL = lSQL & "$[" & .Observacao & "],"
            ' CInt turns TipoHorario into an integer for the % marker.
            lSQL = lSQL & "%" & CInt(.TipoHorario) & ")"
        End With

        With CR77Lib.oSQL

            If .CR_Traduz(lSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, Options:=ADODB.ExecuteOptionEnum.adOptionUnspecified)
            Else
                Err.Raise(1019, "o77CadHistoricoHorario:Inclui", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If

        End With

    End Sub

    ''' <summary>
    ''' Updates only Observacao and TipoHorario of the rows matching person and date, so a schedule
    ''' code change has to go through Inclui. When no row exists, it sets mCodErro to 45 and returns
    ''' without raising.
    ''' </summary>
    Public Sub Edita(ByVal pObjeto As o77HistoricoHorario)

        '*********************************************************************************
        '*** Função responsável por alterar na tabela RGL_HISTORICO_HORARIO os            *
        '*** parâmetros passados pelo UserControl.                                        *
        '*********************************************************************************

        Dim lSQL As String = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, "o77CadHistoricoHorario:Edita", Nothing, ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, "o77CadHistoricoHorario:Edita", Nothing, ctErr)
        End If

        If Not BuscaChave(pObjeto.CodPessoa, pObjeto.DataAlteracao, pObjeto.CodHorario) Then
            mCodErro = 45 'Registro não existe
            Exit Sub
        End If

        '** Começa o SQL do Update da Tabela
        '----------------------------------
        With pObjeto

            '** Prepara as Instruções SQL para Alteração
            '-------------------------------------------
            lSQL = "UPDATE RGL_HISTORICO_HORARIO SET "
            lSQL = lSQL & "Observacao =$[" & .Observacao & "],"
            lSQL = lSQL & " TipoHorario =%" & CInt(.TipoHorario)

            lSQL = lSQL & " WHERE CodPessoa = %" & .CodPessoa
            lSQL = lSQL & " AND DataAlteracao = @" & .DataAlteracao

        End With

        With CR77Lib.oSQL

            If .CR_Traduz(lSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, Options:=ADODB.ExecuteOptionEnum.adOptionUnspecified)
            Else
                Err.Raise(1019, "o77CadHistoricoHorario:Edita", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If

        End With

    End Sub

    ''' <summary>
    ''' True when at least one row exists for the person on that exact date. Inclui uses it to
    ''' decide on a replace, and Edita uses it to decide whether to update.
    ''' </summary>
    Private Function BuscaChave(ByVal pCodPessoa As Integer, ByVal pDataAlteracao As String, ByVal pCodHorario As String) As Boolean


        Dim rs As ADODB.Recordset = Nothing
        Dim lSQL As String = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, "o77CadHistoricoHorario:BuscaChave", Nothing, ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, "o77CadHistoricoHorario:BuscaChave", Nothing, ctErr)
        End If

        lSQL = "SELECT * FROM RGL_HISTORICO_HORARIO"
        lSQL = lSQL & " WHERE CodPessoa = %" & pCodPessoa
        lSQL = lSQL & " AND DataAlteracao = @" & pDataAlteracao

        With CR77Lib.oSQL
            If .CR_Traduz(lSQL, False) Then
                rs = mCnx.Execute(.CR_SQLGerado, Options:=0)
            Else
                Err.Raise(1019, "o77CadHistoricoHorario:BuscaChave", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With

        If rs.EOF Then
            BuscaChave = False
        Else
            BuscaChave = True
        End If

        rs.Close()
        rs = Nothing

    End Function

    ''' <summary>
    ''' True when the person has any row strictly after pDataAlteracao; a row on that date itself
    ''' does not count.
    ''' </summary>
    Public Function PesquisaFutura(ByVal pCodPessoa As Integer, ByVal pDataAlteracao As String) As Boolean


        Dim rs As ADODB.Recordset = Nothing
        Dim lSQL As String = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, "o77CadHistoricoHorario:PesquisaFutura", Nothing, ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, "o77CadHistoricoHorario:PesquisaFutura", Nothing, ctErr)
        End If

        lSQL = "SELECT * FROM RGL_HISTORICO_HORARIO"
        lSQL = lSQL & " WHERE CodPessoa = %" & pCodPessoa
        lSQL = lSQL & " AND DataAlteracao > @" & pDataAlteracao

        With CR77Lib.oSQL
            If .CR_Traduz(lSQL, False) Then
                rs = mCnx.Execute(.CR_SQLGerado, Options:=0)
            Else
                Err.Raise(1019, "o77CadHistoricoHorario:PesquisaFutura", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With

        If rs.EOF Then
            PesquisaFutura = False
        Else
            PesquisaFutura = True
        End If

        rs.Close()
        rs = Nothing

    End Function

    ''' <summary>
    ''' Deletes every row for the object's person and change date, whatever its schedule code; a key
    ''' with no rows simply deletes nothing.
    ''' </summary>
    Public Sub Exclui(ByVal pObjeto As o77HistoricoHorario)

        '*********************************************************************************
        '*** Função responsável por deletar na tabela RGL_HISTORICO_HORARIO os            *
        '*** parâmetros passados pelo objeto.                                             *
        '*********************************************************************************

        Dim lSQL As String = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, "o77CadHistoricoHorario:Exclui", Nothing, ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, "o77CadHistoricoHorario:Exclui", Nothing, ctErr)
        End If

        '** Começa o SQL do Delete da Tabela
        '----------------------------------
        With pObjeto
            lSQL = "DELETE FROM RGL_HISTORICO_HORARIO"
            lSQL = lSQL & " WHERE CodPessoa = %" & .CodPessoa
            lSQL = lSQL & " AND DataAlteracao = @" & .DataAlteracao
        End With

        With CR77Lib.oSQL
            If .CR_Traduz(lSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, Options:=ADODB.ExecuteOptionEnum.adOptionUnspecified)
            Else
                Err.Raise(1019, "o77CadHistoricoHorario:Exclui", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With

    End Sub
    Private Sub Class_Initialize_VB6()

    End Sub

    ''' <summary>
    ''' Drops the references to the recordset and connection without closing them, so the connection
    ''' stays usable by whoever else holds it. On Error Resume Next keeps this cleanup from raising.
    ''' </summary>
    Private Sub Class_Terminate_VB6()

        On Error Resume Next

        mDset = Nothing
        mCnx = Nothing

    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_VB6()
    End Sub
    ''' <summary>
    ''' Runs the same cleanup when the garbage collector finalizes an instance that was not
    ''' disposed.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Class_Terminate_VB6()
        MyBase.Finalize()
    End Sub
#Region "IDisposable Support"
    ''' <summary>
    ''' After an explicit Dispose, SuppressFinalize keeps Finalize from repeating the cleanup.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The cleanup runs whether disposing is True or False, since it only clears references.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        Class_Terminate_VB6()

    End Sub

#End Region

End Class
