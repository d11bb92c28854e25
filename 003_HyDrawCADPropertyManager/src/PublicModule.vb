Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports System.Data
''' <summary>
''' Shared helpers for item-ID numbering, handle lookup and linked-document rows; the handle helpers
''' are private to the module.
''' </summary>
Module PublicModule

    'Get Shape ID and Item ID for accessories or assembly
    Public Sub AssignAccessoryItemID(ByVal oAccessories As HyDrawSystem.Accessories, ByVal SelectedComp As Object, ByVal oDocument As Document, ByVal DrgSetting As HyDrawCAD2022_Utility.Settings)
        ' Any exception from here on is swallowed. Accessories numbered before a failure keep
        ' their new IDs, and the rest stay empty.
        Try
            ' If the parts-list property can't be read late-bound, the inner Catch lets numbering
            ' go ahead as if accessories were included.
            Try
                ' When accessories are excluded from the parts list they get no numbers: each one
                ' becomes editable, and an empty ID is set to "?".
                If SelectedComp.internalproperties.item("IncludedAccessoriesinPartsList").value = False Then
                    For i As Integer = 0 To oAccessories.Count - 1
                        oAccessories(i).ItemID.IsReadonly = False
                        If oAccessories(i).ItemID.Value = String.Empty Then oAccessories(i).ItemID.Value = "?"
                    Next
                    Exit Sub
                End If
            Catch

            End Try

            ' Naming style and component-code grouping come from the settings stored in the
            ' document. The per-component mode, separator, No. 1 option and count style come from
            ' DrgSetting.
            Dim oSettings As HyDrawCAD2022_Utility.Settings = HyDrawCAD2022_Utility.CUtility.ReadData(oDocument)
            Dim ComponentData As New HyDrawCAD_DataInterface.ComponentData

            If oAccessories.Count > 0 Then
                ' False means each accessory draws its own ID from a document counter. True means
                ' accessory IDs are built as suffixes of the parent component's item ID.
                If DrgSetting.DisplayAccessoryItemIDAsPerComponent = False Then
                    For i As Integer = 0 To oAccessories.Count - 1
                        ' Only empty IDs are filled; existing ones keep their value and do not
                        ' advance any counter.
                        If oAccessories(i).ItemID.Value = String.Empty Then
                            Dim strItemID As String
                            Dim strCompType As String
                            If oSettings.NamingStyle = HyDrawCAD2022_Utility.Settings.EnumNamingStyle.HyDrawCAD Then
                                ' The component type's group gives the medium code, and the ID is
                                ' that code plus the next number kept for it. For example, code
                                ' "W" with next number "3" gives "W3", and saving "3" advances
                                ' that code's counter.
                                strCompType = ComponentData.GetComponentTypeGroupInternalName(oAccessories(i).ComponentType)
                                Dim strMediumCode As String = CStr(ComponentData.GetMediumCode(strCompType))
                                strItemID = HyDrawCAD2022_Utility.CUtility.GetNewItemIDMediumCode(oDocument, strMediumCode)
                                oAccessories(i).ItemID.Value = strMediumCode + strItemID
                                HyDrawCAD2022_Utility.CUtility.SaveLastItemIDUsedWithMediumCode(strItemID, oDocument, strMediumCode)
                            Else
                                ' Counters are kept per component type and component code, and the
                                ' code is prefixed to the number as in the medium-code case.
                                If oSettings.GroupByComponentCode = True Then
                                    Dim strComponentCode As String = oAccessories(i).ComponentCode
                                    strItemID = HyDrawCAD2022_Utility.CUtility.GetNewItemIDComponentCode(oDocument, oAccessories(i).ComponentType, strComponentCode)
                                    oAccessories(i).ItemID.Value = strComponentCode + strItemID
                                    HyDrawCAD2022_Utility.CUtility.SaveLastComponentCodeItemIDUsed(oDocument, oAccessories(i).ComponentType, strComponentCode, strItemID)
                                Else
                                    ' Uses one shared counter for the drawing, and the ID is the
                                    ' bare number.
                                    strItemID = HyDrawCAD2022_Utility.CUtility.GetNewItemID(oDocument)
                                    oAccessories(i).ItemID.Value = strItemID
                                    HyDrawCAD2022_Utility.CUtility.SaveLastItemIDUsed(strItemID, oDocument)
                                End If
                            End If
                        End If
                    Next
                Else
                    ' ShapeID is a handle string for the parent symbol. GetEntityFromHandle
                    ' converts it with CLng, and a failure there ends this method through the
                    ' outer Catch.
                    Dim strShapeID As String = If(SelectedComp IsNot Nothing, SelectedComp.Symbol.ShapeID, String.Empty)
                    Dim oBlockEntity As Entity = If(SelectedComp IsNot Nothing, GetEntityFromHandle(strShapeID, oDocument), Nothing)
                    Dim strItemID As String
                    Dim blnSubSymbolExisted As Boolean = False
                    If SelectedComp IsNot Nothing Then
                        ' The accessory suffixes are appended to the parent symbol's current item
                        ' ID.
                        strItemID = SelectedComp.Symbol.ItemID.value.ToString
                    Else
                        strItemID = HyDrawCAD2022_Utility.CUtility.GetNewItemID(oDocument)
                    End If
                    Dim strSeparator As String = ""
                    ' Hyphen gives "-" and Period gives "."; any other setting leaves the
                    ' separator empty, so suffixes are appended directly.
                    If DrgSetting.ItemIDSeparator = HyDrawCAD2022_Utility.Settings.EnumItemIDSeparator.Hyphen Then
                        strSeparator = "-"
                    ElseIf DrgSetting.ItemIDSeparator = HyDrawCAD2022_Utility.Settings.EnumItemIDSeparator.Period Then
                        strSeparator = "."
                    End If
                    Dim strNewTag As String
                    ' With the No. 1 option, a parent shown as "12-1" is cut back to "12", and
                    ' blnSubSymbolExisted makes the first accessory "12-2". A two-character ID
                    ' such as "-1" instead gets the separator and "A" appended.
                    If DrgSetting.DisplayItemIDAsNo1 = True Then
                        If strItemID.EndsWith(strSeparator & "1") Then
                            If strItemID.Length > strSeparator.Length + 1 Then
                                strNewTag = strItemID.Remove(strItemID.Length - (strSeparator.Length + 1))
                                strItemID = strNewTag
                                blnSubSymbolExisted = True
                            Else
                                strItemID = strItemID + strSeparator + "A"
                            End If
                        End If
                    End If

                    ' Each tag is derived from the ID of the accessory just before it, which may
                    ' have been assigned earlier in this loop. The collection's order therefore
                    ' decides the sequence.
                    For i As Integer = 0 To oAccessories.Count - 1
                        Dim strPreviousTagID As String = String.Empty
                        If i <> 0 Then
                            strPreviousTagID = oAccessories(i - 1).ItemID.Value
                        End If
                        If oAccessories(i).ItemID.Value = String.Empty Then
                            strNewTag = String.Empty
                            ' The first accessory, or one that follows an empty ID, starts the
                            ' sequence from the parent ID.
                            If strPreviousTagID = "" Then
                                ' 64 is the code just before "A", so Asci + 1 gives "A" and Asci +
                                ' 2 gives "B". For example, parent "12" with "-" gives "12-1" or
                                ' "12-A", or "12-2" or "12-B" when the parent carried the No. 1
                                ' suffix. If the count style is neither Number nor Alphabet, the
                                ' tag stays empty.
                                Dim Asci As Integer = 64
                                If blnSubSymbolExisted = True Then

                                    If DrgSetting.AccessoryItemIDCount = HyDrawCAD2022_Utility.Settings.EnumItemIDCount.Number Then
                                        strNewTag = strItemID + strSeparator + CStr(i + 2)
                                    ElseIf DrgSetting.AccessoryItemIDCount = HyDrawCAD2022_Utility.Settings.EnumItemIDCount.Alphabet Then
                                        strNewTag = strItemID + strSeparator + CStr(Chr(Asci + 2))
                                    End If
                                Else
                                    If DrgSetting.AccessoryItemIDCount = HyDrawCAD2022_Utility.Settings.EnumItemIDCount.Number Then
                                        strNewTag = strItemID + strSeparator + CStr(i + 1)
                                    ElseIf DrgSetting.AccessoryItemIDCount = HyDrawCAD2022_Utility.Settings.EnumItemIDCount.Alphabet Then
                                        strNewTag = strItemID + strSeparator + CStr(Chr(Asci + 1))
                                    End If
                                End If
                            Else
                                Dim strLastChar As String = String.Empty
                                Dim strRemain As String = String.Empty
                                ' Otherwise the previous tag is split into strRemain, the part
                                ' kept, and strLastChar, the part incremented.
                                If strPreviousTagID.Length > 1 Then
                                    ' A Substring past the end throws here and is caught, leaving
                                    ' strLastChar empty so the single-character split below is
                                    ' used. For example, previous "12-3" in a non-HyDrawCAD style
                                    ' asks for two characters after the hyphen, throws, and is
                                    ' then split into "12-" and "3".
                                    Try
                                        If strSeparator = String.Empty Then
                                            'not contain sub symbol
                                            strLastChar = strPreviousTagID.Substring(strItemID.Length, 2)
                                        Else
                                            If strPreviousTagID.Contains(strSeparator) Then
                                                ' The HyDrawCAD style takes the text after the last
                                                ' separator, so a numeric suffix such as "10" is
                                                ' kept whole.
                                                If oSettings.NamingStyle = HyDrawCAD2022_Utility.Settings.EnumNamingStyle.HyDrawCAD Then
                                                    strLastChar = strPreviousTagID.Substring(strPreviousTagID.LastIndexOf(strSeparator) + 1)
                                                Else
                                                    ' Other styles take two characters after the first
                                                    ' separator, which only succeeds for two-character
                                                    ' suffixes such as "10" in "12-10".
                                                    strLastChar = strPreviousTagID.Substring(strPreviousTagID.IndexOf(strSeparator) + 1, 2)
                                                End If

                                            Else
                                                strLastChar = strPreviousTagID.Substring(strPreviousTagID.Length - 2, 2)
                                            End If

                                        End If
                                    Catch

                                    End Try

                                    ' A non-numeric candidate, or one that contains a separator
                                    ' character, is replaced by the single character right after
                                    ' the parent ID or separator. strRemain becomes everything
                                    ' before that character.
                                    If IsNumeric(strLastChar) = False Or strLastChar.Contains(".") = True Or strLastChar.Contains("-") = True Then
                                        If strSeparator = String.Empty Then
                                            ' With no separator this needs the previous tag to be
                                            ' longer than strItemID. A shorter tag throws, and the
                                            ' outer Catch ends the method.
                                            strLastChar = strPreviousTagID.Chars(strItemID.Length)
                                            strRemain = strPreviousTagID.Remove(strItemID.Length)
                                        Else
                                            If strPreviousTagID.Contains(strSeparator) Then
                                                If oSettings.NamingStyle = HyDrawCAD2022_Utility.Settings.EnumNamingStyle.HyDrawCAD Then
                                                    strLastChar = strPreviousTagID.Chars(strPreviousTagID.LastIndexOf(strSeparator) + 1)
                                                    strRemain = strPreviousTagID.Remove(strPreviousTagID.LastIndexOf(strSeparator) + 1)
                                                Else
                                                    strLastChar = strPreviousTagID.Chars(strPreviousTagID.IndexOf(strSeparator) + 1)
                                                    strRemain = strPreviousTagID.Remove(strPreviousTagID.IndexOf(strSeparator) + 1)
                                                End If

                                            Else
                                                strLastChar = strPreviousTagID.Substring(strPreviousTagID.Length - 1)
                                                strRemain = strPreviousTagID.Remove(strPreviousTagID.Length - 1)
                                            End If

                                        End If
                                    Else
                                        ' A numeric two-character suffix keeps strLastChar as
                                        ' found, and only the kept prefix is worked out; for
                                        ' example, "12-10" gives "12-" and "10".
                                        If strSeparator = String.Empty Then
                                            strRemain = strPreviousTagID.Remove(strItemID.Length)
                                        Else
                                            If strPreviousTagID.Contains(strSeparator) Then
                                                If oSettings.NamingStyle = HyDrawCAD2022_Utility.Settings.EnumNamingStyle.HyDrawCAD Then
                                                    strRemain = strPreviousTagID.Remove(strPreviousTagID.LastIndexOf(strSeparator) + 1)
                                                Else
                                                    strRemain = strPreviousTagID.Remove(strPreviousTagID.IndexOf(strSeparator) + 1)
                                                End If

                                            Else
                                                strRemain = strPreviousTagID.Remove(strPreviousTagID.Length - 1)
                                            End If

                                        End If

                                    End If
                                Else
                                    ' A one-character previous tag is split into an empty prefix
                                    ' and that character.
                                    strLastChar = strPreviousTagID.Chars(strPreviousTagID.Length - 1)
                                    strRemain = strPreviousTagID.Remove((strPreviousTagID.Length - 1), 1)
                                End If

                                ' Numeric suffixes are incremented as a Double, so "12-9" becomes
                                ' "12-10". Other suffixes take the next character code, so "B"
                                ' becomes "C".
                                If IsNumeric(strLastChar) = True Then
                                    strNewTag = strRemain + CStr(CType(strLastChar, Double) + 1)
                                Else
                                    Dim LASTCHAROFCODE As String = strLastChar
                                    Dim asciLastCHAR As Integer = Convert.ToInt32(Convert.ToChar(LASTCHAROFCODE))
                                    strNewTag = strRemain + CStr(Chr(asciLastCHAR + 1))
                                End If

                            End If
                            ' A tag can start with the separator when strItemID is empty, as in
                            ' "-1", and that leading separator is dropped.
                            If strSeparator <> String.Empty AndAlso strNewTag.StartsWith(strSeparator) Then
                                strNewTag = strNewTag.Remove(0, 1)
                            End If
                            oAccessories(i).ItemID.Value = strNewTag.Trim
                            Dim iNumericItemID As Integer
                            ' Only a tag that parses wholly as a positive integer, such as "13",
                            ' updates the document's shared counter. "12-2" parses to 0 and is
                            ' skipped.
                            Integer.TryParse(strNewTag, iNumericItemID)

                            If iNumericItemID > 0 Then HyDrawCAD2022_Utility.CUtility.SaveLastItemIDUsed(iNumericItemID, oDocument)

                        End If
                    Next
                End If
            End If


        Catch

        End Try
    End Sub
    ''' <summary>
    ''' Opens the entity for a handle string read-only in a short transaction and returns it, or
    ''' returns Nothing if opening it or casting it to Entity fails.
    ''' </summary>
    Private Function GetEntityFromHandle(ByVal EntityHandleValue As String, ByVal oDocument As Document) As Entity
        ' The handle text is converted with CLng, so it must be a decimal number. A bad string
        ' throws here, before the Try, and reaches the caller. GetObjectId is called with
        ' createIfNotFound set to False.
        Dim objDB As Database = oDocument.Database

        'Gets symbol's object id from handle.
        Dim Id As ObjectId = objDB.GetObjectId(False, New Handle(CLng(EntityHandleValue)), Nothing)

        'Gets the transaction manager of the editor.
        Using oTrans As Transaction = oDocument.TransactionManager.StartTransaction()
            Try

                Dim oEntity As Entity = CType(oTrans.GetObject(Id, OpenMode.ForRead), Entity)

                ' The transaction only reads, so committing changes nothing, and the Using block
                ' disposes it on return.
                oTrans.Commit()

                Return oEntity
            Catch ex As System.Exception
                ' On failure, such as an object that is not an Entity, the transaction is aborted
                ' and the function falls through to return Nothing.
                oTrans.Abort()
            End Try
        End Using
        Return Nothing
    End Function
    ''' <summary>
    ''' Performs the same handle-to-ObjectId conversion as GetEntityFromHandle without opening the
    ''' object, so no transaction is started.
    ''' </summary>
    Private Function GetObjectIDFromHandle(ByVal EntityHandleValue As String, ByVal oDocument As Document) As ObjectId
        Dim objDB As Database = oDocument.Database

        'Gets symbol's object id from handle.
        Return objDB.GetObjectId(False, New Handle(CLng(EntityHandleValue)), Nothing)
    End Function
    ''' <summary>
    ''' Builds a LinkedDocument from a row whose columns 1 to 5 hold file name, description, path,
    ''' folder and a relative-path flag; column 0 is not read. A DBNull in columns 3 to 5 throws
    ''' when converted to String or Boolean.
    ''' </summary>
    Public Function PopulateLinkedDoc(ByVal LinkedDocDataRow As DataRow) As HyDrawSystem.LinkedDocument
        Dim oLinkedDoc As New HyDrawSystem.LinkedDocument
        oLinkedDoc.FileName = LinkedDocDataRow(1) 'FileName
        oLinkedDoc.Description = LinkedDocDataRow(2) 'Description
        Dim strFolderPath As String = LinkedDocDataRow(3)
        Dim strFolder As String = LinkedDocDataRow(4)
        Dim IsRelativePath As Boolean = LinkedDocDataRow(5)
        ' Absolute paths are joined with a backslash, so folder "C:\Docs" and path "Spec.pdf" give
        ' "C:\Docs\Spec.pdf". A path that already starts with "\" is appended as is.
        If IsRelativePath = False Then
            If Not strFolderPath.StartsWith("\") Then
                oLinkedDoc.FolderPath = strFolder & "\" & strFolderPath
            Else
                oLinkedDoc.FolderPath = strFolder & strFolderPath
            End If

        Else
            ' Relative paths use a forward slash instead, so "Docs" and "Spec.pdf" give
            ' "Docs/Spec.pdf".
            If Not strFolderPath.StartsWith("/") Then
                oLinkedDoc.FolderPath = strFolder & "/" & strFolderPath
            Else
                oLinkedDoc.FolderPath = strFolder & strFolderPath
            End If

        End If
        Return oLinkedDoc

    End Function


End Module
