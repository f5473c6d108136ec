<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class f77InfoSessao
#Region "Windows Form Designer generated code "

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponents()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub InitializeComponents()
        MyBase.ObjectIsInitializing = True
        InitializeComponent()
        MyBase.ObjectIsInitializing = False
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        Try
            If Disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(Disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents cmdUsuariosLogados As VBLibrary.VB6CommandButton
    Public WithEvents SSTab1 As VBLibrary.VB6SSTab
    Public WithEvents SSTab1_TabPage0 As System.Windows.Forms.TabPage
    Public WithEvents grDados As VBLibrary.VB6MSFlexGrid
    Public WithEvents SSTab1_TabPage1 As System.Windows.Forms.TabPage
    Public WithEvents txDados As VBLibrary.VB6TextBox
    Public WithEvents picTitulo As VBLibrary.VB6PictureBox
    Public WithEvents Picture1 As VBLibrary.VB6PictureBox
    Public WithEvents pbIcone As VBLibrary.VB6PictureBox
    Public WithEvents lblVersao As VBLibrary.VB6Label
    Public WithEvents Label1 As VBLibrary.VB6Label
    Public WithEvents CRTBAR1 As CRToolBar80.CRTBAR
    Public WithEvents lblData As VBLibrary.VB6Label
    Public WithEvents lblCopyright As VBLibrary.VB6Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(f77InfoSessao))
        Me.cmdUsuariosLogados = New VBLibrary.VB6CommandButton
        Me.SSTab1 = New VBLibrary.VB6SSTab
        Me.SSTab1_TabPage0 = New System.Windows.Forms.TabPage
        Me.grDados = New VBLibrary.VB6MSFlexGrid
        Me.SSTab1_TabPage1 = New System.Windows.Forms.TabPage
        Me.txDados = New VBLibrary.VB6TextBox
        Me.picTitulo = New VBLibrary.VB6PictureBox
        Me.Picture1 = New VBLibrary.VB6PictureBox
        Me.pbIcone = New VBLibrary.VB6PictureBox
        Me.lblVersao = New VBLibrary.VB6Label
        Me.Label1 = New VBLibrary.VB6Label
        Me.CRTBAR1 = New CRToolBar80.CRTBAR
        Me.lblData = New VBLibrary.VB6Label
        Me.lblCopyright = New VBLibrary.VB6Label
        CType(Me.SSTab1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SSTab1.SuspendLayout()
        Me.SSTab1_TabPage0.SuspendLayout()
        CType(Me.grDados, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SSTab1_TabPage1.SuspendLayout()
        CType(Me.picTitulo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.picTitulo.SuspendLayout()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbIcone, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CRTBAR1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdUsuariosLogados
        '
        Me.cmdUsuariosLogados.BackColor = System.Drawing.SystemColors.Control
        Me.cmdUsuariosLogados.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUsuariosLogados.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUsuariosLogados.Location = New System.Drawing.Point(392, 416)
        Me.cmdUsuariosLogados.Name = "cmdUsuariosLogados"
        Me.cmdUsuariosLogados.Size = New System.Drawing.Size(81, 21)
        Me.cmdUsuariosLogados.TabIndex = 11
        Me.cmdUsuariosLogados.Text = "Command1"
        Me.cmdUsuariosLogados.Visible = False
        '
        'SSTab1
        '
        Me.SSTab1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SSTab1.Location = New System.Drawing.Point(4, 104)
        Me.SSTab1.Multiline = True
        Me.SSTab1.Name = "SSTab1"
        Me.SSTab1.ShowToolTips = True
        Me.SSTab1.Size = New System.Drawing.Size(597, 313)
        Me.SSTab1.SizeMode = System.Windows.Forms.TabSizeMode.FillToRight
        Me.SSTab1.Tab = 0
        Me.SSTab1.TabIndex = 4
        Me.SSTab1.ItemSize = New System.Drawing.Size(62, 20)
        '
        'SSTab1_TabPage0
        '
        Me.SSTab1_TabPage0.BackColor = System.Drawing.SystemColors.Control
        Me.SSTab1_TabPage0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SSTab1_TabPage0.Name = "SSTab1_TabPage0"
        Me.SSTab1_TabPage0.Text = "Seção"
        '
        'grDados
        '
        Me.grDados.AllowBigSelection = False
        Me.grDados.BackColor = VBLibrary.VB6Support.FromOleColor6(12648447)
        Me.grDados.CausesValidation = False
        Me.grDados.FixedCols = 0
        Me.grDados.FixedRows = 0
        Me.grDados.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grDados.HighLight = VBLibrary.MSFlexGridLib.HighLightSettings.flexHighlightNever
        Me.grDados.Location = New System.Drawing.Point(4, 16)
        Me.grDados.Name = "grDados"
        Me.grDados.Rows = 14
        Me.grDados.SelectionMode = VBLibrary.MSFlexGridLib.SelectionModeSettings.flexSelectionByRow
        Me.grDados.Size = New System.Drawing.Size(589, 273)
        Me.grDados.TabIndex = 5
        '
        'SSTab1_TabPage1
        '
        Me.SSTab1_TabPage1.BackColor = System.Drawing.SystemColors.Control
        Me.SSTab1_TabPage1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SSTab1_TabPage1.Name = "SSTab1_TabPage1"
        Me.SSTab1_TabPage1.Text = "Suporte"
        '
        'txDados
        '
        Me.txDados.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txDados.Location = New System.Drawing.Point(4, 12)
        Me.txDados.Multiline = True
        Me.txDados.Name = "txDados"
        Me.txDados.ScrollBars = VBLibrary.VBRUN.ScrollBarConstants.vbVertical
        Me.txDados.Size = New System.Drawing.Size(573, 257)
        Me.txDados.TabIndex = 6
        '
        'picTitulo
        '
        Me.picTitulo.Align = VBLibrary.VBRUN.AlignConstants.vbAlignTop
        Me.picTitulo.BackColor = System.Drawing.SystemColors.HighlightText
        Me.picTitulo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picTitulo.BorderStyle = VBLibrary.VB6BorderStyleConstants.vb6Fixed3D
        Me.picTitulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picTitulo.Location = New System.Drawing.Point(0, 0)
        Me.picTitulo.Name = "picTitulo"
        Me.picTitulo.Size = New System.Drawing.Size(606, 65)
        Me.picTitulo.TabIndex = 1
        '
        'Picture1
        '
        Me.Picture1.Appearance = VBLibrary.VB6AppearanceConstants.vb6Flat
        Me.Picture1.AutoSize = True
        Me.Picture1.BackColor = System.Drawing.SystemColors.Window
        Me.Picture1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Picture1.BorderStyle = VBLibrary.VB6BorderStyleConstants.None
        Me.Picture1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Picture1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Picture1.Location = New System.Drawing.Point(4, 4)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.Picture = CType(resources.GetObject("Picture1.Picture"), System.Drawing.Image)
        Me.Picture1.Size = New System.Drawing.Size(135, 59)
        Me.Picture1.TabIndex = 9
        '
        'pbIcone
        '
        Me.pbIcone.AutoRedraw = True
        Me.pbIcone.AutoSize = True
        Me.pbIcone.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.pbIcone.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pbIcone.BorderStyle = VBLibrary.VB6BorderStyleConstants.None
        Me.pbIcone.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pbIcone.Location = New System.Drawing.Point(552, 16)
        Me.pbIcone.Name = "pbIcone"
        Me.pbIcone.Size = New System.Drawing.Size(25, 25)
        Me.pbIcone.TabIndex = 7
        '
        'lblVersao
        '
        Me.lblVersao.AutoSize = True
        Me.lblVersao.BackColor = System.Drawing.SystemColors.Control
        Me.lblVersao.BackStyle = VBLibrary.VB6BackStyleConstants.vb6BKGTransparent
        Me.lblVersao.Font = New System.Drawing.Font("Courier New", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersao.ForeColor = System.Drawing.Color.Blue
        Me.lblVersao.Location = New System.Drawing.Point(284, 36)
        Me.lblVersao.Name = "lblVersao"
        Me.lblVersao.Size = New System.Drawing.Size(66, 22)
        Me.lblVersao.TabIndex = 10
        Me.lblVersao.Text = "versao"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.BackStyle = VBLibrary.VB6BackStyleConstants.vb6BKGTransparent
        Me.Label1.Font = New System.Drawing.Font("Courier New", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Blue
        Me.Label1.Location = New System.Drawing.Point(184, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(308, 22)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Sistema de Gestão de Pessoal"
        '
        'CRTBAR1
        '
        Me.CRTBAR1.Align = VBLibrary.VBRUN.AlignConstants.vbAlignTop
        Me.CRTBAR1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CRTBAR1.Location = New System.Drawing.Point(0, 65)
        Me.CRTBAR1.Name = "CRTBAR1"
        Me.CRTBAR1.Size = New System.Drawing.Size(606, 39)
        Me.CRTBAR1.TabIndex = 3
        '
        'lblData
        '
        Me.lblData.Alignment = VBLibrary.VBRUN.AlignmentConstants.vbRightJustify
        Me.lblData.AutoSize = False
        Me.lblData.BackColor = System.Drawing.SystemColors.Control
        Me.lblData.BackStyle = VBLibrary.VB6BackStyleConstants.vb6BKGTransparent
        Me.lblData.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblData.ForeColor = System.Drawing.Color.Blue
        Me.lblData.Location = New System.Drawing.Point(240, 436)
        Me.lblData.Name = "lblData"
        Me.lblData.Size = New System.Drawing.Size(345, 17)
        Me.lblData.TabIndex = 8
        Me.lblData.Text = "Data"
        '
        'lblCopyright
        '
        Me.lblCopyright.Appearance = VBLibrary.VB6AppearanceConstants.vb6Flat
        Me.lblCopyright.AutoSize = True
        Me.lblCopyright.BackColor = System.Drawing.SystemColors.Window
        Me.lblCopyright.BackStyle = VBLibrary.VB6BackStyleConstants.vb6BKGTransparent
        Me.lblCopyright.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyright.ForeColor = System.Drawing.Color.Blue
        Me.lblCopyright.Location = New System.Drawing.Point(8, 436)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(127, 16)
        Me.lblCopyright.TabIndex = 0
        Me.lblCopyright.Text = "(C) Empresa Exemplo"
        '
        'f77InfoSessao
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BorderStyle = VBLibrary.VBRUN.FormBorderStyleConstants.vbFixedSingle
        Me.ClientSize = New System.Drawing.Size(606, 457)
        Me.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(149, 137)
        Me.MaxButton = False
        Me.MinButton = False
        Me.Name = "f77InfoSessao"
        Me.StartUpPosition = VBLibrary.VBRUN.StartUpPositionConstants.vbStartUpManual
        Me.Text = "Login atual"
        Me.Controls.Add(Me.cmdUsuariosLogados)
        Me.Controls.Add(Me.SSTab1)
        Me.SSTab1.Controls.Add(Me.SSTab1_TabPage0)
        Me.SSTab1_TabPage0.Controls.Add(Me.grDados)
        Me.SSTab1.Controls.Add(Me.SSTab1_TabPage1)
        Me.SSTab1_TabPage1.Controls.Add(Me.txDados)
        Me.Controls.Add(Me.picTitulo)
        Me.picTitulo.Controls.Add(Me.Picture1)
        Me.picTitulo.Controls.Add(Me.Label1)
        Me.picTitulo.Controls.Add(Me.pbIcone)
        Me.picTitulo.Controls.Add(Me.lblVersao)
        Me.Controls.Add(Me.CRTBAR1)
        Me.Controls.Add(Me.lblData)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.SetChildIndex(Me.picTitulo, 0)
        Me.Controls.SetChildIndex(Me.CRTBAR1, 0)
        CType(Me.SSTab1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SSTab1.ResumeLayout(False)
        Me.SSTab1_TabPage0.ResumeLayout(False)
        CType(Me.grDados, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SSTab1_TabPage1.ResumeLayout(False)
        CType(Me.picTitulo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.picTitulo.ResumeLayout(False)
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbIcone, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CRTBAR1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
