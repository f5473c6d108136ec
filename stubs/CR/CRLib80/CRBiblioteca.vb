' Replacement for the framework's utility library (CRLib80): date and number literals for SQL,
' day-first date checks, month and weekday names, text helpers, and the company activation-key
' check, which refuses every key.

Imports System
Imports System.Globalization
Imports System.Text
Imports Microsoft.VisualBasic

Namespace CRLib80

    ''' <summary>
    ''' The program's global oLib. Dates given as text are read day first (dd/mm/yyyy, as the
    ''' program writes them); Date values are used as they are.
    ''' </summary>
    Public Class CRBiblioteca

        ' Database classes (HSIS.BDClasse).
        Private Const ClasseAccess As Short = 0
        Private Const ClasseOracle As Short = 1
        Private Const ClasseSQLServer As Short = 2

        Private Shared ReadOnly NomesMes As String() = {"Janeiro", "Fevereiro", "Março", "Abril", "Maio", "Junho", "Julho", "Agosto", "Setembro", "Outubro", "Novembro", "Dezembro"}
        Private Shared ReadOnly NomesDia As String() = {"Domingo", "Segunda-feira", "Terça-feira", "Quarta-feira", "Quinta-feira", "Sexta-feira", "Sábado"}

        Private Shared ReadOnly FormatosData As String() = {
            "d/M/yyyy", "d/M/yyyy H:mm", "d/M/yyyy H:mm:ss",
            "d-M-yyyy", "d-M-yyyy H:mm", "d-M-yyyy H:mm:ss",
            "d.M.yyyy", "d/M/yy", "yyyy-M-d", "yyyy-M-d H:mm:ss"}

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The date as an SQL literal for the database class, to be put straight into a
        ''' statement: PostgreSQL, SAP HANA and others 'yyyy-mm-dd'; SQL Server 'yyyymmdd';
        ''' Oracle TO_DATE('dd/mm/yyyy','DD/MM/YYYY'); Access #mm/dd/yyyy#. Only the day counts.
        ''' An empty value (Nothing, DBNull, "") gives NULL; text that is not a date raises error 13.
        ''' </summary>
        Public Function CR_FormatData(ByVal pData As Object, ByVal pClasseBD As Short) As String
            Dim data As Date
            If Not LeData(pData, data) Then Return "NULL"
            Return Literal(data.Date, pClasseBD, False)
        End Function

        ''' <summary>The same literal as CR_FormatData (used for the values of INSERT statements).</summary>
        Public Function CR_fFormatData(ByVal pData As Object, ByVal pClasseBD As Short) As String
            Return CR_FormatData(pData, pClasseBD)
        End Function

        ''' <summary>
        ''' The literal of a date typed in a field (dd/mm/yyyy), with the time pHora (h:mm[:ss])
        ''' when it is not "": 'yyyy-mm-dd hh:mm:ss' for PostgreSQL, and the class's own form for
        ''' the others. An empty date gives NULL; text that is not a date raises error 13.
        ''' </summary>
        Public Function CR_FormatDataEdit(ByVal pData As Object, ByVal pClasseBD As Short, ByVal pHora As String) As String
            Dim data As Date
            If Not LeData(pData, data) Then Return "NULL"
            data = data.Date
            Dim comHora As Boolean = False
            If pHora IsNot Nothing AndAlso pHora.Trim() <> "" Then
                Dim hora As Date
                If Not Date.TryParseExact(pHora.Trim(), New String() {"H:mm", "H:mm:ss"}, CultureInfo.InvariantCulture, DateTimeStyles.None, hora) Then
                    Err.Raise(13, "CRBiblioteca", "Hora inválida: " & pHora)
                End If
                data = data.Add(hora.TimeOfDay)
                comHora = True
            End If
            Return Literal(data, pClasseBD, comHora)
        End Function

        Private Shared Function Literal(ByVal data As Date, ByVal classe As Short, ByVal comHora As Boolean) As String
            Dim inv As CultureInfo = CultureInfo.InvariantCulture
            Select Case classe
                Case ClasseAccess
                    Return "#" & data.ToString(If(comHora, "MM/dd/yyyy HH:mm:ss", "MM/dd/yyyy"), inv) & "#"
                Case ClasseOracle
                    If comHora Then Return "TO_DATE('" & data.ToString("dd/MM/yyyy HH:mm:ss", inv) & "','DD/MM/YYYY HH24:MI:SS')"
                    Return "TO_DATE('" & data.ToString("dd/MM/yyyy", inv) & "','DD/MM/YYYY')"
                Case ClasseSQLServer
                    Return "'" & data.ToString(If(comHora, "yyyyMMdd HH:mm:ss", "yyyyMMdd"), inv) & "'"
                Case Else
                    Return "'" & data.ToString(If(comHora, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd"), inv) & "'"
            End Select
        End Function

        ' A Date, or text read day first. False for an empty value; error 13 for other text.
        Private Shared Function LeData(ByVal valor As Object, ByRef data As Date) As Boolean
            If valor Is Nothing OrElse IsDBNull(valor) Then Return False
            If TypeOf valor Is Date Then
                data = CDate(valor)
                Return True
            End If
            Dim texto As String = CStr(valor).Trim()
            If texto = "" Then Return False
            If Not TentaData(texto, data) Then Err.Raise(13, "CRBiblioteca", "Data inválida: " & texto)
            Return True
        End Function

        Private Shared Function TentaData(ByVal texto As String, ByRef data As Date) As Boolean
            Return Date.TryParseExact(texto.Trim(), FormatosData, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, data)
        End Function

        ''' <summary>
        ''' True for a Date, or for text holding a real day-first date (d/m/yyyy, optionally with
        ''' a time): "29/02/2024" is a date, "30/02/2024", "" and "ab" are not.
        ''' </summary>
        Public Function CR_fIsDate(ByVal pData As Object) As Boolean
            If pData Is Nothing OrElse IsDBNull(pData) Then Return False
            If TypeOf pData Is Date Then Return True
            Dim data As Date
            Return TentaData(CStr(pData), data)
        End Function

        ''' <summary>
        ''' The hexadecimal text as a number, read as VB reads "&amp;H" text: leading hex digits
        ''' up to the first other character, 32 bits ("000003E8" is 1000, "FFFFFFFF" is -1); "" is 0.
        ''' </summary>
        Public Function CR_fCHex2Decimal(ByVal pHexa As String) As Integer
            Dim texto As String = If(pHexa, "").Trim()
            Dim valor As ULong = 0
            For Each c As Char In texto
                Dim digito As Integer = "0123456789ABCDEF".IndexOf(Char.ToUpperInvariant(c))
                If digito < 0 Then Exit For
                valor = ((valor << 4) Or CULng(digito)) And &HFFFFFFFFUL
            Next
            Return BitConverter.ToInt32(BitConverter.GetBytes(CUInt(valor)), 0)
        End Function

        ''' <summary>The number of days of the month (1-12) in the year; another month raises error 5.</summary>
        Public Function CR_fUltimoDiaMes(ByVal pMes As Integer, ByVal pAno As Integer) As Short
            If pMes < 1 OrElse pMes > 12 OrElse pAno < 1 OrElse pAno > 9999 Then
                Err.Raise(5, "CRBiblioteca", "Mês ou ano inválido: " & pMes & "/" & pAno)
            End If
            Return CShort(DateTime.DaysInMonth(pAno, pMes))
        End Function

        ''' <summary>The Portuguese name of the month (1-12), or its first three letters; "" for another number.</summary>
        Public Function CR_fNomeDoMes(ByVal pMes As Integer, ByVal pAbreviado As Boolean) As String
            If pMes < 1 OrElse pMes > 12 Then Return ""
            Dim nome As String = NomesMes(pMes - 1)
            If pAbreviado Then Return nome.Substring(0, 3)
            Return nome
        End Function

        ''' <summary>The Portuguese name of the weekday, 1 Sunday to 7 Saturday; "Inválido" for another number.</summary>
        Public Function CR_fDiaDaSemana(ByVal pDia As Integer) As String
            If pDia < 1 OrElse pDia > 7 Then Return "Inválido"
            Return NomesDia(pDia - 1)
        End Function

        ''' <summary>The company name with its single quotes doubled, for SQL text.</summary>
        Public Function CR_fQuoteEmpNome(ByVal pNome As String) As String
            Return If(pNome, "").Replace("'", "''")
        End Function

        ''' <summary>The text with its single quotes doubled, to go between quotes in SQL.</summary>
        Public Function CR_fCheckTexto(ByVal pTexto As String) As String
            Return If(pTexto, "").Replace("'", "''")
        End Function

        ''' <summary>
        ''' A number (a value read from the database) as text with two decimals in the current
        ''' culture and no thousands separator ("1234,5" under pt-BR gives "1234,50"); NULL and ""
        ''' give "0". Text that is not a number raises error 13.
        ''' </summary>
        Public Function CR_fFormataValor(ByVal pValor As Object) As String
            If pValor Is Nothing OrElse IsDBNull(pValor) Then Return "0"
            If TypeOf pValor Is String AndAlso CStr(pValor).Trim() = "" Then Return "0"
            Return CDec(pValor).ToString("0.00", CultureInfo.CurrentCulture)
        End Function

        ''' <summary>
        ''' Number text in the current culture ("1.234,56" under pt-BR) as an SQL decimal
        ''' literal ("1234.56"); "" gives "0". Text that is not a number raises error 13.
        ''' </summary>
        Public Function CR_DesformatVlr(ByVal pValor As Object) As String
            If pValor Is Nothing OrElse IsDBNull(pValor) Then Return "0"
            Dim numero As Decimal
            If TypeOf pValor Is String Then
                Dim texto As String = CStr(pValor).Trim()
                If texto = "" Then Return "0"
                If Not Decimal.TryParse(texto, NumberStyles.Number, CultureInfo.CurrentCulture, numero) Then
                    Err.Raise(13, "CRBiblioteca", "Valor numérico inválido: " & texto)
                End If
            Else
                numero = CDec(pValor)
            End If
            Return numero.ToString(CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The value cut (not rounded) to the number of decimals: (1.239, 2) is 1.23, (-1.239, 2) is -1.23.</summary>
        Public Function CR_fTrunca(ByVal pValor As Object, ByVal pDecimais As Integer) As Double
            Dim valor As Decimal = CDec(pValor)
            Dim fator As Decimal = CDec(Math.Pow(10, Math.Max(0, pDecimais)))
            Return CDbl(Decimal.Truncate(valor * fator) / fator)
        End Function

        ''' <summary>
        ''' The text right-aligned in pTamanho characters, filled on the left with pCaracter
        ''' ("12", 4, "0" gives "0012"); longer text comes back whole.
        ''' </summary>
        Public Function CR_fAjustaDireita(ByVal pTexto As Object, ByVal pTamanho As Integer, ByVal pCaracter As String) As String
            Dim texto As String = If(pTexto Is Nothing OrElse IsDBNull(pTexto), "", CStr(pTexto))
            Dim preenche As Char = If(String.IsNullOrEmpty(pCaracter), " "c, pCaracter(0))
            Return texto.PadLeft(pTamanho, preenche)
        End Function

        ''' <summary>
        ''' The text without accents ("Ação" gives "Acao"): each letter loses its diacritic marks.
        ''' The flag (the program passes True) does not change the result.
        ''' </summary>
        Public Function CR_fEliminaAcentos(ByVal pTexto As String, Optional ByVal pFlag As Boolean = False) As String
            Dim decomposto As String = If(pTexto, "").Normalize(NormalizationForm.FormD)
            Dim resultado As New StringBuilder(decomposto.Length)
            For Each c As Char In decomposto
                If CharUnicodeInfo.GetUnicodeCategory(c) <> UnicodeCategory.NonSpacingMark Then resultado.Append(c)
            Next
            Return resultado.ToString().Normalize(NormalizationForm.FormC)
        End Function

        ''' <summary>
        ''' The company activation-key check. It stays in force, and no key generator is known
        ''' here, so it refuses every key: always False.
        ''' </summary>
        Public Function CR_f77ValidaChaveAtivacao(ByVal pTexto As String, ByVal pModulo As Integer, ByVal pChave As Object) As Boolean
            Return False
        End Function

    End Class

End Namespace
