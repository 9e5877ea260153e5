' Starts the plug-in and keeps an optional follow-up reaction to one finished command. Init
' activates three helper libraries with one shared key text and builds the shared license object.
' It then prints a product banner when a document is open and calls SetUpCommandReactor. That
' method decides once, from the main window title, whether the host counts as the architecture
' variant. Only then, and only when the EnableReactor setting is on, it hooks
' DocumentBecameCurrent so that the CommandEnded handler follows the active document. A matching
' command end is deferred to the next Idle event, which sends a command string to the hooked
' document.
Imports PELREDEX_AutoCAD.Commons1
Imports PELREDEX_AutoCAD.Commons2
Imports PELREDEX_AutoCAD.Geometry.GeometryModule
Imports FENROTOR_World
Imports PELREDEX_AutoCAD.Geometry

Namespace EvviVel
	Public Class StartUp_Class_1

		''' <summary>
		''' Document whose CommandEnded event currently carries OnCommandEnd; EnableCommandReactor
		''' swaps it and OnCommandEnd clears it when the setting is turned off.
		''' </summary>
		Private Shared _currentDocument As Autodesk.AutoCAD.ApplicationServices.Document
		''' <summary>
		''' Created in InitializeLibraries and used by the command code for license and trial
		''' checks, so Init must run before any command uses it.
		''' </summary>
		Friend Shared _license As License


		''' <summary>
		''' Nullable so the window-title test in SetUpCommandReactor runs only once; Nothing means
		''' not yet checked.
		''' </summary>
		Public Shared IsArchitecture? As Boolean = Nothing
		Public Shared reactorEnabled As Boolean = False

		''' <summary>
		''' True from a matching command end until the next Idle event, so several quick command
		''' ends add only one Idle handler.
		''' </summary>
		Shared bo_ReactorRunning As Boolean = False

		Public Shared Sub Terminate()

		End Sub

		Public Shared Sub Init()

			InitializeLibraries()
			If ThisDocument() IsNot Nothing Then WriteStartupMessage()

			SetUpCommandReactor()

		End Sub

		Public Shared Sub DisableCommandReactor()
			' Guarded by reactorEnabled so DocumentBecameCurrent is unhooked only when
			' SetUpCommandReactor hooked it.
			If reactorEnabled Then _
				RemoveHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf EnableCommandReactor
			If _currentDocument IsNot Nothing Then RemoveHandler _currentDocument.CommandEnded, AddressOf OnCommandEnd
			reactorEnabled = False
		End Sub

		Public Shared Sub SetUpCommandReactor()
			' Stops a second call from adding DocumentBecameCurrent twice.
			If reactorEnabled Then Exit Sub
			If Not IsArchitecture.HasValue Then
				Dim windowText As String = Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Text
				' Keeps the title up to and including the first occurrence of a marker text; if
				' the marker is absent, IndexOf gives -1, so Substring(0, 0) yields an empty
				' string and the check below is False.
				windowText = windowText.Substring(0, windowText.IndexOf(Strings.StringTable.CachedText30()) + 1)
				IsArchitecture = windowText.Contains(Strings.StringTable.CachedText31())
			End If

			If IsArchitecture = True AndAlso My.Settings.EnableReactor Then
				AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf EnableCommandReactor
				' Called directly so the document that is already active gets hooked without
				' waiting for a document switch.
				EnableCommandReactor(Nothing, Nothing)
				reactorEnabled = True
			End If
		End Sub

		Private Shared Sub EnableCommandReactor(snd As Object, e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
			If IsArchitecture Then
				' Unhooks the previous document first, so at most one document at a time raises
				' OnCommandEnd.
				If _currentDocument IsNot Nothing Then RemoveHandler _currentDocument.CommandEnded, AddressOf OnCommandEnd
				If My.Settings.EnableReactor Then
					Dim mdoc As Autodesk.AutoCAD.ApplicationServices.Document = ThisDocument()
					If mdoc Is Nothing Then Exit Sub
					_currentDocument = mdoc
					AddHandler mdoc.CommandEnded, AddressOf OnCommandEnd
				End If
			End If
		End Sub
		Private Shared Sub OnCommandEnd(snd As Object, e As Autodesk.AutoCAD.ApplicationServices.CommandEventArgs)
			' The setting can be switched off while running; the handler then detaches itself from
			' the document it is attached to.
			If My.Settings.EnableReactor = False Then
				RemoveHandler _currentDocument.CommandEnded, AddressOf OnCommandEnd
				_currentDocument = Nothing
				Exit Sub
			End If
			If Not bo_ReactorRunning Then
				' Only this one global command name starts the follow-up.
				If e.GlobalCommandName = Strings.StringTable.CachedText32() Then
					bo_ReactorRunning = True
					' Defers the follow-up until AutoCAD next goes idle, rather than running it
					' inside the CommandEnded callback.
					AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.Idle, AddressOf OnCommandEnd_Idle
				End If
			End If
		End Sub
		Private Shared Sub OnCommandEnd_Idle(snd As Object, e As EventArgs)
			' Resets the flag and unhooks before sending, so each trigger runs this handler only
			' once.
			bo_ReactorRunning = False
			RemoveHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.Idle, AddressOf OnCommandEnd_Idle
			' The three False arguments mean the document is not activated, is not wrapped up as
			' inactive, and the command is not echoed.
			_currentDocument.SendStringToExecute(Strings.StringTable.CachedText33(), False, False, False)
		End Sub


		Friend Shared Sub WriteStartupMessage()
			' Builds one line from four table texts around the product name, version and company,
			' all read from this assembly's attributes.
			ThisEditor().WriteMessage(
				Strings.StringTable.CachedText34() + GetAssemblyInfo().ProductName +
					Strings.StringTable.CachedText35() + GetAssemblyInfo().Version.ToString +
					Strings.StringTable.CachedText36() + GetAssemblyInfo().CompanyName +
					Strings.StringTable.CachedText37()
			)
		End Sub

		Friend Shared Sub InitializeLibraries()
			PELREDEX_AutoCAD.Commons1.Activate(Strings.StringTable.CachedText38())
			PELREDEX_AutoCAD.Commons2.Activate(Strings.StringTable.CachedText38())
			PELREDEX_AutoCAD.Geometry.GeometryModule.Activate(Strings.StringTable.CachedText38())
			' TrialMode.Enabled allows trial use; the host's COM application object and the
			' plug-in folder are passed to the license code.
			_license = License.NewLicense(New LicenseOptions With {
																				.AppPath =
																					My.Application.Info.DirectoryPath,
																				.iCode = Strings.StringTable.CachedText39(),
																				.ProductName = GetAssemblyInfo().ProductName,
																				.ProductVersion =
																					GetAssemblyInfo().Version,
																				.AcadAppCOM =
																					Autodesk.AutoCAD.ApplicationServices.Application.
																						AcadApplication,
																				.SpecialKey = Strings.StringTable.CachedText40(),
																				.TrialMode = License.TrialMode.Enabled
																	},
																	Strings.StringTable.CachedText38())
		End Sub

		''' <summary>
		''' Builds a new AssemblyInfo on each call from the attributes of this plug-in assembly.
		''' </summary>
		Friend Shared Function GetAssemblyInfo() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
			Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Reflection.Assembly.GetExecutingAssembly)
		End Function
	End Class
End Namespace
