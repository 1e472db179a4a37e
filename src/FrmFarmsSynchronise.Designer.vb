<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FrmFarmsSynchronise
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		isInitializingComponent = True
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		isInitializingComponent = False
		Form_Initialize_Renamed()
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
	Public WithEvents CmdUnSelect As System.Windows.Forms.Button
	Public WithEvents CmdSelectAll As System.Windows.Forms.Button
	Public WithEvents Cmdcancel As System.Windows.Forms.Button
	Public WithEvents CmdOk As System.Windows.Forms.Button
    Public WithEvents VSFlexGrid1 As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFarmsSynchronise))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CmdUnSelect = New System.Windows.Forms.Button
        Me.CmdSelectAll = New System.Windows.Forms.Button
        Me.Cmdcancel = New System.Windows.Forms.Button
        Me.CmdOk = New System.Windows.Forms.Button
        Me.VSFlexGrid1 = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
        CType(Me.VSFlexGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CmdUnSelect
        '
        Me.CmdUnSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdUnSelect.BackColor = System.Drawing.SystemColors.Control
        Me.CmdUnSelect.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdUnSelect.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdUnSelect.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdUnSelect.Location = New System.Drawing.Point(353, 111)
        Me.CmdUnSelect.Name = "CmdUnSelect"
        Me.CmdUnSelect.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdUnSelect.Size = New System.Drawing.Size(76, 24)
        Me.CmdUnSelect.TabIndex = 4
        Me.CmdUnSelect.Tag = "OK"
        Me.CmdUnSelect.Text = "&Unselect All"
        Me.CmdUnSelect.UseVisualStyleBackColor = True
        '
        'CmdSelectAll
        '
        Me.CmdSelectAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdSelectAll.BackColor = System.Drawing.SystemColors.Control
        Me.CmdSelectAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdSelectAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdSelectAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdSelectAll.Location = New System.Drawing.Point(353, 81)
        Me.CmdSelectAll.Name = "CmdSelectAll"
        Me.CmdSelectAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdSelectAll.Size = New System.Drawing.Size(76, 24)
        Me.CmdSelectAll.TabIndex = 3
        Me.CmdSelectAll.Tag = "OK"
        Me.CmdSelectAll.Text = "&Select All"
        Me.CmdSelectAll.UseVisualStyleBackColor = True
        '
        'Cmdcancel
        '
        Me.Cmdcancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cmdcancel.BackColor = System.Drawing.SystemColors.Control
        Me.Cmdcancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.Cmdcancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cmdcancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmdcancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Cmdcancel.Location = New System.Drawing.Point(353, 42)
        Me.Cmdcancel.Name = "Cmdcancel"
        Me.Cmdcancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Cmdcancel.Size = New System.Drawing.Size(76, 24)
        Me.Cmdcancel.TabIndex = 2
        Me.Cmdcancel.Tag = "OK"
        Me.Cmdcancel.Text = "Cancel"
        Me.Cmdcancel.UseVisualStyleBackColor = True
        '
        'CmdOk
        '
        Me.CmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.CmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdOk.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdOk.Location = New System.Drawing.Point(353, 12)
        Me.CmdOk.Name = "CmdOk"
        Me.CmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdOk.Size = New System.Drawing.Size(76, 24)
        Me.CmdOk.TabIndex = 0
        Me.CmdOk.Tag = "OK"
        Me.CmdOk.Text = "Ok"
        Me.CmdOk.UseVisualStyleBackColor = True
        '
        'VSFlexGrid1
        '
        Me.VSFlexGrid1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VSFlexGrid1.ColumnInfo = "10,1,0,0,0,85,Columns:"
        Me.VSFlexGrid1.ExtendLastCol = True
        Me.VSFlexGrid1.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.VSFlexGrid1.Location = New System.Drawing.Point(12, 12)
        Me.VSFlexGrid1.Name = "VSFlexGrid1"
        Me.VSFlexGrid1.NodeClosedPicture = Nothing
        Me.VSFlexGrid1.NodeOpenPicture = Nothing
        Me.VSFlexGrid1.OutlineCol = -1
        Me.VSFlexGrid1.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.flexSelectionByRow
        Me.VSFlexGrid1.Size = New System.Drawing.Size(335, 356)
        Me.VSFlexGrid1.StyleInfo = resources.GetString("VSFlexGrid1.StyleInfo")
        Me.VSFlexGrid1.TabIndex = 1
        Me.VSFlexGrid1.TreeColor = System.Drawing.Color.DarkGray
        '
        'FrmFarmsSynchronise
        '
        Me.AcceptButton = Me.CmdOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.Cmdcancel
        Me.ClientSize = New System.Drawing.Size(441, 380)
        Me.ControlBox = False
        Me.Controls.Add(Me.CmdUnSelect)
        Me.Controls.Add(Me.CmdSelectAll)
        Me.Controls.Add(Me.Cmdcancel)
        Me.Controls.Add(Me.CmdOk)
        Me.Controls.Add(Me.VSFlexGrid1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 23)
        Me.MinimumSize = New System.Drawing.Size(200, 167)
        Me.Name = "FrmFarmsSynchronise"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Synchronise - Select Farm(s)"
        CType(Me.VSFlexGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
