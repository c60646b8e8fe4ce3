Namespace BExBCXPath
Partial Class BExBCXPathBoundQUQV
	Inherits System.Windows.Forms.UserControl

	'UserControl1 overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox

	Public WithEvents txtCubeName As BExControls.BExBCTextBox
	Public WithEvents txtQueryName As BExControls.BExBCTextBox
	Public WithEvents txtViewName As BExControls.BExBCTextBox
	Public WithEvents rbtQuery As System.Windows.Forms.RadioButton
	Public WithEvents rbtView As System.Windows.Forms.RadioButton
	Friend WithEvents btnOpenBWView As System.Windows.Forms.Button
	Friend WithEvents btnOpenBWQuery As System.Windows.Forms.Button
	<Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.btnOpenBWView = New System.Windows.Forms.Button
		Me.btnOpenBWQuery = New System.Windows.Forms.Button
		Me.Frame1 = New System.Windows.Forms.GroupBox
		Me.txtCubeName = New BExControls.BExBCTextBox
		Me.txtQueryName = New BExControls.BExBCTextBox
		Me.txtViewName = New BExControls.BExBCTextBox
		Me.rbtQuery = New System.Windows.Forms.RadioButton
		Me.rbtView = New System.Windows.Forms.RadioButton
		Me.Label1 = New System.Windows.Forms.Label
		Me.Frame1.SuspendLayout()
		Me.SuspendLayout()
		'
		'btnOpenBWView
		'
		Me.btnOpenBWView.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnOpenBWView.Location = New System.Drawing.Point(230, 16)
		Me.btnOpenBWView.Name = "btnOpenBWView"
		Me.btnOpenBWView.Size = New System.Drawing.Size(26, 16)
		Me.btnOpenBWView.TabIndex = 8
		Me.btnOpenBWView.Text = "..."
		Me.ToolTip1.SetToolTip(Me.btnOpenBWView, "Select QueryView from Open-Di")
		'
		'btnOpenBWQuery
		'
		Me.btnOpenBWQuery.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnOpenBWQuery.Location = New System.Drawing.Point(230, 40)
		Me.btnOpenBWQuery.Name = "btnOpenBWQuery"
		Me.btnOpenBWQuery.Size = New System.Drawing.Size(26, 16)
		Me.btnOpenBWQuery.TabIndex = 9
		Me.btnOpenBWQuery.Text = "..."
		Me.ToolTip1.SetToolTip(Me.btnOpenBWQuery, "Select from Open-Dialog")
		'
		'Frame1
		'
		Me.Frame1.BackColor = System.Drawing.SystemColors.Control
		Me.Frame1.Controls.Add(Me.btnOpenBWView)
		Me.Frame1.Controls.Add(Me.btnOpenBWQuery)
		Me.Frame1.Controls.Add(Me.txtCubeName)
		Me.Frame1.Controls.Add(Me.txtQueryName)
		Me.Frame1.Controls.Add(Me.txtViewName)
		Me.Frame1.Controls.Add(Me.rbtQuery)
		Me.Frame1.Controls.Add(Me.rbtView)
		Me.Frame1.Controls.Add(Me.Label1)
		Me.Frame1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame1.Location = New System.Drawing.Point(0, 0)
		Me.Frame1.Name = "Frame1"
		Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame1.Size = New System.Drawing.Size(264, 93)
		Me.Frame1.TabIndex = 0
		Me.Frame1.TabStop = False
		Me.Frame1.Text = "Select Queryview/Query"
		'
		'txtCubeName
		'
		Me.txtCubeName.AcceptsReturn = True
		Me.txtCubeName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtCubeName.AutoSize = False
		Me.txtCubeName.BackColor = System.Drawing.SystemColors.Window
		Me.txtCubeName.Charlist = ""
		Me.txtCubeName.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtCubeName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtCubeName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtCubeName.InitReg = ""
		Me.txtCubeName.Location = New System.Drawing.Point(93, 64)
		Me.txtCubeName.MaxLength = 0
		Me.txtCubeName.Name = "txtCubeName"
		Me.txtCubeName.RegKeyAppKey = ""
		Me.txtCubeName.RegKeyValueKey = ""
		Me.txtCubeName.RegMode = BExControls.BExControlsConst.EnumRegMode.NORegistry
		Me.txtCubeName.RestrictionMode = BExControls.IBExBCRestriction.BExBCRestrictionMode.NONE
		Me.txtCubeName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtCubeName.Size = New System.Drawing.Size(137, 19)
		Me.txtCubeName.TabIndex = 5
		Me.txtCubeName.Text = ""
		'
		'txtQueryName
		'
		Me.txtQueryName.AcceptsReturn = True
		Me.txtQueryName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtQueryName.AutoSize = False
		Me.txtQueryName.BackColor = System.Drawing.SystemColors.Window
		Me.txtQueryName.Charlist = ""
		Me.txtQueryName.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtQueryName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtQueryName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtQueryName.InitReg = ""
		Me.txtQueryName.Location = New System.Drawing.Point(93, 39)
		Me.txtQueryName.MaxLength = 0
		Me.txtQueryName.Name = "txtQueryName"
		Me.txtQueryName.RegKeyAppKey = ""
		Me.txtQueryName.RegKeyValueKey = ""
		Me.txtQueryName.RegMode = BExControls.BExControlsConst.EnumRegMode.NORegistry
		Me.txtQueryName.RestrictionMode = BExControls.IBExBCRestriction.BExBCRestrictionMode.NONE
		Me.txtQueryName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtQueryName.Size = New System.Drawing.Size(137, 19)
		Me.txtQueryName.TabIndex = 4
		Me.txtQueryName.Text = ""
		'
		'txtViewName
		'
		Me.txtViewName.AcceptsReturn = True
		Me.txtViewName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtViewName.AutoSize = False
		Me.txtViewName.BackColor = System.Drawing.SystemColors.Window
		Me.txtViewName.Charlist = ""
		Me.txtViewName.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtViewName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtViewName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtViewName.InitReg = ""
		Me.txtViewName.Location = New System.Drawing.Point(93, 15)
		Me.txtViewName.MaxLength = 0
		Me.txtViewName.Name = "txtViewName"
		Me.txtViewName.RegKeyAppKey = ""
		Me.txtViewName.RegKeyValueKey = ""
		Me.txtViewName.RegMode = BExControls.BExControlsConst.EnumRegMode.NORegistry
		Me.txtViewName.RestrictionMode = BExControls.IBExBCRestriction.BExBCRestrictionMode.NONE
		Me.txtViewName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtViewName.Size = New System.Drawing.Size(137, 19)
		Me.txtViewName.TabIndex = 3
		Me.txtViewName.Text = ""
		'
		'rbtQuery
		'
		Me.rbtQuery.BackColor = System.Drawing.SystemColors.Control
		Me.rbtQuery.Cursor = System.Windows.Forms.Cursors.Default
		Me.rbtQuery.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.rbtQuery.ForeColor = System.Drawing.SystemColors.ControlText
		Me.rbtQuery.Location = New System.Drawing.Point(8, 40)
		Me.rbtQuery.Name = "rbtQuery"
		Me.rbtQuery.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.rbtQuery.Size = New System.Drawing.Size(73, 17)
		Me.rbtQuery.TabIndex = 2
		Me.rbtQuery.TabStop = True
		Me.rbtQuery.Text = "Query"
		'
		'rbtView
		'
		Me.rbtView.BackColor = System.Drawing.SystemColors.Control
		Me.rbtView.Checked = True
		Me.rbtView.Cursor = System.Windows.Forms.Cursors.Default
		Me.rbtView.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.rbtView.ForeColor = System.Drawing.SystemColors.ControlText
		Me.rbtView.Location = New System.Drawing.Point(8, 16)
		Me.rbtView.Name = "rbtView"
		Me.rbtView.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.rbtView.Size = New System.Drawing.Size(77, 17)
		Me.rbtView.TabIndex = 1
		Me.rbtView.TabStop = True
		Me.rbtView.Text = "Queryview"
		'
		'Label1
		'
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Location = New System.Drawing.Point(22, 63)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(41, 17)
		Me.Label1.TabIndex = 6
		Me.Label1.Text = "Cube"
		'
		'BExBCXPathBoundQUQV
		'
		Me.Controls.Add(Me.Frame1)
		Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Location = New System.Drawing.Point(4, 23)
		Me.Name = "BExBCXPathBoundQUQV"
		Me.Size = New System.Drawing.Size(264, 93)
		Me.Frame1.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

End Class
End Namespace
