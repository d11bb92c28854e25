Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD2022_Utility
Imports HyDrawSystem

''' <summary>
''' Works out item IDs for components, envelopes, hoses, system accessories and attached
''' accessories, and writes them to the HyDSystem model and, through SymbolProperty, to the drawing.
''' The Sequential style takes IDs from CUtility.GetNewItemID. Other styles go through a
''' GetItemIDFor… builder that scans existing items, parses each ID into a sequence number and
''' count, fills the lowest free number from the start value, then joins prefix, number, separator
''' and count. With grouping of identical items, the one earlier item of the same model code that
''' lacks a count comes back in ItemIDObjectDetails with a rewritten ID for the caller to relabel.
''' The accessory methods read CommandInProgress and IsReplaceAccessories, so set them first.
''' </summary>
Class ItemIDUtility

    ''' <summary>
    ''' The drawing whose database, symbols and saved last ID every method reads and writes; set
    ''' once by the constructor.
    ''' </summary>
    Dim acDocument As Document
    ''' <summary>
    ''' The in-memory model of the schematic. Its Components, Envelopes, Accessories, Ports and
    ''' Connections are scanned for numbers already in use, and its entries get the new IDs
    ''' alongside the drawing labels.
    ''' </summary>
    Dim oHydrawSystem As HyDSystem
    ''' <summary>
    ''' Handed to each SymbolProperty that AssignNewItemIDToAccessories creates; nothing else in
    ''' this class reads it.
    ''' </summary>
    Public CommandInProgress As String = ""
    ''' <summary>
    ''' When True, GetNewItemIDSeqNumAndCountForCompSubItemAccessory skips scanning existing
    ''' component and envelope accessories. Per-component accessory numbering then avoids only the
    ''' numbers passed in as exclusions.
    ''' </summary>
    Public IsReplaceAccessories As Boolean = False

#Region "Constructor"

    ''' <summary>
    ''' Keeps the document and its system model for all later calls. The instance does no work until
    ''' an Assign or Get method runs.
    ''' </summary>
    Public Sub New(ByRef ActiveDocument As Document, ByRef ActiveHyDrawSystem As HyDSystem)
        acDocument = ActiveDocument
        oHydrawSystem = ActiveHyDrawSystem
    End Sub

#End Region
#Region "Component"

    ''GetNewItemIDForComponent method gets new sequence number and componentcode/isoprifix combination
    ''from comp list in hydrawsystem in invariant form
    Public Function GetNewItemIDForComponent(ByRef CompBase As ComponentBase, ByVal isEnvelope As Boolean, ByVal UpdateEquivalentCompItemID As Boolean, ByRef CompCodeISOPrefix As String, ByVal drgSetting As Settings, ByVal SymbolID As ObjectId, ByRef CompItemIDSeqNum As Integer) As String
        ' Returns a component ID without writing it to the component's own symbol or model entry;
        ' the caller does that. Only the earlier identical component, when it needs a count added,
        ' is relabelled here, and only if UpdateEquivalentCompItemID is True.
        Dim strNewItemID As String = String.Empty

        ' Sequential numbering ignores prefix, grouping and start value. The ID is whatever
        ' CUtility.GetNewItemID hands back, and CompItemIDSeqNum is left unchanged.
        If drgSetting.NamingStyle = Settings.EnumNamingStyle.Sequential Then
            strNewItemID = CUtility.GetNewItemID(acDocument)
        Else
            If drgSetting.NamingStyle = Settings.EnumNamingStyle.ISOPrefixBased Then
                ' ISO prefixes must end in a dot so the number follows it, e.g. "P" becomes "P."
                ' and IDs like "P.4" result. CompCodeISOPrefix is ByRef, so the caller sees the
                ' dotted prefix. An empty or already dotted prefix is left alone.
                If CompCodeISOPrefix.EndsWith(".") = False And CompCodeISOPrefix <> String.Empty Then
                    CompCodeISOPrefix = CompCodeISOPrefix & "."
                End If
            End If

            ' Filled by the scan only when an existing identical item needs relabelling; otherwise
            ' its ObjectID stays null.
            Dim IdenticalItemDetails As New ItemIDObjectDetails

            'Find all the components of the passed component model and its identical objects
            Dim ItemSeqNumberSortedList As New SortedList
            ' Left unset here. GetItemIDForNewItem replaces it with a fresh SortedList of the
            ' counts already used by this model code.
            Dim ItemCountList As SortedList
            Dim ItemIDCount As String
            ' ForAccessory False means only components, not accessories, can be reported as the
            ' identical item. The empty exclusion list means only numbers found in the drawing are
            ' avoided. CompItemIDSeqNum receives the chosen sequence number through the ByRef
            ' string argument.
            strNewItemID = GetItemIDForNewItem(CompBase.ModelData("ModelCode").Value, drgSetting, CompCodeISOPrefix, False, False, "", IdenticalItemDetails, ItemCountList, CompItemIDSeqNum, ItemIDCount, ItemSeqNumberSortedList)
            ' ObjectID is set only when grouping found a single earlier component of this model
            ' code whose ID had no count. Its ItemID already holds the rewritten form, such as
            ' "V4.1", while this call returns "V4.2".
            If Not IdenticalItemDetails.ObjectID.IsNull And UpdateEquivalentCompItemID = True Then
                'update item id for identical component
                Dim oSymbolProperty As New HyDrawCAD_InsertSymbol.SymbolProperty(acDocument)
                ' The drawing label and the model entry, found by the handle text, are both
                ' changed so they stay in step.
                oSymbolProperty.UpadateItemID(IdenticalItemDetails.ObjectID, IdenticalItemDetails.ItemID)
                CType(oHydrawSystem.Components.ItembyNameID(IdenticalItemDetails.Handle), ComponentBase).Symbol.ItemID.Value = IdenticalItemDetails.ItemID
            End If
        End If

        ' Returned without the No1 suffix or assembly prefix that AssignNewItemIDToComponent adds.
        Return strNewItemID

    End Function

    ''AssignNewItemIDToHose is used to assign item id to hose
    Public Sub AssignNewItemIDToHose(ByRef oComp As Component, ByVal drgSetting As Settings, ByVal SymbolID As ObjectId)
        ' Hoses are numbered in their own series. Only hose-type components are scanned, using the
        ' hose prefix, start value, separator, count style and grouping flag from the settings.
        Dim oSymbolProperty As New HyDrawCAD_InsertSymbol.SymbolProperty(acDocument)
        Dim HosePrefix As String = drgSetting.HoseItemIDPrefix
        Dim strNewItemID As String = String.Empty
        Dim IdenticalItemDetails As New ItemIDObjectDetails
        'Find all the components of the passed component model and its identical objects
        Dim ItemCountList As SortedList
        ' Stays 0, so GetNewItemIDSeqNumAndCountForHose reserves no extra number.
        Dim SeqNumToExclude As Integer
        Dim ItemIDSeqNum As Integer
        Dim ItemIDCount As String
        ' Example: prefix "H", start value 1, and hoses "H1" and "H3" of other models with no
        ' grouping. 2 is the first gap, giving "H2".
        strNewItemID = GetItemIDForNewHose(oComp.ModelData("ModelCode").Value, drgSetting, HosePrefix, IdenticalItemDetails, ItemCountList, ItemIDSeqNum, ItemIDCount, SeqNumToExclude)
        ' The label is written before the model value; both get the same text.
        oSymbolProperty.UpadateItemID(SymbolID, strNewItemID)
        oComp.Symbol.ItemID.Value = strNewItemID
        ' When hoses are grouped, a single earlier hose of the same model code without a count has
        ' just been given count 1 or A. Both its label and model entry are updated to match.
        If Not IdenticalItemDetails.ObjectID.IsNull Then
            'update item id for identical component
            oSymbolProperty.UpadateItemID(IdenticalItemDetails.ObjectID, IdenticalItemDetails.ItemID)
            CType(oHydrawSystem.Components.ItembyNameID(IdenticalItemDetails.Handle), ComponentBase).Symbol.ItemID.Value = IdenticalItemDetails.ItemID
        End If
    End Sub

#End Region
#Region "System Accessory"

    ''AssignNewItemIDToSystemAccessory is used to assign item id to system accessory
    Public Sub AssignNewItemIDToSystemAccessory(ByRef SysAcc As Accessory, ByRef CompCodeISOPrefix As String, ByVal drgSetting As Settings, ByRef CompItemIDSeqNum As Integer, ByRef SystemAccessories As Accessories)
        Dim oSymbolProperty As New HyDrawCAD_InsertSymbol.SymbolProperty(acDocument)
        Dim strNewItemID As String = String.Empty
        ' Sequential IDs touch no symbol label here; only the model values change. The ID is
        ' recorded with SaveLastItemIDUsed after it is stored.
        If drgSetting.NamingStyle = Settings.EnumNamingStyle.Sequential Then
            strNewItemID = CUtility.GetNewItemID(acDocument)
            SysAcc.ItemID.Value = strNewItemID
            CUtility.SaveLastItemIDUsed(strNewItemID, acDocument)
        Else
            ' Same dot rule as for components; the ByRef prefix returns dotted.
            If drgSetting.NamingStyle = Settings.EnumNamingStyle.ISOPrefixBased Then
                If CompCodeISOPrefix.EndsWith(".") = False And CompCodeISOPrefix <> String.Empty Then
                    CompCodeISOPrefix = CompCodeISOPrefix & "."
                End If
            End If

            Dim IdenticalItemDetails As New ItemIDObjectDetails

            'Find all the components of the passed component model and its identical objects
            Dim ItemSeqNumberSortedList As New SortedList
            Dim ItemCountList As SortedList
            Dim ItemIDCount As String
            ' Scans only the system accessories of oHydrawSystem, filtered by component code when
            ' grouping by code. The start number is parsed from CUtility.GetNewItemID, and
            ' CompItemIDSeqNum receives the number chosen.
            strNewItemID = GetItemIDForNewSystemAccessory(SysAcc.ModelData("ModelCode").Value, drgSetting, CompCodeISOPrefix, IdenticalItemDetails, ItemCountList, CompItemIDSeqNum, ItemIDCount, ItemSeqNumberSortedList)
            SysAcc.ItemID.Value = strNewItemID
            ' The passed accessory and the entry in oHydrawSystem.Accessories under the same
            ' NameID are both set. Whichever one the caller holds then shows the new ID.
            oHydrawSystem.Accessories.Item(SysAcc.NameID).ItemID.Value = strNewItemID
            ' For system accessories the identical item is identified by Handle, which holds a
            ' NameID. ObjectID is never set for them, so it cannot be the test here.
            If Not IdenticalItemDetails.Handle Is Nothing Then
                If IdenticalItemDetails.Handle <> String.Empty Then
                    'update item id for identical sys accessory
                    Dim oSystemAccessory As Accessory = GetSystemAccessoryFromNameID(IdenticalItemDetails.Handle, SystemAccessories)
                    oSystemAccessory.ItemID.Value = IdenticalItemDetails.ItemID
                    oHydrawSystem.Accessories.Item(IdenticalItemDetails.Handle).ItemID.Value = IdenticalItemDetails.ItemID
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Linear search. The first accessory whose NameID matches wins, and Nothing comes back when
    ''' none does.
    ''' </summary>
    Private Function GetSystemAccessoryFromNameID(ByVal NameID As String, ByVal SystemAccessories As Accessories) As Accessory
        For Each oSysAcc As Accessory In SystemAccessories
            If oSysAcc.NameID = NameID Then
                Return oSysAcc
            End If
        Next
        Return Nothing
    End Function

#End Region
#Region "Component And System Accessory"

    ''AssignNewItemIDToComponent is used to assign item id to component
    Public Sub AssignNewItemIDToComponent(ByRef CompBase As ComponentBase, ByVal isEnvelope As Boolean, ByRef CompCodeISOPrefix As String, ByVal drgSetting As Settings, ByVal SymbolID As ObjectId, ByRef CompItemIDSeqNum As Integer, Optional ByVal ReplacedItemID As String = "")
        ' Unlike GetNewItemIDForComponent, this writes the ID to the symbol in the drawing and to
        ' CompBase. It always relabels an identical component that needs a count.
        Dim oSymbolProperty As New HyDrawCAD_InsertSymbol.SymbolProperty(acDocument)
        Dim strNewItemID As String = String.Empty
        If drgSetting.NamingStyle = Settings.EnumNamingStyle.Sequential Then
            strNewItemID = CUtility.GetNewItemID(acDocument)
            ' Envelopes show their ID as display text under the "ItemID" key; other symbols take
            ' it through UpadateItemID.
            If isEnvelope Then
                oSymbolProperty.UpdateEnvelopeDisplayText(SymbolID, "ItemID", strNewItemID)
            Else
                oSymbolProperty.UpadateItemID(SymbolID, strNewItemID)
            End If
            CompBase.Symbol.ItemID.Value = strNewItemID
            ' The ID just used is recorded with SaveLastItemIDUsed. The other naming styles skip
            ' this, since they derive numbers by scanning the drawing.
            CUtility.SaveLastItemIDUsed(strNewItemID, acDocument)
        Else
            If drgSetting.NamingStyle = Settings.EnumNamingStyle.ISOPrefixBased Then
                If CompCodeISOPrefix.EndsWith(".") = False And CompCodeISOPrefix <> String.Empty Then
                    CompCodeISOPrefix = CompCodeISOPrefix & "."
                End If
            End If

            Dim IdenticalItemDetails As New ItemIDObjectDetails

            'Find all the components of the passed component model and its identical objects
            Dim ItemSeqNumberSortedList As New SortedList
            Dim ItemCountList As SortedList
            Dim ItemIDCount As String
            ' CompItemIDSeqNum gets the chosen sequence number. Callers can pass it on to
            ' AssignNewItemIDToAccessories as the number the accessories must avoid.
            strNewItemID = GetItemIDForNewItem(CompBase.ModelData("ModelCode").Value, drgSetting, CompCodeISOPrefix, False, False, "", IdenticalItemDetails, ItemCountList, CompItemIDSeqNum, ItemIDCount, ItemSeqNumberSortedList)
            ' With DisplayItemIDAsNo1, a component that has accessories takes the first sub-item
            ' suffix itself. "12" becomes "12-A" for alphabetic count with a dash, "12.1" for
            ' numeric with a dot, or "121" numeric with no separator.
            ' GetCompIDforAccessoryFromCompITemID strips this suffix again when accessories are
            ' numbered, and 1 is reserved for it there.
            If drgSetting.DisplayItemIDAsNo1 And CompBase.Accessories.Count > 0 Then
                If drgSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.Count_Alphabetic Then
                    If drgSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                        strNewItemID = strNewItemID & "-A"
                    ElseIf drgSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                        strNewItemID = strNewItemID & ".A"
                    Else
                        strNewItemID = strNewItemID & "A"
                    End If
                Else
                    If drgSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                        strNewItemID = strNewItemID & "-1"
                    ElseIf drgSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                        strNewItemID = strNewItemID & ".1"
                    Else
                        strNewItemID = strNewItemID & "1"
                    End If
                End If
            End If

            ' On replace, GetNewIDForReplacedItem keeps the old ID when its sequence number
            ' matches the new one, or when neither carries a count.
            If ReplacedItemID <> String.Empty Then
                strNewItemID = GetNewIDForReplacedItem(drgSetting, strNewItemID, ReplacedItemID)

            End If

            Dim sAssemblyID As String = String.Empty
            ' AssemblyID may be absent on the symbol, in which case no assembly prefix is shown.
            If Not CompBase.Symbol.AssemblyID Is Nothing Then
                sAssemblyID = CompBase.Symbol.AssemblyID.Value
            End If
            ' The assembly prefix uses the opposite separator to the item ID setting. With Dot,
            ' assembly "A2" and ID "P.5" show as "A2-P.5"; otherwise a dot joins them. Only the
            ' label carries the prefix.
            If drgSetting.DisplayAssemblyID And sAssemblyID <> String.Empty Then
                Dim sItemIDValue As String
                If drgSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                    sItemIDValue = sAssemblyID & "-" & strNewItemID
                Else
                    sItemIDValue = sAssemblyID & "." & strNewItemID
                End If
                If isEnvelope Then
                    oSymbolProperty.UpdateEnvelopeDisplayText(SymbolID, "ItemID", sItemIDValue)
                Else
                    oSymbolProperty.UpadateItemID(SymbolID, sItemIDValue)
                End If
                ' Writes back the same assembly value read above.
                CompBase.Symbol.AssemblyID.Value = sAssemblyID
            Else
                If isEnvelope Then
                    oSymbolProperty.UpdateEnvelopeDisplayText(SymbolID, "ItemID", strNewItemID)
                Else
                    oSymbolProperty.UpadateItemID(SymbolID, strNewItemID)
                End If
            End If

            ' The model keeps the bare ID even when the label shows an assembly prefix.
            CompBase.Symbol.ItemID.Value = strNewItemID

            ' Same rule as in GetNewItemIDForComponent: a single earlier identical item without a
            ' count now has count 1 or A and must be relabelled. Its own assembly ID, not this
            ' component's, decides its label prefix.
            If Not IdenticalItemDetails.ObjectID.IsNull Then
                'update item id for identical component
                If isEnvelope Then
                    ' Envelopes and components live in separate collections, so the lookup by
                    ' handle text must use the one matching isEnvelope.
                    If CType(oHydrawSystem.Envelopes.ItembyNameID(IdenticalItemDetails.Handle), ComponentBase).Symbol.AssemblyID Is Nothing = False Then
                        sAssemblyID = CType(oHydrawSystem.Envelopes.ItembyNameID(IdenticalItemDetails.Handle), ComponentBase).Symbol.AssemblyID.Value
                    Else
                        sAssemblyID = String.Empty
                    End If
                    ' The bare ID is written first. When an assembly prefix applies, the branch
                    ' below overwrites the label with the prefixed text.
                    oSymbolProperty.UpdateEnvelopeDisplayText(IdenticalItemDetails.ObjectID, "ItemID", IdenticalItemDetails.ItemID)
                Else
                    If CType(oHydrawSystem.Components.ItembyNameID(IdenticalItemDetails.Handle), ComponentBase).Symbol.AssemblyID Is Nothing = False Then
                        sAssemblyID = CType(oHydrawSystem.Components.ItembyNameID(IdenticalItemDetails.Handle), ComponentBase).Symbol.AssemblyID.Value
                    Else
                        sAssemblyID = String.Empty
                    End If
                    oSymbolProperty.UpadateItemID(IdenticalItemDetails.ObjectID, IdenticalItemDetails.ItemID)
                End If
                ' Same separator swap as above, now with the identical item's assembly ID.
                If drgSetting.DisplayAssemblyID And sAssemblyID <> String.Empty Then
                    Dim sItemIDValue As String
                    If drgSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                        sItemIDValue = sAssemblyID & "-" & IdenticalItemDetails.ItemID
                    Else
                        sItemIDValue = sAssemblyID & "." & IdenticalItemDetails.ItemID
                    End If
                    If isEnvelope Then
                        oSymbolProperty.UpdateEnvelopeDisplayText(IdenticalItemDetails.ObjectID, "ItemID", sItemIDValue)
                        CType(oHydrawSystem.Envelopes.ItembyNameID(IdenticalItemDetails.Handle), ComponentBase).Symbol.ItemID.Value = IdenticalItemDetails.ItemID
                        If CType(oHydrawSystem.Envelopes.ItembyNameID(IdenticalItemDetails.Handle), ComponentBase).Symbol.AssemblyID Is Nothing = False Then
                            sAssemblyID = CType(oHydrawSystem.Envelopes.ItembyNameID(IdenticalItemDetails.Handle), ComponentBase).Symbol.AssemblyID.Value
                        Else
                            sAssemblyID = String.Empty
                        End If
                    Else
                        ' The identical component's AssemblyID is written back with the value read
                        ' from it.
                        oSymbolProperty.UpadateItemID(IdenticalItemDetails.ObjectID, sItemIDValue)
                        CType(oHydrawSystem.Components.ItembyNameID(IdenticalItemDetails.Handle), ComponentBase).Symbol.ItemID.Value = IdenticalItemDetails.ItemID
                        If CType(oHydrawSystem.Components.ItembyNameID(IdenticalItemDetails.Handle), ComponentBase).Symbol.AssemblyID Is Nothing = False Then
                            CType(oHydrawSystem.Components.ItembyNameID(IdenticalItemDetails.Handle), ComponentBase).Symbol.AssemblyID.Value = sAssemblyID
                        End If
                    End If
                Else
                    ' Without an assembly prefix, both the label and the model ItemID of the
                    ' identical item get the rewritten ID.
                    If isEnvelope Then
                        oSymbolProperty.UpdateEnvelopeDisplayText(IdenticalItemDetails.ObjectID, "ItemID", IdenticalItemDetails.ItemID)
                        CType(oHydrawSystem.Envelopes.ItembyNameID(IdenticalItemDetails.Handle), ComponentBase).Symbol.ItemID.Value = IdenticalItemDetails.ItemID
                    Else
                        oSymbolProperty.UpadateItemID(IdenticalItemDetails.ObjectID, IdenticalItemDetails.ItemID)
                        CType(oHydrawSystem.Components.ItembyNameID(IdenticalItemDetails.Handle), ComponentBase).Symbol.ItemID.Value = IdenticalItemDetails.ItemID
                    End If
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Maps 1..26 to "A".."Z". Above 26 it prefixes one "A" per extra 26, so 27 gives "AA", 28
    ''' gives "AB" and 53 gives "AAA". Callers pass i + 1, so Index starts at 1.
    ''' </summary>
    Private Function GetSuffixChar(ByVal Index As Integer) As String
        If Index <= 26 Then
            Return Chr(64 + Index).ToString
        Else
            Return "A" & GetSuffixChar(Index - 26)
        End If
    End Function

    ''AssignNewItemIDToAccessories is used to assign item id to component accessories
    Public Sub AssignNewItemIDToAccessories(ByRef HydAccessories As Accessories, ByRef CompCodeISOPrefix As String, ByVal isComponentAccessory As Boolean, ByVal ComponentModelCode As String, ByVal CompItemIDSeqNum As Integer, ByVal CompItemID As String, ByVal DRGSetting As Settings, ByVal SymbolID As ObjectId, Optional ByVal ItemWithQMarkOnly As Boolean = False)
        ' Numbers the accessories of one symbol in HydAccessories. Each ID goes to the list and
        ' the accessory label, and to a balloon when DisplayAccessoryItemID is on; identical
        ' accessories on other symbols are relabelled. Sequential or fetch-from-accessory mode
        ' takes IDs one by one. Otherwise each accessory goes through GetItemIDForNewItem, or
        ' GetItemIDForNewCompSubItemAccessory when accessory IDs follow the component ID, while a
        ' local reserved-number list keeps accessories in this call from sharing numbers.
        Dim oSymbolProperty As New HyDrawCAD_InsertSymbol.SymbolProperty(acDocument)
        oSymbolProperty.CommandInProgress = CommandInProgress
        Dim strItemIDOfAccessory As String
        Dim IsEnvelop As Boolean = False
        ' Envelope accessories use the UpdateEnvelope…/DrawEnvelope… calls throughout; everything
        ' else uses the component versions.
        If oSymbolProperty.IsEnvelope(SymbolID) Then
            IsEnvelop = True
        End If
        ' The model object for this symbol. It is passed as Comp so the per-component scan treats
        ' this symbol's accessories as siblings even when its ID or model code does not match.
        Dim oCompObj = oHydrawSystem.GetItembyID(SymbolID.Handle.Value)
        Dim sAssemblyID As String = ""
        Dim sDot As String = "."
        ' Assembly prefix for accessory labels, with the same separator swap as for components: a
        ' Dot setting joins with "-", anything else with ".".
        If DRGSetting.DisplayAssemblyID Then
            sAssemblyID = oSymbolProperty.GetAssemblyID(SymbolID)
            If DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                sDot = "-"
            End If
        End If
        ' Decides whether balloons use the subsystem-child drawing calls. It is recomputed later
        ' when an identical accessory on another symbol is relabelled.
        Dim ischildentity As Boolean = oSymbolProperty.IsChildEntity(SymbolID)
        Dim IncludeAccessoryItemID As Boolean = DRGSetting.DisplayAccessoryItemID
        ' Sequential style, or manual numbering while HyDrawObjectsManager.FetchFromAccessory is
        ' set, bypasses the scan-and-fill numbering entirely.
        If DRGSetting.NamingStyle = Settings.EnumNamingStyle.Sequential Or (DRGSetting.AutomaticNumbering = False And HyDrawObjectsManager.FetchFromAccessory) Then
            If DRGSetting.DisplayAccessoryItemIDAsPerComponent = False Then
                For i = 0 To HydAccessories.Count - 1
                    Dim oAccessory As Accessory = HydAccessories.Item(i)
                    ' With ItemWithQMarkOnly, only accessories still showing "?" or nothing are
                    ' renumbered and the rest keep their IDs. When it is False, every accessory is
                    ' renumbered.
                    If Not ItemWithQMarkOnly Or oAccessory.ItemID.Value.ToString = "?" Or oAccessory.ItemID.Value.ToString = "" Then
                        strItemIDOfAccessory = CUtility.GetNewItemID(acDocument)
                        If IsEnvelop = True Then
                            ' The assembly prefix is added only when both it and the new ID are
                            ' non-empty.
                            If sAssemblyID <> "" And strItemIDOfAccessory <> "" Then
                                oSymbolProperty.UpdateEnvelopeAccessoryID(SymbolID, oAccessory.NameID, sAssemblyID & sDot & strItemIDOfAccessory, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, i)
                            Else
                                oSymbolProperty.UpdateEnvelopeAccessoryID(SymbolID, oAccessory.NameID, strItemIDOfAccessory, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, i)
                            End If
                            ' Balloons are drawn only when accessory IDs are displayed. The label
                            ' update above runs either way, with IncludeAccessoryItemID passed
                            ' along.
                            If IncludeAccessoryItemID Then
                                If ischildentity Then
                                    oSymbolProperty.DrawEnvelopeAccssryBalloonForChild(SymbolID, oAccessory.NameID, DRGSetting.AccessoryBalloonType)
                                Else
                                    oSymbolProperty.DrawEnvelopeAccssryBalloon(SymbolID, oAccessory.NameID, DRGSetting.AccessoryBalloonType)
                                End If
                            End If
                        Else
                            If sAssemblyID <> "" And strItemIDOfAccessory <> "" Then
                                oSymbolProperty.UpdateAccessoryItemID(SymbolID, oAccessory.NameID, sAssemblyID & sDot & strItemIDOfAccessory, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, i)
                            Else
                                oSymbolProperty.UpdateAccessoryItemID(SymbolID, oAccessory.NameID, strItemIDOfAccessory, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, i)
                            End If
                            If IncludeAccessoryItemID Then
                                If ischildentity Then
                                    oSymbolProperty.DrawAccssryBalloonForSubsystemChild(SymbolID, oAccessory.NameID, DRGSetting.AccessoryBalloonType)
                                Else
                                    oSymbolProperty.DrawAccssryBalloon(SymbolID, oAccessory.NameID, DRGSetting.AccessoryBalloonType, False)
                                End If
                            End If
                        End If
                        ' List entry and local reference are both set, then the ID is recorded
                        ' with SaveLastItemIDUsed.
                        oAccessory.ItemID.Value = strItemIDOfAccessory
                        HydAccessories.Item(i).ItemID.Value = strItemIDOfAccessory
                        CUtility.SaveLastItemIDUsed(strItemIDOfAccessory, acDocument)
                    End If
                Next
            Else '-----------For Accy item id as per component--------
                ' Per-component mode: each accessory ID is the component's current label plus its
                ' position, so the label is read back from the drawing rather than the model.
                Dim strCompItemID As String = String.Empty
                If IsEnvelop = True Then
                    strCompItemID = oSymbolProperty.GetEnvelopeItemID(SymbolID)
                Else
                    strCompItemID = oSymbolProperty.GetItemID(SymbolID)
                End If

                For i = 0 To HydAccessories.Count - 1
                    Dim strAccID As String = String.Empty
                    ' Numeric counts give "12-1", "12-2"… with a dash, or "12.1"… with a dot. With
                    ' no separator neither branch matches and strAccID stays empty.
                    If DRGSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.Count_Numeric Then
                        If DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                            strAccID = strCompItemID & "-" & CStr(i + 1)
                        ElseIf DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                            strAccID = strCompItemID & "." & CStr(i + 1)
                        End If
                    Else
                        ' Alphabetic counts use GetSuffixChar, so the third accessory of "12"
                        ' becomes "12-C", "12.C" or "12C", depending on the separator.
                        If DRGSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.Count_Alphabetic Then
                            If DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                                strAccID = strCompItemID & "-" & GetSuffixChar(i + 1)
                            ElseIf DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                                strAccID = strCompItemID & "." & GetSuffixChar(i + 1)
                            Else
                                strAccID = strCompItemID & GetSuffixChar(i + 1)
                            End If
                        ElseIf DRGSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.Count_Aplhanumeric Then
                            strAccID = strCompItemID
                        End If
                    End If
                    ' Every accessory is renumbered here; ItemWithQMarkOnly is not consulted in
                    ' this branch.
                    HydAccessories.Item(i).ItemID.Value = strAccID.Trim

                    ' SaveLastItemIDUsed records the component's ID, not the accessory's, and only
                    ' when labels are displayed.
                    If DRGSetting.DisplayAccessoryItemID Then
                        oSymbolProperty.AddAccessoryItemIDText(SymbolID, i, strAccID.Trim, DRGSetting.ItemIDTextSize, True)
                        'For rev 4.0 part list issue
                        CUtility.SaveLastItemIDUsed(strCompItemID, acDocument)
                    End If
                Next
            End If
        Else
            ' Scan-and-fill numbering. Accessories share the component number series, except when
            ' IDs follow the component, where numbering restarts at 1 within it.
            If DRGSetting.NamingStyle = Settings.EnumNamingStyle.ISOPrefixBased Then
                If CompCodeISOPrefix.EndsWith(".") = False And CompCodeISOPrefix <> String.Empty Then
                    CompCodeISOPrefix = CompCodeISOPrefix & "."
                End If
            End If

            Dim IdenticalItemDetails As ItemIDObjectDetails
            ' Holds model codes already numbered in this call. Identical accessories later in the
            ' list are numbered by the inner loop and must not be numbered again.
            Dim ItemSeqNumCollection As Collection = New Collection
            Dim ItemIDCount As String = String.Empty
            Dim ItemIDSeqNum As Integer
            Dim ItemCountList As SortedList
            ' Reserved numbers passed as SeqNumToExclude. Each number handed out below is added,
            ' so a number taken earlier in this call stays reserved for the next accessory.
            Dim ItemSeqNumberSortedList As SortedList = New SortedList
            ' The component's own number is reserved so its accessories skip it: component 7 with
            ' 1–6 in use makes the next accessory take 8, not 7. This is not done when IDs follow
            ' the component, since numbers there count within it.
            If CompItemIDSeqNum > 0 And DRGSetting.DisplayAccessoryItemIDAsPerComponent = False Then
                ItemSeqNumberSortedList.Add(CompItemIDSeqNum, CompItemIDSeqNum)
            End If
            ' With DisplayItemIDAsNo1 the component itself carries sub-item 1 (see
            ' AssignNewItemIDToComponent), so 1 is reserved.
            If DRGSetting.DisplayItemIDAsNo1 And Not ItemSeqNumberSortedList.ContainsKey(1) Then
                ItemSeqNumberSortedList.Add(1, 1)
            End If


            ' With GroupByComponentCode, each component code keeps its own reserved list, keyed by
            ' code, so accessories of different codes are numbered in separate series.
            Dim ItemCountListNew As New Collection
            If DRGSetting.GroupByComponentCode = True Then
                ' The first list is filed under the incoming prefix; later lookups use the
                ' accessory's own ComponentCode.
                ItemCountListNew.Add(ItemSeqNumberSortedList, CompCodeISOPrefix)
            End If
            For i = 0 To HydAccessories.Count - 1
                Dim oAccessory As Accessory = HydAccessories.Item(i)
                If Not ItemWithQMarkOnly Or oAccessory.ItemID.Value.ToString = "?" Or oAccessory.ItemID.Value.ToString = "" Then
                    '#Added for ManagAcc
                    IdenticalItemDetails = New ItemIDObjectDetails
                    '#End
                    Dim sModelCode As String = oAccessory.ModelData("ModelCode").Value
                    ' A fresh IdenticalItemDetails was made just above, so a match found for one
                    ' accessory is never applied to the next. Accessories whose model code was
                    ' numbered earlier in this call are skipped.
                    If Not ItemSeqNumCollection.Contains(sModelCode) Then
                        If DRGSetting.GroupByComponentCode = True Then
                            ' The ByRef prefix is replaced with this accessory's component code.
                            ' The ID is built from it, and the caller ends up with the last code
                            ' used.
                            CompCodeISOPrefix = oAccessory.ComponentCode
                            If ItemCountListNew.Contains(CompCodeISOPrefix) Then
                                ItemSeqNumberSortedList = ItemCountListNew.Item(CompCodeISOPrefix)
                            Else
                                ItemSeqNumberSortedList = New SortedList
                            End If
                        End If
                        If DRGSetting.DisplayAccessoryItemIDAsPerComponent = False Then
                            ' ForAccessory True lets the scan report an existing accessory of the
                            ' same model code as the identical item. ItemIDSeqNum and ItemIDCount
                            ' come back for the grouping loop below.
                            strItemIDOfAccessory = GetItemIDForNewItem(sModelCode, DRGSetting, CompCodeISOPrefix, True, isComponentAccessory, ComponentModelCode, IdenticalItemDetails, ItemCountList, ItemIDSeqNum, ItemIDCount, ItemSeqNumberSortedList)

                        Else
                            Dim CompIDForAccry As String
                            ' The component ID without the No1 suffix, e.g. "12-1" back to "12",
                            ' is the base the accessory ID is built on.
                            CompIDForAccry = GetCompIDforAccessoryFromCompITemID(DRGSetting, CompItemID)

                            ' Scans only accessories of components with the same model code and
                            ' base ID, plus this symbol's own, and numbers from 1. With existing
                            ' "12-1" and "12-2" under base "12", dash separators and no prefix,
                            ' the new one is "12-3".
                            strItemIDOfAccessory = GetItemIDForNewCompSubItemAccessory(sModelCode, CompIDForAccry, DRGSetting, CompCodeISOPrefix, True, isComponentAccessory, oCompObj, ComponentModelCode, IdenticalItemDetails, ItemCountList, ItemIDSeqNum, ItemIDCount, ItemSeqNumberSortedList)
                        End If

                        ' Records the number just used, so the next accessory of another model
                        ' code in this call does not get it again.
                        If Not ItemSeqNumberSortedList.ContainsKey(ItemIDSeqNum) Then
                            ItemSeqNumberSortedList.Add(ItemIDSeqNum, ItemIDSeqNum)
                        End If
                        ' A list created for a new component code is filed so later accessories of
                        ' that code reuse it.
                        If DRGSetting.GroupByComponentCode = True And Not ItemCountListNew.Contains(CompCodeISOPrefix) Then
                            ItemCountListNew.Add(ItemSeqNumberSortedList, CompCodeISOPrefix)
                        End If

                        ' Same label and balloon writes as the sequential branch, now for the
                        ' computed ID.
                        If IsEnvelop = True Then
                            If sAssemblyID <> "" And strItemIDOfAccessory <> "" Then
                                oSymbolProperty.UpdateEnvelopeAccessoryID(SymbolID, oAccessory.NameID, sAssemblyID & sDot & strItemIDOfAccessory, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, i)
                            Else
                                oSymbolProperty.UpdateEnvelopeAccessoryID(SymbolID, oAccessory.NameID, strItemIDOfAccessory, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, i)
                            End If
                            If IncludeAccessoryItemID Then
                                If ischildentity Then
                                    oSymbolProperty.DrawEnvelopeAccssryBalloonForChild(SymbolID, oAccessory.NameID, DRGSetting.AccessoryBalloonType)
                                Else
                                    oSymbolProperty.DrawEnvelopeAccssryBalloon(SymbolID, oAccessory.NameID, DRGSetting.AccessoryBalloonType)
                                End If
                            End If
                        Else
                            If sAssemblyID <> "" And strItemIDOfAccessory <> "" Then
                                oSymbolProperty.UpdateAccessoryItemID(SymbolID, oAccessory.NameID, sAssemblyID & sDot & strItemIDOfAccessory, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, i)
                            Else
                                oSymbolProperty.UpdateAccessoryItemID(SymbolID, oAccessory.NameID, strItemIDOfAccessory, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, i)
                            End If
                            If IncludeAccessoryItemID Then
                                If ischildentity Then
                                    oSymbolProperty.DrawAccssryBalloonForSubsystemChild(SymbolID, oAccessory.NameID, DRGSetting.AccessoryBalloonType)
                                Else
                                    oSymbolProperty.DrawAccssryBalloon(SymbolID, oAccessory.NameID, DRGSetting.AccessoryBalloonType, False)
                                End If
                            End If
                        End If
                        ' The computed ID goes into the list; the grouping loop below may
                        ' overwrite it with a counted form.
                        oAccessory.ItemID.Value = strItemIDOfAccessory
                        HydAccessories.Item(i).ItemID.Value = strItemIDOfAccessory

                        ' An existing accessory of the same model code without a count has been
                        ' rewritten to count 1 or A. Its label and balloon are redrawn on its own
                        ' symbol, found through IdenticalItemDetails.ObjectID and AccessoryID,
                        ' which is its NameID.
                        If Not IdenticalItemDetails.ObjectID.IsNull Then

                            ' The identical accessory may sit on a different symbol, so child
                            ' status is taken from that symbol.
                            ischildentity = oSymbolProperty.IsChildEntity(IdenticalItemDetails.ObjectID)
                            If IsEnvelop = True Then

                                If sAssemblyID <> "" And IdenticalItemDetails.ItemID <> "" Then
                                    oSymbolProperty.UpdateEnvelopeAccessoryID(IdenticalItemDetails.ObjectID, IdenticalItemDetails.AccessoryID, sAssemblyID & sDot & IdenticalItemDetails.ItemID, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, i)
                                Else
                                    oSymbolProperty.UpdateEnvelopeAccessoryID(IdenticalItemDetails.ObjectID, IdenticalItemDetails.AccessoryID, IdenticalItemDetails.ItemID, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, i)
                                End If
                                If IncludeAccessoryItemID Then
                                    If ischildentity Then
                                        oSymbolProperty.DrawEnvelopeAccssryBalloonForChild(IdenticalItemDetails.ObjectID, IdenticalItemDetails.AccessoryID, DRGSetting.AccessoryBalloonType)
                                    Else
                                        oSymbolProperty.DrawEnvelopeAccssryBalloon(IdenticalItemDetails.ObjectID, IdenticalItemDetails.AccessoryID, DRGSetting.AccessoryBalloonType)
                                    End If
                                End If
                            Else
                                If sAssemblyID <> "" And IdenticalItemDetails.ItemID <> "" Then
                                    oSymbolProperty.UpdateAccessoryItemID(IdenticalItemDetails.ObjectID, IdenticalItemDetails.AccessoryID, sAssemblyID & sDot & IdenticalItemDetails.ItemID, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, i)
                                Else
                                    oSymbolProperty.UpdateAccessoryItemID(IdenticalItemDetails.ObjectID, IdenticalItemDetails.AccessoryID, IdenticalItemDetails.ItemID, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, i)
                                End If
                                If IncludeAccessoryItemID Then
                                    If ischildentity Then
                                        oSymbolProperty.DrawAccssryBalloonForSubsystemChild(IdenticalItemDetails.ObjectID, IdenticalItemDetails.AccessoryID, DRGSetting.AccessoryBalloonType)
                                    Else
                                        oSymbolProperty.DrawAccssryBalloon(IdenticalItemDetails.ObjectID, IdenticalItemDetails.AccessoryID, DRGSetting.AccessoryBalloonType, False)
                                    End If
                                End If
                            End If
                            '#Added for ManagAcc
                            Dim oAccsry As New Accessory
                            ' The model accessory is found by NameID inside the owner, which is
                            ' looked up by handle text; envelopes and components use separate
                            ' collections.
                            If IsEnvelop = True Then
                                oAccsry = CType(oHydrawSystem.Envelopes.ItembyNameID(IdenticalItemDetails.Handle), ComponentBase).Accessories.Item(IdenticalItemDetails.AccessoryID)
                            Else
                                oAccsry = CType(oHydrawSystem.Components.ItembyNameID(IdenticalItemDetails.Handle), ComponentBase).Accessories.Item(IdenticalItemDetails.AccessoryID)
                            End If
                            oAccsry.ItemID.Value = IdenticalItemDetails.ItemID

                            ' When the identical accessory belongs to this same symbol, the list
                            ' being numbered gets the rewritten ID as well.
                            If IdenticalItemDetails.Handle = SymbolID.Handle.Value Then
                                HydAccessories.Item(IdenticalItemDetails.AccessoryID).ItemID.Value = IdenticalItemDetails.ItemID
                            End If
                            ' The owner's accessory data is written back to its entity inside a
                            ' transaction. Any failure aborts it and is swallowed, leaving only
                            ' the model and label changes in place.
                            Dim oTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = acDocument.Database.TransactionManager.StartTransaction
                            Try
                                Dim oEnt As Entity = oTrans.GetObject(IdenticalItemDetails.ObjectID, OpenMode.ForRead)
                                If IsEnvelop = True Then
                                    oSymbolProperty.SaveEnvelopeAccessories(oEnt, CType(oHydrawSystem.Envelopes.ItembyNameID(IdenticalItemDetails.Handle), ComponentBase).Accessories)
                                Else
                                    oSymbolProperty.SaveAccessories(oEnt, CType(oHydrawSystem.Components.ItembyNameID(IdenticalItemDetails.Handle), ComponentBase).Accessories)
                                End If

                                oTrans.Commit()
                            Catch ex As Exception
                                oTrans.Abort()
                            Finally
                                oTrans.Dispose()
                            End Try
                        End If


                        ' With grouping, every later accessory in this list with the same model
                        ' code gets the same sequence number and the next count. The model code is
                        ' recorded so the outer loop skips those accessories.
                        If DRGSetting.CompGroupIdenticalItems Then
                            If sModelCode <> String.Empty Then
                                ItemSeqNumCollection.Add(sModelCode, sModelCode)
                            End If
                            For j As Integer = i + 1 To HydAccessories.Count - 1
                                If HydAccessories.Item(j).ModelData("ModelCode").Value = sModelCode And sModelCode <> String.Empty Then
                                    ' A non-empty count list means counts are already in use for
                                    ' this number, in the drawing or from earlier passes of this
                                    ' loop, so the next free count is taken.
                                    If ItemCountList.Count > 0 Then
                                        ' The current count is marked used, then the next free one
                                        ' is chosen. With the alphanumeric count style the same
                                        ' count is reused.
                                        If DRGSetting.CompGroupIdenticalItems And Not DRGSetting.ComponentItemIDCount = Settings.EnumItemIDCount.Count_Aplhanumeric Then
                                            AddToCountList(ItemCountList, ItemIDCount)
                                            ItemIDCount = GetCountFromItemCountList(ItemCountList, DRGSetting, False)
                                        End If
                                        ' The sequence number as text. With per-component
                                        ' alphabetic counts it becomes a letter, 3 giving "C".
                                        Dim strTempItemID As String = ItemIDSeqNum
                                        If DRGSetting.DisplayAccessoryItemIDAsPerComponent And DRGSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.Count_Alphabetic Then
                                            strTempItemID = Chr(strTempItemID + 64)
                                        End If
                                        strItemIDOfAccessory = GetItemIDValue(CompCodeISOPrefix, strTempItemID, ItemIDCount, DRGSetting.ComponentItemIDSeparator, DRGSetting.CompGroupIdenticalItems)

                                        If DRGSetting.DisplayAccessoryItemIDAsPerComponent Then
                                            ' Per-component mode puts the count-stripped component
                                            ' ID in front, so "12" and "C-2" give "12-C-2" with
                                            ' dash separators.
                                            strItemIDOfAccessory = GetAccessoryIDAsSubItemOfComponent(DRGSetting, CompItemID, strItemIDOfAccessory)
                                        End If

                                        HydAccessories.Item(j).ItemID.Value = strItemIDOfAccessory
                                        If IsEnvelop = True Then
                                            If sAssemblyID <> "" And strItemIDOfAccessory <> "" Then
                                                oSymbolProperty.UpdateEnvelopeAccessoryID(SymbolID, HydAccessories.Item(j).NameID, sAssemblyID & sDot & strItemIDOfAccessory, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, j)
                                            Else
                                                oSymbolProperty.UpdateEnvelopeAccessoryID(SymbolID, HydAccessories.Item(j).NameID, strItemIDOfAccessory, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, j)
                                            End If
                                            If IncludeAccessoryItemID Then
                                                If ischildentity Then
                                                    oSymbolProperty.DrawEnvelopeAccssryBalloonForChild(SymbolID, HydAccessories.Item(j).NameID, DRGSetting.AccessoryBalloonType)
                                                Else
                                                    oSymbolProperty.DrawEnvelopeAccssryBalloon(SymbolID, HydAccessories.Item(j).NameID, DRGSetting.AccessoryBalloonType)
                                                End If
                                            End If
                                        Else
                                            If sAssemblyID <> "" And strItemIDOfAccessory <> "" Then
                                                oSymbolProperty.UpdateAccessoryItemID(SymbolID, HydAccessories.Item(j).NameID, sAssemblyID & sDot & strItemIDOfAccessory, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, j)
                                            Else
                                                oSymbolProperty.UpdateAccessoryItemID(SymbolID, HydAccessories.Item(j).NameID, strItemIDOfAccessory, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, j)
                                            End If
                                            If IncludeAccessoryItemID Then
                                                If ischildentity Then
                                                    oSymbolProperty.DrawAccssryBalloonForSubsystemChild(SymbolID, HydAccessories.Item(j).NameID, DRGSetting.AccessoryBalloonType)
                                                Else
                                                    oSymbolProperty.DrawAccssryBalloon(SymbolID, HydAccessories.Item(j).NameID, DRGSetting.AccessoryBalloonType, False)
                                                End If
                                            End If
                                        End If
                                        ' The count just used is recorded, so the next duplicate
                                        ' moves on to the following count.
                                        AddToCountList(ItemCountList, ItemIDCount)
                                    Else
                                        ' No counts yet: the first two copies in this list become
                                        ' counts 1 and 2, or A and B for AlphaSequential. With
                                        ' DotBased, prefix "V", number 4 and a dot component
                                        ' separator, the current accessory becomes "V4.1" and
                                        ' accessory j becomes "V4.2". Other styles leave both
                                        ' counts empty.
                                        Dim strItemIDCount1 As String = String.Empty
                                        If DRGSetting.NamingStyle = Settings.EnumNamingStyle.AlphaSequential Then
                                            strItemIDCount1 = "A"
                                            ItemIDCount = "B"
                                        ElseIf DRGSetting.NamingStyle = Settings.EnumNamingStyle.DotBased Or DRGSetting.NamingStyle = Settings.EnumNamingStyle.HyphenBased Then
                                            strItemIDCount1 = "1"
                                            ItemIDCount = "2"
                                        End If
                                        Dim strTempItemID As String = ItemIDSeqNum
                                        If DRGSetting.DisplayAccessoryItemIDAsPerComponent And DRGSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.Count_Alphabetic Then
                                            strTempItemID = Chr(strTempItemID + 64)
                                        End If
                                        strItemIDOfAccessory = GetItemIDValue(CompCodeISOPrefix, strTempItemID, strItemIDCount1, DRGSetting.ComponentItemIDSeparator, DRGSetting.CompGroupIdenticalItems)

                                        If DRGSetting.DisplayAccessoryItemIDAsPerComponent Then
                                            strItemIDOfAccessory = GetAccessoryIDAsSubItemOfComponent(DRGSetting, CompItemID, strItemIDOfAccessory)
                                        End If

                                        ' The ID written earlier for the current accessory is
                                        ' replaced by its counted form.
                                        oAccessory.ItemID.Value = strItemIDOfAccessory
                                        HydAccessories.Item(i).ItemID.Value = strItemIDOfAccessory

                                        If IsEnvelop = True Then
                                            If sAssemblyID <> "" And strItemIDOfAccessory <> "" Then
                                                oSymbolProperty.UpdateEnvelopeAccessoryID(SymbolID, oAccessory.NameID, sAssemblyID & sDot & strItemIDOfAccessory, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, i)
                                            Else
                                                oSymbolProperty.UpdateEnvelopeAccessoryID(SymbolID, oAccessory.NameID, strItemIDOfAccessory, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, i)
                                            End If
                                            If IncludeAccessoryItemID Then
                                                If ischildentity Then
                                                    oSymbolProperty.DrawEnvelopeAccssryBalloonForChild(SymbolID, oAccessory.NameID, DRGSetting.AccessoryBalloonType)
                                                Else
                                                    oSymbolProperty.DrawEnvelopeAccssryBalloon(SymbolID, oAccessory.NameID, DRGSetting.AccessoryBalloonType)
                                                End If
                                            End If
                                        Else
                                            If sAssemblyID <> "" And strItemIDOfAccessory <> "" Then
                                                oSymbolProperty.UpdateAccessoryItemID(SymbolID, oAccessory.NameID, sAssemblyID & sDot & strItemIDOfAccessory, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, i)
                                            Else
                                                oSymbolProperty.UpdateAccessoryItemID(SymbolID, oAccessory.NameID, strItemIDOfAccessory, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, i)
                                            End If
                                            If IncludeAccessoryItemID Then
                                                If ischildentity Then
                                                    oSymbolProperty.DrawAccssryBalloonForSubsystemChild(SymbolID, oAccessory.NameID, DRGSetting.AccessoryBalloonType)
                                                Else
                                                    oSymbolProperty.DrawAccssryBalloon(SymbolID, oAccessory.NameID, DRGSetting.AccessoryBalloonType, False)
                                                End If
                                            End If
                                        End If
                                        ' Accessory j gets count 2, or B, with the same number.
                                        strItemIDOfAccessory = GetItemIDValue(CompCodeISOPrefix, strTempItemID, ItemIDCount, DRGSetting.ComponentItemIDSeparator, DRGSetting.CompGroupIdenticalItems)

                                        If DRGSetting.DisplayAccessoryItemIDAsPerComponent Then
                                            strItemIDOfAccessory = GetAccessoryIDAsSubItemOfComponent(DRGSetting, CompItemID, strItemIDOfAccessory)
                                        End If

                                        HydAccessories.Item(j).ItemID.Value = strItemIDOfAccessory
                                        If IsEnvelop = True Then
                                            If sAssemblyID <> "" And strItemIDOfAccessory <> "" Then
                                                oSymbolProperty.UpdateEnvelopeAccessoryID(SymbolID, HydAccessories.Item(j).NameID, sAssemblyID & sDot & strItemIDOfAccessory, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, j)
                                            Else
                                                oSymbolProperty.UpdateEnvelopeAccessoryID(SymbolID, HydAccessories.Item(j).NameID, strItemIDOfAccessory, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, j)
                                            End If
                                            If IncludeAccessoryItemID Then
                                                If ischildentity Then
                                                    oSymbolProperty.DrawEnvelopeAccssryBalloonForChild(SymbolID, HydAccessories.Item(j).NameID, DRGSetting.AccessoryBalloonType)
                                                Else
                                                    oSymbolProperty.DrawEnvelopeAccssryBalloon(SymbolID, HydAccessories.Item(j).NameID, DRGSetting.AccessoryBalloonType)
                                                End If
                                            End If
                                        Else
                                            If sAssemblyID <> "" And strItemIDOfAccessory <> "" Then
                                                oSymbolProperty.UpdateAccessoryItemID(SymbolID, HydAccessories.Item(j).NameID, sAssemblyID & sDot & strItemIDOfAccessory, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, j)
                                            Else
                                                oSymbolProperty.UpdateAccessoryItemID(SymbolID, HydAccessories.Item(j).NameID, strItemIDOfAccessory, DRGSetting.ItemIDTextSize, IncludeAccessoryItemID, j)
                                            End If
                                            If IncludeAccessoryItemID Then
                                                If ischildentity Then
                                                    oSymbolProperty.DrawAccssryBalloonForSubsystemChild(SymbolID, HydAccessories.Item(j).NameID, DRGSetting.AccessoryBalloonType)
                                                Else
                                                    oSymbolProperty.DrawAccssryBalloon(SymbolID, HydAccessories.Item(j).NameID, DRGSetting.AccessoryBalloonType, False)
                                                End If
                                            End If
                                        End If
                                        ' Counts 1 and 2 are now taken, so a third identical
                                        ' accessory goes through the branch above and gets 3, or
                                        ' C.
                                        ItemCountList.Add(1, 1)
                                        ItemCountList.Add(2, 2)
                                    End If
                                End If

                            Next
                        End If
                    End If
                Else
                    ' An accessory kept as it is still holds a number. In per-component mode, the
                    ' part after the component ID is parsed and reserved, so "12-2" under "12"
                    ' reserves 2.
                    If DRGSetting.DisplayAccessoryItemIDAsPerComponent Then
                        Dim CompIDForAccry As String
                        CompIDForAccry = GetCompIDforAccessoryFromCompITemID(DRGSetting, CompItemID)
                        Dim newAccId As String = RemoveCompIDFromAccessoryItemID(oAccessory.ItemID.Value.ToString, CompIDForAccry, DRGSetting)
                        Dim accySeqNum As Integer = GetSequenceNoFromItemID(DRGSetting, newAccId, 0)
                        If Not ItemSeqNumberSortedList.ContainsKey(accySeqNum) Then
                            ItemSeqNumberSortedList.Add(accySeqNum, accySeqNum)
                        End If
                    End If
                End If

            Next
        End If

    End Sub

    ''' <summary>
    ''' Prefixes an accessory ID with its component's ID minus any group count. Component "V4.2"
    ''' (dot component separator, grouping on) and accessory "3" with a dash item separator give
    ''' "V4-3". An empty component ID leaves the accessory ID unchanged.
    ''' </summary>
    Private Function GetAccessoryIDAsSubItemOfComponent(ByVal DRGSetting As Settings, ByVal CompItemID As String, ByVal AccryItemID As String) As String
        If CompItemID <> String.Empty Then
            Dim strCompID As String = RemoveCountFromCompItemID(CompItemID, DRGSetting)
            If DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                AccryItemID = strCompID & "-" & AccryItemID
            ElseIf DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                AccryItemID = strCompID & "." & AccryItemID
            Else
                AccryItemID = strCompID & AccryItemID
            End If
        End If
        Return AccryItemID
    End Function

    ''' <summary>
    ''' Marks a count as used. Digits go in as numbers and letters through ConvertIDTextSeqNumber,
    ''' so "B" adds 2 and "AA" adds 27. Empty counts and counts already present are ignored.
    ''' </summary>
    Private Sub AddToCountList(ByRef ItemCountList As SortedList, ByVal ItemIDCount As String)
        If ItemIDCount <> String.Empty Then
            If IsNumeric(ItemIDCount) Then
                Dim iItemIDCount As Integer = ItemIDCount
                If Not ItemCountList.Contains(iItemIDCount) Then
                    ItemCountList.Add(iItemIDCount, iItemIDCount)
                End If
            Else
                Dim seqNo As Integer = ConvertIDTextSeqNumber(ItemIDCount)
                If Not ItemCountList.Contains(seqNo) Then
                    ItemCountList.Add(seqNo, seqNo)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Undoes the sub-item suffix that DisplayItemIDAsNo1 adds to a component ID: "12A" with no
    ''' separator gives "12", "P.12.1" with dots gives "P.12", and "12-1" with dashes gives "12".
    ''' Without that option, when the ID has no such separator, or after any error, the ID comes
    ''' back unchanged.
    ''' </summary>
    Public Shared Function GetCompIDforAccessoryFromCompITemID(ByVal DRGSetting As Settings, ByVal CompItemID As String) As String
        Try
            If CompItemID.Trim = String.Empty Then
                Return CompItemID
            ElseIf DRGSetting.DisplayItemIDAsNo1 = True Then
                If DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.None Then
                    If Not IsNumeric(CompItemID.Last) Then
                        Return CompItemID.Substring(0, CompItemID.Length - 1)
                    End If
                    Return CompItemID
                ElseIf DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                    If CompItemID.Contains(".") Then
                        Dim index As Integer = CompItemID.LastIndexOf(".")
                        Return CompItemID.Substring(0, index)
                    Else
                        Return CompItemID
                    End If
                ElseIf DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                    If CompItemID.Contains("-") Then
                        Dim index As Integer = CompItemID.LastIndexOf("-")
                        Return CompItemID.Substring(0, index)
                    Else
                        Return CompItemID
                    End If
                End If
            Else
                Return CompItemID
            End If
        Catch ex As Exception

        End Try
        Return CompItemID
    End Function

    ''' <summary>
    ''' Returns the longest all-numeric tail after dropping at least the first character: "V12"
    ''' gives "12", "AB7" gives "7" and "AB" gives an empty string. An input that is already numeric
    ''' comes back as it is.
    ''' </summary>
    Private Shared Function RemoveNonNumericCompCode(ByVal itemID As String) As String
        If IsNumeric(itemID) Then
            Return itemID
        End If
        For i As Integer = 1 To itemID.Length - 1
            Dim strItemID As String = itemID.Substring(i, itemID.Length - i)
            If IsNumeric(strItemID) Then
                Return strItemID
            End If
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Splits an ID whose count is a run of trailing letters: "12B" returns "12" with count 2.
    ''' Numeric IDs come back whole with count 0. An ID that does not end in letters, or is made
    ''' only of letters, gives an empty string.
    ''' </summary>
    Private Shared Function GetIDandCountForAlphabeticCountOption(ByVal ItemID As String, ByRef count As Integer) As String
        Dim decimalpart As Integer = 0
        count = 0
        If IsNumeric(ItemID) Then
            Return ItemID
        Else
            Dim alphaPart As String = String.Empty
            For i As Integer = ItemID.Length - 1 To 0 Step -1
                Dim strChar As String = ItemID.Substring(i, 1)
                ' Codes 65 to 122 take in upper and lower case letters and the few symbols between
                ' them. Only upper case yields counts 1 to 26 after subtracting 64.
                If Not IsNumeric(ItemID.Chars(i)) And Asc(strChar) >= 65 And Asc(strChar) <= 122 Then
                    alphaPart = strChar & alphaPart
                ElseIf alphaPart <> String.Empty Then
                    ' Two letters: the first letter counts 26 per step, so "AB" gives 1 × 26 + 2 =
                    ' 28 and "BA" gives 2 × 26 + 1 = 53.
                    If alphaPart.Length = 2 Then
                        Dim asciiNo As Integer = Asc(alphaPart.Substring(0, 1))
                        Dim roundUpNumber As Integer = asciiNo Mod 64
                        count = Asc(alphaPart.Substring(alphaPart.Length - 1, 1))
                        count = count - 64
                        count = (alphaPart.Length - 1) * 26 * roundUpNumber + count
                    ElseIf alphaPart.Length >= 3 Then
                        Dim asciiNo As Integer = Asc(alphaPart.Substring(1, 1))
                        Dim roundUpNumber As Integer = asciiNo Mod 64
                        count = Asc(alphaPart.Substring(alphaPart.Length - 1, 1))
                        count = count - 64
                        count = (alphaPart.Length - 2) * 26 * roundUpNumber + count + 676
                    Else
                        count = Asc(alphaPart)
                        count = count - 64
                    End If

                    ' The returned ID keeps everything up to and including the first non-letter
                    ' met from the end.
                    Return ItemID.Substring(0, i + 1)
                Else
                    Return String.Empty
                End If
            Next
        End If
        Return String.Empty

    End Function

    ''' <summary>
    ''' Parses a hose ID, with the prefix already removed, into its sequence number and count,
    ''' following the hose count style and separator. Alphabetic "12B" gives 12 and count 2; numeric
    ''' "12.3" with dots gives 12 and count 3. Returns -1 when no number can be found.
    ''' </summary>
    Private Shared Function GetSequenceNoFromHoseItemID(ByVal DRGSettings As Settings, ByVal itemID As String, ByRef count As Integer) As Integer
        Dim itemString As String = itemID
        If DRGSettings.HoseItemIDCount = Settings.EnumItemIDCount.Count_Alphabetic Then
            itemString = GetIDandCountForAlphabeticCountOption(itemID, count)
        ElseIf DRGSettings.HoseItemIDCount = Settings.EnumItemIDCount.Count_Numeric Then
            If DRGSettings.HoseItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                Dim index As Integer = itemID.LastIndexOf(".")
                ' A separator at position 0, or none at all, means no count, and the whole string
                ' is parsed.
                If index > 0 Then
                    count = CInt(itemID.Substring(index + 1, itemID.Length - (index + 1)))
                    itemString = itemID.Substring(0, index)
                Else
                    count = 0
                End If
            ElseIf DRGSettings.HoseItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                Dim index As Integer = itemID.LastIndexOf("-")
                If index > 0 Then
                    count = CInt(itemID.Substring(index + 1, itemID.Length - (index + 1)))
                    itemString = itemID.Substring(0, index)
                Else
                    count = 0
                End If
            End If
        End If

        ' Leading text left over, such as "H12", is reduced to its numeric tail.
        If Not IsNumeric(itemString) Then
            itemString = RemoveNonNumericCompCode(itemString)
        End If

        If IsNumeric(itemString) Then
            ' IsNumeric accepts a decimal such as "12.5"; the part before the last dot, 12, is
            ' then the number.
            If Not itemString.Contains(".") Then
                Return CInt(itemString)
            Else
                Dim index As Integer = itemString.LastIndexOf(".")
                Return CInt(itemString.Substring(0, index))
            End If
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Turns a component or accessory ID, with the prefix already removed, into a sequence number
    ''' and, through count, the identical-item count, following the naming style. The result drives
    ''' gap filling in FindNewItemSequenceNumber and identical-item tracking in
    ''' GetItemIDSeqNumberDetails.
    ''' </summary>
    Private Shared Function GetSequenceNoFromItemID(ByVal DRGSetting As Settings, ByVal itemID As String, ByRef count As Integer) As Integer
        Try
            Dim itemString As String = itemID
            Select Case DRGSetting.NamingStyle
                ' AlphaSequential: trailing letters are the count, so "12B" gives 12 and count 2.
                Case Settings.EnumNamingStyle.AlphaSequential
                    itemString = GetIDandCountForAlphabeticCountOption(itemID, count)
                ' DotBased and HyphenBased: the text after the last separator is the count, so
                ' "12.3" gives count 3 and leaves "12". A separator at position 0, or none, means
                ' count 0.
                Case Settings.EnumNamingStyle.DotBased
                    Dim index1 As Integer = itemID.LastIndexOf(".")
                    If index1 > 0 Then
                        count = CInt(itemID.Substring(index1 + 1, itemID.Length - (index1 + 1)))
                        itemString = itemID.Substring(0, index1)
                    Else
                        count = 0
                    End If
                Case Settings.EnumNamingStyle.HyphenBased
                    Dim index As Integer = itemID.LastIndexOf("-")
                    If index > 0 Then
                        count = CInt(itemID.Substring(index + 1, itemID.Length - (index + 1)))
                        itemString = itemID.Substring(0, index)
                    Else
                        count = 0
                    End If
                ' ISOPrefixBased never has a count. The number is the text after the last dot, so
                ' "P.12" gives 12, and non-numeric text is cleared.
                Case Settings.EnumNamingStyle.ISOPrefixBased
                    count = 0
                    Dim index As Integer = itemID.LastIndexOf(".")
                    If index > 0 Then
                        itemString = itemID.Substring(index + 1, itemID.Length - (index + 1))
                        If Not IsNumeric(itemString) Then
                            itemString = String.Empty
                        End If
                    Else
                        If Not IsNumeric(itemString) Then
                            itemString = String.Empty
                        End If
                    End If
                ' ISOPrefixFree with No1 (a component with accessories shown as its first sub-item)
                ' keeps only the component part. "12A" is cut at the first non-digit after the first
                ' character; "12-3" or "12.3" is cut at the first separator. Both give 12.
                Case Settings.EnumNamingStyle.ISOPrefixFree
                    'If the Accessory ID option is seleectd as per component 
                    'and the SEQ num option is having the componets ID in it then we need 
                    'to get the compID only without the Acc part of the ID.
                    'The Order of the acc as per componets ID will be independant of 
                    'the ISO prefix that is present in the comp ID.
                    If DRGSetting.DisplayItemIDAsNo1 Then
                        'Get the Acc part from the comp IDif present and remove to get only 
                        'the comp id

                        Dim strSep As String = String.Empty
                        If DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                            strSep = "-"
                        ElseIf DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                            strSep = "."
                        End If

                        If DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.None Then
                            For j As Integer = 1 To itemString.Length - 1
                                If Not IsNumeric(itemString.Substring(j, 1)) Then
                                    itemString = itemString.Substring(0, j)
                                    Exit For
                                End If

                            Next
                        Else

                            If itemString.Contains(strSep) Then
                                Dim index1 As Integer = itemString.IndexOf(strSep)
                                itemString = itemString.Substring(0, index1)
                            End If
                        End If

                    End If


            End Select

            ' If the text is still not numeric: with grouping by component code it is cut to its
            ' numeric tail ("V12" to 12). Otherwise, when the start value is letters, the letters
            ' are read as a base-26 number ("C" to 3, "AB" to 28).
            If Not IsNumeric(itemString) Then
                If DRGSetting.GroupByComponentCode Then
                    itemString = RemoveNonNumericCompCode(itemString)
                ElseIf Not IsNumeric(DRGSetting.CompItemIDStartWith) Then
                    itemString = ConvertIDTextSeqNumber(itemString)
                End If
            End If

            If IsNumeric(itemString) Then
                ' A decimal form such as "3.12" yields the part after the last dot, 12.
                If Not itemString.Contains(".") Then
                    Return CInt(itemString)
                Else
                    Dim index As Integer = itemString.LastIndexOf(".")
                    Return CInt(itemString.Substring(index + 1, itemString.Length - 1 - index))
                End If
            Else
                ' Anything else is read from its last dash or dot part by
                ' GetSequenceFromNonNumericItemID, which gives -1 when nothing works.
                Return GetSequenceFromNonNumericItemID(itemString)
            End If
        Catch ex As Exception

        End Try

        Dim parsedItemID As Integer
        If Integer.TryParse(itemID, parsedItemID) Then
            Return parsedItemID
        End If
        Return -1

    End Function

    ''' <summary>
    ''' Fallback for IDs that are not plain numbers. The part after the last dash, or after the last
    ''' dot when no dash follows it, is read as a number or as a single upper-case letter's
    ''' position, so "X-C" gives 3 and "X.7" gives 7. An ID with neither separator is read by its
    ''' first character, "C…" giving 3. An empty ID, or any other first character, gives -1.
    ''' </summary>
    Private Shared Function GetSequenceFromNonNumericItemID(ByVal item As String) As String
        If item <> "" Then
            If Not item.Contains(".") Then
                If item.Contains("-") Then
                    Return GetSequence(item, "-")
                Else
                    If Asc(item) >= 65 And Asc(item) <= 90 Then
                        Return Asc(item) - 64
                    Else
                        Return -1
                    End If
                End If
            Else
                If item.LastIndexOf("-") > item.LastIndexOf(".") Then
                    If item.Contains("-") Then
                        Return GetSequence(item, "-")
                    Else
                        Return GetSequence(item, ".")
                    End If
                Else
                    'take the seq num between last two dots
                    Return GetSequence(item, ".")
                End If
            End If
        Else
            Return -1
        End If

    End Function

    ''' <summary>
    ''' Reads the text after the last occurrence of Seperator. A leading upper-case letter gives its
    ''' position ("AB-D" gives 4); otherwise the text itself is converted to the Integer result
    ''' ("AB-12" gives 12).
    ''' </summary>
    Private Shared Function GetSequence(ByVal item As String, ByVal Seperator As String) As Integer

        Dim index As Integer = item.LastIndexOf(Seperator)
        Dim secPart As String = item.Substring(index + 1, item.Length - 1 - index)
        If Asc(secPart) >= 65 And Asc(secPart) <= 90 Then
            Return Asc(secPart) - 64
        Else
            Return secPart
        End If
    End Function


    ''' <summary>
    ''' Formats prefix, sequence number and count from GetNewItemIDSeqNumAndCount, with no reserved
    ''' numbers. Grouped with a count and a dash separator, "V", 4 and 2 give "V4-2". Otherwise
    ''' ISOPrefixBased inserts a dot ("P" and 4 give "P.4"), and other styles join prefix and number
    ''' directly.
    ''' </summary>
    Private Function GetNewItemIDForCompAndAccessory(ByVal ModelCode As String, ByVal CompCodeOrISOPrefix As String, ByRef IdenticalItemDetails As ItemIDObjectDetails, ByVal DrgSettings As Settings, ByVal ForAccessory As Boolean, ByVal isComponentAccessory As Boolean, ByVal CompModelCode As String) As String
        Dim ItemCountList As SortedList
        Dim ItemIDSeqNum As String = String.Empty
        Dim ItemIDCount As String = String.Empty
        Dim strSeparator As String = String.Empty

        If DrgSettings.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
            strSeparator = "-"
        ElseIf DrgSettings.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
            strSeparator = "."
        End If

        Dim ItemSeqNumberSortedList As New SortedList
        GetNewItemIDSeqNumAndCount(DrgSettings, ModelCode, CompCodeOrISOPrefix, IdenticalItemDetails, ItemIDSeqNum, ItemIDCount, ItemSeqNumberSortedList, ItemCountList)

        If ItemIDCount <> String.Empty And DrgSettings.CompGroupIdenticalItems Then
            Return CompCodeOrISOPrefix & ItemIDSeqNum & strSeparator & ItemIDCount
        Else
            If CompCodeOrISOPrefix <> String.Empty And DrgSettings.NamingStyle = Settings.EnumNamingStyle.ISOPrefixBased Then
                Return CompCodeOrISOPrefix & "." & ItemIDSeqNum
            Else
                Return CompCodeOrISOPrefix & ItemIDSeqNum
            End If
        End If

    End Function

    ''' <summary>
    ''' Collects the numbers of every hose whose ID starts with HoseIDPrefix, then picks the new
    ''' hose number and, with hose grouping, the count. The identical hose, if any, comes back in
    ''' IdenticalItemDetails with its new ID.
    ''' </summary>
    Private Sub GetNewItemIDSeqNumAndCountForHose(ByVal DRGSettings As Settings, ByVal ModelCode As String, ByRef HoseIDPrefix As String, ByRef IdenticalItemDetails As ItemIDObjectDetails, ByRef ItemIDSeqNum As String, ByRef ItemIDCount As String, ByRef ItemCountList As SortedList, ByVal SeqNumToExclude As Integer)
        Dim ItemSeqNumberSortedList As New SortedList

        ' A positive SeqNumToExclude is treated as already used.
        If SeqNumToExclude > 0 Then
            ItemSeqNumberSortedList.Add(SeqNumToExclude, SeqNumToExclude)
        End If

        ' Receives the highest sequence number among hoses of the same model code, or 0 if there
        ' are none. When grouping, a non-zero value is reused as the new hose's number.
        Dim ItemSeqNumCollection As Integer
        Dim strseqNum As String = String.Empty
        For Each oComp As Component In oHydrawSystem.Components
            If CommonFunctions.IsHoseTypeComponent(oComp) Then
                GetItemIDDetailsOfHose(oComp, HoseIDPrefix, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
            End If
        Next

        Dim ItemIDstartNum As Integer = 1

        ' Start number: the prefix is removed from HoseItemIDStartWith, so "H10" with prefix "H"
        ' starts at 10. A non-numeric remainder leaves the start at 1.
        If HoseIDPrefix <> String.Empty Then
            If IsNumeric(DRGSettings.HoseItemIDStartWith.Replace(HoseIDPrefix, "")) Then
                ItemIDstartNum = CInt(DRGSettings.HoseItemIDStartWith.Replace(DRGSettings.HoseItemIDPrefix, ""))
            End If
        Else
            If IsNumeric(DRGSettings.HoseItemIDStartWith) Then
                ItemIDstartNum = CInt(DRGSettings.HoseItemIDStartWith)
            End If
        End If

        ' Grouped hoses of an existing model reuse its number; otherwise the lowest free number
        ' from the start value is taken.
        ItemIDSeqNum = GetItemIDSeqNumFromItemSeqList(ItemSeqNumCollection, ItemSeqNumberSortedList, DRGSettings.HoseGroupIdenticalItems, ModelCode, ItemIDstartNum)

        If DRGSettings.HoseGroupIdenticalItems Then
            ItemIDCount = GetCountFromItemCountList(ItemCountList, DRGSettings, True)

            ' A single earlier hose of the same model without a count is rewritten to count 1, or
            ' A, and the new hose gets 2, or B. Both counts are marked used. With prefix "H",
            ' number 5, a dot and numeric counts, the old hose becomes "H5.1".
            If Not IdenticalItemDetails.ObjectID = Nothing And ItemCountList.Count = 0 Then
                Dim strSeparator As String = String.Empty
                If DRGSettings.HoseItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                    strSeparator = "-"
                ElseIf DRGSettings.HoseItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                    strSeparator = "."
                End If
                If DRGSettings.HoseItemIDCount = Settings.EnumItemIDCount.Count_Alphabetic Then
                    ItemIDCount = "B"
                    ' Alphabetic hose counts append "A" with no separator; numeric ones use the
                    ' hose separator.
                    IdenticalItemDetails.ItemID = HoseIDPrefix & ItemIDSeqNum & "A"
                ElseIf DRGSettings.HoseItemIDCount = Settings.EnumItemIDCount.Count_Numeric Then
                    ItemIDCount = "2"
                    IdenticalItemDetails.ItemID = HoseIDPrefix & ItemIDSeqNum & strSeparator & "1"
                End If

                ItemCountList.Add(1, 1)
                ItemCountList.Add(2, 2)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same scheme as GetNewItemIDSeqNumAndCount, but over system accessories only. The identical
    ''' item is identified by the NameID held in Handle, as no ObjectId is looked up for these
    ''' accessories.
    ''' </summary>
    Private Sub GetNewItemIDSeqNumAndCountForSystemAccessory(ByVal DRGSettings As Settings, ByVal ModelCode As String, ByRef CompCodeOrISOPrefix As String, ByRef IdenticalItemDetails As ItemIDObjectDetails, ByRef ItemIDSeqNum As String, ByRef ItemIDCount As String, ByRef ItemCountList As SortedList, ByVal SeqNumToExclude As SortedList)
        Dim ItemSeqNumberSortedList As New SortedList
        Dim ItemSeqNumCollection As Integer
        ' Reserved numbers are copied in, so the caller's list is not changed.
        If SeqNumToExclude.Count > 0 Then
            For i As Integer = 0 To SeqNumToExclude.Count - 1
                ItemSeqNumberSortedList.Add(SeqNumToExclude.GetByIndex(i), SeqNumToExclude.GetByIndex(i))
            Next
        End If

        Dim strItemIDOfSysAccessory As String = String.Empty
        Dim strTmp As String = String.Empty
        For Each oSysAcc As Accessory In oHydrawSystem.Accessories
            'For calculating the seq no based on Accssory
            strTmp = oSysAcc.ItemID.Value.ToString

            ' With grouping by component code, only system accessories of the same code share a
            ' series.
            If DRGSettings.GroupByComponentCode = False Then
                GetItemIDDetailsOfSystemAccessory(strTmp, oSysAcc, CompCodeOrISOPrefix, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
            Else
                If CompCodeOrISOPrefix = oSysAcc.ComponentCode Then
                    GetItemIDDetailsOfSystemAccessory(strTmp, oSysAcc, CompCodeOrISOPrefix, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                End If
            End If
        Next

        ' The start number is parsed from the text CUtility.GetNewItemID returns, not from
        ' CompItemIDStartWith.
        Dim ItemIDstartNum As Integer = GetItemIDStartingNumber(CUtility.GetNewItemID(acDocument))
        ItemIDSeqNum = GetItemIDSeqNumFromItemSeqList(ItemSeqNumCollection, ItemSeqNumberSortedList, DRGSettings.CompGroupIdenticalItems, ModelCode, ItemIDstartNum)

        If DRGSettings.CompGroupIdenticalItems Then
            ItemIDCount = GetCountFromItemCountList(ItemCountList, DRGSettings, False)

            ' Same rewrite of a single uncounted identical item to count 1 or A, keyed here by
            ' Handle. ISO and sequential styles leave the identical ID untouched.
            If IdenticalItemDetails.Handle <> Nothing Then
                If IdenticalItemDetails.Handle <> String.Empty And ItemCountList.Count = 0 Then
                    Dim strSeparator As String = String.Empty
                    If DRGSettings.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                        strSeparator = "-"
                    ElseIf DRGSettings.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                        strSeparator = "."
                    End If
                    If DRGSettings.NamingStyle = Settings.EnumNamingStyle.AlphaSequential Then
                        ItemIDCount = "B"
                        IdenticalItemDetails.ItemID = CompCodeOrISOPrefix & ItemIDSeqNum & "A"

                    ElseIf DRGSettings.NamingStyle = Settings.EnumNamingStyle.DotBased Or DRGSettings.NamingStyle = Settings.EnumNamingStyle.HyphenBased Then
                        ItemIDCount = "2"
                        IdenticalItemDetails.ItemID = CompCodeOrISOPrefix & ItemIDSeqNum & strSeparator & "1"
                    End If

                    ItemCountList.Add(1, 1)
                    ItemCountList.Add(2, 2)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Core scan for component and accessory numbers. Every component, envelope, system accessory,
    ''' port accessory and connection accessory whose ID starts with the prefix adds its sequence
    ''' number to the used list, while items of ModelCode track the identical number and counts.
    ''' ForAccessory switches identical tracking from components to accessories. With per-component
    ''' accessory IDs, most accessory series are left out of the scan.
    ''' </summary>
    Private Sub GetNewItemIDSeqNumAndCount(ByVal DRGSettings As Settings, ByVal ModelCode As String, ByRef CompCodeOrISOPrefix As String, ByRef IdenticalItemDetails As ItemIDObjectDetails, ByRef ItemIDSeqNum As String, ByRef ItemIDCount As String, ByRef ItemCountList As SortedList, ByVal SeqNumToExclude As SortedList, Optional ByVal ForAccessory As Boolean = False, Optional ByVal isComponentAccessory As Boolean = False, Optional ByVal CompModelCode As String = "")
        Dim ItemSeqNumberSortedList As New SortedList
        Dim ItemSeqNumCollection As Integer

        ' SeqNumToExclude is copied, so additions here do not leak back into the caller's reserved
        ' list.
        If SeqNumToExclude.Count > 0 Then
            For i As Integer = 0 To SeqNumToExclude.Count - 1
                ItemSeqNumberSortedList.Add(SeqNumToExclude.GetByIndex(i), SeqNumToExclude.GetByIndex(i))
            Next
        End If

        Dim strItemIDOfAccessory As String = String.Empty
        Dim strTmp As String = String.Empty
        For Each oComp As Component In oHydrawSystem.Components

            ' Hoses share component numbers only when HoseItemIDSameAsComponent is set; otherwise
            ' they have their own series and are skipped.
            If DRGSettings.HoseItemIDSameAsComponent = True Or Not CommonFunctions.IsHoseTypeComponent(oComp) Then
                GetItemIDDetailsOfComponent(oComp, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
            End If

            ' Numbering an accessory: every component accessory counts, filtered by component code
            ' when grouping by code.
            If ForAccessory = True Then
                If oComp.Accessories.Count > 0 Then
                    For Each oAccessory As Accessory In oComp.Accessories
                        'For calculating the seq no based on Accssory
                        strTmp = oAccessory.ItemID.Value.ToString

                        If DRGSettings.GroupByComponentCode = False Then
                            GetItemIDDetailsOfAccessory(strTmp, oAccessory, oComp.Symbol.ShapeID, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                        Else
                            If CompCodeOrISOPrefix = oAccessory.ComponentCode Then
                                GetItemIDDetailsOfAccessory(strTmp, oAccessory, oComp.Symbol.ShapeID, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                            End If
                        End If
                    Next
                End If
            Else
                ' Numbering a component: accessory numbers count too. In per-component mode, only
                ' accessories of components left out of the parts list are scanned. No
                ' component-code filter applies here.
                If Not DRGSettings.DisplayAccessoryItemIDAsPerComponent Or (Not CBool(oComp.InternalProperties("IncludedinPartsList").Value)) Then
                    If oComp.Accessories.Count > 0 Then
                        For Each oAccessory As Accessory In oComp.Accessories
                            'For calculating the seq no based on Accssory
                            strTmp = oAccessory.ItemID.Value.ToString

                            GetItemIDDetailsOfAccessory(strTmp, oAccessory, oComp.Symbol.ShapeID, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                        Next
                    End If
                End If
            End If

        Next

        For Each oEnvelope As Envelope In oHydrawSystem.Envelopes
            GetItemIDDetailsOfComponent(oEnvelope, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)


            If ForAccessory = True Then
                ' In per-component mode, an envelope's accessories are scanned only when the
                ' envelope has the owning component's model code.
                If Not DRGSettings.DisplayAccessoryItemIDAsPerComponent Or IsSameValue(oEnvelope.ModelData("ModelCode").Value, CompModelCode) Then
                    If oEnvelope.Accessories.Count > 0 Then
                        For Each oAccessory As Accessory In oEnvelope.Accessories
                            'For calculating the seq no based on Accssory
                            strTmp = oAccessory.ItemID.Value.ToString

                            If DRGSettings.GroupByComponentCode = False Then
                                GetItemIDDetailsOfAccessory(strTmp, oAccessory, oEnvelope.Symbol.ShapeID, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                            Else
                                If CompCodeOrISOPrefix = oAccessory.ComponentCode Then
                                    GetItemIDDetailsOfAccessory(strTmp, oAccessory, oEnvelope.Symbol.ShapeID, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                                End If

                            End If
                        Next
                    End If
                End If


            Else
                If Not DRGSettings.DisplayAccessoryItemIDAsPerComponent Or (Not CBool(oEnvelope.InternalProperties("IncludedinPartsList").Value)) Then
                    If oEnvelope.Accessories.Count > 0 Then
                        For Each oAccessory As Accessory In oEnvelope.Accessories
                            'For calculating the seq no based on Accssory
                            strTmp = oAccessory.ItemID.Value.ToString

                            If DRGSettings.GroupByComponentCode = False Then
                                GetItemIDDetailsOfAccessory(strTmp, oAccessory, oEnvelope.Symbol.ShapeID, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                            Else
                                If CompCodeOrISOPrefix = oAccessory.ComponentCode Then
                                    GetItemIDDetailsOfAccessory(strTmp, oAccessory, oEnvelope.Symbol.ShapeID, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                                End If
                            End If
                        Next
                    End If
                End If
            End If

        Next

        For Each osysAccessory As Accessory In oHydrawSystem.Accessories
            strTmp = osysAccessory.ItemID.Value.ToString
            ' System accessories pass an empty symbol handle. A matching one can lend its number
            ' to the new item but is never reported for relabelling.
            If Not DRGSettings.DisplayAccessoryItemIDAsPerComponent Or (ForAccessory And Not isComponentAccessory) Then

                If DRGSettings.GroupByComponentCode = False Then
                    GetItemIDDetailsOfAccessory(strTmp, osysAccessory, String.Empty, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                Else
                    If CompCodeOrISOPrefix = osysAccessory.ComponentCode Then
                        GetItemIDDetailsOfAccessory(strTmp, osysAccessory, String.Empty, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                    End If
                End If
            End If
        Next

        For Each oPort As Port In oHydrawSystem.Ports
            ' Port accessories follow the same rules as system accessories, and connection
            ' accessories below do too.
            If Not DRGSettings.DisplayAccessoryItemIDAsPerComponent Or (ForAccessory And Not isComponentAccessory) Then
                If oPort.Accessories.Count > 0 Then
                    For Each oAccessory As Accessory In oPort.Accessories
                        'For calculating the seq no based on Accssory
                        strTmp = oAccessory.ItemID.Value.ToString

                        If DRGSettings.GroupByComponentCode = False Then
                            GetItemIDDetailsOfAccessory(strTmp, oAccessory, String.Empty, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                        Else
                            If CompCodeOrISOPrefix = oAccessory.ComponentCode Then
                                GetItemIDDetailsOfAccessory(strTmp, oAccessory, String.Empty, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                            End If
                        End If
                    Next
                End If
            End If
        Next

        For Each oConnection As Connection In oHydrawSystem.Connections
            If Not DRGSettings.DisplayAccessoryItemIDAsPerComponent Or (ForAccessory And Not isComponentAccessory) Then
                If oConnection.Accessories.Count > 0 Then
                    For Each oAccessory As Accessory In oConnection.Accessories
                        'For calculating the seq no based on Accssory
                        strTmp = oAccessory.ItemID.Value.ToString

                        If DRGSettings.GroupByComponentCode = False Then
                            GetItemIDDetailsOfAccessory(strTmp, oAccessory, String.Empty, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                        Else
                            If CompCodeOrISOPrefix = oAccessory.ComponentCode Then
                                GetItemIDDetailsOfAccessory(strTmp, oAccessory, String.Empty, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                            End If
                        End If
                    Next
                End If
            End If
        Next

        ' Start value: "5" gives 5, and a letter such as "C" gives 3.
        Dim ItemIDstartNum As Integer = GetItemIDStartingNumber(DRGSettings.CompItemIDStartWith)

        ' Per-component accessory numbers always count from 1.
        If ForAccessory And DRGSettings.DisplayAccessoryItemIDAsPerComponent Then
            ItemIDstartNum = 1
        End If

        ItemIDSeqNum = GetItemIDSeqNumFromItemSeqList(ItemSeqNumCollection, ItemSeqNumberSortedList, DRGSettings.CompGroupIdenticalItems, ModelCode, ItemIDstartNum)

        If DRGSettings.CompGroupIdenticalItems Then
            ItemIDCount = GetCountFromItemCountList(ItemCountList, DRGSettings, False)

            ' ObjectID was set only if a single earlier item of this model code has no count. That
            ' item is rewritten to count 1 (A for AlphaSequential), the new item gets 2 (B), and 1
            ' and 2 are marked used: DotBased, prefix "V" and number 4 give "V4.1" and then
            ' "V4.2". For ISO and sequential styles neither branch runs, and the count stays
            ' empty.
            If Not IdenticalItemDetails.ObjectID = Nothing And ItemCountList.Count = 0 Then
                Dim strSeparator As String = String.Empty
                If DRGSettings.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                    strSeparator = "-"
                ElseIf DRGSettings.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                    strSeparator = "."

                End If

                If DRGSettings.NamingStyle = Settings.EnumNamingStyle.AlphaSequential Then
                    ItemIDCount = "B"
                    IdenticalItemDetails.ItemID = CompCodeOrISOPrefix & ItemIDSeqNum & "A"
                ElseIf DRGSettings.NamingStyle = Settings.EnumNamingStyle.DotBased Or DRGSettings.NamingStyle = Settings.EnumNamingStyle.HyphenBased Then
                    ItemIDCount = "2"
                    IdenticalItemDetails.ItemID = CompCodeOrISOPrefix & ItemIDSeqNum & strSeparator & "1"
                End If

                ItemCountList.Add(1, 1)
                ItemCountList.Add(2, 2)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scan for accessory IDs that follow the component. Only accessories on components and
    ''' envelopes with the owning model code and the same base ID, or on the component being
    ''' modified, are parsed, after their component part is removed. Numbering starts at 1. Any
    ''' error is swallowed, leaving the ByRef results as they were.
    ''' </summary>
    Private Sub GetNewItemIDSeqNumAndCountForCompSubItemAccessory(ByVal DRGSettings As Settings, ByVal ModelCode As String, ByVal CompIDForAccry As String, ByRef CompCodeOrISOPrefix As String, ByRef IdenticalItemDetails As ItemIDObjectDetails, ByRef ItemIDSeqNum As String, ByRef ItemIDCount As String, ByRef ItemCountList As SortedList, ByVal SeqNumToExclude As SortedList, ByVal oModifiedComp As Object, ByVal CompModelCode As String, Optional ByVal ForAccessory As Boolean = False, Optional ByVal isComponentAccessory As Boolean = False)
        Try
            Dim ItemSeqNumberSortedList As New SortedList
            Dim ItemSeqNumCollection As Integer

            If SeqNumToExclude.Count > 0 Then
                For i As Integer = 0 To SeqNumToExclude.Count - 1
                    ItemSeqNumberSortedList.Add(SeqNumToExclude.GetByIndex(i), SeqNumToExclude.GetByIndex(i))
                Next
            End If
            Dim IsReplaceComp As Boolean = False
            Dim strItemIDOfAccessory As String = String.Empty
            Dim strTmp As String = String.Empty


            ' IsReplaceAccessories skips the scan, so only the reserved numbers passed in are
            ' avoided.
            If Not IsReplaceAccessories Then
                For Each oComp As Component In oHydrawSystem.Components
                    IsReplaceComp = False
                    If Not oModifiedComp Is Nothing Then
                        If oComp.Symbol.ShapeID.Equals(oModifiedComp.Symbol.ShapeID) Then
                            IsReplaceComp = True
                        End If
                    End If
                    Dim CompItemID As String = RemoveCountFromCompItemID(oComp.Symbol.ItemID.Value.ToString, DRGSettings)
                    ' And binds tighter than Or. A component qualifies by model code plus base ID,
                    ' or on its own by being the modified one, matched by ShapeID.
                    If IsSameValue(oComp.ModelData("ModelCode").Value, CompModelCode) And CompItemID = CompIDForAccry Or IsReplaceComp Then
                        If oComp.Accessories.Count > 0 Then
                            For Each oAccessory As Accessory In oComp.Accessories
                                strTmp = oAccessory.ItemID.Value.ToString
                                If strTmp <> String.Empty Then
                                    'For calculating the seq no based on Accssory
                                    strTmp = RemoveCompIDFromAccessoryItemID(strTmp, CompItemID, DRGSettings)

                                    ' With alphabetic counts, a remainder that starts with a digit
                                    ' is not counted. A letter such as "C" is counted, and
                                    ' GetItemIDDetailsOfAccessory turns it into 3.
                                    If DRGSettings.AccessoryItemIDCount <> Settings.EnumItemIDCount.Count_Alphabetic Or Not IsNumeric(strTmp.Substring(0, 1)) Then
                                        If DRGSettings.GroupByComponentCode = False Then
                                            GetItemIDDetailsOfAccessory(strTmp, oAccessory, oComp.Symbol.ShapeID, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                                        Else
                                            If CompCodeOrISOPrefix = oAccessory.ComponentCode Then
                                                GetItemIDDetailsOfAccessory(strTmp, oAccessory, oComp.Symbol.ShapeID, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If

                Next


                For Each oEnvelope As Envelope In oHydrawSystem.Envelopes
                    IsReplaceComp = False
                    Dim CompItemID As String = RemoveCountFromCompItemID(oEnvelope.Symbol.ItemID.Value.ToString, DRGSettings)
                    If Not oModifiedComp Is Nothing Then
                        If oEnvelope.Symbol.ShapeID.Equals(oModifiedComp.Symbol.ShapeID) Then
                            IsReplaceComp = True
                        End If
                    End If


                    ' Same rule for envelopes: model code plus base ID, or the envelope being
                    ' modified.
                    If IsSameValue(oEnvelope.ModelData("ModelCode").Value, CompModelCode) And CompItemID = CompIDForAccry Or IsReplaceComp Then
                        If oEnvelope.Accessories.Count > 0 Then
                            For Each oAccessory As Accessory In oEnvelope.Accessories
                                strTmp = oAccessory.ItemID.Value.ToString

                                If strTmp <> String.Empty Then
                                    'For calculating the seq no based on Accssory
                                    strTmp = RemoveCompIDFromAccessoryItemID(strTmp, CompItemID, DRGSettings)

                                    If DRGSettings.AccessoryItemIDCount <> Settings.EnumItemIDCount.Count_Alphabetic Or Not IsNumeric(strTmp.Substring(0, 1)) Then
                                        If DRGSettings.GroupByComponentCode = False Then
                                            GetItemIDDetailsOfAccessory(strTmp, oAccessory, oEnvelope.Symbol.ShapeID, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                                        Else
                                            If CompCodeOrISOPrefix = oAccessory.ComponentCode Then
                                                GetItemIDDetailsOfAccessory(strTmp, oAccessory, oEnvelope.Symbol.ShapeID, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If

                Next


            End If


            Dim ItemIDstartNum As Integer = 1

            ItemIDSeqNum = GetItemIDSeqNumFromItemSeqList(ItemSeqNumCollection, ItemSeqNumberSortedList, DRGSettings.CompGroupIdenticalItems, ModelCode, ItemIDstartNum)

            If DRGSettings.CompGroupIdenticalItems Then
                ItemIDCount = GetCountFromItemCountList(ItemCountList, DRGSettings, False)

                If Not IdenticalItemDetails.ObjectID = Nothing And ItemCountList.Count = 0 Then
                    Dim strSeparator As String = String.Empty
                    If DRGSettings.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                        strSeparator = "-"
                    ElseIf DRGSettings.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                        strSeparator = "."

                    End If

                    ' Identical accessory rewrite: AlphaSequential appends "A". Other styles
                    ' except ISOPrefixFree append a separator and "1", with the number shown as a
                    ' letter for per-component alphabetic counts, so 2 becomes "B-1" with a dash.
                    If DRGSettings.NamingStyle = Settings.EnumNamingStyle.AlphaSequential Then
                        ItemIDCount = "B"
                        IdenticalItemDetails.ItemID = CompCodeOrISOPrefix & ItemIDSeqNum & "A"
                    ElseIf Not DRGSettings.NamingStyle = Settings.EnumNamingStyle.ISOPrefixFree Then
                        ItemIDCount = "2"

                        If DRGSettings.DisplayAccessoryItemIDAsPerComponent And DRGSettings.AccessoryItemIDCount = Settings.EnumItemIDCount.Count_Alphabetic Then
                            IdenticalItemDetails.ItemID = CompCodeOrISOPrefix & Chr(ItemIDSeqNum + 64) & strSeparator & "1"
                        Else
                            IdenticalItemDetails.ItemID = CompCodeOrISOPrefix & ItemIDSeqNum & strSeparator & "1"
                        End If
                    End If

                    ' The base component ID is then put in front with the item ID separator, so
                    ' "12" and "B-1" give "12-B-1". With no separator, or outside per-component
                    ' mode, they are joined directly.
                    If DRGSettings.DisplayAccessoryItemIDAsPerComponent Then
                        If DRGSettings.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                            If CompIDForAccry <> String.Empty Then
                                IdenticalItemDetails.ItemID = CompIDForAccry & "-" & IdenticalItemDetails.ItemID
                            Else
                                IdenticalItemDetails.ItemID = IdenticalItemDetails.ItemID
                            End If
                        ElseIf DRGSettings.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                            If CompIDForAccry <> String.Empty Then
                                IdenticalItemDetails.ItemID = CompIDForAccry & "." & IdenticalItemDetails.ItemID
                            Else
                                IdenticalItemDetails.ItemID = IdenticalItemDetails.ItemID
                            End If
                        Else
                            IdenticalItemDetails.ItemID = CompIDForAccry & IdenticalItemDetails.ItemID
                        End If
                    Else
                        IdenticalItemDetails.ItemID = CompIDForAccry & IdenticalItemDetails.ItemID
                    End If

                    ' Counts 1 and 2 are marked used, so the next identical accessory takes 3.
                    ItemCountList.Add(1, 1)
                    ItemCountList.Add(2, 2)
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same scan as GetNewItemIDSeqNumAndCountForCompSubItemAccessory, used when a symbol's
    ''' accessories are edited. For the symbol being edited, the accessories it had before the edit
    ''' (oInitialAccessories) are parsed instead of its current ones. It ignores
    ''' IsReplaceAccessories and has no error trap.
    ''' </summary>
    Private Sub GetNewItemIDSeqNumAndCountForCompSubItemAccessoryForManageAcc(ByVal DRGSettings As Settings, ByVal SymbolID As ObjectId, ByVal oInitialAccessories As Accessories, ByVal ModelCode As String, ByVal CompIDForAccry As String, ByRef CompCodeOrISOPrefix As String, ByRef IdenticalItemDetails As ItemIDObjectDetails, ByRef ItemIDSeqNum As String, ByRef ItemIDCount As String, ByRef ItemCountList As SortedList, ByVal SeqNumToExclude As SortedList, ByVal oModifiedComp As Object, Optional ByVal ForAccessory As Boolean = False, Optional ByVal isComponentAccessory As Boolean = False, Optional ByVal CompModelCode As String = "")

        Dim ItemSeqNumberSortedList As New SortedList
        Dim ItemSeqNumCollection As Integer

        If SeqNumToExclude.Count > 0 Then
            For i As Integer = 0 To SeqNumToExclude.Count - 1
                ItemSeqNumberSortedList.Add(SeqNumToExclude.GetByIndex(i), SeqNumToExclude.GetByIndex(i))
            Next
        End If
        Dim IsReplaceComp As Boolean = False
        Dim strItemIDOfAccessory As String = String.Empty
        Dim strTmp As String = String.Empty


        For Each oComp As Component In oHydrawSystem.Components
            IsReplaceComp = False
            If Not oModifiedComp Is Nothing Then
                If oComp.Symbol.ShapeID.Equals(oModifiedComp.Symbol.ShapeID) Then
                    IsReplaceComp = True
                End If
            End If
            Dim CompItemID As String = RemoveCountFromCompItemID(oComp.Symbol.ItemID.Value.ToString, DRGSettings)
            ' A component qualifies by model code plus base ID, or by being the modified one.
            If IsSameValue(oComp.ModelData("ModelCode").Value, CompModelCode) And CompItemID = CompIDForAccry Or IsReplaceComp Then
                Dim CompObjID As ObjectId = GetObjectIDFromHandle(oComp.Symbol.ShapeID, acDocument)
                Dim oAccessories As New Accessories
                ' The component's ObjectId, found from its ShapeID handle text, tells whether this
                ' is the symbol being edited.
                If CompObjID = SymbolID Then
                    oAccessories = oInitialAccessories
                Else
                    oAccessories = oComp.Accessories
                End If

                If oAccessories.Count > 0 Then
                    For Each oAccessory As Accessory In oAccessories
                        strTmp = oAccessory.ItemID.Value.ToString
                        If strTmp <> String.Empty Then
                            'For calculating the seq no based on Accssory
                            strTmp = RemoveCompIDFromAccessoryItemID(strTmp, CompItemID, DRGSettings)

                            If DRGSettings.AccessoryItemIDCount <> Settings.EnumItemIDCount.Count_Alphabetic Or Not IsNumeric(strTmp.Substring(0, 1)) Then
                                If DRGSettings.GroupByComponentCode = False Then
                                    GetItemIDDetailsOfAccessory(strTmp, oAccessory, oComp.Symbol.ShapeID, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                                Else
                                    If CompCodeOrISOPrefix = oAccessory.ComponentCode Then
                                        GetItemIDDetailsOfAccessory(strTmp, oAccessory, oComp.Symbol.ShapeID, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If

        Next


        For Each oEnvelope As Envelope In oHydrawSystem.Envelopes
            IsReplaceComp = False
            If Not oModifiedComp Is Nothing Then
                If oEnvelope.Symbol.ShapeID.Equals(oModifiedComp.Symbol.ShapeID) Then
                    IsReplaceComp = True
                End If
            End If
            Dim CompItemID As String = RemoveCountFromCompItemID(oEnvelope.Symbol.ItemID.Value.ToString, DRGSettings)
            If IsSameValue(oEnvelope.ModelData("ModelCode").Value, CompModelCode) And CompItemID = CompIDForAccry Or IsReplaceComp Then
                Dim CompObjID As ObjectId = GetObjectIDFromHandle(oEnvelope.Symbol.ShapeID, acDocument)
                Dim oAccessories As New Accessories
                If CompObjID = SymbolID Then
                    oAccessories = oInitialAccessories
                Else
                    oAccessories = oEnvelope.Accessories
                End If
                If oAccessories.Count > 0 Then
                    For Each oAccessory As Accessory In oAccessories
                        strTmp = oAccessory.ItemID.Value.ToString
                        'For calculating the seq no based on Accssory
                        strTmp = RemoveCompIDFromAccessoryItemID(strTmp, CompItemID, DRGSettings)

                        If strTmp <> String.Empty AndAlso (DRGSettings.AccessoryItemIDCount <> Settings.EnumItemIDCount.Count_Alphabetic Or Not IsNumeric(strTmp.Substring(0, 1))) Then
                            If DRGSettings.GroupByComponentCode = False Then
                                GetItemIDDetailsOfAccessory(strTmp, oAccessory, oEnvelope.Symbol.ShapeID, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                            Else
                                If CompCodeOrISOPrefix = oAccessory.ComponentCode Then
                                    GetItemIDDetailsOfAccessory(strTmp, oAccessory, oEnvelope.Symbol.ShapeID, CompCodeOrISOPrefix, ForAccessory, ItemSeqNumberSortedList, ItemCountList, DRGSettings, ModelCode, IdenticalItemDetails, ItemSeqNumCollection)
                                End If
                            End If
                        End If
                    Next
                End If
            End If

        Next

        Dim ItemIDstartNum As Integer = 1

        ItemIDSeqNum = GetItemIDSeqNumFromItemSeqList(ItemSeqNumCollection, ItemSeqNumberSortedList, DRGSettings.CompGroupIdenticalItems, ModelCode, ItemIDstartNum)

        If DRGSettings.CompGroupIdenticalItems Then
            ItemIDCount = GetCountFromItemCountList(ItemCountList, DRGSettings, False)

            If Not IdenticalItemDetails.ObjectID = Nothing And ItemCountList.Count = 0 Then
                Dim strSeparator As String = String.Empty
                If DRGSettings.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                    strSeparator = "-"
                ElseIf DRGSettings.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                    strSeparator = "."

                End If

                If DRGSettings.NamingStyle = Settings.EnumNamingStyle.AlphaSequential Then
                    ItemIDCount = "B"
                    IdenticalItemDetails.ItemID = CompCodeOrISOPrefix & ItemIDSeqNum & "A"
                ElseIf Not DRGSettings.NamingStyle = Settings.EnumNamingStyle.ISOPrefixFree Then
                    ItemIDCount = "2"

                    If DRGSettings.DisplayAccessoryItemIDAsPerComponent And DRGSettings.AccessoryItemIDCount = Settings.EnumItemIDCount.Count_Alphabetic Then
                        IdenticalItemDetails.ItemID = CompCodeOrISOPrefix & Chr(ItemIDSeqNum + 64) & strSeparator & "1"
                    Else
                        IdenticalItemDetails.ItemID = CompCodeOrISOPrefix & ItemIDSeqNum & strSeparator & "1"
                    End If
                End If

                If DRGSettings.DisplayAccessoryItemIDAsPerComponent Then
                    If DRGSettings.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                        If CompIDForAccry <> String.Empty Then
                            IdenticalItemDetails.ItemID = CompIDForAccry & "-" & IdenticalItemDetails.ItemID
                        Else
                            IdenticalItemDetails.ItemID = IdenticalItemDetails.ItemID
                        End If
                    ElseIf DRGSettings.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                        If CompIDForAccry <> String.Empty Then
                            IdenticalItemDetails.ItemID = CompIDForAccry & "." & IdenticalItemDetails.ItemID
                        Else
                            IdenticalItemDetails.ItemID = IdenticalItemDetails.ItemID
                        End If
                    Else
                        IdenticalItemDetails.ItemID = CompIDForAccry & IdenticalItemDetails.ItemID
                    End If
                Else
                    IdenticalItemDetails.ItemID = CompIDForAccry & IdenticalItemDetails.ItemID
                End If

                ItemCountList.Add(1, 1)
                ItemCountList.Add(2, 2)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a Handle from the stored handle value and asks the document database for its
    ''' ObjectId. False means no id is created for a handle that is not found.
    ''' </summary>
    Private Function GetObjectIDFromHandle(ByVal EntityHandleValue As String, ByVal oDocument As Autodesk.AutoCAD.ApplicationServices.Document) As ObjectId
        Dim iIdentifier As Integer
        Return oDocument.Database.GetObjectId(False, New Handle(EntityHandleValue), iIdentifier)
    End Function

    ''' <summary>
    ''' In per-component mode, strips the component part from an accessory ID so only its own number
    ''' or letter remains. Outside that mode, or on error, the ID is returned unchanged.
    ''' </summary>
    Private Shared Function RemoveCompIDFromAccessoryItemID(ByVal AccessoryItemID As String, ByVal CompID As String, ByVal DrgSetting As Settings) As String
        Try
            If DrgSetting.DisplayAccessoryItemIDAsPerComponent Then
                Dim strAccSeparator As String = String.Empty
                If DrgSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                    strAccSeparator = "-"
                ElseIf DrgSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                    strAccSeparator = "."
                Else
                    ' No separator: with alphabetic counts a leading component ID is cut off, so
                    ' "12C" under "12" gives "C". With numeric counts the ID is its own sequence
                    ' number.
                    If DrgSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.Count_Alphabetic Then
                        'removing the comp Id from accessory item ID
                        If AccessoryItemID.StartsWith(CompID) Then
                            Return AccessoryItemID.Remove(0, CompID.Length)
                        Else
                            Return CheckAccIDStartsWithCompIDRemoveGrpID(DrgSetting, AccessoryItemID, CompID, strAccSeparator)

                        End If
                    Else
                        'the Seq num will be same as accessoru item ID in this case
                        Return AccessoryItemID
                    End If
                End If


                ' With a separator, "12-3" under "12" gives the part after the last dash, "3". IDs
                ' that do not start with the component ID plus separator go to
                ' CheckAccIDStartsWithCompIDRemoveGrpID, which allows for a group count on either
                ' side.
                If AccessoryItemID.StartsWith(CompID & strAccSeparator) Then
                    Dim index As Integer = AccessoryItemID.LastIndexOf(strAccSeparator)
                    Return AccessoryItemID.Substring(index + 1, AccessoryItemID.Length - (index + 1))

                Else
                    Return CheckAccIDStartsWithCompIDRemoveGrpID(DrgSetting, AccessoryItemID, CompID, strAccSeparator)

                End If
            Else
                Return AccessoryItemID
            End If

        Catch ex As Exception

        End Try
        Return AccessoryItemID
    End Function
    '--------SP1
    Private Shared Function CheckAccIDStartsWithCompIDRemoveGrpID(ByVal DrgSetting As Settings, ByVal AccessoryItemID As String, ByVal CompID As String, ByVal AccSeparator As String) As String
        ' Retries the prefix match after stripping a group count. With a dot component separator,
        ' component "V4.2" becomes "V4", so accessory "V4-3" under a dash accessory separator
        ' gives "3". With no component separator, trailing letters are stripped instead ("V4B" to
        ' "V4"). With no accessory separator, the accessory's trailing letters are returned as a
        ' number, so "V4C" gives "3".
        Try
            Dim strCompSeparator As String = String.Empty
            Dim index As Integer = 0
            Dim strCompID As String = String.Empty
            If DrgSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                strCompSeparator = "-"
            ElseIf DrgSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                strCompSeparator = "."
            Else
                ' GetIDandCountForAlphabeticCountOption gets a literal 0 for its ByRef count, so
                ' the count it finds is discarded.
                strCompID = GetIDandCountForAlphabeticCountOption(CompID, 0)
            End If

            ' The last part after the component separator is removed from both IDs, so "V4-3.1" is
            ' matched as "V4-3".
            If strCompSeparator <> "" Then
                If CompID.Contains(strCompSeparator) Then
                    index = CompID.LastIndexOf(strCompSeparator)
                    strCompID = CompID.Remove(index)
                End If
                If AccessoryItemID.Contains(strCompSeparator) Then
                    index = AccessoryItemID.LastIndexOf(strCompSeparator)
                    AccessoryItemID = AccessoryItemID.Remove(index)
                End If
            End If

            If AccessoryItemID.StartsWith(strCompID & AccSeparator) Then

                If AccSeparator <> "" Then
                    index = AccessoryItemID.LastIndexOf(AccSeparator)
                    Return AccessoryItemID.Substring(index + 1, AccessoryItemID.Length - (index + 1))
                Else
                    Dim seqNum As Integer = 0
                    GetIDandCountForAlphabeticCountOption(AccessoryItemID, seqNum)
                    Return seqNum
                End If
            Else
                Return AccessoryItemID
            End If

        Catch ex As Exception

        End Try
        Return AccessoryItemID
    End Function

    ''' <summary>
    ''' Removes the identical-item count from a component ID when grouping is on. "V4.2" with a dot
    ''' separator gives "V4"; with no separator but alphabetic counts, "V4B" gives "V4". An ID
    ''' without the separator, or with it only at position 0, comes back unchanged, as it does under
    ''' all other settings.
    ''' </summary>
    Private Shared Function RemoveCountFromCompItemID(ByVal ItemID As String, ByVal DrgSetting As Settings) As String
        If DrgSetting.CompGroupIdenticalItems Then
            Dim strSeparator As String = String.Empty
            If DrgSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                strSeparator = "-"
            ElseIf DrgSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                strSeparator = "."
            End If

            If strSeparator <> String.Empty Then
                Dim index As Integer = ItemID.LastIndexOf(strSeparator)
                If index > 0 Then
                    Return ItemID.Substring(0, index)
                Else
                    Return ItemID
                End If

            ElseIf DrgSetting.ComponentItemIDCount = Settings.EnumItemIDCount.Count_Alphabetic Then
                Dim ln As Integer = ItemID.Length
                ' Cuts after the last digit, so all trailing letters go; an ID with no digit is
                ' returned as it is.
                For i As Integer = ln To 1 Step -1
                    If IsNumeric(ItemID.Substring(i - 1, 1)) Then
                        Return ItemID.Substring(0, i)
                    End If

                Next
                Return ItemID

            Else
                Return ItemID
            End If
        Else
            Return ItemID
        End If

    End Function

    ''' <summary>
    ''' Feeds one hose into the scan if its ID starts with the hose prefix; an empty prefix matches
    ''' all. The prefix is removed, the rest is parsed with hose rules, and an identical hose found
    ''' this way is recorded with its handle and ObjectId.
    ''' </summary>
    Private Sub GetItemIDDetailsOfHose(ByVal oComp As Component, ByVal HosePrefix As String, ByRef ItemSeqNumberSortedList As SortedList, ByRef ItemCountList As SortedList, ByVal oSettings As Settings, ByVal ModelCode As String, ByRef IdenticalItemDetails As ItemIDObjectDetails, ByRef IdenticalItemSeqNum As Integer)
        If oComp.Symbol.ItemID.Value.ToString.StartsWith(HosePrefix) Then
            Dim compHandle As String = String.Empty
            Dim strItemID As String = oComp.Symbol.ItemID.Value
            If HosePrefix <> String.Empty Then
                strItemID = strItemID.Replace(HosePrefix, "")
            End If
            Dim CompDetails As New ItemIDObjectDetails(strItemID, oComp.ComponentType, oComp.ModelData("ModelCode").Value, oComp.Symbol.ShapeID)
            GetItemIDSeqNumberDetails(CompDetails, ItemSeqNumberSortedList, ItemCountList, oSettings, ModelCode, compHandle, IdenticalItemSeqNum, True)
            If compHandle <> String.Empty Then
                IdenticalItemDetails.Handle = compHandle
                IdenticalItemDetails.ObjectID = acDocument.Database.GetObjectId(False, New Handle(compHandle), 0)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Feeds a component or envelope into the scan. Its number always counts, but it is recorded as
    ''' the identical item only when a component is being numbered; ForAccessory keeps it out.
    ''' </summary>
    Private Sub GetItemIDDetailsOfComponent(ByVal oComp As ComponentBase, ByVal CompCodeOrISOPrefix As String, ByVal ForAccessory As Boolean, ByRef ItemSeqNumberSortedList As SortedList, ByRef ItemCountList As SortedList, ByVal oSettings As Settings, ByVal ModelCode As String, ByRef IdenticalItemDetails As ItemIDObjectDetails, ByRef IdenticalItemSeqNum As Integer)
        If CompCodeOrISOPrefix = String.Empty Or oComp.Symbol.ItemID.Value.ToString.StartsWith(CompCodeOrISOPrefix) Then
            Dim compHandle As String = String.Empty
            Dim strItemID As String = oComp.Symbol.ItemID.Value
            If CompCodeOrISOPrefix <> String.Empty Then
                strItemID = strItemID.Replace(CompCodeOrISOPrefix, "")
            End If
            Dim CompDetails As New ItemIDObjectDetails(strItemID, oComp.ComponentType, oComp.ModelData("ModelCode").Value, oComp.Symbol.ShapeID)
            GetItemIDSeqNumberDetails(CompDetails, ItemSeqNumberSortedList, ItemCountList, oSettings, ModelCode, compHandle, IdenticalItemSeqNum, False)
            If compHandle <> String.Empty And Not ForAccessory Then
                IdenticalItemDetails.Handle = compHandle
                IdenticalItemDetails.ObjectID = acDocument.Database.GetObjectId(False, New Handle(compHandle), 0)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Same as GetItemIDDetailsOfComponent for a system accessory. Its NameID is used as the
    ''' handle, and no ObjectId is looked up.
    ''' </summary>
    Private Sub GetItemIDDetailsOfSystemAccessory(ByVal ItemID As String, ByVal SysAcc As Accessory, ByVal CompCodeOrISOPrefix As String, ByRef ItemSeqNumberSortedList As SortedList, ByRef ItemCountList As SortedList, ByVal oSettings As Settings, ByVal ModelCode As String, ByRef IdenticalItemDetails As ItemIDObjectDetails, ByRef IdenticalItemSeqNum As Integer)
        If CompCodeOrISOPrefix = String.Empty Or ItemID.StartsWith(CompCodeOrISOPrefix) Then
            Dim compHandle As String = String.Empty
            If CompCodeOrISOPrefix <> String.Empty Then
                ItemID = ItemID.Replace(CompCodeOrISOPrefix, "")
            End If
            Dim CompDetails As New ItemIDObjectDetails(ItemID, SysAcc.ComponentType, SysAcc.ModelData("ModelCode").Value, SysAcc.NameID)
            GetItemIDSeqNumberDetailsForSystemAccessory(CompDetails, ItemSeqNumberSortedList, ItemCountList, oSettings, ModelCode, compHandle, IdenticalItemSeqNum)
            If compHandle <> String.Empty Then
                IdenticalItemDetails.Handle = compHandle
            End If

        End If
    End Sub

    ''' <summary>
    ''' Feeds one accessory into the scan. In per-component alphabetic mode its letter is first
    ''' turned into a number, so "C-2" becomes "3-2". When ForAccessory is set, an identical match
    ''' records the owning symbol's handle, the accessory's NameID and the symbol's ObjectId. An
    ''' empty handle, as for system, port and connection accessories, records nothing.
    ''' </summary>
    Private Sub GetItemIDDetailsOfAccessory(ByVal ItemID As String, ByVal Accesry As Accessory, ByVal SymbolHandle As String, ByVal CompCodeOrISOPrefix As String, ByVal ForAccessory As Boolean, ByRef ItemSeqNumberSortedList As SortedList, ByRef ItemCountList As SortedList, ByVal oSettings As Settings, ByVal ModelCode As String, ByRef IdenticalItemDetails As ItemIDObjectDetails, ByRef IdenticalItemSeqNum As Integer)
        If CompCodeOrISOPrefix = String.Empty Or ItemID.StartsWith(CompCodeOrISOPrefix) Then
            Dim AccID As String = String.Empty
            If CompCodeOrISOPrefix <> String.Empty Then
                ItemID = ItemID.Replace(CompCodeOrISOPrefix, "")
            End If
            If oSettings.DisplayAccessoryItemIDAsPerComponent And (oSettings.AccessoryItemIDCount = Settings.EnumItemIDCount.Count_Alphabetic) Then
                Dim Sep As String = String.Empty
                If oSettings.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                    Sep = "-"
                ElseIf oSettings.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                    Sep = "."
                End If
                ItemID = ConvertAccessoryIDToNumeric(ItemID, Sep)
            End If
            Dim CompDetails As New ItemIDObjectDetails(ItemID, Accesry.ComponentType, Accesry.ModelData("ModelCode").Value, SymbolHandle)
            GetItemIDSeqNumberDetails(CompDetails, ItemSeqNumberSortedList, ItemCountList, oSettings, ModelCode, AccID, IdenticalItemSeqNum, False)
            If AccID <> String.Empty And ForAccessory Then
                IdenticalItemDetails.Handle = AccID
                IdenticalItemDetails.AccessoryID = Accesry.NameID
                IdenticalItemDetails.ObjectID = acDocument.Database.GetObjectId(False, New Handle(AccID), 0)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Turns a leading letter into its position. With separator "-", "C-2" gives "3-2" while "4-2"
    ''' is unchanged. Without a separator, leading digits are kept ("12B" gives "12"), and an ID
    ''' without leading digits gives its first letter's position ("C" gives 3). An empty ID gives an
    ''' empty string; errors are swallowed.
    ''' </summary>
    Private Function ConvertAccessoryIDToNumeric(ByVal AccessoryItemID As String, ByVal CountSeparator As String) As String
        Try
            Dim StringPart As String = String.Empty
            If AccessoryItemID.Equals("") Then
                Return String.Empty
            ElseIf AccessoryItemID.Contains(CountSeparator) And Not CountSeparator = String.Empty Then
                Dim index As Integer = AccessoryItemID.IndexOf(CountSeparator)
                StringPart = AccessoryItemID.Substring(0, index)
                If Not IsNumeric(StringPart) Then
                    Return (Asc(StringPart) - 64) & AccessoryItemID.Substring(index, AccessoryItemID.Length - index)
                Else
                    Return AccessoryItemID
                End If
            ElseIf Not IsNumeric(AccessoryItemID) Then
                Dim strNumericPart As String = String.Empty
                For Each e As Char In AccessoryItemID
                    If IsNumeric(e) Then
                        strNumericPart = strNumericPart + e
                    Else
                        Exit For
                    End If
                Next
                If strNumericPart = "" Then
                    If AccessoryItemID <> "" Then
                        Return (Asc(AccessoryItemID) - 64)
                    Else
                        'return nothing
                    End If
                Else
                    Return strNumericPart
                End If
            Else
                Return AccessoryItemID
            End If
            Return ""
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Picks the next free count for an identical group. If the used counts are exactly 1..n, the
    ''' result is n + 1 and it is added to the list, so {1,2,3} gives 4. Otherwise the first gap is
    ''' returned without being added, so {1,3} gives 2. An empty list gives an empty string.
    ''' </summary>
    Private Shared Function GetCountFromItemCountList(ByRef ItemCountList As SortedList, ByVal oSettings As Settings, ByVal isHose As Boolean) As String
        Dim count As String = String.Empty
        If ItemCountList.Count > 0 Then
            If ItemCountList.GetByIndex(ItemCountList.Count - 1) = ItemCountList.Count Then
                'No Gap is there
                count = CStr(ItemCountList.GetByIndex(ItemCountList.Count - 1) + 1)
                ItemCountList.Add(Integer.Parse(count), Integer.Parse(count))
            Else
                'Gap is there
                count = FindMissingNumInItemCountList(ItemCountList)
            End If
            If Not isHose Then
                ' AlphaSequential turns the count into letters: up to 26 gives one letter, 28
                ' gives "AB", 53 gives "BA" and 703 gives "AAA".
                If oSettings.NamingStyle = Settings.EnumNamingStyle.AlphaSequential Then
                    If count > 26 Then
                        ' Steps down 26 at a time to find the last letter: 28 leaves 2 ("B") and
                        ' 26 behind, and the 26 gives the leading "A".
                        Dim temp As Integer = Convert.ToInt32(count)
                        While (temp > 26)
                            temp = temp - 26
                        End While
                        Dim chars As String = Chr(temp + 64)
                        count = count - temp
                        If count > 676 Then
                            temp = count
                            While (temp > 676)
                                temp = temp - 676
                            End While
                            'third Term
                            chars = Chr((temp / 26) + 64) & chars
                            count = count - temp
                            'second term
                            count = Chr((count / 676) + 64) & chars
                            'now count contains two alphabets
                        Else
                            count = Chr((count / 26) + 64) & chars
                        End If
                    Else
                        count = (Chr(count + 64)).ToString()
                    End If
                End If
            Else
                ' Hoses follow the hose count setting rather than the naming style, with the same
                ' letter conversion.
                If oSettings.HoseItemIDCount = Settings.EnumItemIDCount.Count_Alphabetic Then
                    If count > 26 Then
                        Dim temp As Integer = Convert.ToInt32(count)
                        While (temp > 26)
                            temp = temp - 26
                        End While
                        Dim chars As String = Chr(temp + 64)
                        count = count - temp
                        If count > 676 Then
                            temp = count
                            While (temp > 676)
                                temp = temp - 676
                            End While
                            'third Term
                            chars = Chr((temp / 26) + 64) & chars
                            count = count - temp
                            'second term
                            count = Chr((count / 676) + 64) & chars
                            'now count contains two alphabets
                        Else
                            count = Chr((count / 26) + 64) & chars
                        End If
                    Else
                        count = (Chr(count + 64))
                    End If
                End If
            End If
        End If
        Return count
    End Function

    ''' <summary>
    ''' When grouping and an item of the same model code was found, its number is reused; otherwise
    ''' the lowest free number from ItemIDStartWith is taken. An empty used list, or no free number
    ''' found, returns the start number itself.
    ''' </summary>
    Private Shared Function GetItemIDSeqNumFromItemSeqList(ByVal IdenticalItemSeqNum As Integer, ByVal ItemSeqNumberSortedList As SortedList, ByVal GroupIdenticalComp As Boolean, ByVal ModelCode As String, ByVal ItemIDStartWith As Integer) As String
        Dim ItemIDSeqNum As String = String.Empty
        If ItemSeqNumberSortedList.Count > 0 Then
            If GroupIdenticalComp Then
                If ModelCode <> String.Empty Then
                    If IdenticalItemSeqNum = 0 Then
                        ItemIDSeqNum = FindNewItemSequenceNumber(ItemSeqNumberSortedList, ItemIDStartWith)
                    Else
                        ItemIDSeqNum = IdenticalItemSeqNum.ToString
                    End If
                Else
                    ItemIDSeqNum = FindNewItemSequenceNumber(ItemSeqNumberSortedList, ItemIDStartWith)
                End If
            Else
                ItemIDSeqNum = FindNewItemSequenceNumber(ItemSeqNumberSortedList, ItemIDStartWith)
            End If
        End If
        If ItemIDSeqNum <> String.Empty Then
            Return ItemIDSeqNum
        Else
            Return ItemIDStartWith
        End If

    End Function

    ''' <summary>
    ''' Same bookkeeping as GetItemIDSeqNumberDetails, always with component parsing rules and the
    ''' component grouping flag.
    ''' </summary>
    Private Shared Sub GetItemIDSeqNumberDetailsForSystemAccessory(ByVal AccDetails As ItemIDObjectDetails, ByRef ItemSeqNumberSortedList As SortedList, ByRef ItemCountList As SortedList, ByVal oSettings As Settings, ByVal oModelCode As String, ByRef IdenticalItemHandle As String, ByRef IdenticalItemSeqNum As Integer)
        If AccDetails.ComponentType.ToUpperInvariant = "NONE" Or AccDetails.ItemID = String.Empty Then
            Exit Sub
        End If

        Dim SeqNum As Integer
        Dim Count As Integer = Nothing
        Dim GroupIdenticalComp As Boolean = False

        SeqNum = GetSequenceNoFromItemID(oSettings, AccDetails.ItemID, Count)
        GroupIdenticalComp = oSettings.CompGroupIdenticalItems

        If SeqNum > 0 Then
            If Not ItemSeqNumberSortedList.ContainsValue(SeqNum) Then
                ItemSeqNumberSortedList.Add(SeqNum, SeqNum)
            End If

            If GroupIdenticalComp Then
                If AccDetails.ModelCode <> String.Empty And AccDetails.ModelCode = oModelCode Then
                    If IdenticalItemSeqNum < SeqNum Then
                        IdenticalItemSeqNum = SeqNum
                        ItemCountList = New SortedList
                        IdenticalItemHandle = Nothing
                        If Count > 0 Then
                            ItemCountList.Add(Count, Count)
                        Else
                            IdenticalItemHandle = AccDetails.Handle
                        End If
                    ElseIf IdenticalItemSeqNum = SeqNum Then
                        IdenticalItemHandle = Nothing
                        If Not ItemCountList.ContainsKey(Count) And Count > 0 Then
                            ItemCountList.Add(Count, Count)
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds one item's sequence number to the used list and, when grouping, tracks identical items
    ''' of oModelCode. Items of type "NONE" or without an ID are skipped. Example: "V4" and then
    ''' "V4.2" of the same model leave counts {2} and no handle, so the next count is 1.
    ''' </summary>
    Private Shared Sub GetItemIDSeqNumberDetails(ByVal CompDetails As ItemIDObjectDetails, ByRef ItemSeqNumberSortedList As SortedList, ByRef ItemCountList As SortedList, ByVal oSettings As Settings, ByVal oModelCode As String, ByRef IdenticalItemHandle As String, ByRef IdenticalItemSeqNum As Integer, ByVal IsHose As Boolean)
        If CompDetails.ComponentType.ToUpperInvariant = "NONE" Or CompDetails.ItemID = String.Empty Then
            Exit Sub
        End If

        Dim SeqNum As Integer
        Dim Count As Integer = Nothing
        Dim GroupIdenticalComp As Boolean = False

        If Not IsHose Then
            SeqNum = GetSequenceNoFromItemID(oSettings, CompDetails.ItemID, Count)
            GroupIdenticalComp = oSettings.CompGroupIdenticalItems
        Else
            SeqNum = GetSequenceNoFromHoseItemID(oSettings, CompDetails.ItemID, Count)
            GroupIdenticalComp = oSettings.HoseGroupIdenticalItems
        End If

        ' Numbers that could not be parsed (-1), and 0, are ignored.
        If SeqNum > 0 Then
            If Not ItemSeqNumberSortedList.ContainsValue(SeqNum) Then
                ItemSeqNumberSortedList.Add(SeqNum, SeqNum)
            End If

            If GroupIdenticalComp Then
                ' Only items with a non-empty ModelCode equal to oModelCode take part in identical
                ' tracking.
                If CompDetails.ModelCode <> String.Empty And CompDetails.ModelCode = oModelCode Then
                    ' A higher number for the same model replaces the tracked one and starts a new
                    ' count list. If that item has no count, its handle is returned for
                    ' relabelling.
                    If IdenticalItemSeqNum < SeqNum Then
                        IdenticalItemSeqNum = SeqNum
                        ItemCountList = New SortedList
                        IdenticalItemHandle = Nothing
                        If Count > 0 Then
                            ItemCountList.Add(Count, Count)
                        Else
                            IdenticalItemHandle = CompDetails.Handle
                        End If
                    ElseIf IdenticalItemSeqNum = SeqNum Then
                        ' Same number again: more than one copy exists, so no single item is left
                        ' to relabel; this copy's count is added if it has one.
                        IdenticalItemHandle = Nothing
                        If Not ItemCountList.ContainsKey(Count) And Count > 0 Then
                            ItemCountList.Add(Count, Count)
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Case-insensitive comparison; False whenever either side is empty.
    ''' </summary>
    Private Shared Function IsSameValue(ByVal ToComapre As String, ByVal CompareWith As String) As Boolean
        If ToComapre <> String.Empty And CompareWith <> String.Empty Then
            If ToComapre.ToLowerInvariant = CompareWith.ToLowerInvariant Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Finds the first position whose count is not its 1-based index: {1,2,4} gives "3" and {2,3}
    ''' gives "1". No gap gives an empty string.
    ''' </summary>
    Private Shared Function FindMissingNumInItemCountList(ByVal ItemIDCountList As SortedList) As String
        For i As Integer = 0 To ItemIDCountList.Count - 1
            If ItemIDCountList.GetByIndex(i) <> i + 1 Then
                Return (i + 1).ToString
            End If
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Finds the lowest free number from ItemSeqStartNum in the sorted used list. A list contiguous
    ''' from the start gives last + 1: start 1 with {1,2,3} gives 4. Otherwise the first entry above
    ''' the start that is out of place marks the gap: start 1 with {1,2,5} gives 3, and with {3,4}
    ''' gives 1.
    ''' </summary>
    Private Shared Function FindNewItemSequenceNumber(ByVal ItemSeqNumberSortedList As SortedList, ByVal ItemSeqStartNum As Integer) As String
        If ItemSeqNumberSortedList.Count = 0 Then
            Return String.Empty
        End If
        Dim NewNumFound As String = String.Empty
        Dim BelowStartCount As Integer = 0
        For i As Integer = 0 To ItemSeqNumberSortedList.Count - 1
            If ItemSeqNumberSortedList.GetByIndex(i) < ItemSeqStartNum Then
                BelowStartCount = BelowStartCount + 1
            End If
        Next

        If ItemSeqNumberSortedList.GetByIndex(ItemSeqNumberSortedList.Count - 1) = ItemSeqStartNum + (ItemSeqNumberSortedList.Count - 1 - BelowStartCount) Then
            'No Gap is there
            NewNumFound = CStr(ItemSeqNumberSortedList.GetByIndex(ItemSeqNumberSortedList.Count - 1) + 1)
            Return NewNumFound
        Else
            'Gap is there
            For i As Integer = 0 To ItemSeqNumberSortedList.Count - 1
                ' Numbers below the start take up no positions: start 10 with {3,10,12} gives
                ' 11.
                If ItemSeqNumberSortedList.GetByIndex(i) > ItemSeqStartNum And ItemSeqNumberSortedList.GetByIndex(i) <> i - BelowStartCount + ItemSeqStartNum Then
                    NewNumFound = CStr(i - BelowStartCount + ItemSeqStartNum)
                    Return NewNumFound
                End If
            Next
        End If
        ' Nothing out of place above the start: the result is last + 1 if the last number reaches
        ' the start (start 10 with {3,10} gives 11). Otherwise it is empty (start 5 with {1,2}),
        ' and the caller falls back to the start number.
        If ItemSeqNumberSortedList.GetByIndex(ItemSeqNumberSortedList.Count - 1) >= ItemSeqStartNum Then
            NewNumFound = CStr(ItemSeqNumberSortedList.GetByIndex(ItemSeqNumberSortedList.Count - 1) + 1)
            Return NewNumFound
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Resets the count list, runs the hose scan and formats with the hose separator and grouping
    ''' flag: "H", 5 and count 2 with a dot give "H5.2".
    ''' </summary>
    Private Function GetItemIDForNewHose(ByVal ModelCode As String, ByVal DrgSettings As Settings, ByRef HosePrefix As String, ByRef IdenticalItemDetails As ItemIDObjectDetails, ByRef ItemCountList As SortedList, ByRef ItemIDSeqNum As String, ByRef ItemIDCount As String, ByVal SeqNumToExclude As Integer) As String

        ItemCountList = New SortedList
        GetNewItemIDSeqNumAndCountForHose(DrgSettings, ModelCode, HosePrefix, IdenticalItemDetails, ItemIDSeqNum, ItemIDCount, ItemCountList, SeqNumToExclude)
        Return GetItemIDValue(HosePrefix, ItemIDSeqNum, ItemIDCount, DrgSettings.HoseItemIDSeparator, DrgSettings.HoseGroupIdenticalItems)

    End Function

    ''' <summary>
    ''' A missing prefix is treated as empty. When CompItemIDStartWith is not numeric, the number is
    ''' shown as letters: 3 as "C" and 28 as "AB".
    ''' </summary>
    Private Function GetItemIDForNewSystemAccessory(ByVal ModelCode As String, ByVal DrgSettings As Settings, ByRef CompCodeOrISOPrefix As String, ByRef IdenticalItemDetails As ItemIDObjectDetails, ByRef ItemCountList As SortedList, ByRef ItemIDSeqNum As String, ByRef ItemIDCount As String, ByVal SeqNumToExclude As SortedList) As String

        If CompCodeOrISOPrefix Is Nothing Then
            CompCodeOrISOPrefix = String.Empty
        End If

        ItemCountList = New SortedList
        GetNewItemIDSeqNumAndCountForSystemAccessory(DrgSettings, ModelCode, CompCodeOrISOPrefix, IdenticalItemDetails, ItemIDSeqNum, ItemIDCount, ItemCountList, SeqNumToExclude)
        Dim seqNum As String = ItemIDSeqNum
        If Not IsNumeric(DrgSettings.CompItemIDStartWith) Then
            seqNum = ConvertSeqNumberToIDText(ItemIDSeqNum)
        End If
        Return GetItemIDValue(CompCodeOrISOPrefix, seqNum, ItemIDCount, DrgSettings.ComponentItemIDSeparator, DrgSettings.CompGroupIdenticalItems)

    End Function

    ''' <summary>
    ''' Entry point for component IDs and shared-series accessory IDs. It resets the count list,
    ''' scans through GetNewItemIDSeqNumAndCount, shows the number as letters when the start value
    ''' is letters, and joins prefix, number, separator and count.
    ''' </summary>
    Private Function GetItemIDForNewItem(ByVal ModelCode As String, ByVal DrgSettings As Settings, ByRef CompCodeOrISOPrefix As String, ByVal ForAccessory As Boolean, ByVal isComponentAccessory As Boolean, ByVal CompModelCode As String, ByRef IdenticalItemDetails As ItemIDObjectDetails, ByRef ItemCountList As SortedList, ByRef ItemIDSeqNum As String, ByRef ItemIDCount As String, ByVal SeqNumToExclude As SortedList) As String
        If CompCodeOrISOPrefix Is Nothing Then
            CompCodeOrISOPrefix = String.Empty
        End If
        ItemCountList = New SortedList
        GetNewItemIDSeqNumAndCount(DrgSettings, ModelCode, CompCodeOrISOPrefix, IdenticalItemDetails, ItemIDSeqNum, ItemIDCount, ItemCountList, SeqNumToExclude, ForAccessory, isComponentAccessory, CompModelCode)
        Dim seqNum As String = ItemIDSeqNum
        If Not IsNumeric(DrgSettings.CompItemIDStartWith) Then
            seqNum = ConvertSeqNumberToIDText(ItemIDSeqNum)
        End If
        Return GetItemIDValue(CompCodeOrISOPrefix, seqNum, ItemIDCount, DrgSettings.ComponentItemIDSeparator, DrgSettings.CompGroupIdenticalItems)

    End Function

    ''' <summary>
    ''' Builds an accessory ID that follows its component. The group count is stripped from the
    ''' component ID, the accessory's own number is found and shown as a letter for alphabetic
    ''' counts, and the two are joined with the item separator, so component "12" and number 2 give
    ''' "12-B". ISOPrefixBased drops the prefix and count from the accessory part.
    ''' </summary>
    Private Function GetItemIDForNewCompSubItemAccessory(ByVal ModelCode As String, ByVal CompIDForAccry As String, ByVal DrgSettings As Settings, ByRef CompCodeOrISOPrefix As String, ByVal ForAccessory As Boolean, ByVal isComponentAccessory As Boolean, ByVal Comp As Object, ByVal ComponentModelCode As String, ByRef IdenticalItemDetails As ItemIDObjectDetails, ByRef ItemCountList As SortedList, ByRef ItemIDSeqNum As String, ByRef ItemIDCount As String, ByVal SeqNumToExclude As SortedList) As String
        If CompCodeOrISOPrefix Is Nothing Then
            CompCodeOrISOPrefix = String.Empty
        End If
        ItemCountList = New SortedList
        CompIDForAccry = RemoveCountFromCompItemID(CompIDForAccry, DrgSettings)
        GetNewItemIDSeqNumAndCountForCompSubItemAccessory(DrgSettings, ModelCode, CompIDForAccry, CompCodeOrISOPrefix, IdenticalItemDetails, ItemIDSeqNum, ItemIDCount, ItemCountList, SeqNumToExclude, Comp, ComponentModelCode, ForAccessory, isComponentAccessory)


        Dim seqNum As String = ItemIDSeqNum

        If DrgSettings.DisplayAccessoryItemIDAsPerComponent And DrgSettings.AccessoryItemIDCount = Settings.EnumItemIDCount.Count_Alphabetic Then
            ' With alphabetic counts the number becomes its letter, 2 giving "B".
            seqNum = Chr(seqNum + 64)
        End If

        Dim TempItemId As String = seqNum
        ' ISOPrefixBased keeps only the number or letter; other styles add prefix and count
        ' through GetItemIDValue.
        If DrgSettings.NamingStyle <> Settings.EnumNamingStyle.ISOPrefixBased Then
            TempItemId = GetItemIDValue(CompCodeOrISOPrefix, seqNum, ItemIDCount, DrgSettings.ComponentItemIDSeparator, DrgSettings.CompGroupIdenticalItems)
        End If

        ' An empty component ID leaves the accessory part on its own.
        If CompIDForAccry <> String.Empty Then
            If DrgSettings.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                TempItemId = CompIDForAccry & "-" & TempItemId
            ElseIf DrgSettings.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                TempItemId = CompIDForAccry & "." & TempItemId
            Else
                TempItemId = CompIDForAccry & TempItemId
            End If

        End If
        Return TempItemId
    End Function

    ''' <summary>
    ''' Same as GetItemIDForNewCompSubItemAccessory, but the scan reads the edited symbol's
    ''' accessories from oInitialAccessories.
    ''' </summary>
    Private Function GetItemIDForNewCompSubItemAccessoryForManageAcc(ByVal ModelCode As String, ByVal SymbolID As ObjectId, ByVal oInitialAccessories As Accessories, ByVal CompIDForAccry As String, ByVal DrgSettings As Settings, ByRef CompCodeOrISOPrefix As String, ByVal ForAccessory As Boolean, ByVal isComponentAccessory As Boolean, ByVal oComp As Object, ByVal CompModelCode As String, ByRef IdenticalItemDetails As ItemIDObjectDetails, ByRef ItemCountList As SortedList, ByRef ItemIDSeqNum As String, ByRef ItemIDCount As String, ByVal SeqNumToExclude As SortedList) As String
        If CompCodeOrISOPrefix Is Nothing Then
            CompCodeOrISOPrefix = String.Empty
        End If
        ItemCountList = New SortedList
        CompIDForAccry = RemoveCountFromCompItemID(CompIDForAccry, DrgSettings)
        GetNewItemIDSeqNumAndCountForCompSubItemAccessoryForManageAcc(DrgSettings, SymbolID, oInitialAccessories, ModelCode, CompIDForAccry, CompCodeOrISOPrefix, IdenticalItemDetails, ItemIDSeqNum, ItemIDCount, ItemCountList, SeqNumToExclude, oComp, ForAccessory, isComponentAccessory, CompModelCode)
        Dim seqNum As String = ItemIDSeqNum

        If DrgSettings.DisplayAccessoryItemIDAsPerComponent And DrgSettings.AccessoryItemIDCount = Settings.EnumItemIDCount.Count_Alphabetic Then
            seqNum = Chr(seqNum + 64)
        End If

        Dim TempItemId As String = seqNum
        If DrgSettings.NamingStyle <> Settings.EnumNamingStyle.ISOPrefixBased Then
            TempItemId = GetItemIDValue(CompCodeOrISOPrefix, seqNum, ItemIDCount, DrgSettings.ComponentItemIDSeparator, DrgSettings.CompGroupIdenticalItems)
        End If

        If CompIDForAccry <> String.Empty Then
            If DrgSettings.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                TempItemId = CompIDForAccry & "-" & TempItemId
            ElseIf DrgSettings.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                TempItemId = CompIDForAccry & "." & TempItemId
            Else
                TempItemId = CompIDForAccry & TempItemId
            End If

        End If
        Return TempItemId
    End Function

    ''' <summary>
    ''' Joins prefix, number, separator and count. The count is added only when grouping is on and a
    ''' count exists: "V", "4", a dash and "2" give "V4-2", otherwise "V4".
    ''' </summary>
    Private Function GetItemIDValue(ByVal CompCodeOrISOPrefix As String, ByVal ItemIDSeqNum As String, ByVal ItemIDCount As String, ByVal ItemIDSeparator As Settings.EnumItemIDSeparator, ByVal GroupIdenticalItems As Boolean) As String
        Dim strSeparator As String = String.Empty
        If ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
            strSeparator = "-"
        ElseIf ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
            strSeparator = "."

        End If

        If ItemIDCount <> String.Empty And GroupIdenticalItems Then
            Return CompCodeOrISOPrefix & ItemIDSeqNum & strSeparator & ItemIDCount
        Else
            Return CompCodeOrISOPrefix & ItemIDSeqNum
        End If
    End Function

    ''' <summary>
    ''' Keeps the replaced item's ID when both IDs parse to the same sequence number, or when
    ''' neither has a count. "7" replaced with a new "9" keeps "7"; HyphenBased "7-1" against a new
    ''' "9-2" gives "9-2".
    ''' </summary>
    Private Function GetNewIDForReplacedItem(ByVal DrgSettings As Settings, ByVal NewItemID As String, ByVal ReplacedItemID As String) As String
        Dim ReplacedItmcount As Integer = Nothing
        Dim ReplcdSeqNo As Integer = GetSequenceNoFromItemID(DrgSettings, ReplacedItemID, ReplacedItmcount)
        Dim NewItmcount As Integer = Nothing
        Dim NewItmSeqNo As Integer = GetSequenceNoFromItemID(DrgSettings, NewItemID, NewItmcount)
        If NewItmSeqNo = ReplcdSeqNo Then
            'If Same then retrun same as the previouslt replaced ID
            Return ReplacedItemID
        ElseIf NewItmcount = 0 And ReplacedItmcount = 0 Then
            Return ReplacedItemID
        Else
            Return NewItemID
        End If
    End Function

    ''' <summary>
    ''' Reads the configured start value as a number. "5" gives 5, a single letter gives its
    ''' position ("C" gives 3), and a longer value ending in a digit gives its longest numeric tail
    ''' ("V10" gives 10).
    ''' </summary>
    Private Shared Function GetItemIDStartingNumber(ByVal ItemIDStratWith As String) As Integer
        If IsNumeric(ItemIDStratWith) Then
            Return CInt(ItemIDStratWith)
        Else
            If ItemIDStratWith.Length = 1 Then
                Return Asc(ItemIDStratWith) - 64
            Else
                Dim ChrPart As String = ItemIDStratWith.Substring(ItemIDStratWith.Length - 1, 1)

                If IsNumeric(ChrPart) Then
                    For i As Integer = 1 To ItemIDStratWith.Length - 1
                        Dim NumPart As String = ItemIDStratWith.Substring(i, (ItemIDStratWith.Length - i))
                        If IsNumeric(NumPart) Then
                            Return CInt(NumPart)
                        End If
                    Next
                Else
                    Dim decimalpart As Integer = Asc(ChrPart) - 64
                    Dim wholepart As String = ChrPart
                    For j As Integer = ItemIDStratWith.Length - 2 To 0 Step -1

                        Dim alphaPart As String = ItemIDStratWith.Substring(j, 1)
                        If Not IsNumeric(alphaPart) Then
                            decimalpart = decimalpart + (Asc(alphaPart) - 64) * 26 ^ wholepart.Length
                            wholepart = alphaPart & wholepart
                        Else
                            Return decimalpart
                        End If
                    Next
                    Return decimalpart
                End If
            End If

        End If

    End Function

    ''' <summary>
    ''' Reads letters as a base-26 number with A = 1 and the last letter lowest: "C" gives 3, "AB"
    ''' gives 28 and "AAA" gives 703. An empty text gives 0.
    ''' </summary>
    Private Shared Function ConvertIDTextSeqNumber(ByVal IDText As String) As String
        Dim ln As Integer = IDText.Length
        Dim seqNo As Integer = Nothing
        For i As Integer = 1 To ln
            If i = 1 Then
                seqNo = Asc(IDText.Substring(ln - i, 1)) - 64
            Else
                seqNo = seqNo + (Asc(IDText.Substring(ln - i, 1)) - 64) * 26 ^ (i - 1)
            End If
        Next
        Return seqNo
    End Function

    ''' <summary>
    ''' Inverse of ConvertIDTextSeqNumber for the letter forms used in IDs: 3 gives "C", 28 gives
    ''' "AB", 52 gives "AZ" and 703 gives "AAA". The last letter is found by stepping down 26 at a
    ''' time, and the leading letters come from the remaining multiple of 26.
    ''' </summary>
    Private Shared Function ConvertSeqNumberToIDText(ByVal SeqNumber As Integer) As String
        If SeqNumber > 26 Then
            Dim IDText As String = String.Empty
            Dim IDSeqNum As String = String.Empty
            Dim decimalpart As Integer = 0
            Dim temp As Integer = SeqNumber
            While (temp > 26)
                temp = temp - 26
            End While
            Dim chars As String = Chr(temp + 64)
            SeqNumber = SeqNumber - temp
            If SeqNumber > 676 Then
                temp = SeqNumber
                While (temp > 676)
                    temp = temp - 676
                End While
                chars = Chr((temp / 26) + 64) & chars
                SeqNumber = SeqNumber - temp
                Return Chr((SeqNumber / 676) + 64) & chars
            Else
                Return Chr((SeqNumber / 26) + 64) & chars
            End If

        Else
            Return Chr(SeqNumber + 64)
        End If
    End Function

#End Region
#Region "Replace Accessury"

    ''AssignNewItemIDToAccessoryies is used to assign item id to component accessories for Manage accessory
    Public Sub AssignNewItemIDToAccessoriesManageAccessories(ByRef HydAccessories As Accessories, ByVal oInitialAccessories As Accessories, ByRef CompCodeISOPrefix As String, ByVal isComponentAccessory As Boolean, ByVal ComponentModelCode As String, ByVal CompItemIDSeqNum As Integer, ByVal CompItemID As String, ByVal DRGSetting As Settings, ByVal SymbolID As ObjectId, Optional ByVal ItemWithQMarkOnly As Boolean = False)
        ' Counterpart of AssignNewItemIDToAccessories for editing accessories. The same numbering
        ' rules set only the IDs in HydAccessories, with no labels, balloons, saved last ID or
        ' changes to other symbols. In per-component mode, the edited symbol's accessories from
        ' before the edit (oInitialAccessories) are scanned instead of its current ones.
        Dim oSymbolProperty As New HyDrawCAD_InsertSymbol.SymbolProperty(acDocument)
        Dim strItemIDOfAccessory As String

        Dim IsEnvelop As Boolean = False
        If oSymbolProperty.IsEnvelope(SymbolID) Then
            IsEnvelop = True
        End If
        ' Passed on so the scan recognises this symbol's model object as the one being modified.
        Dim oCompObj = oHydrawSystem.GetItembyID(SymbolID.Handle.Value)
        Dim sAssemblyID As String = ""
        Dim sDot As String = "."
        If DRGSetting.DisplayAssemblyID Then
            sAssemblyID = oSymbolProperty.GetAssemblyID(SymbolID)
            If DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                sDot = "-"
            End If
        End If
        Dim ischildentity As Boolean = oSymbolProperty.IsChildEntity(SymbolID)
        Dim IncludeAccessoryItemID As Boolean = DRGSetting.DisplayAccessoryItemID
        If DRGSetting.NamingStyle = Settings.EnumNamingStyle.Sequential Or (DRGSetting.AutomaticNumbering = False And HyDrawObjectsManager.FetchFromAccessory) Then
            If DRGSetting.DisplayAccessoryItemIDAsPerComponent = False Then
                For i = 0 To HydAccessories.Count - 1
                    Dim oAccessory As Accessory = HydAccessories.Item(i)
                    If Not ItemWithQMarkOnly Or oAccessory.ItemID.Value.ToString = "?" Or oAccessory.ItemID.Value.ToString = "" Then
                        strItemIDOfAccessory = CUtility.GetNewItemID(acDocument)
                        oAccessory.ItemID.Value = strItemIDOfAccessory
                        HydAccessories.Item(i).ItemID.Value = strItemIDOfAccessory

                    End If
                Next
            Else '-----------For Accy item id as per component--------
                Dim strCompItemID As String = String.Empty
                If IsEnvelop = True Then
                    strCompItemID = oSymbolProperty.GetEnvelopeItemID(SymbolID)
                Else
                    strCompItemID = oSymbolProperty.GetItemID(SymbolID)
                End If

                ' Same position-based suffixes as AssignNewItemIDToAccessories: numeric "12-1",
                ' alphabetic through GetSuffixChar, and for alphanumeric the component ID itself.
                For i = 0 To HydAccessories.Count - 1
                    Dim strAccID As String = String.Empty
                    If DRGSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.Count_Numeric Then
                        If DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                            strAccID = strCompItemID & "-" & CStr(i + 1)
                        ElseIf DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                            strAccID = strCompItemID & "." & CStr(i + 1)
                        End If
                    Else
                        If DRGSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.Count_Alphabetic Then
                            If DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                                strAccID = strCompItemID & "-" & GetSuffixChar(i + 1)
                            ElseIf DRGSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                                strAccID = strCompItemID & "." & GetSuffixChar(i + 1)
                            Else
                                strAccID = strCompItemID & GetSuffixChar(i + 1)
                            End If
                        ElseIf DRGSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.Count_Aplhanumeric Then
                            strAccID = strCompItemID
                        End If
                    End If
                    HydAccessories.Item(i).ItemID.Value = strAccID.Trim

                Next
            End If
        Else
            If DRGSetting.NamingStyle = Settings.EnumNamingStyle.ISOPrefixBased Then
                If CompCodeISOPrefix.EndsWith(".") = False And CompCodeISOPrefix <> String.Empty Then
                    CompCodeISOPrefix = CompCodeISOPrefix & "."
                End If
            End If

            Dim IdenticalItemDetails As ItemIDObjectDetails
            Dim ItemSeqNumCollection As Collection = New Collection
            Dim ItemIDCount As String = String.Empty
            Dim ItemIDSeqNum As Integer
            Dim ItemCountList As SortedList
            Dim ItemSeqNumberSortedList As SortedList = New SortedList
            ' Reserved numbers as in AssignNewItemIDToAccessories: the component's own number
            ' outside per-component mode, and 1 when the component shows sub-item 1.
            If CompItemIDSeqNum > 0 And DRGSetting.DisplayAccessoryItemIDAsPerComponent = False Then
                ItemSeqNumberSortedList.Add(CompItemIDSeqNum, CompItemIDSeqNum)
            End If
            If DRGSetting.DisplayItemIDAsNo1 Then
                ItemSeqNumberSortedList.Add(1, 1)
            End If

            Dim ItemCountListNew As New Collection
            If DRGSetting.GroupByComponentCode = True Then
                ItemCountListNew.Add(ItemSeqNumberSortedList, CompCodeISOPrefix)
            End If

            For i = 0 To HydAccessories.Count - 1
                Dim oAccessory As Accessory = HydAccessories.Item(i)
                If Not ItemWithQMarkOnly Or oAccessory.ItemID.Value.ToString = "?" Or oAccessory.ItemID.Value.ToString = "" Then
                    '#Added for ManagAcc
                    IdenticalItemDetails = New ItemIDObjectDetails
                    '#End
                    Dim sModelCode As String = oAccessory.ModelData("ModelCode").Value
                    ' Model codes handled earlier in this call are skipped; the inner loop has
                    ' already numbered them.
                    If Not ItemSeqNumCollection.Contains(sModelCode) Then
                        If DRGSetting.GroupByComponentCode = True Then
                            CompCodeISOPrefix = oAccessory.ComponentCode
                            If ItemCountListNew.Contains(CompCodeISOPrefix) Then
                                ItemSeqNumberSortedList = ItemCountListNew.Item(CompCodeISOPrefix)
                            Else
                                ItemSeqNumberSortedList = New SortedList
                            End If
                        End If
                        If DRGSetting.DisplayAccessoryItemIDAsPerComponent = False Then

                            strItemIDOfAccessory = GetItemIDForNewItem(sModelCode, DRGSetting, CompCodeISOPrefix, True, isComponentAccessory, ComponentModelCode, IdenticalItemDetails, ItemCountList, ItemIDSeqNum, ItemIDCount, ItemSeqNumberSortedList)
                        Else
                            'For Accessory Item id as sub item of modified component.
                            Dim CompIDForAccry As String
                            CompIDForAccry = GetCompIDforAccessoryFromCompITemID(DRGSetting, CompItemID)

                            ' Per-component numbering scans the other components with the same
                            ' model code and base ID, plus this symbol's pre-edit accessories.
                            strItemIDOfAccessory = GetItemIDForNewCompSubItemAccessoryForManageAcc(sModelCode, SymbolID, oInitialAccessories, CompIDForAccry, DRGSetting, CompCodeISOPrefix, True, isComponentAccessory, oCompObj, ComponentModelCode, IdenticalItemDetails, ItemCountList, ItemIDSeqNum, ItemIDCount, ItemSeqNumberSortedList)
                        End If


                        ' The number just used stays reserved for the rest of this call.
                        If Not ItemSeqNumberSortedList.ContainsKey(ItemIDSeqNum) Then
                            ItemSeqNumberSortedList.Add(ItemIDSeqNum, ItemIDSeqNum)
                        End If
                        If DRGSetting.GroupByComponentCode = True And Not ItemCountListNew.Contains(CompCodeISOPrefix) Then
                            ItemCountListNew.Add(ItemSeqNumberSortedList, CompCodeISOPrefix)
                        End If
                        oAccessory.ItemID.Value = strItemIDOfAccessory

                        HydAccessories.Item(i).ItemID.Value = strItemIDOfAccessory
                        'If there is no identical item in the HydDrawSystem 
                        'Then the Accessory we process now will be the replaced accessory
                        'By this during getting the itemCODE of the replaced accessory we need to do 
                        'the below code, which was done independently in the ModifyAccessories method 
                        'before this if block.
                        '------------------
                        If Not IdenticalItemDetails.ObjectID.IsNull Then
                            ' AccessoryID holds the identical accessory's NameID, which selects
                            ' its entry in HydAccessories.
                            HydAccessories.Item(IdenticalItemDetails.AccessoryID).ItemID.Value = IdenticalItemDetails.ItemID
                        End If
                        '------------------


                        If DRGSetting.CompGroupIdenticalItems Then
                            ' Identical accessories later in the list share the number and take
                            ' the next counts, as in AssignNewItemIDToAccessories, but only their
                            ' list entries change.
                            If sModelCode <> String.Empty Then
                                ItemSeqNumCollection.Add(sModelCode, sModelCode)
                            End If
                            For j As Integer = i + 1 To HydAccessories.Count - 1
                                If HydAccessories.Item(j).ModelData("ModelCode").Value = sModelCode And sModelCode <> String.Empty Then
                                    If ItemCountList.Count > 0 Then
                                        If DRGSetting.CompGroupIdenticalItems And Not DRGSetting.ComponentItemIDCount = Settings.EnumItemIDCount.Count_Aplhanumeric Then
                                            AddToCountList(ItemCountList, ItemIDCount)
                                            ItemIDCount = GetCountFromItemCountList(ItemCountList, DRGSetting, False)
                                        End If
                                        Dim strTempItemID As String = ItemIDSeqNum
                                        If DRGSetting.DisplayAccessoryItemIDAsPerComponent And DRGSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.Count_Alphabetic Then
                                            strTempItemID = Chr(strTempItemID + 64)
                                        End If
                                        strItemIDOfAccessory = GetItemIDValue(CompCodeISOPrefix, strTempItemID, ItemIDCount, DRGSetting.ComponentItemIDSeparator, DRGSetting.CompGroupIdenticalItems)

                                        'Accessory Item ID of accy as per component
                                        If DRGSetting.DisplayAccessoryItemIDAsPerComponent Then
                                            strItemIDOfAccessory = GetAccessoryIDAsSubItemOfComponent(DRGSetting, CompItemID, strItemIDOfAccessory)
                                        End If

                                        HydAccessories.Item(j).ItemID.Value = strItemIDOfAccessory
                                        AddToCountList(ItemCountList, ItemIDCount)
                                    Else
                                        ' First duplicate pair: accessories i and j get counts 1
                                        ' and 2 (A and B for AlphaSequential), and both counts are
                                        ' then marked used.
                                        Dim strItemIDCount1 As String = String.Empty
                                        If DRGSetting.NamingStyle = Settings.EnumNamingStyle.AlphaSequential Then
                                            strItemIDCount1 = "A"
                                            ItemIDCount = "B"
                                        ElseIf DRGSetting.NamingStyle = Settings.EnumNamingStyle.DotBased Or DRGSetting.NamingStyle = Settings.EnumNamingStyle.HyphenBased Then
                                            strItemIDCount1 = "1"
                                            ItemIDCount = "2"
                                        End If
                                        Dim strTempItemID As String = ItemIDSeqNum
                                        If DRGSetting.DisplayAccessoryItemIDAsPerComponent And DRGSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.Count_Alphabetic Then
                                            strTempItemID = Chr(strTempItemID + 64)
                                        End If
                                        strItemIDOfAccessory = GetItemIDValue(CompCodeISOPrefix, strTempItemID, strItemIDCount1, DRGSetting.ComponentItemIDSeparator, DRGSetting.CompGroupIdenticalItems)
                                        'Accessory Item ID of accy as per component
                                        If DRGSetting.DisplayAccessoryItemIDAsPerComponent Then
                                            strItemIDOfAccessory = GetAccessoryIDAsSubItemOfComponent(DRGSetting, CompItemID, strItemIDOfAccessory)
                                        End If
                                        oAccessory.ItemID.Value = strItemIDOfAccessory
                                        HydAccessories.Item(i).ItemID.Value = strItemIDOfAccessory

                                        strItemIDOfAccessory = GetItemIDValue(CompCodeISOPrefix, strTempItemID, ItemIDCount, DRGSetting.ComponentItemIDSeparator, DRGSetting.CompGroupIdenticalItems)
                                        'Accessory Item ID of accy as per component
                                        If DRGSetting.DisplayAccessoryItemIDAsPerComponent Then
                                            strItemIDOfAccessory = GetAccessoryIDAsSubItemOfComponent(DRGSetting, CompItemID, strItemIDOfAccessory)
                                        End If

                                        HydAccessories.Item(j).ItemID.Value = strItemIDOfAccessory
                                        ItemCountList.Add(1, 1)
                                        ItemCountList.Add(2, 2)

                                    End If
                                End If
                            Next
                        End If
                    End If
                Else
                    ' In per-component mode, kept accessories reserve their existing number, so
                    ' "12-2" under "12" reserves 2.
                    If DRGSetting.DisplayAccessoryItemIDAsPerComponent Then
                        Dim CompIDForAccry As String
                        CompIDForAccry = GetCompIDforAccessoryFromCompITemID(DRGSetting, CompItemID)
                        Dim newAccId As String = RemoveCompIDFromAccessoryItemID(oAccessory.ItemID.Value.ToString, CompIDForAccry, DRGSetting)
                        Dim accySeqNum As Integer = GetSequenceNoFromItemID(DRGSetting, newAccId, 0)
                        If Not ItemSeqNumberSortedList.ContainsKey(accySeqNum) Then
                            ItemSeqNumberSortedList.Add(accySeqNum, accySeqNum)
                        End If
                    End If
                End If

            Next
        End If
    End Sub

#End Region


End Class
