' Reads personnel, payroll and eSocial lookup values for the shared o77CRLib class: a person's
' employment situation, active salary tables, phones, lotação teams, leave types, beneficiary
' types, user-field types, contract types, company type and payroll-sheet codes. Each function
' builds a SQL string, runs it on CR77LibLogin.HSIS.BDConexao, reads at most the first row it
' needs, and closes the recordset before returning. Functions using On Error GoTo L1 set a
' fallback result in L1 (some also report through CR77Lib.oErr.CR_TrataErros or MsgBox6) and
' Resume L0, so cleanup runs on both paths. The functions using On Error Resume Next have no error
' label and run straight to their cleanup lines. The functions share no state beyond the open
' connection and, for the salary-table lookup, the class field mvarCodEmpresa.
Imports ADODB
Imports VBLibrary.VB6Methods

Partial Class o77CRLib

    ''' <summary>
    ''' Returns the person's current situation code as two-digit text, "01" when no other situation
    ''' applies, or "" on error.
    ''' </summary>
    Function CR_fGetSitFuncPessoa(ByVal pCodPessoa As Long) As String
        Dim rs As Recordset
        Dim sSQL As String = ""

        On Error GoTo L1

        ' Rows with sitCodSituacao '1' are excluded, so an empty result means nothing overrides
        ' the "01" default.
        sSQL = "SELECT * FROM SITUACAO_PESSOA WHERE"
        sSQL = sSQL & " sitCodPessoa=" & pCodPessoa
        sSQL = sSQL & " AND sitCodSituacao <> '1'"
        ' Sorting sitDataInicio DESC puts the most recently started situation first, and only that
        ' first row is read.
        sSQL = sSQL & " ORDER BY sitCodPessoa ASC, sitDataInicio DESC"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)

        If Not rs.EOF Then

            ' A null end date means the situation is still open, so its own code is returned.
            If IsDBNull(rs.Fields("sitDataFim").Value) Then
                CR_fGetSitFuncPessoa = Format6(rs.Fields("sitCodSituacao").Value, "0#", 0, 0)
            Else
                ' Code 3 is returned as "03" even when an end date is set, before the end date is
                ' compared with today.
                If Val(rs.Fields("sitCodSituacao").Value) = 3 Then
                    CR_fGetSitFuncPessoa = "03"
                Else
                    ' Both dates are compared as "yyyy/mm/dd" text, where string order matches
                    ' date order. An end date before today means the situation has ended and the
                    ' result falls back to "01". An end date of today or later keeps the row's
                    ' code.
                    If Format6(rs.Fields("sitDataFim").Value, "yyyy/mm/dd", 0, 0) < Format6(Today, "yyyy/mm/dd", 0, 0) Then
                        CR_fGetSitFuncPessoa = "01"
                    Else
                        CR_fGetSitFuncPessoa = Format6(rs.Fields("sitCodSituacao").Value, "0#", 0, 0)
                    End If
                End If
            End If
        Else
            ' No qualifying row: the person is reported as "01".
            CR_fGetSitFuncPessoa = "01"
        End If

' Shared cleanup for the normal and error paths. rs is still Nothing if Execute failed, so the
' check avoids calling Close on it.
L0:
        'Fecha o objeto de registro
        If rs Is Nothing Then
            'Não faz nada
        Else
            rs.Close()
        End If

        rs = Nothing

        Exit Function

L1:
        ' Any failure (query or field read) yields an empty string, which callers can tell apart
        ' from every real code.
        CR_fGetSitFuncPessoa = ""
        Resume L0

    End Function

    ''' <summary>
    ''' Mirrors CR_fGetSitFuncPessoa branch for branch but returns text: "Ativo" where the other
    ''' returns "01", "Demitido" for code 3, and otherwise cadDenominacao from SITUACAO.
    ''' </summary>
    Function CR_fGetSitFuncPessoaDescr(ByVal pCodPessoa As Long) As String
        Dim rs As Recordset
        Dim sSQL As String = ""

        On Error GoTo L1

        sSQL = "SELECT * FROM SITUACAO_PESSOA, SITUACAO "
        sSQL = sSQL & " WHERE"
        ' The join on cadReserva supplies cadDenominacao. A situation with no matching SITUACAO
        ' row is dropped here, so such a person falls to the "Ativo" branch.
        sSQL = sSQL & " sitCodSituacao=cadReserva"
        sSQL = sSQL & " AND sitCodPessoa=" & pCodPessoa
        sSQL = sSQL & " AND sitCodSituacao <> '1'"
        sSQL = sSQL & " ORDER BY sitCodPessoa ASC, sitDataInicio DESC"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)

        If Not rs.EOF Then

            If IsDBNull(rs.Fields("sitDataFim").Value) Then
                CR_fGetSitFuncPessoaDescr = rs.Fields("cadDenominacao").Value
            Else
                If Val(rs.Fields("sitCodSituacao").Value) = 3 Then
                    CR_fGetSitFuncPessoaDescr = "Demitido"
                Else
                    ' Same text comparison of dates as the code version: an end date already
                    ' passed reads as "Ativo".
                    If Format6(rs.Fields("sitDataFim").Value, "yyyy/mm/dd", 0, 0) < Format6(Today, "yyyy/mm/dd", 0, 0) Then
                        CR_fGetSitFuncPessoaDescr = "Ativo"
                    Else
                        CR_fGetSitFuncPessoaDescr = rs.Fields("cadDenominacao").Value
                    End If
                End If
            End If
        Else
            CR_fGetSitFuncPessoaDescr = "Ativo"
        End If

L0:
        'Fecha o objeto de registro
        If rs Is Nothing Then
            'Não faz nada
        Else
            rs.Close()
        End If

        rs = Nothing

        Exit Function

L1:
        ' Errors return "" without any report.
        CR_fGetSitFuncPessoaDescr = ""
        Resume L0

    End Function

    ''' <summary>
    ''' Looks up the active table code and its effective date for a group in the current company
    ''' (mvarCodEmpresa). pQual 0 searches the salary tables and any other value searches
    ''' CES_TABREF_VIGENCIA. Returns True even when nothing is found, with both outputs left empty.
    ''' </summary>
    Function CR_fGetTabSalVigente(ByVal pQual As Short, ByVal pCodGrupo As String, ByRef rCodTabela As String, ByRef rVigencia As String, Optional ByVal pTabVincSind As Short = 0, Optional ByVal pCodSind As String = "") As Boolean
        Dim rs As Recordset

        On Error GoTo L1

        Dim sSQL As String = ""
        Dim SWhreSinc As String = ""

        ' Outputs are cleared first, so a not-found or failed lookup never leaves values from an
        ' earlier call.
        rCodTabela = ""
        rVigencia = ""

        If pQual = 0 Then
            sSQL = "SELECT T.Codtabela,T.DataVigencia FROM CES_TABSAL_VIGENCIA T, CES_TABSAL_HEADER TH, EMPRESA_DESCRITOR ED "
            ' EMPRESA_DESCRITOR maps the company code to dcrCodEmpcargo, the company key used by
            ' the table rows.
            sSQL = sSQL & " WHERE ED.dcrCodEmpcargo=T.CodEmpresa"
            sSQL = sSQL & " AND T.CodEmpresa=TH.CodEmpresa"
            sSQL = sSQL & " AND T.CodGrupo=TH.CodGrupo"
            sSQL = sSQL & " AND T.CodTabela=TH.CodTabela"
            sSQL = sSQL & " AND ED.dcrCodEmpresa = '" & Replace(mvarCodEmpresa, "'", "''") & "'"
            sSQL = sSQL & " AND T.CodGrupo = '" & Replace(pCodGrupo, "'", "''") & "'"
            sSQL = sSQL & " AND T.Ativa=1"
            ' The syndicate filter applies only when pTabVincSind is 1 and only in the
            ' salary-table branch; pCodSind is otherwise ignored.
            If pTabVincSind = 1 Then
                sSQL = sSQL & " AND TH.CodSindicato='" & Replace(pCodSind, "'", "''") & "'"
            End If
        Else
            sSQL = "SELECT T.Codtabela,T.DataVigencia FROM CES_TABREF_VIGENCIA T, EMPRESA_DESCRITOR ED "
            sSQL = sSQL & " WHERE ED.dcrCodEmpcargo=T.CodEmpresa"
            sSQL = sSQL & " AND ED.dcrCodEmpresa = '" & Replace(mvarCodEmpresa, "'", "''") & "'"
            sSQL = sSQL & " AND T.CodGrupo = '" & Replace(pCodGrupo, "'", "''") & "'"
            sSQL = sSQL & " AND T.Ativa=1"
        End If

        ' There is no ORDER BY, so when several active rows match, the first row the provider
        ' returns is used.
        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)

        If Not rs.EOF Then
            rCodTabela = rs.Fields("CodTabela").Value
            ' The effective date is handed back as text in "dd/mm/yyyy" form.
            rVigencia = Format6(rs.Fields("DataVigencia").Value, "dd/mm/yyyy", 0, 0)
        End If

        CR_fGetTabSalVigente = True

L0:
        'Fecha o objeto de registro
        If rs Is Nothing Then
            'Não faz nada
        Else
            rs.Close()
        End If

        rs = Nothing

        Exit Function

L1:
        ' This is the only function here that shows an error to the user, with a message box,
        ' before returning False.
        MsgBox6(Err.Description, MsgBoxStyle.OkOnly, Nothing)
        CR_fGetTabSalVigente = False
        Resume L0
    End Function

    ''' <summary>
    ''' Fills the home, mobile and business phones of a person from PESSOA_PESS. Each null column
    ''' stays "". The result is True when the query ran, even if the person does not exist, and
    ''' False only on error.
    ''' </summary>
    Public Function CR_fGetTelefones(ByVal pCodPessoa As Integer, ByRef pTelef As String, ByRef pTelCel As String, ByRef pTelCom As String) As Boolean
        Dim rs As Recordset
        Dim sSQL As String = ""

        On Error GoTo L1

        CR_fGetTelefones = False
        pTelef = ""
        pTelCel = ""
        pTelCom = ""

        sSQL = "SELECT pesTelefone, pesTelCelular, pesTelComercial FROM PESSOA_PESS"
        sSQL = sSQL & " WHERE pesCodPessoa = " & pCodPessoa
        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)

        If Not rs.EOF Then
            If Not IsDBNull(rs.Fields("pesTelefone").Value) Then
                pTelef = rs.Fields("pesTelefone").Value
            End If
            If Not IsDBNull(rs.Fields("pesTelCelular").Value) Then
                pTelCel = rs.Fields("pesTelCelular").Value
            End If
            If Not IsDBNull(rs.Fields("pesTelComercial").Value) Then
                pTelCom = rs.Fields("pesTelComercial").Value
            End If
        End If

        CR_fGetTelefones = True

L0:
        'Fecha o objeto de registro
        If rs Is Nothing Then
            'Não faz nada
        Else
            rs.Close()
        End If

        rs = Nothing

        Exit Function

L1:
        CR_fGetTelefones = False
        Resume L0

    End Function

    ''' <summary>
    ''' Finds the team linked to a lotação. False means no team, True with filled outputs means
    ''' exactly one team, and True with empty outputs means more than one.
    ''' </summary>
    Public Function CR_fGetTimePessoa(ByVal pEmp As String, ByVal pCodLot As String, ByRef pCodTime As String, ByRef pDenomTime As String) As Boolean
        ' *----------------------------------------------------------------------------*
        ' *  Return.....: Verdadeiro/Falso                                             *
        ' * ---------------------------------------------------------------------------*

        Dim rs As ADODB.Recordset
        Dim sSQL As String = ""
        Dim iQtReg As Short
        Dim iErr As Short

        On Error GoTo L1

        CR_fGetTimePessoa = False
        pCodTime = ""
        pDenomTime = ""

        sSQL = "SELECT * FROM LOTACAO_TIME, PROJETO_TIME"
        sSQL = sSQL & " WHERE ltmCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        sSQL = sSQL & " AND ltmCodLotacao = '" & Replace(pCodLot, "'", "''") & "'"

        ' Joins LOTACAO_TIME to PROJETO_TIME so Denominacao comes from the project team.
        sSQL = sSQL & " AND ltmCodTime = CodTime"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)

        If Not rs.EOF Then
            iQtReg = 0
            ' Every row overwrites the outputs while iQtReg counts rows. For example, two rows
            ' give iQtReg 2, and the block below then clears the outputs.
            While Not rs.EOF
                iQtReg = iQtReg + 1

                pCodTime = "" & rs.Fields("CodTime").Value
                pDenomTime = "" & rs.Fields("Denominacao").Value

                CR_fGetTimePessoa = True

                rs.MoveNext()
            End While

            ' With several teams none is chosen, but the result stays True so callers know teams
            ' exist.
            If iQtReg > 1 Then
                pCodTime = ""
                pDenomTime = ""
                CR_fGetTimePessoa = True
            End If
        End If

L0:
        'Fecha o objeto de registro
        If rs Is Nothing Then
            'Não faz nada
        Else
            rs.Close()
        End If

        rs = Nothing

        Exit Function

L1:
        ' The error is reported under the caption "Busca Time da Lotação" and the outputs are
        ' cleared, so a failure looks the same as finding no team.
        iErr = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Busca Time da Lotação")
        pCodTime = ""
        pDenomTime = ""
        CR_fGetTimePessoa = False

        Resume L0

    End Function

    ''' <summary>
    ''' Returns True only when the given team is linked to the given company and lotação and exists
    ''' in PROJETO_TIME. Any error reports and returns False.
    ''' </summary>
    Public Function CR_fGetTimeValida(ByVal pEmp As String, ByVal pCodLot As String, ByVal pCodTime As String) As Boolean
        ' *----------------------------------------------------------------------------*
        ' *  Return.....: Verdadeiro/Falso                                             *
        ' * ---------------------------------------------------------------------------*

        Dim rs As ADODB.Recordset
        Dim sSQL As String = ""
        Dim iErr As Short

        On Error GoTo L1

        CR_fGetTimeValida = False

        sSQL = "SELECT * FROM LOTACAO_TIME, PROJETO_TIME"
        sSQL = sSQL & " WHERE ltmCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        sSQL = sSQL & " AND ltmCodLotacao = '" & Replace(pCodLot, "'", "''") & "'"
        sSQL = sSQL & " AND ltmCodTime = '" & Replace(pCodTime, "'", "''") & "'"

        sSQL = sSQL & " AND ltmCodTime = CodTime"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)

        If Not rs.EOF Then
            CR_fGetTimeValida = True
        End If

L0:
        'Fecha o objeto de registro
        If rs Is Nothing Then
            'Não faz nada
        Else
            rs.Close()
        End If

        rs = Nothing

        Exit Function

L1:
        iErr = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Valida Time da Lotação")
        CR_fGetTimeValida = False

        Resume L0

    End Function

    ''' <summary>
    ''' Returns "code-denomination" for a leave type, for example pCod "X1" with name "Abc" gives
    ''' "X1-Abc". When there is no row or the name is null, the bare code is returned. An error
    ''' returns "".
    ''' </summary>
    Public Function CR_fGetTipoAfastDenominacao(ByVal pCod As String) As String
        ' *----------------------------------------------------------------------------*
        ' *  Objetivo...: Denominação Tipo de Afastamento                              *
        ' *  Return.....: Denominação                                                  *
        ' * ---------------------------------------------------------------------------*

        Dim rs As ADODB.Recordset
        Dim sSQL As String = ""

        On Error GoTo L1

        CR_fGetTipoAfastDenominacao = ""

        sSQL = "SELECT tafDenominacao FROM TIPO_AFASTAMENTO "
        sSQL = sSQL & " WHERE tafTipoAfastamento ='" & Replace(pCod, "'", "''") & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
        If Not rs.EOF Then
            If Not IsDBNull(rs.Fields("tafDenominacao").Value) Then
                CR_fGetTipoAfastDenominacao = pCod & "-" & rs.Fields("tafDenominacao").Value
            Else
                CR_fGetTipoAfastDenominacao = pCod
            End If
        Else
            CR_fGetTipoAfastDenominacao = pCod
        End If

L0:
        'Fecha o objeto de registro
        If rs Is Nothing Then
            'Não faz nada
        Else
            rs.Close()
        End If

        rs = Nothing

        Exit Function

L1:
        CR_fGetTipoAfastDenominacao = ""
        Resume L0
    End Function

    ''' <summary>
    ''' Decides whether a leave type is integrated with eSocial. A default comes from the code
    ''' itself, and a non-null tafESIntegraESocial replaces it. An error returns 1.
    ''' </summary>
    Public Function CR_f77GetTipoAfastIntegrESocial(ByVal pCod As String) As Short
        ' *----------------------------------------------------------------------------*
        ' *  Objetivo...: Integração eSocial                                           *
        ' *  Parâmetros.: pCod - código                      *
        ' * ---------------------------------------------------------------------------*

        Dim rs As ADODB.Recordset
        Dim sSQL As String = ""

        On Error GoTo L1

        ' This is a string comparison, not a numeric one. "07" and "100" are below "50" and give
        ' 1, while "7" and "51" are not and give 0.
        If pCod < "50" Then
            CR_f77GetTipoAfastIntegrESocial = 1
        Else
            CR_f77GetTipoAfastIntegrESocial = 0
        End If

        sSQL = "SELECT tafESIntegraESocial FROM TIPO_AFASTAMENTO "
        sSQL = sSQL & " WHERE tafTipoAfastamento ='" & Replace(pCod, "'", "''") & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
        If Not rs.EOF Then
            If Not IsDBNull(rs.Fields("tafESIntegraESocial").Value) Then
                ' The stored value replaces the default only when it is not null.
                CR_f77GetTipoAfastIntegrESocial = rs.Fields("tafESIntegraESocial").Value
            End If
        End If

L0:
        If rs Is Nothing Then
            'Não faz nada
        Else
            rs.Close()
        End If

        rs = Nothing

        Exit Function

L1:
        CR_f77GetTipoAfastIntegrESocial = 1
        Resume L0
    End Function

    ''' <summary>
    ''' Returns the eSocial code of a leave type as text, or "" when the type is missing, the column
    ''' is null, or an error occurs.
    ''' </summary>
    Public Function CR_f77GetTipoAfastESocial(ByVal pCod As String) As String
        ' *----------------------------------------------------------------------------*
        ' *  Objetivo...: Código eSocial                                               *
        ' *  Parâmetros.: pCod           - código                                      *
        ' * ---------------------------------------------------------------------------*

        Dim rs As ADODB.Recordset
        Dim sSQL As String = ""

        On Error GoTo L1

        CR_f77GetTipoAfastESocial = ""

        sSQL = "SELECT tafESCodESocial FROM TIPO_AFASTAMENTO "
        sSQL = sSQL & " WHERE tafTipoAfastamento ='" & Replace(pCod, "'", "''") & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
        If Not rs.EOF Then
            If Not IsDBNull(rs.Fields("tafESCodESocial").Value) Then
                ' Concatenating with "" turns the field value into a String.
                CR_f77GetTipoAfastESocial = "" & rs.Fields("tafESCodESocial").Value
            End If
        End If

L0:
        'Fecha o objeto de registro
        If rs Is Nothing Then
            'Não faz nada
        Else
            rs.Close()
        End If

        rs = Nothing

        Exit Function

L1:
        CR_f77GetTipoAfastESocial = ""
        Resume L0
    End Function

    ''' <summary>
    ''' Returns the beneficiary type of one dependent, identified by person code and dependent
    ''' number. No row gives "", and errors are reported and also give "".
    ''' </summary>
    Function CR_fGetTipoBenefDepend(ByVal pCodPessoa As Integer, ByVal pNroDep As Short) As String
        ' *----------------------------------------------------------------------------*
        ' *  Parâmetros.: pCodPessoa       - Código da Pessoa                          *
        ' *  Return.....: Tipo de beneficiario da pessoa                               *
        ' * ---------------------------------------------------------------------------*

        Dim rs As ADODB.Recordset
        Dim sSQL As String = ""
        Dim sTipoBenef As String = ""
        Dim iErr As Short

        On Error GoTo L1

        sSQL = "SELECT depTipoBeneficiario FROM DEPENDENTE "
        sSQL = sSQL & " WHERE depCodPessoa = " & pCodPessoa
        sSQL = sSQL & " AND depNroDepend=" & pNroDep

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)

        sTipoBenef = ""

        If Not rs.EOF Then
            sTipoBenef = rs.Fields("depTipoBeneficiario").Value
        End If

        CR_fGetTipoBenefDepend = sTipoBenef

L0:
        'Fecha o objeto de registro
        If rs Is Nothing Then
            'Não faz nada
        Else
            rs.Close()
        End If

        rs = Nothing

        Exit Function

L1:
        iErr = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Tipo de Beneficiário(Depend)")
        CR_fGetTipoBenefDepend = ""

        Resume L0
    End Function

    ''' <summary>
    ''' Same lookup as CR_fGetTipoBenefDepend but for the person's own record in PESSOA_FIS_FUNC.
    ''' </summary>
    Public Function CR_fGetTipoBeneficiario(ByVal pCodPessoa As Integer) As String
        ' *----------------------------------------------------------------------------*
        ' *  Parâmetros.: pCodPessoa       - Código da Pessoa                          *
        ' *  Return.....: Tipo de beneficiario da pessoa                               *
        ' * ---------------------------------------------------------------------------*

        Dim rs As ADODB.Recordset
        Dim sSQL As String = ""
        Dim sTipoBenef As String = ""
        Dim iErr As Short

        On Error GoTo L1

        sSQL = "SELECT pffTipoBeneficiario FROM PESSOA_FIS_FUNC "
        sSQL = sSQL & " WHERE pffCodPessoa = " & pCodPessoa

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)

        sTipoBenef = ""

        If Not rs.EOF Then
            sTipoBenef = rs.Fields("pffTipoBeneficiario").Value
        End If

        CR_fGetTipoBeneficiario = sTipoBenef

L0:
        'Fecha o objeto de registro
        If rs Is Nothing Then
            'Não faz nada
        Else
            rs.Close()
        End If

        rs = Nothing
        sSQL = ""

        Exit Function

L1:
        iErr = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Tipo de Beneficiário")
        CR_fGetTipoBeneficiario = ""

        Resume L0
    End Function

    ''' <summary>
    ''' Reads a user field's type and size. The function returns 0 when the field exists and -1 when
    ''' it does not or on error. pTipo and pTam are left as passed in when the field is not found.
    ''' </summary>
    Function CR_fGetTipoCmpUsr(ByVal pNroCampo As Short, ByRef pTipo As Short, ByRef pTam As Short) As Short
        Dim rs As Recordset
        Dim sSQL As String = ""
        Dim iErr As Short

        On Error GoTo L1

        sSQL = "SELECT * FROM ESTRUT_CAMPO_USUARIO WHERE ecuUsuNroSeql=" & pNroCampo
        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)

        If rs.EOF Then
            CR_fGetTipoCmpUsr = -1
        Else
            ' The stored type is recoded: 1 (alfanumérico) gives 2, 2 (data) gives 1, and 3
            ' (moeda) gives 0. Any other stored value leaves pTipo unchanged while still returning
            ' 0.
            Select Case rs.Fields("ecuUsuTipoCampo").Value
                Case 1 'Alfanumérico
                    pTipo = 2
                Case 2 'Data
                    pTipo = 1
                Case 3 'Moeda
                    pTipo = 0
            End Select
            pTam = rs.Fields("ecuUsuTamanhoCampo").Value
            CR_fGetTipoCmpUsr = 0
        End If

L0:
        'Fecha o objeto de registro
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing

        Exit Function
L1:
        ' On error both outputs are zeroed and the failure is reported under "Campo de Usuário".
        CR_fGetTipoCmpUsr = -1
        pTipo = 0
        pTam = 0
        iErr = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Campo de Usuário")
        Resume L0
    End Function

    ''' <summary>
    ''' Returns the eSocial contract type for a contract-type code from TIPCONTR. Errors never stop
    ''' the function. The empty default is set before the query, so an unknown code or a null column
    ''' returns "".
    ''' </summary>
    Function CR_fGetTipoContrESocial(ByVal pCodTipoContr As String) As String
        On Error Resume Next
        Dim rs As Recordset
        Dim sSQL As String = "SELECT * FROM TIPCONTR WHERE "

        CR_fGetTipoContrESocial = ""
        sSQL = sSQL & " cadCodDetAssunto = '" & Replace(pCodTipoContr, "'", "''") & "'"
        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)

        If Not rs.EOF Then
            If IsDBNull(rs.Fields("cadCodTipoContrESocial").Value) Then
                CR_fGetTipoContrESocial = ""
            Else
                CR_fGetTipoContrESocial = rs.Fields("cadCodTipoContrESocial").Value
            End If
        End If
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
    End Function

    ''' <summary>
    ''' Maps cadCodTipoContrTRCT of a contract type: "2" gives "S", "3" gives "N", and any other
    ''' value, a null, or a missing row gives "". Errors do not stop the function.
    ''' </summary>
    Function CR_fGetTipoContrClauAsseg(ByVal pCodTipoContr As String) As String
        On Error Resume Next
        Dim rs As Recordset
        Dim sSQL As String = "SELECT * FROM TIPCONTR WHERE "
        CR_fGetTipoContrClauAsseg = ""

        sSQL = sSQL & " cadCodDetAssunto = '" & Replace(pCodTipoContr, "'", "''") & "'"
        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)

        If Not rs.EOF Then
            If Not IsDBNull(rs.Fields("cadCodTipoContrTRCT").Value) Then
                If rs.Fields("cadCodTipoContrTRCT").Value = "2" Then
                    CR_fGetTipoContrClauAsseg = "S"
                ElseIf rs.Fields("cadCodTipoContrTRCT").Value = "3" Then
                    CR_fGetTipoContrClauAsseg = "N"
                Else
                    CR_fGetTipoContrClauAsseg = ""
                End If
            End If
        End If
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
    End Function

    ''' <summary>
    ''' Returns empTipoEmpresa for a company code. A missing company, a null column and an error all
    ''' return "", and the error is also reported under "BuscaTipoEmpresa".
    ''' </summary>
    Function CR_fGetTipoEmpresa(ByVal pCodEmp As String) As String
        ' *  Parâmetros.: pCodEmp          - Código da Empresa                         *
        ' *  Return.....: Tipo de empresa                                              *
        ' * ---------------------------------------------------------------------------*

        Dim rs As Recordset
        Dim sSQL As String = ""
        Dim iErr As Short

        On Error GoTo L1

        CR_fGetTipoEmpresa = ""

        sSQL = "SELECT * FROM EMPRESA WHERE empCodEmpresa = '" & Replace(pCodEmp, "'", "''") & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)

        If rs.EOF Then
            CR_fGetTipoEmpresa = ""
        Else
            If IsDBNull(rs.Fields("empTipoEmpresa").Value) Then
                CR_fGetTipoEmpresa = ""
            Else
                CR_fGetTipoEmpresa = rs.Fields("empTipoEmpresa").Value
            End If
        End If

L0:
        'Fecha o objeto de registro
        If rs Is Nothing Then
            'Não faz nada
        Else
            rs.Close()
        End If

        rs = Nothing

        Exit Function

L1:
        iErr = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "BuscaTipoEmpresa")
        CR_fGetTipoEmpresa = ""
        Resume L0
    End Function

    ''' <summary>
    ''' Returns the payroll-sheet type shifted up by one. Because 0 is returned when the sheet is
    ''' not found, a stored 0 comes back as 1 and a stored 2 as 3.
    ''' </summary>
    Function CR_fGetTipoFolha(ByVal pEmp As String, ByVal pTpFol As String) As Short
        Dim rs As Recordset
        Dim sSQL As String = ""

        ' With Resume Next there is no error label. The Close and release at the end run on every
        ' path, and the function keeps the 0 default unless a row was read.
        On Error Resume Next

        CR_fGetTipoFolha = 0

        sSQL = "SELECT * FROM TIPOFOLHA WHERE tflCodEmpresa='" & Replace(pEmp, "'", "''") & "'"
        sSQL = sSQL & " AND tflCodFolha='" & Replace(pTpFol, "'", "''") & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)

        If rs.EOF Then
            CR_fGetTipoFolha = 0
        Else
            CR_fGetTipoFolha = rs.Fields("tflTipoFolha").Value + 1
        End If

        rs.Close()
        rs = Nothing
        sSQL = ""

    End Function

    ''' <summary>
    ''' Returns tflRegPrev of the payroll sheet as a Short, or 0 when the sheet is not found.
    ''' </summary>
    Function CR_f77GetTipoRegPrevFolha(ByVal pEmp As String, ByVal pTpFol As String) As Short
        Dim rs As Recordset
        Dim sSQL As String = ""

        On Error Resume Next

        CR_f77GetTipoRegPrevFolha = 0

        sSQL = "SELECT * FROM TIPOFOLHA WHERE tflCodEmpresa='" & Replace(pEmp, "'", "''") & "'"
        sSQL = sSQL & " AND tflCodFolha='" & Replace(pTpFol, "'", "''") & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)

        If rs.EOF Then
            CR_f77GetTipoRegPrevFolha = 0
        Else
            ' Prefixing "0" builds text before it is converted to Short. A null column gives "0",
            ' which is 0, and "2" gives "02", which is 2.
            CR_f77GetTipoRegPrevFolha = 0 & rs.Fields("tflRegPrev").Value
        End If

        rs.Close()
        rs = Nothing
        sSQL = ""

    End Function

    ''' <summary>
    ''' Returns tflESTpFolhaESocial of the payroll sheet as a Short, or 0 when the sheet is not
    ''' found or the column is null.
    ''' </summary>
    Function CR_f77GetTipoFolhaESocial(ByVal pEmp As String, ByVal pTpFol As String) As Short
        Dim rs As Recordset
        Dim sSQL As String = ""

        On Error Resume Next

        CR_f77GetTipoFolhaESocial = 0

        sSQL = "SELECT * FROM TIPOFOLHA WHERE tflCodEmpresa='" & Replace(pEmp, "'", "''") & "'"
        sSQL = sSQL & " AND tflCodFolha='" & Replace(pTpFol, "'", "''") & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)

        If rs.EOF Then
            CR_f77GetTipoFolhaESocial = 0
        Else
            ' Uses the same "0" prefix as CR_f77GetTipoRegPrevFolha, so a null value converts to 0
            ' instead of failing.
            CR_f77GetTipoFolhaESocial = 0 & rs.Fields("tflESTpFolhaESocial").Value
        End If

        rs.Close()
        rs = Nothing
        sSQL = ""

    End Function

End Class
