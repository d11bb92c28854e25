Option Strict Off
Imports VB = Microsoft.VisualBasic
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawProps = HyDrawCAD_PropertyManager
Imports HyDrawSys = HyDrawSystem
Imports HyDrawCAD_InsertSymbol
Imports HyDrawCAD_Connections

Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

    Private Sub oHydrwSystem_ObjectItemIDChanged(ByVal sender As Object, ByVal e As HyDrawSys.ObjectPropertyChangedEventArgs) Handles oHydrwSystem.ObjectItemIDChanged
        ' The active command name is upper-cased before comparing, so the match ignores case.
        ' While either command runs, the handler leaves the drawing untouched.
        If oDocument.CommandInProgress.ToUpper.Equals("ASSIGNITEMID") Then Exit Sub
        If oDocument.CommandInProgress.ToUpper.Equals("ASSIGNHOSEID") Then Exit Sub
        ' The event comes from the panel's UI rather than a command, so the document must be
        ' locked before the database is written. The Using block releases the lock on every exit
        ' path.
        Using oDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, _
                                     "EditProperty", "EditProperty", False)
            ' A new SymbolProperty is built for each ID change and given the shared command flag,
            ' which is cleared further down.
            oSymbolProperty = New SymbolProperty(oDocument)
            oSymbolProperty.CommandInProgress = PropertyManager.CommandInProgress

            Dim strHandle As String = e.ObjectChanged.Symbol.ShapeID
            Dim oObjectEntity As Entity = GetEntityFromHandle(strHandle)
            DrgSetting = HyDrawCAD2022_Utility.CUtility.ReadData(oDocument)

            ' Although it is named Old, this is the changed property's current Value. It is the ID
            ' that is written to the entity and saved as last used below.
            Dim OldItemValue As String = e.PropertyChanged.Value
            Dim NewItemValue As New Object
            ' NewItemValue ends up as the edited model object itself, not a string, and is passed
            ' on as such to the accessory update.
            NewItemValue = e.ObjectChanged
            ' Block references are symbols. Polylines are either envelopes or connections and take
            ' the other branch.
            If TypeOf oObjectEntity Is BlockReference Then
                Dim AssyID As String = oSymbolProperty.GetAssemblyID(oObjectEntity.ObjectId)
                ' A non-blank assembly ID is used for the drawn ID only when the settings also
                ' display assembly IDs. Otherwise the typed ID is written directly.
                If AssyID.Trim <> "" And DrgSetting.DisplayAssemblyID = True Then
                    UpdateDrawingItemIDAsperAssemblyID(oObjectEntity, AssyID, AssyID, OldItemValue)
                    UpdateAccessoryIDOnItemIDUpdate(oObjectEntity, NewItemValue, e.OldValue, OldItemValue)
                Else
                    oSymbolProperty.UpadateItemID(oObjectEntity, OldItemValue)
                    UpdateAccessoryIDOnItemIDUpdate(oObjectEntity, NewItemValue, e.OldValue, OldItemValue)
                End If
                ' Port symbols and blank IDs are never recorded as the last used ID.
                If oSymbolProperty.IsPortSymbol(oObjectEntity) = False And Not OldItemValue.Trim = String.Empty Then
                    'Store item ID as last used
                    If AssyID.Trim <> "" And DrgSetting.DisplayAssemblyID = True Then
                        HyDrawCAD2022_Utility.CUtility.SaveLastItemIDUsed(OldItemValue, oDocument)
                    Else
                        HyDrawCAD2022_Utility.CUtility.SaveLastItemIDUsed(oObjectEntity.Id, OldItemValue, oDocument)
                    End If
                    ' Settings are read again after the save rather than reusing the copy read
                    ' earlier, so NamingStyle comes from the current stored state.
                    DrgSetting = HyDrawCAD2022_Utility.CUtility.ReadData(oDocument)
                    If DrgSetting.NamingStyle = HyDrawCAD2022_Utility.Settings.EnumNamingStyle.ISONaming Then
                        Dim preFix As String = String.Empty
                        ' The prefix is everything before the last dot. For example, "P1.12" gives
                        ' "P1" and "A.B.3" gives "A.B". An ID with no dot, or whose only dot is at
                        ' index 0 such as ".5", saves an empty prefix.
                        Dim GetLastIndex As Int32 = OldItemValue.LastIndexOf(".")
                        If GetLastIndex > 0 Then
                            preFix = OldItemValue.Substring(0, GetLastIndex)


                        End If
                        HyDrawCAD2022_Utility.CUtility.SaveISOPrefix(preFix, oDocument)
                    End If
                End If
                ' In reference-edit mode, the balloon type comes from the child data found through
                ' the parent's origin. Otherwise the default DrawBalloon overload picks it.
                If oSymbolProperty.IsRefEditMode(oDocument) = True Then
                    Dim ochildData As Entity = oSymbolProperty.ReadChildDataUsingParentOrigin(oObjectEntity, oDocument)
                    Dim oBalloonType As HyDrawCAD2022_Utility.Settings.EnumBalloonType = oSymbolProperty.GetBalloonType(ochildData.Id, False, False)
                    oSymbolProperty.DrawBalloon(oObjectEntity.Id, oBalloonType, False)
                Else
                    oSymbolProperty.DrawBalloon(oObjectEntity.Id, False)
                End If
                ' For a valid subsystem, child assembly IDs are updated first. The block is then
                ' flagged as graphically modified so it redraws, with the open mode raised only if
                ' needed and lowered again. Any failure in that step is ignored.
                If oSymbolProperty.IsValidSubSystem(oObjectEntity) Then
                    oSymbolProperty.UpadateSubSystemChildAssemblyID(oObjectEntity.Id)
                    Try
                        If oObjectEntity.IsWriteEnabled = False Then
                            oObjectEntity.UpgradeOpen()
                        End If
                        oObjectEntity.RecordGraphicsModified(True)
                        oObjectEntity.DowngradeOpen()
                    Catch
                    End Try
                End If
            ElseIf TypeOf oObjectEntity Is Polyline Then
                ' For polylines, the changed property is forced visible before the display text is
                ' updated.
                e.PropertyChanged.Visible = True
                If oSymbolProperty.IsEnvelope(oObjectEntity) = True Then
                    ' In reference-edit mode, every envelope update targets the child data entity
                    ' instead of the polyline, and it uses the New variant of the display-text
                    ' update.
                    If oSymbolProperty.IsRefEditMode(oDocument) = True Then
                        Dim ochildData As Entity = oSymbolProperty.ReadChildDataUsingParentOrigin(oObjectEntity, oDocument)
                        oSymbolProperty.UpdateEnvelopeDisplayTextNew(ochildData.ObjectId, e.PropertyChanged.InternalName, _
                                                            e.PropertyChanged.Value)
                        ' Display text is shown only for a non-empty value. An empty value leaves
                        ' the current visibility as it is, unlike the connection branch below,
                        ' which hides it.
                        If e.PropertyChanged.Value <> String.Empty Then
                            oSymbolProperty.ShowHideEnvelopeDisplayText(ochildData, e.PropertyChanged, True) 'updateDisplay immediately
                        End If

                        oSymbolProperty.UpadateInternalPropertyValue(ochildData, e.PropertyChanged)

                        UpdateAccessoryIDOnItemIDUpdate(ochildData, NewItemValue, e.OldValue, OldItemValue)
                    Else
                        oSymbolProperty.UpdateEnvelopeDisplayText(oObjectEntity.ObjectId, e.PropertyChanged.InternalName, e.PropertyChanged.Value)
                        If e.PropertyChanged.Value <> String.Empty Then
                            oSymbolProperty.ShowHideEnvelopeDisplayText(oObjectEntity, e.PropertyChanged, True) 'updateDisplay immediately
                        End If

                        oSymbolProperty.UpadateInternalPropertyValue(oObjectEntity, e.PropertyChanged)

                        UpdateAccessoryIDOnItemIDUpdate(oObjectEntity, NewItemValue, e.OldValue, OldItemValue)
                    End If

                    ' Envelope IDs are saved as last used without the port and blank-value check
                    ' applied to block references.
                    HyDrawCAD2022_Utility.CUtility.SaveLastItemIDUsed(OldItemValue, oDocument)
                Else
                    oConnectionProperty.UpadateInternalPropertyValue(oObjectEntity, e.PropertyChanged)

                    ' Connections show their display text for a non-empty value and hide it when
                    ' the value is empty.
                    If e.PropertyChanged.Value <> String.Empty Then
                        oConnectionProperty.ShowHideDisplayText(oObjectEntity, e.PropertyChanged, True) 'updateDisplay immediately
                    Else
                        oConnectionProperty.ShowHideDisplayText(oObjectEntity, e.PropertyChanged, False)
                    End If
                End If
            End If
            PropertyManager.CommandInProgress = ""
            oDocument.Editor.UpdateScreen()
            HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(oObjectEntity.ObjectId)
            ' OldValue is moved up to the value just applied, so the next change on this property
            ' starts from it.
            e.OldValue = e.PropertyChanged.Value
            Try
                ' The grid is rebound to the edited object except for connections. Any error from
                ' the rebind is ignored.
                If Not TypeOf (e.ObjectChanged) Is HyDrawSys.Connection Then
                    Me.HyDrawPropertyGrid.SelectedObject = e.ObjectChanged
                End If
            Catch
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Pumps pending Windows messages three times in a row.
    ''' </summary>
    Private Sub CallDoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Joins the payloads of every TypeCode 1004 entry into one byte array, in buffer order, and
    ''' converts it with ByteArrayToStr. For chunks of 127 and 50 bytes, the first is copied at
    ''' offset 0 into a 127-byte array. The second sets ByteCount to 127 and PointerEnd to 176,
    ''' grows the array to 177 bytes and copies at 127. A null buffer, or one without such entries,
    ''' returns an empty string. An entry that fails to cast is skipped silently.
    ''' </summary>
    Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String
        Dim oBytes() As Byte
        Dim oBigBuffer As Byte()
        'ByteCount is the offset in the big buffer where the next block is copied.
        Dim ByteCount As Int32
        Dim PointerEnd As Int32
        '1 based n instead of 0 based (So just to see which byte block should be copied to the array first.)
        Dim n As Int32 = 1
        If myResBuffer Is Nothing Then
            Return ""
        End If
        Dim sValue As String = String.Empty
        Dim itor As ResultBufferEnumerator = myResBuffer.GetEnumerator()

        While itor.MoveNext()
            Dim item As TypedValue = itor.Current
            Try
                If item.TypeCode = 1004 Then
                    'Recast the Value as a byte array.
                    oBytes = CType(item.Value, Byte())
                    If n = 1 Then
                        ByteCount = 0
                        'Only want to increment n once to avoid skipping indexes.
                        n = 2
                    Else
                        ByteCount = oBigBuffer.Length
                        n = n + 1
                    End If
                    PointerEnd = ByteCount + oBytes.Length - 1
                    ReDim Preserve oBigBuffer(PointerEnd)
                    oBytes.CopyTo(oBigBuffer, ByteCount)
                End If
            Catch ex As System.Exception
            End Try
        End While
        If Not IsNothing(oBigBuffer) Then sValue = ByteArrayToStr(oBigBuffer)
        Return sValue
    End Function
    Private Sub oHydrwSystem_ObjectModelDataValeChanged(ByVal sender As Object, ByVal e As HyDrawSys.ObjectPropertyChangedEventArgs) Handles oHydrwSystem.ObjectModelDataValeChanged
        ' When the accessories form exists but carries no Tag, the change is not applied to the
        ' drawing.
        If Not oacc Is Nothing Then
            If oacc.Tag Is Nothing Then Exit Sub
        End If
        ' Model data changes raised while these purge commands run are ignored.
        If oDocument.CommandInProgress.ToUpper.Equals("PURGEPROPS") Then Exit Sub
        If oDocument.CommandInProgress.ToUpper.Equals("PURGEPRICE") Then Exit Sub
        Using oDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, "EditProperty", _
                                     "EditProperty", False)

            DrgSetting = HyDrawCAD2022_Utility.CUtility.ReadData(oDocument)
            Dim dTextSize As Double = DrgSetting.DisplayTextSize
            ' The text offset is 5 in drawing units, or 5/25.4 (about 0.197) when the drawing is
            ' metric.
            Dim dOffset As Double = 5
            If DrgSetting.DrawingUnit = HyDrawCAD2022_Utility.Settings.EnumUnitType.Metric Then dOffset = 5 / 25.4
            Dim strtext As String = String.Empty

            Dim strHandle As String = e.ObjectChanged.Symbol.ShapeID
            Try
                Dim oObjectEntity As Entity = GetEntityFromHandle(strHandle)
                ' The value is stored on the entity first, so the display-text refresh below reads
                ' the updated data.
                oSymbolProperty.UpadateModelPropertyValue(oObjectEntity, e.PropertyChanged)
                Dim oChildEntity As Entity
                ' oChildEntity is set only in reference-edit mode. Outside it, it stays Nothing,
                ' and the envelope branch then targets the entity itself.
                If oSymbolProperty.IsRefEditMode(oDocument) = True Then
                    oChildEntity = oSymbolProperty.ReadChildDataUsingParentOrigin(oObjectEntity, oDocument)
                End If
                If oSymbolProperty.IsHyDrawConnector(oObjectEntity) Then
                    If Not oChildEntity Is Nothing Then
                        oConnectionProperty.UpdateDisplayPropertyValue(CType(e.ObjectChanged, HyDrawSystem.Connection), oObjectEntity.ObjectId, e.PropertyChanged)
                    Else
                        oConnectionProperty.UpdateDisplayPropertyValue(CType(e.ObjectChanged, HyDrawSystem.Connection), oObjectEntity.ObjectId, e.PropertyChanged)
                    End If
                ElseIf oSymbolProperty.IsEnvelope(oObjectEntity) Then
                    If Not oChildEntity Is Nothing Then
                        oSymbolProperty.UpdateEnvelopeDisplayPropertyValue(e.ObjectChanged, oChildEntity.ObjectId, e.PropertyChanged)
                    Else
                        oSymbolProperty.UpdateEnvelopeDisplayPropertyValue(e.ObjectChanged, oObjectEntity.ObjectId, e.PropertyChanged)
                    End If
                ElseIf oSymbolProperty.DisplayTextExist(oObjectEntity.Id, e.PropertyChanged.InternalName) = True Then
                    oSymbolProperty.UpdateAllDisplayPropertyValue(e.ObjectChanged, oObjectEntity.ObjectId)
                Else
                    Dim lApplicationTypeID As Int32
                    Dim ocompType As String = oSymbolProperty.GetComponentType(oObjectEntity)
                    lApplicationTypeID = oSymbolProperty.GetApplicationTypeID(oObjectEntity)
                    ' Visibility comes from the grid's selected object when it is a Component or
                    ' a Port, otherwise from the changed object itself.
                    Dim isVisible As Boolean = False
                    If TypeOf HyDrawPropertyGrid.SelectedObject Is HyDrawSystem.Component Then
                        Dim oComp As HyDrawSystem.Component = HyDrawPropertyGrid.SelectedObject
                        isVisible = oComp.Symbol.DisplayProperties.PropertyVisible(e.PropertyChanged.InternalName)
                    ElseIf TypeOf HyDrawPropertyGrid.SelectedObject Is HyDrawSystem.Port Then
                        Dim oComp As HyDrawSystem.Port = HyDrawPropertyGrid.SelectedObject
                        isVisible = oComp.Symbol.DisplayProperties.PropertyVisible(e.PropertyChanged.InternalName)
                    Else
                        isVisible = e.ObjectChanged.Symbol.DisplayProperties.PropertyVisible(e.PropertyChanged.InternalName)
                    End If
                    ' New display text is created with the size and offset computed above and an
                    ' empty text string.
                    oSymbolProperty.AddDisplayProperties(oObjectEntity.Id, e.PropertyChanged.InternalName, lApplicationTypeID, ocompType, dTextSize, dOffset, isVisible, strtext, False, False, False)
                    oSymbolProperty.UpdateAllDisplayPropertyValue(e.ObjectChanged, oObjectEntity.ObjectId)
                End If
                oDocument.Editor.UpdateScreen()
                HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(oObjectEntity.ObjectId)
            Catch ex As System.Exception

            End Try
        End Using
    End Sub
    Private Sub oHydrwSystem_SystemAccesryItemIDChanged(ByVal sender As Object, ByVal e As HyDrawSys.AccesryPropertyChangedEventArgs) Handles oHydrwSystem.SystemAccesryItemIDChanged
        Using oDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
            ' Item ID and model data edits on a system accessory both go through the same save,
            ' keyed by the accessory's NameID.
            oSymbolProperty.SaveSystemAccessory(e.AccessryChanged.NameID, e.PropertyChanged)
        End Using
    End Sub
    Private Sub oHydrwSystem_SystemAccesryModelDataChanged(ByVal sender As Object, ByVal e As HyDrawSys.AccesryPropertyChangedEventArgs) Handles oHydrwSystem.SystemAccesryModelDataChanged
        Using oDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
            oSymbolProperty.SaveSystemAccessory(e.AccessryChanged.NameID, e.PropertyChanged)
        End Using
    End Sub
    Private Sub oHydrwSystem_ObjectPhysicalConnectionChanged(ByVal sender As Object, ByVal e As HyDrawSys.ObjectPropertyChangedEventArgs) Handles oHydrwSystem.ObjectPhysicalConnectionChanged
        ' SymbolType's Value is passed on below, so an object without a symbol type is left
        ' untouched.
        If e.ObjectChanged.Symbol.SymbolType Is Nothing Then Exit Sub
        Using oDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, "EditProperty",
                                     "EditProperty", False)
            Dim ocObjectId As ObjectId = GetObjectIDFromHandle(e.ObjectChanged.Symbol.ShapeID)
            Dim oTransaction As Transaction = oTransactionManager.StartOpenCloseTransaction()
            Try
                Dim oobjectEntity As Entity = oTransaction.GetObject(ocObjectId, OpenMode.ForRead)
                ' The port name is read from the "Application" value in the "InternalProperties"
                ' data and passed on to the physical connection change.
                Dim portName As String = oConnectionProperty.GetPropValue(oTransaction, oobjectEntity, "Application", "InternalProperties")
                ' DrgSetting here is the value last read by one of the handlers above. This method
                ' does not read the settings again.
                oConnectionProperty.ChangePhysicalConnectionProperties(oTransaction, oobjectEntity, DrgSetting, e.ObjectChanged.Symbol.SymbolType.Value, e.ObjectChanged.Symbol.PhysicalConnection.Value, portName)
                HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(oobjectEntity.ObjectId)
                HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateConnectorChange(oobjectEntity.Handle.Value.ToString)
                ' The item is fetched again by handle value so the grid shows the model object
                ' after the connector change.
                Dim Obj = oHydrwSystem.GetItembyID(oobjectEntity.Handle.Value)
                ' The two physical connection names are localized strings from resManager. Either
                ' one hides the model fetch button, and any other value shows it.
                If e.ObjectChanged.Symbol.PhysicalConnection.Value = resManager.GetString("DrillHole") Or _
                    e.ObjectChanged.Symbol.PhysicalConnection.Value = resManager.GetString("Wire") Then
                    HyDrawPropertyGrid.ModelFetchButtonVisible = False
                Else
                    HyDrawPropertyGrid.ModelFetchButtonVisible = True
                End If
                HyDrawPropertyGrid.SelectedObject = Obj
                ' Commit comes only after the grid update. Any exception in between aborts every
                ' change made in the transaction.
                oTransaction.Commit()
            Catch ex As System.Exception
                oTransaction.Abort()
            Finally
                oTransaction.Dispose()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Applies a symbol type change to the connection, refreshes the active system, then rebinds
    ''' the grid to the item fetched again by handle. Any exception aborts the transaction.
    ''' </summary>
    Private Sub oHydrwSystem_ObjectSymbolTypeChanged(ByVal sender As Object, ByVal e As HyDrawSys.ObjectPropertyChangedEventArgs) Handles oHydrwSystem.ObjectSymbolTypeChanged
        Using oDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, "EditProperty",
                                             "EditProperty", False)
            Dim oTransaction As Transaction = oTransactionManager.StartOpenCloseTransaction()
            Dim objectID As ObjectId
            objectID = GetObjectIDFromHandle(e.ObjectChanged.Symbol.ShapeID)
            Try
                Dim oobjectEntity As Entity = oTransaction.GetObject(objectID, OpenMode.ForRead)
                oConnectionProperty.ChangeConnectionType(objectID, e.PropertyChanged)
                HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(oobjectEntity.ObjectId)
                Dim Obj = oHydrwSystem.GetItembyID(oobjectEntity.Handle.Value)
                HyDrawPropertyGrid.SelectedObject = Obj
                oTransaction.Commit()
            Catch ex As System.Exception
                oTransaction.Abort()
            Finally
                oTransaction.Dispose()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Writes strng into the first attribute tagged ITEM# (compared case-insensitively) on a block
    ''' reference. Envelope polylines are handed to ChangeEnvelopeItemID, and other entity types are
    ''' left as they are. The lock and transaction are released in Finally whether the commit
    ''' succeeds or aborts.
    ''' </summary>
    Private Sub ChangeItemIdDispType(ByVal symbolObjID As ObjectId, ByVal strng As String)

        Dim mDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = oDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
        Dim oTransaction As Transaction = oDocument.Database.TransactionManager.StartTransaction()
        Try
            Dim Selentity As Entity = oTransaction.GetObject(symbolObjID, OpenMode.ForRead)
            If TypeOf Selentity Is BlockReference Then
                Dim SelBlkRef As BlockReference = oTransaction.GetObject(symbolObjID, OpenMode.ForRead)
                Dim attColl As AttributeCollection = SelBlkRef.AttributeCollection
                If attColl.Count > 0 Then
                    For Each attRef As Object In attColl
                        Dim attId As ObjectId
                        If attRef Is Nothing Then
                            attId = New ObjectId
                        Else
                            attId = DirectCast(attRef, ObjectId)
                        End If
                        Dim AttRefr As AttributeReference = DirectCast(oTransaction.GetObject(attId, OpenMode.ForWrite), AttributeReference)
                        If AttRefr.Tag.ToUpperInvariant = "ITEM#" Then
                            AttRefr.TextString = strng
                            AttRefr.Dispose()
                            Exit For
                        End If
                    Next
                End If
            ElseIf TypeOf Selentity Is Polyline Then
                If oSymbolProperty.IsEnvelope(Selentity) Then
                    oSymbolProperty.ChangeEnvelopeItemID(symbolObjID, strng)
                End If
            End If
            oTransaction.Commit()

        Catch ex As System.Exception
            oTransaction.Abort()
        Finally
            mDocLock.Dispose()
            oTransaction.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Mapping a balloon type name to its enum value is left entirely to the shared utility.
    ''' </summary>
    Private Function GetBalloonTypeIndex(ByVal BalloonTypeString As String) As HyDrawCAD2022_Utility.Settings.EnumBalloonType
        Return HyDrawCAD2022_Utility.CUtility.GetBalloonTypeIndex(BalloonTypeString)
    End Function
End Class
