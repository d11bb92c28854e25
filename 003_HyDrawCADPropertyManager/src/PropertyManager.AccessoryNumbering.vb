Imports HyDrawControls
Imports HyDrawCAD_Connections
Imports HyDrawCAD_InsertSymbol
Imports HyDrawSystem
Imports System.Windows
Imports HyDrawCAD_DataInterface
Imports Exception = System.Exception
Imports System.Text
Imports ModifiedColor
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD_ObjectsManager
Imports VESTDataGridViewAutoFilter

Imports HyDrawCAD2022_Utility
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2022_LicenseCheck
Imports Autodesk.AutoCAD.EditorInput

Imports System.Windows.Forms.ToolStripMenuItem
Imports System.Windows.Forms.MenuItem
Imports System.Windows.Forms.ContextMenuStrip
Imports System.ComponentModel
Imports HyDrawSystemCombo
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports Autodesk.AutoCAD.LayerManager
Imports System.Runtime.InteropServices

Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Fills every empty accessory item ID in one of three ways. If the component keeps accessories
    ''' out of the parts list, IDs get a "?" placeholder. If accessories are not numbered per
    ''' component, they take document-wide counters. Otherwise each accessory continues from the
    ''' previous one, starting from the component's own ID. The outer Catch swallows any error, so
    ''' accessories already numbered keep their IDs and the rest stay empty.
    ''' </summary>
    Private Sub AssignAccessoryItemID(ByVal oAccessories As Accessories)
        Try
            Dim oSelectedObject As Object = Me.HyDrawPropertyGrid.SelectedObject
            Dim iCount As Integer

            Try
                ' The selected object is late bound; if this property lookup fails, the inner
                ' Catch lets numbering continue as if the flag were True.
                If oSelectedObject.internalproperties.item("IncludedAccessoriesinPartsList").value = False Then
                    For iCount = 0 To oAccessories.Count - 1
                        ' IDs are made editable so the user can replace the "?" placeholders by
                        ' hand.
                        oAccessories(iCount).ItemID.IsReadonly = False
                        If oAccessories(iCount).ItemID.Value = String.Empty Then
                            oAccessories(iCount).ItemID.Value = "?"
                        End If
                    Next
                    Exit Sub
                End If
            Catch
            End Try

            ' Naming style and code grouping come from a fresh read of the document, while the
            ' separator and per-component flags come from DrgSetting.
            Dim oSelectedSettings As Settings = CUtility.ReadData(oDocument)

            Dim oComponentDataX As New ComponentData

            If oAccessories.Count > 0 Then
                ' Document-wide numbering: each empty ID asks for a seed and records it as last
                ' used before the next accessory asks, so accessories in one pass do not share a
                ' seed.
                If DrgSetting.DisplayAccessoryItemIDAsPerComponent = False Then
                    For iCount = 0 To oAccessories.Count - 1
                        If oAccessories(iCount).ItemID.Value = String.Empty Then

                            Dim strIDSeed As String
                            If oSelectedSettings.NamingStyle = Settings.EnumNamingStyle.AlphaNumeric Then
                                Dim strType As String = oComponentDataX.GetComponentTypeGroupInternalName(oAccessories(iCount).ComponentType)
                                Dim strMedCode As String = oComponentDataX.GetMediumCode(strType)
                                strIDSeed = CUtility.GetNewItemIDMediumCode(oDocument, strMedCode)
                                ' The ID is the medium code followed by the seed, e.g. code "X"
                                ' with seed "7" gives "X7".
                                oAccessories(iCount).ItemID.Value = strMedCode & strIDSeed
                                CUtility.SaveLastItemIDUsedWithMediumCode(strIDSeed, oDocument, strMedCode)
                            Else
                                'Numeric
                                If oSelectedSettings.GroupByComponentCode Then
                                    'By Component Code
                                    Dim strComponentCode As String = oAccessories(iCount).ComponentCode
                                    ' Numeric grouped by component code keeps a separate counter
                                    ' per component type and code, and prefixes the code to the
                                    ' seed.
                                    strIDSeed = CUtility.GetNewItemIDComponentCode(oDocument, oAccessories(iCount).ComponentType, strComponentCode)
                                    oAccessories(iCount).ItemID.Value = strComponentCode + strIDSeed
                                    CUtility.SaveLastComponentCodeItemIDUsed(oDocument, oAccessories(iCount).ComponentType, strComponentCode, strIDSeed)
                                Else
                                    'General
                                    strIDSeed = CUtility.GetNewItemID(oDocument)
                                    oAccessories(iCount).ItemID.Value = strIDSeed
                                    CUtility.SaveLastItemIDUsed(strIDSeed, oDocument)
                                End If
                            End If
                        End If
                    Next
                    ' The code below runs only when accessory IDs are derived from the component's
                    ' own item ID.
                    Exit Sub
                End If

                Dim oEntity As Entity
                Dim id As String = oSelectedObject.Symbol.ShapeID
                ' The shape ID is parsed with CLng; a non-numeric value throws into the outer
                ' Catch and no IDs are assigned.
                oEntity = GetEntityFromHandle(id)

                Dim strItemIDSeed As String
                Dim IsMainComponentIDAddedWith1orA As Boolean = False

                If Not oSelectedObject Is Nothing Then
                    ' The component's item ID is the seed that all derived accessory IDs start
                    ' from.
                    strItemIDSeed = oSelectedObject.Symbol.ItemID.Value.ToString
                Else
                    strItemIDSeed = CUtility.GetNewItemID(oDocument)
                End If

                ' Hyphen and period give a one-character separator; any other setting leaves it
                ' empty and joins the parts directly.
                Dim strIDSeparator As String = String.Empty
                If DrgSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Hyphen Then
                    strIDSeparator = "-"
                ElseIf DrgSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Period Then
                    strIDSeparator = "."
                End If

                ' When the component itself shows as item 1, a trailing separator plus "1" is cut
                ' off and accessories start at 2 or B, e.g. "12-1" becomes seed "12". Seeds of two
                ' characters or fewer get separator plus "A" appended instead, and the flag stays
                ' False.
                If DrgSetting.DisplayItemIDAsNo1 = True Then
                    If strItemIDSeed.EndsWith(strIDSeparator & "1") Then
                        If strItemIDSeed.Length > strIDSeparator.Length + 1 Then
                            Dim strTempIDSeed As String = strItemIDSeed.Remove(strItemIDSeed.Length - (strIDSeparator.Length + 1))
                            strItemIDSeed = strTempIDSeed
                            IsMainComponentIDAddedWith1orA = True
                        Else
                            strItemIDSeed = strItemIDSeed & strIDSeparator & "A"
                        End If
                    End If
                End If

                ' IDs are assigned in place, so each accessory continues from the ID just given to
                ' the one before it.
                For iCount = 0 To oAccessories.Count - 1
                    Dim strID As String = String.Empty
                    If iCount <> 0 Then
                        strID = oAccessories(iCount - 1).ItemID.Value
                    End If
                    If oAccessories(iCount).ItemID.Value = String.Empty Then
                        Dim iNewID As String = String.Empty
                        ' The first accessory, or one whose predecessor has no ID, starts from
                        ' fixed values rather than the loop index. With seed "12" and "-", numeric
                        ' counting gives "12-1" (or "12-2" after the trim above); alphabetic
                        ' counting gives "12-A" (or "12-B").
                        If strID = "" Then
                            Dim iAsciValue As Integer = 64
                            If IsMainComponentIDAddedWith1orA = True Then
                                If DrgSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.Numeric Then
                                    iNewID = strItemIDSeed + strIDSeparator + (iCount + 2).ToString
                                ElseIf DrgSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.Alphabetic Then
                                    iNewID = strItemIDSeed + strIDSeparator + Chr(iAsciValue + 2).ToString
                                End If
                            Else
                                If DrgSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.Numeric Then
                                    iNewID = strItemIDSeed + strIDSeparator + (iCount + 1).ToString
                                ElseIf DrgSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.Alphabetic Then
                                    iNewID = strItemIDSeed + strIDSeparator + Chr(iAsciValue + 1).ToString
                                End If
                            End If
                        Else
                            Dim strLastID As String = String.Empty
                            Dim strFirstID As String = String.Empty

                            ' The previous ID is split into a prefix, strFirstID, and a trailing
                            ' counter, strLastID, which is then incremented.
                            If strID.Length > 1 Then
                                Try
                                    If strIDSeparator = String.Empty Then
                                        ' With no separator, the counter is the two characters
                                        ' after the seed, e.g. "1210" with seed "12" gives "10".
                                        ' If fewer than two remain, Substring throws, the Catch
                                        ' leaves strLastID empty, and the non-numeric branch takes
                                        ' one character.
                                        strLastID = strID.Substring(strItemIDSeed.Length, 2)
                                    Else
                                        If strID.Contains(strIDSeparator) Then
                                            If oSelectedSettings.NamingStyle = Settings.EnumNamingStyle.AlphaNumeric Then
                                                ' Alphanumeric IDs keep the last separator in the
                                                ' piece, e.g. "X12-3" gives "-3". The "-" or "."
                                                ' sends it to the non-numeric branch, which
                                                ' re-splits it into prefix "X12-" and counter "3",
                                                ' giving "X12-4".
                                                strLastID = strID.Substring(strID.LastIndexOf(strIDSeparator))
                                            Else
                                                ' Numeric style reads two characters after the first
                                                ' separator: "12-10" gives "10", so the prefix is
                                                ' "12-" and the result is "12-11". For "12-1"
                                                ' Substring throws, and the single-character branch
                                                ' yields "12-2".
                                                strLastID = strID.Substring(strID.IndexOf(strIDSeparator) + 1, 2)
                                            End If
                                        Else
                                            strLastID = strID.Substring(strID.Length - 2, 2)
                                        End If
                                    End If
                                Catch
                                End Try

                                ' Anything not cleanly numeric is treated as a one-character
                                ' counter, letter or digit, just after the split point.
                                If Not IsNumeric(strLastID) Or strLastID.Contains(".") Or strLastID.Contains("-") Then
                                    'Non numeric
                                    If strIDSeparator = String.Empty Then
                                        strLastID = strID.Chars(strItemIDSeed.Length)
                                        strFirstID = strID.Remove(strItemIDSeed.Length)
                                    Else
                                        If strID.Contains(strIDSeparator) Then
                                            If oSelectedSettings.NamingStyle = Settings.EnumNamingStyle.AlphaNumeric Then
                                                strLastID = strID.Chars(strID.LastIndexOf(strIDSeparator) + 1)
                                                strFirstID = strID.Remove(strID.LastIndexOf(strIDSeparator) + 1)
                                            Else
                                                strLastID = strID.Chars(strID.IndexOf(strIDSeparator) + 1)
                                                strFirstID = strID.Remove(strID.IndexOf(strIDSeparator) + 1)
                                            End If
                                        Else
                                            strLastID = strID.Substring(strID.Length - 1)
                                            strFirstID = strID.Remove(strID.Length - 1)
                                        End If
                                    End If
                                Else
                                    'Numeric
                                    If strIDSeparator = String.Empty Then
                                        strFirstID = strID.Remove(strItemIDSeed.Length)
                                    Else
                                        If strID.Contains(strIDSeparator) Then
                                            If oSelectedSettings.NamingStyle = Settings.EnumNamingStyle.AlphaNumeric Then
                                                strFirstID = strID.Remove(strID.LastIndexOf(strIDSeparator) + 1)
                                            Else
                                                strFirstID = strID.Remove(strID.IndexOf(strIDSeparator) + 1)
                                            End If
                                        Else
                                            strFirstID = strID.Remove(strID.Length - 1)
                                        End If
                                    End If
                                End If
                            Else
                                '1 char
                                strLastID = strID.Chars(strID.Length - 1)
                                strFirstID = strID.Remove(strID.Length - 1, 1)
                            End If

                            If IsNumeric(strLastID) Then
                                ' Numeric counters are incremented through Double and appended to
                                ' the prefix.
                                iNewID = strFirstID + CStr(CDbl(strLastID) + 1)
                            Else
                                ' Convert.ToChar needs exactly one character; anything else throws
                                ' into the outer Catch and ends numbering of the remaining
                                ' accessories.
                                Dim iAsciValue As Integer = Convert.ToInt32(Convert.ToChar(strLastID))
                                iNewID = strFirstID + Chr(iAsciValue + 1).ToString
                            End If
                        End If

                        ' An empty seed can leave the separator leading the result; it is dropped,
                        ' so "-1" becomes "1".
                        If strIDSeparator <> String.Empty AndAlso iNewID.StartsWith(strIDSeparator) = True Then
                            iNewID = iNewID.Remove(0, 1)
                        End If

                        oAccessories(iCount).ItemID.Value = iNewID.Trim
                        Dim iVar As Integer
                        ' Only an ID that parses as a positive whole integer is recorded as the
                        ' document's last used ID; IDs with separators or letters leave the stored
                        ' value unchanged.
                        Integer.TryParse(iNewID, iVar)
                        If iVar > 0 Then
                            CUtility.SaveLastItemIDUsed(iVar, oDocument)
                        End If
                    End If
                Next
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Walks the 1-based collection from the end and returns the last non-blank item ID, or Nothing
    ''' when none has one.
    ''' </summary>
    Private Function GetLastUsedAccessoryIDofSameModel(ByVal oAccColl As Collection) As String
        Dim iIndex As Integer
        For iIndex = oAccColl.Count To 1 Step -1
            Dim oAcc As Accessory = DirectCast(oAccColl(iIndex), Accessory)
            If Not oAcc.ItemID.Value.Trim = "" Then
                Return oAcc.ItemID.Value
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the ID whose trailing counter is largest. The counter is the last two characters if
    ''' numeric without a period, else the last character. Counters are compared as integers when
    ''' both are numeric, otherwise as strings; e.g. "1203" then "1210" returns "1210". Errors are
    ''' swallowed and the best ID so far is returned, or "" for none.
    ''' </summary>
    Private Function GetLastUsedAccessoryID(ByVal oAccessories As Accessories) As String

        Dim strID As String = String.Empty
        Dim strLastID As String = String.Empty
        Dim strItemID As String = String.Empty
        Dim strLastAccssoryID As String = String.Empty

        Try
            For Each oAccessory As Accessory In oAccessories
                If Not oAccessory.ItemID.Value.Trim = "" Then
                    strLastAccssoryID = String.Empty
                    strID = oAccessory.ItemID.Value
                    If strID.Length > 1 Then
                        strLastAccssoryID = strID.Substring(strID.Length - 2, 2)
                        If Not IsNumeric(strLastAccssoryID) Or strLastAccssoryID.Contains(".") Then
                            strLastAccssoryID = CStr(strID(strID.Length - 1))
                        End If
                    Else
                        strLastAccssoryID = CStr(strID(strID.Length - 1))
                    End If

                    If IsNumeric(strLastAccssoryID) And IsNumeric(strLastID) Then
                        If CInt(strLastAccssoryID) > CInt(strLastID) Then
                            strLastID = strLastAccssoryID
                            strItemID = strID
                        End If
                    ElseIf strLastAccssoryID > strLastID Then
                        strLastID = strLastAccssoryID
                        strItemID = strID
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
        Return strItemID

    End Function

    ''' <summary>
    ''' Collects the accessories whose trimmed model code matches the given one without regard to
    ''' case, keyed by NameID, so a repeated NameID makes Add throw. It returns True, with the
    ''' matches in oAccColl, only when there are two or more matches and one was present before the
    ''' dialog opened. With two or more matches but none present before, it returns False and leaves
    ''' oAccColl unchanged.
    ''' </summary>
    Private Function IsSameModelCodeExit(ByVal oAccessories As Accessories, ByVal oAccessory As Accessory, ByRef oAccColl As Collection) As Boolean
        Dim oAccessoriesDisplay As New Collection
        For Each oAcc As Accessory In oAccessories
            If Not oAcc.ModelData.Item("ModelCode").Value.Trim = "" Then
                If UCase(oAcc.ModelData.Item("ModelCode").Value.Trim) = UCase(oAccessory.ModelData.Item("ModelCode").Value.Trim) Then
                    oAccessoriesDisplay.Add(oAcc, oAcc.NameID)
                End If
            End If
        Next
        If oAccessoriesDisplay.Count > 1 Then
            For Each oAcc As Accessory In oAccessoriesDisplay
                If oInitialAccessories.Contains(oAcc.NameID) Then
                    oAccColl = oAccessoriesDisplay
                    Return True
                End If
            Next
            Return False
        End If
        oAccColl = Nothing
        Return False
    End Function

    ''' <summary>
    ''' Returns the last non-empty ID in list order, not the highest. The result is "" when the
    ''' snapshot is empty, or when the snapshot is Nothing and the swallowed exception ends the
    ''' method.
    ''' </summary>
    Private Function GetLastUsedAccessoryIndex(ByVal oAccessories As Accessories) As String

        Dim LastUsedID As String = String.Empty

        Try
            If oInitialAccessories.Count > 0 Then
                For Each oAccessory As Accessory In oAccessories
                    If Not oAccessory.ItemID.Value = String.Empty Then
                        LastUsedID = oAccessory.ItemID.Value
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
        Return LastUsedID

    End Function

    ''' <summary>
    ''' Gives each empty accessory the next document-wide ID that no accessory in the same list
    ''' already uses.
    ''' </summary>
    Private Sub AssignSystemAccessoryID(ByRef oAccessries As Accessories)

        Dim LastID As String
        Dim UsedID As String

        If oAccessries Is Nothing Then
            Exit Sub
        End If
        If oAccessries.Count <= 0 Then
            Exit Sub
        End If


        LastID = String.Empty
        UsedID = String.Empty

        For Each oAccessory As Accessory In oAccessries
            If oAccessory.ItemID.Value = String.Empty Then
                Dim bExists As Boolean = True
                ' The stored last ID is saved only after the loop, so each empty accessory starts
                ' from the same candidate. The existence check then skips IDs just given to
                ' earlier accessories in this list.
                LastID = CUtility.GetNewItemID(oDocument)

                Do While bExists = True
                    UsedID = LastID
                    bExists = IsAccessoryIDExists(UsedID, oAccessries)
                    If bExists = True Then
                        ' This overload takes the previous candidate, and the loop repeats until a
                        ' candidate is unused in the list.
                        LastID = CUtility.GetNewItemID(LastID)
                    End If
                Loop

                oAccessory.ItemID.Value = UsedID
            End If
        Next

        ' Saved once with the final ID given. When no accessory was empty, UsedID is still ""
        ' here.
        CUtility.SaveLastItemIDUsed(UsedID, oDocument)

    End Sub

    ''' <summary>
    ''' Converts a 1-based index to letters: 1 gives "A" and 26 gives "Z". Each further 26 prepends
    ''' an "A", so 28 gives "AB" and 53 gives "AAA".
    ''' </summary>
    Private Function GetSuffixChar(ByVal Index As Integer) As String
        If Index <= 26 Then
            Return Chr(64 + Index).ToString
        Else
            Return "A" & GetSuffixChar(Index - 26)
        End If
    End Function

    ''' <summary>
    ''' Case-insensitive match against every accessory's ID in the culture from resManager. The
    ''' Boolean results pass through the declared String return type and back to Boolean in
    ''' AssignSystemAccessoryID.
    ''' </summary>
    Private Function IsAccessoryIDExists(ByVal ID As String, ByVal oAccess As Accessories) As String

        For Each oAcc As Accessory In oAccess
            If oAcc.ItemID.Value.ToUpper(resManager.GetEnCurrentCulture) = ID.ToUpper(resManager.GetEnCurrentCulture) Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' The handle string is read as a decimal number, resolved without creating missing objects,
    ''' and opened for read in its own transaction. A failure to open yields Nothing. Parse or
    ''' lookup errors occur before the Try and reach the caller. The entity is returned after its
    ''' transaction has been committed and disposed.
    ''' </summary>
    Private Function GetEntityFromHandle(ByVal EntityHandleValue As String) As Entity
        Dim iNo As Integer
        Dim oObjID As ObjectId
        Dim oEntity As Entity
        oObjID = oDocument.Database.GetObjectId(False, New Handle(CLng(EntityHandleValue)), iNo)
        Dim oTrans As Transaction = oTransactionManager.StartTransaction

        Try
            oEntity = DirectCast(oTrans.GetObject(oObjID, OpenMode.ForRead), Entity)
            oTrans.Commit()
            Return oEntity
        Catch ex As Exception
            oTrans.Abort()
        Finally
            oTrans.Dispose()
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Same handle lookup as GetEntityFromHandle, without opening the object.
    ''' </summary>
    Private Function GetObjectIDFromHandle(ByVal EntityHandleValue As String) As ObjectId

        Dim iNo As Integer
        Dim oObjID As ObjectId
        oObjID = oDocument.Database.GetObjectId(False, New Handle(CLng(EntityHandleValue)), iNo)
        Return oObjID

    End Function

    ''' <summary>
    ''' These localized strings are what the balloon type property holds, which lets the
    ''' new-accessory handler compare against "None". Unknown values fall back to "None".
    ''' </summary>
    Public Function GetBallonTypeString(ByVal BalloonType As Settings.EnumBalloonType) As String
        Select Case BalloonType
            Case Settings.EnumBalloonType.None
                Return resManager.GetString("None")
            Case Settings.EnumBalloonType.Circle
                Return resManager.GetString("Circle")
            Case Settings.EnumBalloonType.Oval
                Return resManager.GetString("Oval")
            Case Settings.EnumBalloonType.Rectangle
                Return resManager.GetString("Rectangle")
            Case Settings.EnumBalloonType.RoundedRectangle
                Return resManager.GetString("RoundedRectangle")
            Case Settings.EnumBalloonType.Hexagon
                Return resManager.GetString("Hexagon")
            Case Else
                Return resManager.GetString("None")
        End Select
    End Function

    Private Sub HyDrawPropertyGrid_AccessoryNewButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles HyDrawPropertyGrid.AccessoryNewButtonClick
        Dim oSelectedObject As Object = Me.HyDrawPropertyGrid.SelectedObject
        ' Read before DrgSetting is reloaded below, so the balloon type comes from the settings
        ' held before this click.
        Dim eBalloonType As Settings.EnumBalloonType = DrgSetting.AccessoryBalloonType
        ' Count taken before the dialog adds anything, so zero means this is the component's first
        ' accessory.
        Dim iAccessoryCount As Integer = CInt(oSelectedObject.Accessories.count)
        DrgSetting = CUtility.ReadData(oDocument)

        If oSelectedObject IsNot Nothing Then
            ' Filled for the helpers that compare against accessories present before the dialog.
            oInitialAccessories = New Collection
            For Each oAccessory As Accessory In oSelectedObject.Accessories
                oInitialAccessories.Add(oAccessory, oAccessory.NameID)
            Next

            ' The document is locked for the whole edit because the panel changes the drawing
            ' database from outside a command.
            Using oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "ModifyAccessory", "ModifyAccessory", False)
                ' The dialog class needs the resource manager before an instance is created.
                SelectNewAccessory.SetResourceManager(resManager)
                Dim oSelectNewAccessory As New SelectNewAccessory
                If oSelectNewAccessory.SelectAccessory(oSelectedObject.Accessories, oSelectedObject.Application) Then
                    Dim oAddedAccessory As Accessory = oSelectNewAccessory.GetAddedAccessory()

                    ' A port's first accessory turns a "None" balloon into the configured
                    ' accessory balloon type.
                    If oSelectedObject.componenttype = "Port" And iAccessoryCount = 0 Then
                        If oSelectedObject.Symbol.BalloonType.Value = resManager.GetString("None") Then
                            oSelectedObject.Symbol.BalloonType.Value = GetBallonTypeString(eBalloonType)
                        End If
                    End If

                    Dim strShapeID As String = oSelectedObject.Symbol.ShapeID
                    Dim oEntity As Entity = GetEntityFromHandle(strShapeID)
                    Dim oRefEditEntity As Entity = Nothing
                    ' In reference-edit mode, envelope accessories are saved to the entity read
                    ' through the parent's origin, not the selected shape.
                    If oSymbolProperty.IsRefEditMode(oDocument) Then
                        oRefEditEntity = oSymbolProperty.ReadChildDataUsingParentOrigin(oEntity, oDocument)
                    End If

                    ' IDs are assigned before saving so the stored accessories carry them.
                    HyDrawObjectsManager.AssignItemIDToCompAccessory(oEntity.ObjectId, CType(oSelectedObject, ComponentBase), True, False, False)

                    If oSymbolProperty.IsEnvelope(oEntity) Then
                        If oSymbolProperty.IsRefEditMode(oDocument) Then
                            oSymbolProperty.SaveEnvelopeAccessories(oRefEditEntity, oSelectedObject.Accessories)
                        Else
                            oSymbolProperty.SaveEnvelopeAccessories(oEntity, oSelectedObject.Accessories)
                        End If
                    Else
                        oSymbolProperty.SaveAccessories(oEntity, oSelectedObject.Accessories)
                    End If

                    ' Setting the selected object again refreshes the grid with the new accessory
                    ' and IDs.
                    Me.HyDrawPropertyGrid.SelectedObject = oSelectedObject

                    ' On the first accessory, the component's own ID gets its sub-item suffix if
                    ' it is in the parts list, or if it is not but accessories are not excluded.
                    If iAccessoryCount = 0 And DrgSetting.DisplayItemIDAsNo1 Then
                        If oSelectedObject.InternalProperties.Item("IncludedinPartsList").Value = True Or (oSelectedObject.InternalProperties.Item("IncludedinPartsList").Value = False And Not DrgSetting.ExcludeAccessories) Then
                            HyDrawObjectsManager.AddSubItemIDToCompID(oEntity, CType(oSelectedObject, ComponentBase), DrgSetting, oSymbolProperty)
                        End If
                    End If

                    HyDrawObjectsManager.UpdateActiveHyDrawSystem(oEntity.ObjectId)
                End If
            End Using
            ' Cleared so the helpers never see a snapshot from an earlier click.
            oInitialAccessories = Nothing
        End If
    End Sub

End Class
