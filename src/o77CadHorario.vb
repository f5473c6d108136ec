' Manages work schedules ("horarios") and their per-cycle, per-weekday shifts ("jornadas") in the
' database, and converts times between typed text, minute counts and hours.minutes numbers. A
' caller sets BDConexao and BDClasse, and then calls Carrega to fill the Horarios collection, or
' the single-row lookups and the insert, update and delete methods. Each method builds SQL text
' with $[ ], %, # and @ markers, passes it to oSQL.CR_Traduz, and runs the resulting CR_SQLGerado
' on the caller's shared connection. Most methods raise errors to the caller. Carrega and
' BuscaCalendario instead report errors through oErr.CR_ExibeErros and return normally.
Imports VBLibrary

Friend Class o77CadHorario
    Implements IDisposable

    'variaveis locais
    Private Const ctObj As String = "o77CadHorario:"
    ''' <summary>
    ''' Passed as the fourth Err.Raise argument, the HelpFile slot, in every raise in this class.
    ''' </summary>
    Private Const ctErr As String = "HUMANUS"

    ''' <summary>
    ''' Holds the number raised for key conflicts: 15 when Inclui finds the key already present, and
    ''' 45 when Edita does not find it.
    ''' </summary>
    Private mCodErro As Integer
    Private mDescErro As String
    Private mTipoErro As Short

    ''' <summary>
    ''' Refers to the caller's connection object. This class never opens or closes it, and
    ''' Class_Terminate_VB6 only drops the reference.
    ''' </summary>
    Private mCnx As ADODB.Connection        'local copy
    ''' <summary>
    ''' Used only by Carrega, which clears it on both its success path and its error path.
    ''' BuscaCalendario declares a local variable with the same name.
    ''' </summary>
    Private mDset As ADODB.Recordset        'local copy
    ''' <summary>
    ''' Stays Nothing until the first Carrega. Each later Carrega replaces it with a new Collection,
    ''' so earlier results are never appended to.
    ''' </summary>
    Private mHorarios As Collection
    Private mOrdemSet As Short
    ''' <summary>
    ''' Starts as BancoNDefinido in New. The data methods use it only to refuse work, raising 1020.
    ''' Carrega picks its ORDER BY dialect from HSIS.BDClasse, not from this field.
    ''' </summary>
    Private mTipoBanco As Short

    '==============================================================================
    'Recebe como parametro uma conexao(mCNX) com o Banco de Dados
    '==============================================================================
    Public WriteOnly Property BDConexao() As ADODB.Connection
        Set(ByVal pCnx As ADODB.Connection)
            'objeto de manipulacao do set que sera criado
            mCnx = New ADODB.Connection
            ' The Connection created on the line above is replaced here by the caller's object.
            ' All queries therefore run on the caller's connection, in whatever state the caller
            ' left it.
            mCnx = pCnx
        End Set
    End Property

    '==============================================================================
    'Pega o TIPO de Banco que esta sendo utilizado
    '==============================================================================
    Public WriteOnly Property BDClasse() As Short
        Set(ByVal pTipoBanco As Short)
            ' Must be set to something other than BancoNDefinido before any data method that
            ' checks it, or that method raises 1020. BuscaHorario does not check it.
            mTipoBanco = pTipoBanco
        End Set
    End Property

    Public WriteOnly Property OrdemSet() As Short
        Set(ByVal pOrdemSet As Short)
            mOrdemSet = pOrdemSet
        End Set
    End Property

    ''' <summary>
    ''' Returns the same Collection object that Carrega filled, so changes the caller makes to it
    ''' are seen through Item and Contador. It is Nothing before the first Carrega.
    ''' </summary>
    Public ReadOnly Property Horarios() As Collection
        Get
            Return mHorarios
        End Get
    End Property

    ''' <summary>
    ''' The index is 1-based, as in any VB Collection. Item(1) is the first row in Carrega's ORDER
    ''' BY, and an index outside 1 to Contador raises.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal pIndice As Short) As o77Horario
        Get
            Return mHorarios(pIndice)
        End Get
    End Property

    ''' <summary>
    ''' Carrega must have run first, because before that mHorarios is Nothing.
    ''' </summary>
    Public ReadOnly Property Contador() As Short
        Get
            Return mHorarios.Count
        End Get
    End Property

    ''' <summary>
    ''' Loads the enabled horarios of one company, with group data, into mHorarios. An empty
    ''' pCodHorario loads all of them. For pTipoCiclo, both "" and "6" mean no cycle filter, and any
    ''' other value must be numeric: "2" adds TipoCiclo = 2. Every error, including the 1002 and
    ''' 1020 raised below, is shown through oErr and the sub then returns normally. The caller sees
    ''' no exception and can only check Contador.
    ''' </summary>
    Public Sub Carrega(ByVal pCodEmpHorar As String, ByVal pCodHorario As String, Optional ByRef pTipoCiclo As String = "")
        On Error GoTo L_Erro
        Dim oHorar As o77Horario
        Dim vSQL As String
        Dim vErro

        vSQL = ""
        vErro = Nothing
        'Verifica se o set ja foi criado
        If mCnx Is Nothing Then
            ' On Error GoTo L_Erro is already active, so this raise jumps to L_Erro instead of
            ' reaching the caller.
            Err.Raise(1002, ctObj & "Carrega", , ctErr)
        End If
        'aborta a funcao se nao definiu o tipo de banco que esta sendo utilizado
        If mTipoBanco = EBancoSQL.BancoNDefinido Then Err.Raise(1020, ctObj & "Carrega", , ctErr)
        mDset = Nothing
        mDset = New ADODB.Recordset
        ' The previous results are dropped before the query runs. If a later step fails, the
        ' collection holds only the rows added before the failure, or none.
        If Not mHorarios Is Nothing Then mHorarios = Nothing
        mHorarios = New Collection
        Err.Clear()

        '===============================================================================
        vSQL = "SELECT H.*,RH.CodGrupo,RH.Descricao as HDescricao,GH.Descricao "
        vSQL = vSQL & " FROM CPA_HORARIO H,RGL_HORARIO RH,RGL_GRUPO_HORARIO GH"
        vSQL = vSQL & " WHERE H.CodEmpHorario=RH.CodEmpresa"
        vSQL = vSQL & " AND H.CodEmpHorario=GH.CodEmpresa"
        vSQL = vSQL & " AND H.CodHorario=RH.CodHorario"
        vSQL = vSQL & " AND RH.CodGrupo=GH.CodGrupo"
        ' The company code, and the horario code below, are written as quoted literals instead of
        ' $[ ] markers, so embedded single quotes are doubled by hand: A'B becomes 'A''B'.
        vSQL = vSQL & " AND H.CodEmpHorario='" & Replace(pCodEmpHorar, "'", "''") & "'"
        ' Loads only horarios whose RGL_HORARIO.Habilitado is 0 or NULL. Any other value excludes
        ' the row.
        vSQL = vSQL & " AND (RH.Habilitado = 0 OR RH.Habilitado Is Null)"

        If pCodHorario <> "" Then
            vSQL = vSQL & " AND H.CodHorario= '" & Replace(pCodHorario, "'", "''") & "'"
        End If
        'Buscar codigos conforme o tipo ciclo fixo ou flexivel
        If Not pTipoCiclo = "6" And Not pTipoCiclo = "" Then
            ' CInt raises on non-numeric text such as "x", and that error lands in L_Erro.
            vSQL = vSQL & " AND H.TipoCiclo = " & CInt(pTipoCiclo)
        End If

        ' When oModObj reports numeric codes, the codes are sorted by numeric value, so "10" comes
        ' after "9". Plain text order would put "10" first. If HSIS.BDClasse matches none of the
        ' listed databases, no ORDER BY is added at all.
        If oModObj.CR_f76CodHorarioNumerico() Then
            If HSIS.BDClasse = EBancoSQL.Access Then
                vSQL = vSQL & " ORDER BY Val(H.CodHorario) ASC"
            ElseIf HSIS.BDClasse = EBancoSQL.Oracle Then
                vSQL = vSQL & " ORDER BY TO_NUMBER(H.CodHorario) ASC"
            ElseIf (HSIS.BDClasse = EBancoSQL.SQLServer) Or (HSIS.BDClasse = EBancoSQL.PostgreSQL) Or (HSIS.BDClasse = EBancoSQL.MySQL) Then
                vSQL = vSQL & " ORDER BY Cast(H.CodHorario as int) ASC"
            End If
        Else
            'caso seja Texto
            vSQL = vSQL & " ORDER BY H.CodHorario "
        End If
        '===============================================================================

        With oSQL
            ' Only the translated text CR_SQLGerado is executed. If translation fails, error 1019
            ' carries CR_MsgErro and the generated text.
            If .CR_Traduz(vSQL, True) Then
                '===============================================================================
                Me.mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, ctObj & "Carrega", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
        ' When no row matches, the collection stays empty and Contador is 0.
        If Not mDset.EOF Then
            Do While Not mDset.EOF
                oHorar = New o77Horario
                With oHorar
                    ' Prefixing "" turns a NULL text column into an empty string. Prefixing 0
                    ' turns a NULL numeric column into "0", and a value of 8 into "08". Both then
                    ' convert to the numeric property as 0 and 8.
                    .CodEmpHorario = "" & mDset.Fields("CodEmpHorario").Value
                    .CodHorario = "" & mDset.Fields("CodHorario").Value
                    .TurnoUnico = 0 & mDset.Fields("TurnoUnico").Value
                    .CHDiaria = 0 & mDset.Fields("CHDiaria").Value
                    .RepousoSemanal = 0 & mDset.Fields("RepousoSemanal").Value
                    .TipoCiclo = 0 & mDset.Fields("TipoCiclo").Value
                    .DiaSemanaInicioCiclo = 0 & mDset.Fields("DiaSemanaInicioCiclo").Value
                    .Compensatoria = 0 & mDset.Fields("Compensatoria").Value
                    .CodigoCJEF = 0 & mDset.Fields("CodigoCJEF").Value
                    .IntervPreAssinalado = 0 & mDset.Fields("IntervPreAssinalado").Value
                    .Interjornada = 0 & mDset.Fields("Interjornada").Value
                    .CodGrupo = "" & mDset.Fields("CodGrupo").Value
                    ' HDescricao comes from RGL_HORARIO and Descricao from RGL_GRUPO_HORARIO,
                    ' following the aliases in the SELECT.
                    .DescrHorario = "" & mDset.Fields("HDescricao").Value
                    .DescrGrupo = "" & mDset.Fields("Descricao").Value
                    .ValorDSR = 0 & mDset.Fields("ValorDSR").Value
                    .IntervaloAdicional = 0 & mDset.Fields("IntervaloAdicional").Value
                    .DescontaIntervaloTunico = 0 & mDset.Fields("DescontaIntervaloTunico").Value
                    .MudaFlexFixo = 0 & mDset.Fields("MudaFlexFixo").Value
                End With
                mHorarios.Add(oHorar)
                mDset.MoveNext()
            Loop

        End If
        ' Closes and releases the recordset on the success path. L_Resume clears it again, so the
        ' error path releases it too.
        mDset.Close()
        mDset = Nothing
L_Resume:
        mDset = Nothing
        Exit Sub
L_Erro:
        ' Reports the error instead of rethrowing it. Resume L_Resume then clears mDset and leaves
        ' the sub.
        vErro = oErr.CR_ExibeErros(Err.Number, Err.Description, mdErro, "Método: Carrega.", ctNao)

        Resume L_Resume
    End Sub

    ''' <summary>
    ''' Encodes a percentage as four characters: three integer digits, zero-padded and cut to the
    ''' last three, followed by the first digit of ten times the fraction. For example, 50.5 gives
    ''' "050" plus "5", which is "0505". 1234.25 gives "234" plus "2", which is "2342". Hundredths
    ''' are dropped, so 50.57 gives "0505".
    ''' </summary>
    Public Function ConvertePercHE(ByVal pPerc As Double) As String
        Dim vPI As String
        Dim vPD As String
        ConvertePercHE = ""
        vPI = ""
        vPD = ""
        If pPerc = 0 Then
            ' Zero is returned directly as "0000", without running the digit arithmetic.
            ConvertePercHE = "0000"
            Exit Function
        End If
        ' Fix truncates toward zero, and the result is stored as text, so Len6 counts its digits.
        vPI = Fix(pPerc)
        ' Decimal arithmetic keeps the fraction of 12.7 as exactly 0.7, which gives the digit 7.
        ' In Double the fraction is 0.69999… and the first character would be 6.
        vPD = (CDec(pPerc) - CDec(vPI)) * 10
        ' Only the last three integer digits are kept, so 1234 becomes "234".
        If VB6Methods.Len6(vPI) > 3 Then
            vPI = Right(vPI, 3)
        End If
        ' String6 pads the integer part on the left to three digits, so "5" becomes "005".
        ' Left(vPD, 1) then supplies the single tenths digit.
        ConvertePercHE = VB6Methods.String6(3 - VB6Methods.Len6(vPI), "0") & vPI & Left(vPD, 1)
    End Function

    'Incluido novo campo Modificava Folga Fixo
    'Substituição do campo 'Modificava Folga Fixo' para MudaFlexFixo
    Public Sub Inclui(ByVal pObjeto As o77Horario)
        Dim vSQL As String

        vSQL = ""
        'Verifica se o set ja foi criado
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "Inclui", , ctErr)
        End If
        'aborta a funcao se nao definiu o tipo de banco que esta sendo utilizado
        If mTipoBanco = EBancoSQL.BancoNDefinido Then Err.Raise(1020, ctObj & "Inclui", , ctErr)
        'verifica se ja existe
        If BuscaChave(pObjeto.CodEmpHorario, pObjeto.CodHorario) Then
            mCodErro = 15
            Err.Raise(mCodErro, ctObj & "Inclui", , ctErr)
        End If

        ' The column list and the VALUES list below must stay in the same order. Interjornada
        ' comes before IntervPreAssinalado in both.
        vSQL = "INSERT INTO CPA_HORARIO("
        vSQL = vSQL & "CodEmpHorario,"
        vSQL = vSQL & "CodHorario,"
        vSQL = vSQL & "TurnoUnico,"
        vSQL = vSQL & "CHDiaria,"
        vSQL = vSQL & "RepousoSemanal,"
        vSQL = vSQL & "TipoCiclo,"
        vSQL = vSQL & "DiaSemanaInicioCiclo,"
        vSQL = vSQL & "Compensatoria,"
        vSQL = vSQL & "CodigoCJEF,"
        vSQL = vSQL & "Interjornada,"
        vSQL = vSQL & "IntervPreAssinalado,"
        vSQL = vSQL & "ValorDSR,"
        vSQL = vSQL & "IntervaloAdicional,"
        vSQL = vSQL & "DescontaIntervaloTunico,"
        vSQL = vSQL & "MudaFlexFixo)"
        vSQL = vSQL & " VALUES ("
        With pObjeto
            ' The $[ ], % and # prefixes are markers in the text handed to CR_Traduz. Text codes
            ' use $[ ], ValorDSR alone uses #, and the other columns use %.
            vSQL = vSQL & "$[" & .CodEmpHorario & "],"
            vSQL = vSQL & "$[" & .CodHorario & "],"
            vSQL = vSQL & "%" & .TurnoUnico & ","
            vSQL = vSQL & "%" & .CHDiaria & ","
            vSQL = vSQL & "%" & .RepousoSemanal & ","
            vSQL = vSQL & "%" & .TipoCiclo & ","
            vSQL = vSQL & "%" & .DiaSemanaInicioCiclo & ","
            vSQL = vSQL & "%" & .Compensatoria & ","
            vSQL = vSQL & "%" & .CodigoCJEF & ","
            vSQL = vSQL & "%" & .Interjornada & ","
            vSQL = vSQL & "%" & .IntervPreAssinalado & ","
            vSQL = vSQL & "#" & .ValorDSR & ","
            vSQL = vSQL & "%" & .IntervaloAdicional & ","
            '=================================================
            vSQL = vSQL & "%" & .DescontaIntervaloTunico & ","
            vSQL = vSQL & "%" & .MudaFlexFixo & ")"
            '=================================================
        End With

        With oSQL
            If .CR_Traduz(vSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, , ADODB.ExecuteOptionEnum.adOptionUnspecified)
            Else
                Err.Raise(1019, ctObj & "Inclui", .CR_MsgErro & vbNewLine _
                        & .CR_SQLGerado, ctErr)
            End If
        End With


    End Sub

    ' Funcao que altera o Objeto no banco
    Public Sub Edita(ByVal pObjeto As o77Horario)
        Dim vSQL As String

        vSQL = ""
        'Verifica se o set ja foi criado
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "Edita", , ctErr)
        End If
        'aborta a funcao se nao definiu o tipo de banco que esta sendo utilizado
        If mTipoBanco = EBancoSQL.BancoNDefinido Then Err.Raise(1020, ctObj & "Edita", , ctErr)
        'verifica se ja existia a chave, caso nao exista, impede a edicao
        If Not BuscaChave(pObjeto.CodEmpHorario, pObjeto.CodHorario) Then
            mCodErro = 45
            Err.Raise(mCodErro, ctObj & "Edita", , ctErr)
        End If

        With pObjeto
            vSQL = "UPDATE CPA_HORARIO SET "
            vSQL = vSQL & "TurnoUnico = %" & .TurnoUnico & ","
            vSQL = vSQL & "CHDiaria = %" & .CHDiaria & ","
            vSQL = vSQL & "RepousoSemanal =%" & .RepousoSemanal & ","
            vSQL = vSQL & "TipoCiclo =%" & .TipoCiclo & ","
            vSQL = vSQL & "DiaSemanaInicioCiclo =%" & .DiaSemanaInicioCiclo & ","
            vSQL = vSQL & "Compensatoria =%" & .Compensatoria & ","
            vSQL = vSQL & "CodigoCJEF =%" & .CodigoCJEF & ","
            vSQL = vSQL & "IntervPreAssinalado =%" & .IntervPreAssinalado & ","
            vSQL = vSQL & "Interjornada =%" & .Interjornada & ","
            vSQL = vSQL & "ValorDSR =#" & .ValorDSR & ","
            vSQL = vSQL & "IntervaloAdicional =%" & .IntervaloAdicional & ","
            '=====================
            vSQL = vSQL & "DescontaIntervaloTunico =%" & .DescontaIntervaloTunico & ","
            vSQL = vSQL & "MudaFlexFixo =%" & .MudaFlexFixo
            '=====================
            vSQL = vSQL & " WHERE CodEmpHorario =$[" & .CodEmpHorario & "]"
            vSQL = vSQL & " AND CodHorario =$[" & .CodHorario & "]"
        End With

        With oSQL
            If .CR_Traduz(vSQL, False) Then _
                mCnx.Execute(.CR_SQLGerado, , ADODB.ExecuteOptionEnum.adOptionUnspecified) Else _
                Err.Raise(1019, ctObj & "Edita", .CR_MsgErro & vbNewLine _
                        & .CR_SQLGerado, ctErr)
        End With

    End Sub

    ' Busca o objeto atraves da Chave
    Private Function BuscaChave(ByVal pCodEmp As String, ByVal pCodHorario As String) As Boolean
        Dim vSQL As String
        Dim vRst As ADODB.Recordset
        '
        vSQL = ""
        'Verifica se o set ja foi criado
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "BuscaChave", , ctErr)
        End If
        'aborta a funcao se nao definiu o tipo de banco que esta sendo utilizado
        If mTipoBanco = EBancoSQL.BancoNDefinido Then Err.Raise(1020, ctObj & "BuscaChave", , ctErr)

        vSQL = "SELECT * FROM CPA_HORARIO"
        vSQL = vSQL & " WHERE CodEmpHorario =$[" & pCodEmp & "]"
        vSQL = vSQL & " AND CodHorario =$[" & pCodHorario & "]"

        With oSQL
            If .CR_Traduz(vSQL, False) Then
                vRst = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, ctObj & "BuscaChave", .CR_MsgErro & vbNewLine _
                        & .CR_SQLGerado, ctErr)
            End If
        End With
        ' Only EOF is tested, and the row contents are not read.
        If vRst.EOF Then
            BuscaChave = False
        Else
            BuscaChave = True
        End If
        vRst.Close()
        vRst = Nothing
    End Function

    ' Exclui o objeto do Banco de Dados
    Public Sub Exclui(ByVal pObjeto As o77Horario)
        Dim vSQL As String

        vSQL = ""
        'Verifica se o set ja foi criado
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "Exclui", , ctErr)
        End If
        'aborta a funcao se nao definiu o tipo de banco que esta sendo utilizado
        If mTipoBanco = EBancoSQL.BancoNDefinido Then Err.Raise(1020, ctObj & "Exclui", , ctErr)
        With pObjeto
            vSQL = "DELETE FROM CPA_HORARIO "
            vSQL = vSQL & "WHERE CodEmpHorario =$[" & .CodEmpHorario & "]"
            vSQL = vSQL & " AND CodHorario =$[" & .CodHorario & "]"
        End With
        With oSQL
            If .CR_Traduz(vSQL, False) Then _
                mCnx.Execute(.CR_SQLGerado, , ADODB.ExecuteOptionEnum.adOptionUnspecified) Else _
                Err.Raise(1019, ctObj & "Exclui", .CR_MsgErro & vbNewLine _
                        & .CR_SQLGerado, ctErr)
        End With
        ' Runs after the CPA_HORARIO delete and removes every cycle and weekday row with the same
        ' company and code.
        ExcluiJornadas(pObjeto.CodEmpHorario, pObjeto.CodHorario)
    End Sub

    ''' <summary>
    ''' Reads the group behind a horario: group code, description, and monthly, weekly and daily
    ''' workload. It always returns a new o77GrupoHorario. When no row matches, that object keeps
    ''' its default field values. Only the first row is used.
    ''' </summary>
    Public Function BuscaHorarioBase(ByVal pCodEmp As String, ByVal pCodHorario As String) As o77GrupoHorario
        Dim vSQL As String
        Dim vRst As ADODB.Recordset
        Dim pGrpHorario As o77GrupoHorario
        vSQL = ""
        'Verifica se o set ja foi criado
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "BuscaHorarioBase", , ctErr)
        End If
        'aborta a funcao se nao definiu o tipo de banco que esta sendo utilizado
        If mTipoBanco = EBancoSQL.BancoNDefinido Then Err.Raise(1020, ctObj & "BuscaHorarioBase", , ctErr)
        pGrpHorario = New o77GrupoHorario
        vSQL = "SELECT * FROM RGL_HORARIO H, RGL_GRUPO_HORARIO GH"
        vSQL = vSQL & " WHERE H.CodEmpresa = GH.CodEmpresa"
        vSQL = vSQL & " AND H.CodGrupo = GH.CodGrupo"
        vSQL = vSQL & " AND H.CodEmpresa =$[" & pCodEmp & "]"
        vSQL = vSQL & " AND H.CodHorario =$[" & pCodHorario & "]"

        With oSQL
            If .CR_Traduz(vSQL, False) Then
                vRst = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, ctObj & "BuscaHorarioBase", .CR_MsgErro & vbNewLine _
                        & .CR_SQLGerado, ctErr)
            End If
        End With
        ' Fields are copied only when a row exists. Otherwise the empty object created above is
        ' returned.
        If Not vRst.EOF Then
            pGrpHorario.CodGrupo = vRst.Fields("CodGrupo").Value
            pGrpHorario.Descricao = "" & vRst.Fields("Descricao").Value
            pGrpHorario.CHMensal = 0 & vRst.Fields("CHMensal").Value
            pGrpHorario.CHSemanal = 0 & vRst.Fields("CHSemanal").Value
            pGrpHorario.CHDiaria = 0 & vRst.Fields("CHDiaria").Value
        End If
        vRst.Close()
        vRst = Nothing
        BuscaHorarioBase = pGrpHorario
    End Function

    'Função que busca a ocorrencia de uma data no calendario do horario
    Public Function DiaCalendario(ByVal pCodEmp As String, ByVal pCodGrupo As String, ByVal pData As String) As Short
        Dim vSQL As String
        Dim vRst As ADODB.Recordset

        vSQL = ""
        DiaCalendario = 0
        'Verifica se o set ja foi criado
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "DiaCalendario", , ctErr)
        End If
        'aborta a funcao se nao definiu o tipo de banco que esta sendo utilizado
        If mTipoBanco = EBancoSQL.BancoNDefinido Then Err.Raise(1020, ctObj & "DiaCalendario", , ctErr)

        vSQL = "SELECT * FROM RGL_HORARIO_CALENDARIO "
        vSQL = vSQL & "WHERE CodEmpresa =$[" & pCodEmp & "]"
        vSQL = vSQL & " AND CodGrupo =$[" & pCodGrupo & "]"
        vSQL = vSQL & " AND Dia = @" & pData

        With oSQL
            If .CR_Traduz(vSQL, False) Then
                vRst = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, ctObj & "DiaCalendario", .CR_MsgErro & vbNewLine _
                        & .CR_SQLGerado, ctErr)
            End If
        End With
        If Not vRst.EOF Then
            DiaCalendario = 0 & vRst.Fields("TipoOcorrencia").Value
        End If
        vRst.Close()
        vRst = Nothing
    End Function

    'coloquei para buscar o proximo codigo CJEF na alteração
    'para inserir o proximo disponivel
    Public Function ProximoCJEF() As Short
        Dim vSQL As String
        Dim vRst As ADODB.Recordset

        vSQL = ""
        ProximoCJEF = -1
        'Verifica se o set ja foi criado
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "ProximoCJEF", , ctErr)
        End If
        'aborta a funcao se nao definiu o tipo de banco que esta sendo utilizado
        If mTipoBanco = EBancoSQL.BancoNDefinido Then Err.Raise(1020, ctObj & "ProximoCJEF", , ctErr)

        vSQL = "SELECT MAX(CodigoCJEF) as M FROM CPA_HORARIO"

        With oSQL
            If .CR_Traduz(vSQL, False) Then
                vRst = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, ctObj & "ProximoCJEF", .CR_MsgErro & vbNewLine _
                        & .CR_SQLGerado, ctErr)
            End If
        End With
        If Not vRst.EOF Then
            If VB6VariantMethods.IsNull6(vRst.Fields("m").Value) Then
                ProximoCJEF = 1
            Else
                ProximoCJEF = vRst.Fields("m").Value + 1
            End If
        End If
        vRst.Close()
        vRst = Nothing
    End Function

    ''' <summary>
    ''' Finds a horario through the employing company. EMPRESA_DESCRITOR maps pCodEmpresa
    ''' (dcrCodEmpresa) to the company that owns the horarios (dcrCodEmpHorar). When nothing
    ''' matches, it returns a new o77Horario whose CodHorario is also left unset. The description
    ''' fields are never filled here.
    ''' </summary>
    Public Function BuscaHorario(ByVal pCodEmpresa As String, ByVal pCodHorario As String) As o77Horario
        Dim vRst As ADODB.Recordset
        Dim pHorario As o77Horario
        pHorario = New o77Horario
        Dim vSQL As String
        vSQL = "SELECT J.*,H.CodGrupo FROM CPA_HORARIO J,RGL_HORARIO H,EMPRESA_DESCRITOR ED WHERE H.CodEmpresa=J.CodEmpHorario AND J.CodEmpHorario=ED.dcrCodEmpHorar AND J.CodHorario=H.CodHorario AND ED.dcrCodEmpresa = $[" & pCodEmpresa & "] AND J.CodHorario = $[" & pCodHorario & "]"

        With oSQL
            If .CR_Traduz(vSQL, False) Then
                vRst = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, ctObj & "MontaJornada", .CR_MsgErro & vbNewLine _
                        & .CR_SQLGerado, ctErr)
            End If
        End With

        If Not vRst.EOF Then
            With pHorario
                .CodEmpHorario = "" & vRst.Fields("CodEmpHorario").Value
                .CodGrupo = "" & vRst.Fields("CodGrupo").Value
                ' Taken from the parameter instead of the row. The WHERE clause makes the two
                ' equal.
                .CodHorario = pCodHorario
                .CodigoCJEF = 0 & vRst.Fields("CodigoCJEF").Value
                .CHDiaria = 0 & vRst.Fields("CHDiaria").Value
                .Compensatoria = 0 & vRst.Fields("Compensatoria").Value
                .TipoCiclo = 0 & vRst.Fields("TipoCiclo").Value
                .DiaSemanaInicioCiclo = 0 & vRst.Fields("DiaSemanaInicioCiclo").Value
                .TurnoUnico = 0 & vRst.Fields("TurnoUnico").Value
                .IntervPreAssinalado = 0 & vRst.Fields("IntervPreAssinalado").Value
                .Interjornada = 0 & vRst.Fields("Interjornada").Value
                .RepousoSemanal = 0 & vRst.Fields("RepousoSemanal").Value
                .ValorDSR = 0 & vRst.Fields("ValorDSR").Value
                .IntervaloAdicional = 0 & vRst.Fields("IntervaloAdicional").Value
                .DescontaIntervaloTunico = 0 & vRst.Fields("DescontaIntervaloTunico").Value
                .MudaFlexFixo = 0 & vRst.Fields("MudaFlexFixo").Value
            End With
        End If
        vRst.Close()
        vRst = Nothing
        BuscaHorario = pHorario
    End Function

    ''' <summary>
    ''' Writes one jornada keyed by company, horario, Ciclo and DiaSemana. It selects that key
    ''' first. If no row exists it INSERTs every column, and otherwise it UPDATEs the non-key
    ''' columns. Calling it again with the same key therefore never creates a second row through
    ''' this path.
    ''' </summary>
    Public Sub EditaJornada(ByVal pCodEmpHorar As String, ByVal pCiclo As o77HorarioJornada)
        Dim vRst As ADODB.Recordset
        Dim vSQL As String
        vSQL = ""
        'Verifica se o set ja foi criado
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "EditaJornada", , ctErr)
        End If
        'aborta a funcao se nao definiu o tipo de banco que esta sendo utilizado
        If mTipoBanco = EBancoSQL.BancoNDefinido Then Err.Raise(1020, ctObj & "EditaJornada", , ctErr)

        vSQL = "SELECT * FROM CPA_HORARIO_JORNADA"
        vSQL = vSQL & " WHERE CodEmpHorario =$[" & pCodEmpHorar & "]"
        vSQL = vSQL & " AND CodHorario =$[" & pCiclo.CodHorario & "]"
        vSQL = vSQL & " AND Ciclo =%" & pCiclo.Ciclo
        vSQL = vSQL & " AND DiaSemana =%" & pCiclo.DiaSemana

        With oSQL
            If .CR_Traduz(vSQL, False) Then
                vRst = mCnx.Execute(.CR_SQLGerado, , 0)
            Else

                Err.Raise(1019, ctObj & "EditaJornada", .CR_MsgErro & vbNewLine _
                        & .CR_SQLGerado, ctErr)
            End If
        End With
        ' EOF means this cycle and weekday has no row yet, so the INSERT branch is built.
        If vRst.EOF Then
            'inclui
            vSQL = "INSERT INTO CPA_HORARIO_JORNADA("
            vSQL = vSQL & "CodEmpHorario,"
            vSQL = vSQL & "CodHorario,"
            vSQL = vSQL & "Ciclo,"
            vSQL = vSQL & "DiaSemana,"
            vSQL = vSQL & "Turno1Inicio,"
            vSQL = vSQL & "Turno1Fim,"
            vSQL = vSQL & "Turno2Inicio,"
            vSQL = vSQL & "Turno2Fim,"
            vSQL = vSQL & "Folga,"
            vSQL = vSQL & "DispensaCalendario,"
            vSQL = vSQL & "Interv1Ini,"
            vSQL = vSQL & "Interv1fim,"
            vSQL = vSQL & "Interv2Ini,"
            vSQL = vSQL & "Interv2fim,"
            vSQL = vSQL & "DurInterv1,"
            vSQL = vSQL & "DurInterv2,"
            vSQL = vSQL & "TipoIntervalo1,"
            vSQL = vSQL & "TipoIntervalo2,"
            vSQL = vSQL & "TUHorasTrab,"
            vSQL = vSQL & "TUInterv)"
            vSQL = vSQL & " VALUES ("
            With pCiclo
                vSQL = vSQL & "$[" & pCodEmpHorar & "],"
                vSQL = vSQL & "$[" & .CodHorario & "],"
                vSQL = vSQL & "%" & .Ciclo & ","
                vSQL = vSQL & "%" & .DiaSemana & ","
                vSQL = vSQL & "%" & .T1Inicio & ","
                vSQL = vSQL & "%" & .T1Fim & ","
                vSQL = vSQL & "%" & .T2Inicio & ","
                vSQL = vSQL & "%" & .T2Fim & ","
                vSQL = vSQL & "%" & .Folga & ","
                vSQL = vSQL & "%" & .DispensaCalendario & ","
                vSQL = vSQL & "%" & .Interv1Ini & ","
                vSQL = vSQL & "%" & .Interv1fim & ","
                vSQL = vSQL & "%" & .Interv2Ini & ","
                vSQL = vSQL & "%" & .Interv2fim & ","
                vSQL = vSQL & "%" & .DurInterv1 & ","
                vSQL = vSQL & "%" & .DurInterv2 & ","
                vSQL = vSQL & "%" & .TipoIntervalo1 & ","
                vSQL = vSQL & "%" & .TipoIntervalo2 & ","
                vSQL = vSQL & "%" & .TUHorasTrab & ","
                vSQL = vSQL & "%" & .TUInterv & ")"
            End With
        Else
            'Edita
            With pCiclo
                vSQL = "UPDATE CPA_HORARIO_JORNADA SET "
                vSQL = vSQL & "Turno1Inicio = %" & .T1Inicio & ","
                vSQL = vSQL & "Turno1Fim = %" & .T1Fim & ","
                vSQL = vSQL & "Turno2Inicio = %" & .T2Inicio & ","
                vSQL = vSQL & "Turno2Fim = %" & .T2Fim & ","
                vSQL = vSQL & "Folga =%" & .Folga & ","
                vSQL = vSQL & "DispensaCalendario = %" & .DispensaCalendario & ","
                vSQL = vSQL & "Interv1Ini = %" & .Interv1Ini & ","
                vSQL = vSQL & "Interv1fim = %" & .Interv1fim & ","
                vSQL = vSQL & "Interv2Ini = %" & .Interv2Ini & ","
                vSQL = vSQL & "Interv2fim = %" & .Interv2fim & ","
                vSQL = vSQL & "DurInterv1 = %" & .DurInterv1 & ","
                vSQL = vSQL & "DurInterv2 = %" & .DurInterv2 & ","
                vSQL = vSQL & "TipoIntervalo1 = %" & .TipoIntervalo1 & ","
                vSQL = vSQL & "TipoIntervalo2 = %" & .TipoIntervalo2 & ","
                vSQL = vSQL & "TUHorasTrab = %" & .TUHorasTrab & ","
                vSQL = vSQL & "TUInterv = %" & .TUInterv
                '=================================================
                vSQL = vSQL & " WHERE CodEmpHorario =$[" & pCodEmpHorar & "]"
                vSQL = vSQL & " AND CodHorario =$[" & .CodHorario & "]"
                vSQL = vSQL & " AND Ciclo =%" & .Ciclo
                vSQL = vSQL & " AND DiaSemana =%" & .DiaSemana
            End With
        End If
        ' The lookup recordset is closed before the INSERT or UPDATE runs on the same connection.
        vRst.Close()

        With oSQL
            If .CR_Traduz(vSQL, False) Then _
                mCnx.Execute(.CR_SQLGerado, , ADODB.ExecuteOptionEnum.adOptionUnspecified) Else _
                Err.Raise(1019, ctObj & "EditaJornada", .CR_MsgErro & vbNewLine _
                        & .CR_SQLGerado, ctErr)
        End With

        vRst = Nothing
    End Sub

    ''' <summary>
    ''' Returns all jornada rows of a horario, ordered by Ciclo and then DiaSemana. Only the shift
    ''' times, Folga and DispensaCalendario are filled. The interval and TU fields keep their
    ''' defaults, unlike in GetJornadaDia. When there are no rows the result is an empty Collection.
    ''' Errors are raised to the caller.
    ''' </summary>
    Public Function GetJornadas(ByVal pCodEmpresa As String, ByVal pCodHorario As String) As Collection
        Dim vRst As ADODB.Recordset
        Dim vCols As New Collection
        Dim vCiclo As o77HorarioJornada
        Dim vSQL As String

        vSQL = ""
        'Verifica se o set ja foi criado
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "GetCiclos", , ctErr)
        End If
        'aborta a funcao se nao definiu o tipo de banco que esta sendo utilizado
        If mTipoBanco = EBancoSQL.BancoNDefinido Then Err.Raise(1020, ctObj & "GetCiclos", , ctErr)
        Err.Clear()
        vSQL = "SELECT * FROM CPA_HORARIO_JORNADA"
        vSQL = vSQL & " WHERE CodEmpHorario=$[" & pCodEmpresa & "]"
        vSQL = vSQL & " AND CodHorario = $[" & pCodHorario & "]"
        vSQL = vSQL & " ORDER BY Ciclo, DiaSemana "

        With oSQL
            If .CR_Traduz(vSQL, False) Then
                vRst = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, ctObj & "GetCiclos", .CR_MsgErro & vbNewLine _
                           & .CR_SQLGerado, ctErr)
            End If
        End With
        ' Each row becomes a new o77HorarioJornada, added in query order, so the collection
        ' follows Ciclo and then DiaSemana.
        Do While Not vRst.EOF
            vCiclo = New o77HorarioJornada
            With vCiclo
                .CodHorario = "" & vRst.Fields("CodHorario").Value
                .Ciclo = 0 & vRst.Fields("Ciclo").Value
                .DiaSemana = 0 & vRst.Fields("DiaSemana").Value
                .T1Inicio = 0 & vRst.Fields("Turno1Inicio").Value
                .T1Fim = 0 & vRst.Fields("Turno1Fim").Value
                .T2Inicio = 0 & vRst.Fields("Turno2Inicio").Value
                .T2Fim = 0 & vRst.Fields("Turno2Fim").Value
                .Folga = 0 & vRst.Fields("Folga").Value
                .DispensaCalendario = 0 & vRst.Fields("DispensaCalendario").Value
            End With
            vCols.Add(vCiclo)
            vRst.MoveNext()
            VB6Methods.DoEvents6()
        Loop
        vRst.Close()
        vRst = Nothing
        GetJornadas = vCols
    End Function

    ''' <summary>
    ''' Deletes every cycle and weekday row of one horario. Exclui calls it after removing the
    ''' CPA_HORARIO row.
    ''' </summary>
    Public Sub ExcluiJornadas(ByVal pCodEmpresa As String, ByVal pCodHorario As String)
        Dim vSQL As String

        vSQL = ""
        'Verifica se o set ja foi criado
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "ExcluiJornadas", , ctErr)
        End If
        'aborta a funcao se nao definiu o tipo de banco que esta sendo utilizado
        If mTipoBanco = EBancoSQL.BancoNDefinido Then Err.Raise(1020, ctObj & "ExcluiJornadas", , ctErr)
        Err.Clear()
        vSQL = "DELETE FROM CPA_HORARIO_JORNADA"
        vSQL = vSQL & " WHERE CodEmpHorario=$[" & pCodEmpresa & "]"
        vSQL = vSQL & " AND CodHorario = $[" & pCodHorario & "]"

        With oSQL
            If .CR_Traduz(vSQL, False) Then
                mCnx.Execute(.CR_SQLGerado, , ADODB.ExecuteOptionEnum.adOptionUnspecified)
            Else

                Err.Raise(1019, ctObj & "ExcluiJornadas", .CR_MsgErro & vbNewLine _
                        & .CR_SQLGerado, ctErr)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns the single jornada for a cycle and weekday, with every column filled. If no row
    ''' matches, it returns a new empty o77HorarioJornada.
    ''' </summary>
    Public Function GetJornadaDia(ByVal pCodEmpresa As String, ByVal pCodHorario As String, ByVal pCiclo As Short, ByVal pDia As Short) As o77HorarioJornada
        Dim vRst As ADODB.Recordset
        Dim vJornada As o77HorarioJornada
        Dim vSQL As String
        Dim vCiclo As Short

        vSQL = ""
        'Verifica se o set ja foi criado
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "GetJornadaDia", , ctErr)
        End If
        'aborta a funcao se nao definiu o tipo de banco que esta sendo utilizado
        If mTipoBanco = EBancoSQL.BancoNDefinido Then Err.Raise(1020, ctObj & "GetJornadaDia", , ctErr)
        Err.Clear()
        vJornada = New o77HorarioJornada
        ' A cycle of 0 is read as cycle 1, so GetJornadaDia(e, h, 0, d) returns the same row as
        ' GetJornadaDia(e, h, 1, d).
        If pCiclo = 0 Then
            vCiclo = 1
        Else
            vCiclo = pCiclo
        End If
        vSQL = "SELECT * FROM CPA_HORARIO_JORNADA"
        vSQL = vSQL & " WHERE CodEmpHorario=$[" & pCodEmpresa & "]"
        vSQL = vSQL & " AND CodHorario = $[" & pCodHorario & "]"
        vSQL = vSQL & " AND Ciclo =%" & vCiclo
        vSQL = vSQL & " AND DiaSemana =%" & pDia

        With oSQL
            If .CR_Traduz(vSQL, False) Then
                vRst = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, ctObj & "GetJornadaDia", .CR_MsgErro & vbNewLine _
                           & .CR_SQLGerado, ctErr)
            End If
        End With
        If Not vRst.EOF Then
            With vJornada
                .CodHorario = "" & vRst.Fields("CodHorario").Value
                .Ciclo = 0 & vRst.Fields("Ciclo").Value
                .DiaSemana = 0 & vRst.Fields("DiaSemana").Value
                .T1Inicio = 0 & vRst.Fields("Turno1Inicio").Value
                .T1Fim = 0 & vRst.Fields("Turno1Fim").Value
                .T2Inicio = 0 & vRst.Fields("Turno2Inicio").Value
                .T2Fim = 0 & vRst.Fields("Turno2Fim").Value
                .Folga = 0 & vRst.Fields("Folga").Value
                .DispensaCalendario = 0 & vRst.Fields("DispensaCalendario").Value
                .DurInterv1 = 0 & vRst.Fields("DurInterv1").Value
                .DurInterv2 = 0 & vRst.Fields("DurInterv2").Value
                .Interv1Ini = 0 & vRst.Fields("Interv1Ini").Value
                .Interv1fim = 0 & vRst.Fields("Interv1fim").Value
                .Interv2Ini = 0 & vRst.Fields("Interv2Ini").Value
                .Interv2fim = 0 & vRst.Fields("Interv2fim").Value
                .TipoIntervalo1 = 0 & vRst.Fields("TipoIntervalo1").Value
                .TipoIntervalo2 = 0 & vRst.Fields("TipoIntervalo2").Value
                .TUHorasTrab = 0 & vRst.Fields("TUHorasTrab").Value
                .TUInterv = 0 & vRst.Fields("TUInterv").Value
            End With
        End If
        vRst.Close()
        vRst = Nothing
        GetJornadaDia = vJornada
    End Function

    ''' <summary>
    ''' Parses typed time text into minutes since midnight. Blank text, the masked-empty "  :  ",
    ''' and out-of-range values give 0.
    ''' </summary>
    Public Function ConvHora2Inteiro(ByVal pHora As String) As Short
        Dim vHora As String
        Dim vHH As Short
        Dim vMM As Short
        ConvHora2Inteiro = 0
        vHora = ""
        If Trim(pHora) = "" Or pHora = "  :  " Then
            ConvHora2Inteiro = 0
            Exit Function
        End If
        'informou apenas 1 caracter-Exemplo: 9
        If VB6Methods.Len6(pHora) = 1 Then
            ' A single digit is an hour: "9" becomes "09:00", which is 540 minutes.
            vHora = "0" & pHora & ":" & "00"
            ' 1 - informou 2 caracteres Exemplo: 12
        ElseIf VB6Methods.Len6(pHora) = 2 Then
            ' Two digits are an hour: "12" becomes "12:00", which is 720 minutes.
            vHora = pHora & ":" & "00"
        ElseIf VB6Methods.Len6(pHora) < 5 Then
            'informou 3 caracteres Exemplo: 10.2
            If Mid(pHora, 3, 1) = ":" Then
                ' Text of three or four characters with a colon in third place, such as "10:", has
                ' no minutes and gives 0.
                ConvHora2Inteiro = 0
                Exit Function
            ElseIf Mid(pHora, 2, 1) = ":" Then
                ' A colon in second place lacks the leading zero: "1:30" becomes "01:30", which is
                ' 90 minutes.
                vHora = "0" & pHora
            Else
                'informou 2 caracteres minutos Exemplo: 1022
                vHora = Left(pHora, 2) & ":" & Right(pHora, 2)
            End If
        Else
            ' Text of five or more characters is cut to five, so "08:15:30" reads as "08:15",
            ' which is 495 minutes.
            If VB6Methods.Len6(pHora) > 5 Then
                vHora = Left(pHora, 5)
            Else
                vHora = pHora
            End If
        End If

        ' Hours come from the first two characters and minutes from the last two. Non-digit text
        ' there raises a conversion error. "930" was turned into "93:30" above, and the hour 93
        ' fails the range check, so it gives 0.
        vHH = Left(vHora, 2)
        vMM = Right(vHora, 2)
        If vHH < 0 Or vHH > 24 Then
            ConvHora2Inteiro = 0
            Exit Function
        End If
        If vMM < 0 Or vMM > 59 Then
            ConvHora2Inteiro = 0
            Exit Function
        End If

        ' 24 is accepted only as the end of the day. Its minutes are forced to 0, so "24:30" gives
        ' 1440.
        If vHH = 24 Then vMM = 0
        ' For example, "10:22" gives 10 * 60 + 22 = 622.
        ConvHora2Inteiro = vHH * 60 + vMM
    End Function

    ''' <summary>
    ''' Returns True only when the trimmed text, cut to five characters, has at least four
    ''' characters, an hour of 0 to 24 in the first two, and minutes of 0 to 59 in the last two. 24
    ''' is allowed only as 24:00. "0830" and "08:30" pass, while "24:01" and "930" fail.
    ''' </summary>
    Public Function ValidaHora(ByVal pHora As String) As Boolean
        Dim vHH As Short
        Dim vMM As Short
        Dim vHora As String
        vHora = Trim(pHora)
        ValidaHora = False
        If VB6Methods.Len6(Trim(vHora)) > 5 Then
            vHora = Left(Trim(pHora), 5)
        End If
        If VB6Methods.Len6(Trim(vHora)) < 4 Then Exit Function
        vHH = Left(vHora, 2)
        vMM = Right(vHora, 2)
        If vHH < 0 Or vHH > 24 Then
            Exit Function
        End If
        If vMM < 0 Or vMM > 59 Then
            Exit Function
        End If
        If vHH = 24 And vMM > 0 Then
            Exit Function
        End If
        ValidaHora = True
    End Function

    ''' <summary>
    ''' Returns the group's calendar entries from pDataI to pDataF inclusive, ordered by day. Errors
    ''' are shown through oErr and the function returns Nothing instead of raising. The filled
    ''' collection is assigned only after every row has been read, so a failure partway through
    ''' returns Nothing, not a partial list.
    ''' </summary>
    Public Function BuscaCalendario(ByVal pCodEmp As String, ByVal pGrupo As String, ByVal pDataI As String, ByVal pDataF As String) As Collection
        On Error GoTo L_Erro
        Dim vSQL As String
        Dim vErro
        ' This local variable hides the class field mDset, so the field is left untouched.
        Dim mDset As ADODB.Recordset
        Dim mItem As o77DiaCalendario
        Dim pCalend As Collection
        pCalend = New Collection
        BuscaCalendario = Nothing
        If mCnx Is Nothing Then
            vErro = oErr.CR_ExibeErros(1002, "", mdErro, "Método: MontaSet", ctSim)
            Exit Function
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            vErro = oErr.CR_ExibeErros(1020, "", mdErro, "Método: MontaSet", ctSim)
            Exit Function
        End If

        vSQL = "SELECT * FROM RGL_HORARIO_CALENDARIO"
        vSQL = vSQL & " WHERE "
        vSQL = vSQL & " CodEmpresa =$[" & pCodEmp & "]"
        vSQL = vSQL & " AND CodGrupo =$[" & pGrupo & "]"
        vSQL = vSQL & " AND Dia >=  @" & pDataI & " AND Dia <= @" & pDataF
        vSQL = vSQL & " ORDER BY DIA"
        With oSQL
            If .CR_Traduz(vSQL, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                vErro = oErr.CR_ExibeErros(1019, _
                        .CR_MsgErro & vbNewLine & .CR_SQLGerado, _
                        mdErro, "Método: MontaSet", ctNao)
                Exit Function
            End If
        End With

        Do While Not mDset.EOF
            mItem = New o77DiaCalendario
            With mItem
                ' Both values are copied from the columns as they are, without the "" or 0 prefix
                ' used elsewhere.
                .Data = mDset.Fields("dia").Value
                .Ocorrencia = mDset.Fields("TipoOcorrencia").Value
            End With
            pCalend.Add(mItem)
            mDset.MoveNext()
            VB6Methods.DoEvents6()
        Loop
        BuscaCalendario = pCalend
L_Resume:
        ' Runs on both success and error, and closes the recordset only if it is still open.
        If Not mDset Is Nothing Then
            If mDset.State = ADODB.ObjectStateEnum.adStateOpen Then mDset.Close()
        End If
        mDset = Nothing
        Exit Function
L_Erro:
        vErro = oErr.CR_ExibeErros(Err.Number, Err.Description, mdErro, "Método: BuscaCalendario", ctNao)
        Resume L_Resume

    End Function

    ''' <summary>
    ''' Formats minutes as hours and minutes, padded with "0#". An empty pSep gives no separator, so
    ''' 75 becomes "0115". ":" is kept as is, and any other non-blank separator is replaced by ":".
    ''' Values of 0 or less give "00" plus the separator plus "00". Hours are not capped, so 1500
    ''' gives "25:00".
    ''' </summary>
    Public Function ConvInt2Hora(ByVal pMinutos As Short, Optional ByVal pSep As String = "") As String
        Dim vSep As String
        vSep = ""
        If Not Trim(pSep) = "" And Not pSep = ":" Then
            vSep = ":"
        Else
            vSep = pSep
        End If
        Select Case pMinutos
            Case Is <= 0
                ' Values of 0 or less all format as zero time; negative minutes are not shown.
                ConvInt2Hora = "00" & vSep & "00"
            Case Is < 60
                ConvInt2Hora = "00" & vSep & VB6Methods.Format6(pMinutos, "0#", 0, 0)
            Case Is >= 60
                ' Int of the Double quotient gives whole hours, and Mod gives the remaining
                ' minutes: 75 gives 1 and 15.
                ConvInt2Hora = VB6Methods.Format6(Int(pMinutos / 60), "0#", 0, 0) & vSep & VB6Methods.Format6(pMinutos Mod 60, "0#", 0, 0)
        End Select
    End Function

    ''' <summary>
    ''' Builds "H,MM" text and assigns it to a Double, so the conversion depends on the current
    ''' culture reading a comma as the decimal separator. With a comma culture, 75 minutes gives
    ''' 1.15 and 30 gives 0.3. The decimal part holds minutes, not fractions of an hour.
    ''' ConvQH2Inteiro reads this encoding back.
    ''' </summary>
    Public Function ConvInt2QH(ByVal pMinutos As Short) As Double
        Dim HH As Short
        If pMinutos < 60 Then
            ConvInt2QH = "0," & VB6Methods.Format6(pMinutos, "0#", 0, 0)
        Else
            HH = pMinutos \ 60
            ConvInt2QH = CStr(HH) & "," & VB6Methods.Format6(pMinutos Mod 60, "0#", 0, 0)
        End If
    End Function

    ''' <summary>
    ''' Uses the same hours.minutes encoding as ConvInt2QH. Values of 0 or less give 0, and minutes
    ''' under 10 are padded by hand: 5 gives "0,05", which is 0.05.
    ''' </summary>
    Public Function ConvMin2Hora(ByVal pMinutos As Short) As Double
        Select Case pMinutos
            Case Is <= 0
                ConvMin2Hora = 0
            Case Is < 60
                If pMinutos < 10 Then
                    ConvMin2Hora = "0,0" & CStr(pMinutos)
                Else
                    ConvMin2Hora = "0," & CStr(pMinutos)
                End If
            Case Is >= 60
                ConvMin2Hora = Int(pMinutos / 60) & "," & VB6Methods.Format6(pMinutos Mod 60, "0#", 0, 0)
        End Select
    End Function

    ''' <summary>
    ''' Reverses the hours.minutes encoding. The integer part is hours and the two decimal digits
    ''' are minutes, so 1.15 gives 60 + 15 = 75. CShort rounds the product, so a value such as
    ''' 14.99999… from binary arithmetic still gives 15. Inputs of 0 or less give 480, which is
    ''' eight hours, when pDefault is set, and 0 otherwise.
    ''' </summary>
    Public Function ConvQH2Inteiro(ByVal pHoras As Double, Optional ByVal pDefault As Boolean = False) As Short
        Dim HH As Short
        Dim MM As Short
        If pHoras > 0 Then
            HH = Int(pHoras)
            MM = CShort((pHoras - HH) * 100)
            ConvQH2Inteiro = HH * 60 + MM
        Else
            If pDefault Then
                ConvQH2Inteiro = 8 * 60
            Else
                ConvQH2Inteiro = 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Always returns an empty string.
    ''' </summary>
    Public Function GetDescricaoJornada() As String
        GetDescricaoJornada = ""
    End Function

    ''' <summary>
    ''' Maps cycle codes 1 to 5 to cycles of 7 to 35 days, which is the code times 7. Any other
    ''' code, including 0 and 6, returns "Normal". Carrega also treats "6" as no cycle filter.
    ''' </summary>
    Public Function GetTipoCiclo(ByVal pCodCiclo As Short) As String
        Dim mTipoCiclo As String
        mTipoCiclo = ""
        Select Case pCodCiclo
            Case 1 : mTipoCiclo = "7 dias"
            Case 2 : mTipoCiclo = "14 dias"
            Case 3 : mTipoCiclo = "21 dias"
            Case 4 : mTipoCiclo = "28 dias"
            Case 5 : mTipoCiclo = "35 dias"
            Case Else
                mTipoCiclo = "Normal"
        End Select
        GetTipoCiclo = mTipoCiclo
    End Function

    Private Sub Class_Initialize_VB6()
    End Sub

    ''' <summary>
    ''' Only drops the references. The caller's connection is neither closed nor otherwise changed
    ''' here.
    ''' </summary>
    Private Sub Class_Terminate_VB6()
        On Error Resume Next

        mDset = Nothing
        mCnx = Nothing

    End Sub

    ''' <summary>
    ''' Starts with no connection and with BancoNDefinido, so BDConexao and BDClasse must both be
    ''' set before the data methods run.
    ''' </summary>
    Public Sub New()

        mDescErro = ""
        mCnx = Nothing
        mDset = Nothing
        mTipoBanco = EBancoSQL.BancoNDefinido
        Class_Initialize_VB6()
    End Sub

    ''' <summary>
    ''' Runs Class_Terminate_VB6 to release the references to the connection and the recordset.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        Class_Terminate_VB6()
    End Sub

End Class
