Imports System.Xml.Linq
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2022_Utility
Imports HyDrawSystem

''' <summary>
''' Classifies, reads and writes the program's symbols in one drawing (the data format: SymbolData).
''' A symbol is a block reference, an envelope a polyline or block reference marked VESTHyDrawEnv.
''' The internal properties say what a symbol is: ComponentType (Port, Terminator, SubSystem, or the
''' kind of component) and ComponentGroup (Hose, Connector, NoneComponent). A symbol shows its item
''' ID in its ITEM# attribute and its accessories' IDs in attributes ACCESSORYID1, 2, ...; an
''' envelope shows them in display texts (DBText marked HyDrawEnvText with their internal name and
''' the envelope's handle). Balloons are entities marked HyDrawBalloon with the symbol's handle,
''' the accessory's NameID ("" for the symbol itself) and the balloon type.
''' </summary>
Public Class SymbolProperty

    Private Const BalloonAppName As String = "HyDrawBalloon"
    Private Const EnvTextAppName As String = "HyDrawEnvText"

    Private ReadOnly acDocument As Document

    ''' <summary>
    ''' The command that runs while the caller writes through this object.
    ''' </summary>
    Public Property CommandInProgress As String = String.Empty

    Public Sub New(ByVal oDocument As Document)
        acDocument = oDocument
    End Sub

#Region "Classification"

    Public Function IsValidSymbol(ByVal oEntity As Entity) As Boolean
        Return TypeOf oEntity Is BlockReference AndAlso
            (oEntity.GetXDataForApplication(AppName) IsNot Nothing OrElse oEntity.GetXDataForApplication(EnvAppName) IsNot Nothing) AndAlso
            WithEntity(oEntity.ObjectId, Function(t, e) ReadXml(t, e) IsNot Nothing)
    End Function

    Public Function IsEnvelope(ByVal oEntity As Entity) As Boolean
        Return oEntity.GetXDataForApplication(EnvAppName) IsNot Nothing
    End Function

    Public Function IsEnvelope(ByVal SymbolID As ObjectId) As Boolean
        Return WithEntity(SymbolID, Function(t, e) e.GetXDataForApplication(EnvAppName) IsNot Nothing)
    End Function

    Public Function IsHyDrawConnector(ByVal oEntity As Entity) As Boolean
        Return IsGroup(oEntity.ObjectId, "Connector")
    End Function

    Public Function IsNoneComponentSymbol(ByVal oEntity As Entity) As Boolean
        Return IsGroup(oEntity.ObjectId, "NoneComponent")
    End Function

    Public Function IsPortSymbol(ByVal oEntity As Entity) As Boolean
        Return IsPortSymbol(oEntity.ObjectId)
    End Function

    Public Function IsPortSymbol(ByVal SymbolID As ObjectId) As Boolean
        Return TypeOf SymbolID.GetObject(OpenMode.ForRead) Is BlockReference AndAlso String.Equals(GetInternal(SymbolID, "ComponentType"), "Port", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function IsHyDrawTerminator(ByVal oEntity As Entity) As Boolean
        Return String.Equals(GetInternal(oEntity.ObjectId, "ComponentType"), "Terminator", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function IsValidSubSystem(ByVal oEntity As Entity) As Boolean
        Return IsValidSubSystem(oEntity.ObjectId)
    End Function

    Public Function IsValidSubSystem(ByVal SymbolID As ObjectId) As Boolean
        Return TypeOf SymbolID.GetObject(OpenMode.ForRead) Is BlockReference AndAlso String.Equals(GetInternal(SymbolID, "ComponentType"), "SubSystem", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' True for an entity inside a block definition (a symbol of a sub-system), not in model space.
    ''' </summary>
    Public Function IsChildEntity(ByVal SymbolID As ObjectId) As Boolean
        Dim oEntity As Entity = SymbolID.GetObject(OpenMode.ForRead)
        Return Not String.Equals(oEntity.BlockName, BlockTableRecord.ModelSpace, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' True while a block reference of the drawing is edited in place (REFEDIT).
    ''' </summary>
    Public Function IsRefEditMode(ByVal oDocument As Document) As Boolean
        Return Not Autodesk.AutoCAD.ApplicationServices.Core.Application.LongTransactionManager.CurrentLongTransactionFor(oDocument).IsNull
    End Function

    Public Function GetComponentType(ByVal oEntity As Entity) As String
        Return GetInternal(oEntity.ObjectId, "ComponentType")
    End Function

    Private Function IsGroup(ByVal SymbolID As ObjectId, ByVal sGroup As String) As Boolean
        Return String.Equals(GetInternal(SymbolID, "ComponentGroup"), sGroup, StringComparison.OrdinalIgnoreCase)
    End Function

#End Region
#Region "Reading"

    ''' <summary>
    ''' Fills a model item from the symbol or envelope: its handle, sections, accessories, item ID
    ''' and assembly ID.
    ''' </summary>
    Public Sub ReadData(ByVal oEntity As Entity, ByVal oItem As ComponentBase)
        ReadData(oEntity.ObjectId, oItem)
    End Sub

    Public Sub ReadData(ByVal SymbolID As ObjectId, ByVal oItem As ComponentBase)
        WithEntity(SymbolID,
            Function(t, e)
                Dim oXml As XElement = ReadXml(t, e)
                oItem.NameID = e.Handle.Value.ToString()
                oItem.Symbol.ShapeID = oItem.NameID
                If oXml Is Nothing Then Return False
                ReadSection(oXml.Element("InternalProperties"), oItem.InternalProperties)
                ReadSection(oXml.Element("ModelData"), oItem.ModelData)
                ReadSection(oXml.Element("DesignData"), oItem.DesignData)
                ReadAccessories(oXml.Element("Accessories"), oItem.Accessories)
                oItem.Symbol.ItemID.Value = GetValue(oXml, "InternalProperties", "ItemID")
                oItem.Symbol.AssemblyID.Value = GetValue(oXml, "InternalProperties", "AssemblyID")
                ReadPaletteData(t, e, oXml, oItem)
                Return True
            End Function)
    End Sub

    ''' <summary>
    ''' Reads the system accessories of the drawing (kept in the named objects dictionary) into the
    ''' model.
    ''' </summary>
    Public Sub ReadSystemAccessory(ByVal oSystem As HyDSystem)
        WithEntity(acDocument.Database.NamedObjectsDictionaryId,
            Function(t, e)
                Dim oXml As XElement = ReadXml(t, e)
                If oXml IsNot Nothing Then ReadAccessories(oXml.Element("Accessories"), oSystem.Accessories)
                Return True
            End Function)
    End Sub

    ''' <summary>
    ''' The symbol's item ID (as stored, without an assembly prefix).
    ''' </summary>
    Public Function GetItemID(ByVal SymbolID As ObjectId) As String
        Return GetInternal(SymbolID, "ItemID")
    End Function

    Public Function GetEnvelopeItemID(ByVal SymbolID As ObjectId) As String
        Return GetInternal(SymbolID, "ItemID")
    End Function

    ''' <summary>
    ''' The ID of the assembly (envelope or sub-system) the symbol belongs to, or "".
    ''' </summary>
    Public Function GetAssemblyID(ByVal SymbolID As ObjectId) As String
        Return GetInternal(SymbolID, "AssemblyID")
    End Function

    ''' <summary>
    ''' The decimal handle the entity had in the drawing it was copied from (a symbol of a
    ''' sub-system keeps it as &lt;CompHandle&gt;ITEM#&lt;SymbolID&gt;handle&lt;/SymbolID&gt;&lt;/CompHandle&gt; in
    ''' its xdata ComponentHandleStr); its own handle when it keeps none.
    ''' </summary>
    Public Function oEntOriginalHandle(ByVal oEntity As DBObject) As String
        Dim oSymbolID As XElement = ReadXDataXml(oEntity, "ComponentHandleStr")?.Element("SymbolID")
        Return If(oSymbolID Is Nothing, oEntity.Handle.Value.ToString(), oSymbolID.Value)
    End Function

    Private Function GetInternal(ByVal SymbolID As ObjectId, ByVal sName As String) As String
        Return WithEntity(SymbolID, Function(t, e) GetValue(ReadXml(t, e), "InternalProperties", sName))
    End Function

#End Region
#Region "Item IDs"

    ''' <summary>
    ''' Writes the item ID to the symbol's data and its ITEM# attribute.
    ''' </summary>
    Public Sub UpadateItemID(ByVal SymbolID As ObjectId, ByVal ItemID As String)
        WithEntity(SymbolID,
            Function(t, e)
                UpdateXml(t, e, Sub(x) SetValue(x, "InternalProperties", "ItemID", ItemID))
                Dim oLabel As AttributeReference = FindAttribute(t, e, "ITEM#")
                If oLabel IsNot Nothing Then
                    oLabel.UpgradeOpen()
                    oLabel.TextString = ItemID
                End If
                Return True
            End Function)
    End Sub

    Public Sub UpadateItemID(ByVal oEntity As Entity, ByVal ItemID As String)
        UpadateItemID(oEntity.ObjectId, ItemID)
    End Sub

    ''' <summary>
    ''' Writes a value of the envelope (e.g. its ItemID) to its data and to its display text of that
    ''' internal name.
    ''' </summary>
    Public Sub UpdateEnvelopeDisplayText(ByVal SymbolID As ObjectId, ByVal InternalName As String, ByVal Value As String)
        WithEntity(SymbolID,
            Function(t, e)
                UpdateXml(t, e, Sub(x) SetValue(x, "InternalProperties", InternalName, Value))
                Dim oText As DBText = FindDisplayText(t, e, InternalName)
                If oText IsNot Nothing Then
                    oText.UpgradeOpen()
                    oText.TextString = Value
                End If
                Return True
            End Function)
    End Sub

    ''' <summary>
    ''' Writes an accessory's item ID to the symbol's data and, when shown, to the symbol's label of
    ''' that position (index from 0); an empty or hidden ID removes the label.
    ''' </summary>
    Public Sub UpdateAccessoryItemID(ByVal SymbolID As ObjectId, ByVal NameID As String, ByVal ItemID As String, ByVal TextSize As Double, ByVal IncludeAccessoryItemID As Boolean, ByVal Index As Integer)
        SetAccessoryItemID(SymbolID, NameID, ItemID)
        If IncludeAccessoryItemID AndAlso ItemID <> String.Empty Then
            AddAccessoryItemIDText(SymbolID, Index, ItemID, TextSize, True)
        Else
            WithEntity(SymbolID,
                Function(t, e)
                    Dim oLabel As AttributeReference = FindAttribute(t, e, "ACCESSORYID" & (Index + 1))
                    If oLabel IsNot Nothing Then
                        oLabel.UpgradeOpen()
                        oLabel.Erase()
                    End If
                    Return True
                End Function)
        End If
    End Sub

    ''' <summary>
    ''' Writes an envelope accessory's item ID to the envelope's data and to its display text
    ''' ACCESSORYID1, 2, ... when the envelope has one.
    ''' </summary>
    Public Sub UpdateEnvelopeAccessoryID(ByVal SymbolID As ObjectId, ByVal NameID As String, ByVal ItemID As String, ByVal TextSize As Double, ByVal IncludeAccessoryItemID As Boolean, ByVal Index As Integer)
        SetAccessoryItemID(SymbolID, NameID, ItemID)
        WithEntity(SymbolID,
            Function(t, e)
                Dim oText As DBText = FindDisplayText(t, e, "ACCESSORYID" & (Index + 1))
                If oText IsNot Nothing Then
                    oText.UpgradeOpen()
                    oText.TextString = If(IncludeAccessoryItemID, ItemID, String.Empty)
                    oText.Height = TextSize
                End If
                Return True
            End Function)
    End Sub

    ''' <summary>
    ''' Shows an accessory's item ID on the symbol: the attribute ACCESSORYID(index + 1), made below
    ''' the ITEM# label (one line per accessory) when the symbol has none yet.
    ''' </summary>
    Public Sub AddAccessoryItemIDText(ByVal SymbolID As ObjectId, ByVal Index As Integer, ByVal ItemID As String, ByVal TextSize As Double, ByVal Visible As Boolean)
        WithEntity(SymbolID,
            Function(t, e)
                Dim oBlock As BlockReference = e
                Dim sTag As String = "ACCESSORYID" & (Index + 1)
                Dim oLabel As AttributeReference = FindAttribute(t, e, sTag)
                If oLabel Is Nothing Then
                    Dim oItemLabel As AttributeReference = FindAttribute(t, e, "ITEM#")
                    Dim oAt As Point3d = If(oItemLabel Is Nothing, oBlock.Position, oItemLabel.Position)
                    oLabel = New AttributeReference With {.Tag = sTag, .Position = New Point3d(oAt.X, oAt.Y - (Index + 1) * TextSize * 1.5, oAt.Z)}
                    oBlock.UpgradeOpen()
                    oBlock.AttributeCollection.AppendAttribute(oLabel)
                    t.AddNewlyCreatedDBObject(oLabel, True)
                Else
                    oLabel.UpgradeOpen()
                End If
                oLabel.TextString = ItemID
                oLabel.Height = TextSize
                oLabel.Invisible = Not Visible
                Return True
            End Function)
    End Sub

    Public Sub ChangeItemIDTextHeight(ByVal SymbolID As ObjectId, ByVal TextSize As Double)
        WithEntity(SymbolID,
            Function(t, e)
                Dim oLabel As AttributeReference = FindAttribute(t, e, "ITEM#")
                If oLabel IsNot Nothing Then
                    oLabel.UpgradeOpen()
                    oLabel.Height = TextSize
                End If
                Return True
            End Function)
    End Sub

    ''' <summary>
    ''' Gives the symbols inside a sub-system the sub-system's item ID as their assembly ID.
    ''' </summary>
    Public Sub UpadateSubSystemChildAssemblyID(ByVal SymbolID As ObjectId)
        Dim sAssemblyID As String = GetItemID(SymbolID)
        WithEntity(SymbolID,
            Function(t, e)
                Dim oBlock As BlockTableRecord = t.GetObject(CType(e, BlockReference).BlockTableRecord, OpenMode.ForRead)
                For Each oChildID As ObjectId In oBlock
                    Dim oChild As Entity = t.GetObject(oChildID, OpenMode.ForRead)
                    If IsValidSymbol(oChild) Then UpdateXml(t, oChild, Sub(x) SetValue(x, "InternalProperties", "AssemblyID", sAssemblyID))
                Next
                Return True
            End Function)
    End Sub

    Private Sub SetAccessoryItemID(ByVal SymbolID As ObjectId, ByVal NameID As String, ByVal ItemID As String)
        WithEntity(SymbolID,
            Function(t, e)
                UpdateXml(t, e,
                    Sub(x)
                        Dim oNode As XElement = x.Element("Accessories")?.Elements("Accessory").FirstOrDefault(Function(a) CStr(a.Attribute("NameID")) = NameID)
                        oNode?.SetAttributeValue("ItemID", ItemID)
                    End Sub)
                Return True
            End Function)
    End Sub

#End Region
#Region "Accessories"

    Public Sub SaveAccessories(ByVal oEntity As Entity, ByVal oAccessories As Accessories)
        WithEntity(oEntity.ObjectId,
            Function(t, e)
                UpdateXml(t, e,
                    Sub(x)
                        x.Element("Accessories")?.Remove()
                        x.Add(WriteAccessories(oAccessories))
                    End Sub)
                Return True
            End Function)
    End Sub

    Public Sub SaveEnvelopeAccessories(ByVal oEntity As Entity, ByVal oAccessories As Accessories)
        SaveAccessories(oEntity, oAccessories)
    End Sub

#End Region
#Region "Envelope display texts"

    ''' <summary>
    ''' The decimal handles of the envelope's display texts.
    ''' </summary>
    Public Function GetEnvDisplayTextHandles(ByVal oEntity As Entity) As Collection
        Dim oHandles As New Collection
        Dim oXml As XElement = ReadXDataXml(oEntity, EnvAppName)
        If oXml IsNot Nothing Then
            For Each oDisplayText As XElement In oXml.DescendantsAndSelf("DisplayText")
                For Each oAttribute As XAttribute In oDisplayText.Attributes()
                    If oAttribute.Value <> String.Empty Then oHandles.Add(oAttribute.Value)
                Next
            Next
        End If
        Return oHandles
    End Function

    ''' <summary>
    ''' The decimal handle of the envelope a display text belongs to, or "".
    ''' </summary>
    Public Function GetEnvHandleOfDisplayText(ByVal oText As DBText) As String
        Dim oXml As XElement = ReadXDataXml(oText, EnvTextAppName)
        If oXml Is Nothing OrElse oXml.Element("EnvHandle") Is Nothing Then Return String.Empty
        Return oXml.Element("EnvHandle").Value
    End Function

    ''' <summary>
    ''' Marks a display text (open for write) as belonging to the envelope of that decimal handle,
    ''' keeping its internal name.
    ''' </summary>
    Public Sub AddEnvXdataToDisplayText(ByVal oDocument As Document, ByVal acTrans As Transaction, ByVal oText As DBText, ByVal EnvelopeHandle As String)
        Dim oXml As XElement = If(ReadXDataXml(oText, EnvTextAppName), New XElement("P", New XElement("IntName")))
        oXml.SetElementValue("EnvHandle", EnvelopeHandle)
        WriteXDataXml(acTrans, oText, EnvTextAppName, oXml)
    End Sub

    ''' <summary>
    ''' Records the decimal handle of the envelope's display text of that internal name.
    ''' </summary>
    Public Sub AddEnvelopeDisplayTextHandle(ByVal oEntity As Entity, ByVal InternalName As String, ByVal TextHandle As String)
        If InternalName = String.Empty Then Return
        WithEntity(oEntity.ObjectId,
            Function(t, e)
                Dim oXml As XElement = If(ReadXDataXml(e, EnvAppName), New XElement("Envelope"))
                Dim oDisplayText As XElement = oXml.DescendantsAndSelf("DisplayText").FirstOrDefault()
                If oDisplayText Is Nothing Then
                    oDisplayText = New XElement("DisplayText")
                    oXml.Add(oDisplayText)
                End If
                oDisplayText.SetAttributeValue(InternalName, TextHandle)
                WriteXDataXml(t, e, EnvAppName, oXml)
                Return True
            End Function)
    End Sub

    Private Function FindDisplayText(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal InternalName As String) As DBText
        Dim oXml As XElement = ReadXDataXml(oEntity, EnvAppName)
        Dim oAttribute As XAttribute = oXml?.DescendantsAndSelf("DisplayText").Attributes().FirstOrDefault(Function(a) String.Equals(a.Name.LocalName, InternalName, StringComparison.OrdinalIgnoreCase))
        If oAttribute Is Nothing OrElse oAttribute.Value = String.Empty Then Return Nothing
        Dim oTextID As ObjectId = acDocument.Database.GetObjectId(False, New Handle(CLng(oAttribute.Value)), 0)
        If oTextID.IsNull OrElse oTextID.IsErased Then Return Nothing
        Return TryCast(acTrans.GetObject(oTextID, OpenMode.ForRead), DBText)
    End Function

#End Region
#Region "Balloons"

    ''' <summary>
    ''' Draws the balloon round the symbol's item ID (replacing one drawn before); None removes it.
    ''' </summary>
    Public Sub DrawBalloon(ByVal SymbolID As ObjectId, ByVal BalloonType As Settings.EnumBalloonType, ByVal IsChild As Boolean)
        DrawBalloonOf(SymbolID, String.Empty, BalloonType)
    End Sub

    Public Sub DrawEnvelopeBalloon(ByVal SymbolID As ObjectId, ByVal BalloonType As Settings.EnumBalloonType)
        DrawBalloonOf(SymbolID, String.Empty, BalloonType)
    End Sub

    ''' <summary>
    ''' Draws the balloon round the item ID of the symbol's accessory of that NameID.
    ''' </summary>
    Public Sub DrawAccssryBalloon(ByVal SymbolID As ObjectId, ByVal NameID As String, ByVal BalloonType As Settings.EnumBalloonType, ByVal IsChild As Boolean)
        DrawBalloonOf(SymbolID, NameID, BalloonType)
    End Sub

    Public Sub DrawAccssryBalloonForSubsystemChild(ByVal SymbolID As ObjectId, ByVal NameID As String, ByVal BalloonType As Settings.EnumBalloonType)
        DrawBalloonOf(SymbolID, NameID, BalloonType)
    End Sub

    Public Sub DrawEnvelopeAccssryBalloon(ByVal SymbolID As ObjectId, ByVal NameID As String, ByVal BalloonType As Settings.EnumBalloonType)
        DrawBalloonOf(SymbolID, NameID, BalloonType)
    End Sub

    Public Sub DrawEnvelopeAccssryBalloonForChild(ByVal SymbolID As ObjectId, ByVal NameID As String, ByVal BalloonType As Settings.EnumBalloonType)
        DrawBalloonOf(SymbolID, NameID, BalloonType)
    End Sub

    ''' <summary>
    ''' Draws the symbol's balloons again round its labels where they are now, each of its type.
    ''' </summary>
    Public Sub ReDrawSymbolsBalloons(ByVal SymbolID As ObjectId, ByVal IsSymbol As Boolean, ByVal IsChild As Boolean)
        For Each oBalloon As TypedValue() In FindBalloons(SymbolID, Nothing).Select(Function(id) CType(id.GetObject(OpenMode.ForRead), Entity).GetXDataForApplication(BalloonAppName).AsArray()).ToList()
            DrawBalloonOf(SymbolID, CStr(oBalloon(2).Value), CType(CInt(oBalloon(3).Value), Settings.EnumBalloonType))
        Next
    End Sub

    Private Sub DrawBalloonOf(ByVal SymbolID As ObjectId, ByVal NameID As String, ByVal BalloonType As Settings.EnumBalloonType)
        WithEntity(SymbolID,
            Function(t, e)
                For Each oOldID As ObjectId In FindBalloons(SymbolID, NameID)
                    t.GetObject(oOldID, OpenMode.ForWrite).Erase()
                Next
                If BalloonType = Settings.EnumBalloonType.None Then Return True
                Dim oLabel As DBText = BalloonLabel(t, e, NameID)
                If oLabel Is Nothing Then Return True
                Dim dRadius As Double = Math.Max(oLabel.Height, oLabel.TextString.Length * oLabel.Height * 0.6) * 0.75
                Dim oCentre As New Point3d(oLabel.Position.X + oLabel.TextString.Length * oLabel.Height * 0.3, oLabel.Position.Y + oLabel.Height / 2, 0)
                Dim oBalloon As Entity
                If BalloonType = Settings.EnumBalloonType.Circle Then
                    oBalloon = New Circle With {.Center = oCentre, .Radius = dRadius}
                Else
                    Dim oFrame As New Polyline
                    Dim iCorners As Integer = If(BalloonType = Settings.EnumBalloonType.Hexagon, 6, 4)
                    For i As Integer = 0 To iCorners - 1
                        Dim dAngle As Double = Math.PI / iCorners + 2 * Math.PI * i / iCorners
                        oFrame.AddVertexAt(i, New Point2d(oCentre.X + dRadius * Math.Cos(dAngle), oCentre.Y + dRadius * Math.Sin(dAngle)), 0, 0, 0)
                    Next
                    oFrame.Closed = True
                    oBalloon = oFrame
                End If
                Dim oSpace As BlockTableRecord = t.GetObject(acDocument.Database.CurrentSpaceId, OpenMode.ForWrite)
                oSpace.AppendEntity(oBalloon)
                t.AddNewlyCreatedDBObject(oBalloon, True)
                RegisterApp(t, acDocument.Database, BalloonAppName)
                oBalloon.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, BalloonAppName),
                    New TypedValue(DxfCode.ExtendedDataAsciiString, e.Handle.Value.ToString()),
                    New TypedValue(DxfCode.ExtendedDataAsciiString, NameID),
                    New TypedValue(DxfCode.ExtendedDataAsciiString, CInt(BalloonType).ToString()))
                Return True
            End Function)
    End Sub

    ''' <summary>
    ''' The label a balloon goes round: the ITEM# attribute or the envelope's item ID text, or for an
    ''' accessory its ACCESSORYID label.
    ''' </summary>
    Private Function BalloonLabel(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal NameID As String) As DBText
        Dim sName As String = "ITEM#"
        If NameID <> String.Empty Then
            Dim oAccessories As New Accessories
            ReadAccessories(ReadXml(acTrans, oEntity)?.Element("Accessories"), oAccessories)
            Dim iIndex As Integer = oAccessories.Cast(Of Accessory)().ToList().FindIndex(Function(a) a.NameID = NameID)
            If iIndex < 0 Then Return Nothing
            sName = "ACCESSORYID" & (iIndex + 1)
        End If
        If IsEnvelope(oEntity) Then Return FindDisplayText(acTrans, oEntity, If(NameID = String.Empty, "ItemID", sName))
        Return FindAttribute(acTrans, oEntity, sName)
    End Function

    ''' <summary>
    ''' The balloons drawn for the symbol (for one NameID, or all when it is Nothing).
    ''' </summary>
    Private Function FindBalloons(ByVal SymbolID As ObjectId, ByVal NameID As String) As List(Of ObjectId)
        Dim oFound As New List(Of ObjectId)
        Dim sHandle As String = SymbolID.Handle.Value.ToString()
        WithEntity(acDocument.Database.CurrentSpaceId,
            Function(t, e)
                For Each oID As ObjectId In CType(e, BlockTableRecord)
                    If oID.IsErased Then Continue For
                    Dim oData As ResultBuffer = t.GetObject(oID, OpenMode.ForRead).GetXDataForApplication(BalloonAppName)
                    If oData Is Nothing Then Continue For
                    Dim aValues As TypedValue() = oData.AsArray()
                    If aValues.Length > 3 AndAlso CStr(aValues(1).Value) = sHandle AndAlso (NameID Is Nothing OrElse CStr(aValues(2).Value) = NameID) Then oFound.Add(oID)
                Next
                Return True
            End Function)
        Return oFound
    End Function

#End Region
#Region "Helpers"

    ''' <summary>
    ''' Runs a reader or writer on the object in a transaction of its own (nested in the caller's);
    ''' an erased object is opened too (the erase handlers read what they erase).
    ''' </summary>
    Private Function WithEntity(Of T)(ByVal oID As ObjectId, ByVal oWork As Func(Of Transaction, DBObject, T)) As T
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Dim oResult As T = oWork(acTrans, acTrans.GetObject(oID, OpenMode.ForRead, True))
            acTrans.Commit()
            Return oResult
        End Using
    End Function

    Private Sub UpdateXml(ByVal acTrans As Transaction, ByVal oObject As DBObject, ByVal oChange As Action(Of XElement))
        Dim oXml As XElement = If(ReadXml(acTrans, oObject), New XElement("HyDraw"))
        oChange(oXml)
        WriteXml(acTrans, oObject, oXml)
    End Sub

    Private Function FindAttribute(ByVal acTrans As Transaction, ByVal oEntity As DBObject, ByVal sTag As String) As AttributeReference
        Dim oBlock As BlockReference = TryCast(oEntity, BlockReference)
        If oBlock Is Nothing Then Return Nothing
        For Each oID As ObjectId In oBlock.AttributeCollection
            Dim oAttribute As AttributeReference = acTrans.GetObject(oID, OpenMode.ForRead)
            If String.Equals(oAttribute.Tag, sTag, StringComparison.OrdinalIgnoreCase) Then Return oAttribute
        Next
        Return Nothing
    End Function

#End Region

End Class
