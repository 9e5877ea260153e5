' Provides the user commands for trimming drawing content to a rectangular window. Both the
' settings command and the LISP function first require the host version value to be at most 25.1.
' The LISP function then checks the shared license and prompts for two corners. From these it
' builds a closed world-coordinate rectangle, selects the objects crossing it and hands them with
' the corner points to TrimWindow. The trimmed entities plus the rectangle are either placed and
' dragged with a jig, or collected and returned as an implied selection, depending on the
' CopyToClipboard setting. The shared Act wrapper ties the open transaction to CopyToModelSpace.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports FENROTOR_World
Imports EvviVel.StartUp_Class_1
Imports PELREDEX_AutoCAD.AcadDrawing
Imports PELREDEX_AutoCAD.Commons1
Imports PELREDEX_AutoCAD.Commons2
Imports PELREDEX_AutoCAD.Geometry.GeoTrimWindow
Imports PELREDEX_AutoCAD.Geometry

Namespace EvviVel
	Public Class md_Commands

		''' <summary>
		''' License status text that counts as a valid license or trial in lispTrimWindow.
		''' </summary>
		Private Shared State As String = Strings.StringTable.CachedText41()
		Private Shared NotActivated As Byte = 0
		''' <summary>
		''' Drawing wrapper over lispTrimWindow's transaction, shared with CopyToModelSpace; set to
		''' Nothing once that work ends.
		''' </summary>
		Private Shared Act As AcadDrawing
		''' <summary>
		''' Parses the first four characters of a system variable with the invariant culture and
		''' returns True only if the value is at or below maxversion; for example, text beginning
		''' "24.3" parses to 24.3 and passes the 25.1 limit.
		''' </summary>
		Public Shared Function ValidCadVersion(maxversion As Double) As Boolean
			Dim rslt As Boolean = False
			Dim myCheckNumber As Double
			Dim myCheckString As Object = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable(Strings.StringTable.CachedText42())

			If myCheckString IsNot Nothing AndAlso Double.TryParse(myCheckString.ToString.Substring(0, 4), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, myCheckNumber) = True AndAlso myCheckNumber <= maxversion Then rslt = True

			Return rslt
		End Function

		<CommandMethod("JTBWPLUGINS", "TrimWindow_Settings", CommandFlags.NoUndoMarker)>
		Public Shared Sub TrimWindow_Settings()
			' The dialog is created before the version check, so both paths dispose it.
			Dim _Dlg As New TrimWindowForm
			If ValidCadVersion(25.1) = False Then
				MessageBox.Show(Strings.StringTable.CachedText43(), Strings.StringTable.CachedText44(), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
				_Dlg.Dispose()
				Exit Sub
			End If
			Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(_Dlg)
			_Dlg.Dispose()
		End Sub

		<LispFunction("l+TrimWindow")>
		Public Shared Function lispTrimWindow(Optional args As ResultBuffer = Nothing) As Object
			If ValidCadVersion(25.1) = False Then
				MessageBox.Show(Strings.StringTable.CachedText43(), Strings.StringTable.CachedText44(), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
				Return False
			End If
			' Because of OrElse, the activation-key prompt appears only when the first check does
			' not return State; if neither call returns State, the function falls through and
			' returns Nil.
			If _license.CheckLicenseOrTrial(False, 0, False) = State OrElse
				_license.EnterActivationKey(Strings.StringTable.CachedText45(), 0) =
					State _
				Then
				Try
					Dim Edt As Autodesk.AutoCAD.EditorInput.Editor = ThisEditor()
					Dim lsbPtA As Autodesk.AutoCAD.Geometry.Point3d
					Dim lsbPtB As Autodesk.AutoCAD.Geometry.Point3d
					Dim lsbPtC As Autodesk.AutoCAD.Geometry.Point3d
					Dim lsbPtD As Autodesk.AutoCAD.Geometry.Point3d

					Dim lsbOpts As New Autodesk.AutoCAD.EditorInput.PromptPointOptions(
						Strings.StringTable.CachedText46()
					) With {.AllowNone = True}

					Dim loResult As Autodesk.AutoCAD.EditorInput.PromptPointResult = Edt.GetPoint(lsbOpts)
					' Cancel or a bare Enter (allowed by AllowNone) ends the function with Nil.
					If Not loResult.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then Return New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.LispDataType.Nil)

					lsbPtA = loResult.Value

					Dim PurgeList As New List(Of Autodesk.AutoCAD.DatabaseServices.Entity)

					' Anchored at the first point, so the user drags a rectangle from it.
					Dim lsbOpts2 As New Autodesk.AutoCAD.EditorInput.PromptCornerOptions(
						Strings.StringTable.CachedText47(), lsbPtA
					)
					lsbOpts2.AllowNone = True

					loResult = Edt.GetCorner(lsbOpts2)
					If Not loResult.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then Return New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.LispDataType.Nil)
					lsbPtB = loResult.Value

					' Converted to world coordinates before taking min and max, so the window is
					' axis-aligned in WCS; Z is then dropped to 0.
					lsbPtA = ToWCS(lsbPtA)
					lsbPtB = ToWCS(lsbPtB)

					' Pick order does not matter: picks (10,5) and (2,8) give min (2,5) and max
					' (10,8).
					Dim lsbMinX As Double = Math.Min(lsbPtA.X, lsbPtB.X)
					Dim lsbMaxX As Double = Math.Max(lsbPtA.X, lsbPtB.X)
					Dim lsbMinY As Double = Math.Min(lsbPtA.Y, lsbPtB.Y)
					Dim lsbMaxY As Double = Math.Max(lsbPtA.Y, lsbPtB.Y)

					Dim lsbPline As New Autodesk.AutoCAD.DatabaseServices.Polyline(4)

					lsbPtA = New Autodesk.AutoCAD.Geometry.Point3d(lsbMinX, lsbMinY, 0)
					lsbPtB = New Autodesk.AutoCAD.Geometry.Point3d(lsbMaxX, lsbMinY, 0)
					lsbPtC = New Autodesk.AutoCAD.Geometry.Point3d(lsbMaxX, lsbMaxY, 0)
					lsbPtD = New Autodesk.AutoCAD.Geometry.Point3d(lsbMinX, lsbMaxY, 0)

					' Every vertex is inserted at index 0, so the final order is the reverse of
					' the adds: (minX,maxY), (maxX,maxY), (maxX,minY), (minX,minY).
					lsbPline.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(lsbMinX, lsbMinY), 0, 0, 0)
					lsbPline.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(lsbMaxX, lsbMinY), 0, 0, 0)
					lsbPline.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(lsbMaxX, lsbMaxY), 0, 0, 0)
					lsbPline.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(lsbMinX, lsbMaxY), 0, 0, 0)
					lsbPline.Closed = True

					' Midpoint of the window, for example (6,6.5,0) for the picks above, used as
					' the base point of the result.
					Dim WindowCenter As New Autodesk.AutoCAD.Geometry.Point3d(lsbMinX * 0.5 + lsbMaxX * 0.5, lsbMinY * 0.5 + lsbMaxY * 0.5, 0)

					Dim objectIDS() As Autodesk.AutoCAD.DatabaseServices.ObjectId = Nothing

					Dim loTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = NewTrans(Nothing)
					Using ThisDocument().LockDocument()
						Using loTrans
							Dim Pols As New Autodesk.AutoCAD.Geometry.Point3dCollection
							' Corners are turned back into UCS points for the crossing selection,
							' while TrimWindow below receives the WCS corners.
							Pols.Add(ToUCS(lsbPtA))
							Pols.Add(ToUCS(lsbPtB))
							Pols.Add(ToUCS(lsbPtC))
							Pols.Add(ToUCS(lsbPtD))
							Dim loResult2 As Autodesk.AutoCAD.EditorInput.PromptSelectionResult =
									ThisEditor().SelectCrossingPolygon(Pols)

							' When the selection fails or finds nothing, PurgeList stays empty and
							' the function later returns Nil, but the transaction is still
							' committed.
							If loResult2.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
								Dim lsbSelSet As Autodesk.AutoCAD.EditorInput.SelectionSet = loResult2.Value
								Dim Pts As New List(Of Autodesk.AutoCAD.Geometry.Point3d)
								Pts.AddRange(New Autodesk.AutoCAD.Geometry.Point3d() {lsbPtA, lsbPtB, lsbPtC, lsbPtD})

								Act = New AcadDrawing(ThisDatabase(), loTrans)

								PurgeList = TrimWindow(Pts, lsbSelSet.GetObjectIds, Act)

								' A nonzero Count converts to True; an empty trim result only
								' prints a message.
								If PurgeList.Count Then
									' The rectangle outline is added so it becomes part of the
									' placed or collected result.
									PurgeList.Add(lsbPline)
									If My.Settings.CopyToClipboard = False Then
										CopyToModelSpace(PurgeList, WindowCenter)
									Else
										objectIDS = TrimWindow_CollectResult(PurgeList, WindowCenter, Act, Nothing, My.Settings.CreateBlock, My.Settings.CopyToClipboard, Nothing)
									End If
								Else
									ThisEditor().WriteMessage(Strings.StringTable.CachedText48())
								End If
							End If
							loTrans.Commit()
						End Using
					End Using
					Act = Nothing
					' When CopyToClipboard is set, the collected ids become the pickfirst
					' selection and LISP receives T; every other path returns Nil.
					If PurgeList.Count Then
						If My.Settings.CopyToClipboard = True Then
							NotActivated = 1
							Edt.SetImpliedSelection(objectIDS)
							Return New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.LispDataType.T_atom)
						Else
							Return New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.LispDataType.Nil)
						End If
					Else
						Return New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.LispDataType.Nil)
					End If
				Catch ex As System.Exception
					MessageBoxShow(Strings.StringTable.CachedText49() + ex.Message)
					Return New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.LispDataType.Nil)
				Finally
					Act = Nothing
				End Try
			End If
			Return New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.LispDataType.Nil)
		End Function

		''' <summary>
		''' Uses Act, so it works only while lispTrimWindow's transaction is open; if the jig
		''' returns False, each created object is erased through that same transaction.
		''' </summary>
		Private Shared Sub CopyToModelSpace(PurgeList As List(Of Autodesk.AutoCAD.DatabaseServices.Entity),
											WindowCenter As Autodesk.AutoCAD.Geometry.Point3d)
			Dim objectIDS() As Autodesk.AutoCAD.DatabaseServices.ObjectId =
					TrimWindow_CollectResult(PurgeList, WindowCenter, Act, WindowCenter, My.Settings.CreateBlock,
											 My.Settings.CopyToClipboard, Nothing)
			If JigMoveRorationScale.JIGMove(objectIDS, WindowCenter) = False Then
				For Each objId As Autodesk.AutoCAD.DatabaseServices.ObjectId In objectIDS
					Act.Transaction.GetObject(objId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite).Erase()
				Next
			End If
		End Sub
		''' <summary>
		''' Prints the message on the command line after a table prefix, then also shows it in a
		''' message box titled with the product name.
		''' </summary>
		Public Shared Sub MessageBoxShow(ByVal Msg As String)
			ThisEditor().WriteMessage(Strings.StringTable.CachedText50() + Msg)
			MessageBox.Show(Msg, My.Application.Info.ProductName)
		End Sub

	End Class
End Namespace
