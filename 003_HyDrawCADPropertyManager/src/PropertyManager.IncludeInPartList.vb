Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD_ObjectsManager

Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Puts the item into the parts list or takes it out: its internal property IncludedinPartsList
    ''' (in the model and on the symbol), its parts-list rows (taken out: marked as the erase handler
    ''' marks them, the component's row KEY&lt;handle&gt;_COMP and, unless IncludeAccessories, its
    ''' accessories' rows; put in: refreshed) and its accessories' labels and balloons (shown only
    ''' while the item and its accessories are in).
    ''' </summary>
    Private Sub UpdateIncludeInParrtList(ByVal oItem As Object, ByVal IsIncluded As Boolean, ByVal IncludeAccessories As Boolean)
        If oItem Is Nothing Then Exit Sub
        Dim oEntity As Entity = GetEntityFromHandle(oItem.Symbol.ShapeID)
        If oEntity Is Nothing Then Exit Sub
        Dim oSpec As HyDrawSystem.PropertySpec = oItem.InternalProperties.Item("IncludedinPartsList")
        If oSpec Is Nothing Then
            oSpec = New HyDrawSystem.PropertySpec With {.InternalName = "IncludedinPartsList", .Name = "Included in Parts List"}
            oItem.InternalProperties.AddProperty(oSpec)
        End If
        oSpec.Value = IsIncluded.ToString()
        oSymbolProperty.UpadateInternalPropertyValue(oEntity, oSpec)

        Dim sHandle As String = CStr(oEntity.Handle.Value)
        Dim bAccessoriesShown As Boolean = IsIncluded AndAlso IncludeAccessories
        If IsIncluded Then
            Dim oIDs As New ObjectIdCollection
            oIDs.Add(oEntity.ObjectId)
            HyDrawObjectsManager.UpdatePartListTableforActiveSystem(oIDs, False)
        Else
            HyDrawObjectsManager.UpdatePartListTableForErased(sHandle, "COMP")
        End If
        For Each oAccessory As HyDrawSystem.Accessory In oItem.Accessories
            If Not bAccessoriesShown Then HyDrawObjectsManager.UpdatePartListTableForErased(sHandle, oAccessory.NameID)
            If oSymbolProperty.DisplayTextExist(oEntity.ObjectId, oAccessory.NameID) Then oSymbolProperty.ShowHideDisplayText(oEntity.ObjectId, oAccessory.NameID, bAccessoriesShown)
            If bAccessoriesShown AndAlso oAccessory.ItemID.Value <> String.Empty Then
                oSymbolProperty.DrawAccssryBalloon(oEntity.ObjectId, oAccessory.NameID, HyDrawCAD2022_Utility.CUtility.ReadData(oDocument).AccessoryBalloonType)
            Else
                oSymbolProperty.DeleteAccssryBalloon(oEntity.ObjectId, oAccessory.NameID)
            End If
        Next
        HyDrawObjectsManager.UpdateActiveHyDrawSystem(oEntity.ObjectId)
        If HyDrawPropertyGrid.SelectedObjects Is Nothing Then HyDrawPropertyGrid.SelectedObject = oItem
    End Sub

End Class
