' Replacement for the ADO library (ADODB): the Properties collection of a Connection, holding the two entries the program reads.

Namespace ADODB

    ''' <summary>
    ''' The dynamic properties of a Connection. The program reads two of them by number:
    '''   8  - f77InfoSessao drops its first three characters and matches the rest against
    '''        pg_stat_activity.datname, so it is "DB=" followed by the current database;
    '''   86 - CR_f77AbreConexao looks in it for "LANGUAGE=US_ENGLISH" (SQL Server only), so it is the
    '''        ODBC connection string, ADO's "Extended Properties".
    ''' Any other number raises ADO's error 3265.
    ''' </summary>
    Public Class Properties

        Private Const CurrentDatabase As Integer = 8
        Private Const ExtendedProperties As Integer = 86

        Private ReadOnly mConnection As Connection

        Friend Sub New(ByVal connection As Connection)
            mConnection = connection
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Integer) As [Property]
            Get
                Select Case Index
                    Case CurrentDatabase
                        Return New [Property]("DB=" & mConnection.DefaultDatabase)
                    Case ExtendedProperties
                        Return New [Property](mConnection.OdbcConnectionString())
                    Case Else
                        Throw AdoErrors.Create(AdoErrors.ErrItemNotFound, "ADODB.Properties")
                End Select
            End Get
        End Property

    End Class

    ''' <summary>
    ''' One entry of Connection.Properties.
    ''' </summary>
    Public Class [Property]

        Private ReadOnly mValue As Object

        Friend Sub New(ByVal value As Object)
            mValue = value
        End Sub

        Public ReadOnly Property Value() As Object
            Get
                Return mValue
            End Get
        End Property

    End Class

End Namespace
