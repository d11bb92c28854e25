Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD2022_Utility
Imports HyDrawCAD_InsertSymbol

Partial Public Class FPartsList
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region
    ''' <summary>
    ''' Merges rows for the first item-numbering format in one forward pass. Each surviving row i
    ''' absorbs every later surviving row j that has the same ParentHandle group, the same parsed
    ''' key and matching attribute columns. Rows whose number does not parse are merged only when
    ''' both are child entities. Every surviving row's Quantity is reset here, so the final counts
    ''' come only from this pass.
    ''' </summary>
    Public Sub NamingFormatOption1()
        Dim i As Int16
        Dim j As Int16
        Dim itemNo As String
        Dim type1 As String = String.Empty
        Dim nextNumber As String = String.Empty


        For i = 0 To partsListTable.Rows.Count - 1
            ' A row already set to "NA" was absorbed by an earlier row and is skipped. Every other
            ' row starts at 1 and gains 1 per absorbed row, so three matching rows leave 3 on the
            ' first and "NA" on the other two.
            If partsListTable.Rows(i)("Quantity") <> "NA" Then
                partsListTable.Rows(i)("Quantity") = 1

                ' AssemblyID is treated as a prefix to remove from the item number before parsing,
                ' and it is put back when ItemID is rebuilt.
                Dim textOverrideValue As String = partsListTable.Rows(i)("AssemblyID")


                ' Group ID from the entity's ParentHandle xdata. It is empty when the handle text
                ' is empty, the entity has no such xdata or the lookup hits an AutoCAD exception,
                ' and two empty IDs compare equal.
                Dim ComponentName = GetChildEntitiesXdata(partsListTable.Rows(i)("Name"))
                Dim partValue As String = partsListTable.Rows(i)(0)

                ' The prefix is removed only when the trimmed item number starts with it. Only the
                ' leading occurrence is removed: with AssemblyID "A" and item number "A1A" the
                ' parsed value is "1A".
                If textOverrideValue.Trim() <> "" Then
                    If partsListTable.Rows(i)(0).Trim().StartsWith(textOverrideValue) Then
                        partValue = partsListTable.Rows(i)(0).ToString().TrimStart().Substring(textOverrideValue.Length)
                    End If
                End If


                ' The value left in type1 after this call is the key compared against later rows.
                ' When the number does not parse, the row falls through to the child-entity
                ' branch.
                If isItemNoInNumberAlphabetForm(partValue, type1, nextNumber) = True Then

                    ' Row i's key is copied out because type1 is overwritten by the parse of each
                    ' row j below.
                    itemNo = type1
                    ' Only later rows are scanned, because earlier rows were already handled as
                    ' row i or marked "NA".
                    For j = i + 1 To partsListTable.Rows.Count - 1
                        If partsListTable.Rows(j)("Quantity").ToString <> "NA" Then
                            Dim textOverrideValue1 As String = partsListTable.Rows(j)("AssemblyID")

                            Dim ComponentName1 = GetChildEntitiesXdata(partsListTable.Rows(j)("Name"))

                            ' Rows are compared only inside the same parent group, ignoring case.
                            ' The group ID is read again from the drawing for every pair.
                            If ComponentName.ToUpperInvariant() = ComponentName1.ToUpperInvariant() Then
                                Dim partValue1 As String = partsListTable.Rows(j)(0)

                                If textOverrideValue1.Trim() <> "" Then
                                    If partsListTable.Rows(j)(0).Trim().StartsWith(textOverrideValue1) Then
                                        partValue1 = partsListTable.Rows(j)(0).ToString().TrimStart().Substring(textOverrideValue1.Length)
                                    End If
                                End If

                                If isItemNoInNumberAlphabetForm(partValue1, type1, nextNumber) = True Then
                                    ' Keys are compared case-insensitively, so keys that differ
                                    ' only in letter case are merged.
                                    If UCase(itemNo) = UCase(type1) Then
                                        If CheckGroupingForPartsList(partsListTable, partsListTable.Rows(i), partsListTable.Rows(j)) = True Then
                                            ' Marking row j "NA" removes it from later outer and
                                            ' inner scans, so each row is counted at most once.
                                            partsListTable.Rows(i)("Quantity") = partsListTable.Rows(i)("Quantity") + 1
                                            partsListTable.Rows(j)("Quantity") = "NA"
                                            If (textOverrideValue.Trim() <> "") Then
                                                ' ItemID becomes prefix plus key, so AssemblyID "A-"
                                                ' and key "12" give "A-12". Any part of the item
                                                ' number outside the key is dropped from the merged
                                                ' row.
                                                partsListTable.Rows(i)("ItemID") = textOverrideValue + itemNo
                                            Else
                                                partsListTable.Rows(i)("ItemID") = itemNo
                                            End If

                                            ' The absorbed row's handles are appended so the
                                            ' merged row keeps every entity it stands for.
                                            ' ComponentName for row i was read before this, so the
                                            ' longer Name is not parsed again here.
                                            partsListTable.Rows(i)("Name") &= ";" & partsListTable.Rows(j)("Name")
                                        End If

                                    End If
                                End If
                            End If
                        End If
                    Next
                Else
                    ' Fallback for item numbers that do not parse. No item-number comparison is
                    ' made, so rows i and j merge on parent group and CheckGroupingForPartsList
                    ' alone, and both must be child entities.
                    If isChildEntity(partsListTable.Rows(i)("Name")) = True Then
                        For j = i + 1 To partsListTable.Rows.Count - 1
                            If partsListTable.Rows(j)("Quantity").ToString <> "NA" Then
                                Dim textOverrideValue1 As String = partsListTable.Rows(j)("AssemblyID")
                                If isChildEntity(partsListTable.Rows(j)("Name")) = True Then
                                    Dim ComponentName1 = GetChildEntitiesXdata(partsListTable.Rows(j)("Name"))
                                    If ComponentName.ToUpperInvariant() = ComponentName1.ToUpperInvariant() Then
                                        If CheckGroupingForPartsList(partsListTable, partsListTable.Rows(i), partsListTable.Rows(j)) = True Then
                                            partsListTable.Rows(i)("Quantity") = partsListTable.Rows(i)("Quantity") + 1
                                            partsListTable.Rows(j)("Quantity") = "NA"
                                            If (textOverrideValue.Trim() <> "") Then
                                                ' Here ItemID is rebuilt from row i's whole stripped
                                                ' item number rather than from a parsed key.
                                                partsListTable.Rows(i)("ItemID") = textOverrideValue + partValue
                                            Else
                                                partsListTable.Rows(i)("ItemID") = partValue
                                            End If

                                            partsListTable.Rows(i)("Name") &= ";" & partsListTable.Rows(j)("Name")
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If


            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the group ID stored in an entity's ParentHandle xdata, given the row's Name text.
    ''' The text is first reduced to a bare handle, so "Key123_4" becomes "123". The result is empty
    ''' for empty text, for missing xdata or after an AutoCAD exception.
    ''' </summary>
    Public Function GetChildEntitiesXdata(ByVal EntityHandleValue As String) As String

        Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim GroupID As String = String.Empty
        Dim obId As ObjectId

        ' Replace removes every "Key" in the text, not only a leading one.
        If EntityHandleValue.Contains("Key") = True Then
            EntityHandleValue = EntityHandleValue.Replace("Key", "")
        End If
        ' Everything from the last underscore onward is cut off, so "123_4" becomes "123".
        If EntityHandleValue.Contains("_") = True Then
            EntityHandleValue = EntityHandleValue.Remove(EntityHandleValue.LastIndexOf("_"))
        End If

        If EntityHandleValue <> String.Empty Then
            ' CType converts the text as a number into the Int64 handle value, so text that is not
            ' numeric throws an InvalidCastException, which is not caught here. GetObjectId is
            ' called with createIfNotFound set to False.
            obId = acDoc.Database.GetObjectId(False, New Handle(CType(EntityHandleValue, Int64)), 0)

            Dim acTrans As Transaction
            acTrans = acDoc.Database.TransactionManager.StartTransaction()
            Try
                Dim acEnt As Entity
                acEnt = DirectCast(acTrans.GetObject(obId, OpenMode.ForRead), Entity)
                Dim xData As ResultBuffer = acEnt.GetXDataForApplication("ParentHandle")
                ' In an xdata ResultBuffer, element 0 is the registered application name, so
                ' element 1 is the first stored value. The ParentHandle data must therefore hold
                ' at least two entries.
                If xData IsNot Nothing Then
                    'get ID from x-data. 
                    GroupID = xData.AsArray()(1).Value
                End If
                acTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ' On an AutoCAD exception, for example when the object cannot be opened, the
                ' transaction is aborted and GroupID stays empty. Other exception types are not
                ' caught.
                acTrans.Abort()
            Finally
                acTrans.Dispose()
            End Try
        End If
        Return GroupID
    End Function
    ''' <summary>
    ''' Returns True when every compared column holds the same text in both rows, ignoring case, and
    ''' at least one column was compared. ItemID, Quantity and Name are always skipped because a
    ''' merge rewrites them, and ComponentType is also skipped when GroupByComponentCode is off. The
    ''' first mismatch ends the check with False, and a Nothing table or a table with only skipped
    ''' columns also gives False.
    ''' </summary>
    Private Function CheckGroupingForPartsList(ByVal partsListTable As DataTable, ByVal oRow1 As DataRow, ByVal oRow2 As DataRow) As Boolean

        Dim groupingMatched As Boolean
        Dim i As Integer = 0
        Dim matchCount As Integer = 0
        If IsNothing(partsListTable) = False Then
            For i = 0 To partsListTable.Columns.Count - 1
                ' The setting is read again for every column. When it is on, ComponentType is
                ' compared like any other attribute column.
                If oSettings.GroupByComponentCode Then
                    If partsListTable.Columns(i).ColumnName.ToUpperInvariant <> "ItemID".ToUpperInvariant And _
                                          partsListTable.Columns(i).ColumnName.ToUpperInvariant <> "Quantity".ToUpperInvariant And _
                                          partsListTable.Columns(i).ColumnName.ToUpperInvariant <> "Name".ToUpperInvariant Then
                        ' Values are compared as text, so a DBNull cell and an empty string count
                        ' as equal.
                        If oRow1(i).ToString.ToUpperInvariant = oRow2(i).ToString.ToUpperInvariant Then
                            matchCount += 1
                        Else
                            groupingMatched = False
                            ' groupingMatched still holds its default False here.
                            Exit Function

                        End If

                    End If
                Else
                    If partsListTable.Columns(i).ColumnName.ToUpperInvariant <> "ItemID".ToUpperInvariant And _
                        partsListTable.Columns(i).ColumnName.ToUpperInvariant <> "Quantity".ToUpperInvariant And _
                        partsListTable.Columns(i).ColumnName.ToUpperInvariant <> "Name".ToUpperInvariant _
                        And partsListTable.Columns(i).ColumnName.ToUpperInvariant <> "ComponentType".ToUpperInvariant Then
                        If oRow1(i).ToString.ToUpperInvariant = oRow2(i).ToString.ToUpperInvariant Then
                            matchCount += 1
                        Else
                            groupingMatched = False
                            Exit Function
                        End If

                    End If
                End If
            Next
        End If

        ' matchCount is positive whenever any column was compared, since a mismatch would already
        ' have returned.
        If matchCount > 0 Then
            groupingMatched = True

        Else

        End If

        Return groupingMatched

    End Function
    ''' <summary>
    ''' Same merge as NamingFormatOption1, but for the second numbering format, parsed by
    ''' isItemNoInNamingFormat2. The AssemblyID prefix is removed by length rather than by Replace.
    ''' </summary>
    Public Sub NamingFormatOption2()
        Dim i As Int16
        Dim j As Int16
        Dim itemNo As String
        Dim type1 As String = String.Empty
        Dim nextNumber As String = String.Empty


        For i = 0 To partsListTable.Rows.Count - 1
            If partsListTable.Rows(i)("Quantity") <> "NA" Then
                partsListTable.Rows(i)("Quantity") = 1

                Dim textOverrideValue As String = partsListTable.Rows(i)("AssemblyID")
                Dim ComponentName = GetChildEntitiesXdata(partsListTable.Rows(i)("Name"))

                Dim partValue As String = partsListTable.Rows(i)(0)

                If textOverrideValue.Trim() <> "" Then
                    If partsListTable.Rows(i)(0).Trim().StartsWith(textOverrideValue) Then
                        ' Substring drops exactly the prefix's length from the start. With
                        ' AssemblyID "A" and item number "A1A" the parsed value is "1A", as in
                        ' options 1 and 3.
                        partValue = partsListTable.Rows(i)(0).ToString().Substring(textOverrideValue.Length)
                    End If
                End If

                ' As in option 1, the key left in type1 is copied to itemNo and compared with each
                ' later row's key.
                If isItemNoInNamingFormat2(partValue, type1, nextNumber) = True Then

                    itemNo = type1
                    For j = i + 1 To partsListTable.Rows.Count - 1
                        If partsListTable.Rows(j)("Quantity").ToString <> "NA" Then
                            Dim textOverrideValue1 As String = partsListTable.Rows(j)("AssemblyID")
                            Dim ComponentName1 = GetChildEntitiesXdata(partsListTable.Rows(j)("Name"))
                            If ComponentName.ToUpperInvariant() = ComponentName1.ToUpperInvariant() Then
                                Dim partValue1 As String = partsListTable.Rows(j)(0)

                                If textOverrideValue1.Trim() <> "" Then
                                    If partsListTable.Rows(j)(0).Trim().StartsWith(textOverrideValue1) Then
                                        partValue1 = partsListTable.Rows(j)(0).ToString().Substring(textOverrideValue1.Length)
                                    End If
                                End If
                                If isItemNoInNamingFormat2(partValue1, type1, nextNumber) = True Then
                                    If UCase(itemNo) = UCase(type1) Then
                                        If CheckGroupingForPartsList(partsListTable, partsListTable.Rows(i), partsListTable.Rows(j)) = True Then
                                            partsListTable.Rows(i)("Quantity") = partsListTable.Rows(i)("Quantity") + 1
                                            partsListTable.Rows(j)("Quantity") = "NA"
                                            If (textOverrideValue.Trim() <> "") Then
                                                partsListTable.Rows(i)("ItemID") = textOverrideValue + itemNo
                                            Else
                                                partsListTable.Rows(i)("ItemID") = itemNo
                                            End If

                                            partsListTable.Rows(i)("Name") &= ";" & partsListTable.Rows(j)("Name")
                                        End If

                                    End If
                                End If
                            End If
                        End If
                    Next
                Else
                    ' Same child-entity fallback as option 1: unparsed rows merge on parent group
                    ' and attribute columns only, and ItemID takes the whole stripped item number.
                    If isChildEntity(partsListTable.Rows(i)("Name")) = True Then
                        For j = i + 1 To partsListTable.Rows.Count - 1
                            If partsListTable.Rows(j)("Quantity").ToString <> "NA" Then
                                Dim textOverrideValue1 As String = partsListTable.Rows(j)("AssemblyID")
                                If isChildEntity(partsListTable.Rows(j)("Name")) = True Then
                                    Dim ComponentName1 = GetChildEntitiesXdata(partsListTable.Rows(j)("Name"))
                                    If ComponentName.ToUpperInvariant() = ComponentName1.ToUpperInvariant() Then
                                        If CheckGroupingForPartsList(partsListTable, partsListTable.Rows(i), partsListTable.Rows(j)) = True Then
                                            partsListTable.Rows(i)("Quantity") = partsListTable.Rows(i)("Quantity") + 1
                                            partsListTable.Rows(j)("Quantity") = "NA"
                                            If (textOverrideValue.Trim() <> "") Then
                                                partsListTable.Rows(i)("ItemID") = textOverrideValue + partValue
                                            Else
                                                partsListTable.Rows(i)("ItemID") = partValue
                                            End If

                                            partsListTable.Rows(i)("Name") &= ";" & partsListTable.Rows(j)("Name")
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If


            End If
        Next

    End Sub
    ''' <summary>
    ''' Reduces the Name text to a bare handle the same way GetChildEntitiesXdata does, then asks
    ''' oSymbolProperty whether that entity is a child entity. Empty text gives False, and the same
    ''' numeric-text requirement applies to the handle.
    ''' </summary>
    Private Function isChildEntity(ByVal EntityHandleValue As String) As Boolean
        If EntityHandleValue.Contains("Key") = True Then
            EntityHandleValue = EntityHandleValue.Replace("Key", "")
        End If
        If EntityHandleValue.Contains("_") = True Then
            EntityHandleValue = EntityHandleValue.Remove(EntityHandleValue.LastIndexOf("_"))
        End If

        If EntityHandleValue <> String.Empty Then
            Return oSymbolProperty.IsChildEntity(Core.Application.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, New Handle(CType(EntityHandleValue, Int64)), 0))
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same merge as NamingFormatOption1, with the third numbering format parsed by
    ''' isItemNoInNamingFormat3 and the leading prefix removed by length.
    ''' </summary>
    Public Sub NamingFormatOption3()
        Dim i As Int16
        Dim j As Int16
        Dim itemNo As String
        Dim type1 As String = String.Empty
        Dim nextNumber As String = String.Empty


        For i = 0 To partsListTable.Rows.Count - 1
            If partsListTable.Rows(i)("Quantity") <> "NA" Then
                partsListTable.Rows(i)("Quantity") = 1

                Dim textOverrideValue As String = partsListTable.Rows(i)("AssemblyID")
                Dim ComponentName = GetChildEntitiesXdata(partsListTable.Rows(i)("Name"))

                Dim partValue As String = partsListTable.Rows(i)(0)

                If textOverrideValue.Trim() <> "" Then
                    If partsListTable.Rows(i)(0).Trim().StartsWith(textOverrideValue) Then
                        ' Only the leading occurrence of the prefix is removed, as in option 1.
                        partValue = partsListTable.Rows(i)(0).ToString().TrimStart().Substring(textOverrideValue.Length)
                    End If
                End If

                If isItemNoInNamingFormat3(partValue, type1, nextNumber) = True Then

                    itemNo = type1
                    For j = i + 1 To partsListTable.Rows.Count - 1
                        If partsListTable.Rows(j)("Quantity").ToString <> "NA" Then
                            Dim textOverrideValue1 As String = partsListTable.Rows(j)("AssemblyID")
                            Dim ComponentName1 = GetChildEntitiesXdata(partsListTable.Rows(j)("Name"))
                            If ComponentName.ToUpperInvariant() = ComponentName1.ToUpperInvariant() Then
                                Dim partValue1 As String = partsListTable.Rows(j)(0)

                                If textOverrideValue1.Trim() <> "" Then
                                    If partsListTable.Rows(j)(0).Trim().StartsWith(textOverrideValue1) Then
                                        partValue1 = partsListTable.Rows(j)(0).ToString().TrimStart().Substring(textOverrideValue1.Length)
                                    End If
                                End If

                                If isItemNoInNamingFormat3(partValue1, type1, nextNumber) = True Then
                                    If UCase(itemNo) = UCase(type1) Then
                                        If CheckGroupingForPartsList(partsListTable, partsListTable.Rows(i), partsListTable.Rows(j)) = True Then
                                            partsListTable.Rows(i)("Quantity") = partsListTable.Rows(i)("Quantity") + 1
                                            partsListTable.Rows(j)("Quantity") = "NA"
                                            If (textOverrideValue.Trim() <> "") Then
                                                partsListTable.Rows(i)("ItemID") = textOverrideValue + itemNo
                                            Else
                                                partsListTable.Rows(i)("ItemID") = itemNo
                                            End If

                                            partsListTable.Rows(i)("Name") &= ";" & partsListTable.Rows(j)("Name")
                                        End If

                                    End If
                                End If
                            End If
                        End If
                    Next
                Else
                    If isChildEntity(partsListTable.Rows(i)("Name")) = True Then
                        For j = i + 1 To partsListTable.Rows.Count - 1
                            If partsListTable.Rows(j)("Quantity").ToString <> "NA" Then
                                Dim textOverrideValue1 As String = partsListTable.Rows(j)("AssemblyID")
                                If isChildEntity(partsListTable.Rows(j)("Name")) = True Then
                                    Dim ComponentName1 = GetChildEntitiesXdata(partsListTable.Rows(j)("Name"))
                                    If ComponentName.ToUpperInvariant() = ComponentName1.ToUpperInvariant() Then
                                        If CheckGroupingForPartsList(partsListTable, partsListTable.Rows(i), partsListTable.Rows(j)) = True Then
                                            partsListTable.Rows(i)("Quantity") = partsListTable.Rows(i)("Quantity") + 1
                                            partsListTable.Rows(j)("Quantity") = "NA"
                                            If (textOverrideValue.Trim() <> "") Then
                                                partsListTable.Rows(i)("ItemID") = textOverrideValue + partValue
                                            Else
                                                partsListTable.Rows(i)("ItemID") = partValue
                                            End If

                                            partsListTable.Rows(i)("Name") &= ";" & partsListTable.Rows(j)("Name")
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If


            End If
        Next
    End Sub
    ''' <summary>
    ''' Simplest format, with no prefix stripping, key parsing, xdata lookup or child-entity check.
    ''' Later rows merge into row i when their column 0 values are equal and
    ''' CheckGroupingForPartsList matches, so entities under different parent groups can merge here.
    ''' </summary>
    Public Sub NamingFormatOption4()
        Dim i As Int16
        Dim j As Int16


        For i = 0 To partsListTable.Rows.Count - 1
            If partsListTable.Rows(i)("Quantity") <> "NA" Then
                ' As in the other options, each surviving row restarts at 1 and gains 1 for every
                ' row it absorbs.
                partsListTable.Rows(i)("Quantity") = 1
                For j = i + 1 To partsListTable.Rows.Count - 1
                    If partsListTable.Rows(j)("Quantity").ToString <> "NA" Then


                        ' The whole item numbers, prefix included, must be equal, compared as raw
                        ' column values.
                        If partsListTable.Rows(i)(0) = partsListTable.Rows(j)(0) Then

                            If CheckGroupingForPartsList(partsListTable, partsListTable.Rows(i), partsListTable.Rows(j)) = True Then
                                partsListTable.Rows(i)("Quantity") = partsListTable.Rows(i)("Quantity") + 1
                                partsListTable.Rows(j)("Quantity") = "NA"
                                ' ItemID is set to row i's own item number, so it keeps any
                                ' prefix.
                                partsListTable.Rows(i)("ItemID") = partsListTable.Rows(i)(0)
                                partsListTable.Rows(i)("Name") &= ";" & partsListTable.Rows(j)("Name")
                            End If

                        End If
                    End If
                Next

            End If
        Next
    End Sub


End Class
