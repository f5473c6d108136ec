' Replacement for the ADO library (ADODB): the Connection object (and ConnectionClass), over System.Data.Odbc.

Imports System.Data.Odbc
Imports System.Text.RegularExpressions

Namespace ADODB

    ''' <summary>
    ''' A connection to an ODBC data source. Execute runs SQL text as given and returns all its
    ''' rows at once as a Recordset held in memory, so the connection is free for the next command
    ''' while that Recordset is still being read.
    ''' </summary>
    Public Class Connection

        ' The provider ADO reports for a connection string that names none: its ODBC provider.
        Private Const OdbcProvider As String = "MSDASQL.1"

        ' The "Provider=...;" entry of an ADO connection string; ADO reads it, ODBC must not get it.
        Private Shared ReadOnly ProviderEntry As New Regex("(?:^|(?<=;))\s*Provider\s*=\s*([^;]*);?", RegexOptions.IgnoreCase)

        Private Const LC_NUMERIC As Integer = 1

        <System.Runtime.InteropServices.DllImport("libc")>
        Private Shared Function setlocale(ByVal category As Integer, ByVal locale As String) As IntPtr
        End Function

        Private mOdbc As OdbcConnection
        Private mConnectionString As String = ""
        Private mConnectionTimeout As Integer = 15
        Private mCommandTimeout As Integer = 30
        Private mCursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer

        ''' <summary>
        ''' The connection string, as set or as given to Open.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return mConnectionString
            End Get
            Set(ByVal value As String)
                mConnectionString = If(value, "")
            End Set
        End Property

        ''' <summary>
        ''' Seconds Open waits for the server.
        ''' </summary>
        Public Property ConnectionTimeout() As Integer
            Get
                Return mConnectionTimeout
            End Get
            Set(ByVal value As Integer)
                mConnectionTimeout = value
            End Set
        End Property

        ''' <summary>
        ''' Seconds a command may run; 0 means no limit.
        ''' </summary>
        Public Property CommandTimeout() As Integer
            Get
                Return mCommandTimeout
            End Get
            Set(ByVal value As Integer)
                mCommandTimeout = value
            End Set
        End Property

        ''' <summary>
        ''' Kept for the callers; every Recordset is read into memory whatever its value.
        ''' </summary>
        Public Property CursorLocation() As CursorLocationEnum
            Get
                Return mCursorLocation
            End Get
            Set(ByVal value As CursorLocationEnum)
                mCursorLocation = value
            End Set
        End Property

        ''' <summary>
        ''' adStateOpen (1) while open, adStateClosed (0) otherwise.
        ''' </summary>
        Public ReadOnly Property State() As Integer
            Get
                If mOdbc Is Nothing Then Return ObjectStateEnum.adStateClosed
                Return ObjectStateEnum.adStateOpen
            End Get
        End Property

        ''' <summary>
        ''' The Provider entry of the connection string, or ADO's ODBC provider when it has none.
        ''' </summary>
        Public ReadOnly Property Provider() As String
            Get
                Dim found As Match = ProviderEntry.Match(mConnectionString)
                If found.Success AndAlso found.Groups(1).Value.Trim() <> "" Then Return found.Groups(1).Value.Trim()
                Return OdbcProvider
            End Get
        End Property

        ''' <summary>
        ''' The database the open connection works in ("" while closed).
        ''' </summary>
        Public ReadOnly Property DefaultDatabase() As String
            Get
                If mOdbc Is Nothing Then Return ""
                Return mOdbc.Database
            End Get
        End Property

        ''' <summary>
        ''' The two connection properties the program reads; see Properties.
        ''' </summary>
        Public ReadOnly Property Properties() As Properties
            Get
                Return New Properties(Me)
            End Get
        End Property

        ''' <summary>
        ''' Opens the connection with the given connection string, or with ConnectionString when
        ''' none is given. UserID and Password, when not empty, take the place of those in the
        ''' string. Options is accepted and has no effect.
        ''' </summary>
        Public Sub Open(Optional ByVal ConnectionString As String = "", Optional ByVal UserID As String = "", Optional ByVal Password As String = "", Optional ByVal Options As Integer = -1)
            If mOdbc IsNot Nothing Then Throw AdoErrors.Create(AdoErrors.ErrObjectOpen, "ADODB.Connection")
            If ConnectionString <> "" Then mConnectionString = ConnectionString
            ' ODBC keeps the first of two equal keywords, so the separate login goes in front.
            Dim odbcString As String = OdbcConnectionString()
            If Password <> "" Then odbcString = "PWD=" & Password & ";" & odbcString
            If UserID <> "" Then odbcString = "UID=" & UserID & ";" & odbcString

            ' The driver writes numbers as text with the C library's decimal point, which a
            ' locale such as pt_BR makes a comma; Mono reads that text as invariant, so 1,50
            ' would come back as 150. The C library keeps the point for numbers.
            If Environment.OSVersion.Platform = PlatformID.Unix Then setlocale(LC_NUMERIC, "C")
            Dim connection As New OdbcConnection(odbcString)
            connection.ConnectionTimeout = mConnectionTimeout
            Try
                connection.Open()
            Catch ex As OdbcException
                connection.Dispose()
                Throw AdoErrors.FromOdbc(ex, AdoErrors.ErrFail)
            End Try
            mOdbc = connection
        End Sub

        ''' <summary>
        ''' Closes the connection. Recordsets already returned stay readable.
        ''' </summary>
        Public Sub Close()
            If mOdbc Is Nothing Then Throw AdoErrors.Create(AdoErrors.ErrObjectClosed, "ADODB.Connection")
            mOdbc.Dispose()
            mOdbc = Nothing
        End Sub

        ''' <summary>
        ''' Runs CommandText as given (several statements joined by ";" run as one batch) and
        ''' returns the rows of its first result as a Recordset, an empty one when it returns no
        ''' rows. RecordsAffected receives the number of rows changed (-1 for a query). Options
        ''' is accepted and has no effect.
        ''' </summary>
        Public Function Execute(ByVal CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
            Dim affected As Integer
            Dim result As Recordset = Run(CommandText, Nothing, affected)
            RecordsAffected = affected
            Return result
        End Function

        ''' <summary>
        ''' The connection string handed to ODBC: the one given, less its Provider entry.
        ''' </summary>
        Friend Function OdbcConnectionString() As String
            Return ProviderEntry.Replace(mConnectionString, "").Trim(";"c, " "c)
        End Function

        ''' <summary>
        ''' Runs a statement with optional ODBC parameters and reads its result into memory.
        ''' </summary>
        Friend Function Run(ByVal commandText As String, ByVal parameters As Parameters, ByRef recordsAffected As Integer) As Recordset
            If mOdbc Is Nothing Then Throw AdoErrors.Create(AdoErrors.ErrInvalidConnection, "ADODB.Connection")
            Try
                Using command As New OdbcCommand(commandText, mOdbc)
                    command.CommandTimeout = mCommandTimeout
                    If parameters IsNot Nothing Then parameters.AddTo(command)
                    Dim result As Recordset
                    Using reader As OdbcDataReader = command.ExecuteReader()
                        result = Recordset.Read(reader)
                        reader.Close()
                        ' The driver counts the rows of a query too; ADO gives -1 for a query.
                        recordsAffected = If(result.HasColumns, -1, reader.RecordsAffected)
                    End Using
                    Return result
                End Using
            Catch ex As OdbcException
                Throw AdoErrors.FromOdbc(ex, AdoErrors.ErrInCommand)
            End Try
        End Function

    End Class

    ''' <summary>
    ''' The creatable class of the COM library (New ADODB.ConnectionClass()); it is a Connection.
    ''' </summary>
    Public Class ConnectionClass
        Inherits Connection
    End Class

End Namespace
