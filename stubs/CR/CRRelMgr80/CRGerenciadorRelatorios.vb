' Plain stand-in for the framework's report renderer (CRRelMgr80): there is no report engine here;
' printing a report fails with a plain error.

Namespace CRRelMgr80

    ''' <summary>
    ''' A report run. The settings are kept; Action answers False with CodErro 429 (the VB error
    ''' for a component that cannot be created) and MsgErro saying that no report renderer is
    ''' installed.
    ''' </summary>
    Public Class CRGerenciadorRelatorios

        Private Const ErroSemGerador As Integer = 429

        Private mCodErro As Integer
        Private mMsgErro As String = ""

        Public Sub New()
        End Sub

        Public Property ReportFileName() As String = ""
        Public Property SelectionFormula() As String = ""
        Public Property WindowTitle() As String = ""
        Public Property WindowTop() As Integer
        Public Property WindowLeft() As Integer
        Public Property WindowWidth() As Integer
        Public Property WindowHeight() As Integer

        Public ReadOnly Property CodErro() As Integer
            Get
                Return mCodErro
            End Get
        End Property

        Public ReadOnly Property MsgErro() As String
            Get
                Return mMsgErro
            End Get
        End Property

        ''' <summary>A formula of the report ("Name= 'value'"); kept for nothing, as no report is rendered.</summary>
        Public Sub SetFormula(ByVal pFormula As String, ByVal pIndice As Integer)
        End Sub

        ''' <summary>The report's database login; kept for nothing, as no report is rendered.</summary>
        Public Sub LogOnServer(ByVal pFonteDados As String, ByVal pUsuario As String, ByVal pSenha As String)
        End Sub

        ''' <summary>Prints or previews the report: not possible here, so False with the error set.</summary>
        Public Function Action(ByVal pAcao As Integer) As Boolean
            mCodErro = ErroSemGerador
            mMsgErro = "Não há gerador de relatórios instalado: o relatório """ & ReportFileName & """ não pode ser emitido."
            Return False
        End Function

    End Class

End Namespace
