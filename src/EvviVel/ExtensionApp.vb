Imports Autodesk.AutoCAD.Runtime

<Assembly: ExtensionApplication(GetType(EvviVel.ExtensionApp))>
<Assembly: CommandClass(GetType(EvviVel.md_Commands))>

Namespace EvviVel
	''' <summary>
	''' The class AutoCAD creates and starts when it loads the add-in.
	''' </summary>
	Public Class ExtensionApp
		Implements IExtensionApplication

		Public Sub Initialize() Implements IExtensionApplication.Initialize
			StartUp_Class_1.Init()
		End Sub

		Public Sub Terminate() Implements IExtensionApplication.Terminate
			StartUp_Class_1.Terminate()
		End Sub
	End Class
End Namespace
