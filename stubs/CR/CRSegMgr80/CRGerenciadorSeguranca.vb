' Plain stand-in for the framework's access-rights service (CRSegMgr80): the signed-in user has
' access to everything, with no restriction.

Imports System

Namespace CRSegMgr80

    ''' <summary>
    ''' Kind of restriction of a user's access to branches and cost centres (the program keeps
    ''' oSegMgr.CR_TipoRestricao's answer and passes it back). 0: no restriction.
    ''' </summary>
    Public Enum crEnumTipoRestricao
        crSemRestricao = 0
    End Enum

    ''' <summary>
    ''' An operation on a resource, by its position in a privilege text such as "1111" (one
    ''' character per privilege, "1" granted). The first character is the access to the resource
    ''' (CR77LibView disables a custom entry whose privilege starts with "0"); listing (reports)
    ''' is taken as the last of the four.
    ''' </summary>
    Public Enum crEnumPrivilegios
        priVisualização = 1
        priListagem = 4
    End Enum

    ''' <summary>The access-rights manager (the program's global oSegMgr).</summary>
    Public Class CRGerenciadorSeguranca

        ' Answers of the access checks.
        Private Const AcessoPermitido As Short = 0
        Private Const UsuarioComAcesso As Short = 1

        Public Sub New()
        End Sub

        ''' <summary>Whether the user may use the module: 1, yes.</summary>
        Public Function CR_UsuarioTemAcesso(ByVal pUserID As String, ByVal pNroModulo As Integer) As Short
            Return UsuarioComAcesso
        End Function

        ''' <summary>The user's kind of restriction in the company: 0, none.</summary>
        Public Function CR_TipoRestricao(ByVal pCodEmpresa As String) As Short
            Return crEnumTipoRestricao.crSemRestricao
        End Function

        ''' <summary>Access to a branch/cost centre: 0, allowed.</summary>
        Public Function CR_GetAcesso(ByVal pCodEmpresa As String, ByVal pFilial As String, ByVal pLotacao As String, ByVal pTipo As crEnumTipoRestricao) As Short
            Return AcessoPermitido
        End Function

        ''' <summary>Access to a person type: 0, allowed.</summary>
        Public Function CR_GetAcessoTipoPessoa(ByVal pTipoPessoa As String, ByVal pTipo As crEnumTipoRestricao) As Short
            Return AcessoPermitido
        End Function

        ''' <summary>The SQL condition restricting the program's queries: "", none.</summary>
        Public Function CR_GetSqlAplRestricao(ByVal pCodEmpresa As String, ByVal pCampoFilial As String, ByVal pCampoLotacao As String, ByVal pTipo As crEnumTipoRestricao) As String
            Return ""
        End Function

        ''' <summary>The selection restricting the reports: "", none.</summary>
        Public Function CR_GetSqlRelRestricao(ByVal pCodEmpresa As String, ByVal pCampoFilial As String, ByVal pCampoLotacao As String, ByVal pTipo As crEnumTipoRestricao) As String
            Return ""
        End Function

        ''' <summary>
        ''' Whether a privilege text grants the operation: its character at the operation's
        ''' position is "1" (a shorter text does not grant it).
        ''' </summary>
        Public Function CR_ValidaPrivilegioUsuario(ByVal pPrivilegios As String, ByVal pOperacao As crEnumPrivilegios) As Boolean
            Dim texto As String = If(pPrivilegios, "")
            Dim posicao As Integer = CInt(pOperacao)
            Return posicao >= 1 AndAlso posicao <= texto.Length AndAlso texto(posicao - 1) = "1"c
        End Function

        ''' <summary>The name of the operation: "Visualização", "Listagem".</summary>
        Public Function CR_NomePrivilegio(ByVal pOperacao As crEnumPrivilegios) As String
            Select Case pOperacao
                Case crEnumPrivilegios.priVisualização
                    Return "Visualização"
                Case crEnumPrivilegios.priListagem
                    Return "Listagem"
                Case Else
                    Return "Privilégio " & CInt(pOperacao)
            End Select
        End Function

        ''' <summary>
        ''' The privileges a profile grants. No profile privileges are kept here, so it answers
        ''' False and leaves pPrivilegios as it was.
        ''' </summary>
        Public Function CR_GetPrivilegiosDoPerfil(ByVal pCodPerfil As String, ByRef pPrivilegios As String) As Boolean
            Return False
        End Function

    End Class

    ''' <summary>
    ''' The resources on which the user holds a privilege of its own (other than its level's).
    ''' Here there are none: BuscaRecurso and BuscaProximo answer Retorno 1 (no item), so every
    ''' resource keeps the user's level privilege (L_LIB.L_fVerificaAcesso reads 0 as an item read
    ''' and 2 as no access).
    ''' </summary>
    Public Class RecursoSistema

        Private Const SemItem As Short = 1

        Private mRetorno As Short = SemItem

        Public Sub New()
        End Sub

        Public Property CustomID() As String = ""
        Public Property NroModulo() As Short
        Public Property CodUsuario() As String = ""

        ''' <summary>0 an item was read, 1 no (more) items, 2 no access.</summary>
        Public ReadOnly Property Retorno() As Short
            Get
                Return mRetorno
            End Get
        End Property

        ''' <summary>The resource code of the item read ("" as none is read).</summary>
        Public ReadOnly Property ItemID() As String
            Get
                Return ""
            End Get
        End Property

        ''' <summary>The user's own privilege on the item read ("" as none is read).</summary>
        Public ReadOnly Property PrivilegioIndividual() As String
            Get
                Return ""
            End Get
        End Property

        ''' <summary>Reads the first resource privilege of the user: none.</summary>
        Public Sub BuscaRecurso(ByVal pTipo As Short)
            mRetorno = SemItem
        End Sub

        ''' <summary>Reads the next one: none.</summary>
        Public Sub BuscaProximo(ByVal pTipo As Short)
            mRetorno = SemItem
        End Sub

    End Class

End Namespace
