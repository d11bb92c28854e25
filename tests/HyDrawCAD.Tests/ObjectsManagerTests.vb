Imports System.IO
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD2022_Utility
Imports Xunit
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' Part 006's jobs on the sample schematic (two symbols, valve 26 and pump 30, item IDs 1 and 2, and
''' a parts list 34 with a row for each), with commands run as the start program runs them.
''' </summary>
Public Class ObjectsManagerTests
    Implements IDisposable

    Private ReadOnly oManager As New HyDrawObjectsManager

    Public Sub Dispose() Implements IDisposable.Dispose
        oManager.Terminate()
    End Sub

    Private Shared ReadOnly sSample As String = Path.Combine(Path.GetDirectoryName(GetType(ObjectsManagerTests).Assembly.Location), "..", "..", "006_HyDrawCADObjectsManager", "sample")

    Private Shared Function CopyOfSample() As String
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".dwg")
        File.Copy(Path.Combine(sSample, "schematic.dwg"), sFile)
        Return sFile
    End Function

    ''' <summary>
    ''' A copy of the sample opened as the active drawing (with the settings given), and the objects
    ''' manager started on it as the start program starts it.
    ''' </summary>
    Private Function OpenSample(Optional ByVal oSettings As Settings = Nothing) As Document
        Dim oDoc As Document = Acad.DocumentManager.Open(CopyOfSample(), False)
        If oSettings IsNot Nothing Then CUtility.SaveData(oSettings, oDoc)
        oManager.Initialize()
        Return oDoc
    End Function

    ''' <summary>
    ''' Types a command line and its prompts' answers at the start program (its host commands run
    ''' between CommandWillStart and CommandEnded on the active drawing).
    ''' </summary>
    Private Shared Sub Typed(ByVal sCommand As String, ParamArray asAnswers As String())
        Dim oInput As Type = GetType(Document).Assembly.GetType("Autodesk.AutoCAD.ApplicationServices.CommandInput")
        Dim oReader As PropertyInfo = oInput.GetProperty("Reader", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim oTyped As Object = oReader.GetValue(Nothing)
        oReader.SetValue(Nothing, New Func(Of String)(Function() Nothing))
        oInput.GetMethod("Queue", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {String.Join(vbLf, asAnswers) & vbLf})
        Assembly.Load("acad").GetType("Host.Session").GetMethod("Execute", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {sCommand, False})
        oReader.SetValue(Nothing, oTyped)
    End Sub

    Private Shared Function ItemLabel(ByVal oDoc As Document, ByVal lHandle As Long) As String
        Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oSymbol As BlockReference = oTrans.GetObject(oDoc.Database.GetObjectId(False, New Handle(lHandle), 0), OpenMode.ForRead)
            Dim oLabel As AttributeReference = oTrans.GetObject(oSymbol.AttributeCollection(0), OpenMode.ForRead)
            Return oLabel.TextString
        End Using
    End Function

    ''' <summary>The ITEM# labels of valve 26 and of the newest symbol of the model, and its item ID.</summary>
    Private Shared Function Labels(ByVal oDoc As Document) As String()
        Dim oNew = HyDrawObjectsManager.ActiveHydrawSystem.Components.Cast(Of HyDrawSystem.Component)().Last()
        Return {ItemLabel(oDoc, 26), ItemLabel(oDoc, CLng(oNew.NameID)), oNew.Symbol.ItemID.Value}
    End Function

    ''' <summary>The parts list's custom data of a row (column -1) or cell, Nothing where it has none.</summary>
    Private Shared Function Mark(ByVal oDoc As Document, ByVal iRow As Integer, ByVal iColumn As Integer, ByVal sKey As String) As Object
        Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oTable As Table = oTrans.GetObject(oDoc.Database.GetObjectId(False, New Handle(34), 0), OpenMode.ForRead)
            Try
                Return If(iColumn < 0, oTable.Rows(iRow), oTable.Cells(iRow, iColumn)).GetCustomData(sKey)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Return Nothing
            End Try
        End Using
    End Function

    <Fact>
    Public Sub StartBuildsTheModelOfTheOpenDrawing()
        Dim oDoc As Document = OpenSample()
        Dim oSystem = HyDrawObjectsManager.GetUpdatedHyDrwSystemFromObjectsManager(oDoc)
        Dim oItems = oSystem.Components.Cast(Of HyDrawSystem.Component)().Select(Function(c) c.NameID & ":" & c.Symbol.ItemID.Value & ":" & c.ModelData("ModelCode").Value)
        Assert.Equal({"26:1:DV-10", "30:2:PU-20"}, oItems.ToArray())
        Assert.Same(oSystem, HyDrawObjectsManager.ActiveHydrawSystem)
    End Sub

    <Fact>
    Public Sub DrawingOpenedLaterGetsItsOwnModelAndItsEditsAreTracked()
        Dim oFirst As Document = OpenSample()
        Typed("OPEN", CopyOfSample())
        Dim oDoc As Document = Acad.DocumentManager.MdiActiveDocument
        Assert.NotSame(oFirst, oDoc)
        Assert.Same(HyDrawObjectsManager.HyDSystemCol(oDoc.Window.Handle), HyDrawObjectsManager.ActiveHydrawSystem)
        Typed("COPY", "1A", "0,0", "50,-40", "")
        Assert.Equal({"1.1", "1.2", "1.2"}, Labels(oDoc))
    End Sub

    ''' <summary>
    ''' COPY numbers the copy by the drawing's naming style: the next number, or with identical
    ''' models grouped the source's number with counts (the source relabelled too), joined by the
    ''' component separator (AlphaSequential relabels the source without one). Numbers below the
    ''' start take no place: from 2, with 1 and the pump's 4 used, the copy gets the free 2.
    ''' </summary>
    <Theory>
    <InlineData(Settings.EnumNamingStyle.Sequential, False, Settings.EnumItemIDSeparator.Dot, "1", "3")>
    <InlineData(Settings.EnumNamingStyle.DotBased, True, Settings.EnumItemIDSeparator.Dot, "1.1", "1.2")>
    <InlineData(Settings.EnumNamingStyle.DotBased, False, Settings.EnumItemIDSeparator.Dot, "1", "3")>
    <InlineData(Settings.EnumNamingStyle.HyphenBased, True, Settings.EnumItemIDSeparator.Dash, "1-1", "1-2")>
    <InlineData(Settings.EnumNamingStyle.AlphaSequential, True, Settings.EnumItemIDSeparator.None, "1A", "1B")>
    <InlineData(Settings.EnumNamingStyle.DotBased, False, Settings.EnumItemIDSeparator.Dot, "1", "2", "2", "4")>
    Public Sub CopyNumbersTheCopy(ByVal eStyle As Settings.EnumNamingStyle, ByVal bGroup As Boolean, ByVal eSeparator As Settings.EnumItemIDSeparator, ByVal sSource As String, ByVal sCopy As String, Optional ByVal sStart As String = "1", Optional ByVal sPump As String = Nothing)
        Dim oDoc As Document = OpenSample(New Settings With {.NamingStyle = eStyle, .CompGroupIdenticalItems = bGroup, .ComponentItemIDSeparator = eSeparator, .LastItemIDUsed = "2", .CompItemIDStartWith = sStart})
        If sPump IsNot Nothing Then HyDrawObjectsManager.ActiveHydrawSystem.Components.ItembyNameID("30").Symbol.ItemID.Value = sPump
        Typed("COPY", "1A", "0,0", "50,-40", "")
        Assert.Equal({sSource, sCopy, sCopy}, Labels(oDoc))
    End Sub

    ''' <summary>
    ''' Without a prefix, a component shown as its first sub-item (the pump's 2.1, No1 with a dot)
    ''' holds its number 2: a COPY of the valve gets 3.
    ''' </summary>
    <Fact>
    Public Sub CopyPassesOverTheNumberOfAComponentShownAsItsFirstSubItem()
        Dim oDoc As Document = OpenSample(New Settings With {.NamingStyle = Settings.EnumNamingStyle.ISOPrefixFree, .DisplayItemIDAsNo1 = True, .LastItemIDUsed = "2"})
        HyDrawObjectsManager.ActiveHydrawSystem.Components.ItembyNameID("30").Symbol.ItemID.Value = "2.1"
        Typed("COPY", "1A", "0,0", "50,-40", "")
        Assert.Equal("3", Labels(oDoc)(2))
    End Sub

    ''' <summary>
    ''' A slow command (its database handlers are detached while it runs) that is cancelled gives
    ''' them back: a COPY after it is still numbered.
    ''' </summary>
    <Fact>
    Public Sub CancelledSlowCommandLeavesEditsTracked()
        Dim oDoc As Document = OpenSample()
        oDoc.RaiseCommandWillStart("REFRESHPROPS")
        oDoc.RaiseCommandCancelled("REFRESHPROPS")
        Typed("COPY", "1A", "0,0", "50,-40", "")
        Assert.Equal({"1.1", "1.2", "1.2"}, Labels(oDoc))
    End Sub

    ''' <summary>
    ''' INSERT of a symbol drawing file exploded ("*file") brings the symbol in with its data, and
    ''' it is numbered as a copy; the parts-list row of the relabelled source is marked changed.
    ''' </summary>
    <Fact>
    Public Sub InsertNumbersTheInsertedSymbol()
        Dim oDoc As Document = OpenSample()
        Typed("INSERT", "*" & Path.Combine(sSample, "dv10.dwg"), "100,0", "", "")
        Assert.Equal({"1.1", "1.2", "1.2"}, Labels(oDoc))
        Assert.Equal({"True", "1.1"}, {Mark(oDoc, 1, -1, "IsChanged"), Mark(oDoc, 1, 0, "ITEMID")})
    End Sub

    <Fact>
    Public Sub EraseMarksThePartsListRow()
        Dim oDoc As Document = OpenSample()
        Typed("ERASE", "1E")
        Assert.Equal({Nothing, "True"}, {Mark(oDoc, 1, -1, "IsErased"), Mark(oDoc, 2, -1, "IsErased")})
        Assert.Null(HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(30))
    End Sub

    <Fact>
    Public Sub ChangedPropertyMarksItsRow()
        Dim oDoc As Document = OpenSample()
        HyDrawObjectsManager.ActiveHydrawSystem.Components.ItembyNameID("30").ModelData("ModelCode").Value = "PU-25"
        Assert.Equal({Nothing, "True", "PU-25"}, {Mark(oDoc, 1, -1, "IsChanged"), Mark(oDoc, 2, -1, "IsChanged"), Mark(oDoc, 2, 1, "MODELCODE")})
    End Sub

    ''' <summary>
    ''' The calls other parts make after changing a symbol: AssignItemID numbers it in the drawing,
    ''' UpdateActiveHyDrawSystem reads it into the model, UpdatePartListTableforActiveSystem marks its
    ''' parts-list row changed with the new item ID.
    ''' </summary>
    <Fact>
    Public Sub PublicCallsRenumberAndMarkTheRow()
        Dim oDoc As Document = OpenSample(New Settings With {.LastItemIDUsed = "2"})
        Dim oIds As New ObjectIdCollection({oDoc.Database.GetObjectId(False, New Handle(30), 0)})
        HyDrawObjectsManager.AssignItemID(oIds(0))
        HyDrawObjectsManager.UpdateActiveHyDrawSystem(oIds, False)
        HyDrawObjectsManager.UpdatePartListTableforActiveSystem(oIds, False)
        Assert.Equal({"3", "3", "True", "3"}, {ItemLabel(oDoc, 30), HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(30).Symbol.ItemID.Value, Mark(oDoc, 2, -1, "IsChanged"), Mark(oDoc, 2, 0, "ITEMID")})
    End Sub

    ''' <summary>
    ''' The port list's refresh compares a DOUBLE value scaled by its row's quantity wherever the
    ''' quantity column stands: the valve's flow 10 in a row of 2 shows 20, and the row stays unmarked,
    ''' though the pump's row above it changed. An empty item ID cell is given the valve's item ID.
    ''' </summary>
    <Fact>
    Public Sub PortListRefreshScalesByTheRowsQuantity()
        Dim oDoc As Document = OpenSample()
        Dim oValve As ObjectId = oDoc.Database.GetObjectId(False, New Handle(26), 0)
        Dim oPump As ObjectId = oDoc.Database.GetObjectId(False, New Handle(30), 0)
        For Each lHandle As Long In {26, 30}
            HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(lHandle).ModelData.AddProperty(New HyDrawSystem.PropertySpec With {.InternalName = "Flow", .Name = "Flow", .Value = "10", .Datatype = HyDrawSystem.PropertySpec.EnumDataType.Double})
        Next
        Dim oTable As New Table, oIDs As New Table
        oTable.InsertRows(1, 0.3, 2)
        oTable.InsertColumns(1, 2.5, 1)
        oTable.Rows(1).SetCustomData("Handle", "KEY30")
        oTable.Rows(2).SetCustomData("Handle", "KEY26")
        oTable.Columns(0).SetCustomData("ColumnName", "Flow")
        oTable.Columns(1).SetCustomData("ColumnName", "QTY")
        oTable.Cells(1, 0).Value = "5"
        oTable.Cells(1, 1).Value = "1"
        oTable.Cells(2, 0).Value = "20"
        oTable.Cells(2, 1).Value = "2"
        oIDs.InsertRows(1, 0.3, 1)
        oIDs.Rows(1).SetCustomData("Handle", "KEY26")
        oIDs.Columns(0).SetCustomData("ColumnName", "ItemID")
        Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            For Each oList As Table In {oTable, oIDs}
                CType(oTrans.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oList)
                oTrans.AddNewlyCreatedDBObject(oList, True)
                oList.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawPortsList"), New TypedValue(DxfCode.ExtendedDataReal, 0.0))
            Next
            oTrans.Commit()
        End Using
        HyDrawObjectsManager.UpdatePortsListTableforActiveSystem(New ObjectIdCollection({oValve, oPump}), False)
        Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oList As Table = oTrans.GetObject(oTable.ObjectId, OpenMode.ForRead)
            Assert.Equal("True", oList.Rows(1).GetCustomData("IsChanged"))
            Assert.Throws(Of Autodesk.AutoCAD.Runtime.Exception)(Function() oList.Rows(2).GetCustomData("IsChanged"))
            Assert.Equal("1", CType(oTrans.GetObject(oIDs.ObjectId, OpenMode.ForRead), Table).Cells(1, 0).GetCustomData("ITEMID"))
        End Using
    End Sub

    ''' <summary>
    ''' AssignItemID of a symbol that replaces another reuses the replaced ID, taken without its
    ''' assembly ID: with assembly IDs shown and the pump in assembly 1, the replaced 1.11 numbers
    ''' it 11, shown as 1.11 again.
    ''' </summary>
    <Fact>
    Public Sub ReplacingSymbolReusesTheReplacedIDWithoutItsAssembly()
        Dim oDoc As Document = OpenSample(New Settings With {.NamingStyle = Settings.EnumNamingStyle.DotBased, .ItemIDSeparator = Settings.EnumItemIDSeparator.Dash, .LastItemIDUsed = "2", .DisplayAssemblyID = True})
        Dim oPump As ObjectId = oDoc.Database.GetObjectId(False, New Handle(30), 0)
        Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oAssembly As New HyDrawSystem.PropertySpec With {.InternalName = "AssemblyID", .Value = "1"}
            Call New HyDrawCAD_InsertSymbol.SymbolProperty(oDoc).UpadatePropertyValueByInternalName(oTrans.GetObject(oPump, OpenMode.ForWrite), oAssembly, "InternalProperties")
            oTrans.Commit()
        End Using
        HyDrawObjectsManager.AssignItemID(oPump, "1.11")
        HyDrawObjectsManager.UpdateActiveHyDrawSystem(New ObjectIdCollection({oPump}), False)
        Assert.Equal("1.11", HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(30).Symbol.ItemID.Value)
    End Sub

End Class
