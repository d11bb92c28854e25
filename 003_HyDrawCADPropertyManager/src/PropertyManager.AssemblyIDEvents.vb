Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Data.SqlClient
Imports System.Deployment.Application
Imports Autodesk.AutoCAD.Runtime
Imports System.ComponentModel
Imports HyDrawSystem
Imports HyDrawCAD_InsertSymbol
Imports HyDrawCAD_OldSymbol
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD2022_Utility
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_DataInterface
Imports HyDraw2022UnitConverter.UnitConverter
Imports System.Windows.Forms
Imports System.Deployment.Internal

Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Runs when an accessory's item ID changes. It refreshes that accessory's label and balloon on
    ''' the owning symbol, stores the new ID, and records it as the last used ID. Envelopes and
    ''' plain symbols use separate label and balloon calls.
    ''' </summary>
    Private Sub oHydrwSystem_ObjectAccesryItemIDChanged(sender As Object, e As HyDrawSystem.ObjectAccesryChangedEventArgs) Handles oHydrwSystem.ObjectAccesryItemIDChanged
        If oacc IsNot Nothing Then
            If oacc.Tag Is Nothing Then
                Exit Sub
            End If
        End If

        ' Upper-casing makes the check case-insensitive; events raised while either of these
        ' commands runs are ignored.
        If oDocument.CommandInProgress.ToUpper.Equals("ASSIGNITEMID") Then
            Exit Sub
        End If
        If oDocument.CommandInProgress.ToUpper.Equals("ASSIGNHOSEID") Then
            Exit Sub
        End If

        ' The lock is required because the event can arrive outside a command context, where
        ' AutoCAD refuses writes to an unlocked document. Disposing the lock at End Using releases
        ' it.
        Using oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
            ' Reloaded here so label size, balloon type and assembly-ID display follow the current
            ' drawing settings.
            DrgSetting = CUtility.ReadData(oDocument)
            oSymbolProperty.CommandInProgress = CommandInProgress
            Dim symHandle As String = e.ObjectChanged.Symbol.ShapeID
            Dim oEntity As Entity = GetEntityFromHandle(symHandle)
            ' The balloon keys below are built as "AccessoryID" & index, and that prefix is 11
            ' characters, so this recovers the index: "AccessoryID3" gives 3. A NameID with
            ' nothing numeric after the eleventh character makes CInt or Substring throw.
            Dim index As Integer = CInt(e.AccessryChanged.NameID.Substring(11))
            Dim PropVisible As Boolean = e.ObjectChanged.Symbol.DisplayProperties.PropertyVisible("AccessoryID")
            Dim FontSize As String = DrgSetting.ItemIDTextSize
            Dim BalloonType As Settings.EnumBalloonType = DrgSetting.AccessoryBalloonType
            Dim oParent As Entity = Nothing
            ' oParent is only assigned in reference-edit mode. Every later use of oParent sits
            ' behind the same IsRefEditMode test, so it is never read while Nothing.
            If oSymbolProperty.IsRefEditMode(oDocument) Then
                oParent = oSymbolProperty.ReadChildDataUsingParentOrigin(oEntity, oDocument)
            End If

            ' AssemblyID stays empty unless the settings ask for it, which turns off every
            ' prefixing branch below. With the Hyphen setting, assembly "A1" and item "5" display
            ' as "A1-5"; otherwise they display as "A1.5".
            Dim AssemblyID As String = ""
            Dim Separator As String = "."
            If CBool(DrgSetting.DisplayAssemblyID) Then
                AssemblyID = oSymbolProperty.GetAssemblyID(oEntity)
                If DrgSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Hyphen Then
                    Separator = "-"
                End If
            End If

            If oSymbolProperty.IsEnvelope(oEntity) Then
                If PropVisible Then 'Item ID Visible
                    ' An existing label is shown and rewritten in place; otherwise a new one is
                    ' added at this accessory's index. In reference-edit mode both go to the
                    ' parent entity instead of the symbol.
                    If oSymbolProperty.EnvelopeDisplayTextExist(oEntity.Id, e.AccessryChanged.NameID) Then
                        oSymbolProperty.ShowHideEnvelopeDisplayText(oEntity.Id, e.AccessryChanged.NameID, True)
                        If oSymbolProperty.IsRefEditMode(oDocument) Then
                            ' An existing label gets the assembly prefix only when both the
                            ' assembly ID and the new value are non-empty, so clearing the ID
                            ' leaves "" rather than "A1.".
                            If AssemblyID <> "" And e.PropertyChanged.Value <> "" Then
                                oSymbolProperty.UpdateEnvelopeDisplayTextNew(oParent.Id, e.AccessryChanged.NameID, AssemblyID & Separator & e.PropertyChanged.Value)
                            Else
                                oSymbolProperty.UpdateEnvelopeDisplayTextNew(oParent.Id, e.AccessryChanged.NameID, e.PropertyChanged.Value)
                            End If
                        Else
                            If AssemblyID <> "" And e.PropertyChanged.Value <> "" Then
                                oSymbolProperty.UpdateEnvelopeDisplayText(oEntity.Id, e.AccessryChanged.NameID, AssemblyID & Separator & e.PropertyChanged.Value)
                            Else
                                oSymbolProperty.UpdateEnvelopeDisplayText(oEntity.Id, e.AccessryChanged.NameID, e.PropertyChanged.Value)
                            End If
                        End If
                    Else
                        If oSymbolProperty.IsRefEditMode(oDocument) Then
                            If AssemblyID <> "" Then
                                oSymbolProperty.AddEnvelopeAcessoryItemID(oParent.Id, index, AssemblyID & Separator & e.PropertyChanged.Value, FontSize, True)
                            Else
                                oSymbolProperty.AddEnvelopeAcessoryItemID(oParent.Id, index, e.PropertyChanged.Value, FontSize, True)
                            End If
                        Else
                            If AssemblyID <> "" Then
                                oSymbolProperty.AddEnvelopeAcessoryItemID(oEntity.Id, index, AssemblyID & Separator & e.PropertyChanged.Value, FontSize, True)
                            Else
                                oSymbolProperty.AddEnvelopeAcessoryItemID(oEntity.Id, index, e.PropertyChanged.Value, FontSize, True)
                            End If
                        End If

                    End If
                    ' If the balloon drawing throws, the transaction is aborted and the exception
                    ' is swallowed. Only the balloon is rolled back; the label changes above and
                    ' the save below still happen.
                    Using oTrans As Transaction = oDocument.Database.TransactionManager.StartTransaction
                        Try
                            If oSymbolProperty.IsRefEditMode(oDocument) Then
                                oSymbolProperty.DrawEnvelopeAccssryBalloon(oTrans, oParent, "AccessoryID" & index, BalloonType)
                            Else
                                oSymbolProperty.DrawEnvelopeAccssryBalloon(oTrans, oEntity, "AccessoryID" & index, BalloonType)
                            End If
                            oTrans.Commit()
                        Catch ex As Exception
                            oTrans.Abort()
                        End Try
                    End Using
                Else
                    ' When the item-ID property is hidden, the label is hidden but kept, and only
                    ' the balloon is deleted.
                    If oSymbolProperty.IsRefEditMode(oDocument) Then
                        oSymbolProperty.ShowHideEnvelopeDisplayText(oParent.Id, e.AccessryChanged.NameID, False)
                        oSymbolProperty.DeleteAccssryBalloon(oParent.Id, e.AccessryChanged.NameID)
                    Else
                        oSymbolProperty.ShowHideEnvelopeDisplayText(oEntity.Id, e.AccessryChanged.NameID, False)
                        oSymbolProperty.DeleteAccssryBalloon(oEntity.Id, e.AccessryChanged.NameID)
                    End If
                End If
                ' The new ID is stored even when the label is hidden, so showing it later uses the
                ' current value.
                If oSymbolProperty.IsRefEditMode(oDocument) Then
                    oSymbolProperty.SaveEnvelopeAccessoryItemID(oParent, e.AccessryChanged.NameID, e.PropertyChanged.Value)
                Else
                    oSymbolProperty.SaveEnvelopeAccessoryItemID(oEntity, e.AccessryChanged.NameID, e.PropertyChanged.Value)
                End If
            Else
                ' For plain symbols, the label is created or updated whether or not it is visible;
                ' visibility and the balloon are applied afterwards.
                If oSymbolProperty.DisplayTextExist(oEntity.Id, e.AccessryChanged.NameID) Then
                    If AssemblyID <> "" And e.PropertyChanged.Value <> "" Then
                        oSymbolProperty.UpdateAccessoryItemID(oEntity.Id, e.AccessryChanged.NameID, AssemblyID & Separator & e.PropertyChanged.Value)
                    Else
                        oSymbolProperty.UpdateAccessoryItemID(oEntity.Id, e.AccessryChanged.NameID, e.PropertyChanged.Value)
                    End If
                Else
                    If AssemblyID <> "" Then
                        oSymbolProperty.AddAccessoryItemIDText(oEntity.Id, index, AssemblyID & Separator & e.PropertyChanged.Value, FontSize, True)
                    Else
                        oSymbolProperty.AddAccessoryItemIDText(oEntity.Id, index, e.PropertyChanged.Value, FontSize, True)
                    End If
                End If
                If PropVisible Then 'Item ID Visible
                    oSymbolProperty.ShowHideDisplayText(oEntity.Id, e.AccessryChanged.NameID, True)
                    oSymbolProperty.DrawAccssryBalloon(oEntity.Id, False, "AccessoryID" & index, False)
                Else
                    oSymbolProperty.ShowHideDisplayText(oEntity.Id, e.AccessryChanged.NameID, False)
                    oSymbolProperty.DeleteAccssryBalloon(oEntity.Id, e.AccessryChanged.NameID)
                End If
                oSymbolProperty.SaveAccessoryItemID(oEntity, e.AccessryChanged.NameID, e.PropertyChanged.Value)

            End If
            ' The last used item ID is only recorded for non-port symbols with a non-blank ID, and
            ' only when accessory IDs are not derived from the component's ID.
            If oSymbolProperty.IsPortSymbol(oEntity) = False And e.AccessryChanged.ItemID.Value.Trim <> String.Empty Then
                If DrgSetting.DisplayAccessoryItemIDAsPerComponent = False Then
                    CUtility.SaveLastItemIDUsed(e.AccessryChanged.ItemID.Value, oDocument)
                End If
            End If

            ' The screen is redrawn and the active system object is refreshed from the entity, so
            ' the property view matches the drawing.
            oDocument.Editor.UpdateScreen()
            HyDrawObjectsManager.UpdateActiveHyDrawSystem(oEntity.ObjectId)
        End Using

    End Sub

    ''' <summary>
    ''' Stores an accessory's changed model data on the symbol, in envelope or plain storage as the
    ''' entity requires. It draws no labels or balloons.
    ''' </summary>
    Private Sub oHydrwSystem_ObjectAccesryModelDataChanged(sender As Object, e As HyDrawSystem.ObjectAccesryChangedEventArgs) Handles oHydrwSystem.ObjectAccesryModelDataChanged
        If oacc IsNot Nothing Then
            If oacc.Tag Is Nothing Then
                Exit Sub
            End If
        End If

        ' Accessory data changes raised while either purge command runs are ignored.
        If oDocument.CommandInProgress.ToUpper.Equals("PURGEPROPS") Then
            Exit Sub
        End If
        If oDocument.CommandInProgress.ToUpper.Equals("PURGEPRICE") Then
            Exit Sub
        End If
        Using oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
            Dim symHandle As String = e.ObjectChanged.Symbol.ShapeID
            Dim oEntity As Entity = GetEntityFromHandle(symHandle)
            If oSymbolProperty.IsEnvelope(oEntity) Then
                oSymbolProperty.SaveEnvelopeAccessoryProperty(oEntity, e.AccessryChanged.NameID, e.PropertyChanged)
            Else
                oSymbolProperty.SaveAccessoryProperty(oEntity, e.AccessryChanged.NameID, e.PropertyChanged)
            End If

            oDocument.Editor.UpdateScreen()
            HyDrawObjectsManager.UpdateActiveHyDrawSystem(oEntity.ObjectId)
        End Using
    End Sub

    ''' <summary>
    ''' Runs when a symbol's assembly ID changes. It stores the new ID, then re-prefixes the
    ''' symbol's item-ID label and its accessories' labels. Nothing happens when the stored value
    ''' already equals the new one.
    ''' </summary>
    Private Sub oHydrwSystem_ObjectAssemblyIDChanged(sender As Object, e As HyDrawSystem.ObjectPropertyChangedEventArgs) Handles oHydrwSystem.ObjectAssemblyIDChanged
        If oDocument.CommandInProgress.ToUpper.Equals("ASSIGNITEMID") Then
            Exit Sub
        End If
        If oDocument.CommandInProgress.ToUpper.Equals("ASSIGNHOSEID") Then
            Exit Sub
        End If
        Using oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
            Dim symHandle As String = e.ObjectChanged.Symbol.ShapeID
            Dim oEntity As Entity = GetEntityFromHandle(symHandle)
            ' Read from the entity before the update below, so it still holds the previous
            ' assembly ID needed to strip the old prefix.
            Dim OldValue As String = oSymbolProperty.GetAssemblyID(oEntity.ObjectId)
            If OldValue <> e.PropertyChanged.Value Then

                ' Captured before the update so the prefix rewrite starts from the item ID as it
                ' stood before this change.
                Dim OldItemID As String = e.ObjectChanged.Symbol.ItemID.value
                If oSymbolProperty.IsEnvelope(oEntity) Then
                    oSymbolProperty.UpadateEnvelopeAssemblyID(oEntity, e.PropertyChanged.Value, e.PropertyChanged)
                Else
                    oSymbolProperty.UpadateAssemblyID(oEntity, e.PropertyChanged.Value, e.PropertyChanged)
                End If
                UpdateDrawingItemIDAsperAssemblyID(oEntity, OldValue, e.PropertyChanged.Value, OldItemID)
                oDocument.Editor.UpdateScreen()
                HyDrawObjectsManager.UpdateActiveHyDrawSystem(oEntity.ObjectId)
            End If
            ' The entity is disposed whether or not the value changed.
            oEntity.Dispose()
        End Using
    End Sub
    ''' <summary>
    ''' Rewrites the displayed item ID to carry the new assembly prefix in place of the old one,
    ''' then updates accessory labels and redraws balloons. The rewrite only happens when
    ''' DisplayAssemblyID is on; balloons are always redrawn.
    ''' </summary>
    Private Sub UpdateDrawingItemIDAsperAssemblyID(ByVal oEntity As Entity, oldAsseyID As String, ByVal NewValue As String, Optional ByVal mvrItemID As String = "")
        Dim AssemblyIDSeparator As String
        Dim ItemIDSeparator As String
        Dim oSettings As Settings
        ' These defaults are swapped for the Hyphen setting. In the prefix checks below, the
        ' character actually joining assembly and item ID is the opposite of AssemblyIDSeparator:
        ' "-" for Hyphen, "." otherwise.
        AssemblyIDSeparator = "-"
        ItemIDSeparator = "."

        oSettings = CUtility.ReadData(oDocument)

        If oSettings.DisplayAssemblyID = True Then
            If oSettings.ItemIDSeparator = Settings.EnumItemIDSeparator.Hyphen Then
                AssemblyIDSeparator = "."
                ItemIDSeparator = "-"
            End If
            Dim str As String = String.Empty
            Dim ItemID As String = String.Empty
            ' The item ID passed by the caller is preferred; an empty or blank one falls back to
            ' the ID stored on the entity.
            If mvrItemID.Trim = "" Then
                ItemID = oSymbolProperty.GetItemID(oEntity.ObjectId)
            Else
                ItemID = mvrItemID
            End If
            If NewValue.Trim <> "" Then
                If AssemblyIDSeparator = "." Then
                    ' Example with the Hyphen setting, old "A1", new "B2": "A1-5" loses "A1-" and
                    ' becomes "B2-5". An ID without the old prefix, such as "5", just gains one
                    ' and becomes "B2-5".
                    If ItemID.StartsWith(oldAsseyID.ToString & "-") Then
                        Dim OldValue As String = ItemID.Replace(oldAsseyID & "-", "")
                        str = NewValue.Trim & "-" & OldValue
                    Else
                        str = NewValue.Trim & "-" & ItemID


                    End If
                Else
                    ' Same rewrite with ".": old "A1", new "B2" turns "A1.5" into "B2.5", and "5"
                    ' into "B2.5".
                    If ItemID.StartsWith(oldAsseyID.ToString & ".") Then
                        Dim OldValue As String = ItemID.Replace(oldAsseyID & ".", "")
                        str = NewValue.Trim & "." & OldValue
                    Else
                        str = NewValue.Trim & "." & ItemID
                    End If
                End If
                If oSettings.DisplayAssemblyID = True And str <> String.Empty Then
                    ChangeItemIdDispType(oEntity.ObjectId, str)
                End If
            Else
                ' A blank new assembly ID strips the old prefix and displays the bare item ID, so
                ' "A1.5" becomes "5". IDs lacking the prefix are shown unchanged.
                If AssemblyIDSeparator = "." Then
                    If ItemID.StartsWith(oldAsseyID.ToString & "-") Then
                        Dim OldValue As String = ItemID.Replace(oldAsseyID & "-", "")
                        str = OldValue
                    Else
                        str = ItemID
                    End If
                Else
                    If ItemID.StartsWith(oldAsseyID.ToString & ".") Then
                        Dim OldValue As String = ItemID.Replace(oldAsseyID & ".", "")
                        str = OldValue
                    Else
                        str = ItemID
                    End If
                End If

                ChangeItemIdDispType(oEntity.ObjectId, str)
            End If

            ' Accessory labels are only rebuilt when the assembly ID really changed.
            ' ItemIDSeparator is the character joined between the new assembly ID and each
            ' accessory ID.
            If NewValue <> oldAsseyID Then
                UpdateAccessoryItemIDAsperAssemblyID(oEntity, ItemIDSeparator, NewValue)
            End If
        End If
        oSymbolProperty.ReDrawSymbolsBalloons(oEntity.ObjectId, True, False)
        oSettings = Nothing
    End Sub

    ''' <summary>
    ''' Rebuilds every accessory label on the symbol from the new assembly ID. For example, new ID
    ''' "B2", separator "-" and accessory ID "3" give "B2-3"; an empty new ID shows "3".
    ''' </summary>
    Private Sub UpdateAccessoryItemIDAsperAssemblyID(ByVal oEntity As Entity, AssemblyIDSeparator As String, ByVal NewValue As String)

        Dim Accessries As Accessories = oSymbolProperty.ReadAccessory(oEntity)
        Dim oEntityid As ObjectId = oEntity.ObjectId
        Dim PropVisible As Boolean = False
        ' For envelopes, the visibility of the first accessory's property decides visibility for
        ' all of them.
        If oSymbolProperty.IsEnvelope(oEntity) Then
            PropVisible = oSymbolProperty.IsEnvelopePropertyVisible(oEntity, "AccessoryID0")
            ' Symbols excluded from the part list never show accessory labels or balloons,
            ' whatever the property says.
            If oSymbolProperty.IsIncludedinPartList(oEntity) = False Then
                PropVisible = False
            End If
            For i As Integer = 0 To Accessries.Count - 1
                If NewValue <> String.Empty Then
                    oSymbolProperty.UpdateEnvelopeDisplayText(oEntityid, Accessries.Item(i).NameID, NewValue & AssemblyIDSeparator & Accessries.Item(i).ItemID.Value)
                Else
                    oSymbolProperty.UpdateEnvelopeDisplayText(oEntityid, Accessries.Item(i).NameID, Accessries.Item(i).ItemID.Value)
                End If
                oSymbolProperty.ShowHideEnvelopeDisplayText(oEntityid, Accessries.Item(i).NameID, PropVisible)
                If PropVisible = True Then
                    oSymbolProperty.DrawEnvelopeAccssryBalloon(oEntityid, "AccessoryID" & i, oSymbolProperty.GetBalloonType(oEntityid, False, False))
                End If
            Next
        Else
            PropVisible = oSymbolProperty.IsAccessoryIDVisible(oEntityid)
            If oSymbolProperty.IsIncludedinPartList(oEntity) = False Then
                PropVisible = False
            End If
            For i As Integer = 0 To Accessries.Count - 1
                ' On plain symbols, an accessory with an empty item ID is not prefixed, so it
                ' never displays a bare "B2-".
                If NewValue <> String.Empty And Accessries.Item(i).ItemID.Value <> "" Then
                    oSymbolProperty.UpdateAccessoryItemID(oEntityid, Accessries.Item(i).NameID, NewValue & AssemblyIDSeparator & Accessries.Item(i).ItemID.Value)
                Else
                    oSymbolProperty.UpdateAccessoryItemID(oEntityid, Accessries.Item(i).NameID, Accessries.Item(i).ItemID.Value)
                End If
                oSymbolProperty.ShowHideDisplayText(oEntityid, Accessries.Item(i).NameID, PropVisible)
                If PropVisible = True Then
                    ' Accessories on a valid subsystem use the subsystem-specific balloon call;
                    ' all others use the regular one.
                    If oSymbolProperty.IsValidSubSystem(oEntity) Then
                        oSymbolProperty.DrawAccssryBalloonForSubsystemChild(oEntityid, "AccessoryID" & i)
                    Else
                        oSymbolProperty.DrawAccssryBalloon(oEntityid, True, "AccessoryID" & i, False)
                    End If
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' When accessory IDs follow the component's item ID, this swaps the component part of each
    ''' accessory ID from the old value to the new one. It then saves the accessories back to the
    ''' entity. oComp is late-bound, so its members are resolved at run time.
    ''' </summary>
    Private Sub UpdateAccessoryIDOnItemIDUpdate(ByVal oEntity As Entity, ByRef oComp As Object, ByVal OldValue As String,
                                                ByVal NewItemID As String)
        Try
            Dim oEntityid As ObjectId
            Dim PropVisible As Boolean
            Dim str As String
            Dim index As Integer
            ' With the component-based setting off, nothing is changed or saved.
            If DrgSetting.DisplayAccessoryItemIDAsPerComponent = True Then
                oEntityid = oEntity.ObjectId
                PropVisible = oSymbolProperty.IsAccessoryIDVisible(oEntityid)
                str = ""
                index = 0
                If oSymbolProperty.IsIncludedinPartList(oEntity) = False Then
                    PropVisible = False
                End If
                Dim dsetting As Settings = CUtility.ReadData(oDocument)
                Dim AssemblyIDSeparator As String = "."
                Dim ItemIDSeparator As String = "-"
                If dsetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Hyphen Then
                    AssemblyIDSeparator = "-"
                    ItemIDSeparator = "."
                End If
                ' Both IDs are passed through RemoveCountFromCompItemID before comparing. If they
                ' match afterwards, the accessories are left untouched.
                NewItemID = RemoveCountFromCompItemID(NewItemID, dsetting)
                OldValue = RemoveCountFromCompItemID(OldValue, dsetting)
                If NewItemID = OldValue Then
                    Exit Sub
                End If
                ' Example: old "10", new "12", accessory "10-1". The ID starts with "10", so its
                ' first two characters are removed, leaving "-1", and the result is "12-1". If the
                ' new ID is empty, the result starts with "-", which is removed, giving "1".
                For accIndex As Object = 0 To oComp.Accessories.Count - 1
                    str = oComp.Accessories.Item(accIndex).ItemID.Value
                    Dim leng As Integer = OldValue.Length
                    ' With no old component ID, the new one is simply prefixed: "1" becomes "12-1"
                    ' with separator "-".
                    If OldValue = String.Empty Then
                        str = NewItemID & ItemIDSeparator & str
                    ElseIf OldValue <> str And str.StartsWith(OldValue) Then
                        str = str.Remove(0, leng)
                        str = NewItemID & str
                        If str.StartsWith(".") Or str.StartsWith("-") Then
                            str = str.Remove(0, 1)
                        End If
                    Else
                        ' An accessory ID equal to the old value, or not starting with it, is
                        ' prefixed with the new ID. An empty new ID leaves it unchanged.
                        If NewItemID <> "" Then
                            str = NewItemID & ItemIDSeparator & str
                        End If
                    End If
                    oComp.Accessories.Item(accIndex).ItemID.Value = str
                Next
                ' The modified collection is saved back onto the entity. Any exception in this
                ' method is swallowed, so a failure leaves the stored accessories as they were.
                oSymbolProperty.SaveAccessories(oEntity, oComp.Accessories)
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
