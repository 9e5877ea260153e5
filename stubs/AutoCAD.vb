' AutoCAD stand-in: a plain stand-in for the AutoCAD .NET API, in its namespaces, with only the
' members that the add-in and the helper library replacement call. Host.vb is its command line.
Imports System.Globalization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.ApplicationServices.Core
	Public Class Application
		Public Shared ReadOnly Property DocumentManager As New DocumentCollection
		Public Shared ReadOnly Property MainWindow As New Window
		Public Shared Event Idle As EventHandler

		Friend Shared Sub RaiseIdle()
			RaiseEvent Idle(Nothing, EventArgs.Empty)
		End Sub

		''' <summary>
		''' ACADVER comes from the environment variable ACAD_VERSION; other names are unknown.
		''' </summary>
		Public Shared Function GetSystemVariable(name As String) As Object
			If name.ToUpper() = "ACADVER" Then Return If(Environment.GetEnvironmentVariable("ACAD_VERSION"), "25.1s")
			Return Nothing
		End Function
	End Class
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices
	Public Class Application
		Inherits Core.Application

		''' <summary>
		''' There is no COM application here.
		''' </summary>
		Public Shared ReadOnly Property AcadApplication As Object

		Public Shared Function ShowModalDialog(formToShow As Windows.Forms.Form) As Windows.Forms.DialogResult
			Return formToShow.ShowDialog()
		End Function
	End Class

	Public Class Window
		''' <summary>
		''' The main window's title comes from the environment variable ACAD_TITLE.
		''' </summary>
		Public ReadOnly Property Text As String
			Get
				Return If(Environment.GetEnvironmentVariable("ACAD_TITLE"), "AutoCAD 2026 - [Drawing1.dwg]")
			End Get
		End Property
	End Class

	Public Class DocumentCollection
		Private _active As New Document
		Public Event DocumentBecameCurrent As EventHandler(Of DocumentCollectionEventArgs)

		Public Property MdiActiveDocument As Document
			Get
				Return _active
			End Get
			Set(value As Document)
				_active = value
				RaiseEvent DocumentBecameCurrent(Me, New DocumentCollectionEventArgs)
			End Set
		End Property
	End Class

	Public Class DocumentCollectionEventArgs
		Inherits EventArgs
	End Class

	Public Class CommandEventArgs
		Inherits EventArgs
		Public ReadOnly Property GlobalCommandName As String

		Friend Sub New(globalCommandName As String)
			Me.GlobalCommandName = globalCommandName
		End Sub
	End Class

	Public Class Document
		Public ReadOnly Property Database As New Database
		Public ReadOnly Property Editor As New EditorInput.Editor(Me)
		''' <summary>
		''' What SendStringToExecute queued; the host runs it after the next Idle.
		''' </summary>
		Friend ReadOnly Queued As New Queue(Of String)
		Public Event CommandEnded As EventHandler(Of CommandEventArgs)

		Friend Sub RaiseCommandEnded(globalCommandName As String)
			RaiseEvent CommandEnded(Me, New CommandEventArgs(globalCommandName))
		End Sub

		Public Function LockDocument() As DocumentLock
			Return New DocumentLock
		End Function

		Public Sub SendStringToExecute(command As String, activate As Boolean, wrapUpInactiveDoc As Boolean, echoCommand As Boolean)
			Queued.Enqueue(command)
		End Sub
	End Class

	Public Class DocumentLock
		Implements IDisposable

		Public Sub Dispose() Implements IDisposable.Dispose
		End Sub
	End Class
End Namespace

Namespace Autodesk.AutoCAD.Runtime
	Public Interface IExtensionApplication
		Sub Initialize()
		Sub Terminate()
	End Interface

	Public Class ExtensionApplicationAttribute
		Inherits Attribute
		Public ReadOnly Property Type As Type

		Public Sub New(type As Type)
			Me.Type = type
		End Sub
	End Class

	Public Class CommandClassAttribute
		Inherits Attribute
		Public ReadOnly Property Type As Type

		Public Sub New(type As Type)
			Me.Type = type
		End Sub
	End Class

	Public Enum CommandFlags
		Modal = 0
		NoUndoMarker = 256
	End Enum

	Public Class CommandMethodAttribute
		Inherits Attribute
		Public ReadOnly Property GlobalName As String

		Public Sub New(groupName As String, globalName As String, flags As CommandFlags)
			Me.GlobalName = globalName
		End Sub
	End Class

	Public Class LispFunctionAttribute
		Inherits Attribute
		Public ReadOnly Property GlobalName As String

		Public Sub New(globalName As String)
			Me.GlobalName = globalName
		End Sub
	End Class
End Namespace

Namespace Autodesk.AutoCAD.EditorInput
	Public Enum PromptStatus
		OK
		None
		Cancel
		[Error]
	End Enum

	Public Class PromptPointOptions
		Public ReadOnly Property Message As String
		Public Property AllowNone As Boolean

		Public Sub New(message As String)
			Me.Message = message
		End Sub
	End Class

	Public Class PromptCornerOptions
		Inherits PromptPointOptions

		Public Sub New(message As String, basePoint As Point3d)
			MyBase.New(message)
		End Sub
	End Class

	Public Class PromptPointResult
		Public Status As PromptStatus
		Public Value As Point3d
	End Class

	Public Class PromptSelectionResult
		Public Status As PromptStatus
		Public Value As SelectionSet
	End Class

	Public Class SelectionSet
		Public Function GetObjectIds() As ObjectId()
			Throw New NotImplementedException()
		End Function
	End Class

	Public Class Editor
		Friend ReadOnly Document As ApplicationServices.Document

		Friend Sub New(document As ApplicationServices.Document)
			Me.Document = document
		End Sub

		Public Sub WriteMessage(message As String)
			Console.Write(message)
		End Sub

		''' <summary>
		''' Reads "x,y" or "x,y,z" from the command line; Enter gives None, the end of input Cancel.
		''' </summary>
		Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
			Dim n As Double() = Nothing
			Dim status As PromptStatus = Ask(options.Message, n, 2, 3)
			If status <> PromptStatus.OK Then Return New PromptPointResult With {.Status = status}
			Return New PromptPointResult With {.Status = status, .Value = New Point3d(n(0), n(1), If(n.Length = 3, n(2), 0))}
		End Function

		Public Function GetCorner(options As PromptCornerOptions) As PromptPointResult
			Return GetPoint(options)
		End Function

		Public Function SelectCrossingPolygon(polygon As Point3dCollection) As PromptSelectionResult
			Throw New NotImplementedException()
		End Function

		Public Sub SetImpliedSelection(ids As ObjectId())
			Throw New NotImplementedException()
		End Sub

		''' <summary>
		''' Asks until the line holds one of the given counts of comma-separated numbers.
		''' </summary>
		Private Function Ask(message As String, ByRef numbers As Double(), ParamArray counts As Integer()) As PromptStatus
			Do
				Console.Write(message)
				Dim line As String = Host.ReadLine()
				If line Is Nothing Then Return PromptStatus.Cancel
				If line.Trim() = "" Then Return PromptStatus.None
				Try
					numbers = Array.ConvertAll(line.Split(","c), Function(s) Double.Parse(s, CultureInfo.InvariantCulture))
					If Array.IndexOf(counts, numbers.Length) >= 0 Then Return PromptStatus.OK
				Catch ex As FormatException
				End Try
				Console.WriteLine("Invalid input.")
			Loop
		End Function
	End Class
End Namespace

Namespace Autodesk.AutoCAD.Geometry
	Public Structure Point3d
		Public ReadOnly X, Y, Z As Double

		Public Sub New(x As Double, y As Double, z As Double)
			Me.X = x : Me.Y = y : Me.Z = z
		End Sub
	End Structure

	Public Structure Point2d
		Public ReadOnly X, Y As Double

		Public Sub New(x As Double, y As Double)
			Me.X = x : Me.Y = y
		End Sub
	End Structure

	Public Class Point3dCollection
		Inherits List(Of Point3d)
	End Class
End Namespace

Namespace Autodesk.AutoCAD.DatabaseServices
	Public Class ResultBuffer
	End Class

	Public Enum LispDataType
		Nil = 5019
		T_atom = 5021
	End Enum

	Public Structure TypedValue
		Public ReadOnly TypeCode As Integer

		Public Sub New(typeCode As Integer)
			Me.TypeCode = typeCode
		End Sub
	End Structure

	Public Enum OpenMode
		ForRead
		ForWrite
	End Enum

	''' <summary>
	''' Stands for the object it names.
	''' </summary>
	Public Structure ObjectId
		Private ReadOnly _target As DBObject

		Friend Sub New(target As DBObject)
			_target = target
		End Sub

		Public Function GetObject(mode As OpenMode) As DBObject
			Return _target
		End Function
	End Structure

	Public MustInherit Class DBObject
		Implements IDisposable
		Public Property IsErased As Boolean

		Public ReadOnly Property ObjectId As ObjectId
			Get
				Return New ObjectId(Me)
			End Get
		End Property

		Public Sub [Erase]()
			IsErased = True
		End Sub

		Public Sub Dispose() Implements IDisposable.Dispose
		End Sub
	End Class

	Public MustInherit Class Entity
		Inherits DBObject
	End Class

	''' <summary>
	''' Straight segments only: bulges and widths are taken and not kept.
	''' </summary>
	Public Class Polyline
		Inherits Entity
		Private ReadOnly _vertices As New List(Of Point2d)
		Public Property Closed As Boolean

		Public Sub New(vertices As Integer)
		End Sub

		Public Sub AddVertexAt(index As Integer, pt As Point2d, bulge As Double, startWidth As Double, endWidth As Double)
			_vertices.Insert(index, pt)
		End Sub
	End Class

	Public Class Database
		Public ReadOnly Property TransactionManager As New TransactionManager
	End Class

	Public Class TransactionManager
		Public Function StartTransaction() As Transaction
			Return New Transaction
		End Function
	End Class

	''' <summary>
	''' Changes take effect at once; Commit and Dispose have nothing left to do.
	''' </summary>
	Public Class Transaction
		Implements IDisposable

		Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
			Return id.GetObject(mode)
		End Function

		Public Sub Commit()
		End Sub

		Public Sub Dispose() Implements IDisposable.Dispose
		End Sub
	End Class
End Namespace
