Imports Xunit
Imports EvviVel
Imports Strings

' The stand-in's state is shared: no test runs beside another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class AddInTests
	''' <summary>
	''' Window title that Start puts in ACAD_TITLE. With it the reactor tests see reactor output,
	''' while a null title leaves IsArchitecture False and gives none.
	''' </summary>
	Friend Const ArchitectureTitle As String = "AutoCAD Architecture 2026 - [Drawing1.dwg]"

	''' <summary>
	''' Runs the action, or the typed lines in the stand-in host, and returns what it printed.
	''' </summary>
	Friend Shared Function Capture(action As Action) As String
		' The original writer is kept and put back in Finally, so a throwing action still leaves
		' Console.Out as it was for the next test.
		Dim original = Console.Out
		Dim output As New IO.StringWriter
		Console.SetOut(output)
		Try
			action()
		Finally
			Console.SetOut(original)
		End Try
		Return output.ToString()
	End Function

	Friend Shared Function Run(ParamArray lines As String()) As String
		' Each line goes to Host.Execute in array order, all inside one capture.
		Return Capture(Sub() Array.ForEach(lines, AddressOf Host.Execute))
	End Function

	''' <summary>
	''' Loads the add-in afresh in a new current document, as AutoCAD starts a session.
	''' </summary>
	Friend Shared Function Start(title As String, enableReactor As Boolean) As String
		' Clears what an earlier test left: its reactor, the cached IsArchitecture result and any
		' ACAD_VERSION. The load then decides them again from the title and the setting given
		' here.
		StartUp_Class_1.DisableCommandReactor()
		StartUp_Class_1.IsArchitecture = Nothing
		Environment.SetEnvironmentVariable("ACAD_TITLE", title)
		Environment.SetEnvironmentVariable("ACAD_VERSION", Nothing)
		Global.My.MySettings.Default.EnableReactor = enableReactor
		Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument = New Autodesk.AutoCAD.ApplicationServices.Document
		Return Capture(Sub() Host.LoadAddIn(GetType(md_Commands).Assembly.Location))
	End Function

	Friend Shared Function ReactorRuns(output As String) As Integer
		' Splitting on LF and trimming the end also drops a CR, so both line endings count. A line
		' counts only if it equals the trimmed reactor text.
		Return output.Split({vbLf}, StringSplitOptions.None).Count(Function(line) line.TrimEnd() = StringTable.CachedText33().Trim())
	End Function

	<Fact>
	Public Sub StartPrintsTheBanner()
		Dim info = StartUp_Class_1.GetAssemblyInfo()
		Assert.Contains(StringTable.CachedText34() + info.ProductName + StringTable.CachedText35() + info.Version.ToString +
						StringTable.CachedText36() + info.CompanyName + StringTable.CachedText37(), Start(Nothing, False))
	End Sub

	<Fact>
	Public Sub ReactorRunsOnceAfterRegenInTheCurrentDocumentUntilTurnedOff()
		Start(ArchitectureTitle, True)
		Assert.Equal(1, ReactorRuns(Run("REGEN")))
		' NEW gives no reactor output, and the next REGEN still gives exactly one, not two.
		Assert.Equal(0, ReactorRuns(Run("NEW")))
		Assert.Equal(1, ReactorRuns(Run("REGEN")))
		Global.My.MySettings.Default.EnableReactor = False
		Assert.Equal(0, ReactorRuns(Run("REGEN")))
		' Turning the setting back on by itself does not bring the reactor back, so the count
		' stays 0.
		Global.My.MySettings.Default.EnableReactor = True
		Assert.Equal(0, ReactorRuns(Run("REGEN")))
	End Sub

	<Fact>
	Public Sub NoReactorOutsideArchitecture()
		Start(Nothing, True)
		Assert.False(StartUp_Class_1.IsArchitecture)
		Assert.Equal(0, ReactorRuns(Run("REGEN")))
	End Sub

	<Theory>
	<InlineData("24.3s", True)>
	<InlineData("25.1s", True)>
	<InlineData("25.2s", False)>
	<InlineData("R25.1", False)>
	<InlineData("24.3s", True, "de-DE")>
	Public Sub ValidCadVersionAllowsUpToTheLimit(version As String, valid As Boolean, Optional culture As String = "")
		' 24.3s and 25.1s pass the 25.1 limit, 25.2s is above it and R25.1 is refused. The de-DE
		' case checks that 24.3s still passes under a comma-decimal culture.
		Environment.SetEnvironmentVariable("ACAD_VERSION", version)
		Dim original = Globalization.CultureInfo.CurrentCulture
		Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(culture)
		Try
			Assert.Equal(valid, md_Commands.ValidCadVersion(25.1))
		Finally
			Threading.Thread.CurrentThread.CurrentCulture = original
		End Try
	End Sub

	<Fact>
	Public Sub LispTrimWindowStopsAtTheLicence()
		Start(Nothing, False)
		Console.SetIn(New IO.StringReader("1,1" & vbLf & "2,2" & vbLf))
		Dim output = Run("(l+TrimWindow)")
		Assert.DoesNotContain(StringTable.CachedText46(), output)
		Assert.EndsWith("nil", output.TrimEnd())
	End Sub
End Class
