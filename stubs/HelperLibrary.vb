' Replacement for the maker's AutoCAD helper library: the members that the add-in calls, written
' from their callers.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Namespace PELREDEX_AutoCAD
	Public Module Commons1
		''' <summary>
		''' The replacement has nothing to unlock.
		''' </summary>
		Public Sub Activate(key As String)
		End Sub

		Public Function ThisDocument() As Document
			Return Core.Application.DocumentManager.MdiActiveDocument
		End Function

		Public Function ThisEditor() As Editor
			Return ThisDocument().Editor
		End Function

		Public Function ThisDatabase() As Database
			Return ThisDocument().Database
		End Function

		''' <summary>
		''' A transaction on the database, or on the current one when it is Nothing.
		''' </summary>
		Public Function NewTrans(database As Database) As Transaction
			Return If(database, ThisDatabase()).TransactionManager.StartTransaction()
		End Function
	End Module

	Public Module Commons2
		Public Sub Activate(key As String)
		End Sub

		''' <summary>
		''' From the current user coordinate system to world coordinates.
		''' </summary>
		Public Function ToWCS(point As Point3d) As Point3d
			Return point.TransformBy(ThisEditor().CurrentUserCoordinateSystem)
		End Function

		Public Function ToUCS(point As Point3d) As Point3d
			Return point.TransformBy(ThisEditor().CurrentUserCoordinateSystem.Inverse())
		End Function
	End Module

	Public Class AcadDrawing
		Public ReadOnly Property Database As Database
		Public ReadOnly Property Transaction As Transaction

		Public Sub New(database As Database, transaction As Transaction)
			Me.Database = database
			Me.Transaction = transaction
		End Sub
	End Class
End Namespace

Namespace PELREDEX_AutoCAD.Geometry
	Public Module GeometryModule
		Public Sub Activate(key As String)
		End Sub
	End Module

	Public Module GeoTrimWindow
		''' <summary>
		''' New entities, not in the database, holding what of each line and polyline lies inside
		''' the window that the world corners span: a copy of what lies wholly inside, else the
		''' parts cut at the window's edge, open ones also from a closed polyline.
		''' </summary>
		Public Function TrimWindow(corners As List(Of Point3d), ids As ObjectId(), drawing As AcadDrawing) As List(Of Entity)
			Dim low As New Point3d(corners.Min(Function(p) p.X), corners.Min(Function(p) p.Y), 0)
			Dim high As New Point3d(corners.Max(Function(p) p.X), corners.Max(Function(p) p.Y), 0)
			Dim result As New List(Of Entity)
			For Each id As ObjectId In ids
				Dim entity As DBObject = drawing.Transaction.GetObject(id, OpenMode.ForRead)
				Dim line = TryCast(entity, Line), polyline = TryCast(entity, Polyline)
				If line IsNot Nothing Then
					For Each piece In Pieces({line.StartPoint, line.EndPoint}, False, low, high)
						result.Add(New Line(piece(0), piece(1)))
					Next
				ElseIf polyline IsNot Nothing Then
					Dim vertices = polyline.Vertices().ToList()
					If polyline.Closed AndAlso vertices.All(Function(p) p.X >= low.X AndAlso p.X <= high.X AndAlso p.Y >= low.Y AndAlso p.Y <= high.Y) Then
						result.Add(NewPolyline(vertices, True))
					Else
						result.AddRange(Pieces(vertices, polyline.Closed, low, high).Select(Function(piece) NewPolyline(piece, False)))
					End If
				End If
			Next
			Return result
		End Function

		''' <summary>
		''' The runs of the path's segments that lie inside the window, each cut at its edge.
		''' </summary>
		Private Function Pieces(vertices As IList(Of Point3d), closed As Boolean, low As Point3d, high As Point3d) As List(Of List(Of Point3d))
			Dim result As New List(Of List(Of Point3d))
			Dim current As List(Of Point3d) = Nothing
			For i = 0 To vertices.Count - If(closed, 1, 2)
				Dim a As Point3d = vertices(i), b As Point3d = vertices((i + 1) Mod vertices.Count)
				Dim t0, t1 As Double
				If Not Clip(a, b, low, high, t0, t1) Then
					current = Nothing
					Continue For
				End If
				If current Is Nothing OrElse t0 > 0 Then
					current = New List(Of Point3d) From {PointAt(a, b, t0)}
					result.Add(current)
				End If
				current.Add(PointAt(a, b, t1))
				If t1 < 1 Then current = Nothing
			Next
			' A closed path that ends inside, where its first run begins, makes the two runs one.
			If closed AndAlso current IsNot Nothing AndAlso result.Count > 1 AndAlso result(0)(0).Equals(vertices(0)) Then
				current.AddRange(result(0).Skip(1))
				result.RemoveAt(0)
			End If
			Return result
		End Function

		''' <summary>
		''' Liang-Barsky: the part of the segment from a to b inside the window runs from t0 to t1.
		''' </summary>
		Private Function Clip(a As Point3d, b As Point3d, low As Point3d, high As Point3d, ByRef t0 As Double, ByRef t1 As Double) As Boolean
			Dim p As Double() = {a.X - b.X, b.X - a.X, a.Y - b.Y, b.Y - a.Y}
			Dim q As Double() = {a.X - low.X, high.X - a.X, a.Y - low.Y, high.Y - a.Y}
			t0 = 0 : t1 = 1
			For k = 0 To 3
				If p(k) = 0 Then
					If q(k) < 0 Then Return False
				ElseIf p(k) < 0 Then
					t0 = Math.Max(t0, q(k) / p(k))
				Else
					t1 = Math.Min(t1, q(k) / p(k))
				End If
			Next
			Return t0 < t1
		End Function

		Private Function PointAt(a As Point3d, b As Point3d, t As Double) As Point3d
			Return New Point3d(a.X + (b.X - a.X) * t, a.Y + (b.Y - a.Y) * t, a.Z + (b.Z - a.Z) * t)
		End Function

		Private Function NewPolyline(points As List(Of Point3d), closed As Boolean) As Polyline
			Dim result As New Polyline(points.Count) With {.Closed = closed}
			For i = 0 To points.Count - 1
				result.AddVertexAt(i, New Point2d(points(i).X, points(i).Y), 0, 0, 0)
			Next
			Return result
		End Function

		''' <summary>
		''' Adds the entities to the current space and returns what it added: one anonymous block
		''' with basePoint as its base, referenced at insertPoint (else at basePoint), or the
		''' entities loose, moved from basePoint to insertPoint when it is given. toClipboard and
		''' last change nothing here.
		''' </summary>
		Public Function TrimWindow_CollectResult(entities As List(Of Entity), basePoint As Point3d, drawing As AcadDrawing, insertPoint As Point3d?, createBlock As Boolean, toClipboard As Boolean, last As Object) As ObjectId()
			Dim space As BlockTableRecord = drawing.Transaction.GetObject(drawing.Database.CurrentSpaceId, OpenMode.ForWrite)
			If createBlock Then
				Dim block As New BlockTableRecord With {.Name = "*U", .Origin = basePoint}
				entities.ForEach(Sub(entity) block.AppendEntity(entity))
				Return {space.AppendEntity(New BlockReference(If(insertPoint, basePoint), block.ObjectId))}
			End If
			If insertPoint.HasValue Then entities.ForEach(Sub(entity) entity.TransformBy(Matrix3d.Displacement(insertPoint.Value - basePoint)))
			Return entities.Select(Function(entity) space.AppendEntity(entity)).ToArray()
		End Function
	End Module

	Public Class JigMoveRorationScale
		''' <summary>
		''' Lets the user place the objects, as a jig would: a new position for basePoint, then a
		''' rotation in degrees and a scale factor about it (Enter keeps 0 and 1). A cancelled
		''' position leaves them as they are and gives False.
		''' </summary>
		Public Shared Function JIGMove(ids As ObjectId(), basePoint As Point3d) As Boolean
			Dim position As PromptPointResult = ThisEditor().GetPoint(New PromptPointOptions(vbLf & "Specify new position: "))
			If position.Status <> PromptStatus.OK Then Return False
			Dim target As Point3d = ToWCS(position.Value)
			Dim angle As PromptDoubleResult = ThisEditor().GetDouble(vbLf & "Specify rotation angle <0>: ")
			Dim scale As PromptDoubleResult = ThisEditor().GetDouble(vbLf & "Specify scale factor <1>: ")
			Dim transform As Matrix3d = Matrix3d.Scaling(If(scale.Status = PromptStatus.OK, scale.Value, 1), target) *
				Matrix3d.Rotation(angle.Value * Math.PI / 180, Vector3d.ZAxis, target) * Matrix3d.Displacement(target - basePoint)
			For Each id As ObjectId In ids
				CType(id.GetObject(OpenMode.ForWrite), Entity).TransformBy(transform)
			Next
			Return True
		End Function
	End Class
End Namespace
