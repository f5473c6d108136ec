Option Strict Off
Option Explicit On

Partial Friend Class o77CRLib



    ''' <summary>
    ''' Loads one person's mobility details into the ByRef arguments and returns True, or False
    ''' after an error is reported. The data comes from a join of PESSOA_FISICA with PESSOA_PESS,
    ''' and CR_f77MobilitySet is the matching writer.
    ''' </summary>
    Public Function CR_f77MobilityBusca(ByVal CodPessoa As Integer, ByRef pMobilityId As Short, ByRef pMobilityInicio As String, ByRef pMobilityFinal As String, ByRef pMobilityJob As String, ByRef pMobilityPrograma As String, ByRef pMobilityHome As String, ByRef pMobilityProgr1 As String, ByRef pMobilityProgr2 As String, ByRef pMobilityEmailHome As String, ByRef pMobilityGpid As String, ByRef pMobilitySapid As String, ByRef pMobilityEscaninho As String) As Boolean

        Dim vSql As String
        Dim vErro As Short
        Dim rs As ADODB.Recordset

        On Error GoTo Trata_Erro

        vSql = "SELECT pfiMobilityId, pfiMobilityInicio, pfiMobilityFinal,pfiMobilityJob,pfiMobilityPrograma,"

        ' The outputs are cleared before the query, so a missing row or an early error leaves them
        ' as 0 and empty text rather than as the caller's earlier values.
        pMobilityId = 0
        pMobilityInicio = ""
        pMobilityFinal = ""
        pMobilityJob = ""
        pMobilityPrograma = ""
        pMobilityHome = ""
        pMobilityProgr1 = ""
        pMobilityProgr2 = ""
        pMobilityEmailHome = ""
        pMobilityGpid = ""
        pMobilitySapid = ""
        pMobilityEscaninho = ""

        vSql = vSql & "pfiMobilityHome,pfiMobilityProgr1,pfiMobilityProgr2, pfiMobilityEmailHome, pesGpid, pesSapid, pfiEscaninho "

        ' The join means the person needs a row in both tables. If either row is missing, EOF is
        ' hit and the cleared defaults are kept.
        vSql = vSql & "FROM PESSOA_FISICA, PESSOA_PESS WHERE pfiCodPessoa = " & CodPessoa
        vSql = vSql & " AND pfiCodPessoa = pesCodPessoa"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(vSql, , 0)

        ' Only the first row is read. A person code is expected to match at most one row in each
        ' table.
        If rs.EOF = False Then
            ' Prefixing "0" makes a null column read as 0 once the text is converted to Short. A
            ' value of 7 gives "07", which converts to 7.
            pMobilityId = 0 & rs.Fields("pfiMobilityId").Value
            ' Prefixing an empty string gives text even when the column holds null, so the String
            ' argument receives "" rather than a conversion error.
            pMobilityInicio = "" & rs.Fields("pfiMobilityInicio").Value
            pMobilityFinal = "" & rs.Fields("pfiMobilityFinal").Value
            pMobilityJob = "" & rs.Fields("pfiMobilityJob").Value
            pMobilityPrograma = "" & rs.Fields("pfiMobilityPrograma").Value
            pMobilityHome = "" & rs.Fields("pfiMobilityHome").Value
            pMobilityProgr1 = "" & rs.Fields("pfiMobilityProgr1").Value
            pMobilityProgr2 = "" & rs.Fields("pfiMobilityProgr2").Value
            pMobilityEmailHome = "" & rs.Fields("pfiMobilityEmailHome").Value
            pMobilityGpid = "" & rs.Fields("pesgpid").Value
            pMobilitySapid = "" & rs.Fields("pessapid").Value
            'ESCANINHO
            pMobilityEscaninho = "" & rs.Fields("pfiEscaninho").Value

        End If

        ' The result is True even when no row matched. A False result only means an error
        ' occurred.
        CR_f77MobilityBusca = True
Trata_Saida:
        ' rs is still Nothing when Execute itself failed, so the close is guarded.
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function
Trata_Erro:
        ' The error is passed to the shared error display, then control resumes at Trata_Saida so
        ' the recordset is still released.
        vErro = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Mobility", 0)
        CR_f77MobilityBusca = False
        Resume Trata_Saida

    End Function

    ''' <summary>
    ''' Reads the two access flags from PESSOA_PESS using the same reset, read and clean-up pattern
    ''' as CR_f77MobilityBusca. Both flags stay 0 when no row exists.
    ''' </summary>
    Public Function CR_f77PontoWebBusca(ByVal CodPessoa As Integer, ByRef pAcessaPortal As Short, ByRef pAcessaPontoWeb As Short) As Boolean

        Dim vSql As String
        Dim vErro As Short
        Dim rs As ADODB.Recordset

        On Error GoTo Trata_Erro

        vSql = "SELECT pesAcessaPortal, pesAcessaPontoWeb "
        pAcessaPortal = 0
        pAcessaPontoWeb = 0

        vSql = vSql & " FROM PESSOA_PESS WHERE pesCodPessoa = " & CodPessoa

        rs = CR77LibLogin.HSIS.BDConexao.Execute(vSql, , 0)

        If rs.EOF = False Then
            pAcessaPortal = 0 & rs.Fields("pesAcessaPortal").Value
            pAcessaPontoWeb = 0 & rs.Fields("pesAcessaPontoWeb").Value
        End If

        CR_f77PontoWebBusca = True
Trata_Saida:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function
Trata_Erro:
        vErro = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "CR_f77PontoWebBusca", 0)
        CR_f77PontoWebBusca = False
        Resume Trata_Saida

    End Function

    ''' <summary>
    ''' Reads pfiRacaCor for the person. A missing row or a null value gives "". Only an error gives
    ''' False.
    ''' </summary>
    Public Function CR_f77RacaCorBusca(ByVal CodPessoa As Integer, ByRef pRacaCor As String) As Boolean

        Dim vSql As String
        Dim vErro As Short
        Dim rs As ADODB.Recordset

        On Error GoTo Trata_Erro

        vSql = "SELECT pfiRacaCor "

        pRacaCor = ""

        vSql = vSql & "FROM PESSOA_FISICA WHERE pfiCodPessoa = " & CodPessoa

        rs = CR77LibLogin.HSIS.BDConexao.Execute(vSql, , 0)

        If rs.EOF = False Then
            pRacaCor = "" & rs.Fields("pfiRacaCor").Value
        End If

        CR_f77RacaCorBusca = True
Trata_Saida:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function
Trata_Erro:
        vErro = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca RacaCor", 0)
        CR_f77RacaCorBusca = False
        Resume Trata_Saida

    End Function

    ''' <summary>
    ''' Writes the values that CR_f77MobilityBusca reads. It issues one UPDATE on PESSOA_FISICA and
    ''' then one on PESSOA_PESS, and returns True only after both have run.
    ''' </summary>
    Public Function CR_f77MobilitySet(ByVal pCodPessoa As Integer, ByVal pMobilityId As Short, ByVal pMobilityInicio As String, ByVal pMobilityFinal As String, ByVal pMobilityJob As String, ByVal pMobilityPrograma As String, ByVal pMobilityHome As String, ByVal pMobilityProgr1 As String, ByVal pMobilityProgr2 As String, ByVal pMobilityEmailHome As String, ByVal pMobilityGpid As String, ByVal pMobilitySapid As String, ByVal pMobilityEscaninho As String) As Boolean

        Dim vSql As String
        Dim vErro As Short
        On Error GoTo Trata_Erro

        vSql = "UPDATE PESSOA_FISICA"
        ' The result is set to False first because the error path does not assign it. Any failure
        ' therefore returns False.
        CR_f77MobilitySet = False
        vSql = vSql & " SET pfiMobilityId = " & pMobilityId

        ' Any text that IsDate6 does not accept as a date, including "", is stored as NULL.
        ' Accepted dates are rendered by CR_FormatDataEdit for the database type held in
        ' mvarTipoBanco.
        If VBLibrary.VB6Methods.IsDate6(pMobilityInicio) = True Then
            vSql = vSql & ",pfiMobilityInicio= " & CR77Lib.oLib.CR_FormatDataEdit(pMobilityInicio, mvarTipoBanco, "")
        Else
            vSql = vSql & ",pfiMobilityInicio = NULL"
        End If

        If VBLibrary.VB6Methods.IsDate6(pMobilityFinal) = True Then
            vSql = vSql & ",pfiMobilityFinal= " & CR77Lib.oLib.CR_FormatDataEdit(pMobilityFinal, mvarTipoBanco, "")
        Else
            vSql = vSql & ",pfiMobilityFinal = NULL"
        End If

        ' Doubling quotes keeps the value inside one SQL literal. For example, O'Neil is written
        ' as 'O''Neil'.
        vSql = vSql & ",pfiMobilityJob = '" & Replace(pMobilityJob, "'", "''") & "'"
        vSql = vSql & ",pfiMobilityPrograma = '" & Replace(pMobilityPrograma, "'", "''") & "'"
        vSql = vSql & ",pfiMobilityHome = '" & Replace(pMobilityHome, "'", "''") & "'"


        ' Progr1 and Progr2 are written as dates or NULL here, even though the Busca method hands
        ' them back as plain text.
        If VBLibrary.VB6Methods.IsDate6(pMobilityProgr1) = True Then
            vSql = vSql & ",pfiMobilityProgr1= " & CR77Lib.oLib.CR_FormatDataEdit(pMobilityProgr1, mvarTipoBanco, "")
        Else
            vSql = vSql & ",pfiMobilityProgr1 = NULL"
        End If

        If VBLibrary.VB6Methods.IsDate6(pMobilityProgr2) = True Then
            vSql = vSql & ",pfiMobilityProgr2= " & CR77Lib.oLib.CR_FormatDataEdit(pMobilityProgr2, mvarTipoBanco, "")
        Else
            vSql = vSql & ",pfiMobilityProgr2 = NULL"
        End If

        vSql = vSql & ",pfiMobilityEmailHome = '" & Replace(pMobilityEmailHome, "'", "''") & "'"
        vSql = vSql & ",pfiEscaninho = '" & Replace(pMobilityEscaninho, "'", "''") & "'"

        ' If no row matches, nothing changes and the method still returns True.
        vSql = vSql & " WHERE pfiCodPessoa = " & pCodPessoa

        CR77LibLogin.HSIS.BDConexao.Execute(vSql)


        ' The second UPDATE runs as a separate statement. If it fails, the PESSOA_FISICA changes
        ' already executed remain in place and the method returns False.
        vSql = "UPDATE PESSOA_PESS"
        vSql = vSql & " SET pesGpid = '" & Replace(pMobilityGpid, "'", "''") & "'"
        vSql = vSql & ",pesSapid = '" & Replace(pMobilitySapid, "'", "''") & "'"
        vSql = vSql & " WHERE pesCodPessoa = " & pCodPessoa

        CR77LibLogin.HSIS.BDConexao.Execute(vSql)

        CR_f77MobilitySet = True
Trata_Saida:
        Exit Function
Trata_Erro:
        ' Control resumes at Trata_Saida without changing the False result assigned at the start.
        vErro = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Atualiza Mobility", 0)
        Resume Trata_Saida

    End Function


    ''' <summary>
    ''' Overwrites both access flags for the person in a single UPDATE. The Short values are
    ''' concatenated straight into the SQL.
    ''' </summary>
    Public Function CR_f77PontoWebSet(ByVal pCodPessoa As Integer, ByVal pAcessaPortal As Short, ByVal pAcessPontoWeb As Short) As Boolean

        Dim vSql As String
        Dim vErro As Short
        On Error GoTo Trata_Erro

        vSql = "UPDATE PESSOA_PESS"
        CR_f77PontoWebSet = False
        vSql = vSql & " SET pesAcessaPortal = " & pAcessaPortal
        vSql = vSql & ",pesAcessaPontoWeb = " & pAcessPontoWeb
        vSql = vSql & " WHERE pesCodPessoa = " & pCodPessoa

        CR77LibLogin.HSIS.BDConexao.Execute(vSql)

        CR_f77PontoWebSet = True
Trata_Saida:
        Exit Function
Trata_Erro:
        vErro = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "CR_f77PontoWebSet", 0)
        Resume Trata_Saida

    End Function

    ''' <summary>
    ''' Stores the race/colour text with quotes doubled. It returns False only when the statement
    ''' raises an error.
    ''' </summary>
    Public Function CR_f77RacaCorSet(ByVal pCodPessoa As Integer, ByVal pRacaCor As String) As Boolean

        Dim vSql As String
        Dim vErro As Short
        On Error GoTo Trata_Erro

        vSql = "UPDATE PESSOA_FISICA"
        CR_f77RacaCorSet = False
        vSql = vSql & " SET pfiRacaCor = '" & Replace(pRacaCor, "'", "''") & "'"

        vSql = vSql & " WHERE pfiCodPessoa = " & pCodPessoa

        CR77LibLogin.HSIS.BDConexao.Execute(vSql)

        CR_f77RacaCorSet = True
Trata_Saida:
        Exit Function
Trata_Erro:
        vErro = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Atualiza Raça/Cor", 0)
        Resume Trata_Saida

    End Function

    ''' <summary>
    ''' Same single-column UPDATE pattern as CR_f77RacaCorSet, applied to pfiCotaPNE.
    ''' </summary>
    Public Function CR_f77CotaPNESet(ByVal pCodPessoa As Integer, ByVal pCotaPNE As String) As Boolean

        Dim vSql As String
        Dim vErro As Short
        On Error GoTo Trata_Erro

        vSql = "UPDATE PESSOA_FISICA"
        CR_f77CotaPNESet = False
        vSql = vSql & " SET pfiCotaPNE = '" & Replace(pCotaPNE, "'", "''") & "'"

        vSql = vSql & " WHERE pfiCodPessoa = " & pCodPessoa

        CR77LibLogin.HSIS.BDConexao.Execute(vSql)

        CR_f77CotaPNESet = True
Trata_Saida:
        Exit Function
Trata_Erro:
        vErro = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Atualiza Cota PNE", 0)
        Resume Trata_Saida

    End Function

    ''' <summary>
    ''' Reads pfiCotaPNE, which CR_f77CotaPNESet writes. A missing row leaves "" and still returns
    ''' True.
    ''' </summary>
    Public Function CR_f77CotaPNEBusca(ByVal CodPessoa As Integer, ByRef pCotaPNE As String) As Boolean

        Dim vSql As String
        Dim vErro As Short
        Dim rs As ADODB.Recordset

        On Error GoTo Trata_Erro

        vSql = "SELECT pfiCotaPNE "

        pCotaPNE = ""
        vSql = vSql & "FROM PESSOA_FISICA WHERE pfiCodPessoa = " & CodPessoa

        rs = CR77LibLogin.HSIS.BDConexao.Execute(vSql, , 0)

        If rs.EOF = False Then
            pCotaPNE = "" & rs.Fields("pfiCotaPNE").Value
        End If

        CR_f77CotaPNEBusca = True
Trata_Saida:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function
Trata_Erro:
        vErro = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Cota PNE", 0)
        CR_f77CotaPNEBusca = False
        Resume Trata_Saida

    End Function

    ''' <summary>
    ''' Reads the two ceding-employer regime codes from PESSOA_FIS_FUNC. The "0 &amp;" prefix turns
    ''' nulls into 0, and both outputs stay 0 when the person has no row there.
    ''' </summary>
    Public Function CR_f77BuscaComplTrabCed(ByVal CodPessoa As Integer, ByRef pTpRegTrab As Short, ByRef pTpRegPrev As Short) As Boolean

        Dim vSql As String
        Dim vErro As Short
        Dim rs As ADODB.Recordset

        On Error GoTo Trata_Erro

        vSql = "SELECT pffESTpRegTrabCedente, pffESTpRegPrevCedente "
        ' The False result is set before the query, and both outputs are cleared, so an early exit
        ' through the error path reports False.
        CR_f77BuscaComplTrabCed = False
        pTpRegTrab = 0
        pTpRegPrev = 0
        vSql = vSql & "FROM PESSOA_FIS_FUNC WHERE pffCodPessoa = " & CodPessoa

        rs = CR77LibLogin.HSIS.BDConexao.Execute(vSql, , 0)

        If rs.EOF = False Then
            pTpRegTrab = 0 & rs.Fields("pffESTpRegTrabCedente").Value
            pTpRegPrev = 0 & rs.Fields("pffESTpRegPrevCedente").Value

        End If

        CR_f77BuscaComplTrabCed = True
Trata_Saida:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function
Trata_Erro:
        vErro = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Cota PNE", 0)
        CR_f77BuscaComplTrabCed = False
        Resume Trata_Saida

    End Function

    ''' <summary>
    ''' Same single-column UPDATE pattern as CR_f77CotaPNESet, applied to pfiCotaPNP.
    ''' </summary>
    Public Function CR_f77CotaPNPSet(ByVal pCodPessoa As Integer, ByVal pCotaPNP As String) As Boolean

        Dim vSql As String
        Dim vErro As Short
        On Error GoTo Trata_Erro

        vSql = "UPDATE PESSOA_FISICA"
        CR_f77CotaPNPSet = False
        vSql = vSql & " SET pfiCotaPNP = '" & Replace(pCotaPNP, "'", "''") & "'"

        vSql = vSql & " WHERE pfiCodPessoa = " & pCodPessoa

        CR77LibLogin.HSIS.BDConexao.Execute(vSql)

        CR_f77CotaPNPSet = True
Trata_Saida:
        Exit Function
Trata_Erro:
        vErro = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Atualiza Cota PNP", 0)
        Resume Trata_Saida

    End Function

    ''' <summary>
    ''' Reads pfiCotaPNP, which CR_f77CotaPNPSet writes, with "" as the value for a missing row or a
    ''' null.
    ''' </summary>
    Public Function CR_f77CotaPNPBusca(ByVal CodPessoa As Integer, ByRef pCotaPNP As String) As Boolean

        Dim vSql As String
        Dim vErro As Short
        Dim rs As ADODB.Recordset

        On Error GoTo Trata_Erro

        vSql = "SELECT pfiCotaPNP "

        pCotaPNP = ""
        vSql = vSql & "FROM PESSOA_FISICA WHERE pfiCodPessoa = " & CodPessoa

        rs = CR77LibLogin.HSIS.BDConexao.Execute(vSql, , 0)

        If rs.EOF = False Then
            pCotaPNP = "" & rs.Fields("pfiCotaPNP").Value
        End If

        CR_f77CotaPNPBusca = True
Trata_Saida:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function
Trata_Erro:
        vErro = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Cota PNP", 0)
        CR_f77CotaPNPBusca = False
        Resume Trata_Saida

    End Function

    ''' <summary>
    ''' Updates the professional-council columns of PESSOA_FISICA in one statement. The issue and
    ''' expiry dates go through the same IsDate6 test as the mobility dates.
    ''' </summary>
    Public Function CR_f77OrgaoClasseSet(ByVal pCodPessoa As Integer, ByVal pSigla As String, ByVal pDataEmissao As String, ByVal pDataValidade As String, ByVal pConselho As String, ByVal pEstado As String, ByVal pRegistro As String) As Boolean

        Dim vSql As String
        Dim vErro As Short
        On Error GoTo Trata_Erro

        vSql = "UPDATE PESSOA_FISICA"
        CR_f77OrgaoClasseSet = False
        vSql = vSql & " SET pfiProfisSiglaConselho = '" & Replace(pSigla, "'", "''") & "'"
        ' An empty or non-date pDataEmissao clears pfiESOCDtExpedicao to NULL rather than leaving
        ' the column unchanged.
        If VBLibrary.VB6Methods.IsDate6(pDataEmissao) = True Then
            vSql = vSql & ",pfiESOCDtExpedicao= " & CR77Lib.oLib.CR_FormatDataEdit(pDataEmissao, mvarTipoBanco, "")
        Else
            vSql = vSql & ",pfiESOCDtExpedicao = NULL"
        End If
        If VBLibrary.VB6Methods.IsDate6(pDataValidade) = True Then
            vSql = vSql & ",pfiESOCDtValidade= " & CR77Lib.oLib.CR_FormatDataEdit(pDataValidade, mvarTipoBanco, "")
        Else
            vSql = vSql & ",pfiESOCDtValidade = NULL"
        End If
        vSql = vSql & ",pfiProfisNomeConselho = '" & Replace(pConselho, "'", "''") & "'"
        vSql = vSql & ",pfiProfisRegiaoConselho = '" & Replace(pEstado, "'", "''") & "'"
        vSql = vSql & ",pfiNroRegProfis = '" & Replace(pRegistro, "'", "''") & "'"

        vSql = vSql & " WHERE pfiCodPessoa = " & pCodPessoa

        CR77LibLogin.HSIS.BDConexao.Execute(vSql)

        CR_f77OrgaoClasseSet = True
Trata_Saida:
        Exit Function
Trata_Erro:
        vErro = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Atualiza Órgão de Classe", 0)
        Resume Trata_Saida

    End Function

    ''' <summary>
    ''' Builds a SELECT from caller-supplied table, column, filter and order fragments. It returns
    ''' the Descricao column of the first row and also copies it into pObjeto. The fragments are
    ''' inserted as given, so they must already be valid SQL for the connected database.
    ''' </summary>
    Public Function CR_f77GetGenerica(ByVal plTabela As String, ByVal plCampoDescricao As String, ByVal plCampoCod1 As String, ByVal plCampoCod2 As String, ByVal plFiltro As String, ByVal plDistinct As Boolean, ByVal plOrdem As String, ByRef pObjeto As String) As String

        Dim rs As ADODB.Recordset
        Dim vSql As String = ""
        Dim vChave As String = ""
        Dim vErro As Short
        On Error GoTo Trata_Erro

        CR_f77GetGenerica = ""

        vSql = ""
        vSql = vSql & " SELECT "
        ' Example: table T, description nome, Cod1 cod, no Cod2, filter ativo = 1, no DISTINCT and
        ' order nome give " SELECT  nome AS Descricao  ,cod AS Cod1  FROM T  WHERE ativo = 1
        ' ORDER BY nome ".
        If plDistinct Then vSql = vSql & " DISTINCT "
        vSql = vSql & " " & plCampoDescricao & " AS Descricao "
        If plCampoCod1 <> "" Then
            vSql = vSql & " ," & plCampoCod1 & " AS Cod1 "
        End If
        ' Cod2 is added only when Cod1 is also given, so a Cod2 passed without a Cod1 is ignored.
        If plCampoCod1 <> "" And plCampoCod2 <> "" Then
            vSql = vSql & " ," & plCampoCod2 & " AS Cod2 "
        End If
        vSql = vSql & " FROM " & plTabela & " "
        If plFiltro <> "" Then
            vSql = vSql & " WHERE " & plFiltro & " "
        End If
        If plOrdem <> "" Then
            vSql = vSql & " ORDER BY " & plOrdem & " "
        End If

        rs = CR77LibLogin.HSIS.BDConexao.Execute(vSql, , 0)

        ' Rows after the first are ignored, so the filter and order decide which description comes
        ' back.
        If rs.EOF = False Then
            CR_f77GetGenerica = rs.Fields("Descricao").Value
            pObjeto = rs.Fields("Descricao").Value
        Else
            CR_f77GetGenerica = ""
            pObjeto = ""
        End If

        ' The normal path closes the recordset here and exits before reaching either label.
        rs.Close()
        rs = Nothing
        Exit Function
' On an error the function returns the "" assigned at the start, and pObjeto keeps whatever value
' it held before the call.
Trata_Erro:
        vErro = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Carga das Empresas GetGenerica", 0)
        Resume Trata_Saida
' This label is reached only through Resume. Its guard covers the case where Execute failed before
' rs was assigned.
Trata_Saida:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function
    End Function

End Class
