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

		Public Function ToWCS(point As Point3d) As Point3d
			Throw New NotImplementedException()
		End Function

		Public Function ToUCS(point As Point3d) As Point3d
			Throw New NotImplementedException()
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
		Public Function TrimWindow(corners As List(Of Point3d), ids As ObjectId(), drawing As AcadDrawing) As List(Of Entity)
			Throw New NotImplementedException()
		End Function

		Public Function TrimWindow_CollectResult(entities As List(Of Entity), basePoint As Point3d, drawing As AcadDrawing, insertPoint As Point3d?, createBlock As Boolean, toClipboard As Boolean, last As Object) As ObjectId()
			Throw New NotImplementedException()
		End Function
	End Module

	Public Class JigMoveRorationScale
		Public Shared Function JIGMove(ids As ObjectId(), basePoint As Point3d) As Boolean
			Throw New NotImplementedException()
		End Function
	End Class
End Namespace
