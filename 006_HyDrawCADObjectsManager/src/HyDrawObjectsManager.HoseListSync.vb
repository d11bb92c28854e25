Imports System
Imports System.Linq
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography

Imports Microsoft.Win32

Imports HyDrawCAD2022_Utility
Imports HyDrawSystem
Imports HyDrawUtility
Imports HyDrawCAD_InsertSymbol
Imports HyDrawCADConnection
Imports HyDrawCADConnection.ConnectionHelpers


Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors

Partial Public Class HyDrawObjectsManager
    Implements IExtensionApplication


#Region "Update Hose List when Component is changed in the drawing"

  ''' <summary>
  ''' Each hose list row names its components through a "Handle" custom data string, and each column
  ''' names a property through "ColumnName" custom data. For every row that references a component
  ''' in oSymbolCol, the method looks up each column's property on that component and rewrites the
  ''' cell when the stored text no longer matches. The drgSettings parameter shadows the shared
  ''' field of the same name, so only the caller's settings are used here.
  ''' </summary>
  Private Shared Sub UpdateHoseListTableForComps(oSymbolCol As ObjectIdCollection, drgSettings As Settings, SymbolProp As SymbolProperty)

    Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
    Dim aoIds() As ObjectId

    ' A single-entry filter on the extended-data application name makes SelectAll return only
    ' entities that carry XData under that name, so ordinary tables are never visited.
    Dim aFilterList(0) As TypedValue
    aFilterList.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawHoseList"), 0)
    Dim oFilter As New SelectionFilter(aFilterList)
    Dim oPrompt As PromptSelectionResult = oDoc.Editor.SelectAll(oFilter)
    Dim oSelSet As SelectionSet = oPrompt.Value
    ' Any status other than OK, including a drawing with no tagged entities, ends the method
    ' before a transaction or lock is taken.
    If oPrompt.Status = PromptStatus.OK Then
      oSelSet = oPrompt.Value
    Else
      Exit Sub
    End If

    If oSelSet Is Nothing Then Exit Sub

    ' All table edits share one transaction and are committed together at the end; the document
    ' lock keeps the drawing from being edited elsewhere while cells are rewritten.
    Dim oTransx As Transaction = oDoc.Database.TransactionManager.StartTransaction
    Dim oDWGDocLock As DocumentLock = oDoc.LockDocument()
    Try
      Try
        aoIds = oSelSet.GetObjectIds
        For Each oObjid In aoIds
          Dim oEnt As Entity
          oEnt = oTransx.GetObject(oObjid, OpenMode.ForRead)

          If TypeOf oEnt Is Table Then
            Dim oHoseListTable As Table
            Dim nRowIndex As Integer
            Dim nColumnIndex As Integer
            Dim nQuantity As Integer

            oHoseListTable = oEnt

            ' The table was opened for read, and it must be upgraded to write before cells, rows
            ' or XData can be changed.
            oHoseListTable.UpgradeOpen()

            Dim bChanged As Boolean = False
            Dim bTableChanged As Boolean = False

            For nRowIndex = 0 To oHoseListTable.Rows.Count - 1
              bChanged = False

              Dim sHandleString As String = ""
              ' Rows without "Handle" data, such as title or header rows, either throw or return
              ' nothing, and both cases leave the string empty so the row is skipped.
              Try
                sHandleString = oHoseListTable.Rows(nRowIndex).GetCustomData("Handle")
              Catch
              End Try
              If sHandleString = "" Then Continue For

              ' For example, "KEY1A2;KEY1A3" becomes "1A2;1A3" and splits into two handles, so one
              ' row can stand for several components.
              sHandleString = sHandleString.Replace("KEY", "")

              Dim arrHandles As String() = sHandleString.Split(";").ToArray
              For Each sHandle As String In arrHandles
                Dim CompID As ObjectId = ActiveDWGDocument.Database.GetObjectId(0, New Handle(sHandle), 0)
                Dim oComp As Object = ActiveHydrawSystem.GetItembyID(sHandle)

                ' Only rows whose component is in the changed set are touched; all other rows keep
                ' their current text.
                If oSymbolCol.Contains(CompID) Then
                  nQuantity = 1
                  For nQtyColumn As Integer = 0 To oHoseListTable.Columns.Count - 1
                    Try
                      Dim sQtyName As String = oHoseListTable.Columns(nQtyColumn).GetCustomData("ColumnName")
                      If sQtyName.ToUpperInvariant = "QTY" Or sQtyName.ToUpperInvariant = "QUANTITY" Then
                        nQuantity = oHoseListTable.Cells(nRowIndex, nQtyColumn).Value
                        Exit For
                      End If
                    Catch
                    End Try
                  Next
                  For nColumnIndex = 0 To oHoseListTable.Columns.Count - 1
                    Dim sColName As String = ""
                    Try
                      sColName = oHoseListTable.Columns(nColumnIndex).GetCustomData("ColumnName")
                    Catch ex As System.Exception
                    End Try
                    ' Columns with no "ColumnName" tag are not bound to any property and are
                    ' skipped.
                    If sColName = "" Then Continue For

                    ' Property lookup order is ModelData first, then DesignData, then a HOSEID
                    ' column mapped to the symbol's ItemID; the first match wins.
                    Dim oPropSpec As PropertySpec
                    If oComp.ModelData.PropertyExists(sColName) = True Then
                      oPropSpec = oComp.ModelData.Item(sColName)
                    ElseIf oComp.DesignData.PropertyExists(sColName) = True Then
                      oPropSpec = oComp.DesignData.Item(sColName)
                    ElseIf sColName.ToUpperInvariant.Equals("HOSEID") Then
                      oPropSpec = oComp.Symbol.ItemID
                    Else
                      ' A quantity column matches no property and is passed over; nQuantity
                      ' already holds its value, read before the row's columns.
                      If sColName.ToUpperInvariant = "QTY" Or sColName.ToUpperInvariant = "QUANTITY" Then
                        nQuantity = oHoseListTable.Cells(nRowIndex, nColumnIndex).Value
                      End If

                      Continue For
                    End If

                    ' ID properties only ever write into the HOSEID column, and the Continue For
                    ' below keeps them out of the generic property comparison.
                    If oPropSpec.InternalName.ToUpperInvariant = "ASSEMBLYID" Or oPropSpec.InternalName.ToUpperInvariant = "ITEMID" Then
                      If sColName.ToUpperInvariant = "HOSEID" Then
                        Dim sConn1Symbol As String

                        sConn1Symbol = "."
                        ' The hose ID is two connection parts joined by a separator, which is "-"
                        ' under the escLine setting and "." otherwise.
                        If drgSettings.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.escLine Then
                          sConn1Symbol = "-"
                        End If
                        Dim nQty As Integer = 0
                        Dim sConn1 As String
                        Dim sConn2 As String

                        Try
                          ' For example, with "A1.B2" sConn1 is "A1" and sConn2 is "B2". With no
                          ' separator, IndexOf returns -1 and Remove throws, so sConn1 is empty
                          ' and sConn2 holds the whole cell.
                          sConn1 = oHoseListTable.Cells(nRowIndex, nColumnIndex).Value.ToString.Remove(oHoseListTable.Cells(nRowIndex, nColumnIndex).Value.ToString.IndexOf(sConn1Symbol))
                        Catch
                          sConn1 = String.Empty
                        End Try
                        If sConn1 <> String.Empty Then sConn2 = oHoseListTable.Cells(nRowIndex, nColumnIndex).Value.ToString.Replace(sConn1 & sConn1Symbol, "") Else sConn2 = oHoseListTable.Cells(nRowIndex, nColumnIndex).Value

                        If oPropSpec.InternalName.ToUpperInvariant = "ASSEMBLYID" Then
                          ' If the assembly ID now differs from the first part, it replaces it:
                          ' "A1.B2" with a new value of "X9" becomes "X9.B2". If the new value is
                          ' empty, only "B2" is kept.
                          If sConn1.ToUpperInvariant <> oPropSpec.Value.ToUpperInvariant And oPropSpec.Value <> "" Then
                            SetCustomData(oHoseListTable, nRowIndex, nColumnIndex, "HOSEID", oPropSpec.Value & sConn1Symbol & sConn2, oPropSpec.Datatype)
                          ElseIf sConn1.ToUpperInvariant <> oPropSpec.Value.ToUpperInvariant Then
                            SetCustomData(oHoseListTable, nRowIndex, nColumnIndex, "HOSEID", sConn2, oPropSpec.Datatype)
                          End If
                        ElseIf oPropSpec.InternalName.ToUpperInvariant = "ITEMID" Then
                          Dim Colname As String
                          ' The row's quantity is taken from the first column tagged QTY or
                          ' QUANTITY. A parse failure is caught, and nQty keeps whatever value it
                          ' held.
                          For nQtyColumnIndex = 0 To oHoseListTable.Columns.Count - 1
                            Dim fQty As Boolean = True
                            Try
                              Colname = oHoseListTable.Columns(nQtyColumnIndex).GetCustomData("ColumnName")
                              If Colname.ToUpperInvariant = "QTY" Or Colname.ToUpperInvariant = "QUANTITY" Then
                                nQty = Integer.Parse(oHoseListTable.Cells(nRowIndex, nQtyColumnIndex).Value)
                                Exit For
                              End If
                            Catch ex As System.Exception
                              fQty = False
                            End Try
                          Next
                          Dim sAssemblyID As String = SymbolProp.GetAssemblyID(CompID)
                          If nQty > 1 Then
                            'If Assembly ID exists, then hose should connect to the assembly id.
                            '--------------------------------------------------------------------
                            Dim sConn2Base As String
                            If sAssemblyID <> "" Then
                              ' With an assembly ID, the value's first segment is dropped and the
                              ' next segment is kept. For example, "ASM.ITEM.SUF" gives "ITEM".
                              ' With no separator, IndexOf+1 is 0, so the whole value is kept.
                              Dim sVal As String = oPropSpec.Value.ToString.Substring(oPropSpec.Value.ToString.IndexOf(sConn1Symbol) + 1)
                              Try
                                sConn2Base = sVal.ToString.Remove(sVal.IndexOf(sConn1Symbol))
                              Catch
                                sConn2Base = sVal.ToString
                              End Try
                            Else
                              Try
                                ' Without an assembly ID, everything before the first separator is
                                ' kept, so "ITEM.SUF" gives "ITEM", and a value with no separator
                                ' is used whole.
                                sConn2Base = oPropSpec.Value.ToString.Remove(oPropSpec.Value.ToString.IndexOf(sConn1Symbol))
                              Catch
                                sConn2Base = oPropSpec.Value.ToString
                              End Try
                            End If
                            'Replace sConn2 with sConn2Base because more than 1 Quantity then the ItemID will be appended by _BOLT.
                            '------------------------------------------------------------------------------------------------------
                            If sConn2.ToUpperInvariant <> oPropSpec.Value.ToUpperInvariant And sConn1 <> "" Then
                              SetCustomData(oHoseListTable, nRowIndex, nColumnIndex, "HOSEID", sConn1 & sConn1Symbol & sConn2Base, oPropSpec.Datatype)
                            ElseIf sConn2.ToUpperInvariant <> sConn2Base.ToUpperInvariant Then
                              SetCustomData(oHoseListTable, nRowIndex, nColumnIndex, "HOSEID", sConn2Base, oPropSpec.Datatype)
                            End If
                          Else
                            If sAssemblyID <> "" Then 'If Assembly ID exists, then hose should connect to the assembly id.
                              ' With a quantity of one or less the full property value is used.
                              ' When a first connection part exists it stays in front, joined by
                              ' the separator.
                              If sConn2.ToUpperInvariant <> oPropSpec.Value.ToUpperInvariant And sConn1 <> "" Then
                                SetCustomData(oHoseListTable, nRowIndex, nColumnIndex, "HOSEID", sConn1 & sConn1Symbol & oPropSpec.Value, oPropSpec.Datatype)
                              ElseIf sConn2.ToUpperInvariant <> oPropSpec.Value.ToUpperInvariant Then
                                SetCustomData(oHoseListTable, nRowIndex, nColumnIndex, "HOSEID", oPropSpec.Value, oPropSpec.Datatype)
                              End If
                            Else
                              If sConn2.ToUpperInvariant <> oPropSpec.Value.ToUpperInvariant Then
                                SetCustomData(oHoseListTable, nRowIndex, nColumnIndex, "HOSEID", oPropSpec.Value, oPropSpec.Datatype)
                              End If
                            End If
                          End If
                        End If

                        ' The row counts as changed once a HOSEID column has been processed for an
                        ' ID property, whether or not a value was written.
                        bChanged = True
                      End If

                      Continue For
                    End If
                    If oPropSpec.InternalName.ToUpperInvariant = sColName.ToUpperInvariant Then

                      ' A blank cell is set to an empty string so that the case-insensitive
                      ' comparisons below have text to work on.
                      If oHoseListTable.Cells(nRowIndex, nColumnIndex).Value Is Nothing Then oHoseListTable.Cells(nRowIndex, nColumnIndex).Value = ""

                      Dim sNewCompPropValue As String = oPropSpec.Value

                      If oPropSpec.Datatype = PropertySpec.EnumDataType.dtPassThruNumber Or oPropSpec.Datatype = PropertySpec.EnumDataType.dtDoubleNumber Or oPropSpec.Datatype = PropertySpec.EnumDataType.dtInteger Then
                        ' This branch multiplies a non-blank numeric value by nQuantity. Blank
                        ' values stay blank, so CDbl is never given empty text.
                        If oPropSpec.Value.Trim <> String.Empty Then sNewCompPropValue = CDbl(oPropSpec.Value) * nQuantity
                      End If
                      Dim fIsMeasurement As Boolean = False
                      Dim sHoseLineToBeSet As String = ""
                      If oPropSpec.Name.Contains("{") Then
                        ' A unit in braces at the end of the property name is appended in round
                        ' brackets. For example, value "500" with name "Length {mm}" becomes "500
                        ' (mm)".
                        sHoseLineToBeSet = sNewCompPropValue & " " & oPropSpec.Name.Remove(0, oPropSpec.Name.LastIndexOf("{"))
                        sHoseLineToBeSet = sHoseLineToBeSet.Replace("{", "(")
                        sHoseLineToBeSet = sHoseLineToBeSet.Replace("}", ")")

                      Else
                        sHoseLineToBeSet = sNewCompPropValue
                      End If


                      ' A write happens only when the cell matches neither the bare value nor the
                      ' value with its unit; both comparisons ignore case.
                      If oHoseListTable.Cells(nRowIndex, nColumnIndex).Value.ToUpperInvariant <> sNewCompPropValue.ToUpperInvariant Then
                        If oHoseListTable.Cells(nRowIndex, nColumnIndex).Value.ToUpperInvariant <> sHoseLineToBeSet.ToUpperInvariant Then
                          SetCustomData(oHoseListTable, nRowIndex, nColumnIndex, oPropSpec.InternalName.ToUpperInvariant, oPropSpec.Value, oPropSpec.Datatype)
                          bChanged = True
                          Continue For
                        Else
                          ' The cell already shows the value, so only the hidden copy stored on
                          ' the cell under the property's internal name is checked below.
                          fIsMeasurement = True
                        End If
                      Else
                        fIsMeasurement = True
                      End If

                      If fIsMeasurement = True Then
                        Dim sHoseLineToBeSetExist As String = ""
                        Try
                          sHoseLineToBeSetExist = oHoseListTable.Cells(nRowIndex, nColumnIndex).GetCustomData(oPropSpec.InternalName.ToUpperInvariant)
                          If sHoseLineToBeSetExist.ToUpperInvariant <> oPropSpec.Value.ToUpperInvariant Then
                            oHoseListTable.Cells(nRowIndex, nColumnIndex).SetCustomData(oPropSpec.InternalName.ToUpperInvariant, oPropSpec.Value)
                            oHoseListTable.Cells(nRowIndex, nColumnIndex).SetCustomData("DATATYPE", oPropSpec.Datatype)
                            ' Refreshing the stored value also resets the content colour to ACI 0
                            ' and records CellColor 0 on the cell.
                            oHoseListTable.Cells(nRowIndex, nColumnIndex).ContentColor = Color.FromColorIndex(ColorMethod.ByAci, 0)
                            oHoseListTable.Cells(nRowIndex, nColumnIndex).SetCustomData("CellColor", 0)
                            bChanged = True
                            Continue For
                          End If

                        Catch ex As System.Exception

                        End Try

                      End If


                    End If
                  Next
                  If bChanged = True Then
                    ' The row is flagged through "IsChanged" custom data, which other code can
                    ' read to find the changed rows.
                    oHoseListTable.Rows(nRowIndex).SetCustomData("IsChanged", "True")
                    bTableChanged = True
                  End If
                End If

              Next
            Next
            If bTableChanged = True Then
              ' The application name is registered in the same transaction before it is used as
              ' the first entry of the table's XData.
              RegisterXDataApp(oDoc, oTransx, "VESTHyDrawHoseList")
              Dim Resbuf As New ResultBuffer
              Resbuf.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawHoseList"))
              Resbuf.Add(New TypedValue(DxfCode.ExtendedDataReal, False))
              ' Assigning XData replaces the table's whole entry for this application with the
              ' name followed by a False value.
              oHoseListTable.XData = Resbuf
            End If
          End If
        Next
        ' The commit is reached only if no exception occurred. Any exception aborts every table
        ' change made in this call, including tables already processed.
        oTransx.Commit()
      Catch ex As System.Exception
        oTransx.Abort()

      End Try
    Finally
      ' The transaction and the document lock are released in Finally, so they are freed whether
      ' the work committed or aborted.
      oTransx.Dispose()
      oDWGDocLock.Dispose()
    End Try

  End Sub

#End Region

End Class
