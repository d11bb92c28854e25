Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD_InsertSymbol
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD2022_Utility
Imports HyDrawSystem
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Windows.Forms
Imports VESTDataGridViewAutoFilter

Partial Public Class PropertyManager
	Inherits UserControl

#Region "Plugged Port functions and Event"
	''' <summary>
	''' True asks for the plugged drawing and False for the open one. Every replacement runs
	''' under a single document lock, and the final screen refresh waits until that lock is
	''' released.
	''' </summary>
	Private Sub HyDrawPropertyGrid_PluggedPort(checkedstatus As Boolean) Handles HyDrawPropertyGrid.PluggedPortClick

		Dim NewPortID As ObjectId = New ObjectId
		Dim OldSymbols(1) As Object 'Store selected components

		'Create the ObjectIdCollection which points to the newly inserted Ports
		Dim PlugPortIds As ObjectIdCollection = New ObjectIdCollection
		Dim componenet As Object = HyDrawPropertyGrid.SelectedObject
		If componenet Is Nothing Then Exit Sub

		' The control raises this event outside any command, so writing to the drawing needs
		' this explicit lock.
		Using oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)

			Dim oldPortID As ObjectId = New ObjectId 'Store ID of component before to change

			If HyDrawPropertyGrid.SelectedObjects Is Nothing = False Then
				' Settings are re-read from the document on every click rather than cached.
				DrgSetting = CUtility.ReadData(oDocument)
				If HyDrawPropertyGrid.SelectedObjects Is Nothing = False Then
					If HyDrawPropertyGrid.SelectedObjects.Count > 1 Then
						' Grows the array to one slot per selected object; it is later filled
						' with the system items for the new ports.
						ReDim Preserve OldSymbols(HyDrawPropertyGrid.SelectedObjects.Count - 1)
						For CompCount = 0 To HyDrawPropertyGrid.SelectedObjects.Count - 1
							' Reset for each port so a failed swap cannot reuse the previous
							' port's ID; RelacePort then falls back to the old symbol's own
							' ID.
							NewPortID = New ObjectId
							componenet = HyDrawPropertyGrid.SelectedObjects(CompCount)
							ChangePortType(componenet, checkedstatus, NewPortID)
							PlugPortIds.Add(NewPortID)
							' Looks the item up by the new block's handle so the grid shows
							' the replacement and not the erased block.
							OldSymbols(CompCount) = oHydrwSystem.GetItembyID(NewPortID.Handle.Value)
						Next
						' Sets the pickfirst selection to all the new blocks; unlike
						' SelectSymbol, this does not reload the property panel.
						SelectSymbols(PlugPortIds)


						HyDrawPropertyGrid.SelectedObjects = OldSymbols
					Else
						' Single selection: the grid is pointed back at the same component,
						' and SelectSymbol then loads the new port's properties.
						componenet = HyDrawPropertyGrid.SelectedObject
						ChangePortType(componenet, checkedstatus, NewPortID)
						HyDrawPropertyGrid.SelectedObject = componenet
						'Highlight the newly selected Port after PlugPort event
						SelectSymbol(SymbolID:=NewPortID)

					End If
				Else
					componenet = HyDrawPropertyGrid.SelectedObject
					ChangePortType(componenet, checkedstatus, NewPortID)
					'Highlight the newly selected Port after PlugPort event
					SelectSymbol(SymbolID:=NewPortID)

				End If
			Else
				componenet = HyDrawPropertyGrid.SelectedObject
				ChangePortType(componenet, checkedstatus, NewPortID)
				SelectSymbol(SymbolID:=NewPortID)

			End If
		End Using
		oDocument.Editor.UpdateScreen()

	End Sub
	Private Sub SelectSymbol(SymbolID As ObjectId)

		' A null ID means there is nothing to highlight, so the selection and the property
		' reload are both skipped.
		If Not SymbolID.IsNull Then
			Dim symbolIdArr As ObjectId() = {SymbolID}
			oDocument.Editor.SetImpliedSelection(symbolIdArr)
			oDocument.Editor.UpdateScreen()
			PopulateSymbolProperty(SymbolID, True)

		End If
	End Sub

	Private Sub SelectSymbols(SymbolIDs As ObjectIdCollection)

		If SymbolIDs Is Nothing = False Then
			Dim symbolIdArr() As ObjectId
			' Resizing to Count - 1 gives exactly Count slots, and an empty collection gives
			' an empty array.
			ReDim Preserve symbolIdArr(SymbolIDs.Count - 1)
			SymbolIDs.CopyTo(symbolIdArr, 0)
			oDocument.Editor.SetImpliedSelection(symbolIdArr)
			oDocument.Editor.UpdateScreen()
		End If

	End Sub

	''' <summary>
	''' The Boolean flag arrives converted to the String "True" or "False", and CBool turns it
	''' back. Objects that are not a Port are ignored, which leaves NewPortID null.
	''' </summary>
	Private Sub ChangePortType(SelectedComp As Object, checkedstatus As String, ByRef NewPortID As ObjectId)

		If Not SelectedComp Is Nothing Then
			If TypeOf SelectedComp Is HyDrawSystem.Port Then
				Dim SymbolName = String.Empty
				Dim ExternalSymbolOutsideName = String.Empty
				Dim oHyDrwUtility As New CUtility
				Dim dpath As String = "\Miscellaneous Symbols\dwg\"
				Dim custompath As String = "\Miscellaneous Symbols\custom\dwg\"
				Dim close = False
				' The name is upper-cased so the literal comparisons and the OPEN/PLUGGED
				' searches below ignore the stored case.
				SymbolName = CStr(SelectedComp.internalproperties.item("SymbolName").value.ToUpperInvariant)
				Dim externalPath As String = oHyDrwUtility.SymbolLibraryPath


				If CBool(checkedstatus) Then

					' Built-in shapes pair by a trailing 1: for example, 00148CIRCLE (open)
					' maps to the dwg folder's 00148CIRCLE1.dwg (plugged).
					If SymbolName.Equals(value:="00148CIRCLE") Or SymbolName.Equals(value:="00148D LINE") Or SymbolName.Equals(value:="00148ELIPSE") Or SymbolName.Equals(value:="00148RECTANGLE") Or SymbolName.Equals(value:="00148SQUARE") Then
						ExternalSymbolOutsideName = externalPath + dpath + SymbolName + "1.dwg"
					ElseIf SymbolName.ToUpperInvariant.Contains("OPEN") Then
						' For custom symbols, the text from the last underscore onwards,
						' underscore included, has OPEN swapped for PLUGGED, so ABC_PORT_OPEN
						' gives _OPEN and then _PLUGGED. The first custom-folder file whose
						' upper-cased path contains that text wins.
						Dim ind As Integer = SymbolName.LastIndexOf("_")
						Dim newSymName As String = SymbolName.Substring(Math.Max(ind, 0))
						newSymName = newSymName.Replace("OPEN", "PLUGGED")

						Dim fls() As String = System.IO.Directory.GetFiles(externalPath + custompath)
						For Each path As String In fls
							If path.ToUpperInvariant.Contains(value:=newSymName) Then
								ExternalSymbolOutsideName = path
								Exit For
							End If
						Next

					End If
				Else
					If SymbolName.Equals(value:="00148CIRCLE1") Or SymbolName.Equals(value:="00148D LINE1") Or SymbolName.Equals(value:="00148ELIPSE1") Or SymbolName.Equals(value:="00148RECTANGLE1") Or SymbolName.Equals(value:="00148SQUARE1") Then
						' Dropping the trailing 1 turns 00148SQUARE1 into 00148SQUARE, giving
						' 00148SQUARE.dwg.
						SymbolName = SymbolName.Remove(SymbolName.Length - 1)
						ExternalSymbolOutsideName = externalPath + dpath + SymbolName + ".dwg"
					ElseIf SymbolName.ToUpperInvariant.Contains("PLUGGED") Then
						Dim ind As Integer = SymbolName.LastIndexOf("_")
						Dim newSymName As String = SymbolName.Substring(Math.Max(ind, 0))
						newSymName = newSymName.Replace("PLUGGED", "OPEN")
						Dim fls() As String = System.IO.Directory.GetFiles(externalPath + custompath)
						For Each path As String In fls
							If path.ToUpperInvariant.Contains(value:=newSymName) Then
								ExternalSymbolOutsideName = path
								Exit For
							End If
						Next
					End If

				End If
				' If no rule matched or no file was found, the name is still empty and
				' RelacePort inserts nothing.
				RelacePort(SelectedComp, ExternalSymbolOutsideName, oHyDrwUtility, NewPortID)

			End If
		End If

	End Sub

	''' <summary>
	''' Any exception inside the transaction aborts the whole swap, so the old block stays in
	''' place. The connection update at the end runs whether or not the swap succeeded.
	''' </summary>
	Private Sub RelacePort(ByVal SelectedComp As Object, ByVal NewExternalPortSymbolName As String, ByVal oHyDwUtility As CUtility, ByRef NewPortID As ObjectId)

		Dim shapeID As String = CStr(SelectedComp.Symbol.ShapeID)
		Dim tempVar As Integer
		' ShapeID holds the old block's handle as a decimal string, which is turned back into
		' an ObjectId here.
		Dim OldSymbolId As ObjectId = oDocument.Database.GetObjectId(False, New Autodesk.AutoCAD.DatabaseServices.Handle(CLng(shapeID)), tempVar)
		Dim insertedPortID As ObjectId = New ObjectId

		If Not NewExternalPortSymbolName = String.Empty Then
			Dim acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = oTransactionManager.StartTransaction
			Using acTrans

				Try

					Dim oldPortBlkRef As BlockReference = DirectCast(acTrans.GetObject(OldSymbolId, OpenMode.ForWrite, True), BlockReference)

					Dim dictkey As String = String.Empty
					Dim ReplacedSymbolText As String = String.Empty
					Dim ReplacedSymbolDisplayPropLocationDict As New Dictionary(Of String, Point3d)

					' Fills the dictionary of the old block's text positions, later used by
					' UpdateDisplayTextLocation, and returns the key passed to the new symbol
					' as its ItemID.
					dictkey = GetReplaceSymbolInfo(oldPortBlkRef, ReplacedSymbolDisplayPropLocationDict)


					' The port drawing is read into a side database, merged into the document
					' by Insert, and then disposed.
					Using newPortDatabase As New Database(False, True)

					newPortDatabase.ReadDwgFile(NewExternalPortSymbolName, FileShare.Read, True, "")

					Dim insertedBlockId As ObjectId = oDocument.Database.Insert(String.Empty, newPortDatabase, True)

					End Using

					Dim oInsertSy As New CInsertSymbol
					' The midpoint of oldPosition becomes the insertion point; for example,
					' extents (0,0,0)-(10,4,0) give (5,2,0).
					oInsertSy.InsertPointX = (oldPosition.MinPoint.X + oldPosition.MaxPoint.X) / 2
					oInsertSy.InsertPointY = (oldPosition.MinPoint.Y + oldPosition.MaxPoint.Y) / 2
					oInsertSy.InsertPointZ = (oldPosition.MinPoint.Z + oldPosition.MaxPoint.Z) / 2

					Dim dwgExtentCenterPoint As New Point3d((oldPosition.MinPoint.X + oldPosition.MaxPoint.X) / 2, (oldPosition.MinPoint.Y + oldPosition.MaxPoint.Y) / 2, (oldPosition.MinPoint.Z + oldPosition.MaxPoint.Z) / 2)
					oInsertSy.DataLibrary = "Generic"
					oInsertSy.SymbolType = "Hydraulics"
					oInsertSy.ComponentType = "Port"
					oInsertSy.DrawingName = oHyDwUtility.GetFileName(NewExternalPortSymbolName)
					oInsertSy.DrawingFolderPath = oHyDwUtility.GetFolderPath(NewExternalPortSymbolName)
					oInsertSy.ItemID = dictkey
					oInsertSy.AskInsertionPoint = False


					' On failure the message returned by InsertSymbol is shown and execution
					' continues.
					If oInsertSy.InsertSymbol(insertedPortID, ReplacedSymbolText, True) = False Then
						MsgBox(ReplacedSymbolText)
					End If

					Dim newPortBlkRef As BlockReference = DirectCast(acTrans.GetObject(insertedPortID, OpenMode.ForRead), BlockReference)

					' The insertion point need not be the geometric centre, so the block is
					' moved centre to centre. If its best-fit centre is (6,3,0) and the old
					' centre is (5,2,0), the displacement is (-1,-1,0).
					Dim pt1 As Point3d = newPortBlkRef.GeometryExtentsBestFit().MaxPoint
					Dim pt2 As Point3d = newPortBlkRef.GeometryExtentsBestFit().MinPoint
					Dim center As New Point3d((pt1.X + pt2.X) / 2, (pt1.Y + pt2.Y) / 2, (pt1.Z + pt2.Z) / 2)

					Dim dispalcement As Matrix3d = Matrix3d.Displacement(center.GetVectorTo(dwgExtentCenterPoint))

					newPortBlkRef.UpgradeOpen()
					newPortBlkRef.TransformBy(dispalcement)
					newPortBlkRef.DowngradeOpen()
					CopyPropToNewSymbol(acTrans, oldPortBlkRef, newPortBlkRef)

					Dim alignmentStatus As Integer = 0

					' The third EnvelopeData value holds the alignment code: 2 rotates by 90,
					' 1 by 180, 4 by -90, and any other value by 0. The same code then drives
					' setAttibuteAlignment, so without this XData neither rotation nor
					' attribute layout is applied.
					Dim prop_rb As ResultBuffer = oldPortBlkRef.GetXDataForApplication("EnvelopeData")

					If prop_rb Is Nothing = False Then
						Dim rbArray As TypedValue() = prop_rb.AsArray

						alignmentStatus = CInt(rbArray(2).Value)

						newPortBlkRef.UpgradeOpen()
						newPortBlkRef.XData = prop_rb
						newPortBlkRef.DowngradeOpen()

						Dim rotationAngle As Double = 0

						If alignmentStatus = 2 Then
							rotationAngle = 90
						ElseIf alignmentStatus = 1 Then
							rotationAngle = 180
						ElseIf alignmentStatus = 4 Then
							rotationAngle = -90
						End If
						CCommand.RotateSymbol(acTrans, newPortBlkRef, rotationAngle)
						setAttibuteAlignment(acTrans, newPortBlkRef, alignmentStatus)
					End If

					' The old block is erased only after everything has been copied from it.
					oldPortBlkRef.Erase()

					HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(newPortBlkRef.ObjectId)
					NewPortID = insertedPortID

					If polyLineList.Count > 0 Then
						ConnectionReCreation(acTrans, newPortBlkRef)
					End If
					' This runs after setAttibuteAlignment, so the stored positions override
					' that layout for every tag they cover.
					UpdateDisplayTextLocation(acTrans, newPortBlkRef, ReplacedSymbolDisplayPropLocationDict)
					' Repoints the ports parts-list row from the old handle to the new one.
					HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdatePartListTableForReplace(OldSymbolId.Handle.Value.ToString, NewPortID.Handle.Value.ToString, "VESTHyDrawPortsList")
					acTrans.Commit()
				Catch ex As Exception
					NewPortID = New ObjectId
					acTrans.Abort()
				End Try

			End Using
		End If
		' When no replacement was committed, the caller reselects the original symbol instead.
		If NewPortID.IsNull = True Then
			NewPortID = OldSymbolId
		End If
		Dim oHCdCommand As CCommand = New CCommand(oDocument)
		oHCdCommand.UpdateConnection(oDocument)
		oHCdCommand = Nothing
	End Sub

	''' <summary>
	''' Tags are matched with the dictionary's exact, case-sensitive lookup. ITEM# is moved
	''' through AlignmentPoint and every other tag through Position. Any exception ends the loop
	''' silently and leaves the remaining attributes unmoved.
	''' </summary>
	Public Sub UpdateDisplayTextLocation(ByVal acTrans As Transaction, ByRef NewSymbol As BlockReference, ByVal ReplacedSymbolDisplayPropLocationDict As Dictionary(Of String, Point3d))
		Dim newSymbol_AttributeCollection As AttributeCollection
		Try
			newSymbol_AttributeCollection = NewSymbol.AttributeCollection
			Dim NewSymbol_att As AttributeReference

			For Each objID As ObjectId In newSymbol_AttributeCollection
				NewSymbol_att = DirectCast(acTrans.GetObject(objID, OpenMode.ForWrite), AttributeReference)
				If ReplacedSymbolDisplayPropLocationDict.ContainsKey(NewSymbol_att.Tag.ToString) Then
					If NewSymbol_att.Tag.ToUpperInvariant.Equals(value:="ITEM#") Then
						NewSymbol_att.AlignmentPoint = ReplacedSymbolDisplayPropLocationDict(key:=NewSymbol_att.Tag.ToString)
					Else
						NewSymbol_att.Position = ReplacedSymbolDisplayPropLocationDict(key:=NewSymbol_att.Tag.ToString)
					End If
				End If

				' Each attribute is downgraded and disposed before the next one is opened for
				' write.
				NewSymbol_att.DowngradeOpen()
				NewSymbol_att.Dispose()
			Next
		Catch ex As Exception

		End Try

	End Sub

	''' <summary>
	''' Places visible attributes beside the new block's best-fit extents, where pt1 is the max
	''' corner and pt2 the min corner. symbolAttExtHeight accumulates so that stacked attributes
	''' do not overlap.
	''' </summary>
	Private Shared Sub setAttibuteAlignment(ByVal acTrans As Transaction, ByVal PortSymbol As BlockReference, ByVal Alignment As Integer)

		Dim pt1 As Point3d = PortSymbol.GeometryExtentsBestFit().MaxPoint
		Dim pt2 As Point3d = PortSymbol.GeometryExtentsBestFit().MinPoint

		Dim displacement As Double
		Dim Point1 As Point3d
		Dim Point2 As Point3d
		Dim attCol As New Collection

		Dim attCollection As AttributeCollection = PortSymbol.AttributeCollection
		Dim symbolAttExtHeight = 0.0#

		For Each objID As ObjectId In attCollection
			Dim symbolAttRef As AttributeReference = DirectCast(acTrans.GetObject(objID, OpenMode.ForWrite), AttributeReference)
			Try

				If symbolAttRef.Invisible = False Then

					Dim attExtents As Extents3d

					If symbolAttRef.TextString.Trim <> String.Empty Then
						attExtents = symbolAttRef.GeometricExtents
					Else

						' Blank text has no extents, so a box six heights wide and one height
						' tall, starting at Position, is used instead.
						attExtents = New Extents3d(symbolAttRef.Position, New Point3d(symbolAttRef.Position.X + symbolAttRef.Height * 6, symbolAttRef.Position.Y + symbolAttRef.Height, 0))

					End If

					Dim dHalfHeight As Double = (symbolAttRef.Height / 2)

					' Code 0 stacks attributes upward. With height 2.5 the step is 1.25, so
					' the first box's bottom sits at top + 1.25 and the next at top + 1.25 +
					' 3.75.
					If Alignment = 0 Then ' Text is align to left

						Point1 = attExtents.MinPoint
						Point2 = New Point3d(Point1.X, pt1.Y + dHalfHeight + symbolAttExtHeight, 0)
						Try
							' If setting AlignmentPoint throws, the same shift is applied to
							' Position instead.
							symbolAttRef.AlignmentPoint = symbolAttRef.AlignmentPoint.TransformBy(Matrix3d.Displacement(Point1.GetVectorTo(Point2)))
						Catch ex As Exception
							symbolAttRef.Position = symbolAttRef.Position.TransformBy(Matrix3d.Displacement(Point1.GetVectorTo(Point2)))
						End Try

						symbolAttExtHeight = symbolAttExtHeight + symbolAttRef.Height + dHalfHeight

					ElseIf Alignment = 1 Then 'Text is align to right

						' Code 1 stacks attributes downward, placing each box's max corner
						' below the symbol's min Y by half a height plus the accumulated
						' offset.
						Point1 = attExtents.MaxPoint
						Point2 = New Point3d(Point1.X, pt2.Y - dHalfHeight - symbolAttExtHeight, 0)
						Try
							symbolAttRef.AlignmentPoint = symbolAttRef.AlignmentPoint.TransformBy(Matrix3d.Displacement(Point1.GetVectorTo(Point2)))
						Catch ex As Exception
							symbolAttRef.Position = symbolAttRef.Position.TransformBy(Matrix3d.Displacement(Point1.GetVectorTo(Point2)))
						End Try

						symbolAttExtHeight = symbolAttExtHeight + symbolAttRef.Height + dHalfHeight
					ElseIf Alignment = 2 Then 'Text is align to Top

						' Code 2 puts the text's right edge half a height left of the symbol
						' and keeps Y unchanged. Blank text is padded by two more heights, and
						' nothing is stacked.
						displacement = 0
						If symbolAttRef.TextString.Trim = String.Empty Then
							displacement = symbolAttRef.Height * 2
						End If
						Point1 = New Point3d((attExtents.MaxPoint.X) + displacement, attExtents.MaxPoint.Y, 0)
						Point2 = New Point3d(pt2.X - dHalfHeight, Point1.Y, 0)
						Try
							symbolAttRef.AlignmentPoint = symbolAttRef.AlignmentPoint.TransformBy(Matrix3d.Displacement(Point1.GetVectorTo(Point2)))
						Catch ex As Exception
							symbolAttRef.Position = symbolAttRef.Position.TransformBy(Matrix3d.Displacement(Point1.GetVectorTo(Point2)))
						End Try

					ElseIf Alignment = 4 Then	'Text is align to bottom

						' Code 4 puts the text's left edge half a height right of the symbol
						' and keeps its Y.
						Point1 = attExtents.MinPoint
						Point2 = New Point3d(pt1.X + dHalfHeight, Point1.Y, 0)
						Try
							symbolAttRef.AlignmentPoint = symbolAttRef.AlignmentPoint.TransformBy(Matrix3d.Displacement(Point1.GetVectorTo(Point2)))
						Catch ex As Exception
							symbolAttRef.Position = symbolAttRef.Position.TransformBy(Matrix3d.Displacement(Point1.GetVectorTo(Point2)))
						End Try

					End If

				End If

			Catch ex As Exception
			End Try
			' Errors on one attribute are swallowed, but the attribute is always downgraded
			' before the loop moves on.
			symbolAttRef.DowngradeOpen()
		Next

	End Sub


#End Region

End Class
