<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGetEntCal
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
	Public WithEvents cmbProperties As System.Windows.Forms.Button
	Public WithEvents Check3 As System.Windows.Forms.CheckBox
	Public WithEvents cobYear As System.Windows.Forms.ComboBox
	Public WithEvents Check2 As System.Windows.Forms.CheckBox
	Public WithEvents Check1 As System.Windows.Forms.CheckBox
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents cmbAbbruch As System.Windows.Forms.Button
	Public WithEvents cmbStart As System.Windows.Forms.Button
	Public WithEvents Timer1 As System.Windows.Forms.Timer
	Public WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
	Public WithEvents Info As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGetEntCal))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.cmbProperties = New System.Windows.Forms.Button()
		Me.Frame1 = New System.Windows.Forms.GroupBox()
		Me.Check3 = New System.Windows.Forms.CheckBox()
		Me.cobYear = New System.Windows.Forms.ComboBox()
		Me.Check2 = New System.Windows.Forms.CheckBox()
		Me.Check1 = New System.Windows.Forms.CheckBox()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.cmbAbbruch = New System.Windows.Forms.Button()
		Me.cmbStart = New System.Windows.Forms.Button()
		Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
		Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
		Me.Info = New System.Windows.Forms.Label()
		Me.PictureBox1 = New System.Windows.Forms.PictureBox()
		Me.Frame1.SuspendLayout()
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'cmbProperties
		'
		Me.cmbProperties.BackColor = System.Drawing.SystemColors.Control
		Me.cmbProperties.Cursor = System.Windows.Forms.Cursors.Default
		resources.ApplyResources(Me.cmbProperties, "cmbProperties")
		Me.cmbProperties.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmbProperties.Name = "cmbProperties"
		Me.cmbProperties.UseVisualStyleBackColor = False
		'
		'Frame1
		'
		Me.Frame1.BackColor = System.Drawing.SystemColors.Control
		Me.Frame1.Controls.Add(Me.PictureBox1)
		Me.Frame1.Controls.Add(Me.Check3)
		Me.Frame1.Controls.Add(Me.cobYear)
		Me.Frame1.Controls.Add(Me.Check2)
		Me.Frame1.Controls.Add(Me.Check1)
		Me.Frame1.Controls.Add(Me.Label1)
		resources.ApplyResources(Me.Frame1, "Frame1")
		Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame1.Name = "Frame1"
		Me.Frame1.TabStop = False
		'
		'Check3
		'
		Me.Check3.BackColor = System.Drawing.SystemColors.Control
		Me.Check3.Checked = True
		Me.Check3.CheckState = System.Windows.Forms.CheckState.Checked
		Me.Check3.Cursor = System.Windows.Forms.Cursors.Default
		resources.ApplyResources(Me.Check3, "Check3")
		Me.Check3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Check3.Name = "Check3"
		Me.Check3.UseVisualStyleBackColor = False
		'
		'cobYear
		'
		Me.cobYear.BackColor = System.Drawing.SystemColors.Window
		Me.cobYear.Cursor = System.Windows.Forms.Cursors.Default
		Me.cobYear.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		resources.ApplyResources(Me.cobYear, "cobYear")
		Me.cobYear.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cobYear.Name = "cobYear"
		'
		'Check2
		'
		Me.Check2.BackColor = System.Drawing.SystemColors.Control
		Me.Check2.Checked = True
		Me.Check2.CheckState = System.Windows.Forms.CheckState.Checked
		Me.Check2.Cursor = System.Windows.Forms.Cursors.Default
		resources.ApplyResources(Me.Check2, "Check2")
		Me.Check2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Check2.Name = "Check2"
		Me.Check2.UseVisualStyleBackColor = False
		'
		'Check1
		'
		Me.Check1.BackColor = System.Drawing.SystemColors.Control
		Me.Check1.Checked = True
		Me.Check1.CheckState = System.Windows.Forms.CheckState.Checked
		Me.Check1.Cursor = System.Windows.Forms.Cursors.Default
		resources.ApplyResources(Me.Check1, "Check1")
		Me.Check1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Check1.Name = "Check1"
		Me.Check1.UseVisualStyleBackColor = False
		'
		'Label1
		'
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		resources.ApplyResources(Me.Label1, "Label1")
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Name = "Label1"
		'
		'cmbAbbruch
		'
		Me.cmbAbbruch.BackColor = System.Drawing.SystemColors.Control
		Me.cmbAbbruch.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmbAbbruch.DialogResult = System.Windows.Forms.DialogResult.Cancel
		resources.ApplyResources(Me.cmbAbbruch, "cmbAbbruch")
		Me.cmbAbbruch.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmbAbbruch.Name = "cmbAbbruch"
		Me.cmbAbbruch.UseVisualStyleBackColor = False
		'
		'cmbStart
		'
		Me.cmbStart.BackColor = System.Drawing.SystemColors.Control
		Me.cmbStart.Cursor = System.Windows.Forms.Cursors.Default
		resources.ApplyResources(Me.cmbStart, "cmbStart")
		Me.cmbStart.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmbStart.Name = "cmbStart"
		Me.cmbStart.UseVisualStyleBackColor = False
		'
		'Timer1
		'
		'
		'ProgressBar1
		'
		resources.ApplyResources(Me.ProgressBar1, "ProgressBar1")
		Me.ProgressBar1.Name = "ProgressBar1"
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
		'frmGetEntCal
		'
		Me.AcceptButton = Me.cmbStart
		resources.ApplyResources(Me, "$this")
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmbAbbruch
		Me.Controls.Add(Me.cmbProperties)
		Me.Controls.Add(Me.Frame1)
		Me.Controls.Add(Me.cmbAbbruch)
		Me.Controls.Add(Me.cmbStart)
		Me.Controls.Add(Me.ProgressBar1)
		Me.Controls.Add(Me.Info)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmGetEntCal"
		Me.ShowInTaskbar = False
		Me.Tag = "4130"
		Me.Frame1.ResumeLayout(False)
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
#End Region 
End Class
