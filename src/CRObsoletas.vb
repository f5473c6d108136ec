Option Explicit On
Imports VisualBasic6_Support

Module CRObsoletas

    ''' <summary>
    ''' Two families of Short codes, CT_ from 0 to 4 and BT_ from 0 to 5. The values are only
    ''' distinct within each family, so a CT_ value and a BT_ value that share a number (for example
    ''' CT_NORMAL and BT_OK, both 0) cannot be told apart once stored in one variable.
    ''' </summary>
    Public Const CT_NORMAL As Short = 0
    Public Const CT_INCLUSAO As Short = 1
    Public Const CT_TAB_VAZIA As Short = 2
    Public Const CT_SALVA As Short = 3
    Public Const CT_CANCELA As Short = 4
    Public Const BT_OK As Short = 0
    Public Const BT_INCLUI As Short = 1
    Public Const BT_EXCLUI As Short = 2
    Public Const BT_CANCELA As Short = 3
    Public Const BT_SALVA As Short = 4
    Public Const BT_IMPRIME As Short = 5

    ''' <summary>
    ''' Atributos obsoletos da Classe cRegistration
    ''' </summary>
    Public I_sTpBanco As String = ""
    ''' <summary>
    ''' These are public module-level fields, so every caller shares the same value. The String
    ''' fields start as empty strings rather than Nothing, so Trim or equality tests on them work
    ''' before anything is assigned.
    ''' </summary>
    Public I_sDbNmAux As String = ""
    Public I_sUsrSenha As String = ""
    Public I_sEsquema As String = ""
    Public I_sOperExec As String = ""
    Public I_sArqImpSufix As String = ""
    Public I_sErrFile As String = ""
    Public I_iErroRT As Short
    Public I_MaqRTErro As Short
    Public I_fCampoSalario As Boolean
    Public I_fExecMonitor As Boolean
    Public I_sOpenPath As String = ""
    Public I_sOpenNome As String = ""
    Public I_sPtrDlg As String = ""
    Public I_fTpDlg As Short
    Public I_iRITipo As Short

    '//////////////////////////////////////////////////////////////////////
    'OBJETOS CRStrutura
    '//////////////////////////////////////////////////////////////////////
    '--------------------------------------------------------------------------------------
    'RICHTEXTLIB VARIABLES ADICIONADAS
    '--------------------------------------------------------------------------------------
    Public RL_iNroLinPag As Short
    ''' <summary>
    ''' Report layout counters shared across the program; as Shorts they start at 0 until some
    ''' caller sets them.
    ''' </summary>
    Public RL_iNroColunas As Short
    Public RL_iLinAtual As Short


    ''' <summary>
    ''' Shared string that defaults to empty; the Short beside it defaults to 0.
    ''' </summary>
    Public P_sParEmp500 As String = ""
    Public P_tbsParGbl4 As Short

    ''' <summary>
    ''' Saves an external registration through oMatrExterna and returns 0 when Salva leaves Retorno
    ''' at 0, and 1 otherwise. Unlike CR_fIncluiMatricExt, it binds the object to the login
    ''' connection and database type first, and it stores MT.UltSituacao instead of two spaces.
    ''' </summary>
    Public Function CR_fIncluiMatricExt_UltSit(ByVal MT As TD_MatrExterna) As Short

        On Error GoTo L_Erro

        Dim Cls As New oMatrExterna
        ' The connection and database type must be set before Salva, because Salva runs against
        ' whatever connection Cls.BD holds.
        CR77LibLogin.SetaConexao(Cls.BD)
        Cls.TipoBanco = CR77LibLogin.HSIS.BDClasse
        With Cls
            .CodEmpresa = MT.CodEmp
            .NroFilialChave = MT.FilChave '03/07/2006
            .NroFilial = MT.Filial
            .CodAgrupMatr = MT.Agrup
            .Candidato = MT.Cand
            .NroMatrExterno = MT.NroMatr
            .CodPessoa = MT.CodPessoa
            .NomeExtenso = Trim(MT.Nome)
            .UltSituacao = MT.UltSituacao
            .Salva()
            If .Retorno <> 0 Then
                CR_fIncluiMatricExt_UltSit = 1
            Else
                CR_fIncluiMatricExt_UltSit = 0
            End If
        End With
L_Fim:
        Exit Function
L_Erro:
        ' The handler's return value is discarded; any runtime error in the save makes the
        ' function report 1, the same as a failed save.
        Dim Resultado As Short = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Inclusão de Matrícula")
        CR_fIncluiMatricExt_UltSit = 1
        Resume L_Fim

    End Function

    ''' <summary>
    ''' Fills a checked list with "code - name" entries for companies not marked reserved
    ''' (empReserva &lt;&gt; '1'), then checks the entry whose code equals pCdEmp. When pUsrNivel
    ''' &gt; 0, only companies linked through SIS_PERFIL_EMPRESA to one of the user's profiles are
    ''' listed; DISTINCT collapses a company reached through several profiles into one row.
    ''' </summary>
    Public Sub CR_sCarregaEmpresasLstBox(ByRef pLstEmp As VBLibrary.VB6CheckedListBox, ByVal pUsrID As String, ByVal pUsrNivel As Short, ByVal pCdEmp As String)
        On Error GoTo L_Erro
        Dim CmdSql As String = ""
        Dim Retorno As Short
        Dim tbRead As ADODB.Recordset

        pLstEmp.Clear()

        Dim Posicao_Corrente As Short = 0

        CmdSql = "SELECT DISTINCT E.empCodEmpresa,E.empRazaoSocial "

        ' Both branches leave the statement open, ending in "AND " or "WHERE", so the
        ' reserved-company condition appended next completes the clause in either case.
        If pUsrNivel > 0 Then
            CmdSql = CmdSql & " FROM EMPRESA E,SIS_PERFIL_EMPRESA PE"
            CmdSql = CmdSql & " WHERE E.empCodEmpresa = PE.CodEmpresa "
            CmdSql = CmdSql & " AND PE.CodPerfil IN "
            CmdSql = CmdSql & " (SELECT UP.CodPerfil FROM SIS_USUARIO_PERFIL UP"
            ' The user code has its quotes doubled and is upper-cased, so the profile lookup
            ' matches codes stored in upper case.
            CmdSql = CmdSql & " WHERE UP.CodUsuario='" & UCase(Replace(pUsrID, "'", "''")) & "') AND "
        Else
            CmdSql = CmdSql & " FROM EMPRESA E WHERE"
        End If

        CmdSql = CmdSql & " (E.empReserva Is Null Or E.empReserva <> '1')"
        CmdSql = CmdSql & " ORDER BY E.empCodEmpresa ASC"

        tbRead = CR77LibLogin.HSIS.BDConexao.Execute(CmdSql, , 0)
        ' With no rows, message 519 is shown and the list stays empty with nothing checked.
        If tbRead.EOF Then
            Retorno = CR77Lib.oErr.CR_Msg(519, vbCritical, "Empresas")
        Else
            Do While Not tbRead.EOF
                pLstEmp.AddItem(tbRead.Fields.Item("EmpCodEmpresa").Value & " - " & tbRead.Fields.Item("empRazaoSocial").Value)

                ' If no code equals pCdEmp, Posicao_Corrente keeps 0 and the first entry gets
                ' checked instead.
                If tbRead.Fields.Item("EmpCodEmpresa").Value = pCdEmp Then
                    Posicao_Corrente = pLstEmp.NewIndex
                End If

                tbRead.MoveNext()
            Loop

            pLstEmp.Selected(Posicao_Corrente) = True
        End If
L_FimCarrega:
        ' The success path falls through to this label as well, so the recordset is closed on
        ' every exit. If the error came before Execute, tbRead is Nothing and the Close is
        ' skipped.
        If Not tbRead Is Nothing Then tbRead.Close()
        tbRead = Nothing
        Exit Sub
L_Erro:
        Retorno = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, vbCritical, "Carga das Empresas", 0)
        Resume L_FimCarrega
    End Sub
    ''' <summary>
    ''' Fills a checked list with enabled branches (filHabilitado 0 or Null) of one or more
    ''' companies, ordered by company and then branch. Profile filtering through SIS_PERFIL_FILIAL
    ''' applies only when the user level is above 0 and CR_TipoRestricao is above 1.
    ''' </summary>
    Public Sub CR_sCarregaFiliaisLstBox(ByRef pLstFil As VBLibrary.VB6CheckedListBox, ByVal pUsrID As String, ByVal pUsrNivel As Short, ByVal pCdEmp As String)
        On Error GoTo L_Erro
        Dim CmdSql As String = ""
        Dim Retorno As Short
        Dim tbRead As ADODB.Recordset

        pLstFil.Clear()

        CmdSql = "SELECT DISTINCT F.filCodEmpresa,F.filNroFilial,F.filNomeFilial, F.filEndCidade, F.filEndEstado "
        If pUsrNivel > 0 And CR77Lib.oModObj.CR_TipoRestricao > 1 Then
            CmdSql = CmdSql & " FROM FILIAL F,SIS_PERFIL_FILIAL PF"
            CmdSql = CmdSql & " WHERE F.filCodEmpresa = PF.CodEmpresa"
            CmdSql = CmdSql & " AND F.filNroFilial = PF.NroFilial"
            ' A pCdEmp containing a comma is placed inside IN (...) exactly as given, so its items
            ' must already be quoted SQL literals. Any other value is quoted here as a single
            ' code.
            If InStr(pCdEmp, ",") > 0 Then
                CmdSql = CmdSql & " AND F.filCodEmpresa IN (" & pCdEmp & ")"
            Else
                CmdSql = CmdSql & " AND F.filCodEmpresa = '" & Replace(pCdEmp, "'", "''") & "'"
            End If
            '-----------
            CmdSql = CmdSql & " AND (F.filHabilitado = 0 OR F.filHabilitado Is Null) "
            '-----------
            CmdSql = CmdSql & " AND PF.CodPerfil IN "
            CmdSql = CmdSql & " (SELECT UP.CodPerfil FROM SIS_USUARIO_PERFIL UP"
            CmdSql = CmdSql & " WHERE UP.CodUsuario='" & UCase(Replace(pUsrID, "'", "''")) & "')"
        Else
            CmdSql = CmdSql & " FROM FILIAL F"
            If InStr(pCdEmp, ",") > 0 Then
                CmdSql = CmdSql & " WHERE F.filCodEmpresa IN (" & pCdEmp & ")"
            Else
                CmdSql = CmdSql & " WHERE F.filCodEmpresa = '" & Replace(pCdEmp, "'", "''") & "'"
            End If
            '-----------
            CmdSql = CmdSql & " AND (F.filHabilitado = 0 OR F.filHabilitado Is Null) "
            '-----------
        End If

        CmdSql = CmdSql & " ORDER BY F.filCodEmpresa, F.filNroFilial ASC"

        tbRead = CR77LibLogin.HSIS.BDConexao.Execute(CmdSql, , 0)
        ' With no branches, message 149 is shown under the title "Empresas" and the list stays
        ' empty.
        If tbRead.EOF Then
            Retorno = CR77Lib.oErr.CR_Msg(149, vbCritical, "Empresas")
        Else
            Do While Not tbRead.EOF
                ' The branch number is left-padded to four digits: 7 becomes Right("00007", 4) =
                ' "0007". A number with more than four digits keeps only its last four.
                pLstFil.AddItem(tbRead.Fields.Item("FilCodEmpresa").Value & " - " & Right("0000" & tbRead.Fields.Item("FilNroFilial").Value, 4) & " - " & tbRead.Fields.Item("filNomeFilial").Value & " - " & tbRead.Fields.Item("filEndCidade").Value & " - " & tbRead.Fields.Item("filEndEstado").Value)
                tbRead.MoveNext()
            Loop
        End If
L_FimCarrega:
        If Not tbRead Is Nothing Then tbRead.Close()
        tbRead = Nothing
        Exit Sub
L_Erro:
        Retorno = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, vbCritical, "Carga das Filiais", 0)
        Resume L_FimCarrega
    End Sub

    ''' <summary>
    ''' Selects the combo item whose first three characters, trimmed, equal pCodEmp. An empty combo
    ''' exits silently, and a blank code shows message 504. When nothing matches, the current
    ''' selection is left as it was.
    ''' </summary>
    Public Sub CR_sSetCbEmpresa(ByVal pCodEmp As String, ByRef pCbEmp As VBLibrary.VB6ComboBox)
        On Error Resume Next
        Dim Retorno As Short
        If pCbEmp.ListCount = 0 Then Exit Sub
        Dim UltItem As Short
        'Texto
        If Trim(pCodEmp) = "" Then
            Retorno = CR77Lib.oErr.CR_Msg(504, vbCritical, "Assinala Empresa")
        Else
            UltItem = pCbEmp.ListCount - 1
            ' Retorno doubles as the loop index. For the item "001-Name", Left gives "001", which
            ' matches pCodEmp "001".
            For Retorno = 0 To UltItem
                If Trim(Left(pCbEmp.List(Retorno), 3)) = pCodEmp Then
                    pCbEmp.ListIndex = Retorno
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns the index of the first item whose text before the first "-" equals pTpPess. For
    ''' example, "F-Fisica" yields "F". The scan stops and returns 0 at the first item without a
    ''' "-", and it also returns 0 when nothing matches, the same value as a match at index 0.
    ''' </summary>
    Public Function CR_fSetTipoPess(ByRef pTpPess As String, ByRef pCtr As VBLibrary.VB6ComboBox) As Short

        Dim sTX As String = ""
        Dim iAux As Short
        Dim Index As Short

        CR_fSetTipoPess = 0
        For Index = 0 To pCtr.ListCount - 1
            iAux = InStr(pCtr.List(Index), "-")
            If iAux = 0 Then Exit Function
            sTX = Left(pCtr.List(Index), iAux - 1)
            If sTX = pTpPess Then CR_fSetTipoPess = Index : Exit Function
        Next
    End Function
    ''' <summary>
    ''' Compares the first two characters of each item exactly, with no trimming, so pTpPess must
    ''' equal that two-character prefix as written in the list. An empty value shows message 135.
    ''' </summary>
    Public Sub CR_sSetCbTpPessoa(ByVal pTpPess As String, ByRef pCbTpPess As VBLibrary.VB6ComboBox)
        On Error Resume Next
        Dim Retorno As Short
        If pCbTpPess.ListCount = 0 Then Exit Sub
        Dim UltItem As Short
        'Texto
        If pTpPess = "" Then
            Retorno = CR77Lib.oErr.CR_Msg(135, vbCritical, "Assinala Tipo Pessoa")
        Else
            UltItem = pCbTpPess.ListCount - 1
            For Retorno = 0 To UltItem
                If Left(pCbTpPess.List(Retorno), 2) = pTpPess Then
                    pCbTpPess.ListIndex = Retorno
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Numbers outside 1..9999 show message 134. Val reads the leading number of each item, so
    ''' "0007 - Branch" gives 7 and matches PNroFilial 7.
    ''' </summary>
    Public Sub CR_sSetCbFilial(ByVal PNroFilial As Short, ByRef pCbFilial As VBLibrary.VB6ComboBox)
        On Error Resume Next
        Dim Retorno As Short
        If pCbFilial.ListCount = 0 Then Exit Sub
        Dim UltItem As Short
        'Texto
        If PNroFilial < 1 Or PNroFilial > 9999 Then
            Retorno = CR77Lib.oErr.CR_Msg(134, vbCritical, "Assinala Filial")
        Else
            UltItem = pCbFilial.ListCount - 1
            For Retorno = 0 To UltItem
                If Val(pCbFilial.List(Retorno)) = PNroFilial Then
                    pCbFilial.ListIndex = Retorno
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Draws a sunken frame one pixel outside a control: grey along the top and left edges, white
    ''' along the bottom and right. The control is late-bound, so it must expose Top, Left, Width
    ''' and Height in the form's twip units.
    ''' </summary>
    Public Sub CR_sOutline(ByRef pCtrl As Object, ByRef pForm As VBLibrary.VB6Form)
        Dim Grey As Long, White As Long, iX2 As Short, iY2 As Short

        ' Moving back by TwipsPerPixel places the frame one pixel outside the control. For
        ' example, Top 600 at 15 twips per pixel gives Y1 = 585.
        Dim Y1 As Short = pCtrl.Top - Screen6.TwipsPerPixelY
        Dim X1 As Short = pCtrl.Left - Screen6.TwipsPerPixelX
        Dim X2 As Short = pCtrl.Left + pCtrl.Width
        Dim Y2 As Short = (pCtrl.Top + pCtrl.Height)

        Grey = RGB(128, 128, 128)
        White = RGB(255, 255, 255)
        pForm.Line(CType(0, VBLibrary.VBRUN.GraphicsOptions), CSng(X1), CSng(Y1), CSng(X2), CSng(Y1), Grey)
        pForm.Line(CType(0, VBLibrary.VBRUN.GraphicsOptions), CSng(X1), CSng(Y1), CSng(X1), CSng(Y2), Grey)
        pForm.Line(CType(0, VBLibrary.VBRUN.GraphicsOptions), CSng(X1), CSng(Y2), CSng(X2), CSng(Y2), White)
        pForm.Line(CType(0, VBLibrary.VBRUN.GraphicsOptions), CSng(X2), CSng(Y1), CSng(X2), CSng(Y2), White)

    End Sub

    ''' <summary>
    ''' Resets pSalDia to 0, then takes the content of the parameter row with sequence number 1 for
    ''' company pEmp. For example, "30" becomes 30. With Resume Next, a content that does not
    ''' convert leaves 0, and if several rows have sequence 1, the last one read wins.
    ''' </summary>
    Public Sub CR_sCarregaParEmp(ByVal pEmp As String, ByRef pSalDia As Short)
        Dim tbParEmp As ADODB.Recordset
        Dim CmdSql As String = ""

        On Error Resume Next

        pSalDia = 0

        CmdSql = "SELECT * FROM PARAMETRO_EMPRESA WHERE parEmpCodEmpresa='" & Replace(pEmp, "'", "''") & "'"
        tbParEmp = CR77LibLogin.HSIS.BDConexao.Execute(CmdSql, , 0)
        Do While Not tbParEmp.EOF
            Select Case tbParEmp.Fields.Item("parEmpNroSequencial").Value
                Case 1
                    pSalDia = Trim(tbParEmp.Fields.Item("parEmpConteudoParam").Value)
            End Select
            '-------------------
            tbParEmp.MoveNext()
        Loop
        If Not tbParEmp Is Nothing Then tbParEmp.Close()
        tbParEmp = Nothing
    End Sub
    ''' <summary>
    ''' Fills a combo with "code-name" entries (no spaces) and selects the first one. Non-zero
    ''' levels are restricted through the direct user-company link in SIS_USUARIO_EMPRESA, not
    ''' through profiles. Errors are shown in a message box that includes the error number.
    ''' </summary>
    Public Sub CR_sBuscaEmpresas(ByVal pUsrCod As String, ByVal pUsrNivel As Short, ByRef pCmb As VBLibrary.VB6ComboBox)
        Dim CmdSql As String = ""
        Dim TbEmp As ADODB.Recordset
        On Error GoTo L_Erro

        pCmb.Clear()
        If (pUsrNivel > 0) Then
            CmdSql = "SELECT EMPRESA.empCodEmpresa, EMPRESA.empRazaoSocial "
            CmdSql = CmdSql & " FROM EMPRESA, SIS_USUARIO_EMPRESA "
            CmdSql = CmdSql & " WHERE empCodEmpresa = vinCodEmpresa "
            CmdSql = CmdSql & " AND vinUsrCodigo = '" & UCase(Replace(pUsrCod, "'", "''")) & "' AND "
        Else
            CmdSql = "SELECT empCodEmpresa,empRazaoSocial "
            ' Aliasing EMPRESA as EMPRESA keeps the EMPRESA.-qualified condition below valid in
            ' both branches.
            CmdSql = CmdSql & " FROM EMPRESA EMPRESA WHERE "
        End If
        CmdSql = CmdSql & " (EMPRESA.empReserva Is Null Or EMPRESA.empReserva <> '1') "
        CmdSql = CmdSql & " ORDER BY EMPRESA.empCodEmpresa ASC"
        TbEmp = CR77LibLogin.HSIS.BDConexao.Execute(CmdSql, , 0)
        Do While Not TbEmp.EOF
            pCmb.AddItem(CType(TbEmp.Fields.Item("EmpCodEmpresa").Value & "-" & TbEmp.Fields.Item("empRazaoSocial").Value, String))
            TbEmp.MoveNext()
        Loop
        If pCmb.ListCount > 0 Then pCmb.ListIndex = 0
L_FimBuscaEmpresas:
        If Not TbEmp Is Nothing Then TbEmp.Close()
        TbEmp = Nothing
        Exit Sub
L_Erro:
        VBLibrary.VB6Methods.MsgBox6("(" & Err.Number & ")-" & ErrorToString(), vbCritical, "Busca Empresas")
        Resume L_FimBuscaEmpresas
    End Sub

    ''' <summary>
    ''' Returns the denomination of concept pAprov, or "" when no row exists or an error occurs. A
    ''' pCat of -1 means no category filter. Concatenating with "" turns a Null denomination into
    ''' "". When several rows match, only the first is read.
    ''' </summary>
    Public Function CR_TRN_fGetConceito(ByVal pAprov As String, Optional ByVal pCat As Short = -1) As String
        Dim CmdSql As String = ""
        On Error GoTo L_Erro

        Dim tbConc As ADODB.Recordset

        CmdSql = "SELECT * FROM TRN_CONCEITO"
        CmdSql &= " WHERE conCodConceito='" & Replace(pAprov, "'", "''") & "'"
        If pCat <> -1 Then CmdSql &= " AND conCategoria=" & pCat
        tbConc = CR77LibLogin.HSIS.BDConexao.Execute(CmdSql, , 0)
        If tbConc.EOF Then
            CR_TRN_fGetConceito = ""
        Else
            CR_TRN_fGetConceito = "" & tbConc.Fields.Item("conDenominacao").Value
        End If

L_Fim_TRN_fGetConceito:

        If Not tbConc Is Nothing Then tbConc.Close()
        tbConc = Nothing

        Exit Function

L_Erro:

        Dim Resultado As Short = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Conceitos")
        CR_TRN_fGetConceito = ""

        Resume L_Fim_TRN_fGetConceito

    End Function
    'H8.25
    Public Sub CR_sOracleSetDataPre(ByVal Cnx As ADODB.Connection, ByVal pParam As Short)
        Dim CmdSql As String = ""
        ' Only pParam = 1 changes the session. The error handler is installed after this early
        ' exit.
        If pParam <> 1 Then Exit Sub
        On Error GoTo L_Erro
        ' Sets the Oracle session date format, so in that session dates convert to and from text
        ' as day-month-year, for example 05-03-2024.
        CmdSql = "ALTER SESSION SET NLS_DATE_FORMAT='DD-MM-YYYY'"
        Cnx.Execute(CmdSql)
        Exit Sub
L_Erro:
        Dim Resultado As Short = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Função: Oracle Set DateFormat(PRE)")
    End Sub

    ''' <summary>
    ''' Same company query as the checked-list loader, but for a combo. The combo is cleared only
    ''' when rows are found, so an empty result keeps its previous items. The selection goes to the
    ''' item matching pCdEmp, or to index 0.
    ''' </summary>
    Public Sub CR_sCarregaEmpresas(ByRef pCbEmp As VBLibrary.VB6ComboBox, ByVal pUsrID As String, ByVal pUsrNivel As Short, ByVal pCdEmp As String)
        On Error GoTo L_Erro
        Dim CmdSql As String = ""
        Dim Retorno As Short
        Dim tbRead As ADODB.Recordset


        Dim Posicao_Corrente As Short = 0

        CmdSql = "SELECT DISTINCT E.empCodEmpresa,E.empRazaoSocial "

        If pUsrNivel > 0 Then
            CmdSql = CmdSql & " FROM EMPRESA E,SIS_PERFIL_EMPRESA PE"
            CmdSql = CmdSql & " WHERE E.empCodEmpresa = PE.CodEmpresa"
            CmdSql = CmdSql & " AND PE.CodPerfil IN "
            CmdSql = CmdSql & " (SELECT UP.CodPerfil FROM SIS_USUARIO_PERFIL UP"
            CmdSql = CmdSql & " WHERE UP.CodUsuario='" & UCase(Replace(pUsrID, "'", "''")) & "') AND "
        Else
            CmdSql = CmdSql & " FROM EMPRESA E WHERE "
        End If

        CmdSql = CmdSql & " (E.empReserva Is Null Or E.empReserva <> '1')"
        CmdSql = CmdSql & " ORDER BY E.empCodEmpresa ASC"

        tbRead = CR77LibLogin.HSIS.BDConexao.Execute(CmdSql, , 0)
        If tbRead.EOF Then
            Retorno = CR77Lib.oErr.CR_Msg(519, vbCritical, "Empresas")
        Else
            'H8.25
            pCbEmp.Items.Clear()
            Do While Not tbRead.EOF
                pCbEmp.AddItem(tbRead.Fields.Item("EmpCodEmpresa").Value & " - " & tbRead.Fields.Item("empRazaoSocial").Value)

                If tbRead.Fields.Item("EmpCodEmpresa").Value = pCdEmp Then
                    Posicao_Corrente = pCbEmp.NewIndex
                End If

                tbRead.MoveNext()
            Loop

            pCbEmp.ListIndex = Posicao_Corrente

        End If


L_FimCarrega:

        If Not tbRead Is Nothing Then tbRead.Close()
        tbRead = Nothing

        Exit Sub

L_Erro:

        Retorno = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, vbCritical, "Carga das Empresas CR_sCarregaEmpresas", 0)

        Resume L_FimCarrega

    End Sub

    '//////////////////////////////////////////////////////////////////////////////
    '// PROPOSITO..: ALTERAR O MODO DE IMPRESSAO DO FORM_02 DE ACORDO COM A CLASSE
    '//              DA MAQUINA: 0-LOCAL 1-CLASSE A
    '//////////////////////////////////////////////////////////////////////////////
    Public Function CR_f76SetModoImpressao(ByVal pModulo As String, ByVal pModo As Short, ByVal pOper As Short) As Short
        ' With Resume Next, a missing key or a stored value that is not numeric leaves the
        ' function at its default 0. A missing key is not created, so writing needs a key that
        ' already exists.
        On Error Resume Next
        Dim tbCapt As Microsoft.Win32.RegistryKey
        Dim rModo As String = ""
        rModo = VBLibrary.VB6Methods.String6(5, " ")
        ' The key sits under HKEY_CURRENT_USER and its path includes HSIS.VERSAO, so each user and
        ' each version keeps separate print modes.
        tbCapt = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\\Mitadex\\" & CR77LibLogin.HSIS.VERSAO & "\\ModoImpressao", True)
        If Not IsNothing(tbCapt) Then
            ' pOper 0 reads the mode stored under the name pModulo. Any other pOper writes pModo
            ' as text and returns -1, so -1 marks a write, not a mode.
            If pOper = 0 Then
                rModo = tbCapt.GetValue(pModulo)
                CR_f76SetModoImpressao = CType(rModo, Short)
            Else
                tbCapt.SetValue(pModulo, CType(pModo, String))
                CR_f76SetModoImpressao = -1
            End If
            tbCapt.Close()
        End If
    End Function

    ''' <summary>
    ''' Same save as CR_fIncluiMatricExt_UltSit, except that it does not set the connection or
    ''' database type and always stores two spaces as the last situation.
    ''' </summary>
    Public Function CR_fIncluiMatricExt(ByVal MT As TD_MatrExterna) As Short
        On Error GoTo L_Erro
        Dim Cls As New oMatrExterna
        With Cls
            .CodEmpresa = MT.CodEmp
            .NroFilialChave = MT.FilChave '03/07/2006
            .NroFilial = MT.Filial
            .CodAgrupMatr = MT.Agrup
            .Candidato = MT.Cand
            .NroMatrExterno = MT.NroMatr
            .CodPessoa = MT.CodPessoa
            .NomeExtenso = Trim(MT.Nome)
            .UltSituacao = "  "
            .Salva()
            If .Retorno <> 0 Then
                CR_fIncluiMatricExt = 1
            Else
                CR_fIncluiMatricExt = 0
            End If
        End With
L_Fim:
        Exit Function
L_Erro:
        Dim Resultado As Short = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Inclusão de Matrícula")
        CR_fIncluiMatricExt = 1
        Resume L_Fim

    End Function

    ''' <summary>
    ''' Setting Rows to 1 drops every row below the first, so growing the grid again yields empty
    ''' rows. The count is one row per 230 units of grid height; for example, Height 2300 gives 10
    ''' rows.
    ''' </summary>
    Public Sub CR_sLimpaGrid(ByRef pGrid As VBLibrary.VB6MSFlexGrid)
        On Error Resume Next
        With pGrid
            .Rows = 1
            .Rows = .Height / 230
        End With
    End Sub

    '==================================================================================================
    Public Sub CR_sGetRPreviewDim()
        'Preview Report
        Dim tbCapt As Microsoft.Win32.RegistryKey
        ' Loads the report preview position and size into CR77Lib. A blank or missing value falls
        ' back to the defaults 70, 10, 650 and 650, because Trim of Nothing gives "". A
        ' non-numeric value is skipped by Resume Next, leaving the previous setting, and a missing
        ' key leaves all four settings unchanged.
        Dim rSetup As String = ""

        On Error Resume Next

        tbCapt = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\\Mitadex\\" & CR77LibLogin.HSIS.VERSAO & "\\ReportPreview", True)
        If Not IsNothing(tbCapt) Then
            'Topo Preview----------------------------------------------------
            rSetup = tbCapt.GetValue("Topo")
            If Trim(rSetup) = "" Then
                CR77Lib.RP_iTop = 70
            Else
                CR77Lib.RP_iTop = CType(rSetup, Short)
            End If

            'LadoEsq----------------------------------------------------------
            rSetup = tbCapt.GetValue("LadoEsq")
            If Trim(rSetup) = "" Then
                CR77Lib.RP_iLeft = 10
            Else
                CR77Lib.RP_iLeft = CType(rSetup, Short)
            End If

            'Largura----------------------------------------------------------
            rSetup = tbCapt.GetValue("Largura")
            If Trim(rSetup) = "" Then
                CR77Lib.RP_iWidth = 650
            Else
                CR77Lib.RP_iWidth = CType(rSetup, Short)
            End If

            'Altura----------------------------------------------------------
            rSetup = tbCapt.GetValue("Altura")
            If Trim(rSetup) = "" Then
                CR77Lib.RP_iHeight = 650
            Else
                CR77Lib.RP_iHeight = CType(rSetup, Short)
            End If
            tbCapt.Close()
        End If
    End Sub

End Module
