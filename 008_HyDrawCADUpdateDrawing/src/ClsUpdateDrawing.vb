Imports Autodesk.AutoCAD.LayerManager
Imports HyDrawCAD2022_Utility
Imports HyDrawCAD_Connections
Imports HyDrawCAD_InsertSymbol
Imports HyDrawSystem
Imports System.Globalization

Imports VestLocalization.ResManager
Imports VestLocalization

Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports CADApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

'.NET versions
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices

''' <summary>
''' Upgrades old connection data and port attributes in the active drawing's model space; every
''' database change happens inside a transaction under a document lock, and is committed only if the
''' whole pass succeeds.
''' </summary>
Public Class ClsUpdateDrawing
  ''' <summary>
  ''' Created lazily by GetResManagerObject and replaced on each command run; supplies the localized
  ''' message text and the display names written into connection XML.
  ''' </summary>
  Private oresManager As ResManager
  Private Function GetResManagerObject() As ResManager
    If oresManager Is Nothing Then
      oresManager = New ResManager
    End If
    Return oresManager
  End Function
  ''' <summary>
  ''' The document every method works on; it is set in the constructor and set again when the
  ''' command runs, so work goes to whichever drawing is active at that moment.
  ''' </summary>
  Private acDoc As Document

  Dim acSSPrompt As PromptSelectionResult
  ''' <summary>
  ''' Collects the ObjectId of each connection that UpdateDrawingPorts processes; it is a field, so
  ''' ids from earlier runs on the same instance stay in it.
  ''' </summary>
  Dim oSymIdColl As New ObjectIdCollection

  Public Sub New()
    acDoc = CADApp.DocumentManager.MdiActiveDocument
    oresManager = GetResManagerObject()
  End Sub

  ''' <summary>
  ''' Stops quietly if the license check fails; otherwise it reloads the resource manager and active
  ''' document before the connection pass.
  ''' </summary>
  <CommandMethod("HyDrawUpdateDrawing")>
  Public Sub HyDrawUpdateDrawing()

    Dim olicensecheck As New HyDrawCAD2022_LicenseCheck.CLicenseCheck
    Dim Msg As String = String.Empty
    If olicensecheck.CheckLicenseOnCommandRun(Msg) = False Then
      olicensecheck = Nothing
      Exit Sub
    End If
    olicensecheck = Nothing

    oresManager = New ResManager
    acDoc = CADApp.DocumentManager.MdiActiveDocument

    UpdateDrawingPorts()

  End Sub

  ''' <summary>
  ''' For every block named PORT (any case) in model space, fills in PORT_TYPE, FREE1 and FREE2 from
  ''' the arguments and from the line the port touches; one transaction covers all ports, and an
  ''' AutoCAD exception aborts every edit.
  ''' </summary>
  Public Sub UpdateSymbol(oPortType As String, acDoc As Document, Application As String)
    Dim objTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
    Dim objDocLock As DocumentLock = acDoc.LockDocument()
    Using objTrans
      Using objDocLock
        Try
          Dim oSettings As Settings
          oSettings = CUtility.ReadData(acDoc)

          Dim objBlckTable As BlockTable = objTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
          Dim acBlkTblRec As BlockTableRecord = objTrans.GetObject(objBlckTable(BlockTableRecord.ModelSpace), OpenMode.ForRead)
          Dim blkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
          While blkTblRecEnum.MoveNext()
            Dim objDbObject As DBObject = objTrans.GetObject(blkTblRecEnum.Current, OpenMode.ForRead)
            If TypeOf objDbObject Is BlockReference Then
              Dim objBlkReference As BlockReference = objDbObject
              ' The linetype is worked out once per port, before the attributes are read, because
              ' only FREE2 needs it but the attribute loop may reach FREE2 at any index.
              If objBlkReference.Name.ToUpperInvariant = "PORT" Then
                Dim oLineType As String = GetLineTypeOfIntersectedLine(objTrans, objDbObject, acBlkTblRec)
                Dim aColl As AttributeCollection = objBlkReference.AttributeCollection
                For i As Integer = 0 To aColl.Count - 1
                  Dim aTxtRef As AttributeReference = objTrans.GetObject(aColl(i), OpenMode.ForRead)
                  ' This tag test is case-sensitive, unlike the FREE1 and FREE2 tests, which
                  ' upper-case the tag first.
                  If aTxtRef.Tag = "PORT_TYPE" Then
                    aTxtRef.UpgradeOpen()
                    ' oPortType is matched case-insensitively against the localized words for
                    ' External and Internal; any other value leaves PORT_TYPE opened for write but
                    ' with its old text.
                    If oPortType.ToUpperInvariant = oresManager.GetString("External").ToUpperInvariant Then
                      CType(aTxtRef, DBText).TextString = "EXT"
                    ElseIf oPortType.ToUpperInvariant = oresManager.GetString("Internal").ToUpperInvariant Then
                      CType(aTxtRef, DBText).TextString = "INT"
                    End If
                    acDoc.Editor.Regen()
                  ElseIf aTxtRef.Tag.ToUpperInvariant = "FREE1" Then
                    ' An empty Application argument leaves FREE1 as it was.
                    If Application <> "" Then
                      aTxtRef.UpgradeOpen()
                      CType(aTxtRef, Autodesk.AutoCAD.DatabaseServices.DBText).TextString = Application
                    End If
                  ElseIf aTxtRef.Tag.ToUpperInvariant = "FREE2" Then
                    aTxtRef.UpgradeOpen()
                    ' The port name is always read from the attribute at index 3, so the block
                    ' needs at least four attributes; if that attribute's tag is not PORT_NAME,
                    ' oPortName stays empty and the defaults below apply.
                    Dim aPortName As AttributeReference = objTrans.GetObject(aColl(3), OpenMode.ForRead)
                    Dim oPortName As String = String.Empty
                    If aPortName.Tag.ToUpperInvariant = "PORT_NAME" Then
                      oPortName = aPortName.TextString.ToUpperInvariant
                    End If
                    ' Example: a port named T touching a ByLayer line gets Tank, and an unnamed
                    ' one gets Pressure; on a Dashed line, X gives Pilot and anything unlisted
                    ' gives Drain. Any other linetype, including the empty result when no line is
                    ' found, leaves FREE2 unchanged.
                    If oLineType.ToUpperInvariant = "BYLAYER" Then
                      If oPortName = "P" Then
                        CType(aTxtRef, Autodesk.AutoCAD.DatabaseServices.DBText).TextString = "Pressure"
                      ElseIf oPortName = "T" Then
                        CType(aTxtRef, Autodesk.AutoCAD.DatabaseServices.DBText).TextString = "Tank"
                      ElseIf oPortName = "S" Then
                        CType(aTxtRef, Autodesk.AutoCAD.DatabaseServices.DBText).TextString = "Suction"
                      Else
                        CType(aTxtRef, Autodesk.AutoCAD.DatabaseServices.DBText).TextString = "Pressure"
                      End If
                    ElseIf oLineType.ToUpperInvariant = "DASHED" Then
                      If oPortName = "DR" Or oPortName = "Y" Then
                        CType(aTxtRef, Autodesk.AutoCAD.DatabaseServices.DBText).TextString = "Drain"
                      ElseIf oPortName = "Pi".ToUpperInvariant Or oPortName = "X" Then
                        CType(aTxtRef, Autodesk.AutoCAD.DatabaseServices.DBText).TextString = "Pilot"
                      Else
                        CType(aTxtRef, Autodesk.AutoCAD.DatabaseServices.DBText).TextString = "Drain"
                      End If
                    End If
                  End If
                Next
              End If
            End If
          End While
          objTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
          objTrans.Abort()
        End Try
      End Using
    End Using
  End Sub

#Region "Updating Ports in the drawing"

  ''' <summary>
  ''' Finds the linetype of a model-space Line that crosses the port's rectangular bounding box
  ''' exactly once, meaning the line ends inside the box instead of passing through it. The first
  ''' such line with a non-empty linetype wins, and an empty string means none was found.
  ''' </summary>
  Private Function GetLineTypeOfIntersectedLine(acTrans As Transaction, chBlocRef As BlockReference, blkTblRec As BlockTableRecord) As String
    Dim minpt As Point3d = chBlocRef.GeometryExtentsBestFit.MinPoint
    Dim maxpt As Point3d = chBlocRef.GeometryExtentsBestFit.MaxPoint
    ' The rectangle is built flat at Z = 0 from the best-fit extents.
    Dim midPt As Point3d = New Point3d((minpt.X + maxpt.X) / 2, (minpt.Y + maxpt.Y) / 2, 0)
    Using acPoly As Autodesk.AutoCAD.DatabaseServices.Polyline = CreatePolyline(minpt, maxpt, midPt)
    Dim blkTblRecEnum As BlockTableRecordEnumerator = blkTblRec.GetEnumerator()
    While blkTblRecEnum.MoveNext()
      Dim objDbObject As DBObject = acTrans.GetObject(blkTblRecEnum.Current, OpenMode.ForRead)
      If TypeOf objDbObject Is Line Then
        Dim chLine As Line = objDbObject
        Dim IntsectPoints As New Point3dCollection
        Dim intsecPtr As New IntPtr
        ' ExtendNone counts only crossings on the real segment, not on its extension; the same
        ' zero IntPtr is passed for both GS markers.
        chLine.IntersectWith(acPoly, Intersect.ExtendNone, IntsectPoints, intsecPtr, intsecPtr)
        ' A line running straight across the box meets it twice and is skipped; one ending on the
        ' port symbol meets it once.
        If IntsectPoints.Count = 1 Then
          If chLine.Linetype <> "" Then
            Return chLine.Linetype
          End If
        End If
      End If
    End While
    End Using
    Return String.Empty
  End Function

  ''' <summary>
  ''' Returns an unsaved closed polyline tracing the extents rectangle counter-clockwise from the
  ''' min corner; it is only used for intersection tests and is never added to the database.
  ''' </summary>
  Private Function CreatePolyline(minpt As Point3d, maxpt As Point3d, midpt As Point3d)
    ' trimming the polyline.
    Dim Pt1 As Point3d = New Point3d(maxpt.X, minpt.Y, 0)
    Dim Pt2 As Point3d = New Point3d(minpt.X, maxpt.Y, 0)
    Dim oPolyline As New Polyline
    oPolyline.SetDatabaseDefaults()
    oPolyline.AddVertexAt(0, New Point2d(minpt.X, minpt.Y), 0, 0, 0)
    oPolyline.AddVertexAt(1, New Point2d(Pt1.X, Pt1.Y), 0, 0, 0)
    oPolyline.AddVertexAt(2, New Point2d(maxpt.X, maxpt.Y), 0, 0, 0)
    oPolyline.AddVertexAt(3, New Point2d(Pt2.X, Pt2.Y), 0, 0, 0)
    oPolyline.Closed = True
    Return oPolyline
  End Function
#End Region

  Public Shared Sub Log(str As String)
  End Sub

  ''' <summary>
  ''' Reads every connection in the drawing and upgrades each one's stored properties in one
  ''' transaction; it stops with a message if there are none.
  ''' </summary>
  Public Sub UpdateDrawingPorts()

    If CADApp.DocumentManager.MdiActiveDocument Is Nothing Then Exit Sub

    Dim oConn As HyDrawCAD_Connections.Connections = New HyDrawCAD_Connections.Connections(acDoc)
    Dim osymbolproperty As New SymbolProperty(acDoc)

    ' ReadConnections must run before the Count check, because it fills oConn.Connections.
    oConn.ReadConnections()

    'select all connection lines and update physical connection properties as earlier lines may not have
    If oConn.Connections.Count = 0 Then
      MsgBox(oresManager.GetString("ThereIsNoConnectionInTheDrawing"),, oresManager.GetString("UpdateDrawing"))
      Exit Sub
    End If

    Dim objTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
    Dim objDocLock As DocumentLock = acDoc.LockDocument()
    Using objTrans
      Using objDocLock
        Try
          For Each acConnection As HyDrawCAD_Connections.Connection In oConn.Connections.Values
            ' Entities are opened for read; UpdateConnectionProperties and AddXRecordData upgrade
            ' only what they must change.
            Dim acEntity As Entity = objTrans.GetObject(acConnection.ObjectId, OpenMode.ForRead)
            UpdateConnectionProperties(objTrans, acEntity)
            ' The id is recorded whether or not the entity needed an upgrade.
            oSymIdColl.Add(acEntity.ObjectId)
          Next
          ' The success message is shown before Commit, so the user is told of success while the
          ' transaction is still open.
          MsgBox(oresManager.GetString("TheSchematicHasBeenUpdatedSuccessfully"),, oresManager.GetString("UpdateDrawing"))
          objTrans.Commit()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
          MsgBox(ex.Message)
          ' Any AutoCAD exception rolls back every connection edited in this pass.
          objTrans.Abort()
        End Try
      End Using
    End Using
  End Sub

  ''' <summary>
  ''' Returns Nothing instead of an empty collection, so callers must test for Nothing before using
  ''' the result.
  ''' </summary>
  Public Function GetSymbolCollection() As ObjectIdCollection
    If oSymIdColl.Count > 0 Then
      Return oSymIdColl
    Else
      Return Nothing
    End If
  End Function


  ''' <summary>
  ''' A connection here is a polyline that carries XData registered under VESTHyDraw; reading the
  ''' XData with an AutoCAD error counts as not valid.
  ''' </summary>
  Private Function IsValidConnection(oEntity As Entity, oTrans As Transaction) As Boolean
    If TypeOf oEntity Is Polyline Then
      Try
        Dim xRec As ResultBuffer = oEntity.GetXDataForApplication("VESTHyDraw")
        If xRec Is Nothing Then Return False
        Return True
      Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Return False
      End Try
    End If
    Return False
  End Function


  ''' <summary>
  ''' Scans the given ids for a connection polyline whose start, or else its end, is attached to
  ''' both SymbolId and PortId, and returns that line's InternalName value. Each polyline id must be
  ''' a key in oConn. There is no declared return type, so the result is an Object holding a string,
  ''' or String.Empty when nothing matches.
  ''' </summary>
  Private Function GetConnectionTypeOfPort(acTrans As Transaction, SymbolId As ObjectId, PortId As ObjectId, ObjCollection As ObjectIdCollection, oConn As HyDrawCAD_Connections.Connections)
    For Each ObjId As ObjectId In ObjCollection
      Dim acEntity As Entity = acTrans.GetObject(ObjId, OpenMode.ForRead)
      If TypeOf acEntity Is Polyline Then
        Dim oConnection As HyDrawCAD_Connections.Connection = oConn(ObjId)
        If oConnection.isStartContsToSymbol() = True Then
          If oConnection.StartConnectedToSymbolID = SymbolId Then
            If oConnection.StartConnectedToPortID = PortId Then
              Return GetConnectionLineInternalName(acTrans, oConnection.ObjectId)
            End If
          End If
        End If
        If oConnection.isEndContsToSymbol() = True Then
          If oConnection.EndConnectedToSymbolID = SymbolId Then
            If oConnection.EndConnectedToPortID = PortId Then
              Return GetConnectionLineInternalName(acTrans, oConnection.ObjectId)
            End If
          End If
        End If
      End If
    Next
    Return String.Empty
  End Function

  ''' <summary>
  ''' Reads the connection's VESTHyDraw Xrecord, rebuilds its XML text, and looks among the children
  ''' of the first top-level node for the InternalProperties section, whose line kind
  ''' GetConnectionLine returns.
  ''' </summary>
  Private Function GetConnectionLineInternalName(acTrans As Transaction, oConnID As ObjectId) As String
    Dim acEntity As Autodesk.AutoCAD.DatabaseServices.Entity = acTrans.GetObject(oConnID, OpenMode.ForRead)
    Dim xResBuff As ResultBuffer = GetXRecordData(acTrans, acEntity)
    If xResBuff Is Nothing Then Return String.Empty
    Dim oStr As String = GetStrFromBuffer(xResBuff)
    Dim xDoc As New Xml.XmlDocument
    Try
      xDoc.LoadXml(oStr)
      Dim i = 0
      While i < xDoc.ChildNodes.Item(0).ChildNodes.Count
        If xDoc.ChildNodes.Item(0).ChildNodes.Item(i).Name = "InternalProperties" Then
          Return GetConnectionLine(xDoc.ChildNodes.Item(0).ChildNodes.Item(i))
        End If

        i += 1
      End While
    Catch ex As Autodesk.AutoCAD.Runtime.Exception
    End Try
    Return String.Empty
  End Function

  ''' <summary>
  ''' Every child of the section must carry an InternalName attribute, because GetNamedItem finds
  ''' nothing otherwise. The first child whose InternalName is "InternalName" (any case) decides the
  ''' result: one of the five line kinds is returned as stored, and anything else, such as "Return",
  ''' becomes "Pressure".
  ''' </summary>
  Private Function GetConnectionLine(oNode As System.Xml.XmlNode) As String
    Dim i = 0
    While i < oNode.ChildNodes.Count
      Dim node As System.Xml.XmlNode = oNode.ChildNodes.Item(i)
      Dim oVal As String = node.Attributes.GetNamedItem("InternalName").InnerText
      If oVal.ToUpperInvariant = "INTERNALNAME" Then
        Dim vl As String = node.Attributes.GetNamedItem("Value").InnerText
        If vl = "Pressure" Or vl = "Tank" Or vl = "Pilot" Or vl = "Drain" Or vl = "Suction" Then
          Return node.Attributes.GetNamedItem("Value").InnerText
        Else
          Return "Pressure"
        End If
      End If
      i += 1
    End While
    Return String.Empty
  End Function

  ''' <summary>
  ''' Returns the data of the Xrecord stored under VESTHyDraw in the entity's extension dictionary,
  ''' or Nothing if there is no dictionary or no such entry; DBDictionary.GetAt throws on a missing
  ''' key, and the inner catch turns that into Nothing.
  ''' </summary>
  Private Function GetXRecordData(acTrans As Transaction, oEntity As Entity) As ResultBuffer
    Try
      If oEntity.ExtensionDictionary.IsNull Then Return Nothing
      Dim oDict As DBDictionary = acTrans.GetObject(oEntity.ExtensionDictionary, OpenMode.ForRead)
      Try
        Dim XrecID As ObjectId = oDict.GetAt("VESTHyDraw")
        Dim oXRec As Xrecord = acTrans.GetObject(XrecID, OpenMode.ForRead)
        Return oXRec.Data
      Catch ex As System.Exception
        Return Nothing
      End Try
    Catch ex As System.Exception
      Return Nothing
    End Try
    Return Nothing
  End Function

  ''' <summary>
  ''' Joins the byte arrays of every type-1004 entry in order and decodes them as UTF-8; this is the
  ''' reverse of GetBufferFromString. Example: chunks of 127, 127 and 46 bytes grow DataBuffer to
  ''' 127, then 254, then 300 bytes.
  ''' </summary>
  Function GetStrFromBuffer(myResBuffer As ResultBuffer) As String

    Dim StartIndex As Integer
    Dim Counter As Integer = 1
    Dim FieldBuffer As Byte()
    Dim EndIndex As Integer
    Dim DataBuffer As Byte()
    Dim mystring As String = String.Empty
    Dim acTypeVal As TypedValue
    If myResBuffer Is Nothing Then
      Return String.Empty
    End If

    For Each acTypeVal In myResBuffer
      Try
        If acTypeVal.TypeCode = 1004 Then
          'appending the Data to the byte array using redim preserve
          FieldBuffer = CType(acTypeVal.Value, Byte())
          ' The first chunk starts at 0 because DataBuffer is still Nothing and has no Length to
          ' read.
          If Counter = 1 Then
            StartIndex = 0
            Counter = 2
          Else
            StartIndex = DataBuffer.Length
            Counter = Counter + 1
          End If
          EndIndex = StartIndex + FieldBuffer.Length - 1
          ' ReDim Preserve keeps the bytes already gathered and grows the array so that it ends
          ' exactly at the new chunk's last byte.
          ReDim Preserve DataBuffer(EndIndex)
          FieldBuffer.CopyTo(DataBuffer, StartIndex)
        End If
      Catch ex As Autodesk.AutoCAD.Runtime.Exception
      End Try
    Next

    ' A buffer with no 1004 entries leaves DataBuffer Nothing, and an empty string is returned.
    If IsNothing(DataBuffer) = False Then
      mystring = ByteArrayToStr(DataBuffer)
    End If

    Return mystring

  End Function

  Private Function ByteArrayToStr(ByVal dBytes() As Byte) As String
    Dim strText As String

    Dim UTF8 As New System.Text.UTF8Encoding()
    strText = UTF8.GetString(dBytes)

    Return (strText)
  End Function
  ''' <summary>
  ''' Parses MainStr, turns SubStr into a fragment (it may hold several sibling elements), and
  ''' appends them under the first child of the root named AppendNode. It returns the re-serialized
  ''' XML, the same XML if no section matches, or an empty string if MainStr does not parse.
  ''' </summary>
  Private Function AppendProperty(MainStr As String, SubStr As String, AppendNode As String) As String
    Dim xDoc As New Xml.XmlDocument
    Dim XmlProperty As String
    Dim xParseDoc As New Xml.XmlDocument
    Try
      xDoc.LoadXml(MainStr)
    Catch ex As System.Exception
      Return String.Empty
    End Try
    Dim xFrag As Xml.XmlDocumentFragment = xDoc.CreateDocumentFragment()
    xFrag.InnerXml = SubStr
    Dim l As Integer = 0
    Dim oParentNode As Xml.XmlNode
    Try
      While l < xDoc.ChildNodes.Item(0).ChildNodes.Count
        If xDoc.ChildNodes.Item(0).ChildNodes.Item(l).Name = AppendNode Then
          oParentNode = xDoc.ChildNodes.Item(0).ChildNodes.Item(l)
          ' AppendChild moves each node out of the fragment, so walking from the last index down
          ' keeps the lower indices valid. It also means the nodes land in reverse order: four
          ' Property elements end up as the 4th, 3rd, 2nd, then 1st.
          Dim k = xFrag.ChildNodes.Count - 1
          While k >= 0
            oParentNode.AppendChild(xFrag.ChildNodes.Item(k))
            k -= 1
          End While
          Exit While
        End If
        l = l + 1
      End While
    Catch ex As System.Exception

    End Try
    XmlProperty = xDoc.InnerXml
    Return XmlProperty
  End Function

  ''' <summary>
  ''' Removes the first Property in the named section whose InternalName attribute equals NodeName
  ''' exactly, then returns the re-serialized XML; if no node matches, the XML is returned
  ''' re-serialized but unchanged, and if it fails to parse, the result is empty.
  ''' </summary>
  Private Function RemoveConnectionTypeNode(Str As String, ByVal SectionProperties As String, NodeName As String) As String

    Dim xDoc As New Xml.XmlDocument
    Dim xProperty As String
    Try
      xDoc.LoadXml(Str)
    Catch ex As System.Exception
      Return String.Empty
    End Try
    Dim k = 0
    While k < xDoc.ChildNodes.Item(0).ChildNodes.Count

      If xDoc.ChildNodes.Item(0).ChildNodes.Item(k).Name = SectionProperties Then
        Dim LinNode As Xml.XmlNode
        For Each LinNode In xDoc.ChildNodes.Item(0).ChildNodes.Item(k).ChildNodes
          If LinNode.Attributes.GetNamedItem("InternalName").InnerText = NodeName Then
            ' The return comes straight after RemoveChild because the For Each is enumerating the
            ' collection that was just changed.
            xDoc.ChildNodes.Item(0).ChildNodes.Item(k).RemoveChild(LinNode)
            xProperty = xDoc.InnerXml
            Return xProperty
          End If
        Next
      End If
      k += 1
    End While
    xProperty = xDoc.InnerXml
    Return xProperty
  End Function

  ''' <summary>
  ''' Works the same way as RemoveConnectionTypeNode: it removes the first Property in the
  ''' SectionProperties section whose InternalName equals NodeName, returns the new XML, and returns
  ''' an empty string when the input does not parse.
  ''' </summary>
  Private Function RemoveXMLNode(ByVal Str As String, ByVal SectionProperties As String, NodeName As String) As String
    Dim xDoc As New Xml.XmlDocument
    Dim xProperty As String
    Try
      xDoc.LoadXml(Str)
    Catch ex As System.Exception
      Return String.Empty
    End Try
    Dim k = 0
    While k < xDoc.ChildNodes.Item(0).ChildNodes.Count

      If xDoc.ChildNodes.Item(0).ChildNodes.Item(k).Name = SectionProperties Then
        Dim LinNode As Xml.XmlNode
        For Each LinNode In xDoc.ChildNodes.Item(0).ChildNodes.Item(k).ChildNodes
          If LinNode.Attributes.GetNamedItem("InternalName").InnerText = NodeName Then
            xDoc.ChildNodes.Item(0).ChildNodes.Item(k).RemoveChild(LinNode)
            xProperty = xDoc.InnerXml
            Return xProperty
          End If
        Next
      End If
      k += 1
    End While
    xProperty = xDoc.InnerXml
    Return xProperty
  End Function

  ''' <summary>
  ''' Upgrades one connection's stored XML only when InternalProperties has no Version value. Once
  ''' the new properties, which include Version, are written, later runs skip that entity. Entities
  ''' with no VESTHyDraw Xrecord are left alone.
  ''' </summary>
  Private Sub UpdateConnectionProperties(acTrans As Transaction, oEntity As Entity)

    Dim oConnectionProp As ConnectionProperties = New ConnectionProperties(acDoc)
    Dim xResBuff = GetXRecordData(acTrans, oEntity)
    If xResBuff Is Nothing Then Exit Sub
    Dim Str As String = GetStrFromBuffer(xResBuff)

    Dim ConnVersion As String = oConnectionProp.GetPropValue(acTrans, oEntity, "Version", "InternalProperties")
    If ConnVersion = "" Then ' this is to update old line before to current connections
      'When updating drawing with version code 2022.1 or less , we need to change the method
      Dim oLineType As String = oConnectionProp.GetPropValue(acTrans, oEntity, "LineType", "ModelData")
      Dim oConnectionID As String = oConnectionProp.GetPropValue(acTrans, oEntity, "ItemID", "InternalProperties")
      Dim oConnectionType As String = oConnectionProp.GetPropValue(acTrans, oEntity, "ConnectionType", "InternalProperties")
      Dim oConnApplication As String = oConnectionProp.GetPropValue(acTrans, oEntity, "Application", "InternalProperties")
      ' The connector type defaults to Pressure. Each configured connection type whose name
      ' matches the stored ConnectionType, ignoring case and surrounding spaces, overwrites it, so
      ' the last match wins.
      Dim ConnType As String = "Pressure"

      Dim oConfig As New ConnectionConfig
      For Each oConn In oConfig.ConnectionLines.ConnectionTypes
        If oConn.ConnectionTypeName.ToLowerInvariant().Trim = oConnectionType.ToLowerInvariant.Trim Then
          ConnType = oConn.ConnectionType
        End If
      Next
      Dim oConnection As HyDrawSystem.Connection
      oConnection = New HyDrawSystem.Connection
      oConnectionProp.ReadConnectionModelProperties(acTrans, oEntity, oConnection)

      ' When model or design data holds any value, the XML is rewritten directly here; otherwise
      ' the rewrite is left to ChangePhysicalConnectionPropertiesForUpdateDrawing with the values
      ' read above.
      If PropertiesValueExist(oConnection.ModelData) = True Or PropertiesValueExist(oConnection.DesignData) = True Then
        ' The old nodes are removed first so the appended ConnectionType does not sit beside a
        ' stale one. The old LineType moves from ModelData into the new ConnectionType, and the
        ' old ConnectionType moves into Connection.
        Str = RemoveXMLNode(Str, "InternalProperties", "ConnectionType")
        Str = RemoveXMLNode(Str, "ModelData", "LineType")
        'now adding Connection, Connection type and version
        Dim AppendStr As String = "<Property"
        AppendStr += " InternalName = " & Chr(34) & "ConnectionType" & Chr(34)
        AppendStr += " DisplayName = " & Chr(34) & oresManager.GetString("Connector") & Chr(34)
        If oLineType <> "" Then
          AppendStr += " Value = " & Chr(34) & System.Security.SecurityElement.Escape(oLineType) & Chr(34)
        Else
          AppendStr += " Value = " & Chr(34) & "" & Chr(34)
        End If
        AppendStr += " SortKey = " & Chr(34) & String.Empty & Chr(34)
        AppendStr += " DataType = " & Chr(34) & String.Empty & Chr(34)
        AppendStr += "></Property>"
        'adding Connection 
        AppendStr += "<Property"
        AppendStr += " InternalName = " & Chr(34) & "Connection" & Chr(34)
        AppendStr += " DisplayName = " & Chr(34) & oresManager.GetString("Connection") & Chr(34)
        ' Example: an old ConnectionType of "tank" is written as Connection "Reservoir", "Pilot"
        ' as "Control", and any other value, such as "Drain", is copied as it stands.
        If oConnectionType.ToUpperInvariant = "TANK" Then
          AppendStr += " Value = " & Chr(34) & "Reservoir" & Chr(34)
        ElseIf oConnectionType.ToUpperInvariant = "PILOT" Then
          AppendStr += " Value = " & Chr(34) & "Control" & Chr(34)
        Else
          AppendStr += " Value = " & Chr(34) & System.Security.SecurityElement.Escape(oConnectionType) & Chr(34)
        End If
        AppendStr += " SortKey = " & Chr(34) & String.Empty & Chr(34)
        AppendStr += " DataType = " & Chr(34) & String.Empty & Chr(34)
        AppendStr += "></Property>"
        'adding Connection Type
        AppendStr += "<Property"
        AppendStr += " InternalName = " & Chr(34) & "ConnectorType" & Chr(34)
        AppendStr += " DisplayName = " & Chr(34) & "Connector Type" & Chr(34)
        ' The connector type chosen from the configuration above is written here, so it is
        ' Pressure when no configured name matched.
        AppendStr += " Value = " & Chr(34) & ConnType & Chr(34)
        AppendStr += " SortKey = " & Chr(34) & String.Empty & Chr(34)
        AppendStr += " DataType = " & Chr(34) & String.Empty & Chr(34)
        AppendStr += "></Property>"
        'adding Version
        AppendStr += "<Property"
        AppendStr += " InternalName = " & Chr(34) & "Version" & Chr(34)
        AppendStr += " DisplayName = " & Chr(34) & "Version" & Chr(34)
        ' Writing a Version is what marks this connection as upgraded for the check at the top of
        ' this method.
        AppendStr += " Value = " & Chr(34) & "2021" & Chr(34)
        AppendStr += " SortKey = " & Chr(34) & String.Empty & Chr(34)
        AppendStr += " DataType = " & Chr(34) & String.Empty & Chr(34)
        AppendStr += "></Property>"

        ' AppendProperty's reverse appending puts these four in the order Version, ConnectorType,
        ' Connection, ConnectionType.
        Dim UcStr As String = AppendProperty(Str, AppendStr, "InternalProperties")
        Dim ubuf As ResultBuffer = GetBufferFromString(UcStr, "VESTHyDraw")
        AddXRecordData(acTrans, oEntity, ubuf)
      Else
        Dim oSett As Settings = New Settings
        oSett = CUtility.ReadData(acDoc)
        oConnectionProp.ChangePhysicalConnectionPropertiesForUpdateDrawing(acTrans, oEntity, oSett, oConnectionType, oLineType, oConnApplication, ConnType)

        oSett = Nothing
      End If
      oConnection = Nothing
    End If

    oConnectionProp = Nothing

  End Sub

  ''' <summary>
  ''' Returns True at the first property whose Value differs from Nothing, and False for an empty
  ''' collection or when no property has a value.
  ''' </summary>
  Public Function PropertiesValueExist(Props As HyDrawSystem.Properties) As Boolean
    Dim oProp As PropertySpec
    For Each oProp In CType(Props, System.Collections.CollectionBase)
      If oProp.Value <> Nothing Then Return True
    Next
    Return False
  End Function

  ''' <summary>
  ''' Builds an XData-style buffer: first an application-name entry, then the UTF-8 bytes of Str
  ''' split into type-1004 chunks of at most 127 bytes. Example: 300 bytes give a loop bound of
  ''' 299/127 ≈ 2.35, converted to 2, so three passes copy 127, 127 and the last 46 bytes.
  ''' </summary>
  Private Function GetBufferFromString(Str As String, AppName As String) As ResultBuffer
    Dim resBuf As New ResultBuffer
    resBuf.Add(New TypedValue(1001, AppName))
    Dim UTF8 As New System.Text.UTF8Encoding()
    Dim dBytes() As Byte
    Dim Counter As Integer = 127
    Dim FieldBuffer As Byte() = New Byte(126) {}
    Dim StartIndex As Integer = 0
    Dim EndIndex As Integer
    Dim DataBuffer As Byte()
    dBytes = UTF8.GetBytes(Str)
    ' The Double bound is rounded to Integer, which can add one pass beyond the chunks needed; in
    ' that pass StartIndex is already at or past the end, so nothing is added.
    For i As Integer = 0 To (dBytes.Length - 1) / 127
      ' A full chunk is copied only while more than 127 bytes remain; a remainder of 127 or fewer
      ' bytes goes to the else branch, sized exactly.
      If StartIndex < dBytes.Length - 127 Then
        Array.Copy(dBytes, StartIndex, FieldBuffer, 0, 127)
        resBuf.Add(New TypedValue(1004, FieldBuffer))
        StartIndex += 127
      Else
        If StartIndex < dBytes.Length Then
          Counter = dBytes.Length - StartIndex
          ReDim FieldBuffer(Counter - 1)
          Array.Copy(dBytes, StartIndex, FieldBuffer, 0, Counter)
          resBuf.Add(New TypedValue(1004, FieldBuffer))
          StartIndex += 127
        End If
      End If
    Next
    Return resBuf
  End Function

  ''' <summary>
  ''' Stores BufferIn as the VESTHyDraw Xrecord in the entity's extension dictionary, creating the
  ''' dictionary or the Xrecord when missing. The entity must be open in acTrans, and any failure is
  ''' swallowed, so the entity keeps its old data and the caller is not told.
  ''' </summary>
  Private Sub AddXRecordData(acTrans As Transaction, acEntity As Entity, BufferIn As ResultBuffer)
    Try
      If acEntity.ExtensionDictionary.IsNull Then
        acEntity.UpgradeOpen()
        acEntity.CreateExtensionDictionary()
        acEntity.DowngradeOpen()
      End If
      Dim oDict As DBDictionary = acTrans.GetObject(acEntity.ExtensionDictionary, OpenMode.ForRead)
      Dim oXRec As Xrecord
      Try
        ' GetAt throws when the key is absent, and the catch below then creates the Xrecord
        ' instead.
        Dim XrecID As ObjectId = oDict.GetAt("VESTHyDraw")
        oXRec = acTrans.GetObject(XrecID, OpenMode.ForRead)
        oXRec.UpgradeOpen()
        oXRec.Data = BufferIn
        oXRec.DowngradeOpen()
      Catch ex As System.Exception
        oXRec = New Xrecord
        oXRec.Data = BufferIn
        oDict.UpgradeOpen()
        oDict.SetAt("VESTHyDraw", oXRec)
        oDict.DowngradeOpen()
        ' The new Xrecord is registered with the transaction so it is committed or aborted along
        ' with the caller's other edits.
        acTrans.AddNewlyCreatedDBObject(oXRec, True)
      End Try
    Catch ex As System.Exception
    End Try
  End Sub

End Class
