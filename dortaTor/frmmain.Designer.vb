<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmmain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmmain))
		Me.lblFPS = New System.Windows.Forms.Label()
		Me.timFPS = New System.Windows.Forms.Timer(Me.components)
		Me.lblStatus = New System.Windows.Forms.Label()
		Me.cmdSettings = New dortaTor.UIButton()
		Me.lblProvider = New System.Windows.Forms.Label()
		Me.lnkUpdate = New System.Windows.Forms.LinkLabel()
		Me.SuspendLayout()
		'
		'lblFPS
		'
		Me.lblFPS.Font = New System.Drawing.Font("Calibri", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblFPS.ForeColor = System.Drawing.Color.LimeGreen
		Me.lblFPS.Location = New System.Drawing.Point(429, 24)
		Me.lblFPS.Name = "lblFPS"
		Me.lblFPS.Size = New System.Drawing.Size(94, 24)
		Me.lblFPS.TabIndex = 0
		Me.lblFPS.Text = "0 FPS"
		Me.lblFPS.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'timFPS
		'
		Me.timFPS.Enabled = True
		Me.timFPS.Interval = 1000
		'
		'lblStatus
		'
		Me.lblStatus.Font = New System.Drawing.Font("Calibri", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblStatus.ForeColor = System.Drawing.Color.White
		Me.lblStatus.Location = New System.Drawing.Point(123, 24)
		Me.lblStatus.Name = "lblStatus"
		Me.lblStatus.Size = New System.Drawing.Size(300, 24)
		Me.lblStatus.TabIndex = 2
		Me.lblStatus.Text = "Ready (0 connections)"
		Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'cmdSettings
		'
		Me.cmdSettings.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(86, Byte), Integer))
		Me.cmdSettings.ExtraText = Nothing
		Me.cmdSettings.FlatAppearance.BorderSize = 0
		Me.cmdSettings.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(129, Byte), Integer))
		Me.cmdSettings.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(129, Byte), Integer))
		Me.cmdSettings.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdSettings.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdSettings.ForeColor = System.Drawing.Color.White
		Me.cmdSettings.Location = New System.Drawing.Point(12, 17)
		Me.cmdSettings.Name = "cmdSettings"
		Me.cmdSettings.PaletteMode = dortaTor.PaletteMode.Office2010Black
		Me.cmdSettings.Size = New System.Drawing.Size(95, 42)
		Me.cmdSettings.TabIndex = 1
		Me.cmdSettings.Text = "Settings"
		Me.cmdSettings.UseVisualStyleBackColor = False
		'
		'lblProvider
		'
		Me.lblProvider.ForeColor = System.Drawing.Color.Gray
		Me.lblProvider.Location = New System.Drawing.Point(406, 58)
		Me.lblProvider.Name = "lblProvider"
		Me.lblProvider.Size = New System.Drawing.Size(117, 14)
		Me.lblProvider.TabIndex = 3
		Me.lblProvider.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'lnkUpdate
		'
		Me.lnkUpdate.LinkColor = System.Drawing.Color.Lime
		Me.lnkUpdate.Location = New System.Drawing.Point(321, 3)
		Me.lnkUpdate.Name = "lnkUpdate"
		Me.lnkUpdate.Size = New System.Drawing.Size(209, 16)
		Me.lnkUpdate.TabIndex = 4
		Me.lnkUpdate.TabStop = True
		Me.lnkUpdate.Text = "Update Available"
		Me.lnkUpdate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.lnkUpdate.Visible = False
		'
		'frmmain
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(35, Byte), Integer), CType(CType(40, Byte), Integer))
		Me.ClientSize = New System.Drawing.Size(535, 79)
		Me.Controls.Add(Me.lnkUpdate)
		Me.Controls.Add(Me.lblProvider)
		Me.Controls.Add(Me.lblStatus)
		Me.Controls.Add(Me.cmdSettings)
		Me.Controls.Add(Me.lblFPS)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.Name = "frmmain"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "calneRel Desktop Capture for NDI"
		Me.ResumeLayout(False)

	End Sub
    Friend WithEvents lblFPS As System.Windows.Forms.Label
    Friend WithEvents timFPS As System.Windows.Forms.Timer
    Friend WithEvents cmdSettings As dortaTor.UIButton
    Friend WithEvents lblStatus As System.Windows.Forms.Label
	Friend WithEvents lblProvider As System.Windows.Forms.Label
	Friend WithEvents lnkUpdate As System.Windows.Forms.LinkLabel

End Class
