' AutoCAD stand-in, the host's part: loads the add-in and starts it as AutoCAD would, then runs the
' command line read from standard input: (name) calls a LISP function, a word runs a command.
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

Public Module Host
	Private ReadOnly Commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
	Private ReadOnly LispFunctions As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
	Private _extension As IExtensionApplication

	<STAThread>
	Public Sub Main(args As String())
		LoadAddIn(args(0))
		Dim line As String = ReadLine()
		Do While line IsNot Nothing
			Execute(line)
			line = ReadLine()
		Loop
		_extension.Terminate()
	End Sub

	''' <summary>
	''' Registers the commands and LISP functions of the classes that CommandClass names, then
	''' creates the class that ExtensionApplication names and calls its Initialize.
	''' </summary>
	Public Sub LoadAddIn(path As String)
		Dim addIn As Assembly = Assembly.LoadFrom(path)
		For Each commandClass As CommandClassAttribute In addIn.GetCustomAttributes(GetType(CommandClassAttribute))
			For Each method As MethodInfo In commandClass.Type.GetMethods()
				Dim command = method.GetCustomAttribute(Of CommandMethodAttribute)()
				If command IsNot Nothing Then Commands(command.GlobalName) = method
				Dim lisp = method.GetCustomAttribute(Of LispFunctionAttribute)()
				If lisp IsNot Nothing Then LispFunctions(lisp.GlobalName) = method
			Next
		Next
		_extension = Activator.CreateInstance(addIn.GetCustomAttribute(Of ExtensionApplicationAttribute)().Type)
		_extension.Initialize()
	End Sub

	''' <summary>
	''' A line read from standard input is echoed, as the command line shows what was typed.
	''' </summary>
	Friend Function ReadLine() As String
		Dim line As String = Console.ReadLine()
		If line IsNot Nothing Then Console.WriteLine(line)
		Return line
	End Function

	Public Sub Execute(line As String)
		line = line.Trim()
		If line.StartsWith("(") Then
			Dim name As String = line.Trim("("c, ")"c).Split(" "c)(0)
			Dim lisp As MethodInfo = Nothing
			If LispFunctions.TryGetValue(name, lisp) Then
				Console.WriteLine(LispText(lisp.Invoke(Nothing, {Nothing})))
			Else
				Console.WriteLine("; error: no function definition: " & name.ToUpper())
			End If
			Return
		End If
		For Each word As String In line.Split(New Char() {}, StringSplitOptions.RemoveEmptyEntries)
			RunCommand(word.TrimStart("_"c, "."c).ToUpper())
		Next
	End Sub

	Private Function LispText(result As Object) As String
		If TypeOf result Is TypedValue Then result = (result.TypeCode = LispDataType.T_atom)
		If result Is Nothing OrElse result.Equals(False) Then Return "nil"
		Return If(result.Equals(True), "T", result.ToString())
	End Function

	''' <summary>
	''' REGEN only ends; NEW opens another document and makes it current. Each command's end is
	''' followed by one Idle, then by what SendStringToExecute queued in the current document.
	''' </summary>
	Private Sub RunCommand(name As String)
		Dim document As Document = Core.Application.DocumentManager.MdiActiveDocument
		Dim command As MethodInfo = Nothing
		If Commands.TryGetValue(name, command) Then
			command.Invoke(Nothing, Nothing)
		ElseIf name = "NEW" Then
			Core.Application.DocumentManager.MdiActiveDocument = New Document
		ElseIf name <> "REGEN" Then
			Console.WriteLine("Unknown command """ & name & """.")
			Return
		End If
		document.RaiseCommandEnded(name)
		Core.Application.RaiseIdle()
		Dim queued As Queue(Of String) = Core.Application.DocumentManager.MdiActiveDocument.Queued
		Do While queued.Count > 0
			Dim typed As String = queued.Dequeue()
			Console.WriteLine(typed)
			Execute(typed)
		Loop
	End Sub
End Module
