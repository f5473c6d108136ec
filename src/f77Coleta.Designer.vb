<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class f77Coleta
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponents()
	End Sub

	<System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub InitializeComponents()
		Me.ObjectIsInitializing = True
		InitializeComponent()
		Me.ObjectIsInitializing = False
	End Sub

	<System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing Then
				If components IsNot Nothing Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.cmdColeta = New VBLibrary.VB6CommandButton
		Me.stBar = New VBLibrary.VB6StatusBar
		Me.opNSR = New VBLibrary.VB6OptionButton
		Me.opData = New VBLibrary.VB6OptionButton
		Me.frmNSR = New VBLibrary.VB6Frame
		Me.txNSRfim = New VBLibrary.VB6TextBox
		Me.txNSRinicio = New VBLibrary.VB6TextBox
		Me.Label4 = New VBLibrary.VB6Label
		Me.Label3 = New VBLibrary.VB6Label
		Me.Frame3 = New VBLibrary.VB6Frame
		Me.cbRelogio = New VBLibrary.VB6ComboBox
		Me.frmData = New VBLibrary.VB6Frame
		Me.CRDater2 = New CRDater80.CRDater
		Me.CRDater1 = New CRDater80.CRDater
		Me.mskInicio = New VBLibrary.VB6MaskEdBox
		Me.mskFim = New VBLibrary.VB6MaskEdBox
		Me.Label1 = New VBLibrary.VB6Label
		Me.Label2 = New VBLibrary.VB6Label
		Me.picTitulo = New VBLibrary.VB6PictureBox
		Me.lblTitulo = New VBLibrary.VB6Label
		Me.lblSubtitulo = New VBLibrary.VB6Label
		Me.CRTBAR1 = New CRToolBar80.CRTBAR
		Me.stBar_Control = New System.Windows.Forms.StatusStrip
		Me.stBar_Panel1 = New System.Windows.Forms.ToolStripStatusLabel
		CType(Me.stBar, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.frmNSR.SuspendLayout()
		Me.Frame3.SuspendLayout()
		Me.frmData.SuspendLayout()
		CType(Me.picTitulo, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.picTitulo.SuspendLayout()
		Me.SuspendLayout()
		'
		'cmdColeta
		'
		Me.cmdColeta.BackColor = System.Drawing.SystemColors.Control
		Me.cmdColeta.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdColeta.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdColeta.Location = New System.Drawing.Point(320, 312)
		Me.cmdColeta.Name = "cmdColeta"
		Me.cmdColeta.Size = New System.Drawing.Size(81, 21)
		Me.cmdColeta.TabIndex = 21
		Me.cmdColeta.Text = "&Coleta"
		'
		'stBar
		'
		Me.stBar.Location = New System.Drawing.Point(0, 344)
		Me.stBar.Name = "stBar"
		Me.stBar.SimpleText = ""
		Me.stBar.Size = New System.Drawing.Size(2, 2)
		Me.stBar.StatusStrip = Me.stBar_Control
		Me.stBar_Control.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.stBar_Panel1})
		'
		'opNSR
		'
		Me.opNSR.BackColor = System.Drawing.SystemColors.Control
		Me.opNSR.Caption = "NSR"
		Me.opNSR.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.opNSR.ForeColor = System.Drawing.SystemColors.ControlText
		Me.opNSR.Location = New System.Drawing.Point(216, 184)
		Me.opNSR.Name = "opNSR"
		Me.opNSR.Size = New System.Drawing.Size(121, 17)
		Me.opNSR.TabIndex = 19
		Me.opNSR.TabStop = True
		'
		'opData
		'
		Me.opData.BackColor = System.Drawing.SystemColors.Control
		Me.opData.Caption = "Data"
		Me.opData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.opData.ForeColor = System.Drawing.SystemColors.ControlText
		Me.opData.Location = New System.Drawing.Point(24, 184)
		Me.opData.Name = "opData"
		Me.opData.Size = New System.Drawing.Size(113, 17)
		Me.opData.TabIndex = 18
		Me.opData.TabStop = True
		Me.opData.Value = True
		'
		'frmNSR
		'
		Me.frmNSR.BackColor = System.Drawing.SystemColors.Control
		Me.frmNSR.Enabled = False
		Me.frmNSR.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.frmNSR.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frmNSR.Location = New System.Drawing.Point(208, 208)
		Me.frmNSR.Name = "frmNSR"
		Me.frmNSR.Size = New System.Drawing.Size(193, 89)
		Me.frmNSR.TabIndex = 13
		Me.frmNSR.Text = "Intervalo de NSR"
		'
		'txNSRfim
		'
		Me.txNSRfim.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txNSRfim.Location = New System.Drawing.Point(64, 56)
		Me.txNSRfim.MaxLength = 9
		Me.txNSRfim.Name = "txNSRfim"
		Me.txNSRfim.Size = New System.Drawing.Size(105, 21)
		Me.txNSRfim.TabIndex = 17
		'
		'txNSRinicio
		'
		Me.txNSRinicio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txNSRinicio.Location = New System.Drawing.Point(64, 24)
		Me.txNSRinicio.MaxLength = 9
		Me.txNSRinicio.Name = "txNSRinicio"
		Me.txNSRinicio.Size = New System.Drawing.Size(105, 21)
		Me.txNSRinicio.TabIndex = 16
		'
		'Label4
		'
		Me.Label4.AutoSize = True
		Me.Label4.BackColor = System.Drawing.SystemColors.Control
		Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label4.Location = New System.Drawing.Point(16, 28)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(25, 13)
		Me.Label4.TabIndex = 15
		Me.Label4.Text = "Inicio"
		'
		'Label3
		'
		Me.Label3.AutoSize = True
		Me.Label3.BackColor = System.Drawing.SystemColors.Control
		Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label3.Location = New System.Drawing.Point(25, 60)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(16, 13)
		Me.Label3.TabIndex = 14
		Me.Label3.Text = "Fim"
		'
		'Frame3
		'
		Me.Frame3.BackColor = System.Drawing.SystemColors.Control
		Me.Frame3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame3.Location = New System.Drawing.Point(16, 96)
		Me.Frame3.Name = "Frame3"
		Me.Frame3.Size = New System.Drawing.Size(385, 73)
		Me.Frame3.TabIndex = 11
		Me.Frame3.Text = "Equipamento"
		'
		'cbRelogio
		'
		Me.cbRelogio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cbRelogio.Location = New System.Drawing.Point(16, 32)
		Me.cbRelogio.Name = "cbRelogio"
		Me.cbRelogio.Size = New System.Drawing.Size(353, 21)
		Me.cbRelogio.Style = VBLibrary.VBRUN.ComboBoxConstants.vbComboDropdownList
		Me.cbRelogio.TabIndex = 12
		'
		'frmData
		'
		Me.frmData.BackColor = System.Drawing.SystemColors.Control
		Me.frmData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.frmData.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frmData.Location = New System.Drawing.Point(16, 208)
		Me.frmData.Name = "frmData"
		Me.frmData.Size = New System.Drawing.Size(169, 89)
		Me.frmData.TabIndex = 4
		Me.frmData.Text = "Intervalo de Importação"
		'
		'CRDater2
		'
		Me.CRDater2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CRDater2.Location = New System.Drawing.Point(144, 59)
		Me.CRDater2.Name = "CRDater2"
		Me.CRDater2.Size = New System.Drawing.Size(19, 19)
		'
		'CRDater1
		'
		Me.CRDater1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CRDater1.Location = New System.Drawing.Point(144, 27)
		Me.CRDater1.Name = "CRDater1"
		Me.CRDater1.Size = New System.Drawing.Size(19, 19)
		'
		'mskInicio
		'
		Me.mskInicio.AllowPromptAsInput = False
		Me.mskInicio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.mskInicio.Location = New System.Drawing.Point(56, 24)
		Me.mskInicio.Mask = "##/##/####"
		Me.mskInicio.Name = "mskInicio"
		Me.mskInicio.PromptChar = "_"
		Me.mskInicio.ResetOnPrompt = False
		Me.mskInicio.ResetOnSpace = False
		Me.mskInicio.Size = New System.Drawing.Size(81, 21)
		Me.mskInicio.TabIndex = 7
		Me.mskInicio.TextMaskFormat = System.Windows.Forms.MaskFormat.IncludePromptAndLiterals
		'
		'mskFim
		'
		Me.mskFim.AllowPromptAsInput = False
		Me.mskFim.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.mskFim.Location = New System.Drawing.Point(56, 56)
		Me.mskFim.Mask = "##/##/####"
		Me.mskFim.Name = "mskFim"
		Me.mskFim.PromptChar = "_"
		Me.mskFim.ResetOnPrompt = False
		Me.mskFim.ResetOnSpace = False
		Me.mskFim.Size = New System.Drawing.Size(81, 21)
		Me.mskFim.TabIndex = 8
		Me.mskFim.TextMaskFormat = System.Windows.Forms.MaskFormat.IncludePromptAndLiterals
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Location = New System.Drawing.Point(16, 28)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(25, 13)
		Me.Label1.TabIndex = 10
		Me.Label1.Text = "Inicio"
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.BackColor = System.Drawing.SystemColors.Control
		Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label2.Location = New System.Drawing.Point(25, 60)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(16, 13)
		Me.Label2.TabIndex = 9
		Me.Label2.Text = "Fim"
		'
		'picTitulo
		'
		Me.picTitulo.Align = VBLibrary.VBRUN.AlignConstants.vbAlignTop
		Me.picTitulo.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
		Me.picTitulo.BackColor = System.Drawing.SystemColors.HighlightText
		Me.picTitulo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
		Me.picTitulo.BorderStyle = VBLibrary.VB6BorderStyleConstants.FixedSingle
		Me.picTitulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.picTitulo.Location = New System.Drawing.Point(0, 0)
		Me.picTitulo.Name = "picTitulo"
		Me.picTitulo.Size = New System.Drawing.Size(416, 49)
		Me.picTitulo.TabIndex = 0
		'
		'lblTitulo
		'
		Me.lblTitulo.AutoSize = True
		Me.lblTitulo.BackColor = System.Drawing.SystemColors.Control
		Me.lblTitulo.BackStyle = VBLibrary.VB6BackStyleConstants.Transparent
		Me.lblTitulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblTitulo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblTitulo.Location = New System.Drawing.Point(12, 8)
		Me.lblTitulo.Name = "lblTitulo"
		Me.lblTitulo.Size = New System.Drawing.Size(82, 13)
		Me.lblTitulo.TabIndex = 2
		Me.lblTitulo.Text = "Coleta Manual"
		'
		'lblSubtitulo
		'
		Me.lblSubtitulo.AutoSize = True
		Me.lblSubtitulo.BackColor = System.Drawing.SystemColors.Control
		Me.lblSubtitulo.BackStyle = VBLibrary.VB6BackStyleConstants.Transparent
		Me.lblSubtitulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblSubtitulo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblSubtitulo.Location = New System.Drawing.Point(28, 28)
		Me.lblSubtitulo.Name = "lblSubtitulo"
		Me.lblSubtitulo.Size = New System.Drawing.Size(203, 13)
		Me.lblSubtitulo.TabIndex = 1
		Me.lblSubtitulo.Text = "Coleta Manual das Marcações Registradas"
		'
		'CRTBAR1
		'
		Me.CRTBAR1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CRTBAR1.Location = New System.Drawing.Point(0, 49)
		Me.CRTBAR1.Name = "CRTBAR1"
		Me.CRTBAR1.Size = New System.Drawing.Size(416, 39)
		'
		'stBar_Control
		'
		Me.stBar_Control.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.stBar_Control.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.stBar_Control.Location = New System.Drawing.Point(0, 344)
		Me.stBar_Control.Name = "stBar_Control"
		Me.stBar_Control.ShowItemToolTips = True
		Me.stBar_Control.Size = New System.Drawing.Size(416, 25)
		Me.stBar_Control.TabIndex = 20
		'
		'stBar_Panel1
		'
		Me.stBar_Panel1.AutoSize = False
		Me.stBar_Panel1.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
					 Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
					 Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
		Me.stBar_Panel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
		Me.stBar_Panel1.DoubleClickEnabled = True
		Me.stBar_Panel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.stBar_Panel1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.stBar_Panel1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.stBar_Panel1.Name = "stBar_Panel1"
		Me.stBar_Panel1.Size = New System.Drawing.Size(414, 14)
		Me.stBar_Panel1.Tag = "AutoSize" & Global.Microsoft.VisualBasic.ChrW(13) & "1" & Global.Microsoft.VisualBasic.ChrW(10)
		Me.stBar_Panel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'f77Coleta
		'
		Me.BorderStyle = VBLibrary.VBRUN.FormBorderStyleConstants.vbFixedSingle
		Me.ClientSize = New System.Drawing.Size(416, 369)
		Me.Location = New System.Drawing.Point(0, 4)
		Me.MDIChild = True
		Me.MaxButton = False
		Me.MinButton = False
		Me.Name = "f77Coleta"
		Me.StartUpPosition = VBLibrary.VBRUN.StartUpPositionConstants.vbStartUpManual
		Me.Text = "Coleta"
		Me.Controls.Add(Me.cmdColeta)
		Me.Controls.Add(Me.stBar)
		Me.Controls.Add(Me.opNSR)
		Me.Controls.Add(Me.opData)
		Me.Controls.Add(Me.frmNSR)
		Me.frmNSR.Controls.Add(Me.txNSRfim)
		Me.frmNSR.Controls.Add(Me.txNSRinicio)
		Me.frmNSR.Controls.Add(Me.Label4)
		Me.frmNSR.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.Frame3)
		Me.Frame3.Controls.Add(Me.cbRelogio)
		Me.Controls.Add(Me.frmData)
		Me.frmData.Controls.Add(Me.CRDater2)
		Me.frmData.Controls.Add(Me.CRDater1)
		Me.frmData.Controls.Add(Me.mskInicio)
		Me.frmData.Controls.Add(Me.mskFim)
		Me.frmData.Controls.Add(Me.Label1)
		Me.frmData.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.picTitulo)
		Me.picTitulo.Controls.Add(Me.lblTitulo)
		Me.picTitulo.Controls.Add(Me.lblSubtitulo)
		Me.Controls.Add(Me.CRTBAR1)
		Me.Controls.Add(Me.stBar_Control)
		Me.Controls.SetChildIndex(Me.picTitulo, 0)
		Me.Controls.SetChildIndex(Me.stBar, 0)
		CType(Me.stBar, System.ComponentModel.ISupportInitialize).EndInit()
		Me.frmNSR.ResumeLayout(False)
		Me.Frame3.ResumeLayout(False)
		Me.frmData.ResumeLayout(False)
		CType(Me.picTitulo, System.ComponentModel.ISupportInitialize).EndInit()
		Me.picTitulo.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Public WithEvents cmdColeta As VBLibrary.VB6CommandButton
	Public WithEvents stBar As VBLibrary.VB6StatusBar
	Public WithEvents opNSR As VBLibrary.VB6OptionButton
	Public WithEvents opData As VBLibrary.VB6OptionButton
	Public WithEvents frmNSR As VBLibrary.VB6Frame
	Public WithEvents txNSRfim As VBLibrary.VB6TextBox
	Public WithEvents txNSRinicio As VBLibrary.VB6TextBox
	Public WithEvents Label4 As VBLibrary.VB6Label
	Public WithEvents Label3 As VBLibrary.VB6Label
	Public WithEvents Frame3 As VBLibrary.VB6Frame
	Public WithEvents cbRelogio As VBLibrary.VB6ComboBox
	Public WithEvents frmData As VBLibrary.VB6Frame
	Public WithEvents CRDater2 As CRDater80.CRDater
	Public WithEvents CRDater1 As CRDater80.CRDater
	Public WithEvents mskInicio As VBLibrary.VB6MaskEdBox
	Public WithEvents mskFim As VBLibrary.VB6MaskEdBox
	Public WithEvents Label1 As VBLibrary.VB6Label
	Public WithEvents Label2 As VBLibrary.VB6Label
	Public WithEvents picTitulo As VBLibrary.VB6PictureBox
	Public WithEvents lblTitulo As VBLibrary.VB6Label
	Public WithEvents lblSubtitulo As VBLibrary.VB6Label
	Public WithEvents CRTBAR1 As CRToolBar80.CRTBAR
    Public WithEvents stBar_Control As System.Windows.Forms.StatusStrip
    Public WithEvents stBar_Panel1 As System.Windows.Forms.ToolStripStatusLabel
#End Region 
End Class
