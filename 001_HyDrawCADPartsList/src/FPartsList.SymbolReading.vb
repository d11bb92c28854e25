Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

Imports VestLocalization

Imports HyDrawCAD2022_Utility.Settings
Imports HyDrawCAD2022_Utility.CUtility
Imports HyDrawCAD_InsertSymbol
Imports HyDrawCAD_ObjectsManager
Imports HyDrawSystem


Partial Public Class FPartsList
    Inherits System.Windows.Forms.Form


  ''' <summary>Read HyDrawCAD Symbols</summary>
  Private Function ReadSymbols(ByVal selType As SelectionType, ByRef UserCancelled As Boolean) As Boolean
    ' Reads every entity in SelectedSymbolsId in one transaction under one document lock.
    ' ReadSymbol adds the rows, so ReadPartsListSettings must already have built partsListTable.
    ' Each entity is also tagged with its parent through InsertXDataToChildEntities.
    Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
    Dim acDb As Database = acDoc.Database
    lblStatus.Text = resManager.GetString("StatusPreparingPartsList")
    lblStatus.Visible = True
    ' Forces the status label to paint before the loop keeps the UI thread busy.
    Me.Refresh()
    Dim acTrans As Transaction = acDb.TransactionManager.StartTransaction
    ' The lock is needed because the loop writes XData and may add a RegApp record to the
    ' database.
    Dim docLock As DocumentLock = acDoc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
    Dim acEnt As Entity
    Dim bk As BlockReference
    Dim ParentHandle As String
    Dim oEnt As Entity
    Try
      Dim acBlkTblRcd As BlockTableRecord
      Dim asyncRes As Boolean = False
      Try
        ' A runtime exception on one entity is caught inside the loop, so only that entity is
        ' skipped and the rest are still read.
        For Each ObjID As Object In SelectedSymbolsId
          Try
            acEnt = acTrans.GetObject(ObjID, OpenMode.ForRead)
            If oSymbolProperty.IsValidSubSystem(acEnt) Then
              bk = acEnt
              ' The parent tag is the handle's numeric value as a decimal string. For example, a
              ' handle value of 1234 becomes "1234".
              ParentHandle = acEnt.Handle.Value.ToString
              ' Must be set before ReadSymbol so the block's own assembly ID becomes
              ' SubSystemAssembly for the children read next.
              IsSubsystem = True
              Me.ReadSymbol(bk)
              Me.InsertXDataToChildEntities(acTrans, acDoc, acEnt, "ModelSpace")
              If ChkSubsystem.Checked Then
                acBlkTblRcd = acTrans.GetObject(bk.BlockTableRecord, OpenMode.ForRead)
                ' This walks the block definition, not the reference. Every insert of the same
                ' subsystem therefore reaches the same child objects, and the last insert's handle
                ' is the one left in their XData.
                For Each asyncId As ObjectId In acBlkTblRcd
                  oEnt = acTrans.GetObject(asyncId, OpenMode.ForRead)
                  If oSymbolProperty.IsValidSymbol(oEnt) Then
                    ' Cleared so each child's assembly ID is prefixed with SubSystemAssembly
                    ' instead of replacing it.
                    IsSubsystem = False
                    Me.ReadSymbol(oEnt)
                    Me.InsertXDataToChildEntities(acTrans, acDoc, oEnt, ParentHandle)
                    ChildEntites.Add(oEnt.ObjectId)
                  End If
                Next
                acBlkTblRcd.Dispose()
                SubSystemAssembly = String.Empty
              End If
            ElseIf oSymbolProperty.IsValidSymbol(acEnt) Then
              ' Emptied so a standalone symbol is not prefixed by the assembly of a subsystem read
              ' earlier.
              SubSystemAssembly = ""
              IsSubsystem = False
              Me.ReadSymbol(acEnt)
              Me.InsertXDataToChildEntities(acTrans, acDoc, acEnt, "ModelSpace")
            End If
          Catch asyncEx2 As Autodesk.AutoCAD.Runtime.Exception
          End Try
        Next
        ' Committing keeps the XData tags and any new RegApp record. An AutoCAD exception that
        ' escapes the per-entity catch aborts them all.
        acTrans.Commit()
      Catch asyncEx3 As Autodesk.AutoCAD.Runtime.Exception
        acTrans.Abort()
        Return False
      End Try
    Finally
      acTrans.Dispose()
      docLock.Dispose()
    End Try
    Return True
  End Function

  ''' <summary>
  ''' Writes one XData group under the application name "ParentHandle". It holds either the parent
  ''' subsystem's handle string or "ModelSpace" for top-level symbols.
  ''' </summary>
  Private Sub InsertXDataToChildEntities(ByVal acTrans As Transaction, ByVal acDoc As Document,
                                         ByVal oChildEntity As Entity, ByVal ParentHandle As String)
    Using buffer As New ResultBuffer

    buffer.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "ParentHandle"))
    buffer.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, ParentHandle))

    Dim acRegAppTbl As RegAppTable
    ' Opening the table through ObjectId.GetObject uses the top transaction, which here is
    ' acTrans.
    acRegAppTbl = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
    ' AutoCAD rejects XData whose application name is not registered, so the name is added to the
    ' RegApp table the first time it is used.
    If acRegAppTbl.Has(buffer.AsArray(0).Value) = False Then
      Dim oRegAppTableRecord As New RegAppTableRecord
      oRegAppTableRecord.Name = buffer.AsArray(0).Value
      acRegAppTbl.Add(oRegAppTableRecord)
      ' The transaction takes ownership of the new record: committing keeps it and aborting
      ' discards it.
      acTrans.AddNewlyCreatedDBObject(oRegAppTableRecord, True)
    End If

    ' Callers open entities ForRead, so the entity must be upgraded before its XData can be
    ' assigned.
    oChildEntity.UpgradeOpen()
    ' Assigning XData replaces only this application's group on the entity; groups of other
    ' applications stay.
    oChildEntity.XData = buffer
    End Using
  End Sub

  ''' <summary>
  ''' Sorts the entity into PORT, ENVELOPE or COMPONENT, then chooses two flags for
  ''' ReadDataFromSymbol. One decides whether the entity gets its own row, the other whether its
  ''' accessories get rows. Both follow IncludeComponents, IncludeCompAccessories and the symbol's
  ''' part-list flags.
  ''' </summary>
  Private Sub ReadSymbol(ByVal shpObj As Entity)
    Dim [cType] As String

    ' A port never gets a row of its own; it can only add its accessories.
    If oSymbolProperty.IsPortSymbol(shpObj) Then
      [cType] = "PORT"
      If IncludeCompAccessories = True Then
        Me.ReadDataFromSymbol(shpObj, [cType], False, True)
      End If
    ElseIf oSymbolProperty.IsEnvelope(shpObj) Then
      [cType] = "ENVELOPE"
      If oSymbolProperty.IsIncludedinPartList(shpObj) Then
        If (IncludeComponents = True) And (IncludeCompAccessories = True) Then
          Me.ReadDataFromSymbol(shpObj, [cType], True, True)
        ElseIf IncludeComponents = True Then
          Me.ReadDataFromSymbol(shpObj, [cType], True, False)
        ElseIf IncludeCompAccessories = True Then
          Me.ReadDataFromSymbol(shpObj, [cType], False, True)
        End If
      Else
        ' An envelope left out of the parts list can still add accessory rows, but only if its
        ' accessories are marked as included.
        If IncludeCompAccessories = True Then
          If oSymbolProperty.IsAccessoryIncludedinPartList(shpObj) Then
            Me.ReadDataFromSymbol(shpObj, [cType], False, True)
          End If
        End If
      End If
    Else
      ' With ChkHoses unchecked, a hose symbol never gets its own row and adds only accessories.
      ' With it checked, a hose is handled like any other component.
      If ChkHoses.Checked = False Then
        If oSymbolProperty.IsHose(shpObj) = False Then
          [cType] = "COMPONENT"
          ' A none-component symbol produces no rows in any branch.
          If oSymbolProperty.IsIncludedinPartList(shpObj) And Not oSymbolProperty.IsNoneComponentSymbol(shpObj) Then
            If (IncludeComponents = True) And (IncludeCompAccessories = True) Then
              Me.ReadDataFromSymbol(shpObj, [cType], True, True)
            ElseIf IncludeComponents = True Then
              Me.ReadDataFromSymbol(shpObj, [cType], True, False)
            ElseIf IncludeCompAccessories = True Then
              Me.ReadDataFromSymbol(shpObj, [cType], False, True)
            End If
          ElseIf (oSymbolProperty.IsIncludedinPartList(shpObj) = False) And Not oSymbolProperty.IsNoneComponentSymbol(shpObj) Then
            If IncludeCompAccessories = True Then
              If oSymbolProperty.IsAccessoryIncludedinPartList(shpObj) Then
                Me.ReadDataFromSymbol(shpObj, [cType], False, True)
              End If
            End If
          End If
        Else
          [cType] = "COMPONENT"
          If oSymbolProperty.IsIncludedinPartList(shpObj) And Not oSymbolProperty.IsNoneComponentSymbol(shpObj) Then
            If IncludeCompAccessories = True Then
              Me.ReadDataFromSymbol(shpObj, [cType], False, True)
            End If
          End If
        End If
      Else
        [cType] = "COMPONENT"
        If oSymbolProperty.IsIncludedinPartList(shpObj) And Not oSymbolProperty.IsNoneComponentSymbol(shpObj) Then
          If (IncludeComponents = True) And (IncludeCompAccessories = True) Then
            Me.ReadDataFromSymbol(shpObj, [cType], True, True)
          ElseIf IncludeComponents = True Then
            Me.ReadDataFromSymbol(shpObj, [cType], True, False)
          ElseIf IncludeCompAccessories = True Then
            Me.ReadDataFromSymbol(shpObj, [cType], False, True)
          End If
        ElseIf (oSymbolProperty.IsIncludedinPartList(shpObj) = False) And Not oSymbolProperty.IsNoneComponentSymbol(shpObj) Then
          If IncludeCompAccessories = True Then
            If oSymbolProperty.IsAccessoryIncludedinPartList(shpObj) Then
              Me.ReadDataFromSymbol(shpObj, [cType], False, True)
            End If
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Adds the symbol's own row and/or one row per accessory to partsListTable. Each row gets a
  ''' composed item ID, property values looked up by column name, an optional quantity, a unique
  ''' key, a component type and an assembly prefix.
  ''' </summary>
  Private Sub ReadDataFromSymbol(ByVal Symbol As Entity, ByVal compType As String, ByVal isReadComponent As Boolean, ByVal isReadAcce As Boolean)
    Dim asyncComp As Object = Nothing
    If compType = "COMPONENT" Then
      asyncComp = New Component
    ElseIf compType = "ENVELOPE" Then
      asyncComp = New Envelope
    ElseIf compType = "PORT" Then
      asyncComp = New Port
    ElseIf compType = "CONNECTION" Then
      asyncComp = New Connection
    End If
    Try
      ' Prefers the object already registered in the active HydrawSystem under the handle's
      ' decimal string. Only when none is registered is a new object of compType filled from the
      ' entity through ReadData.
      asyncComp = HydrawObjectsManager.ActiveHydrawSystem.GetItembyID(Symbol.Handle.Value.ToString)
      If asyncComp Is Nothing Then
        If compType = "COMPONENT" Then
          asyncComp = New Component
        ElseIf compType = "ENVELOPE" Then
          asyncComp = New Envelope
        ElseIf compType = "PORT" Then
          asyncComp = New Port
        ElseIf compType = "CONNECTION" Then
          asyncComp = New Connection
        End If
        oSymbolProperty.ReadData(Symbol, asyncComp)
      End If
    Catch asyncEx As Autodesk.AutoCAD.Runtime.Exception
      ' An AutoCAD exception while getting the data skips the symbol entirely, so it adds no rows.
      Return
    End Try

    Dim separator As String = "."
    If oSettings.ItemIDSeparator = EnumItemIDSeparator.DASH Then
      separator = "-"
    End If

    ' For example, a subsystem with assembly "A1" sets SubSystemAssembly to "A1". A child with
    ' assembly "3" and item "5" then gets item ID "A1.3.5", or "A1-3-5" with the DASH separator. A
    ' child with an empty assembly gets "A1.5".
    Dim AssemblyID_temp As String = String.Empty
    If asyncComp.Symbol.AssemblyID IsNot Nothing Then
      If (IsSubsystem = False) And (SubSystemAssembly <> "") Then
        Dim currentSymbolAssemblyID As String = asyncComp.Symbol.AssemblyID.Value
        If currentSymbolAssemblyID = "" Then
          AssemblyID_temp = SubSystemAssembly
        Else
          AssemblyID_temp =  _
              SubSystemAssembly & separator & currentSymbolAssemblyID
        End If
      Else
        AssemblyID_temp = asyncComp.Symbol.AssemblyID.Value
      End If
    End If
    ' When the symbol has no AssemblyID, an empty prefix is stored here, and its children are not
    ' prefixed.
    If IsSubsystem = True Then
      SubSystemAssembly = AssemblyID_temp
    End If

    If isReadComponent = True Then
      Dim row As DataRow = partsListTable.NewRow

      ' A column whose name contains "ItemID" gets the composed ID. Any other column is read from
      ' ModelData first, then DesignData; if neither has it, the cell stays DBNull. Name,
      ' ComponentType and AssemblyID are overwritten after the loop.
      For i As Integer = 0 To partsListTable.Columns.Count - 1
        If partsListTable.Columns.Item(i).ColumnName.Contains("ItemID") Then
          If AssemblyID_temp = String.Empty Then
            row(i) = asyncComp.Symbol.ItemID.Value
          Else
            row(i) = AssemblyID_temp & separator & asyncComp.Symbol.ItemID.Value
          End If
        Else
          If asyncComp.ModelData.PropertyExists(partsListTable.Columns(i).ColumnName) = True Then
            Try
              row(i) = asyncComp.ModelData.Item(partsListTable.Columns(i).ColumnName).Value
            Catch
              row(i) = String.Empty
            End Try
          ElseIf asyncComp.DesignData.PropertyExists(partsListTable.Columns(i).ColumnName) = True Then
            Try
              row(i) = asyncComp.DesignData.Item(partsListTable.Columns(i).ColumnName).Value
            Catch
              row(i) = String.Empty
            End Try
          End If
        End If
      Next

      If isQuantityIncluded = True Then
        ' DataTable column lookup ignores case, so this also finds a format column named
        ' "QUANTITY". Each row counts one; nothing here merges rows.
        row.Item("Quantity") = "1"
      End If

      ' Row key. For example, handle value 1234 gives "Key1234_Comp", and its accessories get
      ' "Key1234_AccessoryID0", "Key1234_AccessoryID1" and so on. The column has no uniqueness
      ' constraint.
      row.Item("Name") = "Key" + Symbol.Handle.Value.ToString + "_Comp"
      If Not partsListTable.Columns.Contains("ComponentType") Then
        partsListTable.Columns.Add("ComponentType")
      End If
      row.Item("ComponentType") = oSymbolProperty.GetComponentType(Symbol)

      If Not partsListTable.Columns.Contains("AssemblyID") Then
        partsListTable.Columns.Add("AssemblyID")
      End If
      If AssemblyID_temp <> String.Empty Then
        ' The stored prefix keeps a trailing separator. For example, "A1.3" is stored as "A1.3.".
        row("AssemblyID") = String.Concat(AssemblyID_temp, separator)
      Else
        row("AssemblyID") = String.Empty
      End If
      partsListTable.Rows.Add(row)
    End If

    ' Each accessory gets its own row, using the parent symbol's assembly prefix and its own item
    ' ID. Values come only from ModelData, and properties it lacks are set to an empty string
    ' rather than left DBNull.
    If isReadAcce = True Then
      Dim oAccessories As Accessories = asyncComp.Accessories
      Dim asyncAcce As Accessory
      Dim i As Integer
      For i = 0 To oAccessories.Count - 1
        asyncAcce = oAccessories.Item(i)
        Dim row As DataRow = partsListTable.NewRow

        For j As Integer = 0 To partsListTable.Columns.Count - 1
          If partsListTable.Columns.Item(j).ColumnName.Contains("ItemID") Then
            If AssemblyID_temp = String.Empty Then
              row(j) = asyncAcce.ItemID.Value
            Else
              row(j) = String.Concat(AssemblyID_temp, separator, asyncAcce.ItemID.Value)
            End If
          Else
            If asyncAcce.ModelData.PropertyExists(partsListTable.Columns(j).ColumnName) = True Then
              Try
                row(j) = asyncAcce.ModelData.Item(partsListTable.Columns(j).ColumnName).Value.ToString
              Catch ex As NullReferenceException

                ' When the value lookup throws a NullReferenceException, the PropertySpec's Value
                ' is stored directly without ToString.
                Dim oPropertyspec As PropertySpec = asyncAcce.ModelData.GetPropertyByName(partsListTable.Columns(j).ColumnName)
                row(j) = oPropertyspec.Value
              End Try
            Else
              row(j) = String.Empty
            End If
          End If
        Next

        If isQuantityIncluded = True Then
          row.Item("Quantity") = "1"
        End If

        row.Item("Name") = "Key" & Symbol.Handle.Value.ToString & "_AccessoryID" & i
        If Not partsListTable.Columns.Contains("ComponentType") Then
          partsListTable.Columns.Add("ComponentType")
        End If
        ' The type comes from the accessory itself, not from the symbol it belongs to.
        row.Item("ComponentType") = asyncAcce.ComponentType
        If Not partsListTable.Columns.Contains("AssemblyID") Then
          partsListTable.Columns.Add("AssemblyID")
        End If
        If AssemblyID_temp <> String.Empty Then
          row("AssemblyID") = String.Concat(AssemblyID_temp, separator)
        Else
          row("AssemblyID") = String.Empty
        End If
        partsListTable.Rows.Add(row)
      Next


    End If
  End Sub

  ''' <summary>
  ''' Builds an empty partsListTable from the format named in cmbFormats, and must run before
  ''' ReadSymbols. Each column with a non-blank internal name becomes a DataColumn with that name.
  ''' Its caption is the display name, upper-cased when the format asks for it; its alignment and
  ''' its width in the drawing unit are stored too.
  ''' </summary>
  Private Sub ReadPartsListSettings(ByVal oSettings As HyDrawCAD2022_Utility.Settings)
    Dim selectedFormat As String
    Try
      selectedFormat = cmbFormats.Text
    Catch ex As Autodesk.AutoCAD.Runtime.Exception
    End Try
    Dim OFormats() As Formats =  _
        Me.oPartsList.Lists.Item("PartsList").Format
    Dim i As Integer = 0
    ' Names are compared after trimming. If several formats share a name, the first one wins.
    For i = 0 To OFormats.Length - 1
      If OFormats(i).Name.Trim = selectedFormat.Trim Then
        selectedColumns = OFormats(i).Columns
        CurrentFormat = OFormats(i)
        Exit For
      End If
    Next
    ' This fallback only applies while the field is still Nothing.
    If CurrentFormat Is Nothing Then
      CurrentFormat = OFormats(0)
    End If
    If selectedColumns Is Nothing Then
      selectedColumns = OFormats(0).Columns
    End If
    Me.partsListTable = New DataTable
    AlignmentHashTable = New Hashtable
    Dim col As DataColumn =  _
        Nothing
    ' Sized to every format column, blanks included, so a width's index matches its
    ' selectedColumns index.
    ReDim oArrayofWidth(Me.selectedColumns.Length - 1)
    For i = 0 To Me.selectedColumns.Length - 1
      If Me.selectedColumns(i).InternalName <> String.Empty Then
        If Me.selectedColumns(i).InternalName.ToUpperInvariant = "QUANTITY" Then
          isQuantityIncluded = True
        End If
        ' Internal names must be unique within a format, or Columns.Add throws
        ' DuplicateNameException.
        col = partsListTable.Columns.Add(selectedColumns(i).InternalName)
        If CurrentFormat.UpperCase = True Then
          col.Caption = selectedColumns(i).Name.ToUpperInvariant
        Else
          col.Caption = selectedColumns(i).Name
        End If
        ' Upper-casing uses the culture returned by resManager.GetEnCurrentCulture, so the keys do
        ' not depend on the user's locale settings.
        AlignmentHashTable.Add( _
            "Key" + col.ColumnName.ToUpper(resManager.GetEnCurrentCulture), selectedColumns(i).IntColAlignment)
        oArrayofWidth(i) =  _
            selectedColumns(i).GetWidthinCurrentUnit(oSettings.DrawingUnit)
        If DrawingUnit = EnumDrawingLengthUnit.MILLIMETER Then
          oArrayofWidth(i) =  _
              oArrayofWidth(i)
        End If
      End If
      col = Nothing
    Next
    col = Nothing
    ' The key column is always added last. A format column with the internal name "Name" would
    ' clash with it.
    col = partsListTable.Columns.Add("Name")
    col.Caption = resManager.GetString("Name")
    oSettings = Nothing
  End Sub

  ''' <summary>
  ''' Deserializes ListSettings from the lists settings file and adds every PartsList format name to
  ''' cmbFormats. It selects the format named by DefaultFormat, or index 0 when none matches, and
  ''' must run before ReadPartsListSettings uses oPartsList.
  ''' </summary>
  Private Sub LoadPartslistFormats()
    ' Construct an instance of the XmlSerializer with the ListSettings type.
    Dim formatter As New System.Xml.Serialization.XmlSerializer(GetType(ListSettings))
    Dim filePath As String
    Dim oUtility As New HyDrawCAD2022_Utility.CUtility()
    filePath = oUtility.ListsSettingsFile
    oUtility = Nothing
    Dim reader As New System.IO.StreamReader(filePath)
    Try
      Me.oPartsList = DirectCast(formatter.Deserialize(reader), ListSettings)
    Catch ex As System.Exception
      MsgBox(resManager.GetString( _
                                 "NoPartsListFormatExistsCreateAPartsListFormatAndTryAgain"))
      Return
    Finally
      reader.Dispose()
    End Try

    ' The settings must contain a list named "PartsList", which every later lookup reads.
    If oPartsList.Lists.Item("PartsList").Format Is Nothing Then
      MsgBox(resManager.GetString( _
                                 "NoPartsListFormatExistsCreateAPartsListFormatAndTryAgain"))
    Else
      Dim index As Integer = 0
      Dim DefaultFormat As String =  _
          oPartsList.Lists.Item("PartsList").DefaultFormat
      Dim Formats() As Formats =  _
          Me.oPartsList.Lists.Item("PartsList").Format
      For i As Integer = 0 To Formats.Length - 1
        Me.cmbFormats.Items.Add(Formats(i).Name)
        ' If several formats match DefaultFormat, the last match is selected because index is
        ' overwritten on each match.
        If Formats(i).Name.Trim = DefaultFormat.Trim Then
          index = i
        End If
      Next
      ' Setting SelectedIndex raises the combo's SelectedIndexChanged event.
      cmbFormats.SelectedIndex = index
    End If
  End Sub

End Class
