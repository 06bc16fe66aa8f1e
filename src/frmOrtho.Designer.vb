<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmOrtho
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
	Public WithEvents mnuMap As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuPlateIds As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuShapeTable As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents dum999 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents txtTime As System.Windows.Forms.TextBox
	Public WithEvents txtLat As System.Windows.Forms.TextBox
	Public WithEvents txtLong As System.Windows.Forms.TextBox
	Public WithEvents BugsOn As System.Windows.Forms.CheckBox
	Public WithEvents Command1 As System.Windows.Forms.Button
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents List1 As System.Windows.Forms.ListBox
	Public WithEvents MDraw As AxMetaDrawLib.AxMetaDraw
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MenuStrip
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuMap = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuPlateIds = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuShapeTable = New System.Windows.Forms.ToolStripMenuItem
        Me.dum999 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtTime = New System.Windows.Forms.TextBox
        Me.txtLat = New System.Windows.Forms.TextBox
        Me.txtLong = New System.Windows.Forms.TextBox
        Me.BugsOn = New System.Windows.Forms.CheckBox
        Me.Command1 = New System.Windows.Forms.Button
        Me.List1 = New System.Windows.Forms.ListBox
        Me.MDraw = New AxMetaDrawLib.AxMetaDraw
        Me.MainMenu1.SuspendLayout()
        Me.Frame1.SuspendLayout()
        CType(Me.MDraw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile})
        Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu1.Name = "MainMenu1"
        Me.MainMenu1.Size = New System.Drawing.Size(860, 24)
        Me.MainMenu1.TabIndex = 0
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMap, Me.mnuPlateIds, Me.mnuShapeTable, Me.dum999, Me.mnuExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Text = "&File"
        '
        'mnuMap
        '
        Me.mnuMap.Name = "mnuMap"
        Me.mnuMap.Text = "&Map..."
        '
        'mnuPlateIds
        '
        Me.mnuPlateIds.Name = "mnuPlateIds"
        Me.mnuPlateIds.Text = "&Plate Ids..."
        '
        'mnuShapeTable
        '
        Me.mnuShapeTable.Name = "mnuShapeTable"
        Me.mnuShapeTable.Text = "&Shapefile Table..."
        '
        'dum999
        '
        Me.dum999.Name = "dum999"
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Text = "E&xit"
        '
        'Frame1
        '
        Me.Frame1.Controls.Add(Me.Label1)
        Me.Frame1.Controls.Add(Me.txtTime)
        Me.Frame1.Controls.Add(Me.Label2)
        Me.Frame1.Controls.Add(Me.txtLat)
        Me.Frame1.Controls.Add(Me.Label3)
        Me.Frame1.Controls.Add(Me.txtLong)
        Me.Frame1.Controls.Add(Me.BugsOn)
        Me.Frame1.Controls.Add(Me.Command1)
        Me.Frame1.Location = New System.Drawing.Point(0, 24)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Size = New System.Drawing.Size(860, 41)
        Me.Frame1.TabIndex = 1
        Me.Frame1.TabStop = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 17)
        Me.Label1.Text = "Time (Ma)"
        '
        'txtTime
        '
        Me.txtTime.Location = New System.Drawing.Point(72, 13)
        Me.txtTime.Name = "txtTime"
        Me.txtTime.Size = New System.Drawing.Size(57, 20)
        Me.txtTime.TabIndex = 2
        Me.txtTime.Text = "0"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(144, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(48, 17)
        Me.Label2.Text = "Latitude"
        '
        'txtLat
        '
        Me.txtLat.Location = New System.Drawing.Point(192, 13)
        Me.txtLat.Name = "txtLat"
        Me.txtLat.Size = New System.Drawing.Size(57, 20)
        Me.txtLat.TabIndex = 3
        Me.txtLat.Text = "0"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(264, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 17)
        Me.Label3.Text = "Longitude"
        '
        'txtLong
        '
        Me.txtLong.Location = New System.Drawing.Point(320, 13)
        Me.txtLong.Name = "txtLong"
        Me.txtLong.Size = New System.Drawing.Size(57, 20)
        Me.txtLong.TabIndex = 4
        Me.txtLong.Text = "0"
        '
        'BugsOn
        '
        Me.BugsOn.Checked = True
        Me.BugsOn.CheckState = System.Windows.Forms.CheckState.Checked
        Me.BugsOn.Location = New System.Drawing.Point(400, 14)
        Me.BugsOn.Name = "BugsOn"
        Me.BugsOn.Size = New System.Drawing.Size(64, 20)
        Me.BugsOn.TabIndex = 5
        Me.BugsOn.Text = "Sites"
        '
        'Command1
        '
        Me.Command1.Location = New System.Drawing.Point(480, 10)
        Me.Command1.Name = "Command1"
        Me.Command1.Size = New System.Drawing.Size(97, 25)
        Me.Command1.TabIndex = 6
        Me.Command1.Text = "Reconstruct"
        '
        'MDraw
        '
        Me.MDraw.Location = New System.Drawing.Point(0, 65)
        Me.MDraw.Name = "MDraw"
        Me.MDraw.Size = New System.Drawing.Size(600, 600)
        Me.MDraw.TabIndex = 7
        '
        'List1
        '
        Me.List1.Location = New System.Drawing.Point(604, 65)
        Me.List1.Name = "List1"
        Me.List1.Size = New System.Drawing.Size(256, 600)
        Me.List1.TabIndex = 8
        '
        'frmOrtho
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(860, 665)
        Me.Controls.Add(Me.MDraw)
        Me.Controls.Add(Me.List1)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.MainMenu1)
        Me.MainMenuStrip = Me.MainMenu1
        Me.Name = "frmOrtho"
        Me.Text = "BugPlates 2.0"
        Me.MainMenu1.ResumeLayout(False)
        Me.MainMenu1.PerformLayout()
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        CType(Me.MDraw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
