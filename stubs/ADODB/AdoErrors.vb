' Replacement for the ADO library (ADODB): the errors it raises, as COM exceptions carrying ADO's error numbers.

Imports System.Data.Odbc
Imports System.Runtime.InteropServices

Namespace ADODB

    ''' <summary>
    ''' Builds the exceptions the replacement throws. They are COMExceptions whose HResult is the
    ''' one ADO gives, so that Err.Number and Err.Description read as they did with ADO: ADO's own
    ''' errors show as 3021, 3265, ... and errors of the driver or the server carry its message.
    ''' </summary>
    Friend Module AdoErrors

        ' ADO's own errors (Err.Number shows the low word).
        Friend Const ErrBofOrEof As Integer = &H800A0BCD          ' 3021
        Friend Const ErrItemNotFound As Integer = &H800A0CC1      ' 3265
        Friend Const ErrObjectClosed As Integer = &H800A0E78      ' 3704
        Friend Const ErrObjectOpen As Integer = &H800A0E79        ' 3705
        Friend Const ErrInvalidConnection As Integer = &H800A0E7D ' 3709

        ' Errors reported by the driver or the server.
        ' E_FAIL: the connection could not be opened (psqlODBC reports every failure to connect,
        ' a refused login included, as SQLSTATE 08001).
        Friend Const ErrFail As Integer = &H80004005
        ' DB_E_ERRORSINCOMMAND: the command failed.
        Friend Const ErrInCommand As Integer = &H80040E14

        ''' <summary>
        ''' An error of ADO itself, with ADO's text for it.
        ''' </summary>
        Friend Function Create(ByVal hresult As Integer, ByVal source As String) As COMException
            Dim text As String
            Select Case hresult
                Case ErrBofOrEof
                    text = "Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record."
                Case ErrItemNotFound
                    text = "Item cannot be found in the collection corresponding to the requested name or ordinal."
                Case ErrObjectClosed
                    text = "Operation is not allowed when the object is closed."
                Case ErrObjectOpen
                    text = "Operation is not allowed when the object is open."
                Case Else ' ErrInvalidConnection
                    text = "The connection cannot be used to perform this operation. It is either closed or invalid in this context."
            End Select
            Dim ex As New COMException(text, hresult)
            ex.Source = source
            Return ex
        End Function

        ''' <summary>
        ''' An error of the driver or the server. The text is the driver's message, which for a
        ''' server error holds the server's own message (for example
        ''' "ERROR: relation ""x"" does not exist").
        ''' </summary>
        Friend Function FromOdbc(ByVal odbcError As OdbcException, ByVal hresult As Integer) As COMException
            Dim text As String = ""
            Dim source As String = odbcError.Source
            For Each item As OdbcError In odbcError.Errors
                If text <> "" Then text &= vbCrLf
                text &= item.Message.TrimEnd()
                source = item.Source
            Next
            If text = "" Then text = odbcError.Message
            Dim ex As New COMException(text, hresult)
            ex.Source = source
            Return ex
        End Function

    End Module

End Namespace
