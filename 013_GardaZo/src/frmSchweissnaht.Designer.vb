<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmSchweissnaht
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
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
	Public WithEvents chkSectionMode As System.Windows.Forms.CheckBox
	Public WithEvents chkHidden As System.Windows.Forms.CheckBox
	Public WithEvents txtSize As System.Windows.Forms.TextBox
	Public WithEvents Picture1 As System.Windows.Forms.Panel
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSchweissnaht))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.chkSectionMode = New System.Windows.Forms.CheckBox
		Me.chkHidden = New System.Windows.Forms.CheckBox
		Me.Picture1 = New System.Windows.Forms.Panel
		Me.txtSize = New System.Windows.Forms.TextBox
		Me.Picture1.SuspendLayout()
		Me.SuspendLayout()
		'
		'chkSectionMode
		'
		Me.chkSectionMode.BackColor = System.Drawing.SystemColors.Control
		Me.chkSectionMode.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkSectionMode.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkSectionMode.Location = New System.Drawing.Point(8, 136)
		Me.chkSectionMode.Name = "chkSectionMode"
		Me.chkSectionMode.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkSectionMode.Size = New System.Drawing.Size(105, 17)
		Me.chkSectionMode.TabIndex = 3
		Me.chkSectionMode.Text = "Teilbereich"
		Me.chkSectionMode.UseVisualStyleBackColor = False
		'
		'chkHidden
		'
		Me.chkHidden.BackColor = System.Drawing.SystemColors.Control
		Me.chkHidden.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkHidden.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkHidden.Location = New System.Drawing.Point(8, 116)
		Me.chkHidden.Name = "chkHidden"
		Me.chkHidden.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkHidden.Size = New System.Drawing.Size(105, 21)
		Me.chkHidden.TabIndex = 2
		Me.chkHidden.Text = "Verdeckt"
		Me.chkHidden.UseVisualStyleBackColor = False
		'
		'Picture1
		'
		Me.Picture1.BackColor = System.Drawing.SystemColors.Window
		Me.Picture1.BackgroundImage = CType(resources.GetObject("Picture1.BackgroundImage"), System.Drawing.Image)
		Me.Picture1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
		Me.Picture1.Controls.Add(Me.txtSize)
		Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Picture1.Dock = System.Windows.Forms.DockStyle.Top
		Me.Picture1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Picture1.Location = New System.Drawing.Point(0, 0)
		Me.Picture1.Name = "Picture1"
		Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Picture1.Size = New System.Drawing.Size(213, 112)
		Me.Picture1.TabIndex = 0
		Me.Picture1.TabStop = True
		'
		'txtSize
		'
		Me.txtSize.AcceptsReturn = True
		Me.txtSize.BackColor = System.Drawing.SystemColors.Window
		Me.txtSize.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtSize.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtSize.Location = New System.Drawing.Point(80, 64)
		Me.txtSize.MaxLength = 0
		Me.txtSize.Name = "txtSize"
		Me.txtSize.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtSize.Size = New System.Drawing.Size(110, 20)
		Me.txtSize.TabIndex = 1
		Me.txtSize.Text = "5"
		'
		'frmSchweissnaht
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(213, 164)
		Me.Controls.Add(Me.chkSectionMode)
		Me.Controls.Add(Me.chkHidden)
		Me.Controls.Add(Me.Picture1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(103, 142)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmSchweissnaht"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "Schweißnaht erzeugen"
		Me.TopMost = True
		Me.Picture1.ResumeLayout(False)
		Me.Picture1.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
