' Replacement for the framework's data-access functions (CRLibFAD80): module options
' (SIS_OPCAO_MODULO) and global, company and branch parameters (PARAMETRO_GLOBAL/_EMPRESA/_FILIAL),
' read over a connection of its own opened from CR_StrConexao.

Imports System
Imports System.Globalization
Imports Microsoft.VisualBasic
Imports CRComum

Namespace CRLibFAD80

    ''' <summary>
    ''' The program's global oFAD. It is given a connection string (CR_StrConexao) and the
    ''' database class, and opens its own connection the first time it needs one. The last
    ''' failure is described by CR_CodErro, CR_MsgErro, CR_TipoErro and CR_OndeOcorreu.
    ''' </summary>
    Public Class CRFncAccessoDados

        ' CR_TipoErro: the failure came from the database or the system (0), or is this
        ' library's own (1, e.g. an unknown scope), as the program's CR_ExibeErros flag reads it.
        Private Const ErroSistema As Short = 0
        Private Const ErroProprio As Short = 1

        ' Results of CR_fGetParamGEF.
        Private Const GEFLido As Short = 0
        Private Const GEFNaoExiste As Short = 1
        Private Const GEFErro As Short = -1

        Private mClasseBD As Short
        Private mStrConexao As String = ""
        Private mConexao As ADODB.Connection
        Private mCodErro As Integer
        Private mMsgErro As String = ""
        Private mTipoErro As Short
        Private mOndeOcorreu As String = ""

        Public Sub New()
        End Sub

        ''' <summary>The database class (3 PostgreSQL).</summary>
        Public Property CR_ClasseBD() As Short
            Get
                Return mClasseBD
            End Get
            Set(ByVal value As Short)
                mClasseBD = value
            End Set
        End Property

        ''' <summary>The ADO connection string; a new one drops the connection opened from the old.</summary>
        Public Property CR_StrConexao() As String
            Get
                Return mStrConexao
            End Get
            Set(ByVal value As String)
                If If(value, "") <> mStrConexao Then FechaConexao()
                mStrConexao = If(value, "")
            End Set
        End Property

        ''' <summary>The error number of the last failure (0 after a success).</summary>
        Public ReadOnly Property CR_CodErro() As Integer
            Get
                Return mCodErro
            End Get
        End Property

        ''' <summary>The description of the last failure.</summary>
        Public ReadOnly Property CR_MsgErro() As String
            Get
                Return mMsgErro
            End Get
        End Property

        ''' <summary>0: the last failure came from the database or system; 1: it is this library's own.</summary>
        Public ReadOnly Property CR_TipoErro() As Short
            Get
                Return mTipoErro
            End Get
        End Property

        ''' <summary>The function in which the last failure happened.</summary>
        Public ReadOnly Property CR_OndeOcorreu() As String
            Get
                Return mOndeOcorreu
            End Get
        End Property

        ''' <summary>
        ''' The value of a module option as text: cfgValorString, else cfgValorInt, cfgValorDec (in
        ''' the current culture: "1,5" under pt-BR) or cfgValorData (dd/mm/yyyy) of the
        ''' SIS_OPCAO_MODULO row (the one of lowest cfgTipo); "" when the option has no row. True when
        ''' the read ran (with or without a row), False when it failed (see CR_CodErro): the program only tests the value, and its one test of
        ''' the result (CR_f77GetIDEstacao) reads the value only after True.
        ''' </summary>
        Public Function CR_fGetOpcaoModulo(ByVal pNroModulo As Short, ByVal pNroOpcao As Short, ByRef pValor As String) As Boolean
            pValor = ""
            LimpaErro()
            Try
                Dim rs As ADODB.Recordset = BancoDados.Executa(Conexao(),
                    "SELECT cfgValorString, cfgValorInt, cfgValorDec, cfgValorData FROM SIS_OPCAO_MODULO WHERE cfgNroModulo = ? AND cfgNroOpcao = ? ORDER BY cfgTipo",
                    pNroModulo, pNroOpcao)
                If Not rs.EOF Then pValor = ValorOpcao(rs)
                rs.Close()
                Return True
            Catch ex As Exception
                RegistraErro(ex, "CR_fGetOpcaoModulo")
                Return False
            End Try
        End Function

        Private Shared Function ValorOpcao(ByVal rs As ADODB.Recordset) As String
            Dim texto As Object = rs.Fields("cfgValorString").Value
            If Not IsDBNull(texto) Then Return CStr(texto)
            Dim inteiro As Object = rs.Fields("cfgValorInt").Value
            If Not IsDBNull(inteiro) Then Return CLng(inteiro).ToString(CultureInfo.InvariantCulture)
            Dim numero As Object = rs.Fields("cfgValorDec").Value
            If Not IsDBNull(numero) Then Return CDec(numero).ToString(CultureInfo.CurrentCulture)
            Dim data As Object = rs.Fields("cfgValorData").Value
            If Not IsDBNull(data) Then Return CDate(data).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
            Return ""
        End Function

        ''' <summary>
        ''' A system parameter: scope 0 global (PARAMETRO_GLOBAL), 1 of the company (PARAMETRO_EMPRESA),
        ''' 2 of the company's branch (PARAMETRO_FILIAL). The value is "" when the parameter has no
        ''' row. True when the read ran, with or without a row; False on a failure (see CR_CodErro):
        ''' the program shows CR_CodErro/CR_MsgErro after False and treats an empty value on its own
        ''' (CR_f76MontaNomeExterno).
        ''' </summary>
        Public Function CR_fGetParametrosSistema(ByVal pAbrangencia As Short, ByVal pCodEmpresa As String, ByVal pNroFilial As Short,
                                                 ByVal pNroParametro As Short, ByRef pValor As String) As Boolean
            pValor = ""
            LimpaErro()
            Dim achou As Boolean
            Return LeParametro(pAbrangencia, pCodEmpresa, pNroFilial, pNroParametro, pValor, achou, "CR_fGetParametrosSistema")
        End Function

        ''' <summary>
        ''' The same parameter read (scope 0 global, 1 company, 2 branch), answering 0 when the
        ''' parameter was read, 1 when it has no row (value ""), -1 on a failure (see CR_CodErro).
        ''' No caller tests the number; they all test the value.
        ''' </summary>
        Public Function CR_fGetParamGEF(ByVal pAbrangencia As Short, ByVal pCodEmpresa As String, ByVal pNroFilial As Short,
                                        ByVal pNroParametro As Short, ByRef pValor As String) As Short
            pValor = ""
            LimpaErro()
            Dim achou As Boolean
            If Not LeParametro(pAbrangencia, pCodEmpresa, pNroFilial, pNroParametro, pValor, achou, "CR_fGetParamGEF") Then Return GEFErro
            Return If(achou, GEFLido, GEFNaoExiste)
        End Function

        Private Function LeParametro(ByVal abrangencia As Short, ByVal codEmpresa As String, ByVal nroFilial As Short, ByVal nroParametro As Short,
                                     ByRef valor As String, ByRef achou As Boolean, ByVal onde As String) As Boolean
            achou = False
            Try
                Dim rs As ADODB.Recordset
                Select Case abrangencia
                    Case 0
                        rs = BancoDados.Executa(Conexao(),
                            "SELECT parGloConteudoParam AS Conteudo FROM PARAMETRO_GLOBAL WHERE parGloNroSequencial = ?", nroParametro)
                    Case 1
                        rs = BancoDados.Executa(Conexao(),
                            "SELECT parEmpConteudoParam AS Conteudo FROM PARAMETRO_EMPRESA WHERE parEmpCodEmpresa = ? AND parEmpNroSequencial = ?",
                            If(codEmpresa, ""), nroParametro)
                    Case 2
                        rs = BancoDados.Executa(Conexao(),
                            "SELECT parFilConteudoParam AS Conteudo FROM PARAMETRO_FILIAL WHERE parFilCodEmpresa = ? AND parFilNroFilial = ? AND parFilNroSequencial = ?",
                            If(codEmpresa, ""), nroFilial, nroParametro)
                    Case Else
                        RegistraErroProprio(5, "Abrangência de parâmetro inválida: " & abrangencia & " (0 global, 1 empresa, 2 filial).", onde)
                        Return False
                End Select
                If Not rs.EOF Then
                    achou = True
                    valor = BancoDados.Texto(rs.Fields("Conteudo").Value)
                End If
                rs.Close()
                Return True
            Catch ex As Exception
                RegistraErro(ex, onde)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The salary-band lookup. The salary tables it reads are not part of this installation's
        ''' database, so it answers False with that as the error (CR_TipoErro 1) and leaves
        ''' pValorCalculado as it was.
        ''' </summary>
        Public Function CR_fEnquadraValor(ByVal pValor1 As Object, ByVal pValor2 As Object, ByVal pModo As Short,
                                          ByVal pDataVigencia As Object, ByVal pCodTabela As Object, ByRef pValorCalculado As Object) As Boolean
            LimpaErro()
            RegistraErroProprio(5, "O enquadramento em faixas salariais não está disponível nesta instalação.", "CR_fEnquadraValor")
            Return False
        End Function

        ' The connection of this object, opened from CR_StrConexao the first time.
        Private Function Conexao() As ADODB.Connection
            If Not BancoDados.EstaAberta(mConexao) Then
                mConexao = Nothing
                mConexao = BancoDados.AbreConexao(mStrConexao, mClasseBD)
            End If
            Return mConexao
        End Function

        Private Sub FechaConexao()
            Try
                If BancoDados.EstaAberta(mConexao) Then mConexao.Close()
            Catch
            End Try
            mConexao = Nothing
        End Sub

        Private Sub LimpaErro()
            mCodErro = 0
            mMsgErro = ""
            mTipoErro = ErroSistema
            mOndeOcorreu = ""
        End Sub

        Private Sub RegistraErro(ByVal ex As Exception, ByVal onde As String)
            mCodErro = Information.Err().Number
            If mCodErro = 0 Then mCodErro = ex.HResult
            mMsgErro = ex.Message
            mTipoErro = ErroSistema
            mOndeOcorreu = onde
            Information.Err().Clear()
        End Sub

        Private Sub RegistraErroProprio(ByVal numero As Integer, ByVal mensagem As String, ByVal onde As String)
            mCodErro = numero
            mMsgErro = mensagem
            mTipoErro = ErroProprio
            mOndeOcorreu = onde
        End Sub

    End Class

End Namespace
