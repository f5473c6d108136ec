' Replacement for the framework's company reader (CREmpMgr80): reads the EMPRESA row of a company
' over the connection the program hands it.

Imports System
Imports Microsoft.VisualBasic
Imports CRComum

Namespace CREmpMgr80

    ''' <summary>
    ''' Reads one company. The program puts its connection into CR_BDConexao (SetaConexao),
    ''' sets CR_CodEmpresa and calls CR_BuscaEmpresas; CR_Retorno 0 means the company was found
    ''' and CR_RazaoSocial/CR_ChaveAtivacao hold its name and activation key.
    ''' </summary>
    Public Class CRGerenciadorEmpresas

        ' CR_Retorno values.
        Private Const Encontrada As Short = 0
        Private Const NaoEncontrada As Short = 1

        ''' <summary>The connection to read with (the program passes this field ByRef to SetaConexao).</summary>
        Public CR_BDConexao As ADODB.Connection

        Private mBDClasse As Short
        Private mCodEmpresa As String = ""
        Private mTotalSet As Boolean
        Private mRetorno As Short = NaoEncontrada
        Private mRazaoSocial As String = ""
        Private mChaveAtivacao As Integer

        Public Sub New()
        End Sub

        ''' <summary>The database class.</summary>
        Public Property CR_BDClasse() As Short
            Get
                Return mBDClasse
            End Get
            Set(ByVal value As Short)
                mBDClasse = value
            End Set
        End Property

        ''' <summary>The code of the company to read.</summary>
        Public Property CR_CodEmpresa() As String
            Get
                Return mCodEmpresa
            End Get
            Set(ByVal value As String)
                mCodEmpresa = If(value, "")
            End Set
        End Property

        ''' <summary>Kept only (the program sets False): CR_BuscaEmpresas always reads CR_CodEmpresa's row.</summary>
        Public Property CR_TotalSet() As Boolean
            Get
                Return mTotalSet
            End Get
            Set(ByVal value As Boolean)
                mTotalSet = value
            End Set
        End Property

        ''' <summary>0 when the last CR_BuscaEmpresas found the company, 1 when it did not.</summary>
        Public ReadOnly Property CR_Retorno() As Short
            Get
                Return mRetorno
            End Get
        End Property

        ''' <summary>The company's name (empRazaoSocial).</summary>
        Public ReadOnly Property CR_RazaoSocial() As String
            Get
                Return mRazaoSocial
            End Get
        End Property

        ''' <summary>The company's activation key (empChaveAtivacao; 0 when NULL).</summary>
        Public ReadOnly Property CR_ChaveAtivacao() As Integer
            Get
                Return mChaveAtivacao
            End Get
        End Property

        ''' <summary>
        ''' Reads the EMPRESA row of CR_CodEmpresa. A database failure is raised; no connection
        ''' raises error 3709.
        ''' </summary>
        Public Sub CR_BuscaEmpresas()
            mRetorno = NaoEncontrada
            mRazaoSocial = ""
            mChaveAtivacao = 0
            If Not BancoDados.EstaAberta(CR_BDConexao) Then
                Err.Raise(3709, "CRGerenciadorEmpresas", "Não há conexão aberta para ler a empresa.")
            End If
            Dim rs As ADODB.Recordset = BancoDados.Executa(CR_BDConexao,
                "SELECT empRazaoSocial, empChaveAtivacao FROM EMPRESA WHERE empCodEmpresa = ?", mCodEmpresa)
            If Not rs.EOF Then
                mRazaoSocial = BancoDados.Texto(rs.Fields("empRazaoSocial").Value)
                Dim chave As Object = rs.Fields("empChaveAtivacao").Value
                If Not IsDBNull(chave) Then mChaveAtivacao = CInt(chave)
                mRetorno = Encontrada
            End If
            rs.Close()
        End Sub

    End Class

End Namespace
