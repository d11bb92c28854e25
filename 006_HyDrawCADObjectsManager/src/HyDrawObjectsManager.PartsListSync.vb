Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD2022_Utility
Imports HyDrawCAD_InsertSymbol
Imports HyDrawSystem
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

Partial Public Class HyDrawObjectsManager
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication
#Region "HyDraw Komponenten Functions"


    ''' <summary>
    ''' Update Part List Table für verbaute Komponenten wenn bei... geändert wurde
    ''' </summary>
    Private Shared Sub UpdatePartListTableForComps(oSymbolCol As ObjectIdCollection, drgSettings As Settings, SymbolProp As SymbolProperty)

        ' compSymbProp is only passed to GetCompObject. intSymbolCount and PropertyItem are
        ' declared once for the whole run, so their values carry over between columns, rows and
        ' tables until they are overwritten.
        Dim acDoc = acApp.DocumentManager.MdiActiveDocument
        Dim isAccessoriesCount As Boolean = False
        Dim compSymbProp As New SymbolProperty(acDoc)
        Dim PropertyItem As PropertySpec = Nothing
        Dim intSymbolCount As Integer = 0

        ' The filter matches every entity that has xdata for the application
        ' "VESTHyDrawPartsList". Tables are then picked out from that set by type.
        Dim acSSPrompt As PromptSelectionResult
        Dim acSelPartlist As SelectionSet

        ' Assign the filter criteria to a TypedValue array.
        Dim acFilterValue(0) As TypedValue
        'Alle Components in der Zeichnung finden:
        acFilterValue.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawPartsList"), 0)
        Dim acSSrchFltr As SelectionFilter = New SelectionFilter(acFilterValue)

        'GetSelection:
        acSSPrompt = acDoc.Editor.SelectAll(acSSrchFltr)
        acSelPartlist = acSSPrompt.Value

        ' SelectAll returns a non-OK status when nothing matches the filter, so a drawing without
        ' tagged parts lists leaves the method before any transaction or lock is taken.
        If acSSPrompt.Status = PromptStatus.OK Then
            acSelPartlist = acSSPrompt.Value
            If IsNothing(acSelPartlist) Then Exit Sub
        Else
            Exit Sub
        End If


        ' The lock is taken after the transaction starts. Both are released in the Finally block,
        ' so they are freed on every path out of the Try.
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.AutoWrite, Nothing, Nothing, False)
        Dim arrSelected() As ObjectId
        Try
            arrSelected = acSelPartlist.GetObjectIds()
            For Each sID In arrSelected
                ' Entities are opened for read, and only tables are upgraded to write, because
                ' only tables get cell and xdata edits.
                Dim acEnt As Entity = acTrans.GetObject(sID, OpenMode.ForRead)
                Dim acTable As Table
                If TypeOf acEnt Is Table Then
                    acTable = acEnt
                    acTable.UpgradeOpen()

                    Dim wIsChanged As Boolean = False

                    ' Every row is scanned, header rows included. Rows without "Handle" custom
                    ' data either throw or yield "", and both cases are skipped.
                    For i = 0 To acTable.Rows.Count - 1
                        isAccessoriesCount = False
                        Dim strValue As String = ""
                        Try
                            strValue = acTable.Rows(i).GetCustomData("Handle")
                        Catch
                        End Try
                        If Not strValue = "" Then
                            ' The row must name a component or accessory. The text is upper-cased
                            ' before it is cleaned, so the markers are found in any case. For
                            ' example, "1234_comp;5678KEY" becomes "1234;5678" and splits into
                            ' "1234" and "5678".
                            If strValue.ToUpper.Contains("COMP") Or strValue.ToUpper.Contains("ACCESSORYID") Then
                                strValue = strValue.ToUpper.Replace("_COMP", "")
                                strValue = strValue.ToUpper.Replace("KEY", "")
                                Dim splitHandleValue = strValue.Split(";").ToArray

                                For Each hValue In splitHandleValue
                                    Dim aID As String = ""
                                    If hValue.ToUpper.Contains("ACCESSORYID") Then
                                        isAccessoriesCount = True
                                        ' An accessory entry carries its owner's handle before the
                                        ' first underscore and the accessory key after it. For
                                        ' example, "4321_ACCESSORYID3" gives hValue "4321" and aID
                                        ' "ACCESSORYID3", already upper-cased. Once an accessory
                                        ' is seen, isAccessoriesCount stays True for the rest of
                                        ' the row.
                                        Dim splitAccValue = hValue.Split("_").ToArray
                                        hValue = splitAccValue(0)
                                        aID = splitAccValue(1)
                                    End If

                                    If Not hValue = "" Then
                                        ' The handle text is converted with CLng, so it must be a
                                        ' number CLng accepts. Otherwise the exception reaches the
                                        ' outer handler and the whole transaction is aborted.
                                        ' acadObject is late-bound, so its members are resolved at
                                        ' run time.
                                        Dim objID As ObjectId = ActiveDWGDocument.Database.GetObjectId(False, New Autodesk.AutoCAD.DatabaseServices.Handle(CLng(hValue)), 0)
                                        Dim acadObject As Object = GetCompObject(objID, compSymbProp)

                                        ' Only rows that reference one of the edited symbols are
                                        ' updated. All other rows keep their contents.
                                        If oSymbolCol.Contains(objID) Then
                                            Dim wTableChanged As Boolean = wIsChanged
                                            wIsChanged = False
                                            intSymbolCount = 1
                                            For q As Integer = 0 To acTable.Columns.Count - 1
                                                Try
                                                    Dim qtyKey As String = acTable.Columns(q).GetCustomData("ColumnName")
                                                    If qtyKey.ToUpperInvariant = "QTY" Or qtyKey.ToUpperInvariant = "QUANTITY" Then
                                                        intSymbolCount = CInt(acTable.Cells(i, q).Value)
                                                        Exit For
                                                    End If
                                                Catch
                                                End Try
                                            Next
                                            For j = 0 To acTable.Columns.Count - 1
                                                Dim strDictKey As String = ""
                                                Try
                                                    ' The column's "ColumnName" custom data is the
                                                    ' property key for every cell in that column.
                                                    ' Columns without it throw or yield "", and both
                                                    ' cases are skipped.
                                                    strDictKey = acTable.Columns(j).GetCustomData("ColumnName")
                                                Catch ex As Exception
                                                End Try
                                                If Not strDictKey = "" Then
                                                    ' For accessories, the key is looked up in the
                                                    ' accessory's ModelData, and "ITEMID" falls back to
                                                    ' the accessory's ItemID. Any exception here is
                                                    ' swallowed, and the column is then skipped.
                                                    If isAccessoriesCount Then
                                                        Try
                                                            Dim acc As Accessory = acadObject.Accessories(aID)
                                                            If acc.ModelData.PropertyExists(strDictKey) Then
                                                                PropertyItem = acc.ModelData.Item(strDictKey)
                                                            ElseIf strDictKey.ToUpperInvariant.Equals("ITEMID") Then
                                                                PropertyItem = acc.ItemID
                                                            Else
                                                                'NOT in programm not used in HYDrawPartsList
                                                                If strDictKey.ToUpperInvariant = "QTY" Or strDictKey.ToUpperInvariant = "QUANTITY" Then
                                                                    ' A quantity column is not updated. Its cell value
                                                                    ' is stored as the multiplier for number properties
                                                                    ' in later columns of the same row, and then the
                                                                    ' column is skipped.
                                                                    intSymbolCount = CInt(acTable.Cells(i, j).Value)
                                                                End If
                                                                Continue For
                                                            End If
                                                        Catch ex As Exception
                                                            PropertyItem = Nothing
                                                        End Try
                                                    Else
                                                        ' For components, ModelData takes precedence over
                                                        ' DesignData. "ITEMID" falls back to the symbol's
                                                        ' ItemID.
                                                        If acadObject.ModelData.PropertyExists(strDictKey) = True Then
                                                            PropertyItem = acadObject.ModelData.Item(strDictKey)
                                                        ElseIf acadObject.DesignData.PropertyExists(strDictKey) = True Then
                                                            PropertyItem = acadObject.DesignData.Item(strDictKey)
                                                        ElseIf strDictKey.ToUpperInvariant.Equals("ITEMID") Then
                                                            PropertyItem = acadObject.Symbol.ItemID
                                                        Else
                                                            'NOT in programm not used in HYDrawPartsList
                                                            If strDictKey.ToUpperInvariant = "QTY" Or strDictKey.ToUpperInvariant = "QUANTITY" Then
                                                                ' Unlike the accessory branch, this path has no
                                                                ' local handler. A non-numeric quantity cell here
                                                                ' therefore aborts the whole transaction.
                                                                intSymbolCount = CInt(acTable.Cells(i, j).Value)
                                                            End If
                                                            Continue For
                                                        End If
                                                    End If

                                                    If Not PropertyItem Is Nothing Then
                                                        ' Assembly and item IDs are written only into a
                                                        ' column keyed "ITEMID". In any other column they
                                                        ' are skipped.
                                                        If PropertyItem.InternalName.ToUpperInvariant = "ASSEMBLYID" Or PropertyItem.InternalName.ToUpperInvariant = "ITEMID" Then
                                                            If strDictKey.ToUpperInvariant = "ITEMID" Then
                                                                Dim oldSep As String = "."
                                                                ' The separator depends on the drawing settings: "-"
                                                                ' for Minus and "." otherwise. It is used both to
                                                                ' split the existing cell text and to build the new
                                                                ' text.
                                                                If drgSettings.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Minus Then
                                                                    oldSep = "-"
                                                                End If
                                                                Dim oldAssemID As String
                                                                Try
                                                                    ' The cell text is split at the first separator. For
                                                                    ' example, "A1.12" gives oldAssemID "A1" and
                                                                    ' oldItemID "12". Text without a separator makes
                                                                    ' Remove(-1) throw, which leaves oldAssemID empty
                                                                    ' and oldItemID as the whole text.
                                                                    oldAssemID = acTable.Cells(i, j).Value.ToString().Remove(acTable.Cells(i, j).Value.ToString().IndexOf(oldSep))
                                                                Catch
                                                                    oldAssemID = String.Empty
                                                                End Try
                                                                Dim oldItemID As String
                                                                'get value
                                                                If oldAssemID <> String.Empty Then
                                                                    oldItemID = acTable.Cells(i, j).Value.ToString().Replace(oldAssemID & oldSep, "")
                                                                Else
                                                                    oldItemID = acTable.Cells(i, j).Value
                                                                End If

                                                                'Port
                                                                If PropertyItem.InternalName.ToUpperInvariant = "ASSEMBLYID" Then
                                                                    ' When the assembly ID changes to a non-empty value,
                                                                    ' the new prefix is joined to the old item part. For
                                                                    ' example, "A1.12" with new value "B2" becomes
                                                                    ' "B2.12". When the new value is empty and the old
                                                                    ' prefix is not, only "12" is kept.
                                                                    If oldAssemID.ToUpperInvariant <> PropertyItem.Value.ToUpperInvariant And PropertyItem.Value <> "" Then
                                                                        SetCustomData(acTable, i, j, "ITEMID", PropertyItem.Value & oldSep & oldItemID, PropertyItem.Datatype)
                                                                    Else
                                                                        If oldAssemID.ToUpperInvariant <> PropertyItem.Value.ToUpperInvariant Then
                                                                            SetCustomData(acTable, i, j, "ITEMID", oldItemID, PropertyItem.Datatype)
                                                                        End If
                                                                    End If
                                                                ElseIf PropertyItem.InternalName.ToUpperInvariant = "ITEMID" Then
                                                                    'Check auf den Column MENGE/QTY soll immer auf 1 stehen
                                                                    Dim celMenge As Integer = 0
                                                                    Dim colValue As String
                                                                    ' The quantity is searched for in the same row.
                                                                    ' Columns without "ColumnName" throw and are passed
                                                                    ' over. If no quantity column exists or its text
                                                                    ' does not parse, celMenge stays 0 and the
                                                                    ' single-item branch below is taken.
                                                                    For k = 0 To acTable.Columns.Count - 1
                                                                        Dim isColVisible As Boolean = True
                                                                        Try
                                                                            colValue = acTable.Columns(k).GetCustomData("ColumnName")
                                                                            If colValue.ToUpperInvariant = "QTY" Or colValue.ToUpperInvariant = "QUANTITY" Then
                                                                                celMenge = Integer.Parse(acTable.Cells(i, k).Value)
                                                                                Exit For
                                                                            End If
                                                                        Catch ex As Exception
                                                                            isColVisible = False
                                                                        End Try
                                                                    Next

                                                                    Dim SymbAssemblID As String = SymbolProp.GetAssemblyID(objID)
                                                                    ' With a quantity above 1, only one segment of the
                                                                    ' property value is kept. With an assembly ID,
                                                                    ' "A1.12.3" yields "12" (the text after the first
                                                                    ' separator, up to the next one). Without an
                                                                    ' assembly ID, "12.3" yields "12". A value with no
                                                                    ' separator is kept whole.
                                                                    If celMenge > 1 Then
                                                                        Dim strTemp As String
                                                                        If SymbAssemblID <> "" Then
                                                                            Dim pvID = PropertyItem.Value.ToString().Substring(PropertyItem.Value.ToString().IndexOf(oldSep) + 1)
                                                                            Try
                                                                                strTemp = pvID.ToString.Remove(pvID.IndexOf(oldSep))
                                                                            Catch
                                                                                strTemp = pvID.ToString
                                                                            End Try
                                                                        Else
                                                                            Try
                                                                                strTemp = PropertyItem.Value.ToString.Remove(PropertyItem.Value.ToString.IndexOf(oldSep))
                                                                            Catch
                                                                                strTemp = PropertyItem.Value.ToString
                                                                            End Try
                                                                        End If

                                                                        ' Port
                                                                        If oldItemID.ToUpperInvariant <> PropertyItem.Value.ToUpperInvariant And oldAssemID <> "" Then
                                                                            SetCustomData(acTable, i, j, "ITEMID", oldAssemID & oldSep & strTemp, PropertyItem.Datatype)
                                                                        ElseIf oldItemID.ToUpperInvariant <> strTemp.ToUpperInvariant Then
                                                                            SetCustomData(acTable, i, j, "ITEMID", strTemp, PropertyItem.Datatype)
                                                                        End If
                                                                    Else
                                                                        ' With a quantity of 0 or 1, the full property value
                                                                        ' is written. The old assembly prefix is kept only
                                                                        ' when the symbol has an assembly ID and the cell
                                                                        ' already had one.
                                                                        If SymbAssemblID <> "" Then
                                                                            'Port
                                                                            If oldItemID.ToUpperInvariant <> PropertyItem.Value.ToUpperInvariant And oldAssemID <> "" Then
                                                                                SetCustomData(acTable, i, j, "ITEMID", oldAssemID & oldSep & PropertyItem.Value, PropertyItem.Datatype)
                                                                            ElseIf oldItemID.ToUpperInvariant <> PropertyItem.Value.ToUpperInvariant Then
                                                                                SetCustomData(acTable, i, j, "ITEMID", PropertyItem.Value, PropertyItem.Datatype)
                                                                            End If
                                                                        Else
                                                                            'Port
                                                                            If oldItemID.ToUpperInvariant <> PropertyItem.Value.ToUpperInvariant Then
                                                                                SetCustomData(acTable, i, j, "ITEMID", PropertyItem.Value, PropertyItem.Datatype)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Else
                                                                    'otherwiese nichts machen, ItemId ist richtig so
                                                                End If
                                                                ' The table is flagged as changed whenever an ID
                                                                ' column was handled, even if none of the branches
                                                                ' above wrote to the cell.
                                                                wIsChanged = True
                                                            Else
                                                                Continue For
                                                            End If
                                                            'is there a column name with nummersc
                                                        ElseIf PropertyItem.InternalName.ToUpperInvariant = strDictKey.ToUpperInvariant Then
                                                            ' A null cell value is replaced with "" so the
                                                            ' upper-case comparisons below can run.
                                                            If acTable.Cells(i, j).Value Is Nothing Then acTable.Cells(i, j).Value = ""

                                                            Dim TableContentValue As String = PropertyItem.Value
                                                            ' For number properties, the value is multiplied by
                                                            ' the quantity read earlier in the row. The string
                                                            ' converts to a number and back, so "2.5" with
                                                            ' quantity 4 gives "10". The quantity is read from
                                                            ' the row before its columns are processed, and is
                                                            ' 1 when the row has none.
                                                            If PropertyItem.Datatype = PropertySpec.EnumDataType.fltNumber Then
                                                                If PropertyItem.Value.Trim <> "" Then
                                                                    TableContentValue *= intSymbolCount
                                                                End If
                                                            End If
                                                            Dim IsCellColorChanged As Boolean = False
                                                            Dim TableContentValueWithUnit As String
                                                            ' The unit is taken from the last brace group in the
                                                            ' property name and shown in parentheses. For
                                                            ' example, "Weight {kg}" with value "10" gives "10
                                                            ' (kg)".
                                                            If PropertyItem.Name.Contains("{") Then
                                                                TableContentValueWithUnit = TableContentValue & " " & PropertyItem.Name.Remove(0, PropertyItem.Name.LastIndexOf("{"))
                                                                TableContentValueWithUnit = TableContentValueWithUnit.Replace("{", "(")
                                                                TableContentValueWithUnit = TableContentValueWithUnit.Replace("}", ")")
                                                            Else
                                                                TableContentValueWithUnit = TableContentValue
                                                            End If

                                                            ' The cell is rewritten only when its text matches
                                                            ' neither the bare value nor the value with its
                                                            ' unit. SetCustomData receives the raw property
                                                            ' value, not the multiplied one.
                                                            If acTable.Cells(i, j).Value.ToUpperInvariant <> TableContentValue.ToUpperInvariant Then
                                                                If acTable.Cells(i, j).Value.ToUpperInvariant <> TableContentValueWithUnit.ToUpperInvariant Then
                                                                    SetCustomData(acTable, i, j, PropertyItem.InternalName.ToUpperInvariant, PropertyItem.Value, PropertyItem.Datatype)
                                                                    wIsChanged = True
                                                                    Continue For
                                                                Else
                                                                    'Nothing changed, but Cel Color changed
                                                                    IsCellColorChanged = True
                                                                End If
                                                            Else
                                                                'Nothing changed, but Cel Color changed
                                                                IsCellColorChanged = True
                                                            End If
                                                            ' When the text already matches, only the stored
                                                            ' custom data is compared. If it differs, the new
                                                            ' value and data type are stored, and the content
                                                            ' colour and "CellColor" are reset to index 0
                                                            ' (ByBlock). If the cell has no such custom data,
                                                            ' the exception is swallowed and nothing changes.
                                                            If IsCellColorChanged Then
                                                                Dim oldValue As String = ""
                                                                Try
                                                                    oldValue = DirectCast(acTable.Cells(i, j), CellRange).GetCustomData(PropertyItem.InternalName.ToUpperInvariant)
                                                                    If oldValue.ToUpperInvariant <> PropertyItem.Value.ToUpperInvariant Then
                                                                        DirectCast(acTable.Cells(i, j), CellRange).SetCustomData(PropertyItem.InternalName.ToUpperInvariant, PropertyItem.Value)
                                                                        DirectCast(acTable.Cells(i, j), CellRange).SetCustomData("DATATYPE", PropertyItem.Datatype)
                                                                        DirectCast(acTable.Cells(i, j), CellRange).ContentColor = Color.FromColorIndex(ColorMethod.ByAci, 0)
                                                                        DirectCast(acTable.Cells(i, j), CellRange).SetCustomData("CellColor", 0)
                                                                        wIsChanged = True
                                                                        Continue For
                                                                    End If
                                                                Catch ex As Exception
                                                                End Try
                                                            End If
                                                        Else
                                                            Continue For
                                                        End If
                                                    Else
                                                        Continue For
                                                    End If
                                                End If
                                            Next
                                            ' wIsChanged is reset for each matching row and merged
                                            ' back into the table flag afterwards, so only rows with
                                            ' a changed cell are marked "IsChanged".
                                            If wIsChanged Then
                                                acTable.Rows(i).SetCustomData("IsChanged", "True")
                                            End If
                                            wIsChanged = wIsChanged Or wTableChanged

                                        End If
                                    End If
                                Next
                            End If
                        End If

                    Next
                    If wIsChanged Then
                        ' The application name must be registered before xdata can use it. The new
                        ' buffer replaces the table's xdata for that application with the name
                        ' (code 1001) and a 1040 entry holding False.
                        RegisterXDataApp(acDoc, acTrans, "VESTHyDrawPartsList")
                        Dim tablerb = New ResultBuffer()
                        tablerb.Add(New TypedValue(1001, "VESTHyDrawPartsList"))
                        tablerb.Add(New TypedValue(1040, False))
                        acTable.XData = tablerb
                    End If
                End If
            Next

            ' All table edits become permanent only here. Any exception that escapes the loops
            ' aborts the transaction, and every table is left unchanged.
            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
            acDocLock.Dispose()
        End Try


    End Sub

#End Region


End Class
