Imports System.Reflection
Imports Xunit
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports PELREDEX_AutoCAD
Imports PELREDEX_AutoCAD.Geometry

Public Class TrimTests
	Private Shared Function P(x As Double, y As Double) As Point3d
		Return New Point3d(x, y, 0)
	End Function

	''' <summary>
	''' The current drawing in a new transaction, its current space holding the entities.
	''' </summary>
	Private Shared Function Drawing(ParamArray entities As Entity()) As AcadDrawing
		' Opens the current space for write through the new transaction and appends the entities,
		' so they belong to that database.
		Dim result As New AcadDrawing(Commons1.ThisDatabase(), Commons1.NewTrans(Nothing))
		Dim space As BlockTableRecord = result.Transaction.GetObject(result.Database.CurrentSpaceId, OpenMode.ForWrite)
		Array.ForEach(entities, Sub(entity) space.AppendEntity(entity))
		Return result
	End Function

	''' <summary>
	''' Collects the record's ids in enumeration order, for comparing with an expected list.
	''' </summary>
	Private Shared Function Ids(block As BlockTableRecord) As List(Of ObjectId)
		Dim result As New List(Of ObjectId)
		For Each id As ObjectId In block
			result.Add(id)
		Next
		Return result
	End Function

	<Fact>
	Public Sub TrimWindowKeepsWhatLiesInsideCutAtTheEdge()
		Dim inside As New Line(P(1, 1), P(2, 2)), crossing As New Line(P(5, 5), P(15, 5)), outside As New Line(P(20, 20), P(30, 30))
		Dim square As New Polyline(4) With {.Closed = True}
		For Each corner In {P(5, 5), P(15, 5), P(15, 15), P(5, 15)}
			square.AddVertexAt(square.NumberOfVertices, New Point2d(corner.X, corner.Y), 0, 0, 0)
		Next
		Dim result = TrimWindow(New List(Of Point3d) From {P(0, 0), P(10, 0), P(10, 10), P(0, 10)},
								{inside.ObjectId, crossing.ObjectId, outside.ObjectId, square.ObjectId}, Drawing(inside, crossing, outside, square))
		Assert.Equal(3, result.Count)
		Dim copy As Line = result(0), cut As Line = result(1), piece As Polyline = result(2)
		Assert.NotSame(inside, copy)
		Assert.Equal({P(1, 1), P(2, 2)}, {copy.StartPoint, copy.EndPoint})
		Assert.Equal({P(5, 5), P(10, 5)}, {cut.StartPoint, cut.EndPoint})
		Assert.False(piece.Closed)
		Assert.Equal({P(5, 10), P(5, 5), P(10, 5)}, Enumerable.Range(0, piece.NumberOfVertices).Select(AddressOf piece.GetPoint3dAt))
	End Sub

	<Fact>
	Public Sub CollectResultAsBlockAddsOneReferenceHoldingTheEntities()
		Dim drawn = Drawing()
		Dim entities As New List(Of Entity) From {New Line(P(0, 0), P(2, 0)), New Line(P(0, 0), P(0, 2))}
		' With the fifth argument True, the two entities go into one block, and only the
		' reference's id comes back.
		Dim reference As BlockReference = Assert.Single(TrimWindow_CollectResult(entities, P(1, 1), drawn, P(5, 5), True, False, Nothing)).GetObject(OpenMode.ForRead)
		Assert.Equal(P(5, 5), reference.Position)
		Assert.Equal(entities.Select(Function(entity) entity.ObjectId), Ids(reference.BlockTableRecord.GetObject(OpenMode.ForRead)))
		Assert.Contains(reference.ObjectId, Ids(drawn.Database.CurrentSpaceId.GetObject(OpenMode.ForRead)))
	End Sub

	<Fact>
	Public Sub CopyToModelSpacePlacesTheLooseResultOrErasesItWhenCancelled()
		' Both are off so CopyToModelSpace takes the loose path rather than a block or the
		' clipboard.
		Global.My.MySettings.Default.CreateBlock = False
		Global.My.MySettings.Default.CopyToClipboard = False
		' Act and CopyToModelSpace are not public, so reflection reaches them. Act gets a fresh
		' drawing for the method to work in and is cleared in Finally.
		Dim act = GetType(EvviVel.md_Commands).GetField("Act", BindingFlags.NonPublic Or BindingFlags.Static)
		Dim copyToModelSpace = GetType(EvviVel.md_Commands).GetMethod("CopyToModelSpace", BindingFlags.NonPublic Or BindingFlags.Static)
		act.SetValue(Nothing, Drawing())
		Try
			Dim placed As New Line(P(0, 0), P(2, 0)), cancelled As New Line(P(0, 0), P(2, 0))
			Console.SetIn(New IO.StringReader("10,10" & vbLf & "90" & vbLf & "2" & vbLf))
			AddInTests.Capture(Sub() copyToModelSpace.Invoke(Nothing, {New List(Of Entity) From {placed}, P(1, 0)}))
			' Rounded because turning by 90 degrees leaves tiny floating-point residues.
			Assert.Equal({10, 8, 10, 12}, {placed.StartPoint.X, placed.StartPoint.Y, placed.EndPoint.X, placed.EndPoint.Y}.Select(Function(c) Math.Round(c, 9)))
			' Empty input ends the prompts. The cancelled entity is erased, while the one placed
			' before stays.
			Console.SetIn(New IO.StringReader(""))
			AddInTests.Capture(Sub() copyToModelSpace.Invoke(Nothing, {New List(Of Entity) From {cancelled}, P(1, 0)}))
			Assert.False(placed.IsErased)
			Assert.True(cancelled.IsErased)
		Finally
			act.SetValue(Nothing, Nothing)
		End Try
	End Sub
End Class
