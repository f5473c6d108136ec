' Replacement for the framework's SQL translator (CRSql80): turns the program's portable SQL
' markers into PostgreSQL SQL.

Imports System
Imports System.Globalization
Imports System.Text
Imports Microsoft.VisualBasic

Namespace CRSql80

    ''' <summary>
    ''' Translates the program's SQL. With the second argument False (or omitted) the markers are
    ''' replaced outside the quoted text that the caller wrote itself:
    '''   %n       a number (blanks may follow the %): "%12", "%-3", "% 202401"; a decimal comma
    '''            ("%1,5", as a Double is joined under a day-first culture) becomes a point;
    '''   $[text]  a text literal: 'text', with its single quotes doubled; brackets inside must be
    '''            balanced ("$[A [B] C]" is the text "A [B] C");
    '''   @date    a day-first date d/m/yyyy (blanks may follow the @), optionally followed by a
    '''            time h:mm[:ss]: the ISO literal 'yyyy-mm-dd' or 'yyyy-mm-dd hh:mm:ss', which
    '''            PostgreSQL reads the same way whatever its DateStyle.
    ''' Text between single quotes (a doubled quote stays inside) and between double quotes is
    ''' copied unchanged, as are the "?" parameter marks.
    ''' With the second argument True the statement is taken as the database's own SQL and copied
    ''' unchanged: the program passes True only for statements that it writes without markers,
    ''' with its own quoted literals.
    ''' A malformed marker (no number after %, an unclosed $[ or quote, no valid date after @)
    ''' gives False, a message in CR_MsgErro, and in CR_SQLGerado what was translated up to it.
    ''' </summary>
    Public Class CRSql

        Private mSQLGerado As String = ""
        Private mMsgErro As String = ""

        Public Sub New()
        End Sub

        ''' <summary>The statement translated by the last CR_Traduz.</summary>
        Public ReadOnly Property CR_SQLGerado() As String
            Get
                Return mSQLGerado
            End Get
        End Property

        ''' <summary>Why the last CR_Traduz failed; "" after a success.</summary>
        Public ReadOnly Property CR_MsgErro() As String
            Get
                Return mMsgErro
            End Get
        End Property

        ''' <summary>Translates pSQL (see the class); True when the whole statement was translated.</summary>
        Public Function CR_Traduz(ByVal pSQL As String, Optional ByVal pSQLNativo As Boolean = False) As Boolean
            mMsgErro = ""
            Dim sql As String = If(pSQL, "")
            If pSQLNativo Then
                mSQLGerado = sql
                Return True
            End If

            Dim saida As New StringBuilder(sql.Length + 16)
            Dim i As Integer = 0
            Dim erro As String = Nothing
            While i < sql.Length AndAlso erro Is Nothing
                Dim c As Char = sql(i)
                Select Case c
                    Case "'"c, """"c
                        erro = CopiaCitacao(sql, i, saida)
                    Case "%"c
                        erro = TraduzNumero(sql, i, saida)
                    Case "@"c
                        erro = TraduzData(sql, i, saida)
                    Case "$"c
                        If i + 1 < sql.Length AndAlso sql(i + 1) = "["c Then
                            erro = TraduzTexto(sql, i, saida)
                        Else
                            saida.Append(c)
                            i += 1
                        End If
                    Case Else
                        saida.Append(c)
                        i += 1
                End Select
            End While

            mSQLGerado = saida.ToString()
            If erro IsNot Nothing Then
                mMsgErro = erro
                Return False
            End If
            Return True
        End Function

        ' Text quoted by the caller, copied as it is up to its closing quote (a doubled quote
        ' does not close it).
        Private Shared Function CopiaCitacao(ByVal sql As String, ByRef i As Integer, ByVal saida As StringBuilder) As String
            Dim aspa As Char = sql(i)
            Dim inicio As Integer = i
            Dim j As Integer = i + 1
            While j < sql.Length
                If sql(j) = aspa Then
                    If j + 1 < sql.Length AndAlso sql(j + 1) = aspa Then
                        j += 2
                        Continue While
                    End If
                    saida.Append(sql, inicio, j - inicio + 1)
                    i = j + 1
                    Return Nothing
                End If
                j += 1
            End While
            Return "Texto entre aspas sem fechamento na posição " & (inicio + 1) & ": " & Trecho(sql, inicio)
        End Function

        ' %n: an optional sign, digits, an optional decimal part (point or comma) and exponent.
        Private Shared Function TraduzNumero(ByVal sql As String, ByRef i As Integer, ByVal saida As StringBuilder) As String
            Dim inicio As Integer = i
            Dim j As Integer = PulaBrancos(sql, i + 1)
            Dim numero As New StringBuilder()
            If j < sql.Length AndAlso (sql(j) = "-"c OrElse sql(j) = "+"c) Then
                If sql(j) = "-"c Then numero.Append("-"c)
                j += 1
            End If
            Dim digitos As Integer = LeDigitos(sql, j, numero)
            If digitos = 0 Then
                Return "Marcador % sem número na posição " & (inicio + 1) & ": " & Trecho(sql, inicio)
            End If
            If j + 1 < sql.Length AndAlso (sql(j) = "."c OrElse sql(j) = ","c) AndAlso Char.IsDigit(sql(j + 1)) Then
                numero.Append("."c)
                j += 1
                LeDigitos(sql, j, numero)
            End If
            If j + 1 < sql.Length AndAlso (sql(j) = "E"c OrElse sql(j) = "e"c) Then
                Dim k As Integer = j + 1
                Dim expoente As New StringBuilder("E")
                If k < sql.Length AndAlso (sql(k) = "-"c OrElse sql(k) = "+"c) Then
                    expoente.Append(sql(k))
                    k += 1
                End If
                If LeDigitos(sql, k, expoente) > 0 Then
                    numero.Append(expoente.ToString())
                    j = k
                End If
            End If
            saida.Append(numero.ToString())
            i = j
            Return Nothing
        End Function

        ' $[text]: the text up to the bracket that balances the opening one.
        Private Shared Function TraduzTexto(ByVal sql As String, ByRef i As Integer, ByVal saida As StringBuilder) As String
            Dim inicio As Integer = i
            Dim j As Integer = i + 2
            Dim nivel As Integer = 0
            While j < sql.Length
                If sql(j) = "["c Then
                    nivel += 1
                ElseIf sql(j) = "]"c Then
                    If nivel = 0 Then Exit While
                    nivel -= 1
                End If
                j += 1
            End While
            If j >= sql.Length Then
                Return "Marcador $[ sem o ] de fechamento na posição " & (inicio + 1) & ": " & Trecho(sql, inicio)
            End If
            Dim texto As String = sql.Substring(inicio + 2, j - inicio - 2)
            saida.Append("'"c).Append(texto.Replace("'", "''")).Append("'"c)
            i = j + 1
            Return Nothing
        End Function

        ' @date: d/m/yyyy, optionally followed by a blank and h:mm[:ss].
        Private Shared Function TraduzData(ByVal sql As String, ByRef i As Integer, ByVal saida As StringBuilder) As String
            Dim inicio As Integer = i
            Dim j As Integer = PulaBrancos(sql, i + 1)
            Dim dia, mes, ano As Integer
            Dim tamanhoAno As Integer
            If Not LeParte(sql, j, 2, dia) OrElse Not Separador(sql, j, "/"c) OrElse
               Not LeParte(sql, j, 2, mes) OrElse Not Separador(sql, j, "/"c) Then
                Return "Marcador @ sem data dd/mm/aaaa na posição " & (inicio + 1) & ": " & Trecho(sql, inicio)
            End If
            Dim antesAno As Integer = j
            If Not LeParte(sql, j, 4, ano) Then
                Return "Marcador @ sem data dd/mm/aaaa na posição " & (inicio + 1) & ": " & Trecho(sql, inicio)
            End If
            tamanhoAno = j - antesAno
            If tamanhoAno = 4 AndAlso j < sql.Length AndAlso Char.IsDigit(sql(j)) Then tamanhoAno = 5
            If tamanhoAno <> 4 Then
                Return "Marcador @ sem ano de 4 dígitos na posição " & (inicio + 1) & ": " & Trecho(sql, inicio)
            End If
            If ano < 1 OrElse mes < 1 OrElse mes > 12 OrElse dia < 1 OrElse dia > DateTime.DaysInMonth(ano, mes) Then
                Return "Marcador @ com data inexistente na posição " & (inicio + 1) & ": " & Trecho(sql, inicio)
            End If

            Dim literal As String = ano.ToString("0000", CultureInfo.InvariantCulture) & "-" & mes.ToString("00", CultureInfo.InvariantCulture) & "-" & dia.ToString("00", CultureInfo.InvariantCulture)

            ' An optional time: a blank, then h:mm or h:mm:ss.
            If j + 1 < sql.Length AndAlso sql(j) = " "c AndAlso Char.IsDigit(sql(j + 1)) Then
                Dim k As Integer = j + 1
                Dim hora, minuto, segundo As Integer
                If LeParte(sql, k, 2, hora) AndAlso Separador(sql, k, ":"c) AndAlso LeParte(sql, k, 2, minuto) Then
                    Dim fim As Integer = k
                    If Separador(sql, k, ":"c) Then
                        If LeParte(sql, k, 2, segundo) Then fim = k Else segundo = 0
                    End If
                    If hora > 23 OrElse minuto > 59 OrElse segundo > 59 Then
                        Return "Marcador @ com hora inexistente na posição " & (inicio + 1) & ": " & Trecho(sql, inicio)
                    End If
                    literal &= " " & hora.ToString("00", CultureInfo.InvariantCulture) & ":" & minuto.ToString("00", CultureInfo.InvariantCulture) & ":" & segundo.ToString("00", CultureInfo.InvariantCulture)
                    j = fim
                End If
            End If

            saida.Append("'"c).Append(literal).Append("'"c)
            i = j
            Return Nothing
        End Function

        Private Shared Function PulaBrancos(ByVal sql As String, ByVal j As Integer) As Integer
            While j < sql.Length AndAlso (sql(j) = " "c OrElse sql(j) = ControlChars.Tab)
                j += 1
            End While
            Return j
        End Function

        Private Shared Function LeDigitos(ByVal sql As String, ByRef j As Integer, ByVal destino As StringBuilder) As Integer
            Dim n As Integer = 0
            While j < sql.Length AndAlso sql(j) >= "0"c AndAlso sql(j) <= "9"c
                destino.Append(sql(j))
                j += 1
                n += 1
            End While
            Return n
        End Function

        ' 1 to maxDigitos digits as a number.
        Private Shared Function LeParte(ByVal sql As String, ByRef j As Integer, ByVal maxDigitos As Integer, ByRef valor As Integer) As Boolean
            Dim n As Integer = 0
            valor = 0
            While j < sql.Length AndAlso n < maxDigitos AndAlso sql(j) >= "0"c AndAlso sql(j) <= "9"c
                valor = valor * 10 + AscW(sql(j)) - AscW("0"c)
                j += 1
                n += 1
            End While
            Return n > 0
        End Function

        Private Shared Function Separador(ByVal sql As String, ByRef j As Integer, ByVal c As Char) As Boolean
            If j < sql.Length AndAlso sql(j) = c Then
                j += 1
                Return True
            End If
            Return False
        End Function

        Private Shared Function Trecho(ByVal sql As String, ByVal inicio As Integer) As String
            Return sql.Substring(inicio, Math.Min(30, sql.Length - inicio))
        End Function

    End Class

End Namespace
