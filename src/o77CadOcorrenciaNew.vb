''' <summary>
''' Manages occurrence records in the CPA_OCORRENCIA table, and a per-station copy in
''' CPA_OCORRENCIA_TMP, over an ADODB connection supplied by the caller. Callers must set BDConexao
''' and BDClasse first, because every data method raises error 1002 or 1020 until both are set. Each
''' query is built as text and passed through oSQL.CR_Traduz, and it runs only when that call
''' succeeds; on failure error 1019 is raised with the message and the generated SQL. Carrega and
''' the two CarregaDetalhe methods rebuild the shared mOcorrencias collection that Item, Contador
''' and Ocorrencias read. Consiste seeds missing predefined and leave-type occurrences through
''' Salva, which chooses UPDATE or INSERT by calling BuscaChave.
''' </summary>
Friend Class o77CadOcorrenciaNew
    Implements IDisposable

    ''' <summary>
    ''' Combined with the method name to form the Source argument of every Err.Raise in the class.
    ''' </summary>
    Private Const ctObj As String = "o77CadOcorrenciaNew:"
    ''' <summary>
    ''' Passed in the fourth Err.Raise slot, the HelpFile argument, on every raised error.
    ''' </summary>
    Private Const ctErr As String = "HUMANUS"

    Private mCnx As ADODB.Connection
    ''' <summary>
    ''' Only CarregaDetalhe and CarregaDetalheNew use this field; the other methods declare a local
    ''' recordset with the same name, which hides it.
    ''' </summary>
    Private mDset As ADODB.Recordset
    ''' <summary>
    ''' Each load sets this to Nothing first and recreates it only when the query returns rows, so
    ''' after an empty result it stays Nothing.
    ''' </summary>
    Private mOcorrencias As Collection
    Private mOrdemSet As Short
    ''' <summary>
    ''' New sets this to EBancoSQL.BancoNDefinido, and every data method raises 1020 until BDClasse
    ''' assigns another value.
    ''' </summary>
    Private mTipoBanco As Short
    ''' <summary>
    ''' Second description slot, which BuscaChave fills when A_Main.sDescrAfast already holds a
    ''' value.
    ''' </summary>
    Private sDescrAfast2 As String

    'OK
    Public WriteOnly Property BDConexao() As ADODB.Connection
        Set(ByVal pVal As ADODB.Connection)
            mCnx = New ADODB.Connection
            ' Keeps the caller's connection object; the class never opens or closes it, and
            ' Class_Terminate_VB6 only drops the reference.
            mCnx = pVal
        End Set
    End Property

    'OK
    Public WriteOnly Property BDClasse() As Short
        Set(ByVal pVal As Short)
            mTipoBanco = pVal
        End Set
    End Property
    ''' <summary>
    ''' Seeds CPA_OCORRENCIA in two passes: first the predefined occurrences, when fewer are present
    ''' than o77Ocorrencia.NroOcorrPreDefinidas, then one occurrence for each leave type from 51 to
    ''' 99 in tipo_afastamento that has no row yet. Both passes write through Salva with sindicato
    ''' XXX and person type XX.
    ''' </summary>
    Public Sub Consiste()
        Dim mObjeto As New o77Ocorrencia
        Dim mDset As ADODB.Recordset
        Dim x As String = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "Consiste", , ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "Consiste", , ctErr)
        End If

        Err.Clear()

        'Carrega ocorrências pré-definidas
        Dim vCodMaior As Short = mObjeto.NroOcorrPreDefinidas

        Dim vCodNovo, mCod As Short

        ' Counts distinct codes in the two predefined bands, 1 to 49 and 600 upward; that count
        ' plus one is the sequence position where seeding resumes.
        x = "SELECT Count(CODIGO) As C FROM ("
        x = x & "SELECT distinct CODIGO FROM CPA_OCORRENCIA"
        x = x & " WHERE (Codigo >= 1"
        x = x & " AND Codigo <= 49) "
        x = x & " or Codigo >= 600 "
        x = x & " ) sap"

        Dim vCodigo As Short
        With oSQL
            If .CR_Traduz(x, True) Then
                mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, ctObj & "Consiste", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With

        ' A COUNT query returns one row even on an empty table, so an empty table gives count 0
        ' and a start at position 1; the EOF branch gives the same start.
        If mDset.EOF Then
            vCodNovo = 1
        Else
            vCodNovo = mDset("c").Value + 1
        End If
        ' Example: with 10 predefined codes present and NroOcorrPreDefinidas equal to 52,
        ' positions 11 to 52 are created. Nothing is written when the count already reaches the
        ' total.
        If vCodNovo <= vCodMaior Then

            mObjeto = New o77Ocorrencia

            For mCod = vCodNovo To vCodMaior
                With mObjeto
                    ' Positions 1 to 49 keep their number as the code, and from 50 on 550 is
                    ' added. So position 50 becomes code 600 and position 52 becomes 602, which
                    ' skips the 50 to 599 range used by Proximo and by the leave-type pass.
                    If mCod < 50 Then
                        vCodigo = mCod
                    Else
                        vCodigo = mCod + 550
                    End If
                    .Codigo = vCodigo
                    .Descricao = mObjeto.GetNomeOcorrPreDefinida(vCodigo)        'Traz o Nome Padrao do Banco de Dados
                    .Opcional = 0       'Não é Opcional
                    .Duracao = 0 'Não Tem Duracao
                    .CodRubrica = 0        'Não tem Rubrica Associada
                    .CausaExcecao = 0
                    .Sindicato = "XXX"  'Todos os Sindicatos
                    .TpPessoa = "XX"    'Todos os Tipos de Pessoa
                    .VeNoPortal = 0  'Entra no Portal
                End With
                ' Salva looks up the code, sindicato and person type key, so a predefined XXX/XX
                ' row that already exists is updated rather than inserted again.
                Salva(mObjeto)
            Next mCod

        End If

        mDset.Close()
        mDset = Nothing

        ' Carrega dos Tipos de Afastamentos

        x = "Select * from tipo_afastamento order by tafTipoAfastamento"

        With oSQL
            If .CR_Traduz(x, True) Then
                mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, ctObj & "Consiste", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With

        While Not mDset.EOF
            ' Only leave types 51 to 99 are mirrored, each as code 500 plus its number; for
            ' example, type 60 becomes code 560.
            If Val(mDset("tafTipoAfastamento").Value) > 50 And Val(mDset("tafTipoAfastamento").Value) < 100 Then
                mCod = 500 + Val(mDset("tafTipoAfastamento").Value)

                ' This existence check matches the code alone, whatever the sindicato or person
                ' type, and runs directly on HSIS.BDConexao without going through oSQL.CR_Traduz.
                x = "SELECT * FROM CPA_OCORRENCIA where codigo = " & mCod

                Dim mVerOcor As ADODB.Recordset
                mVerOcor = HSIS.BDConexao.Execute(x, , 0)
                If mVerOcor.EOF Then
                    mObjeto = New o77Ocorrencia
                    With mObjeto
                        .Codigo = mCod
                        ' The leave-type name is cut to its first 40 characters and then trimmed
                        ' to form the description.
                        .Descricao = Trim(Left(mDset("tafDenominacao").Value, 40))
                        .Opcional = 0       'Não é Opcional
                        .Duracao = 0 'Não Tem Duracao
                        .CodRubrica = 0        'Não tem Rubrica Associada
                        .CausaExcecao = 0
                        .Sindicato = "XXX"  'Todos os Sindicatos
                        .TpPessoa = "XX"    'Todos os Tipos de Pessoa
                        .VeNoPortal = 0  'Entra no Portal
                    End With
                    Salva(mObjeto)
                End If
                mVerOcor.Close()
                mVerOcor = Nothing
            End If
            mDset.MoveNext()

        End While
        mDset.Close()
        mDset = Nothing

    End Sub
    'OK
    Public WriteOnly Property OrdemSet() As Short
        Set(ByVal pVal As Short)
            mOrdemSet = pVal
        End Set
    End Property

    'OK
    Public ReadOnly Property Ocorrencias() As Collection
        Get
            Ocorrencias = mOcorrencias
        End Get
    End Property

    'OK
    Default Public ReadOnly Property Item(ByVal pIndice As Short) As o77Ocorrencia
        Get
            Item = mOcorrencias.Item(pIndice)
        End Get
    End Property

    'OK
    Public ReadOnly Property Contador() As Short
        Get
            Contador = mOcorrencias.Count
        End Get
    End Property

    'OK
    Public Sub Carrega(ByVal pCodInicial As Short, ByVal pCodFinal As Short, ByVal pSind As String, ByVal pTpPes As String, Optional ByRef pHabilitada As Boolean = False)

        Dim mObjeto As New o77Ocorrencia
        Dim mDset As ADODB.Recordset
        Dim x As String = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "Carrega", , ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "Carrega", , ctErr)
        End If

        mDset = New ADODB.Recordset
        If mOcorrencias IsNot Nothing Then
            mOcorrencias = Nothing
        End If

        ' An empty sindicato or person type becomes the all-values marker XXX or XX, and a marker
        ' adds no filter below.
        If pSind = "" Then pSind = "XXX"
        If pTpPes = "" Then pTpPes = "XX"

        Err.Clear()
        x = "SELECT * FROM CPA_OCORRENCIA"
        ' Passing exactly 50 limits the range to codes below 550, which leaves out leave-type
        ' codes 551 to 599 and predefined codes from 600. For example, Carrega(50, 0, "", "")
        ' loads codes 50 to 549.
        If pCodInicial = 50 Then
            x = x & " WHERE Codigo >= " & pCodInicial & " and codigo < 550"
        Else
            x = x & " WHERE Codigo >= " & pCodInicial
        End If

        If pCodFinal > 0 Then
            x = x & " AND Codigo <= " & pCodFinal
        End If

        If pSind <> "XXX" Then
            ' These two filters are quoted directly with apostrophes doubled, not with the $[...]
            ' markers the other methods use, and this query is translated with CR_Traduz(x, True).
            x = x & " AND Sindicato = '" & Replace(pSind, "'", "''") & "'"
        End If

        If pTpPes <> "XX" Then
            x = x & " AND TpPessoa = '" & Replace(pTpPes, "'", "''") & "'"
        End If

        ' When pHabilitada is True, only rows whose Habilitado column is 0 are returned.
        If pHabilitada Then
            x = x & " AND Habilitado = 0"
        End If

        ' Ordena pelo Sindicato e Colocando primeiro XX (todos os tipos)Em funcao da ordem de classificacao do SORT
        If HSIS.BDClasse = HConst.ConstBaseOracle Then   ' Se for Oracle 
            If L_LIB.oRegParam.TipoAbragOcor = 0 Or L_LIB.oRegParam.TipoAbragOcor = enTipoAbragOcor.enLotDP Then
                x = x & " ORDER BY Codigo, Sindicato, (case  when TPPESSOA = 'XX' then 0  else 1 end)"
            Else
                x = x & " ORDER BY Codigo, TpPessoa desc, Sindicato"
            End If
        Else
            If L_LIB.oRegParam.TipoAbragOcor = 0 Or L_LIB.oRegParam.TipoAbragOcor = enTipoAbragOcor.enLotDP Then
                x = x & " ORDER BY Codigo, Sindicato desc, TpPessoa desc"
            Else
                x = x & " ORDER BY Codigo, TpPessoa desc, Sindicato desc"
            End If
        End If

        With oSQL
            If .CR_Traduz(x, True) Then
                mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, ctObj & "Carrega", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With

        If Not mDset.EOF Then
            mOcorrencias = New Collection
            Do Until mDset.EOF
                mObjeto = New o77Ocorrencia
                With mObjeto
                    ' Prefixing "0" turns a null column into "0" and keeps a number readable: null
                    ' gives 0, and 12 gives "012", which converts to 12. The "" prefix on text
                    ' columns turns null into an empty string.
                    .Codigo = 0 & mDset("Codigo").Value
                    .Descricao = "" & mDset("Descricao").Value
                    .Opcional = 0 & mDset("Opcional").Value
                    .Duracao = 0 & mDset("Duracao").Value
                    .CodRubrica = 0 & mDset("CodRubrica").Value
                    .CausaExcecao = 0 & mDset("CausaExcecao").Value
                    .Sindicato = "" & mDset("Sindicato").Value
                    .TpPessoa = "" & mDset("TpPessoa").Value
                    .VeNoPortal = 0 & mDset("VisNoPortal").Value
                    ' Rows in the predefined bands, codes below 50 or from 550, that apply to all
                    ' sindicatos and person types always load as enabled, whatever their
                    ' Habilitado column holds. Every other row copies Habilitado into
                    ' Desabilitada.
                    If (.Codigo < 50 Or .Codigo >= 550) And .Sindicato = "XXX" And .TpPessoa = "XX" Then
                        ' Ocorrencias Pre Definidas 
                        .Desabilitada = 0
                    Else
                        .Desabilitada = 0 & mDset("Habilitado").Value
                    End If
                End With
                mOcorrencias.Add(mObjeto)
                mDset.MoveNext()
                VBLibrary.VB6Methods.DoEvents6()
            Loop
        End If
        mDset.Close()
        mDset = Nothing
    End Sub
    'OK
    Public Sub CarregaDetalhe(ByVal pCodInicial As Short, ByVal pCodFinal As Short, ByVal pSind As String, ByVal pTpPes As String)

        Dim mObjeto As New o77Ocorrencia
        Dim x As String = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "Carrega", , ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "Carrega", , ctErr)
        End If

        mDset = Nothing
        mDset = New ADODB.Recordset
        If mOcorrencias IsNot Nothing Then
            mOcorrencias = Nothing
        End If

        If pSind = "" Then pSind = "XXX"
        If pTpPes = "" Then pTpPes = "XX"

        Err.Clear()
        x = "SELECT * FROM CPA_OCORRENCIA_TMP"
        ' There is no special case for 50 here, so every code from pCodInicial upward is included.
        x = x & " WHERE Codigo >= %" & pCodInicial
        If pCodFinal > 0 Then
            x = x & " AND Codigo <= %" & pCodFinal
        End If

        If pSind <> "XXX" Then
            x = x & " AND Sindicato = $[" & pSind & "]"
        End If

        If pTpPes <> "XX" Then
            x = x & " AND TpPessoa = $[" & pTpPes & "]"
        End If

        ' Rows are limited to HSIS.NroEstacao, so each station reads only its own temporary rows.
        x = x & " AND NroEstacao =%" & HSIS.NroEstacao

        ' Ordena pelo Sindicato e Colocando primeiro XX (todos os tipos)Em funcao da ordem de classificacao do SORT
        x = x & " ORDER BY Codigo, Sindicato desc, TpPessoa desc"

        With oSQL
            If .CR_Traduz(x, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, ctObj & "Carrega", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With

        If Not mDset.EOF Then
            mOcorrencias = New Collection
            Do Until mDset.EOF
                mObjeto = New o77Ocorrencia
                With mObjeto
                    .Codigo = 0 & mDset("Codigo").Value
                    .Descricao = "" & mDset("Descricao").Value
                    .Opcional = 0 & mDset("Opcional").Value
                    .Duracao = 0 & mDset("Duracao").Value
                    .CodRubrica = 0 & mDset("CodRubrica").Value
                    .CausaExcecao = 0 & mDset("CausaExcecao").Value
                    .Sindicato = "" & mDset("Sindicato").Value
                    .TpPessoa = "" & mDset("TpPessoa").Value
                End With
                mOcorrencias.Add(mObjeto)
                mDset.MoveNext()
                VBLibrary.VB6Methods.DoEvents6()
            Loop
        End If
        mDset.Close()
        mDset = Nothing
    End Sub
    ''' <summary>
    ''' Fills mOcorrencias exactly as CarregaDetalhe does and also returns the last occurrence
    ''' built, or a new empty o77Ocorrencia when no rows match.
    ''' </summary>
    Public Function CarregaDetalheNew(ByVal pCodInicial As Short, ByVal pCodFinal As Short, ByVal pSind As String, ByVal pTpPes As String) As o77Ocorrencia
        Dim mObjeto As New o77Ocorrencia
        Dim x As String = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "Carrega", , ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "Carrega", , ctErr)
        End If

        mDset = Nothing
        mDset = New ADODB.Recordset
        If mOcorrencias IsNot Nothing Then
            mOcorrencias = Nothing
        End If

        If pSind = "" Then pSind = "XXX"
        If pTpPes = "" Then pTpPes = "XX"

        Err.Clear()
        x = "SELECT * FROM CPA_OCORRENCIA_TMP"
        x = x & " WHERE Codigo >= %" & pCodInicial
        If pCodFinal > 0 Then
            x = x & " AND Codigo <= %" & pCodFinal
        End If

        If pSind <> "XXX" Then
            x = x & " AND Sindicato = $[" & pSind & "]"
        End If

        If pTpPes <> "XX" Then
            x = x & " AND TpPessoa = $[" & pTpPes & "]"
        End If

        x = x & " AND NroEstacao = %" & HSIS.NroEstacao

        ' Ordena pelo Sindicato e Colocando primeiro XX (todos os tipos)Em funcao da ordem de classificacao do SORT
        x = x & " ORDER BY Codigo, Sindicato desc, TpPessoa desc"

        With oSQL
            If .CR_Traduz(x, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, ctObj & "Carrega", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With

        If Not mDset.EOF Then
            mOcorrencias = New Collection
            Do Until mDset.EOF
                mObjeto = New o77Ocorrencia
                With mObjeto
                    .Codigo = 0 & mDset("Codigo").Value
                    .Descricao = "" & mDset("Descricao").Value
                    .Opcional = 0 & mDset("Opcional").Value
                    .Duracao = 0 & mDset("Duracao").Value
                    .CodRubrica = 0 & mDset("CodRubrica").Value
                    .CausaExcecao = 0 & mDset("CausaExcecao").Value
                    .Sindicato = "" & mDset("Sindicato").Value
                    .TpPessoa = "" & mDset("TpPessoa").Value
                End With
                mOcorrencias.Add(mObjeto)
                mDset.MoveNext()
                VBLibrary.VB6Methods.DoEvents6()
            Loop
        End If
        mDset.Close()
        mDset = Nothing
        Return mObjeto
    End Function
    'OK
    Public Function BuscaOcorrencia(ByVal pCodigo As Short) As o77Ocorrencia
        Dim mDset As ADODB.Recordset
        Dim mObjeto As o77Ocorrencia
        Dim x As String = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "BuscaOcorrencia", , ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "BuscaOcorrencia", , ctErr)
        End If

        Err.Clear()

        mObjeto = New o77Ocorrencia
        ' Looks up by code alone. When several sindicato or person-type rows share the code, the
        ' first row the database returns is used, since there is no ORDER BY. With no matching
        ' row, an empty o77Ocorrencia is returned, not Nothing.
        x = "SELECT * FROM CPA_OCORRENCIA"
        x = x & " WHERE Codigo = %" & pCodigo

        With oSQL
            If .CR_Traduz(x, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, ctObj & "BuscaOcorrencia", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With

        If Not mDset.EOF Then
            With mObjeto
                .Codigo = 0 & mDset("Codigo").Value
                .Descricao = "" & mDset("Descricao").Value
                .Opcional = 0 & mDset("Opcional").Value
                .Duracao = 0 & mDset("Duracao").Value
                .CodRubrica = 0 & mDset("CodRubrica").Value
                .CausaExcecao = 0 & mDset("CausaExcecao").Value
                .Sindicato = "" & mDset("Sindicato").Value
                .TpPessoa = "" & mDset("TpPessoa").Value
                .VeNoPortal = 0 & mDset("VisNoPortal").Value
            End With
        End If
        mDset.Close()
        mDset = Nothing
        BuscaOcorrencia = mObjeto
    End Function
    'Quer Dizer, SALVA
    Public Sub Salva(ByVal pObjeto As o77Ocorrencia)

        Dim x As String = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "Inclui", , ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "Inclui", , ctErr)
        End If

        ' The key is code plus sindicato plus person type: a matching row gets an UPDATE of its
        ' other columns, and otherwise a full INSERT is built. As a side effect, this lookup also
        ' writes A_Main.sDescrAfast or sDescrAfast2.
        If BuscaChave(pObjeto.Codigo, VBLibrary.VB6SpecialMethods.ByVal6(pObjeto.Sindicato), VBLibrary.VB6SpecialMethods.ByVal6(pObjeto.TpPessoa)) Then
            With pObjeto
                x = "UPDATE CPA_OCORRENCIA SET "
                x = x & "Descricao =$[" & .Descricao
                x = x & "],CodRubrica = %" & .CodRubrica
                x = x & ",Opcional = %" & .Opcional
                x = x & ",Duracao = %" & .Duracao
                x = x & ",CausaExcecao = %" & .CausaExcecao
                x = x & ",VisNoPortal = %" & .VeNoPortal
                ' Desabilitada is stored in the Habilitado column, the same column Carrega reads
                ' back into Desabilitada and filters on.
                x = x & ",Habilitado = %" & .Desabilitada
                x = x & " WHERE Codigo = %" & .Codigo
                x = x & " AND Sindicato = $[" & .Sindicato & "]"
                x = x & " AND TpPessoa = $[" & .TpPessoa & "]"
            End With
        Else
            With pObjeto
                x = "INSERT INTO CPA_OCORRENCIA("
                x = x & "Codigo,"
                x = x & "Sindicato,"
                x = x & "TpPessoa,"
                x = x & "Descricao,"
                x = x & "Opcional,"
                x = x & "Duracao,"
                x = x & "CodRubrica,"
                x = x & "CausaExcecao,"
                x = x & "VisNoPortal,"
                x = x & "Habilitado)"
                x = x & " VALUES ("
                x = x & "%" & .Codigo & ","
                x = x & "$[" & .Sindicato & "],"
                x = x & "$[" & .TpPessoa & "],"
                x = x & "$[" & .Descricao & "],"
                x = x & "%" & .Opcional & ","
                x = x & "%" & .Duracao & ","
                x = x & "%" & .CodRubrica & ","
                x = x & "%" & .CausaExcecao & ","
                x = x & "%" & .VeNoPortal & ","
                x = x & "%" & .Desabilitada & ")"
            End With

        End If

        With oSQL
            If .CR_Traduz(x, False) Then
                mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, ctObj & "Inclui", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
    End Sub

    'OK
    Public Function BuscaChave(ByVal pCodigo As Short, ByRef pSind As String, ByRef pTpPes As String) As Boolean

        Dim mDset As ADODB.Recordset
        Dim x As String = ""
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "BuscaChave", , ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "BuscaChave", , ctErr)
        End If

        ' Returns True only when a row matches all three key parts. A miss clears both
        ' A_Main.sDescrAfast and sDescrAfast2. A hit fills A_Main.sDescrAfast if it is empty and
        ' otherwise sDescrAfast2, so two hits in a row capture two descriptions.
        x = "SELECT * FROM CPA_OCORRENCIA"
        x = x & " WHERE Codigo = %" & pCodigo
        x = x & " AND Sindicato = $[" & pSind & "]"
        x = x & " AND TpPessoa = $[" & pTpPes & "]"

        With oSQL
            If .CR_Traduz(x, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, ctObj & "BuscaChave", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With

        If mDset.EOF Then
            BuscaChave = False
            A_Main.sDescrAfast = ""
            sDescrAfast2 = ""
        Else
            BuscaChave = True
            If A_Main.sDescrAfast = "" Then
                A_Main.sDescrAfast = mDset("Descricao").Value
            Else
                sDescrAfast2 = mDset("Descricao").Value
            End If
        End If
        mDset.Close()
        mDset = Nothing
    End Function

    'OK
    Public Function Proximo() As Integer
        Dim x As String = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "Proximo", , ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "Proximo", , ctErr)
        End If

        ' Produces the next user code: the highest code below 550 plus one, never less than 50.
        ' For example, a maximum of 57 gives 58, a maximum of 12 gives 50, and no rows (MAX is
        ' null) gives 50.
        Proximo = 50
        x = "SELECT MAX(Codigo) as M FROM CPA_OCORRENCIA where codigo < %550"

        Dim mDset As ADODB.Recordset
        With oSQL
            If .CR_Traduz(x, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, ctObj & "Proximo", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        If Not mDset.EOF Then
            If VBLibrary.VB6VariantMethods.IsNull6(mDset("m").Value) Then
                Proximo = 50
            Else
                Proximo = mDset("m").Value + 1
                If Proximo < 50 Then Proximo = 50
            End If
        End If
        mDset.Close()
        mDset = Nothing
    End Function

    'OK
    Public Function TemOcorrenciaSemRubrica() As Boolean
        Dim x As String = ""
        Dim mDset As ADODB.Recordset

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "TemOcorrenciaSemRubrica", , ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "TemOcorrenciaSemRubrica", , ctErr)
        End If

        ' Counts rows whose CodRubrica is non-zero; the function returns True only when that count
        ' is 0, meaning no occurrence has a rubrica set.
        x = "SELECT count(Codigo) as C FROM CPA_OCORRENCIA"
        x = x & " WHERE CodRubrica <> %0"
        With oSQL
            If .CR_Traduz(x, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, ctObj & "TemOcorrenciaSemRubrica", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        If mDset.EOF Then
            TemOcorrenciaSemRubrica = False
        Else
            If Val(0 & mDset("c").Value) = 0 Then
                TemOcorrenciaSemRubrica = True
            Else
                TemOcorrenciaSemRubrica = False
            End If
        End If
        mDset.Close()
        mDset = Nothing
    End Function

    'OK
    Public Function OcorrenciasAssociadas(ByVal pCodRubrica As Short) As Collection
        Dim x As String = ""
        Dim mDset As ADODB.Recordset
        Dim mObjeto As o77Ocorrencia
        ' This local collection hides the field, so the method leaves mOcorrencias untouched; it
        ' returns an empty collection when nothing matches.
        Dim mOcorrencias As Collection = New Collection

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "OcorrenciasAssociadas", , ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "OcorrenciasAssociadas", , ctErr)
        End If

        x = "SELECT O.*  FROM CPA_OCORRENCIA O"
        ' Only enabled rows (Habilitado = 0) linked to pCodRubrica are returned, and only code,
        ' description, sindicato and person type are filled in.
        x = x & " WHERE O.CodRubrica = %" & pCodRubrica
        x = x & " and Habilitado = %0"
        x = x & " ORDER BY O.Codigo"
        With oSQL
            If .CR_Traduz(x, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, ctObj & "OcorrenciasAssociadas", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With
        While Not mDset.EOF
            mObjeto = New o77Ocorrencia
            ' Fields are assigned straight from the recordset, without the "0 &" and "" & prefixes
            ' that Carrega uses.
            mObjeto.Codigo = mDset("Codigo").Value
            mObjeto.Descricao = mDset("Descricao").Value
            mObjeto.Sindicato = mDset("Sindicato").Value
            mObjeto.TpPessoa = mDset("TpPessoa").Value
            mOcorrencias.Add(mObjeto)
            mDset.MoveNext()
            VBLibrary.VB6Methods.DoEvents6()
        End While
        mDset.Close()
        mDset = Nothing
        Return mOcorrencias
    End Function

    Private Sub Class_Initialize_VB6() 'ok
    End Sub

    'OK
    Private Sub Class_Terminate_VB6()
        ' Errors while releasing the references are ignored, so termination always reaches its
        ' end.
        On Error Resume Next
        mDset = Nothing
        mCnx = Nothing
    End Sub
    'OK
    Public Function OcorrenciasRubricas() As Collection

        Dim x As String = ""
        Dim mDset As ADODB.Recordset
        Dim mObjeto As o77Ocorrencia
        Dim mOcorrencias As Collection = New Collection

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "OcorrenciasRubricas", , ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "OcorrenciasRubricas", , ctErr)
        End If

        ' Lists each distinct rubrica referenced by some occurrence, limited to RUBCODEMPRESA
        ' $[000]. Each result is an o77Ocorrencia that carries only CodRubrica, with the rubrica's
        ' name in Descricao.
        x = "SELECT DISTINCT R.RUBCODIGORUBRICA, R.RUBDENOMINACAO "
        x = x & " FROM CPA_OCORRENCIA C, RUBRICA R"
        x = x & " WHERE C.CodRubrica = R.RUBCODIGORUBRICA"
        x = x & " AND R.RUBCODEMPRESA = $[000]"
        x = x & " ORDER BY R.RUBCODIGORUBRICA"
        With oSQL
            If .CR_Traduz(x, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, ctObj & "OcorrenciasRubricas", .CR_MsgErro & vbCrLf & .CR_SQLGerado, ctErr)
            End If
        End With

        While Not mDset.EOF
            mObjeto = New o77Ocorrencia
            mObjeto.CodRubrica = mDset("rubCodigoRubrica").Value
            mObjeto.Descricao = mDset("rubDenominacao").Value


            mOcorrencias.Add(mObjeto)
            mDset.MoveNext()
            VBLibrary.VB6Methods.DoEvents6()
        End While
        mDset.Close()
        mDset = Nothing
        Return mOcorrencias

    End Function

    Public Sub New()

        MyBase.New()

        'Inicializa Variaves
        mCnx = Nothing
        mDset = Nothing
        mTipoBanco = EBancoSQL.BancoNDefinido
        sDescrAfast2 = ""

        Class_Initialize_VB6()

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Runs Class_Terminate_VB6 whatever the disposing flag holds, which drops the connection and
    ''' recordset references.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        Class_Terminate_VB6()
    End Sub

End Class
