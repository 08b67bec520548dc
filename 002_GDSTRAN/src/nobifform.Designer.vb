Partial Class NoBIFFORM
#Region "Windows Form Designer generated code "
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing AndAlso Not components Is Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(Disposing)
	End Sub
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NoBIFFORM))
		Me.components = New System.ComponentModel.Container
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.ToolTip1.Active = True
		Me.CancelBtn1 = New System.Windows.Forms.Button
		Me.IgnoreAllBtn = New System.Windows.Forms.Button
		Me.IgnoreBtn = New System.Windows.Forms.Button
		Me.Label2 = New System.Windows.Forms.Label
		Me.DrawingLabel = New System.Windows.Forms.Label
		Me.Label1 = New System.Windows.Forms.Label
		Me.BackColor = System.Drawing.Color.FromArgb(CType(224, Byte), CType(224, Byte), CType(224, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Text = "GDS Transfer"
		Me.ClientSize = New System.Drawing.Size(306, 127)
		Me.Location = New System.Drawing.Point(382, 326)
		Me.ControlBox = False
		Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ForeColor = System.Drawing.SystemColors.WindowText
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Visible = False
		Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
		Me.Enabled = True
		Me.KeyPreview = False
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = True
		Me.HelpButton = False
		Me.WindowState = System.Windows.Forms.FormWindowState.Normal
		Me.Name = "NoBIFFORM"
		Me.CancelBtn1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.CancelBtn1.BackColor = System.Drawing.SystemColors.Control
		Me.CancelBtn1.Text = "Cancel"
		Me.CancelBtn1.Size = New System.Drawing.Size(81, 25)
		Me.CancelBtn1.Location = New System.Drawing.Point(208, 88)
		Me.CancelBtn1.TabIndex = 2
		Me.CancelBtn1.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CancelBtn1.CausesValidation = True
		Me.CancelBtn1.Enabled = True
		Me.CancelBtn1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CancelBtn1.Cursor = System.Windows.Forms.Cursors.Default
		Me.CancelBtn1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CancelBtn1.TabStop = True
		Me.CancelBtn1.Name = "CancelBtn1"
		Me.IgnoreAllBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.IgnoreAllBtn.BackColor = System.Drawing.SystemColors.Control
		Me.IgnoreAllBtn.Text = "Ignore All"
		Me.IgnoreAllBtn.Size = New System.Drawing.Size(81, 25)
		Me.IgnoreAllBtn.Location = New System.Drawing.Point(112, 88)
		Me.IgnoreAllBtn.TabIndex = 1
		Me.IgnoreAllBtn.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.IgnoreAllBtn.CausesValidation = True
		Me.IgnoreAllBtn.Enabled = True
		Me.IgnoreAllBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.IgnoreAllBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.IgnoreAllBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.IgnoreAllBtn.TabStop = True
		Me.IgnoreAllBtn.Name = "IgnoreAllBtn"
		Me.IgnoreBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.IgnoreBtn.BackColor = System.Drawing.SystemColors.Control
		Me.IgnoreBtn.Text = "Ignore"
		Me.IgnoreBtn.Size = New System.Drawing.Size(81, 25)
		Me.IgnoreBtn.Location = New System.Drawing.Point(16, 88)
		Me.IgnoreBtn.TabIndex = 0
		Me.IgnoreBtn.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.IgnoreBtn.CausesValidation = True
		Me.IgnoreBtn.Enabled = True
		Me.IgnoreBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.IgnoreBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.IgnoreBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.IgnoreBtn.TabStop = True
		Me.IgnoreBtn.Name = "IgnoreBtn"
		Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(224, Byte), CType(224, Byte), CType(224, Byte))
		Me.Label2.Text = "Ignore this one, Ignore All or Cancel Transfer?"
		Me.Label2.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Label2.Size = New System.Drawing.Size(273, 17)
		Me.Label2.Location = New System.Drawing.Point(16, 56)
		Me.Label2.TabIndex = 5
		Me.Label2.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me.Label2.Enabled = True
		Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label2.UseMnemonic = True
		Me.Label2.Visible = True
		Me.Label2.AutoSize = False
		Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.Label2.Name = "Label2"
		Me.DrawingLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
		Me.DrawingLabel.BackColor = System.Drawing.Color.FromArgb(CType(224, Byte), CType(224, Byte), CType(224, Byte))
		Me.DrawingLabel.ForeColor = System.Drawing.SystemColors.WindowText
		Me.DrawingLabel.Size = New System.Drawing.Size(273, 17)
		Me.DrawingLabel.Location = New System.Drawing.Point(16, 32)
		Me.DrawingLabel.TabIndex = 4
		Me.DrawingLabel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.DrawingLabel.Enabled = True
		Me.DrawingLabel.Cursor = System.Windows.Forms.Cursors.Default
		Me.DrawingLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.DrawingLabel.UseMnemonic = True
		Me.DrawingLabel.Visible = True
		Me.DrawingLabel.AutoSize = False
		Me.DrawingLabel.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.DrawingLabel.Name = "DrawingLabel"
		Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
		Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(224, Byte), CType(224, Byte), CType(224, Byte))
		Me.Label1.Text = "No BIF or AIF file found for drawing:"
		Me.Label1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Label1.Size = New System.Drawing.Size(273, 17)
		Me.Label1.Location = New System.Drawing.Point(16, 8)
		Me.Label1.TabIndex = 3
		Me.Label1.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.Enabled = True
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.UseMnemonic = True
		Me.Label1.Visible = True
		Me.Label1.AutoSize = False
		Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.Label1.Name = "Label1"
		Me.Controls.Add(CancelBtn1)
		Me.Controls.Add(IgnoreAllBtn)
		Me.Controls.Add(IgnoreBtn)
		Me.Controls.Add(Label2)
		Me.Controls.Add(DrawingLabel)
		Me.Controls.Add(Label1)
	End Sub
	Public WithEvents CancelBtn1 As System.Windows.Forms.Button
	Public WithEvents DrawingLabel As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents IgnoreAllBtn As System.Windows.Forms.Button
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents IgnoreBtn As System.Windows.Forms.Button
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
#End Region

End Class
