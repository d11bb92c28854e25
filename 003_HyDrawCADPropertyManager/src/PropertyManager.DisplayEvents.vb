Imports HyDrawCAD2022_Utility
Imports HyDrawSystem

Imports Acmgd = Autodesk.AutoCAD.ApplicationServices.Application
Imports Acadp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Accdb = Autodesk.AutoCAD.DatabaseServices
Imports Accgm = Autodesk.AutoCAD.Geometry
Imports Accei = Autodesk.AutoCAD.EditorInput
Imports System.Windows.Forms

Imports HyDrawCAD_Connections
Imports HyDrawCAD_InsertSymbol
Imports HyDrawCAD_ObjectsManager
Imports Autodesk.AutoCAD.EditorInput

Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

#Region "Property Panel Variables section"
#End Region


    ''' <summary>
    ''' Strips the trailing count from an item ID. Component settings apply when
    ''' CompGroupIdenticalItems is True, otherwise the general settings apply when
    ''' DisplayItemIDAsNo1 is True. If neither flag is set, the ID comes back unchanged. A Dash or
    ''' Dot separator takes priority over AutoCount. Any other separator value leaves Separator
    ''' empty, so the count setting decides.
    ''' </summary>
    Private Shared Function RemoveCountFromCompItemID(ByVal ItemID As String, ByVal DrgSetting As Settings) As String
        If DrgSetting.CompGroupIdenticalItems = True Then
            Dim Separator As String = String.Empty
            If DrgSetting.ComponentItemIDSeparator = HyDrawCAD2022_Utility.Settings.EnumItemIDSeparator.DashSign Then
                Separator = "-"
            ElseIf DrgSetting.ComponentItemIDSeparator = HyDrawCAD2022_Utility.Settings.EnumItemIDSeparator.DotSign Then
                Separator = "."
            End If
            If Separator <> "" Then
                ' Cuts at the last separator, so "P1-3" with a dash gives "P1". The test is > 0,
                ' so an ID that only starts with the separator, such as "-3", is returned whole.
                Dim LastSepratorIndex As Integer = ItemID.LastIndexOf(Separator)
                If LastSepratorIndex > 0 Then
                    Return ItemID.Substring(0, LastSepratorIndex)
                End If
                Return ItemID


            ElseIf DrgSetting.ComponentItemIDCount = HyDrawCAD2022_Utility.Settings.EnumItemIDCount.AutoCount Then
                ' AutoCount trims from the end back to the last digit and keeps that digit. "V12A"
                ' gives "V12", and an ID already ending in a digit, such as "V12", comes back
                ' unchanged.
                Dim ItemIDLegth As Integer = ItemID.Length
                For index1 As Integer = ItemIDLegth To 1 Step -1
                    If IsNumeric(ItemID.Substring(index1 - 1, 1)) Then
                        Return ItemID.Substring(0, index1)
                    End If

                Next
                ' Reached when no character is numeric, including an empty ID, where the loop
                ' never runs.
                Return ItemID
            Else
                Return ItemID
            End If

        Else
            ' Same rules as the component branch, but driven by ItemIDSeparator and
            ' AccessoryItemIDCount.
            If DrgSetting.DisplayItemIDAsNo1 = True Then
                Dim Separator As String = String.Empty
                If DrgSetting.ItemIDSeparator = HyDrawCAD2022_Utility.Settings.EnumItemIDSeparator.DashSign Then
                    Separator = "-"
                ElseIf DrgSetting.ItemIDSeparator = HyDrawCAD2022_Utility.Settings.EnumItemIDSeparator.DotSign Then
                    Separator = "."
                End If
                If Separator <> "" Then
                    Dim LastSepratorIndex As Integer = ItemID.LastIndexOf(Separator)
                    If LastSepratorIndex > 0 Then
                        Return ItemID.Substring(0, LastSepratorIndex)
                    End If

                    Return ItemID
                ElseIf DrgSetting.AccessoryItemIDCount = HyDrawCAD2022_Utility.Settings.EnumItemIDCount.AutoCount Then
                    Dim ItemIDLegth As Integer = ItemID.Length
                    For index1 As Integer = ItemIDLegth To 1 Step -1
                        If IsNumeric(ItemID.Substring(index1 - 1, 1)) Then
                            Return ItemID.Substring(0, index1)
                        End If
                    Next
                    Return ItemID

                Else
                    Return ItemID

                End If
            Else
                Return ItemID
            End If
        End If
    End Function


    ''' <summary>
    ''' Redraws the symbol balloon and every accessory balloon in the new balloon type when the
    ''' object's balloon type changes.
    ''' </summary>
    Private Sub oHydrwSystem_ObjectBalloonTypeChanged(sender As Object, e As ObjectPropertyChangedEventArgs) Handles oHydrwSystem.ObjectBalloonTypeChanged
        ' Nothing is redrawn while the ASSIGNITEMID or ASSIGNHOSEID command is running. The
        ' comparison is case-insensitive because of ToUpper.
        If oDocument.CommandInProgress.ToUpper().Equals("ASSIGNITEMID") Then
            Exit Sub
        End If
        If oDocument.CommandInProgress.ToUpper().Equals("ASSIGNHOSEID") Then
            Exit Sub
        End If
        ' Writes from this panel need a document lock. Using releases it even if drawing throws,
        ' and there is no Try here, so an exception passes on to the caller.
        Using oDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
            Dim ShapeID As String = e.ObjectChanged.Symbol.ShapeID
            ' The symbol's handle string is mapped back to its drawing entity, which every later
            ' call works on.
            Dim ent As Accdb.Entity = GetEntityFromHandle(ShapeID)
            oSymbolProperty.DrawBalloon(ent.Id, GetBalloonTypeIndex(e.PropertyChanged.Value), False)
            If e.ObjectChanged.Accessories.count > 0 Then
                For index1 As Integer = 0 To e.ObjectChanged.Accessories.count - 1
                    ' Accessories whose ItemID is empty or whitespace only (Trim) get no balloon.
                    ' The rest are keyed by their NameID.
                    If e.ObjectChanged.Accessories(index1).ItemID.Value.Trim <> String.Empty Then
                        oSymbolProperty.DrawAccssryBalloon(ent.ObjectId, e.ObjectChanged.Accessories(index1).NameID, GetBalloonTypeIndex(e.PropertyChanged.Value), False)
                    End If
                Next
            End If

            ' The screen is refreshed first, then the active system is updated from the same
            ' entity, all while the lock is still held.
            oDocument.Editor.UpdateScreen()
            HyDrawObjectsManager.UpdateActiveHyDrawSystem(ent.ObjectId)
        End Using

    End Sub


    ''' <summary>
    ''' Pushes a changed design value into the drawing. The entity type picks the route: connectors
    ''' update their display text, envelopes update the changed property's text, and other symbols
    ''' update all of their display texts.
    ''' </summary>
    Private Sub oHydrwSystem_ObjectDesignDataValeChanged(sender As Object, e As ObjectPropertyChangedEventArgs) Handles oHydrwSystem.ObjectDesignDataValeChanged
        ' Nothing happens while the PURGEPROPS or PURGEPRICE command is running.
        If oDocument.CommandInProgress.ToUpper().Equals("PURGEPROPS") Then
            Exit Sub
        End If
        If oDocument.CommandInProgress.ToUpper().Equals("PURGEPRICE") Then
            Exit Sub
        End If
        Using oDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
            Dim ShapeID As String = e.ObjectChanged.Symbol.ShapeID
            Dim ent As Accdb.Entity
            ' Any exception is swallowed. A failure partway through leaves the screen refresh and
            ' the system update undone, with no message, but Using still releases the lock.
            Try
                ent = GetEntityFromHandle(ShapeID)
                ' The design value is written to the entity first, so the display-text updates
                ' below read the new value.
                oSymbolProperty.UpadateDesignPropertyValue(ent, e.PropertyChanged)
                If oSymbolProperty.IsHyDrawConnector(ent) = False Then
                    If oSymbolProperty.IsEnvelope(ent) Then
                        oSymbolProperty.UpdateEnvelopeDisplayPropertyValue(e.ObjectChanged, ent.ObjectId, e.PropertyChanged)
                    Else
                        oSymbolProperty.UpdateAllDisplayPropertyValue(e.ObjectChanged, ent.ObjectId)
                    End If
                Else
                    oConnectionProperty.UpdateDisplayText(ent, e.PropertyChanged.InternalName, e.PropertyChanged.Value)

                End If
                oDocument.Editor.UpdateScreen()
                HyDrawObjectsManager.UpdateActiveHyDrawSystem(ent.ObjectId)
            Catch ex As Exception

            End Try
        End Using


    End Sub
    ''' <summary>
    ''' Shows, hides or creates the display text for one property, depending on the property's
    ''' InternalName and on whether the entity is a connector, an envelope or a plain symbol.
    ''' </summary>
    Private Sub oHydrwSystem_ObjectDisplayStateChanged(sender As Object, e As ObjectDiaplayStateChangedEventArgs) Handles oHydrwSystem.ObjectDisplayStateChanged
        If oDocument.CommandInProgress.ToUpper().Equals("SHOWHIDEPROPS") Then
            Exit Sub
        End If
        Using oDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
            Dim ShapeID As String = e.ObjectChanged.Symbol.ShapeID
            Dim ent As Accdb.Entity = GetEntityFromHandle(ShapeID)
            ' Settings are read fresh from the document here, so FontSize, FixedWidth and
            ' AccessoryBalloonType follow the drawing's current settings.
            DrgSetting = CUtility.ReadData(oDocument)
            Dim FontSize As Double = DrgSetting.DisplayTextSize
            ' Width passed to AddDisplayProperties. It is 5.0 in the default unit and switches to
            ' the inch constant only when DrawingUnit is Inch.
            Dim FixedWidth As Double = 5.0
            If DrgSetting.DrawingUnit = HyDrawCAD2022_Utility.Settings.EnumUnitType.Inch Then
                FixedWidth = 0.19685039370078738
            End If

            ' Accessory texts are per accessory, keyed by InternalName plus the index, so a symbol
            ' with two accessories uses "AccessoryID0" and "AccessoryID1".
            If e.PropertyChanged.InternalName = "AccessoryID" Then
                For index1 As Integer = 0 To (e.ObjectChanged.Accessories.count - 1)
                    ' Connectors get no accessory text here, but the balloon step after this If
                    ' still runs for them.
                    If oSymbolProperty.IsHyDrawConnector(ent) Then
                    ElseIf oSymbolProperty.IsEnvelope(ent) Then

                        ' Visible = 1 means show. An existing envelope text is toggled, and a
                        ' missing one is created already visible.
                        If e.PropertyChanged.Visible = 1 Then
                            If oSymbolProperty.EnvelopeDisplayTextExist(ent.Id, e.PropertyChanged.InternalName & index1) Then
                                oSymbolProperty.ShowHideEnvelopeDisplayText(ent.Id, e.PropertyChanged.InternalName & index1, True)
                            Else
                                oSymbolProperty.AddEnvelopeAcessoryItemID(ent.Id, index1, e.ObjectChanged.Accessories.Item(index1).ItemID.Value, FontSize, True)
                            End If
                        Else
                            If oSymbolProperty.EnvelopeDisplayTextExist(ent.Id, e.PropertyChanged.InternalName & index1) Then
                                oSymbolProperty.ShowHideEnvelopeDisplayText(ent.Id, e.PropertyChanged.InternalName & index1, False)
                            End If
                        End If
                    Else
                        ' For plain symbols an existing text is toggled. A missing one is added
                        ' only when showing.
                        If e.PropertyChanged.Visible = 1 Then
                            If oSymbolProperty.DisplayTextExist(ent.Id, e.PropertyChanged.InternalName & index1) Then
                                oSymbolProperty.ShowHideDisplayText(ent.Id, e.PropertyChanged.InternalName & index1, e.PropertyChanged.Visible)
                            Else
                                oSymbolProperty.AddOtherDisplayPropertyText(ent.Id, e.PropertyChanged.DispalyName & index1, e.PropertyChanged.InternalName & index1, e.ObjectChanged.Accessories.Item(index1).ItemID.Value, FontSize, True, 0.25)
                            End If
                        Else
                            If oSymbolProperty.DisplayTextExist(ent.Id, e.PropertyChanged.InternalName & index1) Then
                                oSymbolProperty.ShowHideDisplayText(ent.Id, e.PropertyChanged.InternalName & index1, e.PropertyChanged.Visible)
                            End If
                        End If
                    End If
                    ' Accessory balloons follow the visibility: drawn in the drawing's
                    ' AccessoryBalloonType when shown, deleted when hidden.
                    If e.PropertyChanged.Visible = 1 Then
                        oSymbolProperty.DrawAccssryBalloon(ent.Id, "AccessoryID" & index1, DrgSetting.AccessoryBalloonType)
                    Else
                        oSymbolProperty.DeleteAccssryBalloon(ent.Id, "AccessoryID" & index1)
                    End If
                Next
            ElseIf e.PropertyChanged.InternalName = "ItemID" Then
            ElseIf e.PropertyChanged.InternalName = "FerruleNumber" Then
                ' The ferrule text is toggled if it exists. Otherwise it is created from the
                ' symbol's FerruleID value, shown or hidden as Visible asks.
                If oSymbolProperty.DisplayTextExist(ent.Id, e.PropertyChanged.InternalName) Then
                    oSymbolProperty.ShowHideDisplayText(ent.Id, e.PropertyChanged.InternalName, e.PropertyChanged.Visible)
                Else
                    Dim difference As String = String.Empty
                    difference = e.ObjectChanged.Symbol.FerruleID.Value
                    oSymbolProperty.AddOtherDisplayPropertyText(ent.Id, e.PropertyChanged.DispalyName, e.PropertyChanged.InternalName, difference, FontSize, e.PropertyChanged.Visible = 1, 0.2)
                End If
            Else

                Dim difference As String = String.Empty
                ' For connectors the property is looked up in ModelData first, then in DesignData.
                ' If it is in neither, no value is refreshed, but ShowHideDisplayText still runs.
                If oSymbolProperty.IsHyDrawConnector(ent) Then
                    Dim ChangedProperty As HyDrawSystem.PropertySpec
                    Dim oconnector = TryCast(e.ObjectChanged, HyDrawSystem.Connection)
                    If oconnector.ModelData.PropertyExists(e.PropertyChanged.InternalName) Then
                        ChangedProperty = oconnector.ModelData.Item(e.PropertyChanged.InternalName)
                        oConnectionProperty.UpdateDisplayPropertyValue(oconnector, ent.ObjectId, ChangedProperty)


                    ElseIf oconnector.DesignData.PropertyExists(e.PropertyChanged.InternalName) Then
                        ChangedProperty = oconnector.DesignData.Item(e.PropertyChanged.InternalName)
                        oConnectionProperty.UpdateDisplayPropertyValue(oconnector, ent.ObjectId, ChangedProperty)
                    End If
                    oConnectionProperty.ShowHideDisplayText(ent, e.PropertyChanged, e.PropertyChanged.Visible)
                ElseIf oSymbolProperty.IsEnvelope(ent) Then
                    Dim EnvelopeDimension As Accdb.Polyline
                    ' A child polyline is read through the parent origin only in RefEdit mode.
                    ' Outside it, EnvelopeDimension stays Nothing and the entity-based overloads
                    ' are used below.
                    If oSymbolProperty.IsRefEditMode(oDocument) Then
                        EnvelopeDimension = oSymbolProperty.ReadChildDataUsingParentOrigin(ent, oDocument)
                    End If

                    If e.PropertyChanged.Visible = 1 Then
                        If EnvelopeDimension IsNot Nothing Then
                            oSymbolProperty.ShowHideEnvelopeDisplayTextNew(EnvelopeDimension, e.PropertyChanged, True, e.PropertyChanged.InternalName)
                        Else
                            oSymbolProperty.ShowHideEnvelopeDisplayText(ent, e.PropertyChanged, True)
                        End If
                    Else
                        If EnvelopeDimension IsNot Nothing Then
                            oSymbolProperty.ShowHideEnvelopeDisplayTextNew(EnvelopeDimension, e.PropertyChanged, False, e.PropertyChanged.InternalName)
                        Else
                            oSymbolProperty.ShowHideEnvelopeDisplayText(ent, e.PropertyChanged, False)
                        End If
                    End If


                Else
                    ' An existing symbol text is refreshed with the current value before it is
                    ' toggled, so a text shown again displays up-to-date data.
                    If oSymbolProperty.DisplayTextExist(ent.Id, e.PropertyChanged.InternalName) Then
                        oSymbolProperty.UpdateDisplayPropertyValue(e.ObjectChanged, ent.ObjectId, e.PropertyChanged.InternalName)
                        oSymbolProperty.ShowHideDisplayText(ent.Id, e.PropertyChanged.InternalName, e.PropertyChanged.Visible)
                    Else
                        ' With no text yet, AddDisplayProperties builds one from the entity's
                        ' component type and application type ID, with an empty value string. The
                        ' text is shown or hidden as Visible asks.
                        Dim ComponentType As String = oSymbolProperty.GetComponentType(ent)
                        Dim ApplicationID As Integer = oSymbolProperty.GetApplicationTypeID(ent)
                        oSymbolProperty.AddDisplayProperties(ent.Id, e.PropertyChanged.InternalName, ApplicationID, ComponentType, FontSize, FixedWidth, e.PropertyChanged.Visible = 1, difference, False, False, False)
                    End If
                End If

            End If
            ' Every branch, including the empty ItemID branch, ends with a screen refresh and a
            ' system update while still inside the lock.
            oDocument.Editor.UpdateScreen()
            HyDrawObjectsManager.UpdateActiveHyDrawSystem(ent.ObjectId)
        End Using

    End Sub
End Class
