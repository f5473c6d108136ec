Option Strict Off
Option Explicit On

Partial Friend Class o77CRLib



    Public Function CR_fPessoaComFeriasRescisao(ByVal pCPess As Integer, ByVal pTpBusca As Short, ByVal pDataInicio As String, ByVal pDataTermino As String) As Boolean
        'descrição: Pessoa tem férias programadas no período ou rescisão
        'parâmetros: código da pessoa a ser consultada
        ' pTpBusca - 1=Busca férias - 2=Busca Rescisão
        '            pDataInicio - Data Incial

        '** ANTES DE MANUTENCAO **

        Dim I_sSql As String
        Dim I_rst As ADODB.Recordset
        Dim oParam As Object
        I_sSql = ""

        On Error GoTo L2

        If pTpBusca = 1 Then ' Férias
            I_sSql = "SELECT prfCodPessoa FROM PROGRAMACAO_FERIAS WHERE "
            I_sSql = I_sSql & " prfCodPessoa=" & pCPess
            ' Standard overlap test: the vacation starts on or before the period's end and ends on
            ' or after its start.
            I_sSql = I_sSql & " AND prfInicUsofruicao <=" & oLib.CR_FormatData(pDataTermino, mvarTipoBanco)
            I_sSql = I_sSql & " AND prfFimUsofruicao >=" & oLib.CR_FormatData(pDataInicio, mvarTipoBanco)

            I_rst = ZENTATRA.BDConexao.Execute(I_sSql, oParam, 0)
            If I_rst.EOF = True Then
                CR_fPessoaComFeriasRescisao = False
            Else
                CR_fPessoaComFeriasRescisao = True
            End If
        Else
            'Rescisao
            I_sSql = "SELECT pffCodPessoa, pffDtRescisao FROM PESSOA_FIS_FUNC WHERE "
            I_sSql = I_sSql & " pffCodPessoa=" & pCPess
            I_rst = ZENTATRA.BDConexao.Execute(I_sSql, oParam, 0)
            If I_rst.EOF = False Then
                If IsDBNull(I_rst.Fields("pffDtRescisao").Value) = False Then
                    CR_fPessoaComFeriasRescisao = True
                    ' A filled termination date is enough. GoTo L1 skips the SELECAO_RESCISAO
                    ' lookup.
                    GoTo L1
                Else
                    CR_fPessoaComFeriasRescisao = False
                End If
            End If

            ' Reached when there is no PESSOA_FIS_FUNC row or its date is Null. A row in
            ' SELECAO_RESCISAO alone also counts as a termination.
            I_sSql = "SELECT rscCodPessoa FROM SELECAO_RESCISAO WHERE"
            I_sSql = I_sSql & " rscCodPessoa=" & pCPess
            I_rst = ZENTATRA.BDConexao.Execute(I_sSql, oParam, 0)
            If I_rst.EOF = True Then
                CR_fPessoaComFeriasRescisao = False
            Else
                CR_fPessoaComFeriasRescisao = True
            End If
        End If

L1:
        If I_rst IsNot Nothing Then
            I_rst.Close()
        End If
        I_rst = Nothing
        Exit Function

L2:
        ' A failed query reads as "no vacation or termination".
        CR_fPessoaComFeriasRescisao = False
        Resume L1

    End Function

    Public Function CR_fLicPremioInferior30Dias(ByVal pModoEdicao As Short, ByVal pCPess As Integer, ByVal pCompet As Integer, ByVal pDataIniAqs As String, ByVal pDataIniUsu As String, ByVal pNroSeq As Short) As Short
        'descrição: verifica se o período de gozo de licença prêmio deixa resíduo inferior a 30 dias para usufruto
        'retorno:  0/1/2

        '** ANTES DE MANUTENCAO **

        Dim I_sSql As String
        Dim I_rst As ADODB.Recordset
        Dim i As Short
        Dim ArrDataIniAqs() As String
        Dim wDtExt As String
        Dim oParam As Object
        I_sSql = ""
        wDtExt = ""

        On Error GoTo L1

        If InStr(pDataIniAqs, ",") > 0 Then
            ArrDataIniAqs = VBLibrary.VB6Methods.Split6(pDataIniAqs, ",", -1, CompareMethod.Binary)
        End If

        If VBLibrary.VB6Methods.IsDate6(pDataIniUsu) = False And pCompet = 0 Then
            ' False is stored as 0 in this Short result.
            CR_fLicPremioInferior30Dias = False : Exit Function
        End If

        If VBLibrary.VB6Methods.IsDate6(pDataIniUsu) Then
            ' Schedules of other leave that end less than 30 days before this usage starts are
            ' caught by the query below.
            wDtExt = VBLibrary.VB6VariantMethods.DateAdd6("d", -30, VBLibrary.VB6Methods.CDate6(pDataIniUsu))
        End If

        I_sSql = "SELECT plpCodPessoa, plpTipoLicenca FROM PROGRAMACAO_LIC_PREMIO WHERE "
        I_sSql = I_sSql & " plpCodPessoa=" & pCPess
        ' With a usage date, this looks for other schedules: a different competence, or the same
        ' competence with a different sequence. Without a date, it looks only at this competence.
        If Trim(wDtExt) <> "" Then
            I_sSql = I_sSql & " AND plpFimUsofruicao >= " & oLib.CR_FormatData(VBLibrary.VB6Methods.CDate6(wDtExt), mvarTipoBanco)
            I_sSql = I_sSql & " AND (plpCompetLP <> " & pCompet
            I_sSql = I_sSql & " OR (plpCompetLP = " & pCompet
            I_sSql = I_sSql & " AND plpNroSeq <> " & pNroSeq
            I_sSql = I_sSql & "))"
        Else
            I_sSql = I_sSql & " AND plpCompetLP = " & pCompet
        End If

        ' Only mode 0 excludes the acquisition periods passed in.
        If pModoEdicao = 0 Then

            If Trim(pDataIniAqs) <> "" And InStr(pDataIniAqs, ",") <= 0 Then
                'Aqs
                I_sSql = I_sSql & " AND plpInicPerAquisitivo <> " & oLib.CR_FormatData(VBLibrary.VB6Methods.CDate6(pDataIniAqs), mvarTipoBanco)
            End If

            'arraydatainiaqs
            If VBLibrary.VB6ArrayMethods.UBound6(ArrDataIniAqs, 1) > 0 Then
                For i = 0 To VBLibrary.VB6ArrayMethods.UBound6(ArrDataIniAqs, 1)
                    I_sSql = I_sSql & " AND plpInicPerAquisitivo <> " & oLib.CR_FormatData(VBLibrary.VB6Methods.CDate6(ArrDataIniAqs(i)), mvarTipoBanco)
                Next i
            End If
        End If

        I_rst = ZENTATRA.BDConexao.Execute(I_sSql, oParam, 0)

        CR_fLicPremioInferior30Dias = False

        If I_rst.EOF = False Then
            ' Only the first row returned is examined. A type 11 row leaves the result at 0 even
            ' if later rows would match.
            If I_rst.Fields("plpTipoLicenca").Value <> 11 Then 'Transformada em abono-pecuniário
                If Trim(wDtExt) <> "" Then
                    'data menos 30 dias
                    CR_fLicPremioInferior30Dias = 2
                Else
                    'data menor que a data inicial do período
                    CR_fLicPremioInferior30Dias = 1
                End If
            End If
        End If

L0:
        If I_rst IsNot Nothing Then
            I_rst.Close()
        End If
        I_rst = Nothing
        Exit Function

L1:
        ' An error returns 2, the same value as a real conflict, so callers cannot tell the two
        ' apart.
        CR_fLicPremioInferior30Dias = 2
        Resume L0

    End Function

    Public Function CR_fPessoaComLicPremio(ByVal pModoEdicao As Short, ByVal pCPess As Integer, ByVal pDataIniAqs As String, ByVal pDataIniUsu As String, ByVal pDataFimUsu As String) As Boolean
        'descrição: verifica se pessoa tem licença prêmio em hist_lic_premio_gozo
        'parâmetros: modo de edição, cod.pessoa, data inicial do período aquisitivo
        'p.chamada: procedimento de inclusão para saber se usufruto já foi feito no sistema antigo zentatra(CAUFEP)
        'retorno:  True/False 

        '** ANTES DE MANUTENCAO **

        Dim I_sSql As String
        Dim I_rst As ADODB.Recordset
        Dim oParam As Object
        I_sSql = ""

        On Error GoTo L1

        CR_fPessoaComLicPremio = False

        I_sSql = "SELECT hlgCodPessoa FROM HIST_LIC_PREMIO_GOZO WHERE "
        I_sSql = I_sSql & " hlgCodPessoa=" & pCPess
        I_sSql = I_sSql & " AND hlgInicPerAquisitivo = " & oLib.CR_FormatData(pDataIniAqs, mvarTipoBanco)

        I_rst = ZENTATRA.BDConexao.Execute(I_sSql, oParam, 0)

        If I_rst.EOF = False Then
            ' In mode 0 the result stays False even when a history row exists.
            If pModoEdicao <> 0 Then
                CR_fPessoaComLicPremio = True
            End If
        End If

L0:
        If I_rst IsNot Nothing Then
            I_rst.Close()
        End If
        I_rst = Nothing
        Exit Function

L1:
        ' An error returns True, the same as a match found.
        CR_fPessoaComLicPremio = True
        Resume L0

    End Function

    Public Function CR_fLimitePessoasComLPOuAfast(ByVal pCPess As Integer, ByVal pCodEmpresa As String, ByVal pNroFilial As Short, ByVal pDataIniAqs As String, ByVal pDataIniUsu As String, ByVal pDataFimUsu As String) As Boolean
        'descrição: verifica se o total de pessoas com afastamento ou licença prêmio
        'no período do usufruto atingiu o limite de 20% da filial
        'parâmetros: código da pessoa, data de inicio e data final do usufruto
        'retorno: True/False

        '** ANTES DE MANUTENCAO **


        'Todas as variáveis que utilizarem ADO estão tipadas como ADODB.campo.
        'As demais estão como campo.

        On Error GoTo L1

        Dim I_sSql As String
        Dim I_rst As ADODB.Recordset
        Dim I_TotPermitido As Short
        Dim I_TotReal As Short
        Dim oParam As Object
        I_sSql = ""

        I_sSql = "SELECT COUNT(mteCodPessoa) AS TotReg "

        I_sSql = I_sSql & " FROM MATRICULA_EXTERNA "
        I_sSql = I_sSql & " WHERE "
        I_sSql = I_sSql & " mteCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
        I_sSql = I_sSql & " AND mteNroFilial = " & pNroFilial
        I_sSql = I_sSql & " AND mteUltSituacao <> '3'"

        I_rst = ZENTATRA.BDConexao.Execute(I_sSql, oParam, 0)

        ' Prefixing "0" turns a Null count into 0 before the value becomes a Short. A count of 15
        ' gives "015", which is 15. Counts above 32767 overflow Short and go to L1.
        I_TotPermitido = 0 & I_rst.Fields("TotReg").Value

        'verifica no hist do afastamento
        I_sSql = "SELECT COUNT(hafCodPessoa) as TotReg "
        I_sSql = I_sSql & " FROM HIST_AFASTAMENTO WHERE "
        I_sSql = I_sSql & " hafCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
        I_sSql = I_sSql & " AND hafNroFilial = " & pNroFilial
        I_sSql = I_sSql & " AND hafDataInicioAfast <= " & oLib.CR_FormatData(pDataFimUsu, ZENTATRA.BDClasse)
        ' An absence with a Null return date is still open, so it overlaps any period that starts
        ' after it.
        I_sSql = I_sSql & " AND (hafDataRetorno >=" & oLib.CR_FormatData(pDataIniUsu, ZENTATRA.BDClasse)
        I_sSql = I_sSql & " OR hafDataRetorno is Null)"

        I_rst = ZENTATRA.BDConexao.Execute(I_sSql, oParam, 0)

        I_TotReal = 0 & I_rst.Fields("TotReg").Value



        'verifica no programacao da lic.premio
        I_sSql = "SELECT COUNT(plpCodPessoa) as TotReg "
        I_sSql = I_sSql & " FROM PROGRAMACAO_LIC_PREMIO WHERE "
        ' The leave-schedule count covers only pCPess, so only this person's other overlapping
        ' leave is added to the branch's absences. The current acquisition period is left out.
        I_sSql = I_sSql & " plpCodPessoa=" & pCPess
        I_sSql = I_sSql & " AND plpInicUsofruicao <= " & oLib.CR_FormatData(pDataFimUsu, mvarTipoBanco)
        I_sSql = I_sSql & " AND plpFimUsofruicao >= " & oLib.CR_FormatData(pDataIniUsu, mvarTipoBanco)
        I_sSql = I_sSql & " AND plpCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
        I_sSql = I_sSql & " AND plpNroFilial = " & pNroFilial
        I_sSql = I_sSql & " AND plpInicPerAquisitivo <> " & oLib.CR_FormatData(pDataIniAqs, mvarTipoBanco)

        I_rst = ZENTATRA.BDConexao.Execute(I_sSql, oParam, 0)

        I_TotReal = I_TotReal + I_rst.Fields("TotReg").Value


        'verifica se já estão no limite
        'SE:   1 - Máximo de Funcionários  -  x - Total
        '   100 - x * 1

        If Not (RoundUp((I_TotReal * 100) / I_TotPermitido) < 20) Then
            CR_fLimitePessoasComLPOuAfast = True
        Else
            CR_fLimitePessoasComLPOuAfast = False
        End If

L0:
        If I_rst IsNot Nothing Then
            I_rst.Close()
        End If
        I_rst = Nothing
        Exit Function

L1:
        ' Any error also reports the limit as reached.
        CR_fLimitePessoasComLPOuAfast = True
        Resume L0

    End Function

    Public Function CR_fReajCampoUsu(ByVal pCodFilial As String, ByVal pCodcargo As String, ByVal pCodTipoSAl As String, ByVal pTpPess As String, _
                             ByVal pCodSind As String, ByVal pBooReajFaixa As Boolean, ByVal pCodEmpresa As String, _
                             ByVal pValorPerc As Double, ByVal pValorAgregar As Double, ByVal pNroSeq As Single) As Boolean
        'descrição: Reajusta campo usuário das pessoas que fazem parte do global
        '(verifica primeiro se ele respeita os parâmetros do global)
        'p.chamada: coslib--->co095di.opn
        'retorno: true/false

        '** ANTES DE MANUTENCAO **


        'Todas as variáveis que utilizarem ADO estão tipadas como ADODB.campo.
        'As demais estão como campo.

        On Error GoTo L2


        Dim I_sSql As String
        Dim I_Select As String
        Dim I_From As String
        Dim I_Where As String
        Dim I_rst As ADODB.Recordset
        Dim oParam As Object
        Dim I_dVlrCalc As Double
        Dim I_Ret As Short

        I_sSql = ""
        I_Select = ""
        I_From = ""
        I_Where = ""

        I_Select = "SELECT cusCodPessoa, cusValorDbl"
        I_From = " FROM MATRICULA_EXTERNA, CAMPO_USUARIO "

        I_Where = " WHERE "
        I_Where = I_Where & " mteCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
        I_Where = I_Where & " AND mteCodPessoa = cusCodPessoa"
        I_Where = I_Where & " AND cusUsuNroSeql = " & pNroSeq
        I_Where = I_Where & " AND mteUltSituacao <> '3'"

        'verifica se tem cargo ou sed selecionado
        If Trim(pCodcargo) <> "" Or Trim(pCodSind) <> "" Then
            I_From = I_From & ", PESSOA_FIS_FUNC "
            I_Where = I_Where & " AND pffCodPessoa = cusCodPessoa"
            If Trim(pCodcargo) <> "" Then
                I_Where = I_Where & " AND pffCodCargo = '" & Replace(pCodcargo, "'", "''") & "'"
            End If
            If Trim(pCodSind) <> "" Then
                ' The syndicate list passes through CR_fListaIn, so numeric and quoted items can
                ' be mixed.
                I_Where = I_Where & " AND pffCodSindicato IN (" & CR_fListaIn(pCodSind) & ")"
            End If
        End If

        'verifica se tem tiposalario
        If Trim(pCodTipoSAl) <> "" Then
            I_From = I_From & ", PESSOA_FUNC "
            I_Where = I_Where & " AND pfuCodPessoa = cusCodPessoa"
            I_Where = I_Where & " AND pfuTipoSalario = '" & Replace(pCodTipoSAl, "'", "''") & "'"
        End If

        'verifica se tem filial selecionada
        If Trim(pCodFilial) <> "TODAS" Then
            I_Where = I_Where & " AND mteNroFilial = " & Val(pCodFilial)
        End If

        'verifica se tem tipo de pessoa
        If Trim(pTpPess) <> "TODOS" Then
            I_From = I_From & ", PESSOA_PESS "
            I_Where = I_Where & " AND pesCodPessoa = cusCodPessoa"
            I_Where = I_Where & " AND pesTipoPessoa = '" & Replace(pTpPess, "'", "''") & "'"
        End If


        I_sSql = I_Select & I_From & I_Where

        I_rst = ZENTATRA.BDConexao.Execute(I_sSql, oParam, 0)
        If I_rst.EOF = True Then
            ' No matching person returns False, the same result as an error.
            CR_fReajCampoUsu = False
        Else

            Do While Not I_rst.EOF 'vai rodando enquanto encontrar e a condição global for satisfeita

                'faz a verificacao se há a manutenção da faixa de salário
                If pBooReajFaixa = True Then
                    'achou valor, verifica se i_valor esta dentro de uma faixa salarial
                    'True - no caso de haver fx/sal cadastrada para o valor que está sendo verificado
                    'e ele estar de acordo com a faixa, respeitando-se os percentuais de salario minimo.
                    If oFAD.CR_fEnquadraValor((0 & oLib.CR_fFormataValor(I_rst.Fields("cusValorDbl").Value)), (0 & oLib.CR_fFormataValor(I_rst.Fields("cusValorDbl").Value)), 0, I_dDtVigTbFaixas, I_sCodTbFaixas, I_dVlrCalc) = False Then
                        I_Ret = oErr.CR_ExibeErros(oFAD.CR_CodErro, oFAD.CR_MsgErro, 16, oFAD.CR_OndeOcorreu, oFAD.CR_TipoErro)
                        ' Stops the whole loop. Rows updated before this point are not reverted
                        ' here, and the result stays False.
                        GoTo L1
                    End If
                Else
                    ' New value = current value * pValorPerc + pValorAgregar. For example, 1000 *
                    ' 1.05 + 50 = 1100.
                    I_dVlrCalc = (0 & oLib.CR_fFormataValor(I_rst.Fields("cusValorDbl").Value)) * pValorPerc + pValorAgregar
                End If

                I_sSql = "UPDATE CAMPO_USUARIO SET"
                ' The value is formatted with two decimals before it is written, so 1100.456
                ' becomes 1100.46.
                I_sSql = I_sSql & " cusValorDbl =" & oLib.CR_DesformatVlr(VBLibrary.VB6Methods.Format6(I_dVlrCalc, "#0.00", 0, 0))
                I_sSql = I_sSql & " WHERE cusCodPessoa=" & I_rst.Fields("cusCodPessoa").Value
                I_sSql = I_sSql & " AND cusUsuNroSeql=" & pNroSeq

                ZENTATRA.BDConexao.Execute(I_sSql, oParam, -1)
                I_rst.MoveNext()
            Loop

            CR_fReajCampoUsu = True
        End If

L1:
        If I_rst IsNot Nothing Then
            I_rst.Close()
        End If
        I_rst = Nothing
        ' Runs on every exit path, including errors, so the mouse pointer is always reset.
        VisualBasic6_Support.Screen6.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbDefault
        Exit Function

L2:
        I_Ret = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "ReajCampoUsu", 0)
        Resume L1

    End Function

    ''' <summary>
    ''' Quoted items have inner quotes doubled, numeric items stay bare, and anything else is
    ''' quoted. For example, "1, 'O'Neil', B" becomes "1,'O''Neil','B'". An empty item becomes ''.
    ''' </summary>
    Private Function CR_fListaIn(ByVal pLista As String) As String
        'monta lista de valores para clausula IN (numeros ou textos entre aspas)
        Dim I_Itens() As String = Split(pLista, ",")
        Dim I_Item As String
        For i As Integer = 0 To UBound(I_Itens)
            I_Item = Trim(I_Itens(i))
            If Len(I_Item) >= 2 AndAlso I_Item.StartsWith("'") AndAlso I_Item.EndsWith("'") Then
                I_Item = "'" & Replace(Mid(I_Item, 2, Len(I_Item) - 2), "'", "''") & "'"
            ElseIf Not IsNumeric(I_Item) Then
                I_Item = "'" & Replace(I_Item, "'", "''") & "'"
            End If
            I_Itens(i) = I_Item
        Next
        Return Join(I_Itens, ",")
    End Function

    Public Function CR_fRubFixa(ByVal pCodRub As Short) As Short
        'descrição: verifica se código da rubrica é de uma rubrica fixa
        'parâmetros: código da rubrica
        'retorno:  0-Não fixa/ 1-Fixa/ 2-erro

        '** ANTES DE MANUTENCAO **

        Dim I_sSql As String
        Dim I_rst As ADODB.Recordset
        Dim oParam As Object
        I_sSql = ""

        ' Errors do not stop this function. The steps that follow run with whatever state the
        ' failure left.
        On Error Resume Next
        I_sSql = "SELECT rubCodigoRubrica, rubComposicao "

        I_sSql = I_sSql & " FROM RUBRICA "

        I_sSql = I_sSql & " WHERE rubCodEmpresa ='" & Replace(mvarCodEmpTab, "'", "''") & "' "

        I_sSql = I_sSql & " AND rubCodigoRubrica = " & pCodRub
        'somente rub. habilitadas, caso seja fixa e desabilitada, deve ser
        'tratada como "não fixa"
        I_sSql = I_sSql & " AND (rubHabilitada=0 OR rubHabilitada is NULL)"

        I_rst = ZENTATRA.BDConexao.Execute(I_sSql, oParam, 0)
        ' Result by code: no row gives 2, rubComposicao "F" gives 0, and any other composition
        ' gives 1.
        If I_rst.EOF Then
            CR_fRubFixa = 2
        Else
            If I_rst.Fields("rubComposicao").Value <> "F" Then
                CR_fRubFixa = 1
            Else
                CR_fRubFixa = 0
            End If
        End If

        I_rst.Close()
        I_rst = Nothing
        I_sSql = ""

    End Function
    ''' <summary>
    ''' Returns 1 if the person has any LOTACAO_RESPONSAVEL row, 0 if not, and -1 on error.
    ''' </summary>
    Public Function CR_fSePessChefe(ByVal pCodPessoa As Integer) As Short
        'descricao: verifica se pessoa eh chefe
        'parametros: codpessoa
        'retorno: short

        '** ANTES DE MANUTENCAO **

        Dim I_sSql As String
        Dim I_rst As ADODB.Recordset
        Dim oParam As Object
        I_sSql = ""

        On Error GoTo L1

        Dim I_Retorno As Short
        I_Retorno = 0

        I_sSql = "SELECT ltrCodPessoa FROM LOTACAO_RESPONSAVEL "
        I_sSql = I_sSql & " WHERE ltrCodPessoa = " & pCodPessoa

        I_rst = ZENTATRA.BDConexao.Execute(I_sSql, oParam, 0)

        If Not I_rst.EOF Then
            I_Retorno = 1
        End If

        CR_fSePessChefe = I_Retorno

L0:
        If I_rst IsNot Nothing Then
            I_rst.Close()
        End If
        I_rst = Nothing
        I_sSql = ""
        Exit Function
L1:
        Dim I_ErrMsg As Short
        I_ErrMsg = oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Verifica Chefia")
        CR_fSePessChefe = -1
        Resume L0
    End Function

    ''' <summary>
    ''' Returns 1 only when pfiDeficFisico is 1, 0 otherwise, and -1 on error.
    ''' </summary>
    Public Function CR_fSePessDeficFisico(ByVal pCodPessoa As Integer) As Short
        'descricao: verifica se pessoa eh portador de deficiencia fisica
        'parametros: codpessoa
        'retorno: short

        '** ANTES DE MANUTENCAO **

        Dim I_sSql As String
        Dim I_rst As ADODB.Recordset
        Dim oParam As Object
        I_sSql = ""

        On Error GoTo L1

        Dim I_Retorno As Short
        I_Retorno = 0

        I_sSql = "SELECT pfiDeficFisico FROM PESSOA_FISICA "
        I_sSql = I_sSql & " WHERE pfiCodPessoa = " & pCodPessoa
        I_sSql = I_sSql & " AND pfiDeficFisico =1 "

        I_rst = ZENTATRA.BDConexao.Execute(I_sSql, oParam, 0)

        If Not I_rst.EOF Then
            I_Retorno = 1
        End If

        CR_fSePessDeficFisico = I_Retorno

L0:
        If I_rst IsNot Nothing Then
            I_rst.Close()
        End If
        I_rst = Nothing
        I_sSql = ""
        Exit Function
L1:
        Dim I_ErrMsg As Short
        I_ErrMsg = oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Verifica DeficFisico")
        CR_fSePessDeficFisico = -1
        Resume L0
    End Function

    ''' <summary>
    ''' Returns 1 if any absence overlaps the period, 0 if not, and -1 on error.
    ''' </summary>
    Public Function CR_fSePessTemAfast(ByVal pCodPessoa As Integer, ByVal pDataI As String, ByVal pDataF As String) As Short
        'descricao: verifica se pessoa possui algum afastamento no periodo
        'parametros: codpessoa, datainicial e datafinal
        'retorno: short

        '** ANTES DE MANUTENCAO **

        Dim I_sSql As String
        Dim I_rst As ADODB.Recordset
        Dim oParam As Object
        I_sSql = ""

        On Error GoTo L1

        Dim I_Retorno As Short
        I_Retorno = 0

        I_sSql = "SELECT * FROM HIST_AFASTAMENTO WHERE"
        I_sSql = I_sSql & " hafCodPessoa=" & pCodPessoa
        I_sSql = I_sSql & " AND hafDataInicioAfast <= " & oLib.CR_FormatData(pDataF, ZENTATRA.BDClasse)
        I_sSql = I_sSql & " AND (hafDataRetorno >=" & oLib.CR_FormatData(pDataI, ZENTATRA.BDClasse)
        I_sSql = I_sSql & " OR hafDataRetorno is Null)"
        I_sSql = I_sSql & " ORDER BY hafDataInicioAfast ASC"

        I_rst = ZENTATRA.BDConexao.Execute(I_sSql, oParam, 0)

        If Not I_rst.EOF Then
            I_Retorno = 1
        End If

        CR_fSePessTemAfast = I_Retorno

L0:
        If I_rst IsNot Nothing Then
            I_rst.Close()
        End If
        I_rst = Nothing
        I_sSql = ""
        Exit Function
L1:
        Dim I_ErrMsg As Short
        I_ErrMsg = oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Verifica Afastamento")
        CR_fSePessTemAfast = -1
        Resume L0
    End Function
    '77-inicio
    Public Function CR_f77SePessTemAfast(ByVal pCodPessoa As Integer, ByVal pDataI As String, ByVal pDataF As String, ByRef pTpAfast As String, ByRef pDenAfast As String) As Short
        'descricao: verifica se pessoa possui algum afastamento no periodo e devolve o tipo e a denominacao
        'parametros: codpessoa, datainicial e datafinal
        'retorno: short

        '** ANTES DE MANUTENCAO **

        Dim I_sSql As String
        Dim I_rst As ADODB.Recordset
        Dim oParam As Object
        I_sSql = ""

        On Error GoTo L1

        ' Outputs are cleared first so no earlier value survives a no-match or an error before the
        ' query.
        pTpAfast = ""
        pDenAfast = ""

        Dim I_Retorno As Short
        I_Retorno = 0

        I_sSql = "SELECT * FROM HIST_AFASTAMENTO, TIPO_AFASTAMENTO WHERE"
        I_sSql = I_sSql & " hafCodPessoa=" & pCodPessoa
        I_sSql = I_sSql & " AND hafDataInicioAfast <= " & oLib.CR_FormatData(pDataF, ZENTATRA.BDClasse)
        I_sSql = I_sSql & " AND (hafDataRetorno >=" & oLib.CR_FormatData(pDataI, ZENTATRA.BDClasse)
        I_sSql = I_sSql & " OR hafDataRetorno is Null)"
        I_sSql = I_sSql & " AND hafTipoAfastamento = tafTipoAfastamento"
        I_sSql = I_sSql & " ORDER BY hafDataInicioAfast ASC"

        I_rst = ZENTATRA.BDConexao.Execute(I_sSql, oParam, 0)

        If Not I_rst.EOF Then
            I_Retorno = 1
            ' The earliest-starting absence supplies the type and name. A Null in either column
            ' raises an error, and the function returns -1.
            pTpAfast = I_rst.Fields("hafTipoAfastamento").Value
            pDenAfast = I_rst.Fields("tafDenominacao").Value
        End If

        CR_f77SePessTemAfast = I_Retorno

L0:
        If I_rst IsNot Nothing Then
            I_rst.Close()
        End If
        I_rst = Nothing
        I_sSql = ""
        Exit Function
L1:
        Dim I_ErrMsg As Short
        I_ErrMsg = oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Verifica Afastamento")
        CR_f77SePessTemAfast = -1
        Resume L0
    End Function

    ''' <summary>
    ''' Returns 1 if a suspension lies within reach of the period, 0 if not, and -1 on error.
    ''' </summary>
    Public Function CR_f77VerifSuspContr(ByVal pCodPessoa As Integer, ByVal pDataI As String, ByVal pDataF As String) As Short
        'descricao: verifica se houve suspensao de contrato no periodo informado
        'parametros: codpessoa, datainicial e datafinal 
        'pchamada: empregado aposentado
        'retorno: short

        Dim I_sSql As String
        Dim I_rst As ADODB.Recordset
        Dim oParam As Object
        I_sSql = ""

        On Error GoTo L1

        I_sSql = "SELECT * FROM HIST_AFASTAMENTO, TIPO_AFASTAMENTO WHERE"
        I_sSql = I_sSql & " hafCodPessoa=" & pCodPessoa
        I_sSql = I_sSql & " AND hafDataInicioAfast <= " & oLib.CR_FormatData(pDataF, ZENTATRA.BDClasse)
        ' Unlike the other absence checks, there is no IS NULL branch, so a suspension without a
        ' return date never matches.
        I_sSql = I_sSql & " AND hafDataRetorno >=" & oLib.CR_FormatData(pDataI, ZENTATRA.BDClasse)
        I_sSql = I_sSql & " AND hafTipoAfastamento = tafTipoAfastamento"
        ' Only absence types with tafIndEstabilidade 9 count here.
        I_sSql = I_sSql & " AND tafIndEstabilidade = 9"

        I_rst = ZENTATRA.BDConexao.Execute(I_sSql, oParam, 0)

        If Not I_rst.EOF Then
            CR_f77VerifSuspContr = 1
        Else
            CR_f77VerifSuspContr = 0
        End If

L0:
        If I_rst IsNot Nothing Then
            I_rst.Close()
        End If
        I_rst = Nothing
        I_sSql = ""
        Exit Function

L1:
        Dim I_ErrMsg As Short
        I_ErrMsg = oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Verifica Suspensão de Contrato")
        CR_f77VerifSuspContr = -1
        Resume L0
    End Function
    '77-fim


End Class
