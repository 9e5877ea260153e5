Imports Xunit
Imports EvviVel

Public Class DialogTests
	''' <summary>
	''' Runs TrimWindow_Settings in the host; once the dialog shows, the action works it.
	''' </summary>
	Private Shared Sub WithDialog(action As Action(Of TrimWindowForm))
		Dim timer As New Timer With {.Interval = 100}
		AddHandler timer.Tick, Sub()
								   Dim dialog = Application.OpenForms.OfType(Of TrimWindowForm)().FirstOrDefault()
								   If dialog Is Nothing Then Return
								   timer.Stop()
								   action(dialog)
							   End Sub
		timer.Start()
		AddInTests.Run("TrimWindow_Settings")
	End Sub

	Private Shared Sub SetReactor(enable As Boolean)
		WithDialog(Sub(dialog)
					   dialog.CheckReactor.Checked = enable
					   dialog.ButtonOK.PerformClick()
				   End Sub)
	End Sub

	<Fact>
	Public Sub DialogShowsTheSettingsAndSavesThemOnOKOnlyAndTheReactorFollows()
		AddInTests.Start(AddInTests.ArchitectureTitle, False)
		Dim settings = Global.My.MySettings.Default
		settings.CopyToClipboard = True
		settings.CreateBlock = False
		Dim shown As Boolean() = Nothing
		WithDialog(Sub(dialog)
					   shown = {dialog.RadioClipboard.Checked, dialog.RadioDrawing.Checked, dialog.CheckBlock.Checked, dialog.CheckReactor.Checked}
					   dialog.RadioDrawing.Checked = True
					   dialog.CheckBlock.Checked = True
					   dialog.CheckReactor.Checked = True
					   dialog.ButtonOK.PerformClick()
				   End Sub)
		Assert.Equal({True, False, False, False}, shown)
		Assert.Equal({False, True, True}, {settings.CopyToClipboard, settings.CreateBlock, settings.EnableReactor})
		Assert.Equal(1, AddInTests.ReactorRuns(AddInTests.Run("REGEN")))
		WithDialog(Sub(dialog)
					   dialog.RadioClipboard.Checked = True
					   dialog.CheckReactor.Checked = False
					   dialog.ButtonCancel.PerformClick()
				   End Sub)
		Assert.Equal({False, True, True}, {settings.CopyToClipboard, settings.CreateBlock, settings.EnableReactor})
		SetReactor(False)
		Assert.Equal(0, AddInTests.ReactorRuns(AddInTests.Run("REGEN")))
		SetReactor(True)
		Assert.Equal(1, AddInTests.ReactorRuns(AddInTests.Run("REGEN")))
	End Sub
End Class
