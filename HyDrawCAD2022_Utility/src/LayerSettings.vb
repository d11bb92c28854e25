Imports System.Drawing
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' The layer settings kept in a drawing: each layer records, in its HyDrawLayerSettings xdata, the
''' colour (OLE colour number, group 1071) and linetype name (group 1000) that the program's
''' connection lines and symbols on it are drawn with. The ribbon's connection buttons take their
''' ByLayer colours from it.
''' </summary>
Public Class LayerSettings

    Public Const LayerSettingsAppName As String = "HyDrawLayerSettings"

    ''' <summary>True when a layer of the drawing holds layer settings.</summary>
    Public Function CheckIfLayerSettingsXDataExist(ByVal oDocument As Document) As Boolean
        Using acTrans As OpenCloseTransaction = oDocument.Database.TransactionManager.StartOpenCloseTransaction()
            Dim oLayers As LayerTable = acTrans.GetObject(oDocument.Database.LayerTableId, OpenMode.ForRead)
            For Each oID As ObjectId In oLayers
                If acTrans.GetObject(oID, OpenMode.ForRead).GetXDataForApplication(LayerSettingsAppName) IsNot Nothing Then Return True
            Next
        End Using
        Return False
    End Function

    ''' <summary>Records the settings of each layer that has none, from the layer as it is.</summary>
    Public Sub GenerateLayerXData(ByVal oDocument As Document)
        WriteLayerXData(oDocument, False)
    End Sub

    ''' <summary>
    ''' Brings the layer settings up to date after the layers changed: with ChangeSymbolColor every
    ''' layer's settings are taken anew from the layer; otherwise only layers without any get them.
    ''' </summary>
    Public Sub UpdateLayerXData(ByVal oDocument As Document, ByVal ChangeSymbolColor As Boolean)
        WriteLayerXData(oDocument, ChangeSymbolColor)
    End Sub

    Private Sub WriteLayerXData(ByVal oDocument As Document, ByVal bReplace As Boolean)
        Using oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using acTrans As OpenCloseTransaction = oDocument.Database.TransactionManager.StartOpenCloseTransaction()
                Dim oApps As RegAppTable = acTrans.GetObject(oDocument.Database.RegAppTableId, OpenMode.ForRead)
                If Not oApps.Has(LayerSettingsAppName) Then
                    oApps.UpgradeOpen()
                    Dim oApp As New RegAppTableRecord With {.Name = LayerSettingsAppName}
                    oApps.Add(oApp)
                    acTrans.AddNewlyCreatedDBObject(oApp, True)
                End If
                Dim oLayers As LayerTable = acTrans.GetObject(oDocument.Database.LayerTableId, OpenMode.ForRead)
                For Each oID As ObjectId In oLayers
                    Dim oLayer As LayerTableRecord = acTrans.GetObject(oID, OpenMode.ForRead)
                    If Not bReplace AndAlso oLayer.GetXDataForApplication(LayerSettingsAppName) IsNot Nothing Then Continue For
                    Dim sLinetype As String = "Continuous"
                    If Not oLayer.LinetypeObjectId.IsNull Then sLinetype = CType(acTrans.GetObject(oLayer.LinetypeObjectId, OpenMode.ForRead), LinetypeTableRecord).Name
                    oLayer.UpgradeOpen()
                    oLayer.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, LayerSettingsAppName),
                        New TypedValue(DxfCode.ExtendedDataInteger32, ColorTranslator.ToOle(oLayer.Color.ColorValue)),
                        New TypedValue(DxfCode.ExtendedDataAsciiString, sLinetype))
                Next
                acTrans.Commit()
            End Using
        End Using
    End Sub

End Class
