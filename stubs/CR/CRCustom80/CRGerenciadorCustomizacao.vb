' Plain stand-in for the framework's customisation manager (CRCustom80): no customisation is
' configured, so every search finds none.

Namespace CRCustom80

    ''' <summary>
    ''' Custom menu entries and programs (the program's global oCustomMgr). None are configured:
    ''' CR_BuscaCustomizacao and CR_LeProximo leave CR_Retorno at 1 (no entry) and the entry's
    ''' fields empty.
    ''' </summary>
    Public Class CRGerenciadorCustomizacao

        Private Const SemEntrada As Short = 1

        Private mRetorno As Short = SemEntrada

        Public Sub New()
        End Sub

        Public Property CR_ClasseBD() As Short
        Public Property CR_NroModulo() As Short
        Public Property CR_UserID() As String = ""
        ''' <summary>The entry asked for (set) or read (get).</summary>
        Public Property CR_Identificacao() As String = ""

        ''' <summary>0 an entry was read; 1 no entry.</summary>
        Public ReadOnly Property CR_Retorno() As Short
            Get
                Return mRetorno
            End Get
        End Property

        Public ReadOnly Property CR_Titulo() As String
            Get
                Return ""
            End Get
        End Property

        Public ReadOnly Property CR_Executavel() As String
            Get
                Return ""
            End Get
        End Property

        Public ReadOnly Property CR_LinhaComando() As String
            Get
                Return ""
            End Get
        End Property

        Public ReadOnly Property CR_Liberada() As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property CR_PrivilegioUsuario() As String
            Get
                Return ""
            End Get
        End Property

        ''' <summary>Looks for the first entry (all of the module's, or CR_Identificacao's): none.</summary>
        Public Sub CR_BuscaCustomizacao(ByVal pTodas As Boolean)
            mRetorno = SemEntrada
        End Sub

        ''' <summary>Reads the next entry: none.</summary>
        Public Sub CR_LeProximo()
            mRetorno = SemEntrada
        End Sub

    End Class

End Namespace
