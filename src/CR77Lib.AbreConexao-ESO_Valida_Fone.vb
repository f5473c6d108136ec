' Opens the database connection and records its details in the shared HSIS state, then validates
' the selected company's activation key and prepares per-company registry keys. CR_f77AbreConexao
' must run before CR_f77IniciaEmpresa, because the latter reads HSIS.BDClasse and HSIS.BDModelo
' set during connection. The query helpers run SQL on HSIS.BDConexao to probe columns, fetch
' course and supplier names, check users and number workstations. They trap errors with On Error
' and jump to a label that closes any open recordset before returning. The ESO_ helpers turn
' dates, decimal hours, text and phone numbers into fixed output forms.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports System.Reflection
Imports ADODB
Imports VB = Microsoft.VisualBasic

Partial Module CR77Lib


    ''' <summary>
    ''' Returns True only when the connection manager reports a registered connection, and every
    ''' HSIS field written below depends on that registration. pDirSistema chooses the longer
    ''' CR_AbreConexao overload, which also passes the report DSN.
    ''' </summary>
    Public Function CR_f77AbreConexao(ByVal pTipoCursor As Short, Optional ByVal pLoginSilencioso As Boolean = False, Optional ByVal pNroDSN As Short = 0, Optional ByVal pAddonB1 As Boolean = False, Optional ByVal pDirSistema As String = "", Optional ByVal pDSNRelatorios As String = "") As Boolean
        ' Estabelece uma conex?o com o Banco de Dados
        On Error GoTo L3
        ' lConta counts passes through ControleTentativaAberturaDSN and is not reset when the
        ' handler resumes there, so the check lConta < 3 allows at most three connection attempts.
        Dim lConta As Integer
        CR_f77AbreConexao = False
        HSIS.BDAberto = False
        ' WithNolock is cleared here and set again only for SQL Server, so other databases get no
        ' hint.
        HSIS.WithNolock = ""
        CR_oRegConexao = New CRCfgMgr80.CRRegConexao
ControleTentativaAberturaDSN:
        With oCnxMgr
            .CR_Versao = HSIS.VERSAO
            lConta = lConta + 1
            .CR_NroDSNSilencioso = pNroDSN

            ' When a command line was given and the login is interactive, the data source of the
            ' login already active is carried into the new attempt.
            If gsCommand.Trim <> "" And pLoginSilencioso = False Then
                If Not IsNothing(HConexLoginAtivo.FonteDados) Then oConexaoAtiva.FonteDados = HConexLoginAtivo.FonteDados
            End If

            If pDirSistema <> "" Then
                oConexaoAtiva = .CR_AbreConexao(pTipoCursor, pLoginSilencioso, oConexaoAtiva, pDirSistema, pDSNRelatorios, pAddonB1)
            Else
                oConexaoAtiva = .CR_AbreConexao(pTipoCursor, pLoginSilencioso, oConexaoAtiva, pAddonB1)
            End If

            ' No registration and no raised error means the manager gave up quietly, and the
            ' function leaves with False.
            If Not .CR_BDRegConexao Is Nothing Then
                HSIS.BDAberto = True
                HSIS.BDCnxString = .CR_BDCnxString
                HSIS.BDCnxStrRelat = .CR_BDCnxStrRelats
                HSIS.BDConexao = .CR_BDConexao
                ' ADO treats a CommandTimeout of 0 as waiting indefinitely for commands on this
                ' connection.
                HSIS.BDConexao.CommandTimeout = 0
                M_sRdUnc = ""
                CR_oRegConexao = .CR_BDRegConexao
                HSIS.BDClasse = CR_oRegConexao.TipoBD
                HSIS.BDMetodo = CR_oRegConexao.Metodo
                HSIS.BDDSN = CR_oRegConexao.FonteDados
                With CR_oRegConexao
                    Select Case HSIS.BDClasse
                        Case HConst.ConstBaseMSAccess
                            HSIS.BDModelo = "MS ACCESS"
                        Case HConst.ConstBaseOracle
                            HSIS.BDModelo = "ORACLE"
                        Case HConst.ConstBaseMSSQLSrv
                            HSIS.BDModelo = "MS SQL SERVER"
                            ' SQL Server is the only case that fills both the NOLOCK table hint
                            ' and the READ UNCOMMITTED prefix stored for later SQL text.
                            HSIS.WithNolock = " WITH (NOLOCK)"
                            M_sRdUnc = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;"
                            ' For any provider other than SQLOLEDB.1, the connection property at
                            ' index 86 must contain LANGUAGE=US_ENGLISH. Otherwise the user is
                            ' told to change the ODBC language, and End stops the whole
                            ' application.
                            If HSIS.BDConexao.Provider.ToUpper = "SQLOLEDB.1" Then
                                ' OK
                            ElseIf HSIS.BDConexao.Properties.Item(86).Value.ToString.ToUpper.IndexOf("LANGUAGE=US_ENGLISH") = -1 Then
                                MessageBox.Show("Para o correto funcionamento do sistema é necessário ajustar o idioma informado no cadastro da ODBC para 'Inglês' (English).", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End
                            End If
                        Case HConst.ConstBasePostgreSQL
                            HSIS.BDModelo = "POSTGRES"
                        Case HConst.ConstBaseSAPHana
                            HSIS.BDModelo = "SAP HANA"
                    End Select
                End With
            Else
                Exit Function
            End If
        End With

        CR_f77AbreConexao = True
        Exit Function

L3:
        'O logon é de um domínio não confiável e não pode ser usado com autenticação do Windows.
        'O usuário deve ser cadastrado no banco de dados ou a fonte de dados deve ser configurada sem autenticação integrada do Windows
        If Err.Number = -2147217843 Then
            ' Each of the two error numbers handled here shows its own message and resumes at L2,
            ' skipping any retry, so the function returns False.
            MessageBox.Show("O logon é de um domínio não confiável e não pode ser usado com autenticação do Windows." & vbCrLf & vbCrLf & "O usuário deve ser cadastrado no banco de dados ou a fonte de dados deve ser configurada sem autenticação integrada do Windows", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Resume L2
        End If

        'Nome da Fonte de Dados cadastrada no Humanus não corresponde com nenhuma ODBC existente.
        'Verifique se o nome da fonte de dados informado no cadastrado está igual a ODBC selecionada e tente novamente.
        If Err.Number = -2147467259 Then
            MessageBox.Show("Nome da Fonte de Dados cadastrada no Humanus não corresponde com nenhuma ODBC existente." & vbCrLf & vbCrLf & "Verifique se o nome da fonte de dados informado no cadastrado está igual a ODBC selecionada e tente novamente.", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Resume L2
        End If


        ' Any other error is shown and, while no registration exists, restarts at the label. First
        ' failure (lConta 1) retries, second (2) retries, third (3) falls to L2 and returns False.
        CR_s77ExibeMsg(Err, "Abertura de Conexão")
        If oCnxMgr.CR_BDRegConexao Is Nothing Then
            If lConta < 3 Then
                Resume ControleTentativaAberturaDSN
            End If
        End If
        Resume L2

L2:
    End Function

    ''' <summary>
    ''' Returns True only when the company is found, its name matches, its key validates,
    ''' initialization parameters load and the registry path is prepared.
    ''' </summary>
    Public Function CR_f77IniciaEmpresa() As Boolean
        ' Verifica chave de ativação integridade do BD da Empresa
        On Error GoTo L3
        Dim CR_nRet As Short
        Dim CR_sStr As String = ""
        Dim CR_oSel As New CREmpMgr80.CRGerenciadorEmpresas
        Dim inR_oLic As New CRLicMgr80.CRLicencaUso
        Dim pLicencaTamanho As String = ""

        CR_f77IniciaEmpresa = False

        Dim dtLimiteVal As Date
        Dim RegkObj, RegkObjLocal As Microsoft.Win32.RegistryKey

        With CR_oSel
            SetaConexao(.CR_BDConexao)
            .CR_BDClasse = HSIS.BDClasse
            .CR_CodEmpresa = HSIS.CodEmpresa
            .CR_TotalSet = False
            .CR_BuscaEmpresas()
            ' A nonzero CR_Retorno takes the empty Else branch and returns False with no message.
            If .CR_Retorno = 0 Then
                ' The stored corporate name and HSIS.NomeEmpresa are compared case-insensitively,
                ' and a mismatch shows message 726 and returns False.
                If UCase(.CR_RazaoSocial) <> UCase(HSIS.NomeEmpresa) Then
                    ' Esta acontecendo quando a licença é multiempresa e algum programa não utiliza corretamente
                    ' o padrão de empresa - programador deve corrigir o código.
                    CR_nRet = oErr.CR_ExibeErros(726, "", 16, "Inicialização", 1)
                Else
                    pLicencaTamanho = ""
                    With CR_oLicencaUso
                        ' Nine single characters are taken from fixed positions of the license
                        ' text, in a fixed non-sequential order, and joined. Mid returns empty
                        ' text for a position past the end of a short license.
                        pLicencaTamanho = CStr(Microsoft.VisualBasic.Mid(.CR_Licenca, 11, 1)) & CStr(Microsoft.VisualBasic.Mid(.CR_Licenca, 10, 1)) & CStr(Microsoft.VisualBasic.Mid(.CR_Licenca, 14, 1))
                        pLicencaTamanho = pLicencaTamanho & CStr(Microsoft.VisualBasic.Mid(.CR_Licenca, 17, 1)) & CStr(Microsoft.VisualBasic.Mid(.CR_Licenca, 12, 1)) & CStr(Microsoft.VisualBasic.Mid(.CR_Licenca, 15, 1))
                        pLicencaTamanho = pLicencaTamanho & CStr(Microsoft.VisualBasic.Mid(.CR_Licenca, 18, 1)) & CStr(Microsoft.VisualBasic.Mid(.CR_Licenca, 13, 1)) & CStr(Microsoft.VisualBasic.Mid(.CR_Licenca, 16, 1))
                    End With

                    ' The key is first checked against the company name joined with "*@" and those
                    ' nine characters. If that fails and today is after the fixed cutoff date, the
                    ' company is rejected with message 286 and NroChaveEmpresa -1.
                    If Not oLib.CR_f77ValidaChaveAtivacao(.CR_RazaoSocial & "*@" & pLicencaTamanho, 77, .CR_ChaveAtivacao) Then
                        dtLimiteVal = VBLibrary.VB6Methods.CDate6(VBLibrary.VB6Methods.Format6("31/07/2013", "dd/mm/yyyy", 0, 0))
                        If VBLibrary.VB6VariantMethods.DateDiff6("d", dtLimiteVal, Today, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) > 0 Then
                            CR_nRet = oErr.CR_Msg(286, 16, "Seleção de Empresa (Ln)")
                            HSIS.NroChaveEmpresa = -1
                            Exit Function
                        Else
                            ' Up to the cutoff date, a key validated against the bare company name
                            ' is still accepted.
                            If Not oLib.CR_f77ValidaChaveAtivacao(.CR_RazaoSocial, 77, .CR_ChaveAtivacao) Then
                                CR_nRet = oErr.CR_Msg(286, 16, "Seleção de Empresa (La)")
                                HSIS.NroChaveEmpresa = -1
                                Exit Function
                            End If
                            HSIS.NroChaveEmpresa = .CR_ChaveAtivacao
                        End If
                    Else
                        HSIS.NroChaveEmpresa = .CR_ChaveAtivacao
                    End If
                    ' Initialization parameters must load before the registry is touched, and a
                    ' failure returns False.
                    If CR_f76LeParamInicializacao() = False Then
                        Exit Function
                    End If
                    ' Each level of the chain (application key, version, database model, company
                    ' code) is opened for writing, created when missing, and closed before the
                    ' next level is opened. The model level uses HSIS.BDModelo, filled by
                    ' CR_f77AbreConexao.
                    RegkObj = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE", True)

                    RegkObjLocal = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\\Humanus", True)
                    If IsNothing(RegkObjLocal) Then
                        RegkObj.CreateSubKey("Humanus").Close()
                    Else
                        RegkObjLocal.Close()
                    End If
                    If Not IsNothing(RegkObj) Then RegkObj.Close()
                    RegkObj = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\\Humanus", True)
                    RegkObjLocal = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\\Humanus\\" & HSIS.VERSAO, True)
                    If IsNothing(RegkObjLocal) Then
                        RegkObj.CreateSubKey(HSIS.VERSAO).Close()
                    Else
                        RegkObjLocal.Close()
                    End If
                    If Not IsNothing(RegkObj) Then RegkObj.Close()
                    RegkObj = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\\Humanus\\" & HSIS.VERSAO, True)
                    RegkObjLocal = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\\Humanus\\" & HSIS.VERSAO & "\\" & HSIS.BDModelo, True)

                    If IsNothing(RegkObjLocal) Then
                        RegkObj.CreateSubKey(HSIS.BDModelo).Close()
                    Else
                        RegkObjLocal.Close()
                    End If
                    If Not IsNothing(RegkObj) Then RegkObj.Close()
                    RegkObj = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\\Humanus\\" & HSIS.VERSAO & "\\" & HSIS.BDModelo, True)
                    RegkObjLocal = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\\Humanus\\" & HSIS.VERSAO & "\\" & HSIS.BDModelo & "\\" & HSIS.CodEmpresa, True)
                    If IsNothing(RegkObjLocal) Then
                        RegkObj.CreateSubKey(HSIS.CodEmpresa).Close()
                    Else
                        RegkObjLocal.Close()
                    End If
                    If Not IsNothing(RegkObj) Then RegkObj.Close()
                    RegkObj = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\\Humanus\\" & HSIS.VERSAO & "\\" & HSIS.BDModelo & "\\" & HSIS.CodEmpresa, True)
                    If Not IsNothing(RegkObj) Then
                        ' DataSelecao holds today's date as dd/mm/yyyy text under the company's
                        ' key.
                        RegkObj.SetValue("DataSelecao", VBLibrary.VB6Methods.Format6(Today, "dd/mm/yyyy", 0, 0))
                        RegkObj.Close()
                    End If

                    With oModObj
                        .CR_CodEmpresa = HSIS.CodEmpresa
                    End With

                    oLogin.CR_CodEmpresa = HSIS.CodEmpresa
                    HSIS.NomeEmpresa = oLib.CR_fQuoteEmpNome(HSIS.NomeEmpresa)

                    CR_f77IniciaEmpresa = True
                End If
            Else
            End If
        End With
L1:
        Exit Function
L3:
        ' Error 360 resumes at the statement after the failing one. Every other error is shown and
        ' exits through L1, leaving the result False.
        If Err.Number = 360 Then Resume Next
        CR_nRet = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Seleção de Empresa", 0)
        Resume L1

    End Function
    ''' <summary>
    ''' Probes by running SELECT column FROM table, so any failure, not only a missing column or
    ''' table, yields False.
    ''' </summary>
    Function f77ExisteColunaTabela(ByVal pTabela As String, ByVal pColuna As String) As Boolean
        'Função para identificar se coluna existe na tabela pedida
        On Error GoTo L1
        Dim sSQL As String = ""
        Dim oRs As Recordset

        sSQL = "SELECT " & pColuna & " FROM " & pTabela

        oRs = HSIS.BDConexao.Execute(sSQL)

        f77ExisteColunaTabela = True

L0:
        If Not oRs Is Nothing Then oRs.Close()
        oRs = Nothing

        Exit Function
L1:
        f77ExisteColunaTabela = False
        Resume L0
    End Function
    ''' <summary>
    ''' Joins external courses with the supplier portfolio on company, provider and course, limited
    ''' to the company in P_EmpPrest. It returns the portfolio title of the first matching row, or
    ''' "" when none match.
    ''' </summary>
    Public Function f77BuscaTRNCursoExternoDenom(ByVal pCodPrestador As String, ByVal pCodCurso As String) As String
        ' Retorna o nome do curso externo baseado em codigo prestador ja que o treinamento já foi realizado e os cursos externos por fornecedor são
        ' alterados.
        On Error GoTo L1

        Dim s77BuscaTRNCursoExternoDenom As String = ""
        Dim sSQL As String = ""

        sSQL = "SELECT * FROM TRN_CURSO_EXTERNO, TRN_FORNECEDOR_PORTFOLIO"
        sSQL = sSQL + " WHERE "
        sSQL = sSQL + " creCodEmpresa = prtCodEmpresa "
        sSQL = sSQL + " AND creCodPrestador = prtCodPrestador "
        sSQL = sSQL + " AND creCodCursoExterno = prtCodCurso "

        sSQL = sSQL & " AND creCodEmpresa = '" & Replace(P_EmpPrest, "'", "''") & "'"
        sSQL = sSQL & " AND creCodPrestador = '" & Replace(pCodPrestador, "'", "''") & "'"
        sSQL = sSQL & " AND creCodCursoExterno = '" & Replace(pCodCurso, "'", "''") & "'"


        Dim rsPrtCurso As ADODB.Recordset

        rsPrtCurso = HSIS.BDConexao.Execute(sSQL)

        If Not rsPrtCurso.EOF Then
            ' Concatenating with "" turns a DBNull title into empty text.
            s77BuscaTRNCursoExternoDenom = "" & rsPrtCurso.Fields("prtTituloCurso").Value
        End If

        f77BuscaTRNCursoExternoDenom = s77BuscaTRNCursoExternoDenom

L0:

        If Not rsPrtCurso Is Nothing Then rsPrtCurso.Close()
        rsPrtCurso = Nothing

        Exit Function
L1:

        Dim nRet As Short
        ' After the message, execution still reaches L0, so an open recordset is closed.
        nRet = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "f77BuscaTRNCursoExternoDenom", 0)

        Resume L0
    End Function

    ''' <summary>
    ''' Returns the corporate name of the supplier with this provider code, or "" when none exists
    ''' or an error occurs.
    ''' </summary>
    Public Function f77BuscaTRNFornecedorExternoDenom(ByVal pCodPrestador As String) As String
        ' Retorna o nome do fornecedor baseado em codigo prestador ja que o treinamento já foi realizado e os cursos externos por fornecedor são
        ' alterados.
        On Error GoTo L1

        Dim s77BuscaTRNFornecedorExternoDenom As String = ""
        Dim sSQL As String = ""

        sSQL = "SELECT * FROM TRN_FORNECEDOR"
        sSQL = sSQL + " WHERE "
        sSQL = sSQL & " frnCodEmpresa = '" & Replace(P_EmpPrest, "'", "''") & "'"
        sSQL = sSQL & " AND frnCodPrestador = ?"

        Dim rsPrtFrn As ADODB.Recordset
        Dim cmdPrtFrn As New ADODB.Command
        cmdPrtFrn.ActiveConnection = HSIS.BDConexao
        cmdPrtFrn.CommandText = sSQL
        ' The parameter size is the code's length but at least 1, so an empty code still declares
        ' a positive size.
        cmdPrtFrn.Parameters.Append(cmdPrtFrn.CreateParameter("CodPrestador", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(pCodPrestador)), pCodPrestador))

        rsPrtFrn = cmdPrtFrn.Execute()

        If Not rsPrtFrn.EOF Then
            ' As with the course title, a DBNull corporate name becomes "".
            s77BuscaTRNFornecedorExternoDenom = "" & rsPrtFrn.Fields("frnRazaoSocial").Value
        End If

        f77BuscaTRNFornecedorExternoDenom = s77BuscaTRNFornecedorExternoDenom

L0:

        If Not rsPrtFrn Is Nothing Then rsPrtFrn.Close()
        rsPrtFrn = Nothing

        Exit Function
L1:

        Dim nRet As Short
        nRet = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "f77BuscaCursoExternoDenom", 0)

        Resume L0
    End Function

    ''' <summary>
    ''' Cascades windows through the shared J_TPos/J_LPos offsets. Mode 0 moves both 240 further and
    ''' places the form, for example top 5400 becomes 5640, passes 5460 and wraps to 240. Any other
    ''' mode steps back by 240, stops at 240 and leaves the form where it is.
    ''' </summary>
    Public Sub CR_s77SetLeftPos(ByRef pTela As VBLibrary.VB6Form, ByVal pModo As Short)
        If pModo = 0 Then
            J_TPos = J_TPos + 240
            J_LPos = J_LPos + 240
            If J_TPos > 5460 Then
                J_TPos = 240
                J_LPos = 240
            End If
            pTela.Top = J_TPos
            pTela.Left = J_LPos
        Else
            J_TPos = J_TPos - 240
            J_LPos = J_LPos - 240
            If J_TPos < 240 Then
                J_TPos = 240
                J_LPos = 240
            End If
        End If
    End Sub

    ''' <summary>
    ''' A user counts as allowed when a row with that code exists and its Situacao is not 1, and
    ''' rRetorno then receives the stored code.
    ''' </summary>
    Public Function CR_fGetUsuarioSistema(ByVal pUserID As String, ByRef rRetorno As String) As Boolean
        ' Verifica se usuário tem permissão para acessar o sistema
        ' Retorno: true ou false
        ' rRetorno pode conter mensagem de erro decorrente de problemas na consulta.
        '
        On Error GoTo L1

        Dim sSQL As String = ""
        Dim rsUsuarioAlt As ADODB.Recordset
        Dim b77GetUsuarioSistema As Boolean

        Dim sCodUsuario As String = ""
        ' The flag and rRetorno are set before the query, so an error jumping to L0 returns False
        ' with empty rRetorno.
        b77GetUsuarioSistema = False
        rRetorno = ""
        sCodUsuario = ""

        sSQL = "SELECT U.Codigo "
        sSQL = sSQL + " FROM " & " SIS_USUARIO " & "U"
        sSQL = sSQL & " WHERE U.Codigo='" & Replace(pUserID, "'", "''") & "'"
        sSQL = sSQL & " AND U.Situacao <> 1"

        rsUsuarioAlt = HSIS.BDConexao.Execute(sSQL)

        If Not rsUsuarioAlt.EOF Then
            rRetorno = "" & rsUsuarioAlt.Fields("Codigo").Value
            b77GetUsuarioSistema = True
        Else
            rRetorno = ""
            b77GetUsuarioSistema = False
        End If

L0:

        CR_fGetUsuarioSistema = b77GetUsuarioSistema

        If Not rsUsuarioAlt Is Nothing Then rsUsuarioAlt.Close()
        rsUsuarioAlt = Nothing

        Exit Function
L1:

        Resume L0

    End Function

    ''' <summary>
    ''' Returns -1 until a number is found. When module option 9,11 is "1", the user-name hash
    ''' replaces the workstation number and no table is read.
    ''' </summary>
    Public Function CR_f77GetIDEstacao(ByVal pCodUsuario As String, ByVal pEstacao As String) As Short
        'Retorna o ID da Estacao, informando o Nome da Estacao
        'Se nao existir um ID para a Estacao, e cadastrado o Nome e criado um novo ID
        'Atrav?s de ID ? poss?vel auditar o acesso
        On Error GoTo L1
        Dim sSQL As String = ""
        Dim rsEST As ADODB.Recordset
        Dim nExiste As Integer
        Dim lIdFonteDadosUsr As String = ""

        CR_f77GetIDEstacao = -1
        If oFAD.CR_fGetOpcaoModulo(9, 11, lIdFonteDadosUsr) Then
            If lIdFonteDadosUsr = "1" Then
                CR_f77GetIDEstacao = CR_f77CalculaHashUsuario(pCodUsuario)
                Exit Function
            End If
        End If

        ' An empty or blank workstation name shows message 306 and returns -1.
        If Trim(pEstacao) = "" Then
            nExiste = oErr.CR_ExibeErros(306, "", 16, "Login: GetIDEstacao", 0)
        Else
            sSQL = "SELECT NomeEstacao, NroEstacao"
            sSQL = sSQL + " FROM SIS_ESTACAO_TRABALHO "
            sSQL = sSQL & " WHERE NomeEstacao='" & Replace(pEstacao, "'", "''") & "'"

            rsEST = HSIS.BDConexao.Execute(sSQL)

            If Not rsEST.EOF Then
                CR_f77GetIDEstacao = rsEST.Fields("NroEstacao").Value
            Else

                ' The lookup recordset is closed before the variable is reused for the MAX query,
                ' and L0 closes the second one.
                rsEST.Close()

                ' A new workstation gets the highest stored number plus 1, or 1 when the table is
                ' empty and MAX is NULL. The INSERT has no column list, so it depends on the
                ' table's columns being name then number.
                sSQL = "SELECT MAX(NroEstacao) as MWS"
                sSQL = sSQL + " FROM SIS_ESTACAO_TRABALHO "

                rsEST = HSIS.BDConexao.Execute(sSQL)

                If Not IsDBNull(rsEST.Fields("MWS").Value) Then
                    CR_f77GetIDEstacao = rsEST.Fields("MWS").Value + 1
                Else
                    CR_f77GetIDEstacao = 1
                End If
                sSQL = "INSERT INTO SIS_ESTACAO_TRABALHO"
                sSQL = sSQL & " VALUES ('" & Replace(pEstacao, "'", "''") & "'," & CR_f77GetIDEstacao & ")"
                HSIS.BDConexao.Execute(sSQL, , ExecuteOptionEnum.adOptionUnspecified)
            End If
        End If

L0:

        If Not rsEST Is Nothing Then rsEST.Close()
        rsEST = Nothing

        Exit Function
L1:
        nExiste = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: GetIDEstacao", 0)
        Resume L0
    End Function

    ''' <summary>
    ''' Empty input returns -1. Otherwise the ID is cut or padded with "z" to 15 characters, and
    ''' each (character code - 33) is multiplied by its position and summed. Example "ab": 64×1 +
    ''' 65×2 + 89×(3+…+15 = 117) = 64 + 130 + 10413 = 10607.
    ''' </summary>
    Private Function CR_f77CalculaHashUsuario(ByVal pUsrID As String) As Short
        'Calcula o Hash para id de usuario
        On Error GoTo L1

        Dim sUsr As String = ""
        Dim sHashUsr As Short
        Dim nI As Short

        If pUsrID = "" Then
            CR_f77CalculaHashUsuario = -1
            Exit Function
        End If
        If VBLibrary.VB6Methods.Len6(pUsrID) > 15 Then
            sUsr = VB.Left(pUsrID, 15)
        Else
            sUsr = pUsrID & VBLibrary.VB6Methods.String6(15 - VBLibrary.VB6Methods.Len6(pUsrID), "z")
        End If
        sHashUsr = 0
        For nI = 1 To 15
            ' Positions 1 to 15 sum to 120, so an all-"z" name gives 89×120 = 10680, which fits in
            ' a Short.
            sHashUsr = sHashUsr + (Asc(Mid(sUsr, nI, 1)) - 33) * nI
            VBLibrary.VB6Methods.DoEvents6()
        Next
        CR_f77CalculaHashUsuario = sHashUsr

L0:
        Exit Function
L1:
        Dim nRet As Short
        nRet = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: Calcula Hash do Usuario", 0)
        Resume L0

    End Function

    ''' <summary>
    ''' Returns True only when the process handle opens and TerminateProcess reports success. A zero
    ''' ID or a failed open returns False, and On Error Resume Next hides any runtime error.
    ''' </summary>
    Public Function ProcessTerminate(Optional ByVal lProcessID As Integer = 0) As Boolean
        On Error Resume Next
        Dim lProcessHwnd As Integer, lExitCode As Integer
        If lProcessID Then
            'open the process with PROCESS_TERMINATE access
            lProcessHwnd = OpenProcess(1, False, lProcessID)
            If lProcessHwnd Then
                'terminate the process and close the handle
                ProcessTerminate = (TerminateProcess(lProcessHwnd, lExitCode) <> 0)
                CloseHandle(lProcessHwnd)
            End If
        End If
    End Function

    ''' <summary>
    ''' Text that IsDate6 accepts comes back as yyyy-mm-dd. Anything else gives "".
    ''' </summary>
    Public Function ESO_Valida_Data(ByVal pData As String) As String
        ESO_Valida_Data = CStr(VBLibrary.VB6VariantMethods.Empty6)
        If VBLibrary.VB6Methods.IsDate6(pData) Then
            ESO_Valida_Data = VBLibrary.VB6Methods.Format6(pData, "yyyy-mm-dd", 0, 0)
        Else
            ESO_Valida_Data = ""
        End If
    End Function

    ''' <summary>
    ''' Turns decimal hours into HHMM text. For 8.5, formatting gives "08.50", so hours are "08",
    ''' minutes 50/100×60 = 30, and the result is "0830". For 12.25 the result is "1215".
    ''' </summary>
    Public Function ESO_Converte_Hora(ByVal pHora As Object) As String

        Dim sHoras As String = VB.Left(VBLibrary.VB6Methods.Format6(pHora, "00.00", 0, 0), 2)
        Dim sMinutos As String = VBLibrary.VB6Methods.Format6(Val(Microsoft.VisualBasic.Right(VBLibrary.VB6Methods.Format6(pHora, "00.00", 0, 0), 2)) / 100 * 60, "00", 0, 0)

        ESO_Converte_Hora = ""
        ESO_Converte_Hora = sHoras & sMinutos

    End Function
    ''' <summary>
    ''' Cuts the text to pTamanhoCampo, escapes the five XML-special characters, and trims spaces at
    ''' the end, so the result can be shorter than the field.
    ''' </summary>
    Public Function ESO_Valida_Texto(ByVal ptexto As String, ByVal pTamanhoCampo As Integer) As String
        Dim pTextoOriginal As String

        pTextoOriginal = ptexto
        If VBLibrary.VB6Methods.Len6(pTextoOriginal) > pTamanhoCampo Then
            ptexto = VB.Left(ptexto, pTamanhoCampo)
        End If
        ptexto = Replace(ptexto, "&", "&amp;")
        ptexto = Replace(ptexto, ">", "&gt;")
        ptexto = Replace(ptexto, "<", "&lt;")
        ptexto = Replace(ptexto, "'", "&#39;")
        ptexto = Replace(ptexto, Chr(34), "&quot;")
        If VBLibrary.VB6Methods.Len6(ptexto) > pTamanhoCampo Then
            Dim pDiferenca As Integer
            pDiferenca = VBLibrary.VB6Methods.Len6(ptexto) - pTamanhoCampo
            ' Escaping made the text longer than the field, so the original is cut shorter by that
            ' growth and escaped again. Example: field 5, "A&BCDE" gives "A&amp;BCD" (9), growth
            ' 4, so only "A" is kept.
            ptexto = VB.Left(pTextoOriginal, pTamanhoCampo - pDiferenca)
            ptexto = Replace(ptexto, "&", "&amp;")
            ptexto = Replace(ptexto, ">", "&gt;")
            ptexto = Replace(ptexto, "<", "&lt;")
            ptexto = Replace(ptexto, "'", "&#39;")
            ptexto = Replace(ptexto, Chr(34), "&quot;")
        End If
        ESO_Valida_Texto = Trim(ptexto)
    End Function

    ''' <summary>
    ''' Removes parentheses, hyphens, spaces and dots, so "(11) 1234-5678" becomes "1112345678". Any
    ''' other character, such as "+", is kept.
    ''' </summary>
    Public Function ESO_Valida_Fone(ByVal pFone As String) As String
        pFone = Replace(pFone, "(", "")
        pFone = Replace(pFone, ")", "")
        pFone = Replace(pFone, "-", "")
        pFone = Replace(pFone, " ", "")
        pFone = Replace(pFone, ".", "")
        ESO_Valida_Fone = pFone
    End Function

End Module
