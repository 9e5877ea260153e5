Imports Xunit
Imports EvviVel

Public Class DialogTests
	''' <summary>
	''' Runs TrimWindow_Settings in the host; once a T shows, the action works it.
	''' </summary>
	Private Shared Sub WithDialog(Of T As Form)(action As Action(Of T))
		' A 100 ms timer polls the open forms. Its ticks are handled while Run is still executing
		' the command, so the dialog can be worked while it is open.
		Dim timer As New Timer With {.Interval = 100}
		AddHandler timer.Tick, Sub()
								   Dim dialog = Application.OpenForms.OfType(Of T)().FirstOrDefault()
								   If dialog Is Nothing Then Return
								   ' Stopped before the action so a later tick cannot act on the
								   ' same dialog again.
								   timer.Stop()
								   action(dialog)
							   End Sub
		timer.Start()
		AddInTests.Run("TrimWindow_Settings")
	End Sub

	Private Shared Sub SetReactor(enable As Boolean)
		WithDialog(Of TrimWindowForm)(Sub(dialog)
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
		WithDialog(Of TrimWindowForm)(Sub(dialog)
					   shown = {dialog.RadioClipboard.Checked, dialog.RadioDrawing.Checked, dialog.CheckBlock.Checked, dialog.CheckReactor.Checked}
					   dialog.RadioDrawing.Checked = True
					   dialog.CheckBlock.Checked = True
					   dialog.CheckReactor.Checked = True
					   dialog.ButtonOK.PerformClick()
				   End Sub)
		' Shown state matches the settings: clipboard chosen, no block, and no reactor because
		' Start was given False.
		Assert.Equal({True, False, False, False}, shown)
		Assert.Equal({False, True, True}, {settings.CopyToClipboard, settings.CreateBlock, settings.EnableReactor})
		' Setting EnableReactor directly does not restart the reactor, but OK with the box checked
		' does, giving one run per REGEN.
		Assert.Equal(1, AddInTests.ReactorRuns(AddInTests.Run("REGEN")))
		WithDialog(Of TrimWindowForm)(Sub(dialog)
					   dialog.RadioClipboard.Checked = True
					   dialog.CheckReactor.Checked = False
					   dialog.ButtonCancel.PerformClick()
				   End Sub)
		' Cancel leaves all three settings as OK saved them.
		Assert.Equal({False, True, True}, {settings.CopyToClipboard, settings.CreateBlock, settings.EnableReactor})
		SetReactor(False)
		Assert.Equal(0, AddInTests.ReactorRuns(AddInTests.Run("REGEN")))
		SetReactor(True)
		Assert.Equal(1, AddInTests.ReactorRuns(AddInTests.Run("REGEN")))
	End Sub

	<Fact>
	Public Sub NewerVersionGetsAMessageInsteadOfTheDialog()
		' 26.0 is above the limit, so some other form shows instead. Of Form takes the first open
		' form of any type.
		Environment.SetEnvironmentVariable("ACAD_VERSION", "26.0")
		Dim shown As Form = Nothing
		WithDialog(Of Form)(Sub(form)
								shown = form
								form.Close()
							End Sub)
		' Cleared before the asserts, so a failing assert leaves no version behind for later
		' tests.
		Environment.SetEnvironmentVariable("ACAD_VERSION", Nothing)
		Assert.NotNull(shown)
		Assert.IsNotType(Of TrimWindowForm)(shown)
	End Sub
End Class
