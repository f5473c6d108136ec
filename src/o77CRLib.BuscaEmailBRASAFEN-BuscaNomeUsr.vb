' Looks up single values about people, employees, company health responsibles and system users
' through the shared connection HSIS.BDConexao. Each function builds one SQL statement, reads only
' the first returned row and hands back values through its result or ByRef parameters. Defaults
' are set first, then the query runs, then the values are copied out, and a Trata_Fim block closes
' the recordset before the function leaves. Text arguments are embedded with single quotes
' doubled, and Integer arguments are concatenated as numbers. Most failures go to Trata_Erro,
' which reports through oErr and returns an empty or False result; the GSE/GHE lookups return
' empty without reporting, and the user lookup carries on past errors.
Option Strict Off
Option Explicit On

Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports VBLibrary
Partial Friend Class o77CRLib

    ''' <summary>
    ''' Builds a mailbox address from the person's pesUserID. Company code "003" gets one fixed
    ''' domain, and every other code, including an empty one, gets the other. When no row matches,
    ''' the result is an empty string.
    ''' </summary>
    Public Function CR_f77BuscaEmailBRASAFEN(ByVal CodPessoa As Integer, ByVal CodEmpresa As String) As String
        Dim mSQL As String
        Dim RS As ADODB.Recordset

        mSQL = vbNullString

        On Error GoTo Trata_Erro

        ' CodPessoa is an Integer, so it goes into the statement as a plain number; for example 42
        ' yields "... WHERE pesCodPessoa = 42".
        mSQL = "SELECT pesUserID FROM pessoa_pess WHERE pesCodPessoa = " & CodPessoa
        RS = HSIS.BDConexao.Execute(mSQL)

        If Not RS.EOF Then
            If CodEmpresa = "003" Then
                CR_f77BuscaEmailBRASAFEN = RS.Fields("pesUserId").Value & "@alrora.example"
            Else
                CR_f77BuscaEmailBRASAFEN = RS.Fields("pesUserId").Value & "@brasafen.example"
            End If
        Else
            CR_f77BuscaEmailBRASAFEN = ""
        End If

        mSQL = vbNullString
Trata_Fim:
        ' RS is still Nothing when Execute failed before assigning it, so Close is called only on
        ' a recordset that was actually opened.
        If Not RS Is Nothing Then
            RS.Close()
        End If
        RS = Nothing
        Exit Function

Trata_Erro:
        Dim mErro As Short
        mErro = oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Busca Email BRASAFEN")
        CR_f77BuscaEmailBRASAFEN = ""
        ' Resume Trata_Fim clears the error state and still runs the recordset cleanup after the
        ' error is reported.
        Resume Trata_Fim
    End Function
    ''' <summary>
    ''' Returns pesEndEstado for the person, or an empty string when no row matches or the read
    ''' fails.
    ''' </summary>
    Public Function CR_f77BuscaEstado(ByVal CodPessoa As Integer) As String
        Dim mSQL As String
        Dim RS As ADODB.Recordset

        mSQL = vbNullString

        On Error GoTo Trata_Erro

        mSQL = "SELECT pesEndEstado FROM PESSOA_PESS WHERE pesCodPessoa = " & CodPessoa
        RS = HSIS.BDConexao.Execute(mSQL)

        If Not RS.EOF Then
            CR_f77BuscaEstado = RS.Fields("pesEndEstado").Value
        Else
            CR_f77BuscaEstado = ""
        End If

        mSQL = vbNullString
Trata_Fim:
        If Not RS Is Nothing Then
            RS.Close()
        End If
        RS = Nothing
        Exit Function

Trata_Erro:
        Dim mErro As Short
        mErro = oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Busca Estado")
        CR_f77BuscaEstado = ""
        Resume Trata_Fim
    End Function
    ''' <summary>
    ''' The return value only signals whether an error occurred. A person with no PESSOA_FISICA row
    ''' still returns True with all four outputs empty, so callers must inspect the outputs to
    ''' detect "not found".
    ''' </summary>
    Public Function CR_f77BuscaCTPS(ByVal CodPessoa As Integer, ByRef pNroCTPS As String, ByRef pSerieCTPS As String, ByRef pDataEmissao As String, ByRef pUfCTPS As String) As Boolean
        Dim mSQL As String
        Dim RS As ADODB.Recordset

        mSQL = vbNullString

        On Error GoTo Trata_Erro

        ' The outputs are cleared before the query so they are empty both when no row exists and
        ' when an error jumps to the handler.
        pNroCTPS = ""
        pSerieCTPS = ""
        pDataEmissao = ""
        pUfCTPS = ""

        mSQL = "SELECT pfiCTPSNumero, pfiCTPSSerie, pfiCTPSDtEmissao, pfiCTPSEstado"
        mSQL &= " FROM PESSOA_FISICA WHERE pfiCodPessoa = " & CodPessoa
        RS = HSIS.BDConexao.Execute(mSQL)

        If Not RS.EOF Then
            ' Prefixing with an empty string turns a Null column into "" instead of raising a
            ' conversion error.
            pNroCTPS = "" & RS.Fields("pfiCTPSNumero").Value
            pSerieCTPS = "" & RS.Fields("pfiCTPSSerie").Value
            pDataEmissao = "" & RS.Fields("pfiCTPSDtEmissao").Value
            pUfCTPS = "" & RS.Fields("pfiCTPSEstado").Value
        End If
        CR_f77BuscaCTPS = True
Trata_Fim:
        If Not RS Is Nothing Then
            RS.Close()
        End If
        RS = Nothing
        Exit Function

Trata_Erro:
        Dim mErro As Short
        mErro = oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Busca CTPS")
        CR_f77BuscaCTPS = False
        Resume Trata_Fim
    End Function
    ''' <summary>
    ''' Splits the employee's payment agency and checking account into a base number and a check
    ''' digit. The edit masks from oModObj.CR_fGetMascEdicao decide how many trailing characters
    ''' form the digit.
    ''' </summary>
    Public Function CR_f77BuscaDadosBancarios(ByVal pCodPessoa As Integer _
                                             , ByRef pCodBancoBacen As String _
                                             , ByRef pAgenciaSemDigito As String _
                                             , ByRef pDigitoAgencia As String _
                                             , ByRef pContaSemDigito As String _
                                             , ByRef pDigitoConta As String) As Boolean
        On Error GoTo Trata_Erro

        Dim RS As ADODB.Recordset
        Dim mTamDigito, Erro As Short
        Dim mMascara As String = ""
        Dim mMascEdicao As String = ""
        Dim mSQL As String = "SELECT "

        pCodBancoBacen = ""
        pAgenciaSemDigito = ""
        pDigitoAgencia = ""
        pContaSemDigito = ""
        pDigitoConta = ""

        mSQL &= "BANCO_AGENCIA.bcoCodBanco, BANCO_AGENCIA.bcoNroAgenciaDigito, PESSOA_FUNC.pfuCodBancoPgto, PESSOA_FUNC.pfuNroDigCCorrente"
        mSQL &= " FROM "
        ' The join maps pfuCodBancoPgto to its BANCO_AGENCIA row, which supplies the bank code and
        ' the agency with its digit. The account with its digit comes from PESSOA_FUNC itself.
        mSQL &= "PESSOA_FUNC INNER JOIN BANCO_AGENCIA ON PESSOA_FUNC.pfuCodBancoPgto = BANCO_AGENCIA.bcoCodBancoAgencia"
        mSQL &= " WHERE "
        mSQL &= "PESSOA_FUNC.pfuCodPessoa = " & pCodPessoa
        RS = HSIS.BDConexao.Execute(mSQL)

        If Not RS.EOF Then
            pCodBancoBacen = "" & RS.Fields("bcoCodBanco").Value

            mMascara = ""
            mMascEdicao = ""
            ' Argument 2 is used here for the agency mask and 3 below for the account. A status of
            ' 1 makes the lookup retry with the "global" key, so a mask for this specific code
            ' wins over the shared one.
            Erro = oModObj.CR_fGetMascEdicao(2, RS.Fields("pfucodbancopgto").Value, mMascara, mMascEdicao)
            If Erro = 1 Then
                Erro = oModObj.CR_fGetMascEdicao(2, "global", mMascara, mMascEdicao)
            End If
            ' The default is zero digits. With no mask, or a mask without a hyphen, the whole
            ' trimmed agency goes to pAgenciaSemDigito and pDigitoAgencia is empty.
            mTamDigito = 0
            If mMascEdicao <> "" Then
                If InStr(mMascEdicao, "-") > 0 Then
                    ' The digit length is taken from the trimmed text after the first hyphen in
                    ' the mask; a mask such as "9999-9" gives 1.
                    mTamDigito = CShort(VB6Methods.Len6(Trim(Mid(mMascEdicao, InStr(mMascEdicao, "-") + 1, VB6Methods.Len6(mMascEdicao)))))
                End If
            End If
            ' Takes the trimmed agency without its last mTamDigito characters. For example,
            ' "12345" with a one-character digit gives "1234" here and "5" in pDigitoAgencia.
            pAgenciaSemDigito = Mid(Trim(RS.Fields("bcoNroAgenciaDigito").Value), 1, VB6Methods.Len6(Trim(RS.Fields("bcoNroAgenciaDigito").Value)) - mTamDigito)
            pDigitoAgencia = VB.Right(Trim(RS.Fields("bcoNroAgenciaDigito").Value), mTamDigito)

            ' The mask variables and mTamDigito are cleared again, so values from the agency step
            ' cannot carry into the account split.
            mMascara = ""
            mMascEdicao = ""
            Erro = oModObj.CR_fGetMascEdicao(3, RS.Fields("pfucodbancopgto").Value, mMascara, mMascEdicao)
            If Erro = 1 Then
                Erro = oModObj.CR_fGetMascEdicao(3, "global", mMascara, mMascEdicao)
            End If
            mTamDigito = 0
            If mMascEdicao <> "" Then
                If InStr(mMascEdicao, "-") > 0 Then
                    mTamDigito = CShort(VB6Methods.Len6(Trim(Mid(mMascEdicao, InStr(mMascEdicao, "-") + 1, VB6Methods.Len6(mMascEdicao)))))
                End If
            End If
            ' For example, account "0012345X" with a one-character digit gives "0012345" here and
            ' "X" in pDigitoConta.
            pContaSemDigito = Mid(Trim(RS.Fields("pfuNroDigCCorrente").Value), 1, VB6Methods.Len6(Trim(RS.Fields("pfuNroDigCCorrente").Value)) - mTamDigito)
            pDigitoConta = VB.Right(Trim(RS.Fields("pfuNroDigCCorrente").Value), mTamDigito)
        End If
        CR_f77BuscaDadosBancarios = True

Trata_Fim:
        If Not RS Is Nothing Then
            RS.Close()
        End If
        RS = Nothing
        Exit Function

Trata_Erro:
        Erro = oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "CR_f77BuscaDadosBancarios - Linha: " & Erl())
        ' When CR_TrataErros answers Ignorar, execution continues after the failing statement. The
        ' remaining outputs can then still be filled and the function can return True; any other
        ' answer returns False.
        If Erro = CR_RetDesc.Ignorar Then Resume Next
        CR_f77BuscaDadosBancarios = False
        Resume Trata_Fim

    End Function
    ''' <summary>
    ''' Returns pfiEstabilidadePCD as text. The result is empty when no row exists, the column is
    ''' Null, or the read fails.
    ''' </summary>
    Public Function CR_f77BuscaEstabilidadePCD(ByVal CodPessoa As Integer) As String
        Dim mSQL As String
        Dim RS As ADODB.Recordset

        On Error GoTo Trata_Erro

        mSQL = "SELECT pfiEstabilidadePCD FROM PESSOA_FISICA WHERE pfiCodPessoa = " & CodPessoa
        RS = HSIS.BDConexao.Execute(mSQL)

        If Not RS.EOF Then
            CR_f77BuscaEstabilidadePCD = "" & RS.Fields("pfiEstabilidadePCD").Value
        Else
            CR_f77BuscaEstabilidadePCD = ""
        End If

        mSQL = vbNullString
Trata_Fim:
        If Not RS Is Nothing Then
            RS.Close()
        End If
        RS = Nothing
        Exit Function

Trata_Erro:
        Dim mErro As Short
        ' Errors here are reported through CR_ExibeErros with the error description and code 16,
        ' not through CR_TrataErros.
        mErro = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Estabilidade PCD", 0)
        CR_f77BuscaEstabilidadePCD = ""
        Resume Trata_Fim
    End Function
    ''' <summary>
    ''' Finds a person by CPF among registrations with mteCandidato 0 whose last situation is not
    ''' '3', and returns the identifying data. The result is True only when a row was found and
    ''' fully read.
    ''' </summary>
    Public Function CR_f77BuscaInfBasicas(ByVal pCPF As String, ByRef pCodPessoa As Integer _
                                     , ByRef pCandidato As Short, ByRef pEmp As String _
                                     , ByRef pNroFilial As Short, ByRef pTipoPessoa As String _
                                     , ByRef pCodAgrupamento As String _
                                     , ByRef pMatricula As Integer) As Boolean
        Dim mSQL As String
        Dim RS As ADODB.Recordset

        mSQL = vbNullString

        On Error GoTo Trata_Erro

        ' Outputs are reset first, so a CPF with no match leaves them zero or empty. An error
        ' part-way through the read can leave the earlier outputs filled.
        pEmp = ""
        pNroFilial = 0
        pTipoPessoa = ""
        pMatricula = 0
        pCodPessoa = 0
        pCandidato = 0
        pCodAgrupamento = ""
        CR_f77BuscaInfBasicas = False
        mSQL = "SELECT mteCodEmpresa, mteNroFilial, mteNroMatrExterno, pestipopessoa, mteCodPessoa,mteCodAgrupMatr"
        mSQL = mSQL & " FROM PESSOA_FISICA, MATRICULA_EXTERNA, PESSOA_PESS"
        mSQL = mSQL & " WHERE mteCodPessoa = pesCodPessoa"
        mSQL = mSQL & " AND pesCodPessoa = pfiCodPessoa"
        ' The trimmed CPF must equal the stored pfiCPFNumeroDigito text exactly, including any
        ' formatting characters.
        mSQL = mSQL & " AND pfiCPFNumeroDigito = '" & VB.Replace(Trim(pCPF), "'", "''") & "'"
        mSQL = mSQL & " AND mteUltSituacao<>'3'"
        mSQL = mSQL & " AND mteCandidato=0"
        RS = HSIS.BDConexao.Execute(mSQL)
        ' Only the first returned row is read. If a CPF matches several registrations, the one the
        ' database returns first is used.
        If RS.EOF Then
            CR_f77BuscaInfBasicas = False
        Else
            CR_f77BuscaInfBasicas = True
            pEmp = RS.Fields("mteCodEmpresa").Value
            pNroFilial = RS.Fields("mteNroFilial").Value
            pTipoPessoa = RS.Fields("pesTipoPessoa").Value
            pMatricula = RS.Fields("mteNroMatrExterno").Value
            pCodPessoa = RS.Fields("mteCodPessoa").Value
            ' This is always 0 on success because the query already filters on mteCandidato=0.
            pCandidato = 0
            pCodAgrupamento = RS.Fields("mteCodAgrupMatr").Value
        End If

Trata_Fim:
        If Not RS Is Nothing Then
            RS.Close()
        End If
        RS = Nothing
        Exit Function

Trata_Erro:
        CR_f77BuscaInfBasicas = False
        Dim mErro As Short
        mErro = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Busca Identificação")
        Resume Trata_Fim
    End Function
    ''' <summary>
    ''' Works like CR_f77BuscaInfBasicas but also joins PESSOA_FUNC to return pfuCodLotacao instead
    ''' of the grouping code. A person without a PESSOA_FUNC row therefore yields False.
    ''' </summary>
    Public Function CR_f77BuscaInfViaCPF(ByVal pCPF As String, ByRef pCodPessoa As Integer _
                                    , ByRef pEmp As String, ByRef pNroFilial As Short _
                                    , ByRef pTipoPessoa As String, ByRef pCodLotacao As String _
                                    , ByRef pMatricula As Integer) As Boolean
        Dim mSQL As String
        Dim RS As ADODB.Recordset

        mSQL = vbNullString

        On Error GoTo Trata_Erro

        pEmp = ""
        pNroFilial = 0
        pTipoPessoa = ""
        pMatricula = 0
        pCodPessoa = 0
        pCodLotacao = ""
        CR_f77BuscaInfViaCPF = False
        mSQL = "SELECT mteCodEmpresa, mteNroFilial, mteNroMatrExterno, pestipopessoa, mteCodPessoa,pfuCodLotacao"
        mSQL = mSQL & " FROM PESSOA_FISICA, MATRICULA_EXTERNA, PESSOA_PESS, PESSOA_FUNC"
        mSQL = mSQL & " WHERE mteCodPessoa = pesCodPessoa"
        mSQL = mSQL & " AND pesCodPessoa = pfiCodPessoa"
        mSQL = mSQL & " AND pesCodPessoa = pfuCodPessoa"
        mSQL = mSQL & " AND pfiCPFNumeroDigito = '" & VB.Replace(Trim(pCPF), "'", "''") & "'"
        mSQL = mSQL & " AND mteUltSituacao <> '3'"
        mSQL = mSQL & " AND mteCandidato = 0"
        RS = HSIS.BDConexao.Execute(mSQL)
        If RS.EOF Then
            CR_f77BuscaInfViaCPF = False
        Else
            CR_f77BuscaInfViaCPF = True
            pEmp = RS.Fields("mteCodEmpresa").Value
            pNroFilial = RS.Fields("mteNroFilial").Value
            pTipoPessoa = RS.Fields("pesTipoPessoa").Value
            pMatricula = RS.Fields("mteNroMatrExterno").Value
            pCodPessoa = RS.Fields("mteCodPessoa").Value
            pCodLotacao = RS.Fields("pfuCodLotacao").Value
        End If

Trata_Fim:
        If Not RS Is Nothing Then
            RS.Close()
        End If
        RS = Nothing
        Exit Function

Trata_Erro:
        CR_f77BuscaInfViaCPF = False
        Dim mErro As Short
        mErro = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Busca Inf. Via CPF")
        Resume Trata_Fim
    End Function
    ''' <summary>
    ''' Returns smrCodMedico for the company and branch. The result is 0 when nothing matches or an
    ''' error occurs, and the first row is used if several match.
    ''' </summary>
    Public Function CR_f77BuscaMedicoResp(ByVal pCodEmpresa As String, ByVal pNroFilial As Short) As Integer
        Dim mSQL As String
        Dim RS As ADODB.Recordset

        mSQL = vbNullString

        On Error GoTo Trata_Erro

        CR_f77BuscaMedicoResp = 0
        mSQL = "SELECT * FROM SAU_MEDICO_RESP"
        mSQL = mSQL & " WHERE "
        mSQL = mSQL & " smrCodEmpresa ='" & VB.Replace(pCodEmpresa, "'", "''") & "'"
        mSQL = mSQL & " AND smrNroFilial = " & pNroFilial
        RS = HSIS.BDConexao.Execute(mSQL)
        If Not RS.EOF Then
            ' Prefixing "0" makes a Null column read as "0", and the text converts back to Integer
            ' on assignment under Option Strict Off. For example, 57 becomes "057" and then 57.
            CR_f77BuscaMedicoResp = 0 & RS.Fields("smrCodMedico").Value
        End If

Trata_Fim:
        If Not RS Is Nothing Then
            RS.Close()
        End If
        RS = Nothing
        Exit Function

Trata_Erro:
        Dim mErro As Short
        mErro = oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Busca MedicoResp")
        CR_f77BuscaMedicoResp = 0
        Resume Trata_Fim
    End Function
    ''' <summary>
    ''' Picks the type-2 responsible for the company and branch whose start date is on or before
    ''' pDataRef. The doctor code and NIT come back through the ByRef outputs.
    ''' </summary>
    Public Function CR_f77BuscaMedicoRespMonitBio(ByVal pCodEmpresa As String _
                                             , ByVal pNroFilial As Short _
                                             , ByVal pDataRef As String _
                                             , ByRef pCodMedico As Integer _
                                             , ByRef pCodNIS As String) As Boolean
        Dim mSQL As String
        Dim RS As ADODB.Recordset

        mSQL = vbNullString

        On Error GoTo Trata_Erro

        CR_f77BuscaMedicoRespMonitBio = False
        mSQL = "SELECT * FROM SAU_PERFIL_PROF_RESP"
        mSQL = mSQL & " WHERE "
        mSQL = mSQL & " scrCodEmpresa ='" & VB.Replace(pCodEmpresa, "'", "''") & "'"
        'Coordenador
        mSQL = mSQL & " AND scrTipoResponsavel = 2"
        mSQL = mSQL & " AND scrNroFilial = " & pNroFilial
        ' oLib.CR_FormatData turns pDataRef into a date literal suited to the database kind held
        ' in mvarTipoBanco.
        mSQL = mSQL & " AND scrDataInicio <= " & oLib.CR_FormatData(pDataRef, mvarTipoBanco)
        ' Descending order puts the latest start date first. If two assignments both began before
        ' pDataRef, the later one is returned.
        mSQL = mSQL & " ORDER BY scrDataInicio DESC"
        RS = HSIS.BDConexao.Execute(mSQL)
        ' When nothing matches, pCodMedico and pCodNIS keep whatever values the caller passed in,
        ' and the result stays False.
        If RS.EOF Then
        Else
            pCodMedico = 0 & RS.Fields("scrCodMedico").Value
            pCodNIS = "" & RS.Fields("scrNIT").Value
            CR_f77BuscaMedicoRespMonitBio = True
        End If

Trata_Fim:
        If Not RS Is Nothing Then
            RS.Close()
        End If
        RS = Nothing
        Exit Function

Trata_Erro:
        Dim mErro As Short
        mErro = oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Busca RespMonit")
        CR_f77BuscaMedicoRespMonitBio = False
        Resume Trata_Fim
    End Function
    ''' <summary>
    ''' Resolves the GSE group linked to a job code within a company. pTpRet 1 returns only the
    ''' trimmed code; any other value returns text like "(GHE: code-name)". The result is empty when
    ''' no link exists.
    ''' </summary>
    Public Function CR_f77BuscaNomeGSECargo(ByVal pEmpCargo As String, ByVal pCodcargo As String, ByVal pTpRet As Short) As String
        Dim mSQLCargo As String
        Dim rstCargo As ADODB.Recordset

        On Error GoTo Trata_Erro

        mSQLCargo = "SELECT GSE_CARGO.CodGSE, GSE_CARGO.Denominacao FROM GSE_CARGO, GSE_CARGO_VINC "

        CR_f77BuscaNomeGSECargo = ""
        mSQLCargo = mSQLCargo & " WHERE GSE_CARGO.CodEmpresa = '" & VB.Replace(pEmpCargo, "'", "''") & "' "
        mSQLCargo = mSQLCargo & " AND GSE_CARGO.CodEmpresa = GSE_CARGO_VINC.CodEmpresa"
        mSQLCargo = mSQLCargo & " AND GSE_CARGO.CodGSE = GSE_CARGO_VINC.CodGSE"
        mSQLCargo = mSQLCargo & " AND GSE_CARGO_VINC.CodCargo = '" & VB.Replace(pCodcargo, "'", "''") & "'"
        rstCargo = HSIS.BDConexao.Execute(mSQLCargo)
        If Not rstCargo.EOF Then
            If pTpRet = 1 Then
                CR_f77BuscaNomeGSECargo = Trim(rstCargo.Fields("CodGSE").Value) & ""
            Else
                CR_f77BuscaNomeGSECargo = "(GHE: " & Trim(rstCargo.Fields("CodGSE").Value) & "-" & Trim(rstCargo.Fields("Denominacao").Value) & ")"
            End If
        End If

Trata_Fim:
        If Not rstCargo Is Nothing Then
            rstCargo.Close()
        End If
        rstCargo = Nothing
        Exit Function
Trata_Erro:
        ' Failures are not reported here; any error simply yields an empty string.
        CR_f77BuscaNomeGSECargo = ""
        Resume Trata_Fim
    End Function
    ''' <summary>
    ''' Same lookup and output format as CR_f77BuscaNomeGSECargo, but the link is resolved through
    ''' GSE_LOTACAO_VINC for a lotação code.
    ''' </summary>
    Public Function CR_f77BuscaNomeGSELotacao(ByVal pEmpLotac As String, ByVal pCodLotac As String, ByVal pTpRet As Short) As String
        Dim mSQL As String
        Dim rstGSE As ADODB.Recordset

        On Error GoTo Trata_Erro

        mSQL = "SELECT GSE_LOTACAO.CodGSE, GSE_LOTACAO.Denominacao FROM GSE_LOTACAO, GSE_LOTACAO_VINC "

        CR_f77BuscaNomeGSELotacao = ""
        mSQL = mSQL & " WHERE GSE_LOTACAO.CodEmpresa = '" & VB.Replace(pEmpLotac, "'", "''") & "' "
        mSQL = mSQL & " AND GSE_LOTACAO.CodEmpresa = GSE_LOTACAO_VINC.CodEmpresa"
        mSQL = mSQL & " AND GSE_LOTACAO.CodGSE = GSE_LOTACAO_VINC.CodGSE"
        mSQL = mSQL & " AND GSE_LOTACAO_VINC.CodLotacao = '" & VB.Replace(pCodLotac, "'", "''") & "'"
        rstGSE = HSIS.BDConexao.Execute(mSQL)
        If Not rstGSE.EOF Then
            If pTpRet = 1 Then
                CR_f77BuscaNomeGSELotacao = Trim(rstGSE.Fields("CodGSE").Value) & ""
            Else
                CR_f77BuscaNomeGSELotacao = "(GHE: " & Trim(rstGSE.Fields("CodGSE").Value) & "-" & Trim(rstGSE.Fields("Denominacao").Value) & ")"
            End If
        End If

Trata_Fim:
        If Not rstGSE Is Nothing Then
            rstGSE.Close()
        End If
        rstGSE = Nothing
        Exit Function
Trata_Erro:
        CR_f77BuscaNomeGSELotacao = ""
        Resume Trata_Fim
    End Function
    ''' <summary>
    ''' Finds the group tied to one specific lotação-and-job pair through GHE_LOTACAO_CARGO, where
    ''' each side has its own company code. The group name is read from GSE_LOTACAO under the
    ''' lotação company.
    ''' </summary>
    Public Function CR_f77BuscaNomeLotacaoGHE(ByVal pEmpLotac As String, ByVal pCodLotac As String, ByVal pEmpCargo As String, ByVal pCodCargo As String, ByVal pTpRet As Short) As String
        Dim mSQL As String
        Dim rst As ADODB.Recordset

        On Error GoTo Trata_Erro

        mSQL = "SELECT GSE_LOTACAO.CodGSE, GSE_LOTACAO.Denominacao FROM GSE_LOTACAO, GHE_LOTACAO_CARGO "

        CR_f77BuscaNomeLotacaoGHE = ""
        mSQL = mSQL & " WHERE GSE_LOTACAO.CodEmpresa = '" & VB.Replace(pEmpLotac, "'", "''") & "' "
        mSQL = mSQL & " AND GSE_LOTACAO.CodEmpresa = GHE_LOTACAO_CARGO.CodEmpLotacao"
        mSQL = mSQL & " AND GSE_LOTACAO.CodGSE = GHE_LOTACAO_CARGO.CodGHE"
        mSQL = mSQL & " AND GHE_LOTACAO_CARGO.CodLotacao = '" & VB.Replace(pCodLotac, "'", "''") & "'"
        mSQL = mSQL & " AND GHE_LOTACAO_CARGO.CodEmpCargo = '" & VB.Replace(pEmpCargo, "'", "''") & "'"
        mSQL = mSQL & " AND GHE_LOTACAO_CARGO.CodCargo = '" & VB.Replace(pCodCargo, "'", "''") & "'"
        rst = HSIS.BDConexao.Execute(mSQL)
        If Not rst.EOF Then
            If pTpRet = 1 Then
                CR_f77BuscaNomeLotacaoGHE = Trim(rst.Fields("CodGSE").Value) & ""
            Else
                CR_f77BuscaNomeLotacaoGHE = "(GHE: " & Trim(rst.Fields("CodGSE").Value) & "-" & Trim(rst.Fields("Denominacao").Value) & ")"
            End If
        End If

Trata_Fim:
        If Not rst Is Nothing Then
            rst.Close()
        End If
        rst = Nothing
        Exit Function
Trata_Erro:
        CR_f77BuscaNomeLotacaoGHE = ""
        Resume Trata_Fim
    End Function
    ''' <summary>
    ''' Reads the name and e-mail of a system user by Codigo. The id is upper-cased before
    ''' comparing, so only the upper-case form can match.
    ''' </summary>
    Public Function CR_f77BuscaNomeUsr(ByVal pUsrID As String, ByRef pNomeUsr As String, ByRef pEmailUsr As String) As Boolean
        Dim mSQL As String
        Dim RS As ADODB.Recordset
        mSQL = vbNullString
        ' With Resume Next, no error leaves the function early. A failing statement is skipped,
        ' and the result is decided from Err.Number below.
        On Error Resume Next
        CR_f77BuscaNomeUsr = False
        pNomeUsr = ""
        pEmailUsr = ""

        mSQL = "SELECT * FROM SIS_USUARIO WHERE "
        mSQL = mSQL & "Codigo = '" & VB.Replace(VB.UCase(pUsrID), "'", "''") & "'"
        RS = HSIS.BDConexao.Execute(mSQL)
        If Not RS.EOF Then
            pNomeUsr = "" & RS.Fields("Nome").Value
            pEmailUsr = "" & RS.Fields("Email").Value
            ' True only when a row was found and no error had been raised up to this point. A
            ' failure while reading Nome or Email leaves the result False.
            CR_f77BuscaNomeUsr = (Err.Number = 0)
        End If

        If Not RS Is Nothing Then
            RS.Close()
        End If
        RS.Close()
        RS = Nothing
        Exit Function
    End Function

End Class
