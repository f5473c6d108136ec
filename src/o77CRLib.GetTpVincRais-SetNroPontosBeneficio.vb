' Reads and writes personnel, salary-table, lotação-structure, module-release and bank-group
' records through the shared HSIS.BDConexao connection, with each method building its SQL text by
' concatenation and running it in one call. Every method traps errors with On Error GoTo L_ERRO,
' and most then resume at L_FIM, which closes and releases any recordset before leaving. The
' lotação methods all read ESTRUTURA_LOTACAO, where each row is one level with a sequence number,
' a starting position and a count of positions, and they derive masks, widths and totals from
' those rows. Company code, database type and module number come from class members
' (mvarCodEmpresa, mvarTipoBanco, mvarNroModulo) rather than from parameters.
Imports VBLibrary

Partial Friend Class o77CRLib

    ''' <summary>
    ''' Returns an empty string when the person has no PESSOA_FIS_FUNC row or when the query fails
    ''' after the error is shown.
    ''' </summary>
    Public Function CR_f76GetTpVincRais(pCodPessoa As Integer) As String
        'Busca o tipo de vínculo rais do pessoa

        On Error GoTo L_ERRO

        Dim vSql As String
        Dim rRes As ADODB.Recordset

        vSql = "SELECT pffRAISTpVinculo FROM PESSOA_FIS_FUNC"

        CR_f76GetTpVincRais = ""
        vSql = vSql & " WHERE pffCodPessoa=" & pCodPessoa

        rRes = HSIS.BDConexao.Execute(vSql, , 0)

        If Not rRes.EOF Then
            ' Prefixing "" turns a database Null into an empty string instead of raising a cast
            ' error.
            CR_f76GetTpVincRais = "" & rRes.Fields("pffRAISTpVinculo").Value
        End If

L_FIM:
        ' The Nothing test matters because an error before Execute leaves rRes unassigned.
        If Not rRes Is Nothing Then
            rRes.Close()
        End If
        rRes = Nothing

        Exit Function

L_ERRO:
        Dim vErr As Short
        vErr = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Tipo Vinculo RAIS", 0)
        Resume L_FIM

    End Function

    ''' <summary>
    ''' Returns True whenever the query runs, even when no row matches, so callers must read rValor,
    ''' which stays 0 when there is no row or the value is Null. It returns False only after an
    ''' error has been shown.
    ''' </summary>
    Public Function CR_f76GetValorNivel(pCodGrupo As String, pCodTab As String, pDataVig As String, _
                                        PCodClasse As String, pNroNivel As Short, ByRef rValor As Double, _
                                        Optional pTabVincSind As Short = 0, _
                                        Optional pCodSind As String = "") As Boolean

        'Retorna o valor do nivel passado

        On Error GoTo L_ERRO

        Dim vSql As String
        Dim rRes As ADODB.Recordset

        vSql = "SELECT T.ValorNivel "
        vSql = vSql & " FROM CES_TABSAL_NIVEL T, CES_TABSAL_HEADER TH, EMPRESA_DESCRITOR D"

        CR_f76GetValorNivel = False
        rValor = 0

        ' D maps the current company (dcrCodEmpresa) to the company that owns the cargo tables
        ' (dcrCodEmpCargo), so the salary tables are read from that company and not necessarily
        ' from mvarCodEmpresa itself.
        vSql = vSql & " WHERE T.CodEmpresa =D.dcrCodEmpCargo"
        vSql = vSql & " AND T.CodEmpresa=TH.CodEmpresa"
        vSql = vSql & " AND T.CodGrupo=TH.CodGrupo"
        vSql = vSql & " AND T.CodTabela=TH.CodTabela"
        ' Doubling each apostrophe keeps a quoted value inside its SQL literal, e.g. AB'C is sent
        ' as 'AB''C'.
        vSql = vSql & " AND D.dcrCodEmpresa='" & Replace(Me.mvarCodEmpresa, "'", "''") & "'"
        vSql = vSql & " AND T.CodGrupo ='" & Replace(pCodGrupo, "'", "''") & "'"
        vSql = vSql & " AND T.CodTabela ='" & Replace(pCodTab, "'", "''") & "'"
        vSql = vSql & " AND T.DataVigencia = " & oLib.CR_FormatData(pDataVig, Me.mvarTipoBanco)
        vSql = vSql & " AND T.CodClasse ='" & Replace(PCodClasse, "'", "''") & "'"
        vSql = vSql & " AND T.NroNivel = " & pNroNivel

        ' The union filter is applied only when pTabVincSind is 1. With any other value pCodSind
        ' is ignored, and if several headers match, the first row read is used.
        If pTabVincSind = 1 Then
            vSql = vSql & " AND TH.CodSindicato='" & Replace(pCodSind, "'", "''") & "'"
        End If

        rRes = HSIS.BDConexao.Execute(vSql, , 0)

        If Not rRes.EOF Then
            If Not IsDBNull(rRes.Fields("ValorNivel").Value) Then
                rValor = rRes.Fields("ValorNivel").Value
            End If
        End If

        CR_f76GetValorNivel = True

L_FIM:
        If Not rRes Is Nothing Then
            rRes.Close()
        End If
        rRes = Nothing

        Exit Function

L_ERRO:
        Dim vErr As Short
        vErr = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Função: GetValorNivel", 0)
        Resume L_FIM

    End Function

    ''' <summary>
    ''' Resets grpCompetRet to 0 in GPRS for one company when pCodEmpresa has non-blank text, and
    ''' otherwise for every row of the table. Returns True after the update and False after the
    ''' error goes through CR_TrataErros.
    ''' </summary>
    Public Function CR_f76InicializaValoresGPS(pCodEmpresa As String, pCompetIni As Integer, _
                                               pCompetFim As Integer) _
                                               As Boolean

        Dim vSql As String
        Dim rRes As ADODB.Recordset

        vSql = ""

        On Error GoTo L_ERRO

        vSql = "UPDATE GPRS SET "
        vSql = vSql & "grpCompetRet = 0"

        ' Because of Trim, a code made only of spaces counts as blank, so the WHERE clause is
        ' dropped and all companies are reset.
        If Trim(pCodEmpresa) <> "" Then
            vSql = vSql & " WHERE grpCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
        End If

        HSIS.BDConexao.Execute(vSql, , -1)
        CR_f76InicializaValoresGPS = True

L_FIM:
        If Not rRes Is Nothing Then
            rRes.Close()
        End If
        rRes = Nothing

        Exit Function

L_ERRO:
        Dim vErr As Short
        vErr = oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Inicializa Valores GPS")
        CR_f76InicializaValoresGPS = False
        Resume L_FIM

    End Function

    ''' <summary>
    ''' Builds a pattern string from the lotação levels in sequence order, with one group per level
    ''' joined by a backslash-dot separator. Returns "" when there are no levels or when the read
    ''' fails.
    ''' </summary>
    Public Function CR_f76LotacaoFormato() As String

        On Error GoTo L_ERRO

        Dim vSql As String
        Dim rRes As ADODB.Recordset

        vSql = "SELECT *"
        vSql = vSql & " FROM ESTRUTURA_LOTACAO"
        vSql = vSql & " ORDER BY eslLotacaoNroSeql ASC"

        CR_f76LotacaoFormato = ""

        rRes = HSIS.BDConexao.Execute(vSql, , 0)

        Do While Not rRes.EOF
            ' A one-position level gives a single "0" with no "#", while a wider level gives n-1
            ' zeros plus one "#", e.g. 3 positions give "00#".
            If rRes.Fields("eslLotacaoQtdePos").Value = 1 Then
                CR_f76LotacaoFormato = CR_f76LotacaoFormato & VB6Methods.String6(rRes.Fields("eslLotacaoQtdePos").Value, "0") & "\."
            Else
                CR_f76LotacaoFormato = CR_f76LotacaoFormato & VB6Methods.String6((rRes.Fields("eslLotacaoQtdePos").Value - 1), "0")
                CR_f76LotacaoFormato = CR_f76LotacaoFormato & VB6Methods.String6(1, "#") & "\."
            End If

            rRes.MoveNext()
        Loop

        ' Drops the separator left by the last level, so levels of 3, 1 and 4 positions give
        ' "00#\.0\.000#". With no rows, the result stays "".
        If Right(CR_f76LotacaoFormato, 2) = "\." Then
            CR_f76LotacaoFormato = Left(CR_f76LotacaoFormato, VB6Methods.Len6(CR_f76LotacaoFormato) - 2)
        End If

L_FIM:
        If Not rRes Is Nothing Then
            rRes.Close()
        End If
        rRes = Nothing

        Exit Function

L_ERRO:
        CR_f76LotacaoFormato = ""
        Resume L_FIM

    End Function

    ''' <summary>
    ''' Inserts a one-level structure with sequence 1, starting position 1, 17 positions, the name
    ''' "Lotação" and a Null eslReserva. Returns True on success and False after the error is shown.
    ''' </summary>
    Public Function CR_f76LotacaoIncluiEstrutBasica() As Boolean

        On Error GoTo L_ERRO

        Dim vSql As String
        Dim vDesc As String

        vDesc = "Lotação"

        vSql = "INSERT INTO ESTRUTURA_LOTACAO("
        vSql = vSql & " eslLotacaoNroSeql,"
        vSql = vSql & " eslLotacaoPosInic,"
        vSql = vSql & " eslLotacaoQtdePos,"
        vSql = vSql & " eslLotacaoDenominacao,"
        vSql = vSql & "eslReserva)"
        vSql = vSql & " VALUES ("
        vSql = vSql & "1,"
        vSql = vSql & "1,"
        vSql = vSql & "17,"
        vSql = vSql & "'" & oLib.CR_fCheckTexto(vDesc) & "',"
        vSql = vSql & "NULL)"

        HSIS.BDConexao.Execute(vSql, , -1)

        CR_f76LotacaoIncluiEstrutBasica = True

L_FIM:
        Exit Function

L_ERRO:
        Dim vErr As Short
        vErr = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Inclui Estrutura Basica de Lotação", 0)
        CR_f76LotacaoIncluiEstrutBasica = False
        Resume L_FIM

    End Function

    ''' <summary>
    ''' Works like CR_f76LotacaoFormato, but every position is "#", so levels of 3, 1 and 4
    ''' positions give "###\.#\.####". Returns "" for an empty table or after an error.
    ''' </summary>
    Public Function CR_f76LotacaoMascara() As String

        On Error GoTo L_ERRO

        Dim vSql As String
        Dim rRes As ADODB.Recordset

        vSql = "SELECT *"
        vSql = vSql & " FROM ESTRUTURA_LOTACAO"
        vSql = vSql & " ORDER BY eslLotacaoNroSeql ASC"

        CR_f76LotacaoMascara = ""

        rRes = HSIS.BDConexao.Execute(vSql, , 0)

        Do While Not rRes.EOF
            CR_f76LotacaoMascara = CR_f76LotacaoMascara & VB6Methods.String6(rRes.Fields("eslLotacaoQtdePos").Value, "#") & "\."
            rRes.MoveNext()
        Loop

        If Right(CR_f76LotacaoMascara, 2) = "\." Then
            CR_f76LotacaoMascara = Left(CR_f76LotacaoMascara, VB6Methods.Len6(CR_f76LotacaoMascara) - 2)
        End If

L_FIM:
        If Not rRes Is Nothing Then
            rRes.Close()
        End If
        rRes = Nothing

        Exit Function

L_ERRO:
        CR_f76LotacaoMascara = ""
        Resume L_FIM

    End Function

    ''' <summary>
    ''' Returns the name of the level whose sequence number is pNroParam, or "" when that level does
    ''' not exist or the read fails.
    ''' </summary>
    Public Function CR_f76LotacaoNomePosicao(pNroParam As Short) As String

        On Error GoTo L_ERRO

        Dim vSql As String
        Dim rRes As ADODB.Recordset

        vSql = "SELECT *"
        vSql = vSql & " FROM ESTRUTURA_LOTACAO "
        vSql = vSql & " WHERE eslLotacaoNroSeql=" & pNroParam

        rRes = HSIS.BDConexao.Execute(vSql, , 0)

        If rRes.EOF Then
            CR_f76LotacaoNomePosicao = ""
        Else
            CR_f76LotacaoNomePosicao = rRes.Fields("eslLotacaoDenominacao").Value
        End If

L_FIM:
        If Not rRes Is Nothing Then
            rRes.Close()
        End If
        rRes = Nothing

        Exit Function

L_ERRO:
        CR_f76LotacaoNomePosicao = ""
        Resume L_FIM

    End Function

    ''' <summary>
    ''' Returns the last position occupied by level pNroParam, computed as the starting position
    ''' plus the count minus one. For example, a level starting at 4 with 3 positions gives 6.
    ''' Returns 0 when the level is missing or on error.
    ''' </summary>
    Public Function CR_f76LotacaoNroPosicoes(pNroParam As Short) As Short

        Dim vSql As String
        Dim rRes As ADODB.Recordset
        On Error GoTo L_ERRO

        vSql = ""

        vSql = "SELECT *"
        vSql = vSql & " FROM ESTRUTURA_LOTACAO "
        vSql = vSql & " WHERE eslLotacaoNroSeql=" & pNroParam

        rRes = HSIS.BDConexao.Execute(vSql, , 0)

        If rRes.EOF Then
            CR_f76LotacaoNroPosicoes = 0
        Else
            CR_f76LotacaoNroPosicoes = rRes.Fields("eslLotacaoPosInic").Value + (rRes.Fields("eslLotacaoQtdePos").Value - 1)
        End If

L_FIM:
        If Not rRes Is Nothing Then
            rRes.Close()
        End If
        rRes = Nothing

        Exit Function

L_ERRO:
        CR_f76LotacaoNroPosicoes = 0
        Resume L_FIM

    End Function

    Public Function CR_f76LotacaoNroQuebras() As Short
        'Retorna o numero de niveis da lotação

        Dim vSql As String
        Dim rRes As ADODB.Recordset

        On Error GoTo L_ERRO

        ' MAX without GROUP BY yields one row even on an empty table, and that row holds Null, so
        ' the EOF branch is not what handles an empty structure.
        vSql = "SELECT MAX(eslLotacaoNroSeql) AS M"
        vSql = vSql & " FROM ESTRUTURA_LOTACAO "

        rRes = HSIS.BDConexao.Execute(vSql, , 0)

        If rRes.EOF Then
            CR_f76LotacaoNroQuebras = 0
        Else
            ' Concatenating "0" turns Null into "0" and a value such as 3 into "03", and both then
            ' convert to a Short (0 and 3). The result is the highest sequence number.
            CR_f76LotacaoNroQuebras = 0 & rRes.Fields("M").Value
        End If

L_FIM:
        If Not rRes Is Nothing Then
            rRes.Close()
        End If
        rRes = Nothing

        Exit Function

L_ERRO:
        CR_f76LotacaoNroQuebras = 0
        Resume L_FIM

    End Function

    ''' <summary>
    ''' Returns 1 and fills pPosIni and pQtdePos from level pNroParam, or returns 0 and sets both
    ''' outputs to 0 when the level is missing. On error only the return value is set to 0, and the
    ''' outputs are not cleared.
    ''' </summary>
    Public Function CR_f76LotacaoPosInicQtde(pNroParam As Short, _
                                             ByRef pPosIni As Short, _
                                             ByRef pQtdePos As Short) As Short

        Dim vSql As String
        Dim rRes As ADODB.Recordset

        On Error GoTo L_ERRO

        vSql = ""

        vSql = "SELECT *"
        vSql = vSql & " FROM ESTRUTURA_LOTACAO "
        vSql = vSql & " WHERE eslLotacaoNroSeql=" & pNroParam

        rRes = HSIS.BDConexao.Execute(vSql, , 0)

        If rRes.EOF Then
            CR_f76LotacaoPosInicQtde = 0
            pPosIni = 0
            pQtdePos = 0
        Else
            CR_f76LotacaoPosInicQtde = 1
            pPosIni = rRes.Fields("eslLotacaoPosInic").Value
            pQtdePos = rRes.Fields("eslLotacaoQtdePos").Value
        End If

L_FIM:
        If Not rRes Is Nothing Then
            rRes.Close()
        End If
        rRes = Nothing

        Exit Function

L_ERRO:
        CR_f76LotacaoPosInicQtde = 0
        Resume L_FIM

    End Function

    ''' <summary>
    ''' Adds the position counts of all levels, giving the full width of a lotação code, so levels
    ''' of 3, 1 and 4 give 8.
    ''' </summary>
    Public Function CR_f76LotacaoTotalPosicoes() As Short

        Dim vSql As String
        Dim rRes As ADODB.Recordset

        On Error GoTo L_ERRO

        vSql = "SELECT SUM(eslLotacaoQtdePos) AS S"
        vSql = vSql & " FROM ESTRUTURA_LOTACAO"

        rRes = HSIS.BDConexao.Execute(vSql, , 0)

        If rRes.EOF Then
            CR_f76LotacaoTotalPosicoes = 0
        Else
            ' The same "0" prefix as in CR_f76LotacaoNroQuebras makes the Null sum of an empty
            ' table come out as 0.
            CR_f76LotacaoTotalPosicoes = 0 & rRes.Fields("s").Value
        End If

L_FIM:
        If Not rRes Is Nothing Then
            rRes.Close()
        End If
        rRes = Nothing

        Exit Function

L_ERRO:
        CR_f76LotacaoTotalPosicoes = 0
        Resume L_FIM

    End Function

    ''' <summary>
    ''' Returns the ChaveAcesso stored for module mvarNroModulo. The result is -1 on errors other
    ''' than a missing file, and 0 when the file is missing, when nothing was loaded or when the
    ''' module has no row.
    ''' </summary>
    Public Function CR_f76ModuloLiberado() As Integer
        'Verifica se o do módulo está liberado

        Dim vSql As String
        Dim rRes As ADODB.Recordset
        Dim vFound As Boolean
        Dim vNumCanal As Short
        Dim vLinhaTxt As String
        Dim vCol1, vCol2 As String
        Dim vErr As Short

        On Error GoTo L_ERRO

        vSql = "SELECT * FROM SIS_MODULO_LIBERADO "
        vFound = False
        vNumCanal = -1
        vLinhaTxt = ""

        CR_f76ModuloLiberado = -1

        rRes = HSIS.BDConexao.Execute(vSql, , 0)

        ' An empty table triggers a reload from HUMANUS.MOD in HSIS.DiretorioRoot, and once rows
        ' exist, later calls skip the file.
        If rRes.EOF Then 're-inicializa
            vNumCanal = VB6FileMethods.FreeFile6(0)
            VB6FileMethods.FileOpen6(vNumCanal, HSIS.DiretorioRoot & "HUMANUS.MOD", OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)
            Do While Not VB6FileMethods.EOF6(vNumCanal)
                vLinhaTxt = VB6FileMethods.FileLineInput6(vNumCanal)
                ' Lines starting with "#" are skipped.
                If Left(vLinhaTxt, 1) = "#" Then
                Else
                    ' Text before "=" is the module number and text after it is the value. A line
                    ' with no "=" gives Left a negative length, which raises an error and ends in
                    ' L_ERRO with -1.
                    vCol1 = Trim(Left(vLinhaTxt, InStr(vLinhaTxt, "=") - 1))
                    ' The "0" prefix keeps the INSERT numeric even when nothing follows "=", e.g.
                    ' "5=1234" inserts (5,01234) and "5=" inserts (5,0).
                    vCol2 = "0" & Trim(Mid(vLinhaTxt, InStr(vLinhaTxt, "=") + 1))
                    ' Only modules 2, 5, 7, 8, 10 and 15 are inserted. vFound becomes True only
                    ' after at least one insert, so a file with none of them leaves the result at
                    ' 0 without a lookup.
                    If vCol1 <> "2" AndAlso _
                       vCol1 <> "5" AndAlso _
                       vCol1 <> "7" AndAlso _
                       vCol1 <> "8" AndAlso _
                       vCol1 <> "10" AndAlso _
                       vCol1 <> "15" Then
                        'módulo não intregado no humanus
                    Else
                        vSql = "INSERT INTO SIS_MODULO_LIBERADO VALUES(" & vCol1 & "," & vCol2 & " )"
                        HSIS.BDConexao.Execute(vSql, , -1)
                        vFound = True
                    End If
                    VB6Methods.DoEvents6()
                End If
            Loop
        Else
            vFound = True
        End If

        CR_f76ModuloLiberado = 0

        If vFound Then

            vSql = "SELECT ChaveAcesso FROM SIS_MODULO_LIBERADO "
            vSql = vSql & " WHERE NroModulo = " & mvarNroModulo
            ' On both paths the first recordset is still open, so it is closed before rRes
            ' receives the new query.
            rRes.Close()
            rRes = Nothing
            rRes = HSIS.BDConexao.Execute(vSql, , 0)

            If Not rRes.EOF Then
                CR_f76ModuloLiberado = rRes.Fields("ChaveAcesso").Value
            End If
        End If

L_FIM:
        If Not rRes Is Nothing Then
            rRes.Close()
        End If
        rRes = Nothing

        ' vNumCanal stays -1 unless FreeFile6 ran, so the file is closed here only when it was
        ' opened, including after an error.
        If vNumCanal <> -1 Then
            VB6FileMethods.FileClose6(vNumCanal)
        End If

        Exit Function

L_ERRO:
        ' Error 53 (file not found) is treated as no release: the function returns 0 without
        ' showing an error.
        If Err.Number = 53 Then 'arquivo não existe
            CR_f76ModuloLiberado = 0
            Resume L_FIM
        End If

        vErr = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Liberação do Módulo", 0)
        CR_f76ModuloLiberado = -1
        Resume L_FIM

    End Function

    ''' <summary>
    ''' Returns True when pCodPessoa is a candidate in a selection process other than
    ''' pCodProcSeletivo that has the same lotação and cargo and a start date later than
    ''' pDataInicio. Returns False when there is no such process or on error.
    ''' </summary>
    Public Function CR_f76PartOutrProcSeletivo(pCodProcSeletivo As String, _
                                               pDataInicio As String, _
                                               pCodPessoa As Integer, _
                                               pCodLotacao As String, _
                                               pCodcargo As String) _
                                               As Boolean
        'Esta função verifica se o pessoa já participou de alguma processo seletivo em outra 
        'data, em relação ao processo corrente

        On Error GoTo L_ERRO

        Dim vSql As String
        Dim rRes As ADODB.Recordset

        vSql = "SELECT * FROM RES_PROC_SELETIVO, RES_PROC_CANDIDATO"

        CR_f76PartOutrProcSeletivo = False

        vSql = vSql & " WHERE pslCodProcSeletivo = cnpCodProcesso"
        vSql = vSql & " AND cnpCodPessoa = " & pCodPessoa
        vSql = vSql & " AND pslCodProcSeletivo <> '" & Replace(pCodProcSeletivo, "'", "''") & "'"
        ' This date is formatted for HSIS.BDClasse, whereas other methods here use mvarTipoBanco.
        vSql = vSql & " AND pslDataInicio > " & oLib.CR_FormatData(pDataInicio, HSIS.BDClasse)
        vSql = vSql & " AND pslCodLotacao = '" & Replace(pCodLotacao, "'", "''") & "'"
        vSql = vSql & " AND pslCodcargo = '" & Replace(pCodcargo, "'", "''") & "'"
        vSql = vSql & " ORDER BY pslDataInicio DESC"

        rRes = HSIS.BDConexao.Execute(vSql, , 0)

        CR_f76PartOutrProcSeletivo = False

        If Not rRes.EOF Then
            CR_f76PartOutrProcSeletivo = True
        End If

L_FIM:
        If Not rRes Is Nothing Then
            rRes.Close()
        End If
        rRes = Nothing

        Exit Function

L_ERRO:
        CR_f76PartOutrProcSeletivo = False
        Resume L_FIM

    End Function

    ''' <summary>
    ''' Keeps the BANCO_GRUPO link of a bank/agency in line with its group. For group 3 with
    ''' previous group 2, (3, agency) is inserted if absent and (2, agency) is deleted. Group 0 with
    ''' previous group 2 only deletes.
    ''' </summary>
    Public Function CR_f76SalvaCodGrupoBanco(pCodBcoAg As String, _
                                             pGrupoBanco As Short, _
                                             pGrupoBancoAnt As Short) As Short
        'Função que inclui um banconovo ou muda o CodGrupoBanco de um banco existente
        Dim vSql As String
        Dim rRes As ADODB.Recordset

        CR_f76SalvaCodGrupoBanco = 0

        On Error GoTo L_ERRO

        If pGrupoBanco = 0 Then 'não existe este banco cadastrado em outra empresa
        Else

            vSql = "SELECT * FROM BANCO_GRUPO"
            vSql = vSql & " WHERE "
            vSql = vSql & " bcgCodAgrup =" & pGrupoBanco
            vSql = vSql & " AND bcgCodBancoAgencia ='" & Replace(pCodBcoAg, "'", "''") & "'"

            rRes = HSIS.BDConexao.Execute(vSql, , 0)

            ' Checking first avoids inserting a second identical pair when the link already
            ' exists.
            If rRes.EOF Then 'cadastra o banco novo

                vSql = "INSERT INTO BANCO_GRUPO "
                vSql = vSql & "("
                vSql = vSql & "bcgCodAgrup, "
                vSql = vSql & "bcgCodBancoAgencia"
                vSql = vSql & ")"

                vSql = vSql & " VALUES "
                vSql = vSql & "("
                vSql = vSql & pGrupoBanco & ", "
                vSql = vSql & "'" & Replace(pCodBcoAg, "'", "''") & "'"
                vSql = vSql & ")"

                HSIS.BDConexao.Execute(vSql, , -1)
            End If
        End If

        If pGrupoBancoAnt <> 0 And pGrupoBancoAnt <> pGrupoBanco Then 'remove o banco antigo

            vSql = "DELETE FROM BANCO_GRUPO"
            vSql = vSql & " WHERE "
            vSql = vSql & "bcgCodAgrup = " & pGrupoBancoAnt
            vSql = vSql & " AND "
            vSql = vSql & "bcgCodBancoAgencia='" & Replace(pCodBcoAg, "'", "''") & "'"

            HSIS.BDConexao.Execute(vSql, , -1)

        End If

L_FIM:
        ' When pGrupoBanco is 0, no query runs and rRes stays Nothing, which this test allows for.
        If Not rRes Is Nothing Then
            rRes.Close()
        End If
        rRes = Nothing

        Exit Function

L_ERRO:
        CR_f76SalvaCodGrupoBanco = 0
        Resume L_FIM

    End Function

    ''' <summary>
    ''' Makes date literals on pCnx read day first: Oracle gets NLS_DATE_FORMAT DD-MM-YYYY and
    ''' PostgreSQL gets DateStyle European. Other database types run no statement and return True.
    ''' Returns False when the statement fails.
    ''' </summary>
    Public Function CR_f76SetBDFormatoData(ByRef pCnx As ADODB.Connection, _
                                           pBDTipo As Short) As Boolean
        'Seta o formato da data, caso esteja conectado com Oracle ou
        'Postgres

        On Error GoTo L_ERRO

        CR_f76SetBDFormatoData = True

        Select Case pBDTipo

            Case HConst.ConstBaseOracle
                pCnx.Execute("ALTER SESSION SET NLS_DATE_FORMAT='DD-MM-YYYY'", , -1)

            Case HConst.ConstBasePostgreSQL
                pCnx.Execute("SET DateStyle='European'", , -1)

        End Select

        Exit Function

L_ERRO:
        Dim vErr As Short
        vErr = oErr.CR_TrataErros(Err.Number, Err.Description, 16, "Set BD DateFormat")
        CR_f76SetBDFormatoData = False

    End Function

    ''' <summary>
    ''' Writes pCodGrauInstr to PESSOA_FISICA for the person. Returns True once the statement runs,
    ''' even if no row matched, and False after the error is shown.
    ''' </summary>
    Public Function CR_f76SetGrauInstrucao(pCodPessoa As Integer, pCodGrauInstr As String) As Boolean
        Dim vSql As String
        Dim vErr As Short

        On Error GoTo L_ERRO

        vSql = "UPDATE PESSOA_FISICA"
        vSql = vSql & " SET pfiGrauInstrucao = '" & Replace(pCodGrauInstr, "'", "''") & "'"
        vSql = vSql & " WHERE pfiCodPessoa = " & pCodPessoa

        HSIS.BDConexao.Execute(vSql, , -1)

        CR_f76SetGrauInstrucao = True

L_FIM:
        Exit Function

L_ERRO:
        vErr = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Atualiza Grau de Instrução", 0)
        CR_f76SetGrauInstrucao = False
        Resume L_FIM

    End Function

    ''' <summary>
    ''' Writes pDtPerAqs, formatted by CR_FormatDataEdit for mvarTipoBanco, into pffPerAquisitivo.
    ''' Returns True once the statement runs and False after the error is shown.
    ''' </summary>
    Public Function CR_f76SetNovoPerAqs(pCodPessoa As Integer, _
                                        pDtPerAqs As String) As Boolean

        'Função para alterar o periodo aquisitivo (essa alteração somente ocorrerá, caso o
        'usuário assim escolher após o processamento da rescisão)

        On Error GoTo L_ERRO

        Dim vSql As String
        Dim vErr As Short

        vSql = "UPDATE PESSOA_FIS_FUNC"
        vSql = vSql & " SET pffPerAquisitivo = " & oLib.CR_FormatDataEdit(pDtPerAqs, mvarTipoBanco, "")
        vSql = vSql & " WHERE pffCodPessoa = " & pCodPessoa

        HSIS.BDConexao.Execute(vSql, , -1)

        CR_f76SetNovoPerAqs = True

L_FIM:
        Exit Function

L_ERRO:
        vErr = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Altera Per. Aquisitivo", 0)
        CR_f76SetNovoPerAqs = False
        Resume L_FIM

    End Function

    ''' <summary>
    ''' Writes pNroPontos to pffNroPontosBeneficio for the person. Returns True once the statement
    ''' runs, whether or not a row matched, and False after the error is shown.
    ''' </summary>
    Public Function CR_f76SetNroPontosBeneficio(pCodPessoa As Integer, pNroPontos As Short) As Boolean
        Dim vSql As String
        Dim vErr As Short

        On Error GoTo L_ERRO

        vSql = "UPDATE PESSOA_FIS_FUNC SET "
        vSql = vSql & "pffNroPontosBeneficio= " & pNroPontos

        vSql = vSql & " WHERE pffCodPessoa = " & pCodPessoa

        HSIS.BDConexao.Execute(vSql, , -1)

        CR_f76SetNroPontosBeneficio = True

L_FIM:
        Exit Function

L_ERRO:
        vErr = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Número de Pontos (Benefício)", 0)
        CR_f76SetNroPontosBeneficio = False
        Resume L_FIM

    End Function

End Class
