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
			' An unknown name gives Nothing in this stub, unlike AutoCAD, which throws an
			' exception for a system variable it does not know.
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

		''' <summary>
		''' The dialog is shown with no owner in this stub, whereas AutoCAD makes its main window
		''' the owner of the modal dialog.
		''' </summary>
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
			' The lock returned here locks nothing and its Dispose frees nothing, whereas AutoCAD
			' locks the document until the lock is disposed.
			Return New DocumentLock
		End Function

		Public Sub SendStringToExecute(command As String, activate As Boolean, wrapUpInactiveDoc As Boolean, echoCommand As Boolean)
			' The three flags are ignored in this stub; AutoCAD uses them to activate the
			' document, wrap up an inactive one and echo the string.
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
		NoUndoMarker = 256
	End Enum

	Public Class CommandMethodAttribute
		Inherits Attribute
		Public ReadOnly Property GlobalName As String

		''' <summary>
		''' The group name and the flags are dropped in this stub, unlike AutoCAD's attribute, which
		''' keeps them as properties.
		''' </summary>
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

		''' <summary>
		''' The base point is dropped in this stub, so GetCorner asks like GetPoint; AutoCAD draws a
		''' rectangle from the base point while the corner is picked.
		''' </summary>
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

	Public Class PromptDoubleResult
		Public Status As PromptStatus
		Public Value As Double
	End Class

	Public Class SelectionSet
		Private ReadOnly _ids As ObjectId()

		Friend Sub New(ids As ObjectId())
			_ids = ids
		End Sub

		Public Function GetObjectIds() As ObjectId()
			Return _ids
		End Function
	End Class

	Public Class Editor
		Friend ReadOnly Document As ApplicationServices.Document
		Friend ImpliedSelection As ObjectId()
		Public Property CurrentUserCoordinateSystem As Matrix3d = Matrix3d.Identity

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

		Public Function GetDouble(message As String) As PromptDoubleResult
			Dim n As Double() = Nothing
			Dim status As PromptStatus = Ask(message, n, 1)
			Return New PromptDoubleResult With {.Status = status, .Value = If(status = PromptStatus.OK, n(0), 0)}
		End Function

		''' <summary>
		''' The entities of the current space whose extents meet the extents of the polygon, given
		''' in the current user coordinate system.
		''' </summary>
		Public Function SelectCrossingPolygon(polygon As Point3dCollection) As PromptSelectionResult
			Dim corners = polygon.Select(Function(p) p.TransformBy(CurrentUserCoordinateSystem)).ToList()
			Dim space As BlockTableRecord = Document.Database.CurrentSpaceId.GetObject(OpenMode.ForRead)
			Dim ids As New List(Of ObjectId)
			For Each id As ObjectId In space
				Dim entity As Entity = id.GetObject(OpenMode.ForRead)
				Dim points = entity.Vertices()
				' Only boxes are compared in this stub, so an entity is selected when its extents
				' meet the polygon's extents, even if its shape never touches the polygon; AutoCAD
				' tests the polygon itself.
				If Not entity.IsErased AndAlso points.Min(Function(p) p.X) <= corners.Max(Function(p) p.X) AndAlso points.Max(Function(p) p.X) >= corners.Min(Function(p) p.X) AndAlso
					points.Min(Function(p) p.Y) <= corners.Max(Function(p) p.Y) AndAlso points.Max(Function(p) p.Y) >= corners.Min(Function(p) p.Y) Then ids.Add(id)
			Next
			Return New PromptSelectionResult With {.Status = If(ids.Count > 0, PromptStatus.OK, PromptStatus.Error), .Value = New SelectionSet(ids.ToArray())}
		End Function

		Public Sub SetImpliedSelection(ids As ObjectId())
			ImpliedSelection = ids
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

		Public Shared Operator -(a As Point3d, b As Point3d) As Vector3d
			Return New Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
		End Operator

		Public Function TransformBy(leftSide As Matrix3d) As Point3d
			Dim p As Double() = leftSide.Apply(Me)
			Return New Point3d(p(0), p(1), p(2))
		End Function
	End Structure

	Public Structure Vector3d
		Public ReadOnly X, Y, Z As Double
		Public Shared ReadOnly ZAxis As New Vector3d(0, 0, 1)

		Public Sub New(x As Double, y As Double, z As Double)
			Me.X = x : Me.Y = y : Me.Z = z
		End Sub
	End Structure

	''' <summary>
	''' An affine transform: a 4 by 4 matrix that acts on points as columns.
	''' </summary>
	Public Class Matrix3d
		Private ReadOnly _m(3, 3) As Double

		Private Sub New()
			For i = 0 To 3
				_m(i, i) = 1
			Next
		End Sub

		Public Shared ReadOnly Property Identity As Matrix3d
			Get
				Return New Matrix3d
			End Get
		End Property

		Public Shared Function Displacement(vector As Vector3d) As Matrix3d
			Dim result As New Matrix3d
			result._m(0, 3) = vector.X : result._m(1, 3) = vector.Y : result._m(2, 3) = vector.Z
			Return result
		End Function

		Public Shared Function Scaling(scaleAll As Double, center As Point3d) As Matrix3d
			Dim result As New Matrix3d
			For i = 0 To 2
				result._m(i, i) = scaleAll
			Next
			Return About(center, result)
		End Function

		''' <summary>
		''' Turns by the angle in radians about the axis through center (Rodrigues' formula).
		''' </summary>
		Public Shared Function Rotation(angle As Double, axis As Vector3d, center As Point3d) As Matrix3d
			Dim length As Double = Math.Sqrt(axis.X ^ 2 + axis.Y ^ 2 + axis.Z ^ 2)
			Dim k As Double() = {axis.X / length, axis.Y / length, axis.Z / length}
			Dim result As New Matrix3d
			For i = 0 To 2
				For j = 0 To 2
					result._m(i, j) = (1 - Math.Cos(angle)) * k(i) * k(j) +
						If(i = j, Math.Cos(angle), If((j - i + 3) Mod 3 = 2, 1, -1) * k(3 - i - j) * Math.Sin(angle))
				Next
			Next
			Return About(center, result)
		End Function

		Private Shared Function About(center As Point3d, linear As Matrix3d) As Matrix3d
			Return Displacement(center - New Point3d) * linear * Displacement(New Point3d - center)
		End Function

		Public Shared Operator *(a As Matrix3d, b As Matrix3d) As Matrix3d
			Dim result As New Matrix3d
			For i = 0 To 3
				For j = 0 To 3
					Dim sum As Double = 0
					For k = 0 To 3
						sum += a._m(i, k) * b._m(k, j)
					Next
					result._m(i, j) = sum
				Next
			Next
			Return result
		End Operator

		''' <summary>
		''' The linear part is inverted through its adjugate, then the displacement is undone.
		''' </summary>
		Public Function Inverse() As Matrix3d
			Dim result As New Matrix3d
			Dim determinant As Double = 0
			For i = 0 To 2
				For j = 0 To 2
					result._m(i, j) = _m((j + 1) Mod 3, (i + 1) Mod 3) * _m((j + 2) Mod 3, (i + 2) Mod 3) -
						_m((j + 1) Mod 3, (i + 2) Mod 3) * _m((j + 2) Mod 3, (i + 1) Mod 3)
				Next
				determinant += _m(0, i) * result._m(i, 0)
			Next
			For i = 0 To 2
				For j = 0 To 2
					result._m(i, j) /= determinant
				Next
			Next
			For i = 0 To 2
				For j = 0 To 2
					result._m(i, 3) -= result._m(i, j) * _m(j, 3)
				Next
			Next
			Return result
		End Function

		Friend Function Apply(point As Point3d) As Double()
			Return Enumerable.Range(0, 3).Select(Function(i) _m(i, 0) * point.X + _m(i, 1) * point.Y + _m(i, 2) * point.Z + _m(i, 3)).ToArray()
		End Function
	End Class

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
			' Any mode gives the object itself in this stub, with no transaction needed; AutoCAD
			' opens the object through the top transaction and throws when none is active.
			Return _target
		End Function
	End Structure

	Public MustInherit Class DBObject
		Public Property IsErased As Boolean

		Public ReadOnly Property ObjectId As ObjectId
			Get
				Return New ObjectId(Me)
			End Get
		End Property

		Public Sub [Erase]()
			IsErased = True
		End Sub
	End Class

	Public MustInherit Class Entity
		Inherits DBObject

		Public MustOverride Sub TransformBy(transform As Matrix3d)

		''' <summary>
		''' The points whose extents are the entity's.
		''' </summary>
		Friend MustOverride Function Vertices() As IEnumerable(Of Point3d)
	End Class

	Public Class Line
		Inherits Entity
		Public Property StartPoint As Point3d
		Public Property EndPoint As Point3d

		Public Sub New(pointer1 As Point3d, pointer2 As Point3d)
			StartPoint = pointer1
			EndPoint = pointer2
		End Sub

		Public Overrides Sub TransformBy(transform As Matrix3d)
			StartPoint = StartPoint.TransformBy(transform)
			EndPoint = EndPoint.TransformBy(transform)
		End Sub

		Friend Overrides Function Vertices() As IEnumerable(Of Point3d)
			Return {StartPoint, EndPoint}
		End Function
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

		Public ReadOnly Property NumberOfVertices As Integer
			Get
				Return _vertices.Count
			End Get
		End Property

		Public Function GetPoint3dAt(index As Integer) As Point3d
			Return New Point3d(_vertices(index).X, _vertices(index).Y, 0)
		End Function

		Public Overrides Sub TransformBy(transform As Matrix3d)
			For i = 0 To _vertices.Count - 1
				Dim p As Point3d = GetPoint3dAt(i).TransformBy(transform)
				_vertices(i) = New Point2d(p.X, p.Y)
			Next
		End Sub

		Friend Overrides Function Vertices() As IEnumerable(Of Point3d)
			Return Enumerable.Range(0, NumberOfVertices).Select(AddressOf GetPoint3dAt)
		End Function
	End Class

	''' <summary>
	''' Holds the entities appended to it; For Each gives their ids.
	''' </summary>
	Public Class BlockTableRecord
		Inherits DBObject
		Private ReadOnly _ids As New List(Of ObjectId)
		Public Property Name As String
		Public Property Origin As Point3d

		Public Function AppendEntity(entity As Entity) As ObjectId
			' The record does not need to be open for write in this stub; AutoCAD throws when it
			' is not.
			_ids.Add(entity.ObjectId)
			Return entity.ObjectId
		End Function

		Public Function GetEnumerator() As IEnumerator(Of ObjectId)
			Return _ids.GetEnumerator()
		End Function
	End Class

	Public Class BlockReference
		Inherits Entity
		Public ReadOnly Property BlockTableRecord As ObjectId
		''' <summary>
		''' Maps the block's own coordinates to the drawing's.
		''' </summary>
		Public Property BlockTransform As Matrix3d

		Public Sub New(position As Point3d, blockTableRecord As ObjectId)
			Me.BlockTableRecord = blockTableRecord
			BlockTransform = Matrix3d.Displacement(position - Block.Origin)
		End Sub

		Private ReadOnly Property Block As BlockTableRecord
			Get
				Return BlockTableRecord.GetObject(OpenMode.ForRead)
			End Get
		End Property

		Public ReadOnly Property Position As Point3d
			Get
				Return Block.Origin.TransformBy(BlockTransform)
			End Get
		End Property

		Public Overrides Sub TransformBy(transform As Matrix3d)
			BlockTransform = transform * BlockTransform
		End Sub

		Friend Overrides Function Vertices() As IEnumerable(Of Point3d)
			Dim points As New List(Of Point3d)
			For Each id As ObjectId In Block
				points.AddRange(CType(id.GetObject(OpenMode.ForRead), Entity).Vertices().Select(Function(p) p.TransformBy(BlockTransform)))
			Next
			Return points
		End Function
	End Class

	Public Class Database
		Public ReadOnly Property TransactionManager As New TransactionManager
		Public ReadOnly Property CurrentSpaceId As ObjectId = New BlockTableRecord With {.Name = "*Model_Space"}.ObjectId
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

		''' <summary>
		''' Disposing without Commit keeps every change in this stub, whereas AutoCAD aborts the
		''' transaction and undoes its changes.
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose
		End Sub
	End Class
End Namespace
