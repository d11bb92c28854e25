Imports Autodesk.AutoCAD.DatabaseServices.TransactionManager
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Runtime.InteropServices
Imports HyDrawSystem
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Application
Imports System.Windows.Forms
Imports System.ComponentModel
Imports HyDrawCAD_InsertSymbol
Imports Autodesk.AutoCAD.Windows
Imports HyDrawCAD_Connections.frmConnections
Imports Microsoft.VisualBasic.FileIO

Partial Public Class HyDrawObjectsManager
    Implements IExtensionApplication

    ''' <summary>
    ''' Updates the drawing's parts list table from a hydraulic system object, but only when the
    ''' drawing already holds one. For each component, its model data and design data specs go to
    ''' UpdatePartListTable tagged "COMP", keyed by the symbol's ShapeID. The component's
    ''' accessories' model data go under the accessory's NameID instead. Envelopes follow the same
    ''' path, but without design data. System-level accessories are added last, and only on request.
    ''' The table checks find tables by selecting every entity that carries extended data registered
    ''' under a given application name.
    ''' </summary>
    Public Shared Sub UpdatePartListTableforActiveSystem(ByVal oHyDrawObject As Object, ByVal IsSystemAccessoriesUpdated As Boolean)
        ' The check runs before any update, so a drawing without a parts list table is never
        ' touched.
        If Not IspartListTableAvailable() Then
            Exit Sub
        End If
        ' oHyDrawObject is typed Object, so Components, Envelopes and Accessories are resolved by
        ' late binding at run time.
        For t As Integer = 0 To oHyDrawObject.components.count - 1
            Dim oComponent As HyDrawSystem.Component = oHyDrawObject.Components(t)
            Dim oPropertySpec As PropertySpec
            For Each oPropertySpec In oComponent.ModelData
                UpdatePartListTable(oComponent.Symbol.ShapeID, oPropertySpec, "COMP")
            Next
            For Each oPropertySpec In oComponent.DesignData
                UpdatePartListTable(oComponent.Symbol.ShapeID, oPropertySpec, "COMP")
            Next
            If oComponent.Accessories.Count > 0 Then
                For a As Integer = 0 To oComponent.Accessories.Count - 1
                    ' Accessory rows keep the owning component's ShapeID but replace "COMP" with
                    ' the accessory's NameID, so they can be told apart from the component's own
                    ' rows.
                    For Each oPropertySpec In oComponent.Accessories(a).ModelData
                        UpdatePartListTable(oComponent.Symbol.ShapeID, oPropertySpec, oComponent.Accessories(a).NameID)
                    Next
                Next
            End If

        Next

        For t As Integer = 0 To oHyDrawObject.Envelopes.Count - 1
            Dim oEnvelope As HyDrawSystem.Envelope = oHyDrawObject.Envelopes(t)
            Dim oPropertySpec As PropertySpec
            ' Only ModelData is sent for envelopes; unlike components, their DesignData is not
            ' read.
            For Each oPropertySpec In oEnvelope.ModelData
                UpdatePartListTable(oEnvelope.Symbol.ShapeID, oPropertySpec, "COMP")
            Next
            If oEnvelope.Accessories.Count > 0 Then
                For a As Integer = 0 To oEnvelope.Accessories.Count - 1
                    For Each oPropertySpec In oEnvelope.Accessories(a).ModelData
                        UpdatePartListTable(oEnvelope.Symbol.ShapeID, oPropertySpec, oEnvelope.Accessories(a).NameID)
                    Next
                Next
            End If

        Next

        ' System accessories belong to no symbol, so Nothing is passed as the ShapeID. The tag is
        ' "SYS" joined directly to the NameID, e.g. NameID "F1" becomes "SYSF1".
        If IsSystemAccessoriesUpdated Then
            For t As Integer = 0 To oHyDrawObject.Accessories.Count - 1
                For Each oPropertySpec As PropertySpec In oHyDrawObject.Accessories(t).ModelData
                    UpdatePartListTable(Nothing, oPropertySpec, "SYS" & oHyDrawObject.Accessories(t).NameID)
                Next
            Next
        End If

    End Sub

    ''' <summary>
    ''' True when at least one entity in the active document carries extended data registered as
    ''' "VESTHyDrawPartsList".
    ''' </summary>
    Public Shared Function IspartListTableAvailable() As Boolean
        Dim doc As Document = Acad.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim tvs(0) As TypedValue
        ' A single-entry filter on the registered application name matches any entity type that
        ' has that application's extended data.
        tvs.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawPartsList"), 0)
        Dim sf As New SelectionFilter(tvs)
        Dim pr As PromptSelectionResult = ed.SelectAll(sf)
        Dim ss As SelectionSet = pr.Value
        ' SelectAll reports a non-OK status when nothing matches, so the status is checked before
        ' the count is read.
        If pr.Status = PromptStatus.OK Then
            If pr.Value.Count > 0 Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same selection test as IspartListTableAvailable, but for the "VESTHyDrawConnectorList"
    ''' registered application.
    ''' </summary>
    Private Shared Function IsConnectorListTableAvailable() As Boolean
        Dim doc As Document = Acad.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim tvs(0) As TypedValue
        tvs.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawConnectorList"), 0)
        Dim sf As New SelectionFilter(tvs)
        Dim pr As PromptSelectionResult = ed.SelectAll(sf)
        Dim ss As SelectionSet = pr.Value
        If pr.Status = PromptStatus.OK Then
            If pr.Value.Count > 0 Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same selection test, for entities registered under "VESTHyDrawHoseList".
    ''' </summary>
    Private Shared Function IsHoseListTableAvailable() As Boolean
        Dim doc As Document = Acad.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim tvs(0) As TypedValue
        tvs.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawHoseList"), 0)
        Dim sf As New SelectionFilter(tvs)
        Dim pr As PromptSelectionResult = ed.SelectAll(sf)
        Dim ss As SelectionSet = pr.Value
        If pr.Status = PromptStatus.OK Then
            If pr.Value.Count > 0 Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same selection test, for entities registered under "VESTHyDrawPortsList".
    ''' </summary>
    Private Shared Function IsPortListTableAvailable() As Boolean
        Dim doc As Document = Acad.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim tvs(0) As TypedValue
        tvs.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawPortsList"), 0)
        Dim sf As New SelectionFilter(tvs)
        Dim pr As PromptSelectionResult = ed.SelectAll(sf)
        Dim ss As SelectionSet = pr.Value
        If pr.Status = PromptStatus.OK Then
            If pr.Value.Count > 0 Then
                Return True
            End If
        End If
        Return False
    End Function
End Class
