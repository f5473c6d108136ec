' Replacement for the framework's summary writer (CRResMgr80): writes a summary text file in the
' temporary folder, line by line, and shows it in a window.

Imports System
Imports System.Drawing
Imports System.IO
Imports System.Text
Imports System.Windows.Forms

Namespace CRResMgr80

    ''' <summary>
    ''' How the summary file is named from CR_NomeArquivo: crResNomeArquivoRTF gives
    ''' "&lt;name&gt;.rtf", bExtContador "&lt;name&gt;.001" (the first number not yet used in the
    ''' folder), and every other kind "&lt;name&gt;.txt".
    ''' </summary>
    Public Enum crEnumRESNomeArquivo
        crNOMERESLogico = 0
        crRESNomeInclLote = 1
        crRESFIXO = 2
        crNOMREST_SOLICMOVIM = 3
        crEMPRESA_FILIAL = 4
        crResNomeArquivoRTF = 5
        bExtContador = 6
    End Enum

    ''' <summary>
    ''' A summary: the file CR_DirTemp\&lt;name&gt; is started (replaced) by the first CR_GravaTexto
    ''' after the name settings change, beginning with CR_Titulo when one is set, and each
    ''' CR_GravaTexto appends a line (UTF-8). CR_ExibeResumo shows the file.
    ''' </summary>
    Public Class CRGerenciadorResumos

        Private mDirTemp As String = ""
        Private mNomeArquivo As String = ""
        Private mFormato As crEnumRESNomeArquivo = crEnumRESNomeArquivo.crNOMERESLogico
        Private mNroEstacao As Short
        Private mTitulo As String = ""
        Private mArquivo As String = ""

        Public Sub New()
        End Sub

        ''' <summary>The folder of the file (the system's temporary folder when "").</summary>
        Public Property CR_DirTemp() As String
            Get
                Return mDirTemp
            End Get
            Set(ByVal value As String)
                mDirTemp = If(value, "")
                mArquivo = ""
            End Set
        End Property

        ''' <summary>The name of the file, without extension.</summary>
        Public Property CR_NomeArquivo() As String
            Get
                Return mNomeArquivo
            End Get
            Set(ByVal value As String)
                mNomeArquivo = If(value, "")
                mArquivo = ""
            End Set
        End Property

        ''' <summary>How the file name is made (see crEnumRESNomeArquivo).</summary>
        Public Property CR_Formato() As crEnumRESNomeArquivo
            Get
                Return mFormato
            End Get
            Set(ByVal value As crEnumRESNomeArquivo)
                mFormato = value
                mArquivo = ""
            End Set
        End Property

        ''' <summary>The station writing the summary; kept only.</summary>
        Public Property CR_NroEstacao() As Short
            Get
                Return mNroEstacao
            End Get
            Set(ByVal value As Short)
                mNroEstacao = value
            End Set
        End Property

        ''' <summary>The title: the first line of the file, and the caption of the window.</summary>
        Public Property CR_Titulo() As String
            Get
                Return mTitulo
            End Get
            Set(ByVal value As String)
                mTitulo = If(value, "")
            End Set
        End Property

        ''' <summary>Appends a line to the summary file (starting the file first when needed).</summary>
        Public Sub CR_GravaTexto(ByVal pTexto As String)
            If mArquivo = "" Then
                mArquivo = MontaCaminho()
                Dim pasta As String = Path.GetDirectoryName(mArquivo)
                If pasta <> "" Then Directory.CreateDirectory(pasta)
                File.WriteAllText(mArquivo, If(mTitulo <> "", mTitulo & Environment.NewLine, ""), Encoding.UTF8)
            End If
            File.AppendAllText(mArquivo, If(pTexto, "") & Environment.NewLine, Encoding.UTF8)
        End Sub

        ''' <summary>
        ''' Shows the summary file in a read-only window: modal when pModal is True, else
        ''' modeless. With nothing written yet the window is empty.
        ''' </summary>
        Public Sub CR_ExibeResumo(ByVal pModal As Boolean)
            Dim texto As String = ""
            If mArquivo <> "" AndAlso File.Exists(mArquivo) Then texto = File.ReadAllText(mArquivo, Encoding.UTF8)
            Dim janela As New Form()
            janela.Text = If(mTitulo <> "", mTitulo, mNomeArquivo)
            janela.StartPosition = FormStartPosition.CenterScreen
            janela.ClientSize = New Size(640, 420)
            Dim caixa As New TextBox()
            caixa.Multiline = True
            caixa.ReadOnly = True
            caixa.ScrollBars = ScrollBars.Both
            caixa.WordWrap = False
            caixa.Dock = DockStyle.Fill
            caixa.Font = New Font(FontFamily.GenericMonospace, 9.0F)
            caixa.Text = texto
            janela.Controls.Add(caixa)
            If pModal Then
                janela.ShowDialog()
                janela.Dispose()
            Else
                janela.Show()
            End If
        End Sub

        Private Function MontaCaminho() As String
            Dim pasta As String = If(mDirTemp <> "", mDirTemp, Path.GetTempPath())
            ' The program ends its folders with "\"; where that is no separator, it stands for one.
            If Path.DirectorySeparatorChar <> "\"c Then pasta = pasta.Replace("\"c, Path.DirectorySeparatorChar)
            Dim baseNome As String = Path.Combine(pasta, mNomeArquivo)
            Select Case mFormato
                Case crEnumRESNomeArquivo.crResNomeArquivoRTF
                    Return baseNome & ".rtf"
                Case crEnumRESNomeArquivo.bExtContador
                    For n As Integer = 1 To 999
                        Dim candidato As String = baseNome & "." & n.ToString("000")
                        If Not File.Exists(candidato) Then Return candidato
                    Next
                    Return baseNome & ".999"
                Case Else
                    Return baseNome & ".txt"
            End Select
        End Function

    End Class

End Namespace
