Imports System.Xml.Linq
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2022_Utility
Imports HyDrawSystem

''' <summary>
''' What part 007's event handler keeps in step after the host's editing commands: balloons that
''' follow their labels, envelope display texts and accessory labels of copied envelopes, design
''' notes, the envelope a port lies on, the links inside a copied sub-system. A jumping reference is
''' a symbol of ComponentType JumpingReference.
''' </summary>
Partial Public Class SymbolProperty

    Private Const EnvelopeDataAppName As String = "EnvelopeData"

#Region "Classification"

    Public Function IsHyDrawJumpingReference(ByVal oEntity As Entity) As Boolean
        Return TypeOf oEntity Is BlockReference AndAlso String.Equals(GetInternal(oEntity.ObjectId, "ComponentType"), "JumpingReference", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function IsValidSymbol(ByVal SymbolID As ObjectId) As Boolean
        Return WithEntity(SymbolID, Function(t, e) TypeOf e Is Entity AndAlso IsValidSymbol(CType(e, Entity)))
    End Function

    ''' <summary>The envelope the port lies on (its EnvelopeData handle); Null when none.</summary>
    Public Function GetEnvelopeFromPort(ByVal oEntity As Entity) As ObjectId
        Dim oData As ResultBuffer = oEntity.GetXDataForApplication(EnvelopeDataAppName)
        If oData Is Nothing Then Return ObjectId.Null
        Dim aValues As TypedValue() = oData.AsArray()
        If aValues.Length < 2 Then Return ObjectId.Null
        Return IdOf(CStr(aValues(1).Value))
    End Function

    ''' <summary>
    ''' Gets the drawing ready for the program's data: the applications of its xdata are registered.
    ''' </summary>
    Public Sub UpdateDrawing()
        Using acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
                For Each sApp As String In {AppName, EnvAppName, BalloonAppName, EnvTextAppName}
                    RegisterApp(acTrans, acDocument.Database, sApp)
                Next
                acTrans.Commit()
            End Using
        End Using
    End Sub

    Private Function IdOf(ByVal sHandle As String) As ObjectId
        Dim lHandle As Long
        If Not Long.TryParse(sHandle, lHandle) Then Return ObjectId.Null
        Try
            Return acDocument.Database.GetObjectId(False, New Handle(lHandle), 0)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return ObjectId.Null
        End Try
    End Function

#End Region
#Region "Design notes"

    ''' <summary>The entity's design note (as SaveDesignNote keeps it), or "".</summary>
    Public Function ReadDesignNote(ByVal oEntity As Entity) As String
        Return WithEntity(oEntity.ObjectId, Function(t, e) If(CStr(ReadXml(t, e)?.Element("DesignNote")), String.Empty))
    End Function

#End Region
#Region "Accessories and envelope display texts"

    ''' <summary>The internal name of an envelope's display text, or "".</summary>
    Public Function GetInternalNameofDBText(ByVal oText As DBText) As String
        Dim oXml As XElement = ReadXDataXml(oText, EnvTextAppName)
        If oXml Is Nothing OrElse oXml.Element("IntName") Is Nothing Then Return String.Empty
        Return oXml.Element("IntName").Value
    End Function

    ''' <summary>Marks a display text (open for write) as the envelope's text of that internal name.</summary>
    Public Sub AddEnvXdataToDisplayText(ByVal oDocument As Document, ByVal acTrans As Transaction, ByVal oText As DBText, ByVal EnvelopeHandle As String, ByVal InternalName As String)
        WriteXDataXml(acTrans, oText, EnvTextAppName, New XElement("P", New XElement("IntName", InternalName), New XElement("EnvHandle", EnvelopeHandle)))
    End Sub

    Public Sub UpdateEnvelopeDisplayTextHandleByInternalName(ByVal oEntity As Entity, ByVal InternalName As String, ByVal TextHandle As String)
        AddEnvelopeDisplayTextHandle(oEntity, InternalName, TextHandle)
    End Sub

    ''' <summary>
    ''' Makes a display text of the envelope showing the property's value (at the envelope's first
    ''' vertex, hidden when the property is not visible); gives its decimal handle.
    ''' </summary>
    Public Function AddEnvelopeOtherDisplayText(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal oProperty As PropertySpec, ByVal TextHeight As Double) As String
        Return AddEnvelopeText(acTrans, oEntity, oProperty.InternalName, oProperty.Value, TextHeight, oProperty.Visible)
    End Function

    ''' <summary>
    ''' Makes the envelope's display text ACCESSORYID(index + 1) with the accessory's item ID, one
    ''' line below the envelope's first vertex per accessory; gives its decimal handle.
    ''' </summary>
    Public Function AddEnvelopeAccessoryItemIDText(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal Index As Integer, ByVal ItemID As String, ByVal TextHeight As Double, ByVal Visible As Boolean) As String
        Return AddEnvelopeText(acTrans, oEntity, "ACCESSORYID" & (Index + 1), ItemID, TextHeight, Visible, (Index + 1) * TextHeight * 1.5)
    End Function

    Private Function AddEnvelopeText(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal InternalName As String, ByVal Value As String,
                                     ByVal TextHeight As Double, ByVal Visible As Boolean, Optional ByVal dBelow As Double = 0) As String
        Dim oAt As Point3d = Point3d.Origin
        Dim oOutline As Polyline = TryCast(oEntity, Polyline)
        If oOutline IsNot Nothing AndAlso oOutline.NumberOfVertices > 0 Then oAt = oOutline.GetPoint3dAt(0)
        If TypeOf oEntity Is BlockReference Then oAt = CType(oEntity, BlockReference).Position
        Dim oText As New DBText With {.TextString = Value, .Height = TextHeight, .Position = New Point3d(oAt.X, oAt.Y - dBelow, oAt.Z), .Visible = Visible}
        Dim oSpace As BlockTableRecord = acTrans.GetObject(oEntity.OwnerId, OpenMode.ForWrite)
        oSpace.AppendEntity(oText)
        acTrans.AddNewlyCreatedDBObject(oText, True)
        AddEnvXdataToDisplayText(acDocument, acTrans, oText, oEntity.Handle.Value.ToString(), InternalName)
        Return oText.Handle.Value.ToString()
    End Function

#End Region
#Region "Balloons"

    Public Sub DrawEnvelopeBalloon(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal BalloonType As Settings.EnumBalloonType)
        DrawEnvelopeBalloon(oEntity.ObjectId, BalloonType)
    End Sub

    Public Sub ReDrawSymbolsBalloons(ByVal acTrans As Transaction, ByVal oEntity As Entity, Optional ByVal IsSymbol As Boolean = True, Optional ByVal IsChild As Boolean = False)
        ReDrawSymbolsBalloons(oEntity.ObjectId, IsSymbol, IsChild)
    End Sub

    Public Sub ReDrawEnvelopeBalloons(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal IsSymbol As Boolean)
        ReDrawSymbolsBalloons(oEntity.ObjectId, IsSymbol, False)
    End Sub

    ''' <summary>Erases the balloons whose symbol is gone (erased or not in the drawing).</summary>
    Public Sub DeleteAllUnUsedBalloons(ByVal acTrans As Transaction)
        Dim oSpace As BlockTableRecord = acTrans.GetObject(acDocument.Database.CurrentSpaceId, OpenMode.ForRead)
        For Each oID As ObjectId In oSpace
            If oID.IsErased Then Continue For
            Dim oBalloon As DBObject = acTrans.GetObject(oID, OpenMode.ForRead)
            Dim oData As ResultBuffer = oBalloon.GetXDataForApplication(BalloonAppName)
            If oData Is Nothing Then Continue For
            Dim aValues As TypedValue() = oData.AsArray()
            Dim oSymbol As ObjectId = If(aValues.Length > 1, IdOf(CStr(aValues(1).Value)), ObjectId.Null)
            If oSymbol.IsNull OrElse oSymbol.IsErased Then
                oBalloon.UpgradeOpen()
                oBalloon.Erase()
            End If
        Next
    End Sub

    ''' <summary>
    ''' How far the symbol's item-ID balloon lies from where its label now is (the move that brings
    ''' it back round the label); the all-zero matrix when the symbol has no such balloon.
    ''' </summary>
    Public Function GetItemIDBalloonDisplacement(ByVal acTrans As Transaction, ByVal oEntity As Entity) As Matrix3d
        Dim oBalloons As List(Of ObjectId) = FindBalloons(oEntity.ObjectId, String.Empty)
        If oBalloons.Count = 0 Then Return New Matrix3d(New Double(15) {})
        Return BalloonOffset(acTrans, oEntity, oBalloons(0), String.Empty)
    End Function

    Public Sub ReLocateSymbolsBalloons(ByVal acTrans As Transaction, ByVal oEntity As Entity)
        ReLocateBalloons(acTrans, oEntity)
    End Sub

    Public Sub ReLocateEnvelopeBalloons(ByVal acTrans As Transaction, ByVal oEntity As Entity)
        ReLocateBalloons(acTrans, oEntity)
    End Sub

    ''' <summary>Moves each balloon of the symbol back round its label.</summary>
    Private Sub ReLocateBalloons(ByVal acTrans As Transaction, ByVal oEntity As Entity)
        For Each oID As ObjectId In FindBalloons(oEntity.ObjectId, Nothing)
            Dim oBalloon As Entity = acTrans.GetObject(oID, OpenMode.ForRead)
            Dim sNameID As String = CStr(oBalloon.GetXDataForApplication(BalloonAppName).AsArray()(2).Value)
            Dim oMove As Matrix3d = BalloonOffset(acTrans, oEntity, oID, sNameID)
            oBalloon.UpgradeOpen()
            oBalloon.TransformBy(oMove)
        Next
    End Sub

    ''' <summary>The displacement from the balloon's centre to the centre of its label.</summary>
    Private Function BalloonOffset(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal BalloonID As ObjectId, ByVal NameID As String) As Matrix3d
        Dim oLabel As DBText = BalloonLabel(acTrans, oEntity, NameID)
        If oLabel Is Nothing Then Return Matrix3d.Identity
        Dim oCentre As New Point3d(oLabel.Position.X + oLabel.TextString.Length * oLabel.Height * 0.3, oLabel.Position.Y + oLabel.Height / 2, 0)
        Dim oBalloon As Entity = acTrans.GetObject(BalloonID, OpenMode.ForRead)
        Dim oNow As Point3d
        If TypeOf oBalloon Is Circle Then
            oNow = CType(oBalloon, Circle).Center
        Else
            Dim oExtents As Extents3d = oBalloon.GeometricExtents
            oNow = New Point3d((oExtents.MinPoint.X + oExtents.MaxPoint.X) / 2, (oExtents.MinPoint.Y + oExtents.MaxPoint.Y) / 2, 0)
        End If
        Return Matrix3d.Displacement(oNow.GetVectorTo(oCentre))
    End Function

#End Region
#Region "Copied sub-systems"

    ''' <summary>
    ''' After a sub-system's definition was copied, points what inside it named a child by its
    ''' former handle (OldHandle) at the child's handle now: the balloons, the envelope display
    ''' texts and the ports' envelope links (the collections hold the decimal handles of those
    ''' objects inside the definition).
    ''' </summary>
    Public Sub UpdateXdataforEachChildEntity(ByVal acTrans As Transaction, ByVal oChild As Entity, ByVal OldHandle As String,
                                             ByVal DbTextColl As Collection, ByVal BalloonColl As Collection, ByVal EnvPortColl As Collection)
        If String.IsNullOrEmpty(OldHandle) Then Exit Sub
        Dim sNew As String = oChild.Handle.Value.ToString()
        If sNew = OldHandle Then Exit Sub
        For Each oHandle As Object In BalloonColl
            RelinkXData(acTrans, CStr(oHandle), BalloonAppName, OldHandle, sNew)
        Next
        For Each oHandle As Object In EnvPortColl
            RelinkXData(acTrans, CStr(oHandle), EnvelopeDataAppName, OldHandle, sNew)
        Next
        For Each oHandle As Object In DbTextColl
            Dim oID As ObjectId = IdOf(CStr(oHandle))
            If oID.IsNull OrElse oID.IsErased Then Continue For
            Dim oText As DBObject = acTrans.GetObject(oID, OpenMode.ForRead)
            Dim oXml As XElement = ReadXDataXml(oText, EnvTextAppName)
            If oXml Is Nothing OrElse CStr(oXml.Element("EnvHandle")) <> OldHandle Then Continue For
            oXml.SetElementValue("EnvHandle", sNew)
            WriteXDataXml(acTrans, oText, EnvTextAppName, oXml)
        Next
    End Sub

    ''' <summary>Replaces the handle in item 1 of the object's xdata of that application.</summary>
    Private Sub RelinkXData(ByVal acTrans As Transaction, ByVal sHandle As String, ByVal sAppName As String, ByVal OldHandle As String, ByVal NewHandle As String)
        Dim oID As ObjectId = IdOf(sHandle)
        If oID.IsNull OrElse oID.IsErased Then Exit Sub
        Dim oObject As DBObject = acTrans.GetObject(oID, OpenMode.ForRead)
        Dim oData As ResultBuffer = oObject.GetXDataForApplication(sAppName)
        If oData Is Nothing Then Exit Sub
        Dim aValues As TypedValue() = oData.AsArray()
        If aValues.Length < 2 OrElse CStr(aValues(1).Value) <> OldHandle Then Exit Sub
        aValues(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, NewHandle)
        oObject.UpgradeOpen()
        oObject.XData = New ResultBuffer(aValues)
    End Sub

#End Region

End Class
