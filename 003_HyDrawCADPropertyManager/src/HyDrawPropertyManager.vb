#Region " .  I M P O R T  .S Y M B O L  .P A L E T T E  "

#Region " .  I M P O R T S  "
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Runtime
Imports VestLocalization
Imports HyDrawCAD_CommonFunction
Imports System.Linq
Imports VESTDataGridViewAutoFilter
Imports System.Text
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawSystem
Imports System.Reflection
#End Region
#End Region

<Assembly: CommandClass(GetType(HyDrawCAD_PropertyManager.HyDrawPropertyManager))>
<Assembly: CommandClass(GetType(HyDrawCAD_PropertyManager.PropertyManager))>

''' <summary>
''' Shared command class that owns one palette set and its single PropertyManager control for the
''' session; every other shared method forwards to that control and does nothing until
''' LoadPropertyManager has created it.
''' </summary>
Public Class HyDrawPropertyManager

#Region " S T A T I C   V A R I A B L R S  "
    ''' <summary>
    ''' Stays Nothing until the first PropertyManager command, and that null check is what decides
    ''' between building the palette and re-showing it.
    ''' </summary>
    Public Shared PropManagerPaletteSet As HyDrawPaletteSet
#End Region

#Region " P R I V A T E  F U N C T I O N S  "

#End Region

#Region " S H A R E D   F U N C T I O N S  "
#End Region

#Region " S T A T I C   F U N C T I O N S  "
    ''' <summary>
    ''' The one control hosted in the palette set, created together with it and never replaced
    ''' afterwards.
    ''' </summary>
    Private Shared PropertyManagerpalette As PropertyManager = Nothing
#End Region

#Region " P U B L I C  F U N C T I O N S  "
    Public Shared Sub Log(ByVal str As String)
    End Sub

    ''' <summary>
    ''' The first run builds the palette set, control, icon and docking; later runs only make the
    ''' existing set visible again and set DisplayPalette to True.
    ''' </summary>
    <CommandMethod("PropertyManager")>
    Public Shared Sub LoadPropertyManager()


        Try


            If (PropManagerPaletteSet Is Nothing) Then

                Dim oResourceManager As ResManager = New VestLocalization.ResManager
                Dim cCommand As CCommand = New CCommand
                cCommand.ShowStatusMessage(oResourceManager.GetString("LoadingHyDrawPropertyManager"))

                ' The fixed GUID gives the palette set the same identity each time it is created.
                PropManagerPaletteSet = New HyDrawPaletteSet(oResourceManager.GetString("HyDrawPropertyManager"), "PropertyManager", New Guid("{497D4C2F-7C6F-4280-80BD-958F15574E00}"))
                PropertyManager.SetResourceManager(oResourceManager)

                PropertyManagerpalette = New PropertyManager
                PropManagerPaletteSet.Add(oResourceManager.GetString("HyDrawPropertyManager"), PropertyManagerpalette)
                PropertyManagerpalette.ShowPropertyMngr()
                PropManagerPaletteSet.Icon = My.Resources.HyDrawCAD2017

                cCommand.HideStausMessage()
                cCommand = Nothing

                PropManagerPaletteSet.Visible = True
                ' A Dock of 0 is DockSides.None, i.e. floating, so a set with no docking state is
                ' docked to the right edge.
                If PropManagerPaletteSet.Dock = 0 Then
                    PropManagerPaletteSet.Dock = Autodesk.AutoCAD.Windows.DockSides.Right
                End If
                PropManagerPaletteSet.Visible = True

            Else
                PropManagerPaletteSet.Visible = True
                PropManagerPaletteSet.DisplayPalette = True
            End If

            ' Records in the active document that the palette is shown, for both the first run and
            ' a re-show.
            UpdateVisibilityUserData(True)

            RemoveHandler Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.DocumentDestroyed, AddressOf CloseLibraryExplorerPalette
            RemoveHandler Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
            AddHandler Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.DocumentDestroyed, AddressOf CloseLibraryExplorerPalette
            AddHandler Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent

        Catch ex As System.Exception
        End Try
    End Sub

    'Palette Dock
    Private Shared Sub oDocsManager_BecameCurrent(ByVal sender As System.Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)

        Try
            ' On the start screen there is no document, so the palette is hidden without touching
            ' any document's flag.
            If e.Document Is Nothing Then
                'When being on the start screen.
                PropManagerPaletteSet.Visible = False
            Else
                'When document activated
                PropManagerPaletteSet.Visible = PropManagerPaletteSet.DisplayPalette
                ' Copies the current DisplayPalette value into the newly active document, so each
                ' document that becomes current carries its own visibility flag.
                UpdateVisibilityUserData(PropManagerPaletteSet.DisplayPalette)
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try

    End Sub

    ''' <summary>
    ''' A document count of 1 is treated as the last drawing closing; with any other count the
    ''' palette stays as it is.
    ''' </summary>
    Private Shared Sub CloseLibraryExplorerPalette(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentDestroyedEventArgs)

        'when Closing the last document is closed.
        If Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.Count = 1 Then
            PropManagerPaletteSet.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' UserData behaves like a Hashtable whose Add throws on an existing key, so the old entry is
    ''' removed first; with no active document, the access throws, the exception is swallowed and
    ''' nothing is recorded.
    ''' </summary>
    Public Shared Sub UpdateVisibilityUserData(ByVal IsVisible As Boolean)
        'Added in Last Session Restore feature requirement
        Try
            If Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.UserData.ContainsKey("PropManagerVisible") Then
                Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.UserData.Remove("PropManagerVisible")
            End If
            Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.UserData.Add("PropManagerVisible", IsVisible)
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Refreshes one symbol with False, unlike ShowSymbolProperty, which passes True and first
    ''' updates the active system.
    ''' </summary>
    Public Shared Sub UpdateSymbolProperty(ByVal SymbolID As ObjectId)
        Try
            If PropertyManagerpalette IsNot Nothing Then
                PropertyManagerpalette.PopulateSymbolProperty(SymbolID, False)
            End If
        Catch ex As System.Exception

        End Try
    End Sub

    Public Shared Sub UpdateSymbolProperty(ByVal SymbolIDs As ObjectIdCollection)
        Try
            If PropertyManagerpalette IsNot Nothing Then
                ' The Try encloses the whole loop, so an exception on one ID skips every remaining
                ' ID in the collection.
                For Each SymbolObjID As ObjectId In SymbolIDs
                    PropertyManagerpalette.PopulateSymbolProperty(SymbolObjID, False)
                Next
            End If
        Catch ex As System.Exception

        End Try
    End Sub

    Public Shared Sub ShowSymbolProperty(ByVal SymbolID As ObjectId)
        Try
            If PropertyManagerpalette IsNot Nothing Then
                'find active hydraw system and update csv values
                Call HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(SymbolID)
                PropertyManagerpalette.PopulateSymbolProperty(SymbolID, True)
            End If
        Catch ex As System.Exception

        End Try
    End Sub

    Public Shared Sub UpdateSystemAccessories()
        Try
            If PropertyManagerpalette IsNot Nothing Then
                PropertyManagerpalette.PopulateSystemAccessories()
            End If
        Catch ex As System.Exception

        End Try
    End Sub

    Public Shared Sub RefreshHyDrawSystemTab()
        Try
            If PropertyManagerpalette IsNot Nothing Then
                PropertyManagerpalette.RefreshPropertyMngr()
            End If
        Catch ex As System.Exception

        End Try
    End Sub
    Public Shared Sub DeleteFromHyDrawSystemTab(ByVal Section As String, ByVal SymbolNameID As String)
        Try
            If PropertyManagerpalette IsNot Nothing Then
                PropertyManagerpalette.DeleteFromHyDrawSystemTab(Section, SymbolNameID)
            End If
        Catch ex As System.Exception

        End Try
    End Sub
    ''' <summary>
    ''' Only hides the set; the PropManagerVisible flag in the document is left unchanged.
    ''' </summary>
    Public Shared Sub PalleteHide()
        Try
            If PropManagerPaletteSet IsNot Nothing Then
                If PropManagerPaletteSet.Visible Then
                    PropManagerPaletteSet.Visible = False
                End If
            End If
        Catch ex As System.Exception

        End Try
    End Sub
#End Region

End Class
