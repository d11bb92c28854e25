Imports System.IO
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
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

    ''' <summary>
    ''' A copy of the sample opened as the active drawing, and the objects manager started on it as
    ''' the start program starts it (the stand-in raises DocumentCreated before it makes an opened
    ''' drawing active, so the manager hooks only the drawing open when it starts).
    ''' </summary>
    Private Function OpenSample(Optional ByVal oSettings As Settings = Nothing) As Document
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".dwg")
        File.Copy(Path.Combine(Path.GetDirectoryName(GetType(ObjectsManagerTests).Assembly.Location), "..", "..", "006_HyDrawCADObjectsManager", "sample", "schematic.dwg"), sFile)
        Dim oDoc As Document = Acad.DocumentManager.Open(sFile, False)
        If oSettings IsNot Nothing Then CUtility.SaveData(oSettings, oDoc)
        oManager.Initialize()
        Return oDoc
    End Function

    ''' <summary>
    ''' Runs the work between CommandWillStart and CommandEnded, the command in progress, as the
    ''' start program runs a command.
    ''' </summary>
    Private Shared Sub RunCommand(ByVal oDoc As Document, ByVal sName As String, ByVal oWork As Action)
        Dim oField As FieldInfo = GetType(Document).GetField("msCommand", BindingFlags.NonPublic Or BindingFlags.Instance)
        oField.SetValue(oDoc, sName)
        GetType(Document).GetMethod("RaiseCommandWillStart", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oDoc, {sName})
        oWork()
        GetType(Document).GetMethod("RaiseCommandEnded", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oDoc, {sName})
        oField.SetValue(oDoc, "")
    End Sub

    Private Shared Function ItemLabel(ByVal oDoc As Document, ByVal lHandle As Long) As String
        Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oSymbol As BlockReference = oTrans.GetObject(oDoc.Database.GetObjectId(False, New Handle(lHandle), 0), OpenMode.ForRead)
            Dim oLabel As AttributeReference = oTrans.GetObject(oSymbol.AttributeCollection(0), OpenMode.ForRead)
            Return oLabel.TextString
        End Using
    End Function

    ''' <summary>
    ''' What COPY does to the database: a new symbol like valve 26 (its block, ITEM# label and data).
    ''' </summary>
    Private Shared Function CopyValve(ByVal oDoc As Document) As Long
        Dim oDb As Database = oDoc.Database
        Using oTrans As Transaction = oDb.TransactionManager.StartTransaction()
            Dim oSource As BlockReference = oTrans.GetObject(oDb.GetObjectId(False, New Handle(26), 0), OpenMode.ForRead)
            Dim oSpace As BlockTableRecord = oTrans.GetObject(oDb.CurrentSpaceId, OpenMode.ForWrite)
            Dim oCopy As New BlockReference(New Point3d(100, 20, 0), oSource.BlockTableRecord)
            oSpace.AppendEntity(oCopy)
            oTrans.AddNewlyCreatedDBObject(oCopy, True)
            Dim oLabel As New AttributeReference With {.Tag = "ITEM#", .TextString = "1"}
            oCopy.AttributeCollection.AppendAttribute(oLabel)
            oTrans.AddNewlyCreatedDBObject(oLabel, True)
            oCopy.XData = oSource.GetXDataForApplication("VESTHyDraw")
            oCopy.CreateExtensionDictionary()
            Dim oSourceData As Xrecord = oTrans.GetObject(CType(oTrans.GetObject(oSource.ExtensionDictionary, OpenMode.ForRead), DBDictionary).GetAt("VESTHyDraw"), OpenMode.ForRead)
            Dim oData As New Xrecord With {.Data = oSourceData.Data}
            CType(oTrans.GetObject(oCopy.ExtensionDictionary, OpenMode.ForWrite), DBDictionary).SetAt("VESTHyDraw", oData)
            oTrans.AddNewlyCreatedDBObject(oData, True)
            oTrans.Commit()
            Return oCopy.Handle.Value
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

    ''' <summary>
    ''' COPY numbers the copy by the drawing's naming style: the next number, or with identical
    ''' models grouped the source's number with counts (the source relabelled too).
    ''' </summary>
    <Theory>
    <InlineData(Settings.EnumNamingStyle.Sequential, False, "1", "3")>
    <InlineData(Settings.EnumNamingStyle.DotBased, True, "1.1", "1.2")>
    <InlineData(Settings.EnumNamingStyle.DotBased, False, "1", "3")>
    Public Sub CopyNumbersTheCopy(ByVal eStyle As Settings.EnumNamingStyle, ByVal bGroup As Boolean, ByVal sSource As String, ByVal sCopy As String)
        Dim oDoc As Document = OpenSample(New Settings With {.NamingStyle = eStyle, .CompGroupIdenticalItems = bGroup, .LastItemIDUsed = "2"})
        Dim lCopy As Long
        RunCommand(oDoc, "COPY", Sub() lCopy = CopyValve(oDoc))
        Assert.Equal({sSource, sCopy}, {ItemLabel(oDoc, 26), ItemLabel(oDoc, lCopy)})
        Assert.Equal(sCopy, HyDrawObjectsManager.ActiveHydrawSystem.Components.ItembyNameID(lCopy.ToString()).Symbol.ItemID.Value)
    End Sub

    <Fact>
    Public Sub EraseMarksThePartsListRow()
        Dim oDoc As Document = OpenSample()
        RunCommand(oDoc, "ERASE",
            Sub()
                Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
                    oTrans.GetObject(oDoc.Database.GetObjectId(False, New Handle(30), 0), OpenMode.ForWrite).Erase()
                    oTrans.Commit()
                End Using
            End Sub)
        Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oTable As Table = oTrans.GetObject(oDoc.Database.GetObjectId(False, New Handle(34), 0), OpenMode.ForRead)
            Assert.Equal({Nothing, "True"}, {oTable.Rows(1).GetCustomData("IsErased"), oTable.Rows(2).GetCustomData("IsErased")})
        End Using
        Assert.Null(HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(30))
    End Sub

End Class
