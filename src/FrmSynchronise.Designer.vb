<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FrmSynchronise
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		InitializePicture1()
		InitializeLblProgress()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip


    Public WithEvents Animation1 As System.Windows.Forms.PictureBox
    Public WithEvents PrgProgress As System.Windows.Forms.ProgressBar
    Private WithEvents _StatusBar1_Panel1 As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents StatusBar1 As System.Windows.Forms.StatusStrip
    Private WithEvents _Picture1_12 As System.Windows.Forms.PictureBox
    Private WithEvents _Picture1_11 As System.Windows.Forms.PictureBox
    Private WithEvents _Picture1_10 As System.Windows.Forms.PictureBox
    Private WithEvents _Picture1_9 As System.Windows.Forms.PictureBox
    Private WithEvents _Picture1_8 As System.Windows.Forms.PictureBox
    Private WithEvents _Picture1_7 As System.Windows.Forms.PictureBox
    Private WithEvents _Picture1_6 As System.Windows.Forms.PictureBox
    Private WithEvents _Picture1_5 As System.Windows.Forms.PictureBox
    Private WithEvents _Picture1_4 As System.Windows.Forms.PictureBox
    Private WithEvents _Picture1_3 As System.Windows.Forms.PictureBox
    Private WithEvents _Picture1_2 As System.Windows.Forms.PictureBox
    Private WithEvents _Picture1_1 As System.Windows.Forms.PictureBox
    Private WithEvents _Picture1_0 As System.Windows.Forms.PictureBox
    Public WithEvents CmdCancel As System.Windows.Forms.Button
    Private WithEvents _lblProgress_12 As System.Windows.Forms.Label
    Private WithEvents _lblProgress_11 As System.Windows.Forms.Label
    Private WithEvents _lblProgress_10 As System.Windows.Forms.Label
    Private WithEvents _lblProgress_9 As System.Windows.Forms.Label
    Private WithEvents _lblProgress_8 As System.Windows.Forms.Label
    Private WithEvents _lblProgress_7 As System.Windows.Forms.Label
    Private WithEvents _lblProgress_6 As System.Windows.Forms.Label
    Private WithEvents _lblProgress_5 As System.Windows.Forms.Label
    Private WithEvents _lblProgress_4 As System.Windows.Forms.Label
    Private WithEvents _lblProgress_3 As System.Windows.Forms.Label
    Private WithEvents _lblProgress_2 As System.Windows.Forms.Label
    Private WithEvents _lblProgress_1 As System.Windows.Forms.Label
    Private WithEvents _lblProgress_0 As System.Windows.Forms.Label
    Public Picture1(12) As System.Windows.Forms.PictureBox
    Public LblProgress(12) As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSynchronise))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Animation1 = New System.Windows.Forms.PictureBox
        Me.PrgProgress = New System.Windows.Forms.ProgressBar
        Me.StatusBar1 = New System.Windows.Forms.StatusStrip
        Me._StatusBar1_Panel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me._Picture1_12 = New System.Windows.Forms.PictureBox
        Me._Picture1_11 = New System.Windows.Forms.PictureBox
        Me._Picture1_10 = New System.Windows.Forms.PictureBox
        Me._Picture1_9 = New System.Windows.Forms.PictureBox
        Me._Picture1_8 = New System.Windows.Forms.PictureBox
        Me._Picture1_7 = New System.Windows.Forms.PictureBox
        Me._Picture1_6 = New System.Windows.Forms.PictureBox
        Me._Picture1_5 = New System.Windows.Forms.PictureBox
        Me._Picture1_4 = New System.Windows.Forms.PictureBox
        Me._Picture1_3 = New System.Windows.Forms.PictureBox
        Me._Picture1_2 = New System.Windows.Forms.PictureBox
        Me._Picture1_1 = New System.Windows.Forms.PictureBox
        Me._Picture1_0 = New System.Windows.Forms.PictureBox
        Me.CmdCancel = New System.Windows.Forms.Button
        Me._lblProgress_12 = New System.Windows.Forms.Label
        Me._lblProgress_11 = New System.Windows.Forms.Label
        Me._lblProgress_10 = New System.Windows.Forms.Label
        Me._lblProgress_9 = New System.Windows.Forms.Label
        Me._lblProgress_8 = New System.Windows.Forms.Label
        Me._lblProgress_7 = New System.Windows.Forms.Label
        Me._lblProgress_6 = New System.Windows.Forms.Label
        Me._lblProgress_5 = New System.Windows.Forms.Label
        Me._lblProgress_4 = New System.Windows.Forms.Label
        Me._lblProgress_3 = New System.Windows.Forms.Label
        Me._lblProgress_2 = New System.Windows.Forms.Label
        Me._lblProgress_1 = New System.Windows.Forms.Label
        Me._lblProgress_0 = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.Animation1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusBar1.SuspendLayout()
        CType(Me._Picture1_12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Picture1_0, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Animation1
        '
        Me.Animation1.Location = New System.Drawing.Point(80, 11)
        Me.Animation1.Name = "Animation1"
        Me.Animation1.Size = New System.Drawing.Size(322, 59)
        Me.Animation1.TabIndex = 29
        Me.Animation1.TabStop = False
        '
        'PrgProgress
        '
        Me.PrgProgress.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PrgProgress.Location = New System.Drawing.Point(0, 434)
        Me.PrgProgress.Name = "PrgProgress"
        Me.PrgProgress.Size = New System.Drawing.Size(436, 17)
        Me.PrgProgress.TabIndex = 28
        '
        'StatusBar1
        '
        Me.StatusBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusBar1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._StatusBar1_Panel1})
        Me.StatusBar1.Location = New System.Drawing.Point(0, 451)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Size = New System.Drawing.Size(436, 22)
        Me.StatusBar1.TabIndex = 27
        '
        '_StatusBar1_Panel1
        '
        Me._StatusBar1_Panel1.AutoSize = False
        Me._StatusBar1_Panel1.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._StatusBar1_Panel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._StatusBar1_Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me._StatusBar1_Panel1.Name = "_StatusBar1_Panel1"
        Me._StatusBar1_Panel1.Size = New System.Drawing.Size(400, 22)
        Me._StatusBar1_Panel1.Text = "Connecting..."
        Me._StatusBar1_Panel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_Picture1_12
        '
        Me._Picture1_12.BackColor = System.Drawing.SystemColors.Control
        Me._Picture1_12.Cursor = System.Windows.Forms.Cursors.Default
        Me._Picture1_12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Picture1_12.Image = CType(resources.GetObject("_Picture1_12.Image"), System.Drawing.Image)
        Me._Picture1_12.Location = New System.Drawing.Point(15, 380)
        Me._Picture1_12.Name = "_Picture1_12"
        Me._Picture1_12.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_12.TabIndex = 26
        Me._Picture1_12.TabStop = False
        '
        '_Picture1_11
        '
        Me._Picture1_11.BackColor = System.Drawing.SystemColors.Control
        Me._Picture1_11.Cursor = System.Windows.Forms.Cursors.Default
        Me._Picture1_11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Picture1_11.Image = CType(resources.GetObject("_Picture1_11.Image"), System.Drawing.Image)
        Me._Picture1_11.Location = New System.Drawing.Point(15, 355)
        Me._Picture1_11.Name = "_Picture1_11"
        Me._Picture1_11.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_11.TabIndex = 25
        Me._Picture1_11.TabStop = False
        '
        '_Picture1_10
        '
        Me._Picture1_10.BackColor = System.Drawing.SystemColors.Control
        Me._Picture1_10.Cursor = System.Windows.Forms.Cursors.Default
        Me._Picture1_10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Picture1_10.Image = CType(resources.GetObject("_Picture1_10.Image"), System.Drawing.Image)
        Me._Picture1_10.Location = New System.Drawing.Point(15, 330)
        Me._Picture1_10.Name = "_Picture1_10"
        Me._Picture1_10.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_10.TabIndex = 24
        Me._Picture1_10.TabStop = False
        '
        '_Picture1_9
        '
        Me._Picture1_9.BackColor = System.Drawing.SystemColors.Control
        Me._Picture1_9.Cursor = System.Windows.Forms.Cursors.Default
        Me._Picture1_9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Picture1_9.Image = CType(resources.GetObject("_Picture1_9.Image"), System.Drawing.Image)
        Me._Picture1_9.Location = New System.Drawing.Point(15, 305)
        Me._Picture1_9.Name = "_Picture1_9"
        Me._Picture1_9.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_9.TabIndex = 23
        Me._Picture1_9.TabStop = False
        '
        '_Picture1_8
        '
        Me._Picture1_8.BackColor = System.Drawing.SystemColors.Control
        Me._Picture1_8.Cursor = System.Windows.Forms.Cursors.Default
        Me._Picture1_8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Picture1_8.Image = CType(resources.GetObject("_Picture1_8.Image"), System.Drawing.Image)
        Me._Picture1_8.Location = New System.Drawing.Point(15, 280)
        Me._Picture1_8.Name = "_Picture1_8"
        Me._Picture1_8.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_8.TabIndex = 22
        Me._Picture1_8.TabStop = False
        '
        '_Picture1_7
        '
        Me._Picture1_7.BackColor = System.Drawing.SystemColors.Control
        Me._Picture1_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._Picture1_7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Picture1_7.Image = CType(resources.GetObject("_Picture1_7.Image"), System.Drawing.Image)
        Me._Picture1_7.Location = New System.Drawing.Point(15, 255)
        Me._Picture1_7.Name = "_Picture1_7"
        Me._Picture1_7.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_7.TabIndex = 21
        Me._Picture1_7.TabStop = False
        '
        '_Picture1_6
        '
        Me._Picture1_6.BackColor = System.Drawing.SystemColors.Control
        Me._Picture1_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._Picture1_6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Picture1_6.Image = CType(resources.GetObject("_Picture1_6.Image"), System.Drawing.Image)
        Me._Picture1_6.Location = New System.Drawing.Point(15, 230)
        Me._Picture1_6.Name = "_Picture1_6"
        Me._Picture1_6.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_6.TabIndex = 20
        Me._Picture1_6.TabStop = False
        '
        '_Picture1_5
        '
        Me._Picture1_5.BackColor = System.Drawing.SystemColors.Control
        Me._Picture1_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._Picture1_5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Picture1_5.Image = CType(resources.GetObject("_Picture1_5.Image"), System.Drawing.Image)
        Me._Picture1_5.Location = New System.Drawing.Point(15, 205)
        Me._Picture1_5.Name = "_Picture1_5"
        Me._Picture1_5.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_5.TabIndex = 19
        Me._Picture1_5.TabStop = False
        '
        '_Picture1_4
        '
        Me._Picture1_4.BackColor = System.Drawing.SystemColors.Control
        Me._Picture1_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._Picture1_4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Picture1_4.Image = CType(resources.GetObject("_Picture1_4.Image"), System.Drawing.Image)
        Me._Picture1_4.Location = New System.Drawing.Point(15, 180)
        Me._Picture1_4.Name = "_Picture1_4"
        Me._Picture1_4.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_4.TabIndex = 18
        Me._Picture1_4.TabStop = False
        '
        '_Picture1_3
        '
        Me._Picture1_3.BackColor = System.Drawing.SystemColors.Control
        Me._Picture1_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._Picture1_3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Picture1_3.Image = CType(resources.GetObject("_Picture1_3.Image"), System.Drawing.Image)
        Me._Picture1_3.Location = New System.Drawing.Point(15, 155)
        Me._Picture1_3.Name = "_Picture1_3"
        Me._Picture1_3.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_3.TabIndex = 17
        Me._Picture1_3.TabStop = False
        '
        '_Picture1_2
        '
        Me._Picture1_2.BackColor = System.Drawing.SystemColors.Control
        Me._Picture1_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._Picture1_2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Picture1_2.Image = CType(resources.GetObject("_Picture1_2.Image"), System.Drawing.Image)
        Me._Picture1_2.Location = New System.Drawing.Point(15, 130)
        Me._Picture1_2.Name = "_Picture1_2"
        Me._Picture1_2.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_2.TabIndex = 16
        Me._Picture1_2.TabStop = False
        '
        '_Picture1_1
        '
        Me._Picture1_1.BackColor = System.Drawing.SystemColors.Control
        Me._Picture1_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._Picture1_1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Picture1_1.Image = CType(resources.GetObject("_Picture1_1.Image"), System.Drawing.Image)
        Me._Picture1_1.Location = New System.Drawing.Point(15, 105)
        Me._Picture1_1.Name = "_Picture1_1"
        Me._Picture1_1.Size = New System.Drawing.Size(23, 23)
        Me._Picture1_1.TabIndex = 15
        Me._Picture1_1.TabStop = False
        '
        '_Picture1_0
        '
        Me._Picture1_0.BackColor = System.Drawing.SystemColors.Control
        Me._Picture1_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._Picture1_0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._Picture1_0.Image = CType(resources.GetObject("_Picture1_0.Image"), System.Drawing.Image)
        Me._Picture1_0.Location = New System.Drawing.Point(15, 80)
        Me._Picture1_0.Name = "_Picture1_0"
        Me._Picture1_0.Size = New System.Drawing.Size(22, 23)
        Me._Picture1_0.TabIndex = 14
        Me._Picture1_0.TabStop = False
        '
        'CmdCancel
        '
        Me.CmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.CmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdCancel.Location = New System.Drawing.Point(336, 402)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdCancel.Size = New System.Drawing.Size(88, 26)
        Me.CmdCancel.TabIndex = 8
        Me.CmdCancel.Text = "Cancel"
        Me.CmdCancel.UseVisualStyleBackColor = True
        '
        '_lblProgress_12
        '
        Me._lblProgress_12.BackColor = System.Drawing.SystemColors.Control
        Me._lblProgress_12.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgress_12.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_12.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblProgress_12.Location = New System.Drawing.Point(40, 380)
        Me._lblProgress_12.Name = "_lblProgress_12"
        Me._lblProgress_12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgress_12.Size = New System.Drawing.Size(381, 20)
        Me._lblProgress_12.TabIndex = 13
        '
        '_lblProgress_11
        '
        Me._lblProgress_11.BackColor = System.Drawing.SystemColors.Control
        Me._lblProgress_11.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgress_11.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_11.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblProgress_11.Location = New System.Drawing.Point(40, 355)
        Me._lblProgress_11.Name = "_lblProgress_11"
        Me._lblProgress_11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgress_11.Size = New System.Drawing.Size(381, 20)
        Me._lblProgress_11.TabIndex = 12
        '
        '_lblProgress_10
        '
        Me._lblProgress_10.BackColor = System.Drawing.SystemColors.Control
        Me._lblProgress_10.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgress_10.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_10.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblProgress_10.Location = New System.Drawing.Point(40, 330)
        Me._lblProgress_10.Name = "_lblProgress_10"
        Me._lblProgress_10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgress_10.Size = New System.Drawing.Size(381, 20)
        Me._lblProgress_10.TabIndex = 11
        '
        '_lblProgress_9
        '
        Me._lblProgress_9.BackColor = System.Drawing.SystemColors.Control
        Me._lblProgress_9.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgress_9.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_9.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblProgress_9.Location = New System.Drawing.Point(40, 305)
        Me._lblProgress_9.Name = "_lblProgress_9"
        Me._lblProgress_9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgress_9.Size = New System.Drawing.Size(381, 20)
        Me._lblProgress_9.TabIndex = 10
        '
        '_lblProgress_8
        '
        Me._lblProgress_8.BackColor = System.Drawing.SystemColors.Control
        Me._lblProgress_8.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgress_8.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_8.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblProgress_8.Location = New System.Drawing.Point(40, 280)
        Me._lblProgress_8.Name = "_lblProgress_8"
        Me._lblProgress_8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgress_8.Size = New System.Drawing.Size(381, 20)
        Me._lblProgress_8.TabIndex = 9
        '
        '_lblProgress_7
        '
        Me._lblProgress_7.BackColor = System.Drawing.SystemColors.Control
        Me._lblProgress_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgress_7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_7.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblProgress_7.Location = New System.Drawing.Point(40, 255)
        Me._lblProgress_7.Name = "_lblProgress_7"
        Me._lblProgress_7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgress_7.Size = New System.Drawing.Size(381, 20)
        Me._lblProgress_7.TabIndex = 7
        '
        '_lblProgress_6
        '
        Me._lblProgress_6.BackColor = System.Drawing.SystemColors.Control
        Me._lblProgress_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgress_6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblProgress_6.Location = New System.Drawing.Point(40, 230)
        Me._lblProgress_6.Name = "_lblProgress_6"
        Me._lblProgress_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgress_6.Size = New System.Drawing.Size(381, 20)
        Me._lblProgress_6.TabIndex = 6
        '
        '_lblProgress_5
        '
        Me._lblProgress_5.BackColor = System.Drawing.SystemColors.Control
        Me._lblProgress_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgress_5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblProgress_5.Location = New System.Drawing.Point(40, 205)
        Me._lblProgress_5.Name = "_lblProgress_5"
        Me._lblProgress_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgress_5.Size = New System.Drawing.Size(381, 20)
        Me._lblProgress_5.TabIndex = 5
        '
        '_lblProgress_4
        '
        Me._lblProgress_4.BackColor = System.Drawing.SystemColors.Control
        Me._lblProgress_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgress_4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblProgress_4.Location = New System.Drawing.Point(40, 180)
        Me._lblProgress_4.Name = "_lblProgress_4"
        Me._lblProgress_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgress_4.Size = New System.Drawing.Size(381, 20)
        Me._lblProgress_4.TabIndex = 4
        '
        '_lblProgress_3
        '
        Me._lblProgress_3.BackColor = System.Drawing.SystemColors.Control
        Me._lblProgress_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgress_3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblProgress_3.Location = New System.Drawing.Point(40, 155)
        Me._lblProgress_3.Name = "_lblProgress_3"
        Me._lblProgress_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgress_3.Size = New System.Drawing.Size(381, 20)
        Me._lblProgress_3.TabIndex = 3
        '
        '_lblProgress_2
        '
        Me._lblProgress_2.BackColor = System.Drawing.SystemColors.Control
        Me._lblProgress_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgress_2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblProgress_2.Location = New System.Drawing.Point(40, 130)
        Me._lblProgress_2.Name = "_lblProgress_2"
        Me._lblProgress_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgress_2.Size = New System.Drawing.Size(381, 20)
        Me._lblProgress_2.TabIndex = 2
        '
        '_lblProgress_1
        '
        Me._lblProgress_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblProgress_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgress_1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblProgress_1.Location = New System.Drawing.Point(40, 105)
        Me._lblProgress_1.Name = "_lblProgress_1"
        Me._lblProgress_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgress_1.Size = New System.Drawing.Size(381, 20)
        Me._lblProgress_1.TabIndex = 1
        '
        '_lblProgress_0
        '
        Me._lblProgress_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblProgress_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgress_0.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgress_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblProgress_0.Location = New System.Drawing.Point(40, 80)
        Me._lblProgress_0.Name = "_lblProgress_0"
        Me._lblProgress_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgress_0.Size = New System.Drawing.Size(381, 20)
        Me._lblProgress_0.TabIndex = 0
        '
        'Timer1
        '
        Me.Timer1.Interval = 200
        '
        'FrmSynchronise
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(436, 473)
        Me.ControlBox = False
        Me.Controls.Add(Me.Animation1)
        Me.Controls.Add(Me.PrgProgress)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me._Picture1_12)
        Me.Controls.Add(Me._Picture1_11)
        Me.Controls.Add(Me._Picture1_10)
        Me.Controls.Add(Me._Picture1_9)
        Me.Controls.Add(Me._Picture1_8)
        Me.Controls.Add(Me._Picture1_7)
        Me.Controls.Add(Me._Picture1_6)
        Me.Controls.Add(Me._Picture1_5)
        Me.Controls.Add(Me._Picture1_4)
        Me.Controls.Add(Me._Picture1_3)
        Me.Controls.Add(Me._Picture1_2)
        Me.Controls.Add(Me._Picture1_1)
        Me.Controls.Add(Me._Picture1_0)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me._lblProgress_12)
        Me.Controls.Add(Me._lblProgress_11)
        Me.Controls.Add(Me._lblProgress_10)
        Me.Controls.Add(Me._lblProgress_9)
        Me.Controls.Add(Me._lblProgress_8)
        Me.Controls.Add(Me._lblProgress_7)
        Me.Controls.Add(Me._lblProgress_6)
        Me.Controls.Add(Me._lblProgress_5)
        Me.Controls.Add(Me._lblProgress_4)
        Me.Controls.Add(Me._lblProgress_3)
        Me.Controls.Add(Me._lblProgress_2)
        Me.Controls.Add(Me._lblProgress_1)
        Me.Controls.Add(Me._lblProgress_0)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSynchronise"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Synchronise - You can use other software during synchronisation"
        CType(Me.Animation1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusBar1.ResumeLayout(False)
        Me.StatusBar1.PerformLayout()
        CType(Me._Picture1_12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Picture1_0, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public Sub InitializePicture1()
        Me.Picture1(12) = _Picture1_12
        Me.Picture1(11) = _Picture1_11
        Me.Picture1(10) = _Picture1_10
        Me.Picture1(9) = _Picture1_9
        Me.Picture1(8) = _Picture1_8
        Me.Picture1(7) = _Picture1_7
        Me.Picture1(6) = _Picture1_6
        Me.Picture1(5) = _Picture1_5
        Me.Picture1(4) = _Picture1_4
        Me.Picture1(3) = _Picture1_3
        Me.Picture1(2) = _Picture1_2
        Me.Picture1(1) = _Picture1_1
        Me.Picture1(0) = _Picture1_0
    End Sub
    Public Sub InitializeLblProgress()
        Me.LblProgress(12) = _lblProgress_12
        Me.LblProgress(11) = _lblProgress_11
        Me.LblProgress(10) = _lblProgress_10
        Me.LblProgress(9) = _lblProgress_9
        Me.LblProgress(8) = _lblProgress_8
        Me.LblProgress(7) = _lblProgress_7
        Me.LblProgress(6) = _lblProgress_6
        Me.LblProgress(5) = _lblProgress_5
        Me.LblProgress(4) = _lblProgress_4
        Me.LblProgress(3) = _lblProgress_3
        Me.LblProgress(2) = _lblProgress_2
        Me.LblProgress(1) = _lblProgress_1
        Me.LblProgress(0) = _lblProgress_0
    End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
#End Region
End Class
