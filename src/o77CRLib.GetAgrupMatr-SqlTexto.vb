' Lookup helpers that each build one SQL statement, run it on HSIS.BDConexao, read only the first
' row of the ADODB recordset, and return one column or fill ByRef outputs. String arguments placed
' inside quoted literals go through CR_f77SqlTexto; Integer arguments are concatenated directly,
' and dates come from oLib.CR_FormatData. Most functions use On Error GoTo with a Finally-style
' label that closes the recordset and sets the result, plus a handler that resets the result to
' "", 0 or False and resumes at that label. Two functions use On Error Resume Next instead. Option
' Strict Off is what lets recordset values convert implicitly into String and Short here.
Option Strict Off
Option Explicit On
Imports ADODB
Imports VB = Microsoft.VisualBasic

Partial Friend Class o77CRLib

    ''' <summary>
    ''' Returns tppCodAgrupMatr for a person type code, or "" when no row matches, the column is
    ''' null, or any error occurs.
    ''' </summary>
    Function CR_f77GetAgrupMatr(ByVal pCodTpPes As String) As String
        Dim vDesc As String
        Dim mQuery As String = ""

        On Error GoTo ErrorHandler

        vDesc = ""
        mQuery = "SELECT * FROM TIPO_PESSOA "
        mQuery = mQuery & " WHERE tppCodTipoPessoa = '" & CR_f77SqlTexto(pCodTpPes) & "'"

        Dim pRs As ADODB.Recordset
        pRs = HSIS.BDConexao.Execute(mQuery)

        If Not pRs.EOF Then
            If Not IsDBNull(pRs.Fields("tppCodAgrupMatr").Value) Then
                vDesc = pRs.Fields("tppCodAgrupMatr").Value
            End If
        End If

[Finally]:
        ' Execute may have failed before pRs was assigned, so the Nothing check avoids a second
        ' error while cleaning up.
        If Not pRs Is Nothing Then
            pRs.Close()
        End If
        pRs = Nothing
        ' The result is assigned in the cleanup block, so the normal path and the error path both
        ' return vDesc from one place.
        CR_f77GetAgrupMatr = vDesc
        Exit Function

ErrorHandler:
        vDesc = ""
        Resume [Finally]
    End Function

    ''' <summary>
    ''' Returns tppESTipoVinculo for a person type as a Short, with 0 for a missing row, a null
    ''' column, or any error.
    ''' </summary>
    Function CR_f77GetTipoVinculo(ByVal pCodTpPes As String) As Short
        Dim vCod As Short
        Dim mQuery As String = ""

        On Error GoTo ErrorHandler

        vCod = 0
        mQuery = "SELECT * FROM TIPO_PESSOA "
        mQuery = mQuery & " WHERE tppCodTipoPessoa = '" & CR_f77SqlTexto(pCodTpPes) & "'"

        Dim pRs As ADODB.Recordset
        pRs = HSIS.BDConexao.Execute(mQuery)

        If Not pRs.EOF Then
            If Not IsDBNull(pRs.Fields("tppESTipoVinculo").Value) Then
                ' Prefixing "0" with & builds a string that is then converted to Short: a value of
                ' 3 gives "03" and then 3, and an empty value gives "0" and then 0. A non-numeric
                ' value raises a conversion error, which the handler turns into 0.
                vCod = 0 & pRs.Fields("tppESTipoVinculo").Value
            End If
        End If

[Finally]:
        If Not pRs Is Nothing Then
            pRs.Close()
        End If
        pRs = Nothing
        CR_f77GetTipoVinculo = vCod
        Exit Function

ErrorHandler:
        vCod = 0
        Resume [Finally]
    End Function

    ''' <summary>
    ''' Two-step lookup: from the candidate row it takes the selection process code, then reads that
    ''' process's cargo and lotação into the ByRef outputs. It returns True only when both queries
    ''' find a row; every early exit leaves the default False.
    ''' </summary>
    Function CR_f77GetCargoLotacaoCandidato(ByVal pCodPessoa As Integer, ByRef pCodLot As String, ByRef pCodcargo As String) As Boolean
        Dim mQuery As String
        Dim pRs As ADODB.Recordset
        Dim mProc As String = ""

        'Tenta achar o código do processo seletivo a qual o candidato informado corresponde
        On Error GoTo NotFound
        mQuery = "SELECT pcaCodProcSeletivo FROM PESSOA_CANDIDATO"
        ' Both outputs are cleared before any query, so callers see "" for any output that was
        ' never reached.
        pCodcargo = ""
        pCodLot = ""
        mQuery = mQuery & " WHERE pcaCodPessoa = " & pCodPessoa
        pRs = HSIS.BDConexao.Execute(mQuery)
        If pRs.EOF Then
            GoTo [Finally]
        End If
        If IsDBNull(pRs.Fields("pcaCodProcSeletivo").Value) Then
            GoTo [Finally]
        End If
        mProc = pRs.Fields("pcaCodProcSeletivo").Value

        'Busca o código da lotação e do cargo do processo a qual o candidato pertence
        mQuery = "SELECT * FROM RES_PROC_SELETIVO"
        mQuery = mQuery & " WHERE pslCodProcSeletivo = '" & CR_f77SqlTexto(mProc) & "'"
        ' The first recordset is closed before the variable is reused, so the cleanup block only
        ' has the second one to close.
        pRs.Close()
        pRs = Nothing
        pRs = HSIS.BDConexao.Execute(mQuery)
        If pRs.EOF Then
            GoTo [Finally]
        End If
        pCodcargo = pRs.Fields("pslCodCargo").Value
        pCodLot = pRs.Fields("pslCodLotacao").Value

        ' This line is reached only after both fields were read without error.
        CR_f77GetCargoLotacaoCandidato = True

[Finally]:
        If Not pRs Is Nothing Then
            pRs.Close()
        End If
        pRs = Nothing
        Exit Function

' Any runtime error leads here, not only a missing row.
NotFound:
        CR_f77GetCargoLotacaoCandidato = False
        Resume [Finally]
    End Function

    ''' <summary>
    ''' Returns the housing code of the person's open link, meaning alvDataSaida is null, or "" when
    ''' there is none or on error.
    ''' </summary>
    Function CR_f77GetCodAlojamento(ByVal pEmp As String, ByVal pCodPessoa As Integer) As String
        Dim pSql As String = ""

        On Error GoTo ErrorHandler

        pSql = "SELECT alvCodAlojamento FROM ALJ_VINC_ALOJAMENTO "
        pSql = pSql & " WHERE alvCodEmpresa='" & CR_f77SqlTexto(pEmp) & "'"
        pSql = pSql & " AND alvCodPessoa=" & pCodPessoa
        pSql = pSql & " AND alvDataSaida Is Null"
        ' Sorting by entry date descending makes the first row, the only one read, the most recent
        ' open entry if several exist.
        pSql = pSql & " Order By alvDataEntrada DESC"

        Dim pRS As ADODB.Recordset
        pRS = HSIS.BDConexao.Execute(pSql)

        If pRS.EOF Then
            CR_f77GetCodAlojamento = ""
        Else
            CR_f77GetCodAlojamento = pRS.Fields("alvCodAlojamento").Value
        End If

[Finally]:
        If Not pRS Is Nothing Then
            pRS.Close()
        End If
        pRS = Nothing
        Exit Function

ErrorHandler:
        CR_f77GetCodAlojamento = ""
        Resume [Finally]
    End Function

    ''' <summary>
    ''' Joins a person's disease records with the disease table on the disease code and matches one
    ''' consultation by company, date and hour. It returns the CID with dots removed, or "" when
    ''' nothing matches or on error.
    ''' </summary>
    Function CR_f77GetCodCid(ByVal pCodPessoa As Integer, ByVal pEmpExMed As String, ByVal pDtConsulta As String, ByVal pHoraConsulta As String) As String
        Dim mQuery As String = ""

        On Error GoTo ErrorHandler

        CR_f77GetCodCid = ""
        mQuery = "SELECT * FROM SAU_DOENCA_PESSOA, SAU_DOENCA"
        mQuery = mQuery & " WHERE "
        mQuery = mQuery & " sdpCodPessoa = " & pCodPessoa
        mQuery = mQuery & " AND sdcCodEmpresa = '" & CR_f77SqlTexto(pEmpExMed) & "'"
        mQuery = mQuery & " AND sdpCodDoenca = sdcCodDoenca"
        ' The date text comes from oLib.CR_FormatData for the database type held in mvarTipoBanco,
        ' so it is not wrapped in quotes here.
        mQuery = mQuery & " AND sdpDataConsulta = " & oLib.CR_FormatData(pDtConsulta, mvarTipoBanco)
        mQuery = mQuery & " AND sdpHoraConsulta ='" & CR_f77SqlTexto(pHoraConsulta) & "'"

        Dim pRS As ADODB.Recordset
        pRS = HSIS.BDConexao.Execute(mQuery)

        If Not pRS.EOF Then
            ' Concatenating with "" turns a null into "". Replace then strips every dot, so a
            ' stored "J45.0" is returned as "J450".
            CR_f77GetCodCid = Replace("" & pRS.Fields("sdcCID").Value, ".", "")
        End If

[Finally]:
        If Not pRS Is Nothing Then
            pRS.Close()
        End If
        pRS = Nothing
        Exit Function

ErrorHandler:
        CR_f77GetCodCid = ""
        Resume [Finally]
    End Function

    ''' <summary>
    ''' Reverse lookup of the disease code by company and CID. The CID must match the stored text
    ''' exactly, so a dotless value from CR_f77GetCodCid only matches if it is stored without dots.
    ''' It returns 0 when there is no match or on error.
    ''' </summary>
    Function CR_f77GetCodDoencaPeloCid(ByVal pEmpExMed As String, ByVal pCodCID As String) As Integer
        Dim mQuery As String = ""

        On Error GoTo ErrorHandler

        CR_f77GetCodDoencaPeloCid = 0
        mQuery = "SELECT * FROM SAU_DOENCA"
        mQuery = mQuery & " WHERE "
        mQuery = mQuery & " sdcCodEmpresa = '" & CR_f77SqlTexto(pEmpExMed) & "'"
        mQuery = mQuery & " AND sdcCID ='" & CR_f77SqlTexto(pCodCID) & "'"

        Dim pRS As ADODB.Recordset
        pRS = HSIS.BDConexao.Execute(mQuery)

        If Not pRS.EOF Then
            CR_f77GetCodDoencaPeloCid = pRS.Fields("sdcCodDoenca").Value
        End If

[Finally]:
        If Not pRS Is Nothing Then
            pRS.Close()
        End If
        pRS = Nothing
        Exit Function

ErrorHandler:
        CR_f77GetCodDoencaPeloCid = 0
        Resume [Finally]
    End Function

    ''' <summary>
    ''' Finds the business line for a lotação. EMPRESA_DESCRITOR maps the given company to
    ''' dcrCodEmpLotac, and that value is matched against CodEmpresa in the line table. It returns
    ''' "" when nothing matches.
    ''' </summary>
    Function CR_f77GetCodLinhaNeg(ByVal pCodEmp As String, ByVal pCodLotacao As String) As String
        Dim pSql, pDesc As String
        Dim pRs As ADODB.Recordset
        Dim mvarLibErro As Short

        On Error GoTo vrHandler
        pSql = "SELECT CodLinha FROM CAD_LINHA_NEGOCIO_LOTACAO, EMPRESA_DESCRITOR"
        pDesc = ""
        pSql = pSql & " WHERE dcrCodEmpresa= '" & CR_f77SqlTexto(pCodEmp) & "'"
        pSql = pSql & " and dcrCodEmpLotac= CodEmpresa"
        pSql = pSql & " and CodLotacao= '" & CR_f77SqlTexto(pCodLotacao) & "'"
        pRs = HSIS.BDConexao.Execute(pSql)
        If Not pRs.EOF Then
            pDesc = "" & pRs.Fields("CodLinha").Value
        End If

vrFinally:
        If Not pRs Is Nothing Then
            pRs.Close()
        End If
        pRs = Nothing
        CR_f77GetCodLinhaNeg = pDesc
        Exit Function

vrHandler:
        ' Errors are shown through oErr.CR_ExibeErros, passing code 16 and a caption. pDesc is
        ' still "" at that point, so the function returns "".
        mvarLibErro = oErr.CR_ExibeErros(VB.Err.Number, VB.Err.Description, 16, "Busca Cód. Linha Negócio", 0)
        Resume vrFinally
    End Function

    ''' <summary>
    ''' Maps a cost center of a company to its lotação through MAPA_CUSTO and returns it trimmed, or
    ''' "" when there is no row or on error.
    ''' </summary>
    Function CR_f77GetCodLotacao(ByVal pEmpLotac As String, ByVal pCodCCusto As String) As String
        Dim pSql, pDesc As String
        Dim pRs As ADODB.Recordset

        On Error GoTo ErrorHandler

        pSql = "SELECT mapCodLotacao FROM MAPA_CUSTO"
        pSql = pSql & " WHERE mapCodEmpresa = '" & CR_f77SqlTexto(pEmpLotac) & "' "
        pSql = pSql & " AND mapCodCentroCusto = '" & CR_f77SqlTexto(pCodCCusto) & "' "
        pRs = HSIS.BDConexao.Execute(pSql)

        If pRs.EOF Then
            pDesc = ""
        Else
            pDesc = Trim(pRs.Fields("mapCodlotacao").Value)
        End If

[Finally]:
        If Not pRs Is Nothing Then
            pRs.Close()
        End If
        pRs = Nothing
        CR_f77GetCodLotacao = pDesc
        Exit Function

ErrorHandler:
        pDesc = ""
        Resume [Finally]
    End Function

    ''' <summary>
    ''' Returns True whenever the query runs, even when no area is linked to the lotação. In that
    ''' case both outputs stay "", so callers must check pCodArea to tell found from not found. It
    ''' returns False only on error.
    ''' </summary>
    Function CR_f77GetCodNomeCadArea(ByVal pEmp As String, ByVal pCodLotacao As String, ByRef pCodArea As String, ByRef pDenomArea As String) As Boolean
        Dim pSql As String = ""

        On Error GoTo ErrorHandler

        CR_f77GetCodNomeCadArea = False
        pCodArea = ""
        pDenomArea = ""

        pSql = "SELECT CA.CodArea, CA.Denominacao FROM CAD_AREA CA, CAD_AREA_LOTACAO CAL"
        pSql = pSql & " WHERE CAL.CodEmpresa = '" & CR_f77SqlTexto(pEmp) & "'"
        pSql = pSql & " AND CAL.CodLotacao = '" & CR_f77SqlTexto(pCodLotacao) & "'"
        pSql = pSql & " AND CAL.CodEmpresa = CA.CodEmpresa"
        pSql = pSql & " AND CAL.CodArea = CA.CodArea"

        Dim pRS As ADODB.Recordset
        pRS = HSIS.BDConexao.Execute(pSql)

        If Not pRS.EOF Then
            pCodArea = "" & pRS.Fields("CodArea").Value
            pDenomArea = "" & pRS.Fields("Denominacao").Value
        End If
        CR_f77GetCodNomeCadArea = True

[Finally]:
        If Not pRS Is Nothing Then
            pRS.Close()
        End If
        pRS = Nothing
        Exit Function

ErrorHandler:
        CR_f77GetCodNomeCadArea = False
        Resume [Finally]
    End Function

    ''' <summary>
    ''' Returns the project code for a company, cost center and business line, or "" when there is
    ''' none. Errors are shown through oErr with the same code 16 used by CR_f77GetCodLinhaNeg.
    ''' </summary>
    Function CR_f77GetCodProjetoLinhaNeg(ByVal pCodEmp As String, ByVal pCodCCusto As String, ByVal pCodLinha As String) As String
        Dim pSql, pDesc As String
        Dim pRs As ADODB.Recordset
        Dim mvarLibErro As Short

        On Error GoTo vrHandler
        pSql = "SELECT CodProjeto FROM LINHA_NEGOCIO_PROJETO"
        pDesc = ""
        pSql = pSql & " WHERE CodEmpresa = '" & CR_f77SqlTexto(pCodEmp) & "'"
        pSql = pSql & " and CodCentroCusto= '" & CR_f77SqlTexto(pCodCCusto) & "'"
        pSql = pSql & " and CodLinha= '" & CR_f77SqlTexto(pCodLinha) & "'"
        pRs = HSIS.BDConexao.Execute(pSql)
        If Not pRs.EOF Then
            pDesc = "" & pRs.Fields("CodProjeto").Value
        End If

vrFinally:
        If Not pRs Is Nothing Then
            pRs.Close()
        End If
        pRs = Nothing
        CR_f77GetCodProjetoLinhaNeg = pDesc
        Exit Function

vrHandler:
        mvarLibErro = oErr.CR_ExibeErros(VB.Err.Number, VB.Err.Description, 16, "Busca Cód. Projeto (Linha Negócio)", 0)
        Resume vrFinally
    End Function

    ''' <summary>
    ''' Reads one text column from a table chosen by the caller. pTipo picks the key and result
    ''' columns: 1 gives Denominacao by Codigo, 2 gives iecDenominacao by iecCodIndicEconomico, and
    ''' 3 gives EmailAutorizador by Codigo. Any other pTipo runs no query and returns "".
    ''' </summary>
    Function CR_f77GetDescrFinanc(ByVal pTipo As Short, ByVal pTabela As String, ByVal pCodItem As String) As String
        Dim pTmpDescr As String
        Dim pTmp As String
        Dim pRs As ADODB.Recordset

        On Error GoTo vrHandler

        ' A table name cannot go inside a quoted literal, so it is cleared if it holds any
        ' character other than letters, digits, underscore or dot. "dbo.EVENTOS" passes, while
        ' "EVENTOS X" becomes "". The SQL then fails to run, and the handler returns "".
        If pTabela Like "*[!A-Za-z0-9_.]*" Then pTabela = ""
        pTmp = ""
        pTmpDescr = ""
        If pTipo = 1 Then 'Eventos
            pTmp = "SELECT * FROM " & pTabela
            pTmp = pTmp & " WHERE Codigo='" & CR_f77SqlTexto(pCodItem) & "'"
            pRs = HSIS.BDConexao.Execute(pTmp)
            If Not pRs.EOF Then
                pTmpDescr = pRs.Fields("Denominacao").Value
            End If
        ElseIf pTipo = 2 Then
            pTmp = "SELECT * FROM " & pTabela
            pTmp = pTmp & " WHERE iecCodIndicEconomico='" & CR_f77SqlTexto(pCodItem) & "'"
            pRs = HSIS.BDConexao.Execute(pTmp)
            If Not pRs.EOF Then
                pTmpDescr = pRs.Fields("iecDenominacao").Value
            End If
        ElseIf pTipo = 3 Then
            pTmp = "SELECT * FROM " & pTabela
            pTmp = pTmp & " WHERE Codigo='" & CR_f77SqlTexto(pCodItem) & "'"
            pRs = HSIS.BDConexao.Execute(pTmp)
            If Not pRs.EOF Then
                pTmpDescr = pRs.Fields("EmailAutorizador").Value
            End If
        End If

' pRs stays Nothing when pTipo matched no branch, so the Nothing check skips Close.
vrFinally:
        If Not pRs Is Nothing Then
            pRs.Close()
        End If
        pRs = Nothing
        CR_f77GetDescrFinanc = pTmpDescr
        Exit Function

vrHandler:
        pTmpDescr = ""
        Resume vrFinally
    End Function

    ''' <summary>
    ''' Reads the termination date of a person. It returns True whenever the query runs, and pDtResc
    ''' is filled only when the value passes VBLibrary.VB6Methods.IsDate6; otherwise it stays "". It
    ''' returns False only on error.
    ''' </summary>
    Function CR_f77GetDtRescisao(ByVal pCodPessoa As Integer, ByRef pDtResc As String) As Boolean
        Dim mQuery As String = ""
        Dim mvarLibErro As Short

        On Error GoTo ErrorHandler

        CR_f77GetDtRescisao = False
        pDtResc = ""

        mQuery = "SELECT pffDtRescisao FROM PESSOA_FIS_FUNC "
        mQuery = mQuery & " WHERE pffCodPessoa = " & pCodPessoa

        Dim pRs As ADODB.Recordset
        pRs = HSIS.BDConexao.Execute(mQuery)

        If Not pRs.EOF Then
            If VBLibrary.VB6Methods.IsDate6(pRs.Fields("pffDtRescisao").Value) Then
                pDtResc = pRs.Fields("pffDtRescisao").Value
            End If
        End If

        CR_f77GetDtRescisao = True
[Finally]:
        If Not pRs Is Nothing Then
            pRs.Close()
        End If
        pRs = Nothing
        mQuery = ""
        Exit Function

ErrorHandler:
        With oErr
            ' ErrorToString supplies the message of the current error to oErr.CR_TrataErros, and
            ' "BuscaDtRescisao" labels where the error happened.
            mvarLibErro = .CR_TrataErros(Err.Number, ErrorToString, 0, "BuscaDtRescisao")
        End With
        CR_f77GetDtRescisao = False
        Resume [Finally]                               'Retoma a execucao no bloco Finally
    End Function

    ''' <summary>
    ''' Returns pfuDtTermProrrogContr as text, with "" for a missing row, a null value, or an error.
    ''' The value is passed through as stored, without date validation.
    ''' </summary>
    Function CR_f77GetDtTermProrrogContr(ByVal pCodPessoa As Integer) As String
        Dim mQuery As String
        Dim pRs As ADODB.Recordset
        Dim mRet As String

        On Error GoTo ErrorHandler
        mQuery = "SELECT pfuDtTermProrrogContr FROM PESSOA_FUNC WHERE pfuCodPessoa = " & pCodPessoa
        pRs = HSIS.BDConexao.Execute(mQuery)
        If pRs.EOF Then
            mRet = ""
        Else
            mRet = "" & pRs.Fields("pfuDtTermProrrogContr").Value
        End If

[Finally]:
        If Not pRs Is Nothing Then
            pRs.Close()
        End If
        pRs = Nothing
        CR_f77GetDtTermProrrogContr = mRet
        Exit Function

ErrorHandler:
        mRet = ""
        Resume [Finally]
    End Function

    Function CR_f77GetFolhaBeneficio(ByVal pEmp As String, ByVal pTpFol As String) As Short
        Dim pTmp As String
        Dim pRs As ADODB.Recordset

        ' With Resume Next, a failing statement is skipped rather than ending the function, so the
        ' 0 set below stays as the result unless a later assignment succeeds.
        On Error Resume Next

        CR_f77GetFolhaBeneficio = 0
        pTmp = "SELECT * FROM TIPOFOLHA WHERE tflCodEmpresa='" & CR_f77SqlTexto(pEmp) & "'"
        pTmp = pTmp & " AND tflCodFolha='" & CR_f77SqlTexto(pTpFol) & "'"
        pRs = HSIS.BDConexao.Execute(pTmp)
        If pRs.EOF Then
            CR_f77GetFolhaBeneficio = 0
        Else
            ' A null tflIdFolha1 is checked explicitly because assigning DBNull to the Short
            ' result would raise an error.
            If IsDBNull(pRs.Fields("tflIdFolha1").Value) Then
                CR_f77GetFolhaBeneficio = 0
            Else
                CR_f77GetFolhaBeneficio = pRs.Fields("tflIdFolha1").Value
            End If
        End If
        pRs.Close()
        pRs = Nothing
        pTmp = ""
    End Function

    ''' <summary>
    ''' Returns 1 or 2 for the company's payroll type when a row exists and pTpProcesso is 1 to 6 or
    ''' a code starting with 6; otherwise it returns 0. For 1 to 5 the answer comes from a bit of
    ''' tflIdFolha2, and for codes starting with 6 it comes from tflESTpFolhaESocial.
    ''' </summary>
    Function CR_f77GetFolhaProcesso(ByVal pTpProcesso As Short, ByVal pEmp As String, ByVal pTpFol As String) As Short
        Dim pTmp As String
        Dim pRs As ADODB.Recordset
        Dim cont As Short
        Dim fbase As Short
        Dim fval0 As Short
        Dim fval1 As Short
        Dim fval2 As Short
        Dim fval3 As Short
        Dim fval4 As Short
        Dim fval6 As Short
        Dim fyear As Short

        On Error Resume Next

        CR_f77GetFolhaProcesso = 0

        ' A code whose first digit is 6 carries a variant in its last digit: 61 gives fyear 1 and
        ' 62 gives fyear 2, and both then become 6. A plain 6 gives fyear 6, which matches neither
        ' branch below, so fval6 stays 0 and the result is 2.
        If VB.Left(CStr(pTpProcesso), 1) = 6 Then
            fyear = Val(VB.Right(CStr(pTpProcesso), 1))
            pTpProcesso = 6
        End If

        pTmp = "SELECT * FROM TIPOFOLHA WHERE tflCodEmpresa='" & CR_f77SqlTexto(pEmp) & "'"
        pTmp = pTmp & " AND tflCodFolha='" & CR_f77SqlTexto(pTpFol) & "'"
        pRs = HSIS.BDConexao.Execute(pTmp)
        If pRs.EOF Then
            CR_f77GetFolhaProcesso = 0
        Else
            ' A null or blank field in either branch sets 0 here, but the flags then stay 0, so
            ' the selection after this block overwrites the result with 2.
            If pTpProcesso = 6 Then
                If IsDBNull(pRs.Fields("tflESTpFolhaESocial").Value) Then
                    CR_f77GetFolhaProcesso = 0
                Else
                    If Trim(pRs.Fields("tflESTpFolhaESocial").Value) = "" Then
                        CR_f77GetFolhaProcesso = 0
                    Else
                        'MENSAL
                        If fyear = 1 Then
                            ' With fyear 1, eSocial types 1, 4, 5 and 6 set the flag. With fyear
                            ' 2, only type 3 sets it.
                            If pRs.Fields("tflESTpFolhaESocial").Value = 1 _
                            Or pRs.Fields("tflESTpFolhaESocial").Value = 4 _
                            Or pRs.Fields("tflESTpFolhaESocial").Value = 5 _
                            Or pRs.Fields("tflESTpFolhaESocial").Value = 6 Then
                                fval6 = 1
                            Else
                                fval6 = 0
                            End If
                        ElseIf fyear = 2 Then
                            If pRs.Fields("tflESTpFolhaESocial").Value = 3 Then
                                fval6 = 1
                            Else
                                fval6 = 0
                            End If
                        End If
                    End If
                End If
            Else
                If IsDBNull(pRs.Fields("tflIdFolha2").Value) Then
                    CR_f77GetFolhaProcesso = 0
                Else
                    If Trim(pRs.Fields("tflIdFolha2").Value) = "" Then
                        CR_f77GetFolhaProcesso = 0
                    Else
                        ' tflIdFolha2 is read as a five-bit mask and peeled from bit 16 down to
                        ' bit 1. For example, 19 = 16 + 2 + 1 sets fval4, fval1 and fval0. This
                        ' decoding matches the bits only for values 0 to 31.
                        fbase = pRs.Fields("tflIdFolha2").Value
                        For cont = 4 To 0 Step -1
                            If cont = 4 Then
                                If fbase >= 16 Then
                                    fval4 = 1
                                    fbase = fbase - 16
                                Else
                                    fval4 = 0
                                End If
                            ElseIf cont = 3 Then
                                If fbase >= 8 Then
                                    fval3 = 1
                                    fbase = fbase - 8
                                Else
                                    fval3 = 0
                                End If
                            ElseIf cont = 2 Then
                                If fbase >= 4 Then
                                    fval2 = 1
                                    fbase = fbase - 4
                                Else
                                    fval2 = 0
                                End If
                            ElseIf cont = 1 Then
                                If fbase >= 2 Then
                                    fval1 = 1
                                    fbase = fbase - 2
                                Else
                                    fval1 = 0
                                End If
                            ElseIf cont = 0 Then
                                If fbase >= 1 Then
                                    fval0 = 1
                                    fbase = fbase - 1
                                Else
                                    fval0 = 0
                                End If
                            End If
                        Next
                    End If
                End If
            End If
            ' Process types 1 to 5 read the bits of value 1, 2, 4, 8 and 16 in that order. A set
            ' bit gives 1 and a clear bit gives 2.
            If pTpProcesso = 1 Then
                If fval0 = 1 Then
                    CR_f77GetFolhaProcesso = 1
                Else
                    CR_f77GetFolhaProcesso = 2
                End If
            ElseIf pTpProcesso = 2 Then
                If fval1 = 1 Then
                    CR_f77GetFolhaProcesso = 1
                Else
                    CR_f77GetFolhaProcesso = 2
                End If
            ElseIf pTpProcesso = 3 Then
                If fval2 = 1 Then
                    CR_f77GetFolhaProcesso = 1
                Else
                    CR_f77GetFolhaProcesso = 2
                End If
            ElseIf pTpProcesso = 4 Then
                If fval3 = 1 Then
                    CR_f77GetFolhaProcesso = 1
                Else
                    CR_f77GetFolhaProcesso = 2
                End If
            ElseIf pTpProcesso = 5 Then
                If fval4 = 1 Then
                    CR_f77GetFolhaProcesso = 1
                Else
                    CR_f77GetFolhaProcesso = 2
                End If
            ElseIf pTpProcesso = 6 Then
                If fval6 = 1 Then
                    CR_f77GetFolhaProcesso = 1
                Else
                    CR_f77GetFolhaProcesso = 2
                End If
            End If
        End If

        ' This cleanup has no Nothing check; under Resume Next a failure here is simply skipped.
        pRs.Close()
        pRs = Nothing
        pTmp = ""
    End Function

    ''' <summary>
    ''' Finds the lotação the person had before pDataF, meaning the history entry with the latest
    ''' entry date strictly earlier than that date. It returns True even when no earlier entry
    ''' exists, leaving pCodLotacao as "".
    ''' </summary>
    Function CR_f77GetHistLotAnterior(ByVal pCodPessoa As Integer, ByVal pDataF As String, ByVal pCodEmp As String, ByVal pNroFilial As Short, ByRef pCodLotacao As String) As Boolean
        Dim mQuery As String = ""
        Dim pRs As ADODB.Recordset
        Dim mvarLibErro As Short

        On Error GoTo ErrorHandler

        CR_f77GetHistLotAnterior = False
        pCodLotacao = ""

        'Seleciona alterações para a matricula informada
        mQuery = "SELECT hltCodLotacao "
        mQuery = mQuery & " FROM HIST_LOTACAO "
        mQuery = mQuery & " WHERE "
        mQuery = mQuery & " hltCodPessoa = " & pCodPessoa
        ' This date is formatted with HSIS.BDClasse, whereas CR_f77GetCodCid uses mvarTipoBanco.
        mQuery = mQuery & " AND hltDataEntrada < " & oLib.CR_FormatData(pDataF, HSIS.BDClasse)
        mQuery = mQuery & " ORDER BY hltDataEntrada DESC"

        pRs = HSIS.BDConexao.Execute(mQuery)
        If Not pRs.EOF Then
            pCodLotacao = pRs.Fields("hltCodLotacao").Value
        End If
        CR_f77GetHistLotAnterior = True

[Finally]:
        If Not pRs Is Nothing Then
            pRs.Close()
        End If
        pRs = Nothing
        Exit Function

ErrorHandler:
        ' The error goes to oErr.CR_TrataErros, and the output is cleared again so the caller
        ' never gets a partial value.
        mvarLibErro = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Busca Hist.Lotação Anterior do Colaborador")
        pCodLotacao = ""
        CR_f77GetHistLotAnterior = False
        Resume [Finally]
    End Function

    ''' <summary>
    ''' Doubles every apostrophe so the value stays inside the single-quoted SQL literal it is
    ''' placed in; for example, a'b becomes a''b. It is only applied to text that sits between
    ''' quotes.
    ''' </summary>
    Private Function CR_f77SqlTexto(ByVal pValor As String) As String
        CR_f77SqlTexto = Replace(pValor, "'", "''")
    End Function

End Class
