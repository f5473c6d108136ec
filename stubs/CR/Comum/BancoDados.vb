' Shared helpers of the framework stand-ins (internal): opening an ADODB connection for a database
' class, the session settings each class needs, and statements run with "?" parameters.

Imports System
Imports Microsoft.VisualBasic

Namespace CRComum

    ''' <summary>
    ''' Database access shared by the library classes that read or write tables. Values always
    ''' travel as ADODB parameters, never inside the SQL text.
    ''' </summary>
    Friend Module BancoDados

        ' Database classes as the program numbers them (HSIS.BDClasse, CRRegConexao.TipoBD).
        Friend Const ClasseAccess As Short = 0
        Friend Const ClasseOracle As Short = 1
        Friend Const ClasseSQLServer As Short = 2
        Friend Const ClassePostgreSQL As Short = 3
        Friend Const ClasseSAPHana As Short = 4

        ''' <summary>
        ''' Opens a new connection with the given ADO connection string (300 s to connect, client
        ''' cursor), then sets the session up for day-first dates as the program's own
        ''' connection does. A failure to open is raised as ADODB raises it.
        ''' </summary>
        Friend Function AbreConexao(ByVal cnxString As String, ByVal classe As Short) As ADODB.Connection
            If cnxString Is Nothing OrElse cnxString.Trim() = "" Then
                Err.Raise(3709, "CRFramework", "Nenhuma cadeia de conexão foi informada para abrir a base de dados.")
            End If
            Dim cnx As New ADODB.Connection
            cnx.ConnectionTimeout = 300
            cnx.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            cnx.Open(cnxString)
            AjustaSessao(cnx, classe)
            Return cnx
        End Function

        ''' <summary>
        ''' Day-first date text for the session: Oracle gets NLS_DATE_FORMAT DD/MM/YYYY and
        ''' PostgreSQL DateStyle European, as the program does after opening its connection.
        ''' </summary>
        Friend Sub AjustaSessao(ByVal cnx As ADODB.Connection, ByVal classe As Short)
            Select Case classe
                Case ClasseOracle
                    cnx.Execute("ALTER SESSION SET NLS_DATE_FORMAT='DD/MM/YYYY'")
                Case ClassePostgreSQL
                    cnx.Execute("SET DateStyle='European'")
            End Select
        End Sub

        ''' <summary>True for a connection object that is open.</summary>
        Friend Function EstaAberta(ByVal cnx As ADODB.Connection) As Boolean
            Return cnx IsNot Nothing AndAlso cnx.State = ADODB.ObjectStateEnum.adStateOpen
        End Function

        ''' <summary>
        ''' Runs sql on cnx with one parameter per "?" mark, in order, and returns its rows.
        ''' Strings go as varchar, Short as smallint, Integer as integer, Date as a timestamp,
        ''' Nothing as NULL.
        ''' </summary>
        Friend Function Executa(ByVal cnx As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As Object) As ADODB.Recordset
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = cnx
            cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
            cmd.CommandText = sql
            Dim n As Integer = 0
            For Each valor As Object In valores
                n += 1
                cmd.Parameters.Append(NovoParametro(cmd, "p" & n, valor))
            Next
            Return cmd.Execute()
        End Function

        Private Function NovoParametro(ByVal cmd As ADODB.Command, ByVal nome As String, ByVal valor As Object) As ADODB.Parameter
            If TypeOf valor Is Short Then
                Return cmd.CreateParameter(nome, ADODB.DataTypeEnum.adSmallInt, ADODB.ParameterDirectionEnum.adParamInput, 2, valor)
            ElseIf TypeOf valor Is Integer Then
                Return cmd.CreateParameter(nome, ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 4, valor)
            ElseIf TypeOf valor Is Date Then
                Return cmd.CreateParameter(nome, ADODB.DataTypeEnum.adDBTimeStamp, ADODB.ParameterDirectionEnum.adParamInput, 0, valor)
            ElseIf valor Is Nothing Then
                Return cmd.CreateParameter(nome, ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 1, Nothing)
            Else
                Dim texto As String = CStr(valor)
                Return cmd.CreateParameter(nome, ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), texto)
            End If
        End Function

        ''' <summary>The text of a column value: "" for NULL.</summary>
        Friend Function Texto(ByVal valor As Object) As String
            If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
            Return CStr(valor)
        End Function

    End Module

End Namespace
