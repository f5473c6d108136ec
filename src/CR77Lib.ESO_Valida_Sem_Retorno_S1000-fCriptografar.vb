Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VBLibrary.VB6Strings
Imports VBLibrary.FileDateTime
Imports VBLibrary.VB6
Imports VBLibrary.VB6File
Imports VBLibrary.VB6FileSystem
Imports VBLibrary
Imports VBLibrary.VB6Interaction
Imports VBLibrary.VB6MSFlexGrid


Partial Module CR77Lib


    '################
    '#### Objetos: #
    '################


    '************************************************************************************************
    '**** Nome  : ESO_Valida_Sem_Retorno_S1000
    '**** Data  : @09/08/2019
    '**** Obs.  : Função de usar nas opções da equipe do e-social
    '******
    Public Function ESO_Valida_Sem_Retorno_S1000() As Boolean

        Dim pSQL As String = ""
        Dim pRs As ADODB.Recordset
        Dim pRetorno As Boolean = False

        ' Returns True only when company parameter 630 for the company's eSocial branch exists
        ' with a value other than '3' and no S-1000 employer row has yet been exported with a
        ' receipt; every other path leaves pRetorno False. The company code has its quotes doubled
        ' because it is concatenated into the SQL text.
        pSQL = pSQL & " SELECT * FROM PARAMETRO_ESOCIAL_FILIAL WHERE parFilCodEmpresa = '" & Replace(HSIS.CodEmpresa, "'", "''") & "'"
        ' Val turns the branch returned by CR_f77GetParamEmpESocial into a number, so a
        ' non-numeric branch becomes 0 rather than raising an error.
        pSQL = pSQL & " AND parFilNroFilial = " & Val(oModObj.CR_f77GetParamEmpESocial(HSIS.CodEmpresa, 1))
        pSQL = pSQL & " AND parFilNroSequencial = 630"
        pSQL = pSQL & " AND parFilconteudoparam <> '3'"
        'Parametro tem que ficar ligado



        pRs = HSIS.BDConexao.Execute(pSQL)
        ' When the parameter row is missing or holds '3', the S-1000 query is skipped and the
        ' result stays False.
        If Not pRs.EOF Then

            pSQL = ""
            pSQL = pSQL & " SELECT * FROM ESO_S1000_TAB_EMPREGADOR "
            ' The opening parenthesis groups the receipt conditions, and both branches below close
            ' it.
            pSQL = pSQL & " WHERE (EXPORTADO = 'S'"
            pSQL = pSQL & " AND NRORECIBO Is Not Null "
            ' The empty-string receipt test is added only when BDClasse is not ConstBaseOracle.
            If HSIS.BDClasse <> HConst.ConstBaseOracle Then
                pSQL = pSQL & " AND NRORECIBO <> '')"
            Else
                pSQL = pSQL & ")"
            End If

            pRs.Close()
            pRs = HSIS.BDConexao.Execute(pSQL)
            ' One exported S-1000 row with a receipt is enough to return False. Only an empty
            ' result returns True.
            If Not pRs.EOF Then

                pRetorno = False

            Else

                pRetorno = True

            End If

        End If

        ' When the application path ends in "\PRJ", no value is assigned, so the function returns
        ' its default of False whatever the queries found.
        If VB.Right(VisualBasic6_Support.App6.Path, 4) = "\PRJ" Then

            pRetorno = False
            If Not pRs Is Nothing Then pRs.Close()

        Else

            ' Closes whichever recordset is still open, which is the parameter query when its
            ' result was empty.
            If Not pRs Is Nothing Then

                pRs.Close()

            End If

            pRs = Nothing

            ESO_Valida_Sem_Retorno_S1000 = pRetorno

        End If

    End Function


    ''' <summary>
    ''' Copies every cell of a flex grid into a new Excel workbook through the clipboard, shows
    ''' Excel, then saves the workbook under the temp directory. Any error, including a missing
    ''' Excel install, shows one message and leaves the sub.
    ''' </summary>
    Public Sub GridToXcell(ByRef pNomeGrid As Object, Optional ByVal pNomeArquivo As String = "")

        Dim oExcelOBJ As Object = Nothing
        Dim oWkBkOBJ As Object = Nothing
        Dim vLinhas As Integer
        Dim vColunas As Integer
        Dim vArquivoLocal As String = ""
        Dim oGridObj As VB6MSFlexGrid

        On Error GoTo Err_KIT_PontoWeb_Relatorio_T

        oGridObj = New VB6MSFlexGrid
        ' TryCast yields Nothing when pNomeGrid is not a VB6MSFlexGrid, and the first property
        ' access in the With block then goes to the error handler.
        oGridObj = TryCast(pNomeGrid, VB6MSFlexGrid)

        oExcelOBJ = CreateObject6("Excel.Application")
        oWkBkOBJ = oExcelOBJ.Workbooks.Add
        Clipboard.Clear()
        With oGridObj
            vColunas = .Cols
            vLinhas = .Rows
            .Col = 0
            .Row = 0
            .ColSel = .Cols - 1
            .RowSel = .Rows - 1
            ' Selecting from cell 0,0 to the last row and column makes the clipboard hold the
            ' whole grid, headers included.
            Clipboard.SetText(oGridObj.DataGridView.GetClipboardContent().GetText())
        End With

        With oExcelOBJ.ActiveWorkbook.ActiveSheet

            .Range("A1", .Cells(vLinhas, vColunas)).Select()
            ' The range is formatted as text before pasting, so Excel keeps values such as
            ' leading-zero codes exactly as the grid shows them.
            .Range("A1", .Cells(vLinhas, vColunas)).NumberFormat = "@"
            .Range("A1").Select()
            .Paste()
            .Range("A1", .Cells(vLinhas, vColunas)).Columns.AutoFit()
            .Range("A1").Select()

        End With

        ' Moves the grid selection back to row 1, column 1 after the full-grid selection used for
        ' copying.
        oExcelOBJ.Visible = True
        oGridObj.RowSel = 1
        oGridObj.Col = 1


        ' Turns off Excel's background error checks so the text-formatted numbers are not flagged
        ' in the visible sheet.
        With oExcelOBJ.ErrorCheckingOptions
            .BackgroundChecking = False
            .EvaluateToError = False
            .TextDate = False
            .NumberAsText = False
            .InconsistentFormula = False
            .OmittedCells = False
            .UnlockedFormulaCells = False
            .ListDataValidation = False
            .EmptyCellReferences = False
        End With


        vArquivoLocal = ""
        vArquivoLocal = vArquivoLocal & HSIS.DiretorioTemp
        If pNomeArquivo <> "" Then
            vArquivoLocal = vArquivoLocal & pNomeArquivo & "_"
        End If
        ' The station number is padded to four digits, e.g. 7 becomes "0007", and the optional
        ' name is placed first, followed by an underscore.
        vArquivoLocal = vArquivoLocal & HSIS.CodEmpresa & "_" & VB.Right("0000" & HSIS.NroEstacao, 4) & "_"
        ' The time part takes characters 1–2, 4–5 and the last two of the time string, which
        ' assumes an hh:mm:ss form, giving names like CODE_0007_yyyymmdd_hhmmss.xlsx.
        vArquivoLocal = vArquivoLocal & Format6(Today, "yyyymmdd") & "_" & VB.Left(CStr(TimeOfDay), 2) & Mid(CStr(TimeOfDay), 4, 2) & VB.Right(CStr(TimeOfDay), 2) & ".xlsx"

        oWkBkOBJ.SaveAs(vArquivoLocal)

Fim_GridToXcell:
        Exit Sub

Err_KIT_PontoWeb_Relatorio_T:

        ' Appends the Excel error text so the user sees why the export failed.
        MsgBox6("ATENÇÃO - Não foi possível exportar para o Excel (verifique a instalação do Excel): " & Err.Description)
        Resume Fim_GridToXcell
        Resume

    End Sub



    '*********************************************************************************
    '* Função.: CR_f77VerificaCadeSocial
    '* Objetivo: Select na tabela de cadeSocial
    '* Data...: 28/12/2010
    '*---------------------------------------------------------------------------------
    '* Parametros: CPF do Empregados
    '*---------------------------------------------------------------------------------
    Public Function CR_f77VerificaCadeSocial(ByVal pCPF As String) As Boolean

        Dim pSQL As String = ""
        Dim pRs As ADODB.Recordset = Nothing
        Dim pExportado As Boolean = False

        CR_f77VerificaCadeSocial = False

        ' True when a worker with this CPF is exported and has a non-null return receipt. The
        ' CPF's quotes are doubled for the SQL text.
        pSQL = pSQL & " SELECT ESO_CAD_TRABALHADOR.cpfTrab FROM ESO_CAD_TRABALHADOR"
        pSQL = pSQL & " WHERE ESO_CAD_TRABALHADOR.cpfTrab = '" & Replace(pCPF, "'", "''") & "'"
        pSQL = pSQL & " AND ESO_CAD_TRABALHADOR.Exportado = 'S'"
        pSQL = pSQL & " AND ESO_CAD_TRABALHADOR.nrReciboRetorno Is not Null"
        ' The empty-receipt test is skipped when BDClasse is ConstBaseOracle, as in
        ' ESO_Valida_Sem_Retorno_S1000.
        If HSIS.BDClasse <> HConst.ConstBaseOracle Then
            pSQL = pSQL & " AND ESO_CAD_TRABALHADOR.nrReciboRetorno <> ''"
        End If

        ' No error handler is set, so a failing query raises the error to the caller and leaves
        ' the recordset open.
        pRs = HSIS.BDConexao.Execute(pSQL)
        If Not pRs.EOF Then

            CR_f77VerificaCadeSocial = True

        Else

            CR_f77VerificaCadeSocial = False

        End If

        pRs.Close()
        pRs = Nothing

    End Function

    '*******************************************************************************************
    ' cifragem de senha - 28/01/2009
    '***************

    Public Function fCriptografar(ByVal plString As String) As String

        Dim plCont As Integer
        Dim sChar As String

        ' Starts empty, so an empty input returns "".
        fCriptografar = ""

        ' Each character is lowercased and replaced through a fixed table. For example "Ab 1"
        ' gives "qr#g": a→q, b→r, space→#, 1→g.
        For plCont = 1 To Len6(plString)

            sChar = Mid(LCase(plString), plCont, 1)
            Select Case sChar
                Case "a"
                    fCriptografar = fCriptografar & "q"
                Case "b"
                    fCriptografar = fCriptografar & "r"
                Case "c"
                    fCriptografar = fCriptografar & "s"
                Case "d"
                    fCriptografar = fCriptografar & "t"
                Case "e"
                    fCriptografar = fCriptografar & "u"
                Case "f"
                    fCriptografar = fCriptografar & "v"
                Case "g"
                    fCriptografar = fCriptografar & "x"
                Case "h"
                    fCriptografar = fCriptografar & "y"
                Case "i"
                    fCriptografar = fCriptografar & "z"
                Case "j"
                    fCriptografar = fCriptografar & "0"
                Case "k"
                    fCriptografar = fCriptografar & "1"
                Case "l"
                    fCriptografar = fCriptografar & "2"
                Case "m"
                    fCriptografar = fCriptografar & "3"
                Case "n"
                    fCriptografar = fCriptografar & "4"
                Case "o"
                    fCriptografar = fCriptografar & "5"
                Case "p"
                    fCriptografar = fCriptografar & "6"
                Case "q"
                    fCriptografar = fCriptografar & "7"
                Case "r"
                    fCriptografar = fCriptografar & "8"
                Case "s"
                    fCriptografar = fCriptografar & "9"
                Case "t"
                    fCriptografar = fCriptografar & "@"
                Case "u"
                    fCriptografar = fCriptografar & "a"
                Case "v"
                    fCriptografar = fCriptografar & "b"
                ' There is no case for "w", so it falls to Case Else and is copied unchanged.
                Case "x"
                    fCriptografar = fCriptografar & "c"
                Case "y"
                    fCriptografar = fCriptografar & "d"
                Case "z"
                    fCriptografar = fCriptografar & "e"
                Case "0"
                    fCriptografar = fCriptografar & "f"
                Case "1"
                    fCriptografar = fCriptografar & "g"
                Case "2"
                    fCriptografar = fCriptografar & "h"
                Case "3"
                    fCriptografar = fCriptografar & "i"
                Case "4"
                    fCriptografar = fCriptografar & "j"
                Case "5"
                    fCriptografar = fCriptografar & "k"
                Case "6"
                    fCriptografar = fCriptografar & "l"
                Case "7"
                    fCriptografar = fCriptografar & "m"
                Case "8"
                    fCriptografar = fCriptografar & "n"
                Case "9"
                    fCriptografar = fCriptografar & "o"
                Case " "
                    fCriptografar = fCriptografar & "#"
                Case ":"
                    fCriptografar = fCriptografar & "?"
                Case "."
                    fCriptografar = fCriptografar & "!"
                Case "/"
                    fCriptografar = fCriptografar & "$"
                ' Uppercase letters reach here only in lowercase form, so the output never keeps
                ' the input's case.
                Case Else
                    fCriptografar = fCriptografar & Mid(LCase(plString), plCont, 1)

            End Select

        Next

        Return fCriptografar

    End Function

End Module
