<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSAPSyncInter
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
	Public WithEvents cmbAbbruch As System.Windows.Forms.Button
	Public WithEvents cmbStart As System.Windows.Forms.Button
	Public WithEvents tmrStart As System.Windows.Forms.Timer
	Public WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
	Public WithEvents SyncInfo As System.Windows.Forms.Label
	Public WithEvents Info As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSAPSyncInter))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.cmbAbbruch = New System.Windows.Forms.Button()
		Me.cmbStart = New System.Windows.Forms.Button()
		Me.tmrStart = New System.Windows.Forms.Timer(Me.components)
		Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
		Me.SyncInfo = New System.Windows.Forms.Label()
		Me.Info = New System.Windows.Forms.Label()
		Me.PictureBox1 = New System.Windows.Forms.PictureBox()
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'cmbAbbruch
		'
		Me.cmbAbbruch.BackColor = System.Drawing.SystemColors.Control
		Me.cmbAbbruch.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmbAbbruch.DialogResult = System.Windows.Forms.DialogResult.Cancel
		resources.ApplyResources(Me.cmbAbbruch, "cmbAbbruch")
		Me.cmbAbbruch.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmbAbbruch.Name = "cmbAbbruch"
		Me.cmbAbbruch.Tag = "4102"
		Me.cmbAbbruch.UseVisualStyleBackColor = False
		'
		'cmbStart
		'
		Me.cmbStart.BackColor = System.Drawing.SystemColors.Control
		Me.cmbStart.Cursor = System.Windows.Forms.Cursors.Default
		resources.ApplyResources(Me.cmbStart, "cmbStart")
		Me.cmbStart.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmbStart.Name = "cmbStart"
		Me.cmbStart.Tag = "4101"
		Me.cmbStart.UseVisualStyleBackColor = False
		'
		'ProgressBar1
		'
		resources.ApplyResources(Me.ProgressBar1, "ProgressBar1")
		Me.ProgressBar1.Name = "ProgressBar1"
		'
		'SyncInfo
		'
		Me.SyncInfo.BackColor = System.Drawing.SystemColors.Control
		Me.SyncInfo.Cursor = System.Windows.Forms.Cursors.Default
		resources.ApplyResources(Me.SyncInfo, "SyncInfo")
		Me.SyncInfo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.SyncInfo.Name = "SyncInfo"
		'
		'Info
		'
		Me.Info.BackColor = System.Drawing.SystemColors.Control
		Me.Info.Cursor = System.Windows.Forms.Cursors.Default
		resources.ApplyResources(Me.Info, "Info")
		Me.Info.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Info.Name = "Info"
		'
		'PictureBox1
		'
		resources.ApplyResources(Me.PictureBox1, "PictureBox1")
		Me.PictureBox1.Name = "PictureBox1"
		Me.PictureBox1.TabStop = False
		'
		'frmSAPSyncInter
		'
		Me.AcceptButton = Me.cmbStart
		resources.ApplyResources(Me, "$this")
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmbAbbruch
		Me.Controls.Add(Me.PictureBox1)
		Me.Controls.Add(Me.cmbAbbruch)
		Me.Controls.Add(Me.cmbStart)
		Me.Controls.Add(Me.ProgressBar1)
		Me.Controls.Add(Me.SyncInfo)
		Me.Controls.Add(Me.Info)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmSAPSyncInter"
		Me.ShowInTaskbar = False
		Me.Tag = "4100"
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
#End Region 
End Class
