Imports System.Data.Odbc

''' <summary>
''' The tests' own access to the program's database (the ODBC data source of src/odbc.ini, found
''' through ODBCINI): it empties the tables the tests use, fills the rows each test needs and reads
''' back what the program wrote.
''' </summary>
Friend Module Banco

    Private Const Conexao As String = "DSN=PontoAFD;UID=ponto;PWD=ponto"

    ''' <summary>
    ''' Tables emptied before each test, so that every test starts from its own rows.
    ''' </summary>
    Private ReadOnly Tabelas As String() = {
        "EMPRESA", "FILIAL", "PARAMETRO_INSTALACAO", "PARAMETRO_INICIALIZACAO", "PARAMETRO_GLOBAL",
        "PARAMETRO_EMPRESA", "PARAMETRO_FILIAL", "CPA_PARAMETRO", "SIS_USUARIO", "SIS_ADMIN",
        "SIS_ESTACAO_TRABALHO", "SIS_USUARIO_ESTACAO", "SIS_USUARIO_PERFIL", "SIS_PERFIL_EMPRESA",
        "SIS_OPCAO_MODULO", "SIS_TRILHA_AUDITORIA", "DB_VERSAO", "SIS_CONTROLE_SERVICO",
        "CPA_DISPOSITIVO", "CPA_PESSOA", "MATRICULA_EXTERNA", "PESSOA_FISICA", "PESSOA_FIS_FUNC",
        "PESSOA_FUNC", "PESSOA_PESS", "RGL_HORARIO", "RGL_GRUPO_HORARIO", "CPA_AFD_TR1",
        "CPA_AFD_TR3", "CPA_PROC_PENDENTE"}

    ''' <summary>
    ''' Runs one statement; its "?" marks take the values in order.
    ''' </summary>
    Sub Executar(ByVal sql As String, ByVal ParamArray valores As Object())
        Using cnx As New OdbcConnection(Conexao), cmd As New OdbcCommand(sql, cnx)
            For Each valor As Object In valores
                cmd.Parameters.AddWithValue("p" & cmd.Parameters.Count, If(valor, DBNull.Value))
            Next
            cnx.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The rows of a query, each as its column values in order.
    ''' </summary>
    Function Linhas(ByVal sql As String, ByVal ParamArray valores As Object()) As List(Of Object())
        Dim resultado As New List(Of Object())
        Using cnx As New OdbcConnection(Conexao), cmd As New OdbcCommand(sql, cnx)
            For Each valor As Object In valores
                cmd.Parameters.AddWithValue("p" & cmd.Parameters.Count, valor)
            Next
            cnx.Open()
            Using leitor As OdbcDataReader = cmd.ExecuteReader()
                While leitor.Read()
                    Dim linha(leitor.FieldCount - 1) As Object
                    leitor.GetValues(linha)
                    resultado.Add(linha)
                End While
            End Using
        End Using
        Return resultado
    End Function

    Function Contar(ByVal sql As String, ByVal ParamArray valores As Object()) As Integer
        Return CInt(Linhas(sql, valores)(0)(0))
    End Function

    ''' <summary>
    ''' Empties the tables and writes what a working installation holds: two companies (001 with
    ''' a branch), the installation row, the user ADMIN, the database version, the closing day of
    ''' the time-keeping period (CPA_PARAMETRO code 3) and two people with their PIS.
    ''' </summary>
    Sub Preparar(Optional ByVal diaFechamento As String = "20")
        For Each tabela As String In Tabelas
            Executar("DELETE FROM " & tabela)
        Next
        Executar("INSERT INTO EMPRESA (empCodEmpresa, empRazaoSocial, empChaveAtivacao) VALUES (?, ?, ?)", "001", "CONSTRUÇÃO ALFA LTDA", 12345)
        Executar("INSERT INTO EMPRESA (empCodEmpresa, empRazaoSocial, empChaveAtivacao) VALUES (?, ?, ?)", "002", "COMÉRCIO BETA S.A.", 67890)
        Executar("INSERT INTO FILIAL (filCodEmpresa, filNroFilial, filNomeFilial) VALUES (?, ?, ?)", "001", 1, "MATRIZ")
        Executar("INSERT INTO PARAMETRO_INSTALACAO (parInsNroSequencial, parInsConteudoParam) VALUES (?, ?)", 1, "INSTALADO")
        Executar("INSERT INTO SIS_USUARIO (Codigo, Nome, Situacao) VALUES (?, ?, ?)", "ADMIN", "Administrador", 0)
        Executar("INSERT INTO DB_VERSAO (dbvVersao, dbvDataGeracao) VALUES (?, ?)", "770034SP02", New Date(2024, 3, 15))
        Executar("INSERT INTO CPA_PARAMETRO (CodEmpresa, Codigo, Descricao, Valor) VALUES (?, ?, ?, ?)", "000", 3, "Dia de fechamento do ponto", diaFechamento)
        For nro As Short = 1 To 16
            Executar("INSERT INTO PARAMETRO_INICIALIZACAO (parIniNroParam, parIniConteudo) VALUES (?, ?)", nro, "0")
        Next
        Pessoa(10, "12345678901", "ANA LIMA")
        Pessoa(11, "10987654321", "JOÃO SOUZA")
    End Sub

    Sub Pessoa(ByVal codigo As Integer, ByVal pis As String, ByVal nome As String)
        Executar("INSERT INTO CPA_PESSOA (CodPessoa, Cracha, VIP, TipoMarcacao, MarcaIntervalo, TipoHorario) VALUES (?, ?, 0, 0, 0, 0)", codigo, CStr(codigo))
        Executar("INSERT INTO MATRICULA_EXTERNA (mteCodPessoa, mteCodEmpresa, mteNroFilial, mteNroMatrExterno, mteCodAgrupMatr, mteNomeExtenso) VALUES (?, ?, ?, ?, ?, ?)", codigo, "001", 1, codigo, "001", nome)
        Executar("INSERT INTO PESSOA_FISICA (pfiCodPessoa, pfiPISNumeroDigito) VALUES (?, ?)", codigo, pis)
        Executar("INSERT INTO PESSOA_FIS_FUNC (pffCodPessoa, pffCodSindicato, pffCodHorario) VALUES (?, ?, ?)", codigo, "SIN", "H1")
        Executar("INSERT INTO PESSOA_FUNC (pfuCodPessoa, pfuCodLotacao) VALUES (?, ?)", codigo, "01")
        Executar("INSERT INTO PESSOA_PESS (pesCodPessoa, pesTipoPessoa) VALUES (?, ?)", codigo, "EMP")
    End Sub

    ''' <summary>
    ''' Sets a module option (SIS_OPCAO_MODULO), as the installation's administrator would.
    ''' </summary>
    Sub Opcao(ByVal modulo As Short, ByVal opcao As Short, ByVal valor As String)
        Executar("INSERT INTO SIS_OPCAO_MODULO (cfgNroModulo, cfgNroOpcao, cfgTipo, cfgValorString) VALUES (?, ?, 1, ?)", modulo, opcao, valor)
    End Sub

End Module
