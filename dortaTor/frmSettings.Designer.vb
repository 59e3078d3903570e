<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettings))
        Me.chkShowCursor = New System.Windows.Forms.CheckBox()
        Me.lblAudioSource = New System.Windows.Forms.Label()
        Me.cboAudioSource = New System.Windows.Forms.ComboBox()
        Me.cboMaxFrameRate = New System.Windows.Forms.ComboBox()
        Me.lblMaxFrameRate = New System.Windows.Forms.Label()
        Me.chkMinimise = New System.Windows.Forms.CheckBox()
        Me.cmdCancel = New dortaTor.UIButton()
        Me.cmdOK = New dortaTor.UIButton()
        Me.chkGPU = New System.Windows.Forms.CheckBox()
        Me.chkAudioOnly = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'chkShowCursor
        '
        Me.chkShowCursor.AutoSize = True
        Me.chkShowCursor.ForeColor = System.Drawing.Color.White
        Me.chkShowCursor.Location = New System.Drawing.Point(164, 25)
        Me.chkShowCursor.Name = "chkShowCursor"
        Me.chkShowCursor.Size = New System.Drawing.Size(86, 17)
        Me.chkShowCursor.TabIndex = 5
        Me.chkShowCursor.Text = "Show Cursor"
        Me.chkShowCursor.UseVisualStyleBackColor = True
        '
        'lblAudioSource
        '
        Me.lblAudioSource.AutoSize = True
        Me.lblAudioSource.ForeColor = System.Drawing.Color.White
        Me.lblAudioSource.Location = New System.Drawing.Point(28, 59)
        Me.lblAudioSource.Name = "lblAudioSource"
        Me.lblAudioSource.Size = New System.Drawing.Size(71, 13)
        Me.lblAudioSource.TabIndex = 6
        Me.lblAudioSource.Text = "Audio Source"
        '
        'cboAudioSource
        '
        Me.cboAudioSource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAudioSource.FormattingEnabled = True
        Me.cboAudioSource.Location = New System.Drawing.Point(164, 58)
        Me.cboAudioSource.Name = "cboAudioSource"
        Me.cboAudioSource.Size = New System.Drawing.Size(196, 21)
        Me.cboAudioSource.TabIndex = 7
        '
        'cboMaxFrameRate
        '
        Me.cboMaxFrameRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMaxFrameRate.FormattingEnabled = True
        Me.cboMaxFrameRate.Items.AddRange(New Object() {"30", "5", "15", "25", "29.97", "59.94", "50", "60"})
        Me.cboMaxFrameRate.Location = New System.Drawing.Point(164, 98)
        Me.cboMaxFrameRate.Name = "cboMaxFrameRate"
        Me.cboMaxFrameRate.Size = New System.Drawing.Size(196, 21)
        Me.cboMaxFrameRate.TabIndex = 9
        '
        'lblMaxFrameRate
        '
        Me.lblMaxFrameRate.AutoSize = True
        Me.lblMaxFrameRate.ForeColor = System.Drawing.Color.White
        Me.lblMaxFrameRate.Location = New System.Drawing.Point(28, 99)
        Me.lblMaxFrameRate.Name = "lblMaxFrameRate"
        Me.lblMaxFrameRate.Size = New System.Drawing.Size(109, 13)
        Me.lblMaxFrameRate.TabIndex = 8
        Me.lblMaxFrameRate.Text = "Maximum Frame Rate"
        '
        'chkMinimise
        '
        Me.chkMinimise.AutoSize = True
        Me.chkMinimise.ForeColor = System.Drawing.Color.White
        Me.chkMinimise.Location = New System.Drawing.Point(165, 136)
        Me.chkMinimise.Name = "chkMinimise"
        Me.chkMinimise.Size = New System.Drawing.Size(118, 17)
        Me.chkMinimise.TabIndex = 10
        Me.chkMinimise.Text = "Minimise on Startup"
        Me.chkMinimise.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.cmdCancel.ExtraText = Nothing
        Me.cmdCancel.FlatAppearance.BorderSize = 0
        Me.cmdCancel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.cmdCancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.Color.White
        Me.cmdCancel.Location = New System.Drawing.Point(266, 246)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.PaletteMode = 0
        Me.cmdCancel.Size = New System.Drawing.Size(95, 42)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.cmdOK.ExtraText = Nothing
        Me.cmdOK.FlatAppearance.BorderSize = 0
        Me.cmdOK.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.cmdOK.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.Color.White
        Me.cmdOK.Location = New System.Drawing.Point(165, 246)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.PaletteMode = 0
        Me.cmdOK.Size = New System.Drawing.Size(95, 42)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'chkGPU
        '
        Me.chkGPU.AutoSize = True
        Me.chkGPU.ForeColor = System.Drawing.Color.White
        Me.chkGPU.Location = New System.Drawing.Point(164, 171)
        Me.chkGPU.Name = "chkGPU"
        Me.chkGPU.Size = New System.Drawing.Size(133, 17)
        Me.chkGPU.TabIndex = 11
        Me.chkGPU.Text = "Use GPU Acceleration"
        Me.chkGPU.UseVisualStyleBackColor = True
        '
        'chkAudioOnly
        '
        Me.chkAudioOnly.AutoSize = True
        Me.chkAudioOnly.ForeColor = System.Drawing.Color.Gray
        Me.chkAudioOnly.Location = New System.Drawing.Point(165, 207)
        Me.chkAudioOnly.Name = "chkAudioOnly"
        Me.chkAudioOnly.Size = New System.Drawing.Size(77, 17)
        Me.chkAudioOnly.TabIndex = 12
        Me.chkAudioOnly.Text = "Audio Only"
        Me.chkAudioOnly.UseVisualStyleBackColor = True
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(35, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(373, 300)
        Me.Controls.Add(Me.chkAudioOnly)
        Me.Controls.Add(Me.chkGPU)
        Me.Controls.Add(Me.chkMinimise)
        Me.Controls.Add(Me.cboMaxFrameRate)
        Me.Controls.Add(Me.lblMaxFrameRate)
        Me.Controls.Add(Me.cboAudioSource)
        Me.Controls.Add(Me.lblAudioSource)
        Me.Controls.Add(Me.chkShowCursor)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As dortaTor.UIButton
    Friend WithEvents cmdCancel As dortaTor.UIButton
    Friend WithEvents chkShowCursor As System.Windows.Forms.CheckBox
    Friend WithEvents lblAudioSource As System.Windows.Forms.Label
    Friend WithEvents cboAudioSource As System.Windows.Forms.ComboBox
    Friend WithEvents cboMaxFrameRate As System.Windows.Forms.ComboBox
    Friend WithEvents lblMaxFrameRate As System.Windows.Forms.Label
    Friend WithEvents chkMinimise As System.Windows.Forms.CheckBox
    Friend WithEvents chkGPU As System.Windows.Forms.CheckBox
    Friend WithEvents chkAudioOnly As System.Windows.Forms.CheckBox
End Class
