<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MDICustom
    Inherits VBLibrary.VB6MdiForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MDICustom))
        Me.picSelEmp = New VBLibrary.VB6PictureBox()
        Me.cbEmpresa = New VBLibrary.VB6ComboBox()
        Me.cmdFechaPic = New VBLibrary.VB6CommandButton()
        Me.lblSelEmp = New VBLibrary.VB6Label()
        Me.stBar = New VBLibrary.VB6StatusBar()
        Me.stBar_Control = New System.Windows.Forms.StatusStrip()
        Me.stBar_Panel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.stBar_Panel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MenuStrip1 = New VBLibrary.VB6MainMenu()
        Me.mnuArquivo = New VBLibrary.VB6Menu()
        Me.mnuArqSelEmp_000 = New VBLibrary.VB6Menu()
        Me.mnuArqOpc_001 = New VBLibrary.VB6Menu()
        Me.mnuOpc1 = New VBLibrary.VB6Menu()
        Me.mnuPtoOpc_001 = New VBLibrary.VB6Menu()
        Me.mnuPtoOpc_002 = New VBLibrary.VB6Menu()
        Me.mnuPtoOpc_003 = New VBLibrary.VB6Menu()
        Me.mnuPtoOpc_004 = New VBLibrary.VB6Menu()
        Me.mnuOpc2 = New VBLibrary.VB6Menu()
        Me.mnuAjusteHora_001 = New VBLibrary.VB6Menu()
        Me.mnuAjusteHora_002 = New VBLibrary.VB6Menu()
        Me.mnuAjusteHora_003 = New VBLibrary.VB6Menu()
        Me.mnuAjuda = New VBLibrary.VB6Menu()
        Me.mnuAjuOpc_001 = New VBLibrary.VB6Menu()
        CType(Me.picSelEmp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.picSelEmp.SuspendLayout()
        CType(Me.stBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.stBar_Control.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'picSelEmp
        '
        Me.picSelEmp.BackColor = System.Drawing.SystemColors.Control
        Me.picSelEmp.BorderStyle = CType(1, VBLibrary.VB6BorderStyleConstants)
        Me.picSelEmp.Controls.Add(Me.cbEmpresa)
        Me.picSelEmp.Controls.Add(Me.cmdFechaPic)
        Me.picSelEmp.Controls.Add(Me.lblSelEmp)
        Me.picSelEmp.Dock = System.Windows.Forms.DockStyle.Top
        Me.picSelEmp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picSelEmp.ForeColor = System.Drawing.SystemColors.Control
        Me.picSelEmp.Location = New System.Drawing.Point(0, 24)
        Me.picSelEmp.Name = "picSelEmp"
        Me.picSelEmp.Size = New System.Drawing.Size(585, 31)
        Me.picSelEmp.TabIndex = 0
        '
        'cbEmpresa
        '
        Me.cbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEmpresa.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbEmpresa.Location = New System.Drawing.Point(118, 4)
        Me.cbEmpresa.Name = "cbEmpresa"
        Me.cbEmpresa.Size = New System.Drawing.Size(335, 21)
        Me.cbEmpresa.Style = VBLibrary.VBRUN.ComboBoxConstants.vbComboDropdownList
        Me.cbEmpresa.TabIndex = 2
        '
        'cmdFechaPic
        '
        Me.cmdFechaPic.BackColor = System.Drawing.SystemColors.Control
        Me.cmdFechaPic.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdFechaPic.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdFechaPic.Location = New System.Drawing.Point(457, 5)
        Me.cmdFechaPic.Name = "cmdFechaPic"
        Me.cmdFechaPic.Size = New System.Drawing.Size(57, 19)
        Me.cmdFechaPic.TabIndex = 1
        Me.cmdFechaPic.Text = "&Fecha"
        Me.cmdFechaPic.UseVisualStyleBackColor = False
        '
        'lblSelEmp
        '
        Me.lblSelEmp.BackColor = System.Drawing.SystemColors.Control
        Me.lblSelEmp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelEmp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSelEmp.Location = New System.Drawing.Point(4, 8)
        Me.lblSelEmp.Name = "lblSelEmp"
        Me.lblSelEmp.Size = New System.Drawing.Size(114, 15)
        Me.lblSelEmp.TabIndex = 3
        Me.lblSelEmp.Text = "Selecione a Empresa:"
        '
        'stBar
        '
        Me.stBar.Location = New System.Drawing.Point(0, 325)
        Me.stBar.Name = "stBar"
        Me.stBar.Size = New System.Drawing.Size(2, 2)
        Me.stBar.StatusStrip = Me.stBar_Control
        '
        'stBar_Control
        '
        Me.stBar_Control.BackColor = System.Drawing.SystemColors.Control
        Me.stBar_Control.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.stBar_Control.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.stBar_Panel1, Me.stBar_Panel2})
        Me.stBar_Control.Location = New System.Drawing.Point(0, 299)
        Me.stBar_Control.Name = "stBar_Control"
        Me.stBar_Control.ShowItemToolTips = True
        Me.stBar_Control.Size = New System.Drawing.Size(585, 22)
        Me.stBar_Control.TabIndex = 4
        '
        'stBar_Panel1
        '
        Me.stBar_Panel1.AutoSize = False
        Me.stBar_Panel1.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.stBar_Panel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.stBar_Panel1.DoubleClickEnabled = True
        Me.stBar_Panel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.stBar_Panel1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.stBar_Panel1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.stBar_Panel1.Name = "stBar_Panel1"
        Me.stBar_Panel1.Size = New System.Drawing.Size(98, 17)
        Me.stBar_Panel1.Tag = CType("MinWidth" & vbCr & "1995" & vbLf, Object)
        Me.stBar_Panel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.stBar_Panel1.ToolTipText = "DSN (BD) em uso"
        '
        'stBar_Panel2
        '
        Me.stBar_Panel2.AutoSize = False
        Me.stBar_Panel2.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.stBar_Panel2.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.stBar_Panel2.DoubleClickEnabled = True
        Me.stBar_Panel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.stBar_Panel2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.stBar_Panel2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.stBar_Panel2.Name = "stBar_Panel2"
        Me.stBar_Panel2.Size = New System.Drawing.Size(98, 17)
        Me.stBar_Panel2.Tag = CType("AutoSize" & vbCr & "1" & vbLf, Object)
        Me.stBar_Panel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.stBar_Panel2.ToolTipText = "Empresa correntemente selecionada"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuArquivo, Me.mnuOpc1, Me.mnuOpc2, Me.mnuAjuda})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(585, 24)
        Me.MenuStrip1.TabIndex = 2
        '
        'mnuArquivo
        '
        Me.mnuArquivo.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuArqSelEmp_000, Me.mnuArqOpc_001})
        Me.mnuArquivo.Name = "mnuArquivo"
        Me.mnuArquivo.Size = New System.Drawing.Size(55, 20)
        Me.mnuArquivo.Text = "&Arquivo"
        '
        'mnuArqSelEmp_000
        '
        Me.mnuArqSelEmp_000.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuArqSelEmp_000.Name = "mnuArqSelEmp_000"
        Me.mnuArqSelEmp_000.Size = New System.Drawing.Size(172, 22)
        Me.mnuArqSelEmp_000.Text = "&Seleção de Empresa"
        '
        'mnuArqOpc_001
        '
        Me.mnuArqOpc_001.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuArqOpc_001.Name = "mnuArqOpc_001"
        Me.mnuArqOpc_001.Size = New System.Drawing.Size(172, 22)
        Me.mnuArqOpc_001.Text = "Sai&r"
        '
        'mnuOpc1
        '
        Me.mnuOpc1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPtoOpc_001, Me.mnuPtoOpc_002, Me.mnuPtoOpc_003, Me.mnuPtoOpc_004})
        Me.mnuOpc1.Name = "mnuOpc1"
        Me.mnuOpc1.Size = New System.Drawing.Size(97, 20)
        Me.mnuOpc1.Text = "&Ponto Eletrônico"
        '
        'mnuPtoOpc_001
        '
        Me.mnuPtoOpc_001.Enabled = False
        Me.mnuPtoOpc_001.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuPtoOpc_001.Name = "mnuPtoOpc_001"
        Me.mnuPtoOpc_001.Size = New System.Drawing.Size(176, 22)
        Me.mnuPtoOpc_001.Text = "Cadastra &Empresa"
        Me.mnuPtoOpc_001.Visible = False
        '
        'mnuPtoOpc_002
        '
        Me.mnuPtoOpc_002.Enabled = False
        Me.mnuPtoOpc_002.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuPtoOpc_002.Name = "mnuPtoOpc_002"
        Me.mnuPtoOpc_002.Size = New System.Drawing.Size(176, 22)
        Me.mnuPtoOpc_002.Text = "Cadastra &Colaborador"
        Me.mnuPtoOpc_002.Visible = False
        '
        'mnuPtoOpc_003
        '
        Me.mnuPtoOpc_003.Enabled = False
        Me.mnuPtoOpc_003.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuPtoOpc_003.Name = "mnuPtoOpc_003"
        Me.mnuPtoOpc_003.Size = New System.Drawing.Size(176, 22)
        Me.mnuPtoOpc_003.Text = "Coleta &Manual"
        Me.mnuPtoOpc_003.Visible = False
        '
        'mnuPtoOpc_004
        '
        Me.mnuPtoOpc_004.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuPtoOpc_004.Name = "mnuPtoOpc_004"
        Me.mnuPtoOpc_004.Size = New System.Drawing.Size(176, 22)
        Me.mnuPtoOpc_004.Text = "&Importação"
        '
        'mnuOpc2
        '
        Me.mnuOpc2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAjusteHora_001, Me.mnuAjusteHora_002, Me.mnuAjusteHora_003})
        Me.mnuOpc2.Enabled = False
        Me.mnuOpc2.Name = "mnuOpc2"
        Me.mnuOpc2.Size = New System.Drawing.Size(120, 20)
        Me.mnuOpc2.Text = "Ajustes Horários REP"
        Me.mnuOpc2.Visible = False
        '
        'mnuAjusteHora_001
        '
        Me.mnuAjusteHora_001.Enabled = False
        Me.mnuAjusteHora_001.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuAjusteHora_001.Name = "mnuAjusteHora_001"
        Me.mnuAjusteHora_001.Size = New System.Drawing.Size(154, 22)
        Me.mnuAjusteHora_001.Text = "Ajusta Horário"
        '
        'mnuAjusteHora_002
        '
        Me.mnuAjusteHora_002.Enabled = False
        Me.mnuAjusteHora_002.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuAjusteHora_002.Name = "mnuAjusteHora_002"
        Me.mnuAjusteHora_002.Size = New System.Drawing.Size(154, 22)
        Me.mnuAjusteHora_002.Text = "Horário de Verão"
        '
        'mnuAjusteHora_003
        '
        Me.mnuAjusteHora_003.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuAjusteHora_003.Name = "mnuAjusteHora_003"
        Me.mnuAjusteHora_003.Size = New System.Drawing.Size(154, 22)
        Me.mnuAjusteHora_003.Text = "Fuso Horário"
        '
        'mnuAjuda
        '
        Me.mnuAjuda.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAjuOpc_001})
        Me.mnuAjuda.Name = "mnuAjuda"
        Me.mnuAjuda.Size = New System.Drawing.Size(46, 20)
        Me.mnuAjuda.Text = "Aj&uda"
        '
        'mnuAjuOpc_001
        '
        Me.mnuAjuOpc_001.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuAjuOpc_001.Name = "mnuAjuOpc_001"
        Me.mnuAjuOpc_001.Size = New System.Drawing.Size(167, 22)
        Me.mnuAjuOpc_001.Text = "&Sobre o programa..."
        '
        'MDICustom
        '
        Me.BackColor = System.Drawing.SystemColors.Desktop
        Me.ClientSize = New System.Drawing.Size(585, 321)
        Me.Controls.Add(Me.stBar)
        Me.Controls.Add(Me.picSelEmp)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.stBar_Control)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(38, 117)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "MDICustom"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Integração Ponto Eletrônico"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.Controls.SetChildIndex(Me.stBar_Control, 0)
        Me.Controls.SetChildIndex(Me.MenuStrip1, 0)
        Me.Controls.SetChildIndex(Me.picSelEmp, 0)
        Me.Controls.SetChildIndex(Me.stBar, 0)
        CType(Me.picSelEmp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.picSelEmp.ResumeLayout(False)
        CType(Me.stBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.stBar_Control.ResumeLayout(False)
        Me.stBar_Control.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents picSelEmp As VBLibrary.VB6PictureBox
    Public WithEvents cbEmpresa As VBLibrary.VB6ComboBox
    Public WithEvents cmdFechaPic As VBLibrary.VB6CommandButton
    Public WithEvents lblSelEmp As VBLibrary.VB6Label
    Public WithEvents stBar As VBLibrary.VB6StatusBar
    Public WithEvents MenuStrip1 As VBLibrary.VB6MainMenu
    Public WithEvents mnuArquivo As VBLibrary.VB6Menu
    Public WithEvents mnuArqSelEmp_000 As VBLibrary.VB6Menu
    Public WithEvents mnuArqOpc_001 As VBLibrary.VB6Menu
    Public WithEvents mnuOpc1 As VBLibrary.VB6Menu
    Public WithEvents mnuPtoOpc_001 As VBLibrary.VB6Menu
    Public WithEvents mnuPtoOpc_002 As VBLibrary.VB6Menu
    Public WithEvents mnuPtoOpc_003 As VBLibrary.VB6Menu
    Public WithEvents mnuPtoOpc_004 As VBLibrary.VB6Menu
    Public WithEvents mnuOpc2 As VBLibrary.VB6Menu
    Public WithEvents mnuAjusteHora_001 As VBLibrary.VB6Menu
    Public WithEvents mnuAjusteHora_002 As VBLibrary.VB6Menu
    Public WithEvents mnuAjusteHora_003 As VBLibrary.VB6Menu
    Public WithEvents mnuAjuda As VBLibrary.VB6Menu
    Public WithEvents mnuAjuOpc_001 As VBLibrary.VB6Menu
    Public WithEvents stBar_Control As System.Windows.Forms.StatusStrip
    Public WithEvents stBar_Panel1 As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents stBar_Panel2 As System.Windows.Forms.ToolStripStatusLabel
End Class
