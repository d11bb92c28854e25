Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Internal
Imports Autodesk.AutoCAD.Windows.Data
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging.Encoder
Imports HyDrawCAD_ObjectsManager.clsLineNumberUpgrade_HydCAD_Model
Imports System.Linq
Imports System.Text.RegularExpressions
Imports System.Net.Mail
Imports HyDrawCAD_InsertSymbol
Imports HyDrawCAD_Connections
Imports HyDrawCAD2022_Utility

Partial Public Class HyDrawObjectsManager
    Implements IExtensionApplication

    ''' <summary>
    ''' Assign ItemID to Components Accessory. Used for Retrieval function
    ''' </summary>
    Public Shared Sub AssignItemIDToCompAccessory(ByVal SymbolID As ObjectId, ByVal HydrwComp As ComponentBase, _
                                                  Optional ByVal ItemWithQMarkOnly As Boolean = True, _
                                                  Optional ByVal FetchFromAcc As Boolean = False, Optional ByVal IsReplaceAccessory As Boolean = False)
        ' A null symbol id or a missing component ends the call at once, so no accessory is
        ' touched.
        If SymbolID.IsNull Or HydrwComp Is Nothing Then Return

        Dim DrgSetting As Settings
        Dim SymProp As SymbolProperty
        DrgSetting = CUtility.ReadData(ActiveDWGDocument)
        ' The shared flag keeps this value after the method returns, until the next
        ' accessory-numbering call replaces it.
        FetchFromAccessory = FetchFromAcc
        Dim strComponentType As String = HydrwComp.ComponentType
        Dim Proceed As Boolean = False
        ' Ports are always numbered, whatever the parts-list settings say.
        If strComponentType.ToUpperInvariant = "PORT" Then
            Proceed = True
        Else
            ' This reduces to "included in parts list, or accessories not excluded". For example,
            ' a component with IncludedinPartsList False in a drawing with ExcludeAccessories True
            ' leaves Proceed False, so its accessories are cleared below instead of numbered.
            If CBool(HydrwComp.InternalProperties.Item("IncludedinPartsList").Value) Or (Not (CBool(HydrwComp.InternalProperties.Item("IncludedinPartsList").Value)) And Not (DrgSetting.ExcludeAccessories)) Then
                Proceed = True
            End If
        End If

        If Proceed Then
            Dim ISOPrefix As String = String.Empty
            ' The ISO prefix is only looked up for ISO naming; for every other style an empty
            ' prefix is passed on.
            If DrgSetting.NamingStyle = Settings.EnumNamingStyle.ISONaming Then
                ISOPrefix = CUtility.GetISOPrefix(ActiveDWGDocument)
            End If
            Dim pNoOfDigits As Integer
            Try
                ' Every exception raised while building or using the utility is caught and
                ' dropped, so the caller gets no sign that numbering did not happen.
                Dim ItemIDUtility As New ItemIDUtility(ActiveDWGDocument, ActiveHydrawSystem)
                With ItemIDUtility
                    .IsReplaceAccessories = IsReplaceAccessory
                    ' With no accessories there is nothing to number, and the component's own
                    ' ItemID is not even read.
                    If HydrwComp.Accessories.Count > 0 Then
                        Dim CompItemId As String = HydrwComp.Symbol.ItemID.Value.ToString()
                        Dim pModelCode As String = String.Empty
                        If HydrwComp.ModelData.PropertyExists("ModelCode") Then
                            pModelCode = HydrwComp.ModelData.Item("ModelCode").Value
                        End If
                        ' Proceed can be True for a component left out of the parts list (when
                        ' accessories are not excluded). In that case this flag stays False, and
                        ' the utility is told not to assign IDs even though it is still called.
                        Dim IstoAssignItemID As Boolean = False
                        If strComponentType.ToUpperInvariant = "PORT" Then
                            IstoAssignItemID = True
                        Else
                            If CBool(HydrwComp.InternalProperties.Item("IncludedinPartsList").Value) Then
                                IstoAssignItemID = True
                            End If
                        End If
                        ' Numbering is left to AssignNewItemIDToAccessories. It gets the
                        ' component's current ItemID, its model code (empty when there is none),
                        ' the prefix, the symbol id and the ItemWithQMarkOnly choice.
                        Call .AssignNewItemIDToAccessories(HydrwComp.Accessories, ISOPrefix, IstoAssignItemID, pModelCode, pNoOfDigits, CompItemId, DrgSetting, SymbolID, ItemWithQMarkOnly)
                    End If
                End With
            Catch Ex As System.Exception
            End Try

        Else
            ' This branch blanks every accessory number: the data value is set to empty and made
            ' read-only, and the drawn text is updated per index.
            Dim SymbolProperty As New SymbolProperty(ActiveDWGDocument)
            ' Envelopes and ordinary symbols keep accessory text and data differently, so one
            ' check picks the update and save methods used for the whole loop.
            Dim flag As Boolean = SymbolProperty.IsEnvelope(SymbolID)
            For Index As Integer = 0 To HydrwComp.Accessories.Count - 1
                Dim ACCE As Accessory = HydrwComp.Accessories(Index)
                HydrwComp.Accessories(Index).ItemID.Value = String.Empty
                HydrwComp.Accessories(Index).ItemID.IsReadonly = True
                If flag Then
                    ' The loop index is passed so the symbol updates the text of the accessory at
                    ' the same position in the list.
                    SymbolProperty.UpdateEnvelopeAccessoryID(SymbolID, ACCE.NameID, String.Empty, DrgSetting.ItemIDTextSize, False, Index)
                Else
                    SymbolProperty.UpdateAccessoryItemID(SymbolID, ACCE.NameID, String.Empty, DrgSetting.ItemIDTextSize, False, Index)
                End If
            Next

            ' The blanked list is only written back to the entity when there were accessories,
            ' inside its own transaction.
            If (HydrwComp.Accessories.Count > 0) Then
                Dim TR As Transaction
                TR = ActiveDWGDocument.TransactionManager.StartTransaction
                Try
                    Dim oEntity As Entity = TR.GetObject(SymbolID, OpenMode.ForRead)
                    If flag Then
                        SymbolProperty.SaveEnvelopeAccessories(oEntity, HydrwComp.Accessories)
                    Else
                        SymbolProperty.SaveAccessories(oEntity, HydrwComp.Accessories)
                    End If
                    TR.Commit()
                Catch ex As System.Exception
                    ' A failure while saving aborts the transaction, so no accessory data is
                    ' written, but the display updates made above in the loop stay as they are.
                    TR.Abort()
                Finally
                    TR.Dispose()
                End Try
            End If
            SymbolProperty = Nothing

        End If
    End Sub

    ''' <summary>
    ''' Works like AssignItemIDToCompAccessory but for the manage-accessories flow. It does not
    ''' check IncludedinPartsList or ExcludeAccessories up front and never clears IDs. It passes
    ''' both the edited list (HydAccessories, by reference) and the list as it was before editing,
    ''' so the utility can compare them.
    ''' </summary>
    Public Shared Sub AssignItemIDToCompAccessoryForManageAcc(ByVal SymbolID As ObjectId, ByVal HydrwComp As ComponentBase, ByRef HydAccessories As Accessories, _
                                                  ByVal oInitialAccessories As Accessories, Optional ByVal ItemWithQMarkOnly As Boolean = True, _
                                                  Optional ByVal FetchFromAcc As Boolean = False)
        If SymbolID.IsNull Or HydrwComp Is Nothing Then Return

        Dim oDrgSetting As Settings
        oDrgSetting = CUtility.ReadData(ActiveDWGDocument)

        FetchFromAccessory = FetchFromAcc
        Dim strComponentType As String = HydrwComp.ComponentType
        Dim ISOPrefix As String = String.Empty
        If oDrgSetting.NamingStyle = Settings.EnumNamingStyle.ISONaming Then
            ISOPrefix = CUtility.GetISOPrefix(ActiveDWGDocument)
        End If

        Dim pNoOfDigits As Integer
        Try
            Dim ItemIDUtility As New ItemIDUtility(ActiveDWGDocument, ActiveHydrawSystem)
            With ItemIDUtility
                ' The count of the edited list decides here, not the component's own Accessories
                ' collection, so an edited list that has been emptied means nothing is numbered.
                If HydAccessories.Count > 0 Then

                    Dim pCompItemId As String = HydrwComp.Symbol.ItemID.Value.ToString()
                    Dim pModelCode As String = String.Empty
                    If HydrwComp.ModelData.PropertyExists("ModelCode") Then
                        pModelCode = HydrwComp.ModelData.Item("ModelCode").Value
                    End If

                    ' As above, ports always get IDs, and other components only when they are
                    ' included in the parts list.
                    Dim IstoAssignItemID As Boolean = False
                    If strComponentType.ToUpperInvariant = "PORT" Then
                        IstoAssignItemID = True
                    Else
                        If CBool(HydrwComp.InternalProperties.Item("IncludedinPartsList").Value) Then
                            IstoAssignItemID = True
                        End If
                    End If

                    ' Any exception from the utility is caught and discarded below.
                    Call .AssignNewItemIDToAccessoriesManageAccessories(HydAccessories, oInitialAccessories, ISOPrefix, IstoAssignItemID, pModelCode, pNoOfDigits, pCompItemId, oDrgSetting, SymbolID, ItemWithQMarkOnly)
                End If
            End With
        Catch Ex As System.Exception
        End Try

    End Sub

    ''' <summary>
    ''' Adds a first sub-number to the component's ItemID, but only when DisplayItemIDAsNo1 is on
    ''' and the component has accessories. For example, ItemID "12" becomes "12-A" with the dash
    ''' separator and NoSuffix count, "12.1" with the dot separator and a numeric count, and "12A"
    ''' or "121" with neither separator.
    ''' </summary>
    Public Shared Sub AddSubItemIDToCompID(ByVal oEntity As Entity, ByVal HydrwComp As ComponentBase, ByVal DRGSetting As Settings, ByVal SymProp As SymbolProperty)
        Dim strNewCompId As String = HydrwComp.Symbol.ItemID.Value
        If DRGSetting.DisplayItemIDAsNo1 And (HydrwComp.Accessories.Count > 0) Then
            ' NoSuffix picks a letter suffix "A"; every other count style picks the digit "1".
            If DRGSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.NoSuffix Then
                If DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.DashSeparator Then
                    strNewCompId = strNewCompId + "-A"
                ElseIf DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.DotSeparator Then
                    strNewCompId = strNewCompId + ".A"
                Else
                    strNewCompId = strNewCompId + "A"
                End If
            Else
                If DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.DashSeparator Then
                    strNewCompId = strNewCompId + "-1"
                ElseIf DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.DotSeparator Then
                    strNewCompId = strNewCompId + ".1"
                Else
                    strNewCompId = strNewCompId + "1"
                End If
            End If

            ' Symbols that are not components get no text update, but the component data and
            ' balloons below are still changed.
            If Not SymProp.IsNoneComponentSymbol(oEntity) Then
                If SymProp.IsEnvelope(oEntity) Then
                    SymProp.UpdateEnvelopeDisplayText(oEntity.ObjectId, "ItemID", strNewCompId)
                Else
                    SymProp.UpadateItemID(oEntity.ObjectId, strNewCompId)
                End If
            End If
            'update the new itemid into the component data.
            HydrwComp.Symbol.ItemID.Value = strNewCompId
            ' Balloons are redrawn after the data change so they show the suffixed number.
            SymProp.ReDrawSymbolsBalloons(oEntity.ObjectId, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Reverses AddSubItemIDToCompID. The new number is whatever
    ''' GetCompIDforAccessoryFromCompITemID returns for the current ItemID under these settings, and
    ''' it is applied with no check on DisplayItemIDAsNo1 or the accessory count.
    ''' </summary>
    Public Shared Sub RemoveSubItemIdFromCompId(ByVal oEntity As Entity, ByVal HydrwComp As ComponentBase, ByVal DRGSetting As Settings, ByVal SymProp As SymbolProperty)
        Dim strNewCompId As String = ItemIDUtility.GetCompIDforAccessoryFromCompITemID(DRGSetting, HydrwComp.Symbol.ItemID.Value)
        ' The same display update as in AddSubItemIDToCompID: envelope text for envelopes, the
        ' ItemID attribute for other component symbols.
        If Not SymProp.IsNoneComponentSymbol(oEntity) Then
            If SymProp.IsEnvelope(oEntity) Then
                SymProp.UpdateEnvelopeDisplayText(oEntity.ObjectId, "ItemID", strNewCompId)
            Else
                SymProp.UpadateItemID(oEntity.ObjectId, strNewCompId)
            End If
        End If
        'update the new itemid into the component data.
        HydrwComp.Symbol.ItemID.Value = strNewCompId
        ' Balloons are redrawn last so they pick up the number just written to the component data.
        SymProp.ReDrawSymbolsBalloons(oEntity.ObjectId, True, False)
    End Sub


    ''' <summary>
    ''' Gives one system-level accessory a number. SysAcc and the full SystemAccessories list are
    ''' passed by reference to AssignNewItemIDToSystemAccessory, which can see the numbers already
    ''' in use among the system's accessories.
    ''' </summary>
    Public Shared Sub AssignItemIDToSystemAccessory(ByRef SysAcc As Accessory, ByRef SystemAccessories As Accessories)
        Dim oDrgSetting As Settings
        oDrgSetting = CUtility.ReadData(ActiveDWGDocument)
        Dim ISOPrefix As String = String.Empty
        If oDrgSetting.NamingStyle = Settings.EnumNamingStyle.ISONaming Then
            ISOPrefix = CUtility.GetISOPrefix(ActiveDWGDocument)
        End If

        Dim TR As Transaction
        ' Any exception aborts this transaction and the accessory keeps whatever state the utility
        ' left it in.
        TR = ActiveDWGDocument.Database.TransactionManager.StartTransaction
        Dim pNoOfDigits As Integer
        Try
            Dim HydrwCompID As String = CUtility.GetNewItemID(ActiveDWGDocument)
            Dim ItemIDUtility As New ItemIDUtility(ActiveDWGDocument, ActiveHydrawSystem)
            With ItemIDUtility
                Call .AssignNewItemIDToSystemAccessory(SysAcc, ISOPrefix, oDrgSetting, pNoOfDigits, SystemAccessories)
            End With
            TR.Commit()
        Catch Ex As System.Exception
            TR.Abort()
        Finally
            TR.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a fresh ItemID for the symbol, or an empty string when the id is null, the entity is
    ''' neither an envelope nor a component that qualifies, or any step throws.
    ''' </summary>
    Public Shared Function GetNewItemID(ByVal SymbolID As ObjectId, ByVal UpdateEquivalentCompItemID As Boolean, Optional ByVal RepalcedItemID As String = "", Optional ByVal ReplacedSymbolHandle As String = "") As String
        If SymbolID.IsNull Then Return String.Empty
        Dim DrgSetting As HyDrawCAD2022_Utility.Settings
        DrgSetting = CUtility.ReadData(ActiveDWGDocument)

        Dim ISOPrefix As String = String.Empty
        If DrgSetting.NamingStyle = Settings.EnumNamingStyle.ISONaming Then
            ISOPrefix = CUtility.GetISOPrefix(ActiveDWGDocument)
        End If

        Dim SymbolProp As New HyDrawCAD_InsertSymbol.SymbolProperty(ActiveDWGDocument)
        Dim oItemIDDetails As New ItemIDObjectDetails
        Dim strItemId As String = String.Empty
        Dim pNoOfDigits As Integer
        ' The entity is opened inside this transaction only to read its data. Every exception
        ' aborts it silently, and strItemId keeps whatever value it had.
        Dim TR As Transaction = ActiveDWGDocument.Database.TransactionManager.StartTransaction

        Try
            Dim oEntity As Entity = TR.GetObject(SymbolID, OpenMode.ForRead)
            Dim ItemIDUtility As New ItemIDUtility(ActiveDWGDocument, ActiveHydrawSystem)
            ' The valid-symbol branch tells envelopes from plain components. Entities that fail
            ' IsValidSymbol can still get a number below if they are envelopes.
            If SymbolProp.IsValidSymbol(oEntity) Then
                Dim pCompType As String = SymbolProp.GetComponentType(oEntity)
                If Not SymbolProp.IsNoneComponentSymbol(oEntity) Then
                    If SymbolProp.IsEnvelope(oEntity) Then
                        Dim ENVE As New HyDrawSystem.Envelope
                        SymbolProp.ReadData(oEntity, ENVE)
                        ' With GroupByComponentCode on, the component code replaces the ISO
                        ' prefix, so numbers are grouped per code rather than per naming prefix.
                        If DrgSetting.GroupByComponentCode Then
                            'check component code is there to group components
                            ISOPrefix = ENVE.InternalProperties.Item("ComponentCode").Value
                        End If

                        ' True marks the object as an envelope for GetNewItemIDForComponent.
                        strItemId = ItemIDUtility.GetNewItemIDForComponent(ENVE, True, UpdateEquivalentCompItemID, ISOPrefix, DrgSetting, SymbolID, pNoOfDigits)
                    Else
                    'get new comp itemID
                    Dim compo As New HyDrawSystem.Component
                    SymbolProp.ReadData(oEntity, compo)
                    ' Hose-type components get no number when hoses are not set to share component
                    ' numbering, so the function returns an empty string for them.
                    If CommonFunctions.IsHoseTypeComponent(compo) And Not DrgSetting.HoseItemIDSameAsComponent Then
                    Else
                        If DrgSetting.GroupByComponentCode Then
                            'check component code is there to group components
                            ISOPrefix = compo.InternalProperties.Item("ComponentCode").Value
                        End If
                        ' False marks the object as an ordinary component rather than an envelope.
                        strItemId = ItemIDUtility.GetNewItemIDForComponent(compo, False, UpdateEquivalentCompItemID, ISOPrefix, DrgSetting, SymbolID, pNoOfDigits)
                    End If
                End If
                End If
            Else 'get envelop new item id
                ' Envelopes are checked here as well, so an envelope that IsValidSymbol rejects is
                ' still numbered the same way.
                If SymbolProp.IsEnvelope(oEntity) Then
                    Dim ENVE As New HyDrawSystem.Envelope
                    SymbolProp.ReadData(oEntity, ENVE)
                    If DrgSetting.GroupByComponentCode Then
                        'check component code is there to group components
                        ISOPrefix = ENVE.InternalProperties.Item("ComponentCode").Value
                    End If
                    strItemId = ItemIDUtility.GetNewItemIDForComponent(ENVE, True, UpdateEquivalentCompItemID, ISOPrefix, DrgSetting, SymbolID, pNoOfDigits)
                End If
            End If

            TR.Commit()      'commit the transaction
        Catch
            TR.Abort()
        Finally
            TR.Dispose()
        End Try

        SymbolProp = Nothing

        Return strItemId

    End Function

    ''' <summary>
    ''' Marks parts-list table rows whose referenced drawing objects are gone. Each row's "Handle"
    ''' custom data lists keys separated by ";". A row is flagged IsErased when at least one key
    ''' resolves to an erased object. Its whole row is recoloured when every key is erased, and only
    ''' its quantity cell when just some are.
    ''' </summary>
    Public Shared Sub UpdatePartListTableForErased()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim i As Integer

        Dim filterlist As TypedValue() = New TypedValue(0) {}

        ' Only entities carrying extended data under the parts-list registered application name
        ' are selected, and the Table type check below narrows these to tables.
        filterlist(0) = New TypedValue(Convert.ToInt32(DxfCode.ExtendedDataRegAppName), "VESTHyDrawPartsList")
        Dim filter As New SelectionFilter(filterlist)
        Dim he As Handle
        Dim oObjId As ObjectId
        Dim oEntity As Entity
        Dim pSelectionResult As PromptSelectionResult = doc.Editor.SelectAll(filter)
        Dim SS As SelectionSet = pSelectionResult.Value

        ' A failed or cancelled SelectAll (for example, no matching entities) leaves the drawing
        ' unchanged.
        If pSelectionResult.Status = PromptStatus.OK Then
            SS = pSelectionResult.Value
            If SS IsNot Nothing Then
                Dim TR As Transaction = doc.Database.TransactionManager.StartTransaction
                Try
                    Dim selectedItemIds() As ObjectId = SS.GetObjectIds
                    For Each selectedItemId As ObjectId In selectedItemIds
                        oEntity = TR.GetObject(selectedItemId, OpenMode.ForRead)
                        If TypeOf oEntity Is Table Then
                            Dim oTable As Table = CType(oEntity, Table)

                            For Index As Integer = 0 To oTable.Rows.Count - 1
                                Dim RecFound As Boolean = True
                                Dim strHandle As String
                                ' Rows without "Handle" custom data, such as header or title rows,
                                ' throw here and are skipped.
                                Try
                                    strHandle = oTable.Rows(Index).GetCustomData("Handle")
                                Catch ex As System.Exception
                                    RecFound = False
                                End Try

                                If RecFound Then
                                    Dim ErasedObjectcount As Integer = 0
                                    ' Each key looks like "KEY1234_2": the text before "_" has
                                    ' "KEY" removed, in any case, since it is upper-cased first,
                                    ' leaving the numeric handle "1234". A row value
                                    ' "KEY10_1;KEY20_1" gives two keys, so both must be erased for
                                    ' a full-row highlight.
                                    Dim Keylist() As String = strHandle.Split(";")
                                    For Counter As Integer = 0 To Keylist.Length - 1
                                        Dim h As String() = Keylist(Counter).Split("_")
                                        Dim Newhandle As String = h(0).ToUpperInvariant.Replace("KEY", "")
                                        Try
                                            ' CLng reads the text as a decimal number. Keys that
                                            ' do not parse or do not resolve are silently not
                                            ' counted, which can turn a fully erased row into a
                                            ' partial one.
                                            he = New Handle(CLng(Newhandle))
                                            ' False asks for an existing id only, so no
                                            ' placeholder id is created for a handle that is not
                                            ' in the database.
                                            oObjId = doc.Database.GetObjectId(False, he, 0)
                                            If oObjId.IsErased Then
                                                ErasedObjectcount = ErasedObjectcount + 1
                                            End If
                                        Catch
                                        End Try
                                    Next

                                    'update for erased line
                                    If ErasedObjectcount > 0 Then
                                        ' The table is opened for write only once a row actually
                                        ' needs changing, so tables with no erased references are
                                        ' never modified.
                                        oTable.UpgradeOpen()
                                        oTable.Rows(Index).SetCustomData("IsErased", "True")
                                        Dim intCellColor As Integer

                                        ' All keys erased means nothing in the row still exists,
                                        ' so every non-empty cell is highlighted.
                                        If ErasedObjectcount = Keylist.Length Then
                                            'All handle is erased for row so hiligh the entire row
                                            For ColIndex As Integer = 0 To oTable.Columns.Count - 1
                                                If Not oTable.Cells(Index, ColIndex).Value Is Nothing Then
                                                    Dim oCellContent As CellContent = oTable.Cells(Index, ColIndex).Contents(0)
                                                    Try
                                                        ' Only cells that already hold "CellColor" custom
                                                        ' data are recoloured; the others keep their colour.
                                                        If Not oTable.Cells(Index, ColIndex).GetCustomData("CellColor") Is Nothing Then
                                                            intCellColor = oTable.Cells(Index, ColIndex).GetCustomData("CellColor")
                                                            ' The stored colour is overwritten with the current
                                                            ' one only when the current colour differs from it
                                                            ' and from the colour of cell (0,0). The highlight
                                                            ' colour itself is never saved as the original.
                                                            If oCellContent.ContentColor.ColorIndex <> intCellColor And oTable.Cells(0, 0).Contents(0).ContentColor.ColorIndex <> intCellColor Then
                                                                oTable.Cells(Index, ColIndex).SetCustomData("CellColor", oCellContent.ContentColor.ColorIndex)
                                                            End If
                                                            ' The highlight is red, unless cell (0,0) is already
                                                            ' red, in which case white is used so erased rows
                                                            ' still stand out.
                                                            If oTable.Cells(0, 0).Contents(0).ContentColor = Color.FromColor(System.Drawing.Color.Red) Then
                                                                oCellContent.ContentColor = Color.FromColor(System.Drawing.Color.White)
                                                            Else
                                                                oCellContent.ContentColor = Color.FromColor(System.Drawing.Color.Red)
                                                            End If
                                                        End If
                                                    Catch ex As System.Exception
                                                    End Try
                                                End If
                                            Next
                                        Else
                                            'High any column data Qty
                                            For ColIndex As Integer = 0 To oTable.Columns.Count - 1
                                                Dim ColFound As Boolean = True
                                                Dim strColName As String
                                                Try
                                                    ' Columns without "ColumnName" custom data throw
                                                    ' here and are passed over.
                                                    strColName = oTable.Columns(ColIndex).GetCustomData("ColumnName")
                                                Catch ex As System.Exception
                                                    ColFound = False
                                                End Try

                                                If ColFound Then
                                                    ' The column name match ignores case, so "Qty",
                                                    ' "QTY" and "quantity" all select the column.
                                                    If strColName.ToUpperInvariant = "QTY" Or strColName.ToUpperInvariant = "QUANTITY" Then
                                                        Dim oCellContent As CellContent = oTable.Cells(Index, ColIndex).Contents(0)
                                                        Try
                                                            If Not oTable.Cells(Index, ColIndex).GetCustomData("CellColor") Is Nothing Then
                                                                intCellColor = oTable.Cells(Index, ColIndex).GetCustomData("CellColor")
                                                                ' The same rule as the full-row case: the original
                                                                ' colour is recorded only when it is neither the
                                                                ' current highlight nor the colour of cell (0,0).
                                                                If oCellContent.ContentColor.ColorIndex <> intCellColor And oTable.Cells(0, 0).Contents(0).ContentColor.ColorIndex <> intCellColor Then
                                                                    oTable.Cells(Index, ColIndex).SetCustomData("CellColor", oCellContent.ContentColor.ColorIndex)
                                                                End If
                                                                If oTable.Cells(0, 0).Contents(0).ContentColor = Color.FromColor(System.Drawing.Color.Red) Then
                                                                    oCellContent.ContentColor = Color.FromColor(System.Drawing.Color.White)
                                                                Else
                                                                    oCellContent.ContentColor = Color.FromColor(System.Drawing.Color.Red)
                                                                End If
                                                            End If
                                                            ' Exit For stops after the first quantity column, so
                                                            ' a second QTY or QUANTITY column is left as it is.
                                                            ' An exception before this line skips the exit and
                                                            ' lets the search go on.
                                                            Exit For
                                                        Catch ex As System.Exception
                                                        End Try
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                    ' Colour and IsErased changes for all tables are committed together; an
                    ' exception anywhere aborts them all.
                    TR.Commit()
                Catch
                    TR.Abort()
                Finally
                    TR.Dispose()
                End Try
            End If
        End If
    End Sub
End Class
