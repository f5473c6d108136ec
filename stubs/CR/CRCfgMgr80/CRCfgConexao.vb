' Replacement for the framework's connection configuration (CRCfgMgr80): the default user and the
' report data source of a version, from the "[Conexao versao]" section of the settings file.

Namespace CRCfgMgr80

    ''' <summary>
    ''' Connection settings of one version. A new one (the program's global oCfgCnx before it is
    ''' loaded) holds no default user and no report data source.
    ''' </summary>
    Public Class CRCfgConexao

        Private mDefaultUserID As String = ""
        Private ReadOnly mDSNRelatorios As String = ""

        Public Sub New()
        End Sub

        Friend Sub New(ByVal defaultUserID As String, ByVal dsnRelatorios As String)
            mDefaultUserID = If(defaultUserID, "")
            mDSNRelatorios = If(dsnRelatorios, "")
        End Sub

        ''' <summary>The user of a silent sign-in (key DefaultUserID); the program may replace it.</summary>
        Public Property CR_DefaultUserID() As String
            Get
                Return mDefaultUserID
            End Get
            Set(ByVal value As String)
                mDefaultUserID = If(value, "")
            End Set
        End Property

        ''' <summary>The data source of the reports (key DSNRelatorios); "" when not set.</summary>
        Public Function CR_DSNRelatorios() As String
            Return mDSNRelatorios
        End Function

    End Class

End Namespace
