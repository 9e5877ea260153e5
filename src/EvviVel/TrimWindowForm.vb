Namespace EvviVel
	Public Class TrimWindowForm

		Private Sub TrimWindowForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
			RadioClipboard.Checked = My.Settings.CopyToClipboard
			RadioDrawing.Checked = Not My.Settings.CopyToClipboard
			CheckBlock.Checked = My.Settings.CreateBlock
			CheckReactor.Checked = My.Settings.EnableReactor
		End Sub

		''' <summary>
		''' Saves the settings; the command reactor follows its setting at once. Cancel closes the
		''' dialog through its DialogResult and changes nothing.
		''' </summary>
		Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
			My.Settings.CopyToClipboard = RadioClipboard.Checked
			My.Settings.CreateBlock = CheckBlock.Checked
			My.Settings.EnableReactor = CheckReactor.Checked
			My.Settings.Save()
			If My.Settings.EnableReactor Then StartUp_Class_1.SetUpCommandReactor() Else StartUp_Class_1.DisableCommandReactor()
			DialogResult = DialogResult.OK
		End Sub
	End Class
End Namespace
