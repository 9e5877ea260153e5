Namespace EvviVel
	<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
	Partial Class TrimWindowForm
		Inherits System.Windows.Forms.Form

		'Form overrides dispose to clean up the component list.
		<System.Diagnostics.DebuggerNonUserCode()>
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
		<System.Diagnostics.DebuggerStepThrough()>
		Private Sub InitializeComponent()
			Me.ButtonOK = New System.Windows.Forms.Button()
			Me.ButtonCancel = New System.Windows.Forms.Button()
			Me.RadioClipboard = New System.Windows.Forms.RadioButton()
			Me.RadioDrawing = New System.Windows.Forms.RadioButton()
			Me.CheckBlock = New System.Windows.Forms.CheckBox()
			Me.CheckReactor = New System.Windows.Forms.CheckBox()
			Me.LabelReactor = New System.Windows.Forms.Label()
			Me.GroupResult = New System.Windows.Forms.GroupBox()
			Me.GroupResult.SuspendLayout()
			Me.SuspendLayout()
			'
			'ButtonOK
			'
			Me.ButtonOK.Location = New System.Drawing.Point(226, 170)
			Me.ButtonOK.Name = Strings.StringTable.CachedText12()
			Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
			Me.ButtonOK.TabIndex = 3
			Me.ButtonOK.Text = Strings.StringTable.CachedText13()
			Me.ButtonOK.UseVisualStyleBackColor = True
			'
			'ButtonCancel
			'
			Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
			Me.ButtonCancel.Location = New System.Drawing.Point(307, 170)
			Me.ButtonCancel.Name = Strings.StringTable.CachedText14()
			Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
			Me.ButtonCancel.TabIndex = 4
			Me.ButtonCancel.Text = Strings.StringTable.CachedText15()
			Me.ButtonCancel.UseVisualStyleBackColor = True
			'
			'RadioClipboard
			'
			Me.RadioClipboard.AutoSize = True
			Me.RadioClipboard.Location = New System.Drawing.Point(10, 20)
			Me.RadioClipboard.Name = Strings.StringTable.CachedText16()
			Me.RadioClipboard.TabIndex = 0
			Me.RadioClipboard.Text = Strings.StringTable.CachedText17()
			Me.RadioClipboard.UseVisualStyleBackColor = True
			'
			'RadioDrawing
			'
			Me.RadioDrawing.AutoSize = True
			Me.RadioDrawing.Location = New System.Drawing.Point(10, 43)
			Me.RadioDrawing.Name = Strings.StringTable.CachedText18()
			Me.RadioDrawing.TabIndex = 1
			Me.RadioDrawing.Text = Strings.StringTable.CachedText19()
			Me.RadioDrawing.UseVisualStyleBackColor = True
			'
			'CheckBlock
			'
			Me.CheckBlock.AutoSize = True
			Me.CheckBlock.Location = New System.Drawing.Point(10, 66)
			Me.CheckBlock.Name = Strings.StringTable.CachedText20()
			Me.CheckBlock.TabIndex = 2
			Me.CheckBlock.Text = Strings.StringTable.CachedText21()
			Me.CheckBlock.UseVisualStyleBackColor = True
			'
			'CheckReactor
			'
			Me.CheckReactor.AutoSize = True
			Me.CheckReactor.Location = New System.Drawing.Point(12, 138)
			Me.CheckReactor.Name = Strings.StringTable.CachedText22()
			Me.CheckReactor.TabIndex = 2
			Me.CheckReactor.Text = Strings.StringTable.CachedText23()
			Me.CheckReactor.UseVisualStyleBackColor = True
			'
			'LabelReactor
			'
			Me.LabelReactor.AutoSize = True
			Me.LabelReactor.Location = New System.Drawing.Point(12, 118)
			Me.LabelReactor.Name = Strings.StringTable.CachedText24()
			Me.LabelReactor.TabIndex = 1
			Me.LabelReactor.Text = Strings.StringTable.CachedText25()
			'
			'GroupResult
			'
			Me.GroupResult.Controls.Add(Me.RadioClipboard)
			Me.GroupResult.Controls.Add(Me.RadioDrawing)
			Me.GroupResult.Controls.Add(Me.CheckBlock)
			Me.GroupResult.Location = New System.Drawing.Point(12, 12)
			Me.GroupResult.Name = Strings.StringTable.CachedText26()
			Me.GroupResult.Size = New System.Drawing.Size(370, 95)
			Me.GroupResult.TabIndex = 0
			Me.GroupResult.TabStop = False
			Me.GroupResult.Text = Strings.StringTable.CachedText27()
			'
			'TrimWindowForm
			'
			Me.AcceptButton = Me.ButtonOK
			Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
			Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
			Me.CancelButton = Me.ButtonCancel
			Me.ClientSize = New System.Drawing.Size(394, 205)
			Me.Controls.Add(Me.GroupResult)
			Me.Controls.Add(Me.LabelReactor)
			Me.Controls.Add(Me.CheckReactor)
			Me.Controls.Add(Me.ButtonOK)
			Me.Controls.Add(Me.ButtonCancel)
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
			Me.MaximizeBox = False
			Me.MinimizeBox = False
			Me.Name = Strings.StringTable.CachedText28()
			Me.ShowInTaskbar = False
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			Me.Text = Strings.StringTable.CachedText29()
			Me.GroupResult.ResumeLayout(False)
			Me.GroupResult.PerformLayout()
			Me.ResumeLayout(False)
			Me.PerformLayout()

		End Sub

		Friend WithEvents ButtonOK As System.Windows.Forms.Button
		Friend WithEvents ButtonCancel As System.Windows.Forms.Button
		Friend WithEvents RadioClipboard As System.Windows.Forms.RadioButton
		Friend WithEvents RadioDrawing As System.Windows.Forms.RadioButton
		Friend WithEvents CheckBlock As System.Windows.Forms.CheckBox
		Friend WithEvents CheckReactor As System.Windows.Forms.CheckBox
		Friend WithEvents LabelReactor As System.Windows.Forms.Label
		Friend WithEvents GroupResult As System.Windows.Forms.GroupBox
	End Class
End Namespace
