#Region "Imports"
Imports VB = Microsoft.VisualBasic
#End Region

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class FrmMessages
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code"

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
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
	Public WithEvents CmdCancel As System.Windows.Forms.Button
	Public WithEvents CmdOk As System.Windows.Forms.Button
	Public WithEvents LvwMessages As System.Windows.Forms.ListView
	Public WithEvents ImgIcons As System.Windows.Forms.ImageList
	Public WithEvents LblInfo As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMessages))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.CmdCancel = New System.Windows.Forms.Button
		Me.CmdOk = New System.Windows.Forms.Button
		Me.LvwMessages = New System.Windows.Forms.ListView
		Me.ImgIcons = New System.Windows.Forms.ImageList(components)
		Me.LblInfo = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'CmdCancel
		'
		Me.CmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.CmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.CmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.CmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CmdCancel.Location = New System.Drawing.Point(496, 259)
		Me.CmdCancel.Name = "CmdCancel"
		Me.CmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CmdCancel.Size = New System.Drawing.Size(76, 24)
		Me.CmdCancel.TabIndex = 3
		Me.CmdCancel.Tag = "OK"
		Me.CmdCancel.Text = "Cancel"
		Me.CmdCancel.UseVisualStyleBackColor = True
		'
		'CmdOk
		'
		Me.CmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.CmdOk.BackColor = System.Drawing.SystemColors.Control
		Me.CmdOk.Cursor = System.Windows.Forms.Cursors.Default
		Me.CmdOk.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CmdOk.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CmdOk.Location = New System.Drawing.Point(414, 259)
		Me.CmdOk.Name = "CmdOk"
		Me.CmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CmdOk.Size = New System.Drawing.Size(76, 24)
		Me.CmdOk.TabIndex = 2
		Me.CmdOk.Tag = "OK"
		Me.CmdOk.Text = "Ok"
		Me.CmdOk.UseVisualStyleBackColor = True
		'
		'LvwMessages
		'
		Me.LvwMessages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.LvwMessages.BackColor = System.Drawing.SystemColors.Window
		Me.LvwMessages.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.LvwMessages.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LvwMessages.ForeColor = System.Drawing.SystemColors.WindowText
		Me.LvwMessages.HideSelection = False
		Me.LvwMessages.LabelEdit = True
		Me.LvwMessages.Location = New System.Drawing.Point(12, 29)
		Me.LvwMessages.Name = "LvwMessages"
		Me.LvwMessages.Size = New System.Drawing.Size(560, 224)
		Me.LvwMessages.TabIndex = 0
		Me.LvwMessages.UseCompatibleStateImageBehavior = False
		'
		'ImgIcons
		'
		Me.ImgIcons.ImageStream = CType(resources.GetObject("ImgIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ImgIcons.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.ImgIcons.Images.SetKeyName(0, "")
		Me.ImgIcons.Images.SetKeyName(1, "")
		'
		'LblInfo
		'
		Me.LblInfo.BackColor = System.Drawing.SystemColors.Control
		Me.LblInfo.Cursor = System.Windows.Forms.Cursors.Default
		Me.LblInfo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LblInfo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LblInfo.Location = New System.Drawing.Point(12, 9)
		Me.LblInfo.Name = "LblInfo"
		Me.LblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LblInfo.Size = New System.Drawing.Size(537, 17)
		Me.LblInfo.TabIndex = 1
		Me.LblInfo.Text = "The following messages have been sent from BrisaLin:"
		'
		'FrmMessages
		'
		Me.AcceptButton = Me.CmdOk
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(584, 295)
		Me.Controls.Add(Me.CmdCancel)
		Me.Controls.Add(Me.CmdOk)
		Me.Controls.Add(Me.LvwMessages)
		Me.Controls.Add(Me.LblInfo)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(4, 23)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.MinimumSize = New System.Drawing.Size(600, 333)
		Me.Name = "FrmMessages"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text = "BrisaLin Messages"
		Me.ResumeLayout(False)

	End Sub
#End Region
End Class
