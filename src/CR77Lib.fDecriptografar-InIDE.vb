Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VBLibrary.VB6Methods
Imports VBLibrary.VB6VariantMethods
Imports Microsoft.Win32
Imports ADODB.CommandTypeEnum
Imports ADODB.LockTypeEnum
Imports ADODB.ConnectionStateEnum
Imports ADODB.CursorTypeEnum
Imports ADODB.CursorLocationEnum
Imports ADODB.DataTypeEnum
Imports System.Data
Imports System.Data.Common
Imports System.Object

Partial Module CR77Lib

    ''' <summary>
    ''' Decodes text with a fixed one-character-at-a-time substitution table.
    ''' fBuscaChaveClienteNaMitadex uses it to read the empChave column before checking a flag
    ''' character inside the decoded value.
    ''' </summary>
    Public Function fDecriptografar(ByVal plString As String) As String

        Dim lsRetorno As String
        Dim liLoop As Integer

        ' The result is built by appending exactly one character per input character, so the
        ' output always has the same length as the input.
        lsRetorno = ""
        ' The loop runs from position 1 up to whatever Len6 reports, taking one character per pass
        ' through Mid.
        For liLoop = 1 To Len6(plString)
            ' The input is lowercased before each lookup, so "Q" and "q" both decode to "a".
            ' Example: "qr#7" gives "a", "b", " ", "q", which is "ab q".
            Select Case Mid(LCase(plString), liLoop, 1)
                Case "q"
                    lsRetorno = lsRetorno & "a"
                Case "r"
                    lsRetorno = lsRetorno & "b"
                Case "s"
                    lsRetorno = lsRetorno & "c"
                Case "t"
                    lsRetorno = lsRetorno & "d"
                Case "u"
                    lsRetorno = lsRetorno & "e"
                Case "v"
                    lsRetorno = lsRetorno & "f"
                Case "x"
                    lsRetorno = lsRetorno & "g"
                Case "y"
                    lsRetorno = lsRetorno & "h"
                Case "z"
                    lsRetorno = lsRetorno & "i"
                Case "0"
                    lsRetorno = lsRetorno & "j"
                Case "1"
                    lsRetorno = lsRetorno & "k"
                Case "2"
                    lsRetorno = lsRetorno & "l"
                Case "3"
                    lsRetorno = lsRetorno & "m"
                Case "4"
                    lsRetorno = lsRetorno & "n"
                Case "5"
                    lsRetorno = lsRetorno & "o"
                Case "6"
                    lsRetorno = lsRetorno & "p"
                Case "7"
                    lsRetorno = lsRetorno & "q"
                Case "8"
                    lsRetorno = lsRetorno & "r"
                Case "9"
                    lsRetorno = lsRetorno & "s"
                Case "@"
                    lsRetorno = lsRetorno & "t"
                Case "a"
                    lsRetorno = lsRetorno & "u"
                Case "b"
                    lsRetorno = lsRetorno & "v"
                Case "c"
                    lsRetorno = lsRetorno & "x"
                Case "d"
                    lsRetorno = lsRetorno & "y"
                Case "e"
                    lsRetorno = lsRetorno & "z"
                Case "f"
                    lsRetorno = lsRetorno & "0"
                Case "g"
                    lsRetorno = lsRetorno & "1"
                Case "h"
                    lsRetorno = lsRetorno & "2"
                Case "i"
                    lsRetorno = lsRetorno & "3"
                Case "j"
                    lsRetorno = lsRetorno & "4"
                Case "k"
                    lsRetorno = lsRetorno & "5"
                Case "l"
                    lsRetorno = lsRetorno & "6"
                Case "m"
                    lsRetorno = lsRetorno & "7"
                Case "n"
                    lsRetorno = lsRetorno & "8"
                Case "o"
                    lsRetorno = lsRetorno & "9"
                Case "#"
                    lsRetorno = lsRetorno & " "
                Case "$"
                    lsRetorno = lsRetorno & "/"
                Case "?"
                    lsRetorno = lsRetorno & ":"
                Case "!"
                    lsRetorno = lsRetorno & "."
                ' Any character the table does not list passes through unchanged but lowercased.
                ' Because of this, "p" stays "p" and "6" also becomes "p", so two different inputs
                ' can give the same output.
                Case Else
                    lsRetorno = lsRetorno & Mid(LCase(plString), liLoop, 1)
            End Select
        Next liLoop

        fDecriptografar = lsRetorno

    End Function

    ''' <summary>
    ''' Returns either the whole NrInEmpresa string or only its first eight characters, depending on
    ''' the two numeric codes.
    ''' </summary>
    Public Function ESO_NrInsc_NatJur(ByVal tpInscricao As Short, ByVal natJur As Short, ByVal NrInEmpresa As String) As String

        ' When tpInscricao is anything other than 1, the number is returned untouched, whatever
        ' natJur holds.
        If tpInscricao = 1 Then
            Select Case natJur
                ' Only these natJur codes keep the full number when tpInscricao is 1.
                Case 1015, 1040, 1074, 1104, 1139, 1163, 1198, 1252, 1287, 1317, 1341
                    ESO_NrInsc_NatJur = NrInEmpresa
                Case Else
                    ' Example: "12345678000190" becomes "12345678". A value shorter than eight
                    ' characters is returned whole, because Left does not pad.
                    ESO_NrInsc_NatJur = Left(NrInEmpresa, 8)
            End Select
        Else
            ESO_NrInsc_NatJur = NrInEmpresa
        End If

    End Function


    ''' <summary>
    ''' The function never assigns its own return value, so callers receive Nothing. Its work is
    ''' done through side effects: it can update EMPRESA.empChave, it can end the application, and
    ''' it finishes by calling fVerificaChaveCripto.
    ''' </summary>
    Public Function fBuscaChaveClienteNaMitadex() As Object
        Dim lconnInternet As CR_URLCheck.NS_CR_URLCheck.CR_URLCheck
10005:  Dim lconn As New ADODB.Connection
10010:  Dim lcmd As New ADODB.Command
10015:  Dim lrst As New ADODB.Recordset
10020:  Dim liResp As Integer
10025:  Dim lrstEmp As ADODB.Recordset
        Dim lSQL As String
10035:  Dim lStrConn As String
10045:  Dim lsCasa As String
10050:  Dim liLoop As Integer
        Dim liLen As Integer
        Dim bOk As Boolean
        Dim lsIp As String
        Dim lsPort As String
        Dim lsPass As String
        Dim lsNroLicenca As String
        Dim lRazaoSocial As String
        Dim lsChave As String
        Dim lcmdUpd As ADODB.Command

        lconnInternet = New CR_URLCheck.NS_CR_URLCheck.CR_URLCheck
10065:  On Error GoTo Trata_Erro

        ' VersaoAtualModulos runs before the IDE check, so it runs even in a debugging session.
        VersaoAtualModulos()

        ' Under the IDE or a debugger the function returns at this point, which also skips
        ' fVerificaChaveCripto.
        If InIDE() = True Then
            Exit Function

        End If

        ' The remote check goes ahead only if the first three characters of gVersaoLicenca read as
        ' 777 or more and its last four characters read as 34 or more. Otherwise control goes
        ' straight to Bypassa.
        If Val(Left(gVersaoLicenca, 3)) >= 777 Then
            If Val(Right(gVersaoLicenca, 4)) >= 34 Then
                ' A missing empChave column stops the application after a message, because every
                ' later step reads or writes that column.
                If oModObj.CR_fGetExisteTabela("EMPRESA", "empChave") = False Then
                    MsgBox6("Por favor, execute o serviço de atualização número 807!", vbCritical, "Crítica")
                    Call ApplicationExit6()
                    End
                End If
            Else
                GoTo Bypassa
            End If
        Else
            GoTo Bypassa
        End If

        ' Global parameter 84 limits the remote check to one station. When the parameter is empty,
        ' any station runs the check; otherwise the value must equal the station number, a hyphen
        ' and the station name.
        If oModObj.CR_fGetParamGlobal(84) <> "" And oModObj.CR_fGetParamGlobal(84) <> CR77LibLogin.HSIS.NroEstacao & "-" & CR77LibLogin.HSIS.NomeEstacao Then
            GoTo Bypassa
        End If

        lSQL = ""
        lSQL = lSQL & "SELECT * FROM EMPRESA "

        lrstEmp = CR77LibLogin.HSIS.BDConexao.Execute(lSQL)

        If lrstEmp.EOF = False Then
            ' A day difference of zero or less means today is on or before the fixed date, and in
            ' that case the first server settings are used. Any later day uses the second
            ' settings.
            If DateDiff6("d", CDate6(Format6("02/02/2020", "dd/mm/yyyy", 0, 0)), (Today), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) <= 0 Then
                lsIp = "203.0.113.10"
                lsPort = "49201"
                lsPass = "<LICENSE_DB_PASSWORD_1>"
            Else
                lsIp = "203.0.113.11"
                lsPort = "49201"
                lsPass = "<LICENSE_DB_PASSWORD_2>"
            End If

10195:      lStrConn = ""
            ' The connection string is built once and reused for each EMPRESA row. The server is
            ' given as address, comma, port, as the SQL Server ODBC driver expects.
            lStrConn = lStrConn & "PROVIDER = MSDASQL;" & _
                                  "driver={SQL Server};" & _
                                  "database=CRLIC-PRD;" & _
                                  "server=" & lsIp & "," & lsPort & ";" & _
                                  "uid=svcreader;" & _
                                  "pwd=" & lsPass & ";"

10200:      Do While lrstEmp.EOF = False

                lsCasa = ""
                lsCasa = "" & lrstEmp.Fields("empChave").Value
                ' A null empChave becomes an empty string through the concatenation, so
                ' fDecriptografar always receives a string.
                lsCasa = fDecriptografar(lsCasa)

                ' The first three decoded characters, read as a number n, select the flag
                ' character at position n + 46. Example: "005…" takes Mid(s, 4, 47), which covers
                ' positions 4 to 50, and Right then gives position 50. When the flag is "1", the
                ' row is skipped with no remote lookup.
                If Right(Mid(lsCasa, 4, (Val(Left(lsCasa, 3)) + 42)), 1) = "1" Then
                Else
                    bOk = False
                    ' The loop runs exactly once. bOk ends up True only when the host check fails,
                    ' and that shows a message and leaves the Do loop, so no further rows are
                    ' processed.
                    For liLoop = 1 To 1
10235:                  If lconnInternet.ICR_URLCheck_ConnectionToHost(lsIp) = False Then
10240:                      bOk = True
                        Else
                            bOk = False
                            Exit For
                        End If
                    Next liLoop

                    If bOk = True Then
                        MsgBox6("Não foi Possível Estabelecer a Conexão com o Serviço de Licenças (HOST SERVER), Contate o Suporte Mitadex!", vbCritical, Nothing)
                        Exit Do
                    Else
                        ' liLen is the length of the company name after trimming and removing
                        ' apostrophes and accents. This length becomes the SUBSTRING width, so the
                        ' remote name is matched on its prefix. Example: "ACME LTDA" gives 9, so
                        ' SUBSTRING(…, 1, 9).
                        liLen = Len6(oLib.CR_fEliminaAcentos(Trim(Replace(lrstEmp.Fields("empRazaoSocial").Value, "'", "")) & "", True))

                    End If

                    lsNroLicenca = Trim(lrstEmp.Fields("empNroLicenca").Value)
                    lRazaoSocial = oLib.CR_fEliminaAcentos(Trim(Replace(lrstEmp.Fields("empRazaoSocial").Value, "'", "")), True)

                    lSQL = ""
                    lSQL = lSQL & "SELECT "
                    lSQL = lSQL & " TOP 1 "
                    lSQL = lSQL & "SIS_LIC_CONT.*, SIS_LIC_CONT_CHAVE.slcDataGeracao, SIS_LIC_CONT_CHAVE.slcHoraGeracao, "
                    lSQL = lSQL & "SIS_LIC_CONT_CHAVE.slcChave " &
                                  "FROM SIS_LIC_CONT SIS_LIC_CONT " &
                                  "LEFT JOIN SIS_LIC_CONT_CHAVE SIS_LIC_CONT_CHAVE ON SIS_LIC_CONT.slcCNPJ = SIS_LIC_CONT_CHAVE.slcCNPJ "

                    lSQL = lSQL & "WHERE SIS_LIC_CONT.slcNroLicenca = ? "
                    ' liLen is placed into the SQL text directly, while the two values go in as ?
                    ' parameters. These parameters bind by position, so the license parameter must
                    ' be appended before the name parameter.
                    lSQL = lSQL & "AND SUBSTRING(SIS_LIC_CONT.slcRazaoSocial, 1, " & liLen & ") = ? "
                    ' The sorting together with TOP 1 keeps the most recently generated key, using
                    ' date first and then time.
                    lSQL = lSQL & "ORDER BY SIS_LIC_CONT_CHAVE.slcDataGeracao DESC, SIS_LIC_CONT_CHAVE.slcHoraGeracao DESC "

                    ' A new connection and command are created for each row and closed at the end
                    ' of that row's block.
                    lconn = New ADODB.Connection
                    lcmd = New ADODB.Command

                    lconn.ConnectionString = lStrConn
                    lconn.Open()

                    With lcmd
                        .let_ActiveConnection(lconn)
                        .CommandText = lSQL
                        .CommandType = adCmdText
                        ' Each varchar parameter is sized one character larger than its value.
                        .Parameters.Append(.CreateParameter("slcNroLicenca", adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Len(lsNroLicenca) + 1, lsNroLicenca))
                        .Parameters.Append(.CreateParameter("slcRazaoSocial", adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Len(lRazaoSocial) + 1, lRazaoSocial))
                    End With

                    ' The same lrst object is reopened for every row. That only works because it
                    ' is closed again before the next MoveNext.
                    With lrst
                        .CursorType = adOpenStatic
                        .CursorLocation = adUseClient
                        .LockType = adLockOptimistic
                        .Open(lcmd)
                    End With

                    ' When no remote row matches, the application ends after a message, even if
                    ' other EMPRESA rows are still pending.
                    If lrst.EOF = True Then
                        MsgBox6("Não foi possível buscar a chave remota para a licença " & lrstEmp.Fields("empNroLicenca").Value & " - " & lrstEmp.Fields("empRazaoSocial").Value & ", Contate o Suporte Mitadex!", vbInformation, Nothing)
                        Call ApplicationExit6()
                        End
                    End If

                    If lrst.EOF = False Then
                        If oModObj.CR_fGetExisteTabela("EMPRESA", "empChave") = True Then
                            ' The local key is replaced only when it differs from the remote key
                            ' once both are trimmed. The update is keyed on the license number
                            ' returned by the remote row, not on the local one.
                            If Trim("" & lrstEmp.Fields("empChave").Value) <> Trim("" & lrst.Fields("slcChave").Value) Then

                                lsChave = Trim("" & lrst.Fields("slcChave").Value)
                                lsNroLicenca = Trim(lrst.Fields("slcNroLicenca").Value)

                                lSQL = ""
                                lSQL = lSQL & "UPDATE EMPRESA "

                                lSQL = lSQL & " SET empChave = ?"
                                lSQL = lSQL & " WHERE empNroLicenca = ?"

                                lcmdUpd = New ADODB.Command
                                With lcmdUpd
                                    ' The update runs on the application's own database
                                    ' connection, not on the remote licensing connection.
                                    .let_ActiveConnection(CR77LibLogin.HSIS.BDConexao)
                                    .CommandText = lSQL
                                    .CommandType = adCmdText
                                    .Parameters.Append(.CreateParameter("empChave", adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Len(lsChave) + 1, lsChave))
                                    .Parameters.Append(.CreateParameter("empNroLicenca", adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Len(lsNroLicenca) + 1, lsNroLicenca))
                                    .Execute()
                                End With
                                lcmdUpd = Nothing

                            End If

                        End If
                    End If

                    ' Closing here releases both the recordset and the remote connection before
                    ' the next row opens new ones.
                    lrst.Close()
                    lconn.Close()
                    lconn = Nothing
                    lcmd = Nothing
10510:
                End If

10515:          lrstEmp.MoveNext()
            Loop

        End If

' Every path ends here: a normal finish, the version or station skip, the host failure and the
' error handler. The only exceptions are the IDE exit and the calls that end the application.
Bypassa:
        fVerificaChaveCripto()

        lconn = Nothing
        lcmd = Nothing
        lrst = Nothing

        Exit Function
Trata_Erro:
        ' For this error number, only a connection message is shown. Any other error is reported
        ' together with the Erl label and the most recent SQL text, which may be either the remote
        ' query or the local UPDATE.
        If Err.Number = -2147467259 Then
            MsgBox6("Não foi Possível Estabelecer a Conexão com o Serviço de Licenças, Contate o Suporte Mitadex!", vbCritical, Nothing)
            ' The remote connection is closed only if it exists and is still open, so the handler
            ' can run after a failure at any step.
            If Not lconn Is Nothing AndAlso lconn.State <> adStateClosed Then lconn.Close()
            GoTo Bypassa
        Else
            liResp = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Verifica Chave Mitadex Lin.: " & Erl() & " SQL:" & lSQL, 0)
            If Not lconn Is Nothing AndAlso lconn.State <> adStateClosed Then lconn.Close()
            GoTo Bypassa
        End If

    End Function

    ''' <summary>
    ''' Reports True when the program runs from a path containing "RunTime\Bin", a case-sensitive
    ''' match, or when a debugger is attached.
    ''' </summary>
    Public Function InIDE() As Boolean
        Dim IsInIDE As Boolean

        IsInIDE = True
        Try
            If Application.ExecutablePath.IndexOf("RunTime\Bin") > -1 Then
                InIDE = True
            Else
                InIDE = Debugger.IsAttached
            End If
        Catch ex As Exception
            ' Any exception while reading the path or the debugger state makes the function return
            ' False.
            IsInIDE = False ' Error assumes not in IDE
            InIDE = IsInIDE
        End Try

    End Function


End Module
