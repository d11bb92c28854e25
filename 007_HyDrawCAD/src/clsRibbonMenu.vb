Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.IO
Imports System.Drawing
Imports Autodesk.Private.Windows
Imports VestLocalization
Imports HyDrawCAD2022_Utility
Imports HyDrawCAD2022_Utility.CUtility.enumButtonActivity
Imports HyDrawCAD2022_LicenseCheck
Imports HyDrawLicenseManagerSettings
Imports System.ComponentModel
Imports System.Deployment.Application
Imports System.Xml
Imports HyDrawCAD2022_Utility.ConnectionConfig
Imports HyDrawCAD.PublicModule
Imports System.Linq
Imports HyDrawCAD_DataInterface
Imports System.Data
Imports System.Windows.Controls
Imports System.Timers
Imports System.Reflection
Imports HyDrawCAD2022_Utility.Settings
Imports HyDrawCAD_DataInterface.BorrowedLicenseOperation
Imports Microsoft.Win32
Imports System.Configuration
Imports HyDrawCAD_ISOBuidingBlocks.VESTCommands

''' <summary>
''' Extension entry point for AutoCAD. AutoCAD calls Initialize when the assembly loads and
''' Terminate when it unloads. Initialize loads the partial CUIX. It then either waits for the
''' ribbon on Idle or goes straight to SetUINEvents, which builds the ribbon through CreateRibbon,
''' hooks the workspace and customization events, and loads the companion modules. Licence checkout
''' and the renewal timer come last. Ribbon state lives in instance fields, while the licence
''' checker and its timer are Shared so the Shared timer callback can reach them.
''' </summary>
Public Class clsRibbonMenu
    Implements IExtensionApplication

    Friend Const AutoConnectUID As String = "FB8A80FE-CD20-4987-A83C-09712A4EEE76"
    Private mvrPressureLinePressed As Boolean = False
    ''' <summary>
    ''' Connection mode read from the drawing settings. 0 means automatic connection is on, because
    ''' GetAutoConnectChecked returns True for 0; any other value means manual. It holds 1 until
    ''' SetUINEvents or RefreshConnectionIcons reads the real setting from the drawing.
    ''' </summary>
    Private IsmanualConn As Integer = 1
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses for LayoutUpdated and MouseEnter attach to
    ''' whichever RibbonControl is assigned. The initializer captures ComponentManager.Ribbon at
    ''' construction, which can still be Nothing. SetUINEvents, ApplicationsIdle and
    ''' RefreshRibbonMenu reassign it, which re-wires both handlers to the current ribbon.
    ''' </summary>
    Private WithEvents ribCntrl As RibbonControl = ComponentManager.Ribbon
    Private HyDrawEHandler As HyDrawEventHandler
    ''' <summary>
    ''' Active document captured by SetUINEvents; LoadSettings only queues its start-up palette
    ''' commands when this is set. GetColorByLayer and GetLinePatternByLayer also overwrite it with
    ''' whatever document is active when they run.
    ''' </summary>
    Private asdoc As Document
    ''' <summary>
    ''' Per-drawing settings read from the document by CUtility.ReadData. They supply
    ''' IsManualConnection for the Auto Connect button and the PropertyManager and Explorer start-up
    ''' flags used by LoadSettings.
    ''' </summary>
    Private DrgSetting As Settings
    Private oUtil As Settings
    Private Const strXDataAppName As String = "VESTHyDraw"
    Private Const BalloonXdataAppName As String = "HyDrawBalloon"
    Private oResManager As New ResManager
    ''' <summary>
    ''' Culture-specific IDs of the block-editor contextual tabs. FillEditorTabIds clears and refills
    ''' this on every ribbon layout update, so it always holds exactly two entries.
    ''' </summary>
    Private blockEditorTabId As New List(Of String)
    ''' <summary>
    ''' Culture-specific IDs of the symbol-editor tabs, refilled together with blockEditorTabId. The
    ''' second entry of each culture is the tab the layout handler selects when a symbol-editing
    ''' session starts.
    ''' </summary>
    Private SymbolEditorTabId As New List(Of String)
    ''' <summary>
    ''' Tab that was active before an editing session forced another tab to the front. The layout
    ''' handler records it once per session and restores and clears it when editing ends.
    ''' DeactivateTab reselects it after removing its own activation.
    ''' </summary>
    Private ActiveTabBeforeEdit As RibbonTab
    ''' <summary>
    ''' Set True when the mouse enters the ribbon and back to False when editing ends. While it is
    ''' False, the layout handler keeps selecting the session's start tab. Once the user has reached
    ''' the ribbon, later layout updates therefore stop pulling the selection away from the tab the
    ''' user picked.
    ''' </summary>
    Private LoadComplete As Boolean = False
    ''' <summary>
    ''' Shared and WithEvents, so the Shared oTimer_Elapsed handles the Elapsed event of whichever
    ''' timer instance is stored here. GetLicenseNSetTimer and Terminate dispose it and set it to
    ''' Nothing.
    ''' </summary>
    Private Shared WithEvents oTimer As System.Timers.Timer
    ''' <summary>
    ''' Shared licence checker created by GetLicenseNSetTimer and replaced on every timer tick.
    ''' LicenseCheck and ReleaseLicense dereference it, so it has to exist before either of them is
    ''' called.
    ''' </summary>
    Friend Shared CLSLicenseCheck As CLicenseCheck
    Private oUtility As New CUtility

#Region "Initialize"
    ''' <summary>
    ''' Called once by AutoCAD when the assembly loads. The first Try block adds the partial CUIX
    ''' from the main menu's folder. The second block wires the ribbon and changes system variables
    ''' without marking the drawing as changed. It then registers the double-click action, makes
    ''' sure the action-recorder folder exists and finally checks out the licence. Both blocks catch
    ''' every exception, so a failure is logged or ignored rather than reaching AutoCAD's loader.
    ''' </summary>
    Public Sub Initialize() Implements IExtensionApplication.Initialize
        Try
            ' MENUNAME holds the main customization file's path without its extension, so
            ' appending .cuix gives the full path of the main CUIX.
            Dim FileName As String = Application.GetSystemVariable("MENUNAME").ToString + ".cuix"
            Dim customizationSec As New Autodesk.AutoCAD.Customization.CustomizationSection(FileName, False)
            ' Removing the main file's base name plus extension leaves only its folder, with the
            ' trailing separator. For example, X:\Cui\main.cuix with base name main becomes
            ' X:\Cui\, where HyDrawCAD.cuix is expected.
            Dim fileDirectory As String = FileName.Replace(customizationSec.CUIFileBaseName + ".cuix", "")
            Dim partialCuifileCollection As Autodesk.AutoCAD.Customization.PartialCuiFileCollection = customizationSec.PartialCuiFiles
            Dim HyDrawcuixfilePath As String = fileDirectory & "HyDrawCAD.cuix"


            If IO.File.Exists(HyDrawcuixfilePath) = False Then
                MsgBox("HyDrawCAD cuix file does not exist at the location : " & HyDrawcuixfilePath, MsgBoxStyle.OkOnly, "HyDraw CAD")
            Else
                ' The partial menu is loaded only when that path is not already among the main
                ' file's partial files, so a reload of the extension does not add the same menu a
                ' second time.
                If (partialCuifileCollection.Contains(HyDrawcuixfilePath) = False) Then
                    Application.LoadPartialMenu(HyDrawcuixfilePath)
                End If
            End If

        Catch ex As System.Exception
            log(ex.Message)
        End Try

        Try
            ' On a cold start the ribbon may not exist yet. ApplicationsIdle then checks again on
            ' every Idle event and runs SetUINEvents once the ribbon appears.
            If ComponentManager.Ribbon Is Nothing Then
                log("ribbon nothing")
                AddHandler Application.Idle, AddressOf ApplicationsIdle
                log("ribbon nothing1")
            Else
                oResManager = New ResManager
                ' With a document open, SetUINEvents does the full setup. With no document, only
                ' CreateRibbon runs, so the event hooks, HyDrawEventHandler and the
                ' companion-module loading are not set up on this path.
                If (Application.DocumentManager.MdiActiveDocument IsNot Nothing) Then
                    SetUINEvents()
                    log("Init")
                Else
                    CreateRibbon()
                End If
            End If

            log("1")


            If (Application.DocumentManager.MdiActiveDocument IsNot Nothing) Then
                ' PushDbmod saves the DBMOD state and PopDbmod restores it, so the system-variable
                ' writes in between do not mark the drawing as modified.
                Application.DocumentManager.MdiActiveDocument.PushDbmod()
                Try
                    Application.SetSystemVariable("NAVVCUBEDISPLAY", 1)
                Catch
                End Try
                Try
                    ' Writing 0 before 1 makes the final write a real change even when the theme
                    ' is already 1. COLORTHEME ends at 1 either way, and a failure is shown in a
                    ' message box.
                    Application.SetSystemVariable("COLORTHEME", 0)
                    Application.SetSystemVariable("COLORTHEME", 1)
                Catch ex As System.Exception
                    MsgBox(ex.Message)
                End Try
                Application.SetSystemVariable("VPCONTROL", 0)
                Application.DocumentManager.MdiActiveDocument.PopDbmod()
            End If

            log("2")

            ' Registration of the double-click handling comes before the licence step, so it is in
            ' place even if the licence checkout below throws.
            HyDrawCommands.RegisterDoubleClickActionMethodForJumpingReference()

            ' ACTRECPATH names the action-recorder folder; it is created here when it does not
            ' exist.
            Dim TempPath As String = CStr(Application.GetSystemVariable("ACTRECPATH"))

            If (Not Directory.Exists(TempPath)) Then
                Directory.CreateDirectory(TempPath)
            End If
            ' A fresh CUtility supplies the ServerID handed to the licence checkout. Licence
            ' checkout and timer setup are the last start-up step.
            oUtility = New CUtility()
            log("3")
            GetLicenseNSetTimer(oUtility.ServerID)

        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Points the QNEW template at the title-block template that matches the drawing unit setting.
    ''' It only replaces an empty template or the opposite-unit template, so a user's own template
    ''' is kept. Example: with units set to standard and a current template containing HyDraw
    ''' Metric, it switches to HyDraw Imperial.dwt under TitleBlockPath. Any other template name is
    ''' left unchanged.
    ''' </summary>
    Private Sub ChangeQNewTemplate()
        Try
            Dim strQNewTemplateFileName As String = Application.Preferences.Files.QNewTemplateFile.ToString()
            oUtil = New Settings
            Dim TitlePath As String = oUtil.TitleBlockPath
            If oUtil.DrawingUnit = EnumUnitType.standard Then
                If strQNewTemplateFileName.Equals("") Or strQNewTemplateFileName.Contains("HyDraw Metric") Then
                    Application.Preferences.Files.QNewTemplateFile = TitlePath & "\HyDraw Imperial.dwt"
                End If
            Else
                If oUtil.DrawingUnit = EnumUnitType.metric Then
                    If strQNewTemplateFileName.Equals("") Or strQNewTemplateFileName.Contains("HyDraw Imperial") Then
                        Application.Preferences.Files.QNewTemplateFile = TitlePath & "\HyDraw Metric.dwt"
                    End If
                End If
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Idle handler that Initialize installs when the ribbon did not exist yet. It removes itself
    ''' as soon as the ribbon appears, so SetUINEvents runs only once; until then each Idle event
    ''' just checks again.
    ''' </summary>
    Private Sub ApplicationsIdle(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If ComponentManager.Ribbon IsNot Nothing Then
                RemoveHandler Application.Idle, AddressOf ApplicationsIdle

                ribCntrl = ComponentManager.Ribbon
                SetUINEvents()
                log("App Idle")
            End If

        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Main setup path once the ribbon exists. It reads the drawing's settings, builds the ribbon,
    ''' and hooks WSCURRENT changes and the end of customization mode so the ribbon is rebuilt after
    ''' either. It then creates HyDrawEventHandler and loads the companion modules through
    ''' LoadSettings. The DBMOD push at the start and pop at the end keep these steps from flagging
    ''' the drawing as changed.
    ''' </summary>
    Private Sub SetUINEvents()
        Try
            log("SetUINEvents")

            ribCntrl = ComponentManager.Ribbon
            If (Application.DocumentManager.MdiActiveDocument IsNot Nothing) Then
                Application.DocumentManager.MdiActiveDocument.PushDbmod()
                asdoc = Application.DocumentManager.MdiActiveDocument
                ' DrgSetting and IsmanualConn are filled before CreateRibbon.
                ' RefreshConnectionIcons, reached through CreateRibbon, reads them for the Auto
                ' Connect button's checked state.
                DrgSetting = CUtility.ReadData(asdoc)
                IsmanualConn = DrgSetting.IsManualConnection
            End If


            If oResManager Is Nothing Then
                oResManager = New ResManager
            End If

            CreateRibbon()
            log("Set UIN After CreateRibbon")


            ' Each AddHandler adds another subscription, so these hooks rely on SetUINEvents
            ' running once per session, as the one-shot Idle and ItemInitialized handlers arrange.
            AddHandler Application.SystemVariableChanged, AddressOf TrapWSCurrentChange
            AddHandler Application.EndCustomizationMode, AddressOf Trapcustomization

            log("Set UIN before HyDrawEventHandler")
            HyDrawEHandler = New HyDrawEventHandler()
            log("Set UIN after HyDrawEventHandler")
            LoadSettings()
            log("AFter LoadSettings")
            If (Application.DocumentManager.MdiActiveDocument IsNot Nothing) Then Application.DocumentManager.MdiActiveDocument.PopDbmod()
            log("this")


        Catch ex As System.Exception
            log("Exception as SetUINEvents" + ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Alternative one-shot trigger that works like ApplicationsIdle. It detaches itself as soon as
    ''' the ribbon exists and then runs SetUINEvents.
    ''' </summary>
    Private Sub ComponentManager_ItemInitialized(ByVal sender As Object, ByVal e As RibbonItemEventArgs)
        Try
            If ComponentManager.Ribbon IsNot Nothing Then
                RemoveHandler ComponentManager.ItemInitialized, AddressOf ComponentManager_ItemInitialized
                ribCntrl = ComponentManager.Ribbon

                SetUINEvents()
                log("Comp Manager")

            End If

        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Loads the companion modules from this assembly's folder, each only if ExtensionLoader does
    ''' not already have it loaded, in the order listed. If the drawing settings ask for it and the
    ''' licence check passes, it then opens the property manager and library explorer palettes.
    ''' Finally it calls HideISOBuildingBlocks. Errors in the palette step are logged and do not
    ''' stop HideISOBuildingBlocks.
    ''' </summary>
    Private Sub LoadSettings()
        Try
            ' My.Application.Info.DirectoryPath is this assembly's folder, so the companion DLLs
            ' must be installed next to it.
            Dim currPath As String = My.Application.Info.DirectoryPath + "\"
            If (Autodesk.AutoCAD.Runtime.ExtensionLoader.IsLoaded(currPath + "HyDrawCAD PropertyManager.dll") = False) Then
                ExtensionLoader.Load(currPath + "HyDrawCAD PropertyManager.dll")
            End If
            If (Autodesk.AutoCAD.Runtime.ExtensionLoader.IsLoaded(currPath + "HyDrawCAD LibraryExplorer.dll") = False) Then
                ExtensionLoader.Load(currPath + "HyDrawCAD LibraryExplorer.dll")
            End If
            If (Autodesk.AutoCAD.Runtime.ExtensionLoader.IsLoaded(currPath + "HyDrawCAD Connections.dll") = False) Then
                ExtensionLoader.Load(currPath + "HyDrawCAD Connections.dll")
            End If
            If (Autodesk.AutoCAD.Runtime.ExtensionLoader.IsLoaded(currPath + "HyDrawCAD DesignNote.dll") = False) Then
                ExtensionLoader.Load(currPath + "HyDrawCAD DesignNote.dll")
            End If
            If (Autodesk.AutoCAD.Runtime.ExtensionLoader.IsLoaded(currPath + "HyDrawCAD TitleBlock.dll") = False) Then
                ExtensionLoader.Load(currPath + "HyDrawCAD TitleBlock.dll")
            End If
            If (Autodesk.AutoCAD.Runtime.ExtensionLoader.IsLoaded(currPath + "HyDrawCAD ObjectsManager.dll") = False) Then
                ExtensionLoader.Load(currPath + "HyDrawCAD ObjectsManager.dll")
            End If
            If (Autodesk.AutoCAD.Runtime.ExtensionLoader.IsLoaded(currPath + "HyDrawCAD AutoUpadatePartList.dll") = False) Then
                ExtensionLoader.Load(currPath + "HyDrawCAD AutoUpadatePartList.dll")
            End If

            Try
                If (asdoc IsNot Nothing) Then
                    Dim ErrorMessage As String = String.Empty
                    log("Before CheckLicenseOnCommandRun")
                    ' LicenseCheck needs CLSLicenseCheck to exist. When the check throws,
                    ' LicenseCheck shows the message, returns False, and neither palette command
                    ' is queued.
                    If (LicenseCheck() = True) Then
                        log("After CheckLicenseOnCommandRun")
                        If DrgSetting.PropertyManagerLoadAtStartup Then
                            log("After PropertyManagerLoadAtStartup")
                            ' Two Chr(3) characters cancel any active command, like ^C^C in menu
                            ' macros, and the trailing space acts as Enter. SendStringToExecute
                            ' queues the command, so it runs after the current code returns rather
                            ' than immediately.
                            asdoc.SendStringToExecute(Chr(3) & Chr(3) & "_PropertyManager ", True, False, False)
                        End If
                        If DrgSetting.ExplorerLoadAtStartup Then
                            asdoc.SendStringToExecute(Chr(3) & Chr(3) & "_Libraryexplorer ", True, False, False)
                        End If
                    End If
                End If
            Catch ex As System.Exception
                log("Ex in Load setting " + ex.Message)
            End Try

            HideISOBuildingBlocks()

        Catch ex As System.Exception
            log("Ex in Load setting" + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Public refresh used by other modules. It activates HyDrawHome to rebuild its first panel's
    ''' connection icons, then puts back the tab the user had. After that it refreshes the QAT
    ''' images and updates the library explorer if its palette exists.
    ''' </summary>
    Public Sub RefreshRibbonMenu()
        Try
            ribCntrl = ComponentManager.Ribbon
            Dim thisRibPanel As RibbonPanel
            Dim thisRibTab As RibbonTab = New RibbonTab

            ' The active tab is saved before the loop activates HyDrawHome and is assigned back
            ' after the loop, so the user's tab selection survives the refresh.
            thisRibTab = ribCntrl.ActiveTab

            Try
                For indx = 0 To ribCntrl.Tabs.Count - 1
                    Dim cTab As RibbonTab = ribCntrl.Tabs(indx)
                    If Not cTab.Name Is Nothing Then
                        If cTab.Name.ToUpperInvariant = "HyDrawHome".ToUpperInvariant Then
                            If cTab.IsActive = False Then
                                cTab.IsActive = True
                            End If
                            ' Panel 0 of HyDrawHome is expected to hold the connection-line row
                            ' that RefreshConnectionIcons rewrites.
                            thisRibPanel = cTab.Panels(0)
                            RefreshConnectionIcons(thisRibPanel)
                        End If
                    End If
                Next
            Catch ex As System.Exception

            End Try
            ribCntrl.ActiveTab = thisRibTab

            ChangeImageOnQAT()
            If HyDrawCAD_LibraryExplorer.VESTCommands.LibraryExplorerPaletteSet IsNot Nothing Then
                HyDrawCAD_LibraryExplorer.VESTCommands.UpdateLibraryExplorer(True)
            End If

            If HyDrawCAD_ExportToMDTools.ClsExportToMDTools.ExportToMDToolsPaletteSet IsNot Nothing Then
            End If
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads the data-permission flag from Config.xml in the global settings folder. IsLocalData
    ''' picks which node counts: true reads IsLocalDataPermission, false reads
    ''' IsCorporateDataPermission, and that node's text is converted with CBool. Example:
    ''' IsLocalData False and IsCorporateDataPermission True return True. A missing file returns
    ''' False. A missing IsLocalData node makes CBool of an empty string throw into the catch, which
    ''' returns False. A missing permission node reaches the end of the Function, whose Boolean
    ''' default is False.
    ''' </summary>
    Public Function GetValuefromXML() As Boolean
        Try
            Dim oUtility As New CUtility
            Dim FileLocation As String = oUtility.GlobalSettingsPath + "\Config.xml"
            oUtility = Nothing
            Dim objDoc As XmlDocument = New XmlDocument
            If My.Computer.FileSystem.FileExists(FileLocation) Then
                objDoc.Load(FileLocation)
                Dim root As XmlElement = objDoc.DocumentElement
                Dim ItemNode As XmlNode = root.SelectSingleNode("IsLocalData")
                Dim IsLocalData As Boolean = False
                If Not ItemNode Is Nothing Then
                    IsLocalData = CBool(ItemNode.InnerText)
                Else
                    IsLocalData = CBool(String.Empty)
                End If

                If IsLocalData Then
                    ItemNode = root.SelectSingleNode("IsLocalDataPermission")
                    Dim IsLocalDataPermission As Boolean = False
                    If Not ItemNode Is Nothing Then
                        Return CBool(ItemNode.InnerText)
                    End If
                Else
                    ItemNode = root.SelectSingleNode("IsCorporateDataPermission")
                    Dim IsLocalDataPermission As Boolean = False
                    If Not ItemNode Is Nothing Then
                        Return CBool(ItemNode.InnerText)
                    End If
                End If
            Else
                Return False
            End If
        Catch ex As System.Exception
            Return False
        End Try
    End Function
#End Region

#Region "Terminate"
    ''' <summary>
    ''' Called by AutoCAD on shutdown. The timer is disposed before ReleaseLicense, so no further
    ''' tick replaces CLSLicenseCheck while the licence is being returned. The library explorer
    ''' palette is hidden last.
    ''' </summary>
    Public Sub Terminate() Implements IExtensionApplication.Terminate
        Try
            DrgSetting = Nothing
            HyDrawEHandler = Nothing

            Try
                If oTimer IsNot Nothing Then
                    oTimer.Dispose()
                    oTimer = Nothing
                End If

            Catch ex As System.Exception

            End Try

            ReleaseLicense()
            HyDrawCAD_LibraryExplorer.VESTCommands.PalleteHide()
        Catch ex As System.Exception

        End Try
    End Sub
#End Region

#Region "Ribbon Menu Creation"

    ''' <summary>
    ''' A workspace switch (WSCURRENT) rebuilds the ribbon, so the runtime panels, dialog launchers
    ''' and tab order are applied again to the new workspace's tabs.
    ''' </summary>
    Private Sub TrapWSCurrentChange(ByVal sender As System.Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.SystemVariableChangedEventArgs)
        If e.Name.Equals("WSCURRENT") Then
            CreateRibbon()
        End If
    End Sub

    ''' <summary>
    ''' When the CUI editor closes, CreateRibbon is deferred to the next Idle event rather than run
    ''' inside the EndCustomizationMode handler.
    ''' </summary>
    Private Sub Trapcustomization(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            AddHandler Application.Idle, AddressOf AppIsIdle
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Removes itself first, so the rebuild happens once per customization session even when
    ''' CreateRibbon throws.
    ''' </summary>
    Private Sub AppIsIdle(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            RemoveHandler Application.Idle, AddressOf AppIsIdle
            CreateRibbon()
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Compares tab Ids case-insensitively across all ribbon tabs. If enumeration throws, the
    ''' Function falls through and returns False, the Boolean default.
    ''' </summary>
    Private Function TabExist(ByVal ID As String) As Boolean
        Try
            For Each rTabs As RibbonTab In ribCntrl.Tabs
                If rTabs.Id.ToLowerInvariant() = ID.ToLowerInvariant() Then
                    Return True
                End If
            Next
            Return False
        Catch ex As System.Exception

        End Try
    End Function

    ''' <summary>
    ''' Also callable as the CreateRibbon command. Runs the ribbon steps in a fixed order: runtime
    ''' panels and launchers, QAT images, tab reordering, then the one-time settings migration. Each
    ''' step has its own Try, so the outer catch only sees what escapes one of them.
    ''' </summary>
    <CommandMethod("CreateRibbon")> _
    Public Sub CreateRibbon()
        Try
            log("CreateRibbon 1")
            log("CreateRibbon 2")
            ChangeRibbonAtRuntime()
            log("CreateRibbon 3")
            ChangeImageOnQAT()
            log("CreateRibbon 4")
            RearrangeRibbonTabs()
            log("CreateRibbon 5")
            MigrateSettingsForFirstTime()
            log("CreateRibbon 6")
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' One-time settings migration after installation, driven by flags under the product's HKLM
    ''' registry key. Settings are migrated only when a new installation has not been migrated yet
    ''' and an earlier CAD version is found. Afterwards the new-installation flag is cleared and the
    ''' help file path is set, so later starts skip this whole block.
    ''' </summary>
    Private Sub MigrateSettingsForFirstTime()
        Try
            Dim regValue As String = "HKEY_LOCAL_MACHINE\Software\VEST\HyDraw\R2022\HyDraw-5101:409"
            Dim IsNewInstallation As String = CType(My.Computer.Registry.GetValue(regValue + "\HyDrawVariable", "IsNewInstallation", Nothing), String)
            ' A missing registry value comes back as Nothing, which VB's = treats as equal to
            ' String.Empty. Both an empty and an absent value therefore fall back to the second
            ' key.
            If IsNewInstallation = String.Empty Then
                regValue = "HKEY_LOCAL_MACHINE\Software\VEST\HyDraw\R2022\HyDraw-5101:410"
                IsNewInstallation = CType(My.Computer.Registry.GetValue(regValue + "\HyDrawVariable", "IsNewInstallation", Nothing), String)
            End If


            ' Only the text True, in any case, continues. If neither key has the value,
            ' IsNewInstallation is Nothing, this call throws, and the outer catch only logs.
            If IsNewInstallation.ToUpperInvariant = "True".ToUpperInvariant Then
                Dim IsMigrate As String
                IsMigrate = CType(My.Computer.Registry.GetValue(regValue + "\HyDrawVariable", "IsMigrated", Nothing), String)
                log("IsMigrated " + IsMigrate)
                ' Migration runs only when IsMigrated is explicitly False. A missing IsMigrated
                ' value throws here into the outer catch, which also skips the flag reset and help
                ' path below.
                If IsMigrate.ToUpperInvariant = "False".ToUpperInvariant Then
                    Dim migrater As New HyDrawCAD_MigrateSettings.ClsMigration
                    If migrater.IsPreviousCADVersionAvailable() = True Then
                        log("IsPreviousCADVersionAvailable")
                        migrater.MigrateSettings(True)
                        log("Migrate successfull")
                    End If
                End If
                log("Migrate over")
                Try
                    ' Writing False is what makes this a one-time step. The write targets HKLM; a
                    ' failure is shown in a message box and does not stop the help-path update.
                    My.Computer.Registry.SetValue(regValue + "\HyDrawVariable", "IsNewInstallation", "False")
                Catch ex As System.Exception
                    MsgBox(ex.Message, MsgBoxStyle.OkOnly, "migrate")
                End Try


                Try
                    ' The help file is taken from a Help folder found by replacing the HyDraw Bin
                    ' segment of the install path, with HyDraw.chm appended. If the path has no
                    ' such segment, the file is looked for inside the binary folder itself.
                    Dim HelpPath As String = My.Application.Info.DirectoryPath.Replace("HyDraw Bin", "Help")
                    HelpPath += "\HyDraw.chm"
                    Application.Preferences.Files.HelpFilePath = HelpPath
                Catch
                End Try

            End If
        Catch ex As System.Exception
            log("Migrate exception " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' One-shot read of CUtility.IsNewlyInstalled. It returns the stored value and, when that was
    ''' True, sets the property to False, so the first caller to see True also clears it. Any
    ''' exception returns False.
    ''' </summary>
    Private Function ReadIsNewlyInstalledFromRegistry() As Boolean
        Dim IsNewlyInstalled As Boolean = False
        Try
            IsNewlyInstalled = oUtility.IsNewlyInstalled
            If IsNewlyInstalled Then
                oUtility.IsNewlyInstalled = False
            End If
        Catch ex As System.Exception

        End Try
        Return IsNewlyInstalled

    End Function

    ''' <summary>
    ''' Also the AccessRibbon command. Walks every tab and matches it by case-insensitive name. On
    ''' HyDrawHome it adds dialog launchers and refreshes the connection icons, on HyDrawSystem it
    ''' adds launchers, and on HyDrawSYmbolEditor it adds the symbol-editor panels. Each panel
    ''' builder first checks for its panel Id, so repeated calls after workspace or customization
    ''' changes do not duplicate panels.
    ''' </summary>
    <CommandMethod("AccessRibbon")> _
    Public Sub ChangeRibbonAtRuntime()
        Dim currRibTab As RibbonTab = Nothing
        Try
            Dim thisRibTab As RibbonTab
            Dim thisRibPanel As RibbonPanel

            ' Starts as the user's tab and is replaced with HyDrawHome when that tab is found, so
            ' HyDrawHome ends up selected after the loop whenever it exists.
            currRibTab = ribCntrl.ActiveTab
            For indx = 0 To ribCntrl.Tabs.Count - 1
                thisRibTab = ribCntrl.Tabs(indx)
                If thisRibTab.Name IsNot Nothing Then
                    If thisRibTab.Name.ToUpperInvariant = "HyDrawHome".ToUpperInvariant Then
                        If thisRibTab.IsActive = False Then
                            thisRibTab.IsActive = True
                        End If
                        currRibTab = thisRibTab

                        ' The launcher helpers address panels by position, so they depend on the
                        ' tab's panel order as defined in the CUIX.
                        AddCircuitTabDialogLaunchers(thisRibTab)
                        log("ChangeRibbonAtRuntime PanelCount " & thisRibTab.Panels.Count)
                        ' Panel 0 has to be the connection panel whose row RefreshConnectionIcons
                        ' rebuilds.
                        thisRibPanel = thisRibTab.Panels(0)
                        RefreshConnectionIcons(thisRibPanel)
                    ElseIf thisRibTab.Name.ToUpperInvariant = "HyDrawSystem".ToUpperInvariant Then
                        If thisRibTab.IsActive = False Then
                            thisRibTab.IsActive = True
                        End If
                        AddSystemTabDialogLaunchers(thisRibTab)
                    ElseIf thisRibTab.Name.ToUpperInvariant = "HyDrawSYmbolEditor".ToUpperInvariant Then
                        ' These calls run in the order the panels are appended to the tab: Type,
                        ' Building Blocks, Draw, Annotation, Properties, Modify.
                        AddComboBoxInRibbonMenu(thisRibTab)
                        AddISOGroup(thisRibTab)
                        addDrawPanel(thisRibTab)
                        AddAnnotationGroup(thisRibTab)
                        AddPropertiesGroup(thisRibTab)
                        AddModifySymbolGroup(thisRibTab)
                    End If
                End If
            Next

            ribCntrl.ActiveTab = currRibTab
        Catch ex As System.Exception
            log("ChangeRibAtRun " + ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Appends a Building Blocks panel with one large button that runs ISOBuildingBlocks. It does
    ''' nothing when a panel with source Id ID_BuildingBlocks already exists. Title, tooltip and
    ''' button text come from the resource manager, so they follow the UI culture.
    ''' </summary>
    Private Sub AddISOGroup(ByVal ribTab As RibbonTab)
        Try
            If CheckPanelExists(ribTab, "ID_BuildingBlocks") Then Return

            Dim ribPanelSrc As New RibbonPanelSource
            Dim ribPanel As RibbonPanel
            ribPanelSrc.Title = oResManager.GetString("BuildingBlocks") 'Make localized string
            ribPanelSrc.Id = "ID_BuildingBlocks" 'Make Localized String
            ribPanel = New RibbonPanel
            ribPanel.Source = ribPanelSrc
            If ribTab.Panels.Contains(ribPanel) Then
                Return
            End If
            ribTab.Panels.Add(ribPanel)

            Dim sep As New RibbonSeparator
            sep.SeparatorStyle = RibbonSeparatorStyle.Line
            ribPanelSrc.Items.Add(sep)

            Dim RibBtnToolTip As RibbonToolTip = GetRibbonToolTip()
            RibBtnToolTip = GetRibbonToolTip()
            RibBtnToolTip.Title = oResManager.GetString("ISOBuildingBlocks")
            RibBtnToolTip.Content = oResManager.GetString("InsertElementsFromIsoBuildingBlocks")
            'ribPanelBtn 
            Dim ribPanelBtn As New RibbonButton()
            ribPanelBtn = New RibbonButton()
            ribPanelBtn.Text = oResManager.GetString("IsoElements")   'Need Localized string
            ribPanelBtn.KeyTip = "ISO"
            ribPanelBtn.Id = "ISOBuildingBlocks"
            ribPanelBtn.CommandParameter = "ISOBuildingBlocks"
            ribPanelBtn.LargeImage = LoadImage("ISOBuildingBlocks")
            ribPanelBtn.Size = RibbonItemSize.Large
            ribPanelBtn.ShowText = True
            ribPanelBtn.ShowImage = True
            ribPanelBtn.CommandHandler = New AdskCommandHandler()

            ribPanelBtn.Orientation = Orientation.Vertical
            ribPanelBtn.ToolTip = RibBtnToolTip
            ribPanelBtn.ResizeStyle = RibbonItemResizeStyles.NoResize
            ribPanelSrc.Items.Add(ribPanelBtn)

            ribPanelSrc.Items.Add(sep)
        Catch ex As System.Exception

        End Try
    End Sub


    ''' <summary>
    ''' Appends the Annotation panel (Id ID_Annotation) with a single large Text button bound to
    ''' HyDrawText, once per tab.
    ''' </summary>
    Private Sub AddAnnotationGroup(ByVal ribTab As RibbonTab)
        Try
            If CheckPanelExists(ribTab, "ID_Annotation") Then Return

            Dim ribPanelSrc As New RibbonPanelSource
            Dim ribPanel As RibbonPanel
            ribPanelSrc.Title = oResManager.GetString("Annotation") 'Make localized string
            ribPanelSrc.Id = "ID_Annotation" 'Make Localized String
            ribPanel = New RibbonPanel
            ribPanel.Source = ribPanelSrc
            If ribTab.Panels.Contains(ribPanel) Then
                Return
            End If
            ribTab.Panels.Add(ribPanel)

            Dim sep As New RibbonSeparator
            sep.SeparatorStyle = RibbonSeparatorStyle.Line
            ribPanelSrc.Items.Add(sep)

            Dim RibBtnToolTip As RibbonToolTip = GetRibbonToolTip()

            RibBtnToolTip = GetRibbonToolTip()
            RibBtnToolTip.Title = oResManager.GetString("Text")
            RibBtnToolTip.Content = oResManager.GetString("CreatesDescriptionTexts")
            'ribPanelBtn 
            Dim ribPanelBtn As New RibbonButton()

            ribPanelBtn = New RibbonButton()
            ribPanelBtn.Text = oResManager.GetString("Text")   'Need Localized string
            ribPanelBtn.KeyTip = "Text"
            ribPanelBtn.Id = "HyDrawText"
            ribPanelBtn.CommandParameter = "HyDrawText "
            ribPanelBtn.LargeImage = LoadImage("singletext_32")
            ribPanelBtn.Size = RibbonItemSize.Large
            ribPanelBtn.ShowText = True
            ribPanelBtn.ShowImage = True
            ribPanelBtn.CommandHandler = New AdskCommandHandler()

            ribPanelBtn.Orientation = Orientation.Vertical
            ribPanelBtn.ToolTip = RibBtnToolTip
            ribPanelBtn.ResizeStyle = RibbonItemResizeStyles.NoResize
            ribPanelSrc.Items.Add(ribPanelBtn)

        Catch ex As System.Exception

        End Try
    End Sub
#Region "Add new Line to Ribbon"
    ''' <summary>
    ''' Appends the Properties panel (Id ID_Properties) holding one large Match Properties button
    ''' that runs MatchProp. It is skipped when the panel already exists.
    ''' </summary>
    Private Sub AddPropertiesGroup(ByVal ribTab As RibbonTab)
        Try
            If CheckPanelExists(ribTab, "ID_Properties") Then Return

            Dim ribPanelSrc As New RibbonPanelSource
            Dim ribPanel As RibbonPanel
            ribPanelSrc.Title = oResManager.GetString("Properties") 'Make localized string
            ribPanelSrc.Id = "ID_Properties" 'Make Localized String
            ribPanel = New RibbonPanel
            ribPanel.Source = ribPanelSrc
            If ribTab.Panels.Contains(ribPanel) Then
                Return
            End If
            ribTab.Panels.Add(ribPanel)

            Dim sep As New RibbonSeparator
            sep.SeparatorStyle = RibbonSeparatorStyle.Line
            ribPanelSrc.Items.Add(sep)

            Dim RibBtnToolTip As RibbonToolTip = GetRibbonToolTip()

            RibBtnToolTip = GetRibbonToolTip()
            RibBtnToolTip.Title = oResManager.GetString("MatchProperty")

            RibBtnToolTip.Content = oResManager.GetString("AppliesThePropertiesOfASelectedObjectToOtherObjects")

            'ribPanelBtn 
            Dim ribPanelBtn As New RibbonButton()
            ribPanelBtn.Text = oResManager.GetString("MatchProperties")   'Need Localized string
            ribPanelBtn.KeyTip = "HMP"
            ribPanelBtn.Id = "HyDrawMatchProp"
            ribPanelBtn.CommandParameter = "MatchProp "
            ribPanelBtn.LargeImage = LoadImage("_1_match_32")

            ribPanelBtn.Size = RibbonItemSize.Large
            ribPanelBtn.ShowText = True
            ribPanelBtn.ShowImage = True
            ribPanelBtn.CommandHandler = New AdskCommandHandler()

            ribPanelBtn.Orientation = Orientation.Vertical
            ribPanelBtn.ToolTip = RibBtnToolTip
            ribPanelBtn.ResizeStyle = RibbonItemResizeStyles.NoResize
            ribPanelSrc.Items.Add(ribPanelBtn)


        Catch ex As System.Exception

        End Try
    End Sub
#End Region


#Region "AddVariableAttributes"
    ''' <summary>
    ''' Appends the Modify panel (Id ID_Modify) with five large buttons for library symbol editing:
    ''' display format, solenoid ID, insert port, edit port and insertion point. Separators divide
    ''' the buttons. Each button gets a fresh tooltip from GetRibbonToolTip, because a shared
    ''' tooltip object would show the last title and content on every button.
    ''' </summary>
    Private Sub AddModifySymbolGroup(ByVal ribTab As RibbonTab)
        Try
            If CheckPanelExists(ribTab, "ID_Modify") Then Return

            Dim ribPanelSrc As New RibbonPanelSource
            Dim ribPanel As RibbonPanel
            ribPanelSrc.Title = oResManager.GetString("Modify") 'Make localized string
            ribPanelSrc.Id = "ID_Modify" 'Make Localized String
            ribPanel = New RibbonPanel
            ribPanel.Source = ribPanelSrc
            If ribTab.Panels.Contains(ribPanel) Then
                Return
            End If
            ribTab.Panels.Add(ribPanel)

            Dim sep As New RibbonSeparator
            sep.SeparatorStyle = RibbonSeparatorStyle.Line
            ribPanelSrc.Items.Add(sep)

            Dim RibBtnToolTip As RibbonToolTip = GetRibbonToolTip()
            RibBtnToolTip = GetRibbonToolTip()
            RibBtnToolTip.Title = oResManager.GetString("AddDisplayFormat")
            RibBtnToolTip.Content = oResManager.GetString("AddDisplayFormatTextToDefineTheDefaultLocationAndOrientation")
            'ribPanelBtn 
            Dim ribPanelBtn As New RibbonButton()
            ribPanelBtn = New RibbonButton()
            ribPanelBtn.Text = oResManager.GetString("AddDisplayFormatRibbon")   'Need Localized string
            ribPanelBtn.KeyTip = "ADF"
            ribPanelBtn.Id = "LibraryAddDisplayFormat"
            ribPanelBtn.CommandParameter = "LibraryAddDisplayFormat"
            ribPanelBtn.LargeImage = LoadImage("AddDisplayFormatLibrary")
            ribPanelBtn.Size = RibbonItemSize.Large
            ribPanelBtn.ShowText = True
            ribPanelBtn.ShowImage = True
            ribPanelBtn.CommandHandler = New AdskCommandHandler()

            ribPanelBtn.Orientation = Orientation.Vertical
            ribPanelBtn.ToolTip = RibBtnToolTip
            ribPanelBtn.ResizeStyle = RibbonItemResizeStyles.NoResize
            ribPanelSrc.Items.Add(ribPanelBtn)

            ribPanelSrc.Items.Add(sep)

            RibBtnToolTip = GetRibbonToolTip()
            RibBtnToolTip.Title = oResManager.GetString("AddSolenoidInformation")
            RibBtnToolTip.Content = oResManager.GetString("AddSolenoidIdAndFunctionTexts")
            'ribPanelBtn 
            ribPanelBtn = New RibbonButton()
            ribPanelBtn = New RibbonButton()
            ribPanelBtn.Text = oResManager.GetString("AddSolenoidInfoRibbon")   'Need Localized string
            ribPanelBtn.KeyTip = "ASI"
            ribPanelBtn.Id = "SolInfo"
            ribPanelBtn.CommandParameter = "LibraryAddSolenoidID"
            ribPanelBtn.LargeImage = LoadImage("AddSolenoidIDLibrary")
            ribPanelBtn.Size = RibbonItemSize.Large
            ribPanelBtn.ShowText = True
            ribPanelBtn.ShowImage = True
            ribPanelBtn.CommandHandler = New AdskCommandHandler()
            ribPanelBtn.Orientation = Orientation.Vertical
            ribPanelBtn.ToolTip = RibBtnToolTip
            ribPanelBtn.ResizeStyle = RibbonItemResizeStyles.NoResize
            ribPanelSrc.Items.Add(ribPanelBtn)

            ribPanelSrc.Items.Add(sep)

            RibBtnToolTip = GetRibbonToolTip()
            RibBtnToolTip.Title = oResManager.GetString("SymbolPortTitle")
            RibBtnToolTip.Content = oResManager.GetString("SymbolPortContent")
            'ribPanelBtn 
            ribPanelBtn = New RibbonButton()
            ribPanelBtn = New RibbonButton()
            ribPanelBtn.Text = oResManager.GetString("InsertSymbolPortRibbon")   'Need Localized string
            ribPanelBtn.KeyTip = "ISP"
            ribPanelBtn.Id = "AddPort"
            ribPanelBtn.CommandParameter = "LibraryAddInsertPort"
            ribPanelBtn.LargeImage = LoadImage("Add_Symbol_Port_Library")
            ribPanelBtn.Size = RibbonItemSize.Large
            ribPanelBtn.ShowText = True
            ribPanelBtn.ShowImage = True
            ribPanelBtn.CommandHandler = New AdskCommandHandler()
            ribPanelBtn.Orientation = Orientation.Vertical
            ribPanelBtn.ToolTip = RibBtnToolTip
            ribPanelBtn.ResizeStyle = RibbonItemResizeStyles.NoResize
            ribPanelSrc.Items.Add(ribPanelBtn)

            ribPanelSrc.Items.Add(sep)

            RibBtnToolTip = GetRibbonToolTip()
            RibBtnToolTip.Title = oResManager.GetString("EditSymbolPort")
            RibBtnToolTip.Content = oResManager.GetString("RenameSymbolPort")
            'ribPanelBtn 
            ribPanelBtn = New RibbonButton()
            ribPanelBtn = New RibbonButton()
            ribPanelBtn.Text = oResManager.GetString("EditSymbolPortRibbon")   'Need Localized string
            ribPanelBtn.KeyTip = "ESP"
            ribPanelBtn.Id = "EditPort"
            ribPanelBtn.CommandParameter = "LibraryEditSymbolPort"
            ribPanelBtn.LargeImage = LoadImage("Edit_Symbol_Port")
            ribPanelBtn.Size = RibbonItemSize.Large
            ribPanelBtn.ShowText = True
            ribPanelBtn.ShowImage = True
            ribPanelBtn.CommandHandler = New AdskCommandHandler()
            ribPanelBtn.Orientation = Orientation.Vertical
            ribPanelBtn.ToolTip = RibBtnToolTip
            ribPanelBtn.ResizeStyle = RibbonItemResizeStyles.NoResize
            ribPanelSrc.Items.Add(ribPanelBtn)

            ribPanelSrc.Items.Add(sep)

            RibBtnToolTip = GetRibbonToolTip()
            RibBtnToolTip.Title = oResManager.GetString("InsertionPoint")
            RibBtnToolTip.Content = oResManager.GetString("ChangeTheInsertionPoint")
            'ribPanelBtn 
            ribPanelBtn = New RibbonButton()
            ribPanelBtn = New RibbonButton()
            ribPanelBtn.Text = oResManager.GetString("InsertionPointRibbon")   'Need Localized string
            ribPanelBtn.KeyTip = "IP"
            ribPanelBtn.Id = "InsertionPoint"
            ribPanelBtn.CommandParameter = "InsPoint"
            ribPanelBtn.LargeImage = LoadImage("InsPoint")
            ribPanelBtn.Size = RibbonItemSize.Large
            ribPanelBtn.ShowText = True
            ribPanelBtn.ShowImage = True
            ribPanelBtn.CommandHandler = New AdskCommandHandler()
            ribPanelBtn.Orientation = Orientation.Vertical
            ribPanelBtn.ToolTip = RibBtnToolTip
            ribPanelBtn.ResizeStyle = RibbonItemResizeStyles.NoResize
            ribPanelSrc.Items.Add(ribPanelBtn)

            ribPanelSrc.Items.Add(sep)

        Catch ex As System.Exception

        End Try
    End Sub

#End Region
#Region "Add new Line to Ribbon "

    ''' <summary>
    ''' Appends the Draw panel (Id ID_Draw) with four large line buttons: fluid, dashed fluid,
    ''' universal and envelope. All four sit in one RibbonRowPanel named by the localized
    ''' RibbonConnection group. Unlike the other symbol-editor buttons, these run through
    ''' AdskCommandHandlerArx.
    ''' </summary>
    Private Sub addDrawPanel(ByVal ribTab As RibbonTab)

        Try

            If CheckPanelExists(ribTab, "ID_Draw") Then Return

            Dim ribPanelSrc As New RibbonPanelSource
            Dim ribPanel As RibbonPanel
            ribPanelSrc.Title = oResManager.GetString("Draw") 'Make localized string
            ribPanelSrc.Name = "Draw"
            ribPanelSrc.Id = "ID_Draw" 'Make Localized String
            ribPanel = New RibbonPanel
            ribPanel.Source = ribPanelSrc
            If ribTab.Panels.Contains(ribPanel) Then
                Return
            End If
            ribTab.Panels.Add(ribPanel)

            Dim sep As New RibbonSeparator
            sep.SeparatorStyle = RibbonSeparatorStyle.Line
            ribPanelSrc.Items.Add(sep)

            Dim RibBtnToolTip As RibbonToolTip = GetRibbonToolTip()

            Dim rRowPanel As New RibbonRowPanel
            Dim rBreakPanel As New RibbonRowBreak
            rRowPanel.Items.Add(rBreakPanel)
            rRowPanel.GroupName = oResManager.GetString("RibbonConnection")

            RibBtnToolTip = GetRibbonToolTip()
            ' The tooltip titles of the four line buttons are fixed English text, while their
            ' content strings come from the resource manager.
            RibBtnToolTip.Title = "Fluid Line"
            RibBtnToolTip.Content = oResManager.GetString("CreatesFluidLineSegments")
            'ribPanelBtn
            Dim rbnFluidbtn As New RibbonButton()
            rbnFluidbtn.Id = "FluidLine"
            rbnFluidbtn.KeyTip = "PL"
            rbnFluidbtn.Text = oResManager.GetString("FluidLine")
            rbnFluidbtn.CommandParameter = "FluidLine "
            rbnFluidbtn.Size = RibbonItemSize.Standard
            rbnFluidbtn.ResizeStyle = RibbonItemResizeStyles.HideText
            rbnFluidbtn.Image = LoadImage("Fluid")
            rbnFluidbtn.LargeImage = LoadImage("Fluid")
            ' Size is assigned twice; the later Large value is the one in effect, as on the other
            ' three line buttons.
            rbnFluidbtn.Size = RibbonItemSize.Large
            rbnFluidbtn.ShowText = True
            rbnFluidbtn.ShowImage = True
            rbnFluidbtn.Orientation = Orientation.Vertical
            rbnFluidbtn.ToolTip = RibBtnToolTip
            rbnFluidbtn.CommandHandler = New AdskCommandHandlerArx()
            rRowPanel.Items.Add(rbnFluidbtn)


            RibBtnToolTip = GetRibbonToolTip()
            RibBtnToolTip.Title = "Dashed Fluid Line"
            RibBtnToolTip.Content = oResManager.GetString("CreatesDashedFluidLineSegments")

            'ribPanelBtn 
            rbnFluidbtn = New RibbonButton()
            rbnFluidbtn.Id = "DashedFluidLine"
            rbnFluidbtn.Text = oResManager.GetString("DashedFluidLine")
            rbnFluidbtn.KeyTip = "TL"
            rbnFluidbtn.CommandParameter = "DashedFluidLine "
            rbnFluidbtn.Size = RibbonItemSize.Standard
            rbnFluidbtn.ResizeStyle = RibbonItemResizeStyles.HideText
            rbnFluidbtn.Image = LoadImage("DashedFluid")
            rbnFluidbtn.LargeImage = LoadImage("DashedFluid")
            rbnFluidbtn.Size = RibbonItemSize.Large
            rbnFluidbtn.ShowText = True
            rbnFluidbtn.ShowImage = True
            rbnFluidbtn.Orientation = Orientation.Vertical
            rbnFluidbtn.ToolTip = RibBtnToolTip
            rbnFluidbtn.CommandHandler = New AdskCommandHandlerArx()
            rRowPanel.Items.Add(rbnFluidbtn)

            RibBtnToolTip = GetRibbonToolTip()
            RibBtnToolTip.Title = "Universal Line"
            RibBtnToolTip.Content = oResManager.GetString("CreatesUniversalLineSegments")

            rbnFluidbtn = New RibbonButton()

            rbnFluidbtn.Id = "UniversalLine"
            rbnFluidbtn.KeyTip = "SL"
            rbnFluidbtn.Text = oResManager.GetString("UniversalLine")
            rbnFluidbtn.CommandParameter = "UniversalLine "
            rbnFluidbtn.Image = LoadImage("Universal")
            rbnFluidbtn.LargeImage = LoadImage("Universal")
            rbnFluidbtn.Size = RibbonItemSize.Standard
            rbnFluidbtn.Size = RibbonItemSize.Large
            rbnFluidbtn.ShowText = True
            rbnFluidbtn.ShowImage = True
            rbnFluidbtn.Orientation = Orientation.Vertical
            rbnFluidbtn.ToolTip = RibBtnToolTip
            rbnFluidbtn.CommandHandler = New AdskCommandHandlerArx()
            rRowPanel.Items.Add(rbnFluidbtn)

            RibBtnToolTip = GetRibbonToolTip()
            RibBtnToolTip.Title = "Envelope Line"
            RibBtnToolTip.Content = oResManager.GetString("CreatesAssemblyEnvelopes")

            rbnFluidbtn = New RibbonButton()
            rbnFluidbtn.Id = "EnvelopeLine"
            rbnFluidbtn.Text = oResManager.GetString("EnvelopeLineInRibbon")
            rbnFluidbtn.KeyTip = "EOL"
            rbnFluidbtn.CommandParameter = "EnvelopeLine "
            rbnFluidbtn.Size = RibbonItemSize.Standard
            rbnFluidbtn.ResizeStyle = RibbonItemResizeStyles.HideText
            rbnFluidbtn.Image = LoadImage("EnvelopeRibbon")
            rbnFluidbtn.LargeImage = LoadImage("EnvelopeRibbon")
            rbnFluidbtn.Size = RibbonItemSize.Large
            rbnFluidbtn.ShowText = True
            rbnFluidbtn.ShowImage = True
            rbnFluidbtn.Orientation = Orientation.Vertical
            rbnFluidbtn.ToolTip = RibBtnToolTip
            rbnFluidbtn.CommandHandler = New AdskCommandHandlerArx()
            rRowPanel.Items.Add(rbnFluidbtn)

            ribPanelSrc.Items.Add(rRowPanel)
            ribPanelSrc.Items.Add(sep)

        Catch ex As System.Exception

        End Try

    End Sub


#End Region
    ''' <summary>
    ''' Application combo of the Type panel, declared WithEvents so a change of its current item
    ''' runs ribbonCombo2_CurrentChanged. One instance lives for the object's lifetime and gets its
    ''' items in AddApplicationComboBox, so building the Type panel only once keeps it at three
    ''' items.
    ''' </summary>
    Private WithEvents ribbonCombo2 As RibbonCombo = New RibbonCombo()
    ''' <summary>
    ''' Component-type combo. Its Tag records which application its item list was built for, which
    ''' lets the change handler skip reloading the same list.
    ''' </summary>
    Private CompTypeRibbon As New RibbonCombo()
    ''' <summary>
    ''' Repopulates the component types only when the newly selected application differs from the
    ''' one in CompTypeRibbon.Tag. Example: with Tag Hydraulic, selecting Pneumatic calls
    ''' PopulateComponentType with Pneumatic, while reselecting Hydraulic does nothing. NewValue is
    ''' read late-bound through .text.
    ''' </summary>
    Private Sub ribbonCombo2_CurrentChanged(ByVal sender As Object, ByVal e As RibbonPropertyChangedEventArgs) Handles ribbonCombo2.CurrentChanged
        Try
            If e.NewValue.text <> CompTypeRibbon.Tag Then
                PopulateComponentType(e.NewValue.text)
            End If
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fills the component-type combo for one application. The application name is mapped to its ID
    ''' through HyDrawGenData, then the edit mode stored in the drawing decides the query: COMPONENT
    ''' mode passes False to GetComponentTypesWithSymbol and any other mode passes True. When
    ''' ReadEditModeFromXData returns EditMode.None, nothing changes and Tag keeps its old value, so
    ''' the next selection change tries again.
    ''' </summary>
    Private Sub PopulateComponentType(ByVal ApplicationType As String)
        Try
            Dim CompDat As New ComponentData
            Dim GenData As New HyDrawGenData
            Dim intApplicationID As Integer = GenData.GetApplicationID(ApplicationType)
            GenData.Dispose()
            GenData = Nothing
            Dim datatable As DataTable
            Dim currmode As String = ""
            If ReadEditModeFromXData(currmode) <> EditMode.None Then
                If (currmode.ToUpperInvariant.Equals("COMPONENT")) Then
                    datatable = CompDat.GetComponentTypesWithSymbol(intApplicationID, False)
                Else
                    datatable = CompDat.GetComponentTypesWithSymbol(intApplicationID, True)
                End If

                CompDat.Dispose()
                CompDat = Nothing
                ' The old items are cleared only after the new table is read, so a failing query
                ' leaves the previous list in place.
                CompTypeRibbon.Items.Clear()

                Dim RibBtnToolTip As RibbonToolTip = GetRibbonToolTip()
                RibBtnToolTip.Title = oResManager.GetString("ComponentType")
                RibBtnToolTip.Content = oResManager.GetString("ComponentType")
                CompTypeRibbon.ToolTip = RibBtnToolTip

                Dim ToolTip As RibbonToolTip = GetRibbonToolTip()
                Dim ComboBtn As RibbonButton = New RibbonButton()
                ComboBtn.Name = oResManager.GetString("None")
                ComboBtn.Text = oResManager.GetString("None")
                ComboBtn.ToolTip = ToolTip
                ' The localized None entry always comes first, followed by one entry per row of
                ' the table; an empty table leaves None as the only choice.
                CompTypeRibbon.Items.Add(ComboBtn)

                For rowndx = 0 To datatable.Rows.Count - 1
                    ComboBtn = New RibbonButton()
                    ' Column index 1 of each row supplies both the item Name and the displayed
                    ' Text.
                    ComboBtn.Name = CStr(datatable.Rows(rowndx).Item(1))
                    ComboBtn.Text = CStr(datatable.Rows(rowndx).Item(1))
                    ComboBtn.ToolTip = ToolTip
                    CompTypeRibbon.Items.Add(ComboBtn)
                Next

                ' Recording the application here is what lets ribbonCombo2_CurrentChanged skip
                ' redundant reloads. Selecting item 0 resets the choice to None.
                CompTypeRibbon.Tag = ApplicationType
                CompTypeRibbon.Current = CompTypeRibbon.Items(0)

            End If
        Catch ex As System.Exception

        End Try
    End Sub
    ''' <summary>
    ''' Guard used by the panel builders: returns True when any panel's Source.Id equals the given
    ''' Id exactly, case-sensitively. An exception during enumeration leads to False, and the caller
    ''' then adds the panel.
    ''' </summary>
    Private Function CheckPanelExists(ByVal ribTab As RibbonTab, ByVal PanleSrcID As String) As Boolean
        Try
            For Each panel As RibbonPanel In ribTab.Panels
                If panel.Source.Id = PanleSrcID Then
                    Return True
                End If
            Next
        Catch ex As System.Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Adds the Type panel (Id ID_Type) holding the application combo and the component-type combo
    ''' in one row panel, then selects the first application. Unlike the other builders, the new
    ''' panel is added before its items are filled.
    ''' </summary>
    Private Sub AddComboBoxInRibbonMenu(ByVal ribTab As RibbonTab)

        Try
            If CheckPanelExists(ribTab, "ID_Type") Then Return

            Dim ribPanelSrc As New RibbonPanelSource

            ribPanelSrc.Name = "Type"
            ribPanelSrc.Title = oResManager.GetString("Type")
            ribPanelSrc.Id = "ID_Type"

            Dim ribpanel As New RibbonPanel
            ribpanel.Source = ribPanelSrc
            ribTab.Panels.Add(ribpanel)

            Dim RowPanel1 As New RibbonRowPanel
            'Application Type 
            AddApplicationComboBox(RowPanel1)
            'Component Type
            AddComponentTypeComboBox(RowPanel1)

            ribPanelSrc.Items.Add(RowPanel1)

            ' Items(0) is Hydraulic, added first by AddApplicationComboBox. Making it current
            ' raises CurrentChanged, which loads the component types for Hydraulic if the
            ' drawing's edit mode allows it.
            ribbonCombo2.Current = ribbonCombo2.Items(0)
        Catch ex As System.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Configures the shared application combo with three fixed items: Hydraulic, Pneumatic and
    ''' Electrical. The item text is what PopulateComponentType later passes to GetApplicationID.
    ''' After the combo it appends a line separator and four row breaks to the row panel.
    ''' </summary>
    Public Sub AddApplicationComboBox(ByRef vertPanel As RibbonRowPanel)
        Try
            Dim ApplicationLabel As New RibbonLabel
            ApplicationLabel.Name = "Application label"
            ApplicationLabel.Id = "ID_Applicationlabel"
            ApplicationLabel.Text = "  Application"
            ApplicationLabel.IsVisible = False

            Dim ComponentLabel As New RibbonLabel
            ComponentLabel.Name = "Component Type label"
            ComponentLabel.Id = "ID_Componentlabel"
            ComponentLabel.Text = "  Component Type"
            ComponentLabel.IsVisible = False


            ribbonCombo2.Name = "Application"
            ribbonCombo2.Id = "ID_Application"
            ribbonCombo2.IsEnabled = True
            ribbonCombo2.ShowText = True
            ribbonCombo2.MinWidth = 250
            Dim RibBtnToolTip As RibbonToolTip = GetRibbonToolTip()
            RibBtnToolTip.Title = oResManager.GetString("Application")
            RibBtnToolTip.Content = "Application"
            ribbonCombo2.ToolTip = RibBtnToolTip

            Dim ToolTip As RibbonToolTip = GetRibbonToolTip()

            Dim ComboBtn As RibbonButton = New RibbonButton()
            ComboBtn.Name = "Hydraulic"
            ComboBtn.Text = "Hydraulic"
            ComboBtn.ToolTip = ToolTip
            ribbonCombo2.Items.Add(ComboBtn)
            ComboBtn = New RibbonButton()
            ComboBtn.Name = "Pneumatic"
            ComboBtn.Text = "Pneumatic"
            ComboBtn.ToolTip = ToolTip
            ribbonCombo2.Items.Add(ComboBtn)
            ComboBtn = New RibbonButton()
            ComboBtn.Name = "Electrical"
            ComboBtn.Text = "Electrical"
            ComboBtn.ToolTip = ToolTip
            ribbonCombo2.Items.Add(ComboBtn)

            vertPanel.Items.Add(ribbonCombo2)

            Dim sep1 As New RibbonSeparator
            sep1.SeparatorStyle = RibbonSeparatorStyle.Line
            vertPanel.Items.Add(sep1)

            vertPanel.Items.Add(New RibbonRowBreak())
            vertPanel.Items.Add(New RibbonRowBreak())
            vertPanel.Items.Add(New RibbonRowBreak())
            vertPanel.Items.Add(New RibbonRowBreak())
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Prepares the component-type combo with no items, since PopulateComponentType fills it later.
    ''' It is placed after four row breaks in the same row panel as the application combo.
    ''' </summary>
    Private Sub AddComponentTypeComboBox(ByRef vertPanel As RibbonRowPanel)
        Try
            CompTypeRibbon.Name = "Component Type"
            CompTypeRibbon.Id = "ID_ComponentType"

            CompTypeRibbon.Text = ""
            Dim ToolTip As RibbonToolTip = GetRibbonToolTip()
            CompTypeRibbon.ToolTip = ToolTip

            CompTypeRibbon.IsEnabled = True
            CompTypeRibbon.ShowText = True
            CompTypeRibbon.MinWidth = 250

            vertPanel.Items.Add(New RibbonRowBreak())
            vertPanel.Items.Add(New RibbonRowBreak())
            vertPanel.Items.Add(New RibbonRowBreak())
            vertPanel.Items.Add(New RibbonRowBreak())
            vertPanel.Items.Add(CompTypeRibbon)
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Moves HyDrawHome to position 0, HyDrawSystem to 1 and HyDrawServices to 2, comparing names
    ''' case-sensitively. Each move removes at the current index and inserts at a lower one, which
    ''' only shifts tabs before that index, so the forward loop still reaches every later tab.
    ''' Example: [A, B, HyDrawHome, HyDrawSystem] becomes [HyDrawHome, A, B, HyDrawSystem] at index
    ''' 2, then [HyDrawHome, HyDrawSystem, A, B] at index 3. Errors are shown in a message box.
    ''' </summary>
    Private Sub RearrangeRibbonTabs()
        Try
            ' When HyDrawHome is already first, nothing is reordered, even if HyDrawSystem or
            ' HyDrawServices are elsewhere.
            If ribCntrl.Tabs(0).Name <> "HyDrawHome" Then
                log(ribCntrl.Tabs(0).Name)
                For indx = 0 To ribCntrl.Tabs.Count - 1
                    Dim cTab As RibbonTab = ribCntrl.Tabs(indx)
                    If cTab.Name = "HyDrawHome" Then
                        ' HyDrawHome is made the active tab before the move and reactivated
                        ' afterwards if the move left it inactive.
                        ribCntrl.ActiveTab = cTab
                        ribCntrl.Tabs.RemoveAt(indx)

                        ribCntrl.Tabs.Insert(0, cTab)
                        If cTab.IsActive = False Then
                            cTab.IsActive = True
                        End If
                        log(cTab.Name)
                    ElseIf cTab.Name = "HyDrawSystem" Then
                        ribCntrl.Tabs.RemoveAt(indx)
                        ribCntrl.Tabs.Insert(1, cTab)
                    ElseIf cTab.Name = "HyDrawServices" Then
                        ribCntrl.Tabs.RemoveAt(indx)
                        ribCntrl.Tabs.Insert(2, cTab)
                    End If
                Next
            End If
        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Edit type stored at index 1 of the AddEditType XData. Values run from 1 in declaration
    ''' order, so a stored 2 means IsAddMaster and 4 means IsBuildSymbol.
    ''' </summary>
    Public Enum EditModeType
        IsEditMaster = 1
        IsAddMaster
        IsEditSymbol
        IsBuildSymbol
    End Enum

    ''' <summary>
    ''' Refills the two tab-ID lists for the current UI culture: en-US uses one set of CUIX tab IDs
    ''' and every other culture uses another. Clearing first keeps each list at two entries,
    ''' although the layout handler calls this on every update.
    ''' </summary>
    Private Sub FillEditorTabIds()
        Try
            blockEditorTabId.Clear()
            SymbolEditorTabId.Clear()
            If oResManager.GetCurrentCulture().ToString() = "en-US" Then
                blockEditorTabId.Add("HYDRAWCAD.RBNU_240_19D80")
                blockEditorTabId.Add("HYDRAWCAD.RBNU_240_9CDAC")
                SymbolEditorTabId.Add("HYDRAWCAD.RBNU_231_523D6")
                SymbolEditorTabId.Add("HYDRAWCAD.RBNU_240_62CB5")
            Else
                blockEditorTabId.Add("HYDRAWCAD.RBNU_240_E616F")
                blockEditorTabId.Add("HYDRAWCAD.RBNU_240_A2AA1")
                SymbolEditorTabId.Add("HYDRAWCAD.RBNU_231_A75D4")
                SymbolEditorTabId.Add("HYDRAWCAD.RBNU_240_7B877")
            End If
        Catch ex As System.Exception

        End Try
    End Sub
    ''' <summary>
    ''' Handles every ribbon layout update and drives the editor tabs from the drawing state. Inside
    ''' the block editor, value 7 of the AddEditType XData equal to 1 or 3 marks a symbol-editing
    ''' session, which loads the symbol-editor palette and selects its start tab. Other block-editor
    ''' sessions show the block-editor contextual tab instead. Outside the block editor both tab
    ''' sets are hidden and the earlier tab is restored. DebuggerStepThrough keeps the debugger from
    ''' stepping into this frequent handler.
    ''' </summary>
    <DebuggerStepThrough()>
    Private Sub rbnctrl_LayoutUpdated(ByVal sender As Object, ByVal e As System.EventArgs) Handles ribCntrl.LayoutUpdated
        Try
            FillEditorTabIds()
            If (IsOpenINBE() = True) Then

                ' The XData is used by position: index 0 is the parent symbol Id, 1 the edit type,
                ' 3 the library type, 4 the searched flag and 7 the session kind. A buffer with
                ' fewer than eight values throws at the index-7 check into the catch, and that
                ' layout pass does nothing more.
                Dim objrbf As ResultBuffer = ReadDocumentXData("AddEditType")
                If (objrbf IsNot Nothing AndAlso (objrbf.AsArray()(7).Value = "1" Or objrbf.AsArray()(7).Value = "3")) Then

                    ' Only the first pass of a session records the tab. Later layout updates keep
                    ' the original so it can be restored when editing ends.
                    If (ActiveTabBeforeEdit Is Nothing) Then
                        ActiveTabBeforeEdit = ribCntrl.ActiveTab
                    End If
                    HideTab(blockEditorTabId)
                    Dim doc As Document = Application.DocumentManager.MdiActiveDocument
                    Dim Addedittype As EditModeType = CInt(objrbf.AsArray()(1).Value)
                    Dim Libtype As String = CStr(objrbf.AsArray()(3).Value)
                    Dim ParentSymbolId As String = CStr(objrbf.AsArray()(0).Value)
                    Dim nestedBlockOrder As Integer = GetNestedBlockListCount(doc)
                    ' CStr(CInt(...)) passes the edit type as its numeric text, for example 3 for
                    ' IsEditSymbol. The nested-block count from GetNestedBlockListCount is passed
                    ' along with it.
                    HyDrawCAD_SymbolEditor.HyDrawSymbolEditor.LoadSymbolEditor(ParentSymbolId, CStr(CInt(Addedittype)), Libtype, nestedBlockOrder)

                    ' Save New stays hidden for IsAddMaster and IsEditSymbol, for searched symbols
                    ' and for session kind 1. It is shown only for IsEditMaster or IsBuildSymbol
                    ' with kind 3 and no search flag. Example: edit type 4, kind 3 and searched
                    ' False lead to ShowHideSaveNewBtn(True).
                    If Addedittype = EditModeType.IsAddMaster Or Addedittype = EditModeType.IsEditSymbol Then
                        ShowHideSaveNewBtn(False)
                    Else
                        If IsSearchedSymbol(objrbf) Then
                            ShowHideSaveNewBtn(False)
                        Else

                            If objrbf.AsArray()(7).Value = "1" Then
                                'Condition for Edit Master SearchWindow
                                ShowHideSaveNewBtn(False)
                            Else
                                ShowHideSaveNewBtn(True)
                            End If

                        End If
                    End If

                    ' Until the mouse enters the ribbon, each layout pass selects the session's
                    ' start tab: the circuit tab for SUBSYSTEM libraries, otherwise the culture's
                    ' symbol-editor tab.
                    If LoadComplete = False Then
                        If Libtype.ToUpperInvariant.Equals("SUBSYSTEM") Then
                            Dim thisRibTab As RibbonTab = ribCntrl.FindTab("HYDRAWCAD.tabCircuit")
                            thisRibTab.IsActive = True
                        Else
                            Dim thisRibTab As RibbonTab
                            If oResManager.GetCurrentCulture().ToString() = "en-US" Then
                                thisRibTab = ribCntrl.FindTab("HYDRAWCAD.RBNU_240_62CB5")
                            Else
                                thisRibTab = ribCntrl.FindTab("HYDRAWCAD.RBNU_240_7B877")
                            End If
                            thisRibTab.IsActive = True
                        End If
                    End If

                Else
                    ' Plain block-editor session, where the kind is neither 1 nor 3. The
                    ' symbol-editor tabs are hidden and the culture's block-editor contextual tab
                    ' is shown until the mouse enters the ribbon.
                    If (ActiveTabBeforeEdit Is Nothing) Then ActiveTabBeforeEdit = ribCntrl.ActiveTab
                    HideTab(SymbolEditorTabId)
                    If LoadComplete = False Then
                        Dim SymbolTab As RibbonTab
                        If oResManager.GetCurrentCulture().ToString() = "en-US" Then
                            SymbolTab = ribCntrl.FindTab("HYDRAWCAD.RBNU_240_19D80")
                        Else
                            SymbolTab = ribCntrl.FindTab("HYDRAWCAD.RBNU_240_E616F")
                        End If
                        SymbolTab.RibbonControl.ShowContextualTab(SymbolTab, False, True)
                    End If
                    HyDrawCAD_SymbolEditor.HyDrawSymbolEditor.PalleteHide()
                End If

            Else

                ' If one of the four editor tabs is still active when editing ends, the saved tab
                ' is restored and cleared, so the next session records a fresh one.
                If ribCntrl.ActiveTab.Id = "HYDRAWCAD.RBNU_240_E616F" Or ribCntrl.ActiveTab.Id = "HYDRAWCAD.RBNU_240_62CB5" Or ribCntrl.ActiveTab.Id = "HYDRAWCAD.RBNU_240_19D80" Or ribCntrl.ActiveTab.Id = "HYDRAWCAD.RBNU_240_7B877" Then

                    If ActiveTabBeforeEdit IsNot Nothing Then
                        ribCntrl.ActiveTab = ActiveTabBeforeEdit
                        ActiveTabBeforeEdit = Nothing
                    End If

                End If
                HideTab(blockEditorTabId)
                HideTab(SymbolEditorTabId)
                HyDrawCAD_SymbolEditor.HyDrawSymbolEditor.PalleteHide()
                ' Resetting LoadComplete lets the next editing session select its start tab again.
                LoadComplete = False
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Switches between tab sets. It hides one list and shows another, then activates either the
    ''' shown tabs or, for SUBSYSTEM libraries, the circuit tab plus the culture's symbol-editor
    ''' tab. Finally it deactivates the hidden tabs, which reselects ActiveTabBeforeEdit.
    ''' LibraryType is compared case-insensitively; a Nothing value throws into the empty catch
    ''' after the hide and show have already run.
    ''' </summary>
    Public Sub ShowHideTab(ByVal HideTabID As List(Of String), ByVal ShowTabID As List(Of String), ByVal LibraryType As String)

        Try
            HideTab(HideTabID)
            ShowTab(ShowTabID)
            If (LibraryType.ToUpperInvariant.Equals("SUBSYSTEM")) Then
                Dim TabList As List(Of String) = New List(Of String)
                TabList.Add("HYDRAWCAD.tabCircuit")
                If oResManager.GetCurrentCulture().ToString() = "en-US" Then
                    TabList.Add("HYDRAWCAD.RBNU_231_523D6")
                Else
                    TabList.Add("HYDRAWCAD.RBNU_231_A75D4")
                End If
                ActivateTab(TabList)
            Else
                ActivateTab(ShowTabID)
            End If
            DeactivateTab(HideTabID)

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Hides each listed contextual tab. The Try encloses the whole loop, so the first Id that
    ''' raises an exception stops the remaining Ids from being hidden.
    ''' </summary>
    Public Sub HideTab(ByVal HideTabID As List(Of String))
        Dim thisRibTab As RibbonTab
        Try
            For Each sId As String In HideTabID

                thisRibTab = ribCntrl.FindTab(sId)
                ribCntrl.HideContextualTab(thisRibTab)
                log(thisRibTab.ToString & thisRibTab.IsVisible.ToString())
            Next
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Makes each listed tab visible. As in HideTab, one failing Id ends the loop for the rest.
    ''' </summary>
    Public Sub ShowTab(ByVal ShowTabID As List(Of String))
        Dim thisRibTab As RibbonTab
        Try
            For Each sId As String In ShowTabID

                thisRibTab = ribCntrl.FindTab(sId)
                thisRibTab.IsVisible = True

            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Activates each listed tab not yet marked, using the tab's Tag as the marker. A Nothing or
    ''' empty Tag means the tab has not been activated here, and Active is written after activation
    ''' so repeated calls leave it alone. ActiveTabBeforeEdit is read from the ribbon after that
    ''' activation.
    ''' </summary>
    Public Sub ActivateTab(ByVal TabID As List(Of String))
        Dim thisRibTab As RibbonTab
        Try
            For Each sId As String In TabID

                thisRibTab = ribCntrl.FindTab(sId)
                If thisRibTab.Tag Is Nothing OrElse thisRibTab.Tag = "" Then

                    thisRibTab.IsActive = True
                    ActiveTabBeforeEdit = thisRibTab.RibbonControl.ActiveTab
                    thisRibTab.Tag = "Active"
                End If
            Next
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Undoes ActivateTab for tabs carrying a non-empty Tag: it deactivates them, clears the marker
    ''' and reselects ActiveTabBeforeEdit. Unmarked tabs are skipped. If ActiveTabBeforeEdit is
    ''' Nothing, the reselect throws and the remaining Ids keep their markers.
    ''' </summary>
    Public Sub DeactivateTab(ByVal TabID As List(Of String))
        Dim thisRibTab As RibbonTab
        Try
            For Each sId As String In TabID
                thisRibTab = ribCntrl.FindTab(sId)
                If (thisRibTab.Tag IsNot Nothing AndAlso thisRibTab.Tag <> "") Then
                    thisRibTab.IsActive = False
                    thisRibTab.Tag = ""

                    ActiveTabBeforeEdit.IsActive = True

                End If
            Next
        Catch
        End Try
    End Sub



    ''' <summary>
    ''' Reads the document's AddEditType XData and returns value 4 converted with CBool. Length &gt;
    ''' 4 guarantees index 4 exists. It returns False when the XData is absent, has fewer than five
    ''' values, or value 4 does not convert.
    ''' </summary>
    Public Function IsSearchedSymbol(ByVal orebuf As ResultBuffer) As Boolean
        Dim SearchState As Boolean = False
        Try
            Dim objrbf As ResultBuffer = ReadDocumentXData("AddEditType")
            If (objrbf IsNot Nothing) Then
                Dim xdataArr() As TypedValue = objrbf.AsArray()
                If (xdataArr.Length > 4) Then
                    SearchState = CBool(xdataArr(4).Value.ToString())
                End If
            End If
        Catch
        End Try
        Return SearchState
    End Function
    ''' <summary>
    ''' Sets the visibility of item 1 in panel 0 of the culture's symbol-editor tab. The argument
    ''' becomes IsVisible directly, so True shows the item and False hides it. It returns True once
    ''' the value is set and False if the tab, panel or item lookup throws.
    ''' </summary>
    Public Function ShowHideSaveNewBtn(ByVal hide As Boolean) As Boolean
        Try
            Dim RbnTab As RibbonTab
            If oResManager.GetCurrentCulture().ToString() = "en-US" Then

                RbnTab = ribCntrl.FindTab("HYDRAWCAD.RBNU_231_523D6")
            Else

                RbnTab = ribCntrl.FindTab("HYDRAWCAD.RBNU_231_A75D4")
            End If


            Dim RibPanel As RibbonPanel = RbnTab.Panels(0) ' Ribbon Panel
            Dim RibItems As RibbonItemCollection = RibPanel.Source.Items
            RibItems(1).IsVisible = hide
            Return True
        Catch
        End Try
        Return False
    End Function
#Region "Add new Quick access toolbar button "

    ''' <summary>
    ''' Also the AccessQAT command. Regenerates the icons of quick access toolbar buttons whose text
    ''' contains a connection word, passing the text as the image name so the colour comes from the
    ''' connection settings. Matching is case-sensitive and by substring, so Pressure Line matches
    ''' but pressure does not. A button whose text is exactly Line keeps its icon. Reservoir and
    ''' Control buttons get a drawn icon only if LoadImage's own word test also matches them.
    ''' </summary>
    <CommandMethod("AccessQAT")> _
    Public Sub ChangeImageOnQAT()
        Try
            Dim objQuickAccessToolBarSource As Autodesk.Windows.ToolBars.QuickAccessToolBarSource = ComponentManager.QuickAccessToolBar
            For Each itml As RibbonItem In objQuickAccessToolBarSource.Items
                If (TypeOf itml Is RibbonButton) Then
                    Dim bItem As RibbonButton = itml
                    If (bItem.Text.Contains("Line") Or bItem.Text.Contains("Pressure") Or bItem.Text.Contains("Tank") Or bItem.Text.Contains("Suction") Or bItem.Text.Contains("Pilot") Or bItem.Text.Contains("Drain") Or bItem.Text.Contains("Working") Or bItem.Text.Contains("Reservoir") Or bItem.Text.Contains("Control")) Then
                        If (Not bItem.Text.Equals("Line")) Then
                            bItem.Image = LoadImage(bItem.Text)
                        End If
                    End If
                End If
            Next

        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets dialog-launcher buttons on HyDrawHome panels by position: panel 0 opens connection
    ''' settings (ConfigCon) and panel 4 the update-from-Excel and ERP settings (ConfigERP). The tab
    ''' therefore needs at least five panels in that order. Each call assigns DialogLauncher,
    ''' replacing any launcher already set, so repeated calls do not stack.
    ''' </summary>
    Private Sub AddCircuitTabDialogLaunchers(ByVal ribTab As RibbonTab)
        Try
            Dim thisRibPanel As RibbonPanel
            Dim thisRibbonButton As RibbonButton = New RibbonButton
            Dim ToolTip As RibbonToolTip

            thisRibPanel = ribTab.Panels(0)
            ToolTip = GetRibbonToolTip()
            ToolTip.Title = oResManager.GetString("ConnectionSettingsTitle")
            ToolTip.Content = oResManager.GetString("ConnectionSettingsContent")
            thisRibbonButton = New RibbonButton
            thisRibbonButton.Name = oResManager.GetString("ConnectionSettings")
            thisRibbonButton.CommandParameter = "ConfigCon"
            thisRibbonButton.Id = "ConfigCon"
            thisRibbonButton.ShowImage = False
            thisRibbonButton.Text = "ConnectionSettings"
            thisRibbonButton.CommandHandler = New AdskCommandHandler()
            thisRibbonButton.ToolTip = ToolTip

            thisRibPanel.Source.DialogLauncher = thisRibbonButton

            thisRibPanel = ribTab.Panels(4)
            ToolTip = GetRibbonToolTip()
            ToolTip.Title = oResManager.GetString("UpdateFromExcelSettings")
            ToolTip.Content = oResManager.GetString("ConfigureUpdateFromExcelSettings")
            thisRibbonButton = New RibbonButton
            thisRibbonButton.Name = oResManager.GetString("ErpSettings")
            thisRibbonButton.CommandParameter = "ConfigERP"
            thisRibbonButton.Id = "ConfigERP"
            thisRibbonButton.ShowImage = False
            thisRibbonButton.Text = "ERP"
            thisRibbonButton.CommandHandler = New AdskCommandHandler()
            thisRibbonButton.ToolTip = ToolTip

            thisRibPanel.Source.DialogLauncher = thisRibbonButton

        Catch ex As System.Exception
            log(ex.InnerException.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a Modify Property panel with two fixed combos. The application combo holds Hydraulic,
    ''' Pneumatic and Electrical, and the component-type combo holds two pumps and a check valve.
    ''' The first item of each is selected. The panel is added on every call without checking
    ''' whether it already exists.
    ''' </summary>
    Private Sub AddPropertyComboBox(ByVal ribTab As RibbonTab)
        Try
            Dim ribPanelSrc As New RibbonPanelSource

            ribPanelSrc.Name = "Modify Property"
            ribPanelSrc.Title = "Modify Property"
            ribPanelSrc.Id = "ID_ModifyProperty"

            Dim ribpanel As New RibbonPanel
            ribpanel.Source = ribPanelSrc
            ribTab.Panels.Add(ribpanel)

            'Pump Fixed Single 
            Dim PFS As New RibbonButton
            PFS.Name = "Pump Fixed Single"
            PFS.Text = "Pump Fixed Single"
            PFS.Id = "ID_PFS"
            PFS.CommandHandler = New AdskCommandHandler

            'Pump fixed Double
            Dim PFD As New RibbonButton
            PFD.Name = "Pump Fixed Double"
            PFD.Text = "Pump Fixed Double"
            PFD.Id = "ID_PFD"
            PFD.CommandHandler = New AdskCommandHandler

            'Check Valve 
            Dim CheckValve As New RibbonButton
            CheckValve.Name = "Check Valve"
            CheckValve.Text = "Check Valve - Screw-in Cartridge"
            CheckValve.Id = "ID_CheckValve"
            CheckValve.CommandHandler = New AdskCommandHandler

            'Hydraulic
            Dim Hydraulic As New RibbonButton
            Hydraulic.Name = "Hydraulic"
            Hydraulic.Text = "Hydraulic"
            Hydraulic.Id = "ID_Hydraulic"
            Hydraulic.ShowText = True
            Hydraulic.CommandHandler = New AdskCommandHandler

            'Pneumatic
            Dim Pneumatic As New RibbonButton
            Pneumatic.Name = "Pneumatic"
            Pneumatic.Text = "Pneumatic"
            Pneumatic.Id = "ID_Pneumatic"
            Pneumatic.ShowText = True
            Pneumatic.CommandHandler = New AdskCommandHandler
            'Electrical
            Dim Electrical As New RibbonButton
            Electrical.Name = "Electrical"
            Electrical.Text = "Electrical"
            Electrical.Id = "ID_Electrical"
            Electrical.ShowText = True
            Electrical.Size = RibbonItemSize.Large
            Electrical.Orientation = Orientation.Vertical
            Electrical.CommandHandler = New AdskCommandHandler

            Dim ComponentTypeCombo As New RibbonCombo
            ComponentTypeCombo.Name = "Component Type"
            ComponentTypeCombo.Id = "ID_ComponentType"
            ComponentTypeCombo.Text = "Component Type"
            ComponentTypeCombo.IsEnabled = True
            ComponentTypeCombo.ShowText = True
            ComponentTypeCombo.MinWidth = 250
            ComponentTypeCombo.Items.Add(PFS)
            ComponentTypeCombo.Items.Add(PFD)
            ComponentTypeCombo.Items.Add(CheckValve)
            ComponentTypeCombo.Current = PFS

            Dim ApplicationCombo As New RibbonCombo
            ApplicationCombo.Name = "Application"
            ApplicationCombo.Id = "ID_Application"
            ApplicationCombo.Text = "         Application"
            ApplicationCombo.IsEnabled = True
            ApplicationCombo.ShowText = True
            ApplicationCombo.MinWidth = 250
            ApplicationCombo.Items.Add(Hydraulic)
            ApplicationCombo.Items.Add(Pneumatic)
            ApplicationCombo.Items.Add(Electrical)
            ApplicationCombo.Current = Hydraulic

            Dim vertpanel As New RibbonRowPanel
            vertpanel.Items.Add(New RibbonRowBreak())
            vertpanel.Items.Add(ApplicationCombo)
            vertpanel.Items.Add(New RibbonRowBreak())
            vertpanel.Items.Add(ComponentTypeCombo)

            ribPanelSrc.Items.Add(vertpanel)
        Catch ex As System.Exception

        End Try
    End Sub
    ''' <summary>
    ''' Adds dialog launchers to HyDrawSystem panels 1, 2, 3 and 8 for the show/hide, item-ID, lists
    ''' and title-block settings. The positions are fixed, so the tab needs at least nine panels in
    ''' CUIX order. A shorter tab throws at the first missing index, and the launchers after it are
    ''' not added.
    ''' </summary>
    Private Sub AddSystemTabDialogLaunchers(ByVal ribTab As RibbonTab)
        Try
            Dim thisRibPanel As RibbonPanel
            Dim thisRibbonButton As RibbonButton = New RibbonButton
            Dim ToolTip As RibbonToolTip

            thisRibPanel = ribTab.Panels(1)
            ToolTip = GetRibbonToolTip()
            ToolTip.Title = oResManager.GetString("ShowHideSettings")
            ToolTip.Content = oResManager.GetString("ConfigurePropertyDisplay")
            thisRibbonButton = New RibbonButton
            thisRibbonButton.Name = oResManager.GetString("ShowHideSettings")
            thisRibbonButton.CommandParameter = "ConfigShowHide"
            thisRibbonButton.Id = "ConfigShowHide"
            thisRibbonButton.ShowImage = False
            thisRibbonButton.Text = "ShowHide"
            thisRibbonButton.CommandHandler = New AdskCommandHandler()
            thisRibbonButton.ToolTip = ToolTip
            thisRibPanel.Source.DialogLauncher = thisRibbonButton

            thisRibPanel = ribTab.Panels(2)
            ToolTip = GetRibbonToolTip()
            ToolTip.Title = oResManager.GetString("ItemidSettings")
            ToolTip.Content = oResManager.GetString("ConfigureItemid")
            thisRibbonButton = New RibbonButton
            thisRibbonButton.Name = oResManager.GetString("ItemidSettings")
            thisRibbonButton.CommandParameter = "ConfigID"
            thisRibbonButton.Id = "ConfigID"
            thisRibbonButton.ShowImage = False
            thisRibbonButton.Text = "ItemID"
            thisRibbonButton.CommandHandler = New AdskCommandHandler()
            thisRibbonButton.ToolTip = ToolTip
            thisRibPanel.Source.DialogLauncher = thisRibbonButton

            thisRibPanel = ribTab.Panels(3)
            ToolTip = GetRibbonToolTip()
            ToolTip.Title = oResManager.GetString("ListsSettings")
            ToolTip.Content = oResManager.GetString("ConfigureListsSettings")
            thisRibbonButton = New RibbonButton
            thisRibbonButton.Name = oResManager.GetString("ListsSettings")
            thisRibbonButton.CommandParameter = "ConfigLists"
            thisRibbonButton.Id = "ConfigLists"
            thisRibbonButton.ShowImage = False
            thisRibbonButton.Text = "Lists"
            thisRibbonButton.CommandHandler = New AdskCommandHandler()
            thisRibbonButton.ToolTip = ToolTip
            thisRibPanel.Source.DialogLauncher = thisRibbonButton

            thisRibPanel = ribTab.Panels(8)
            ToolTip = GetRibbonToolTip()
            ToolTip.Title = oResManager.GetString("TitleBlockSettings")
            ToolTip.Content = oResManager.GetString("ConfigureDrawingTemplates")
            thisRibbonButton = New RibbonButton
            thisRibbonButton.Name = oResManager.GetString("TitleBlockSettings")
            thisRibbonButton.CommandParameter = "ConfigTitle"
            thisRibbonButton.Id = "ConfigTitle"
            thisRibbonButton.ShowImage = False
            thisRibbonButton.Text = "TitleBlock"
            thisRibbonButton.CommandHandler = New AdskCommandHandler()
            thisRibbonButton.ToolTip = ToolTip
            thisRibPanel.Source.DialogLauncher = thisRibbonButton

        Catch ex As System.Exception
            log(ex.InnerException.Message)
        End Try
    End Sub
#End Region


#Region "Refresh Connection Icons"

    ''' <summary>
    ''' Renames connection types in the loaded settings object. Entries whose InternalName is Tank,
    ''' in English or localized, get the localized Reservoir as both display name and type, and
    ''' Pilot entries get Control. InternalName itself is kept, so lookups by internal name still
    ''' resolve to the same entries.
    ''' </summary>
    Private Sub UpdateXmlForPilotNControl(ByRef oConnData As HyDrawCAD2022_Utility.ConnectionConfig.Connections)
        Try
            For i = 0 To oConnData.ConnectionTypes.Count - 1
                If (oConnData.ConnectionTypes(i).InternalName = oResManager.GetString("Tank") Or oConnData.ConnectionTypes(i).InternalName = "Tank") Then
                    oConnData.ConnectionTypes(i).ConnectionTypeName = oResManager.GetString("Reservoir")
                    oConnData.ConnectionTypes(i).ConnectionType = oResManager.GetString("Reservoir")
                ElseIf (oConnData.ConnectionTypes(i).InternalName = "Pilot" Or oConnData.ConnectionTypes(i).InternalName = oResManager.GetString("Pilot")) Then
                    oConnData.ConnectionTypes(i).ConnectionTypeName = oResManager.GetString("Control")
                    oConnData.ConnectionTypes(i).ConnectionType = oResManager.GetString("Control")
                End If
            Next
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the connection-line row of the given panel from the connection settings. It first
    ''' ensures the active drawing has layer-settings XData, renames Tank and Pilot, applies the
    ''' first-install system variables and reorders the tabs. It then recolours each connection
    ''' button and re-creates the More menu from the connection types at index 6 and above. Last, it
    ''' syncs the Auto Connect button's checked state with the drawing setting.
    ''' </summary>
    Public Sub RefreshConnectionIcons(ByVal ribPanel As RibbonPanel)
        Try
            Dim oUtil As New ConnectionConfig
            Dim oConnData As Connections = oUtil.ConnectionLines

            log("LoadISOLayers in Refresh")
            If (Application.DocumentManager.MdiActiveDocument IsNot Nothing) Then
                Dim oLayerSettings As New LayerSettings()
                If (Not oLayerSettings.CheckIfLayerSettingsXDataExist(Application.DocumentManager.MdiActiveDocument)) Then
                    log("oLayerSettings.CheckIfLayerSettingsXDataExist")
                    oLayerSettings.GenerateLayerXData(Application.DocumentManager.MdiActiveDocument)
                    oLayerSettings = Nothing
                End If

            End If

            log("After oLayerSettings.CheckIfLayerSettingsXDataExist")
            UpdateXmlForPilotNControl(oConnData)
            ' The first refresh after a new install sees True and clears the flag. wait then pumps
            ' messages for three seconds before SNAPMODE and GRIDMODE are switched on.
            Dim IsNewlyInstalled As Boolean = ReadIsNewlyInstalledFromRegistry()
            If (IsNewlyInstalled) Then
                Try
                    wait(3000)

                    Application.SetSystemVariable("SNAPMODE", 1)
                    Application.SetSystemVariable("GRIDMODE", 1)
                Catch
                End Try
            End If

            Try
                ' The key is opened through the 64-bit registry view on 64-bit Windows, so the
                ' value is read from the native hive rather than the redirected 32-bit one.
                Dim keyValue As String = "Software\VEST\HyDraw\R2022\HyDraw-5101:410\HyDrawVariable"
                Dim View As RegistryView = If(Environment.Is64BitOperatingSystem, RegistryView.Registry64, RegistryView.Registry32)

                Dim reg = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, View)
                Dim subKey = reg.OpenSubKey(keyValue, RegistryKeyPermissionCheck.ReadSubTree)
                Dim IsNewInstallation As Boolean
                ' A missing key, or one with no values, falls back to the CUtility flag, which the
                ' call above has already read and possibly cleared. Otherwise the stored
                ' IsNewInstallation text is converted with CBool; a non-Boolean text throws into
                ' the empty catch and skips the BACKGROUNDPLOT change.
                If subKey Is Nothing OrElse subKey.ValueCount < 1 Then
                    IsNewInstallation = ReadIsNewlyInstalledFromRegistry()
                Else
                    IsNewInstallation = CBool(subKey.GetValue("IsNewInstallation"))
                End If

                ' On a new installation, background plotting is turned off (BACKGROUNDPLOT 0),
                ' again after a three-second message-pumping wait.
                If IsNewInstallation Then ''If DotNet Installation then Disable BackGroundPlot 
                    wait(3000)
                    Application.SetSystemVariable("BACKGROUNDPLOT", 0)
                End If
            Catch

            End Try


            ' RearrangeRibbonTabs runs here as well, so every icon refresh also restores the tab
            ' order.
            RearrangeRibbonTabs()
            Dim oRibItem As RibbonItem
            For Each oRibItem In ribPanel.Source.Items
                If TypeOf oRibItem Is RibbonRowPanel Then
                    Dim oRibRowPanel As RibbonRowPanel = oRibItem
                    ' The connection row is recognised only by having exactly 9 items. Removing
                    ' the old More button brings it to 8 and adding the new one brings it back to
                    ' 9, so the next refresh finds the row again. If no More button was found, the
                    ' row grows to 10 and later refreshes skip it.
                    If oRibRowPanel.Items.Count = 9 Then
                        'Remove More Button From Previous Position
                        Dim XItem As Object
                        For Each XItem In oRibRowPanel.Items
                            If TypeOf XItem Is RibbonButton Then
                                log(XItem.Text)
                                ' Items are visited in order and the loop exits right after
                                ' removing the More button, so the changed collection is not
                                ' enumerated further. Only the buttons placed before More are
                                ' recoloured.
                                If XItem.Text = oResManager.GetString("MoreConn") Then
                                    oRibRowPanel.Items.Remove(XItem)
                                    Exit For
                                Else
                                    ' Button text Tank or Pilot, in any case, is first renamed to
                                    ' Reservoir or Control so it matches the display names set by
                                    ' UpdateXmlForPilotNControl.
                                    If (XItem.Text.Equals("TANK", StringComparison.InvariantCultureIgnoreCase)) Then
                                        XItem.Text = "Reservoir"
                                    ElseIf (XItem.Text.Equals("PILOT", StringComparison.InvariantCultureIgnoreCase)) Then
                                        XItem.Text = "Control"
                                    End If
                                    ' The display text is mapped to the internal name that serves
                                    ' as the image key. Nothing means the settings do not know the
                                    ' name, and the icon is left as it is. An empty internal name
                                    ' is replaced by GenerateInternalNameIfBlank.
                                    Dim InternalName As String = oConnData.InternalNameByName(XItem.Text)
                                    If Not InternalName Is Nothing Then

                                        If InternalName = "" Then
                                            InternalName = GenerateInternalNameIfBlank(XItem.Text)
                                        End If

                                        XItem.Image = LoadImage(InternalName)

                                    End If

                                End If
                            End If
                        Next
                        log("AFter 6 conn")
                        ' Line1 supplies the caption for the More button's tooltip;
                        ' GetUpdateLineCaption returns Line1 itself when no type of that name can
                        ' be read.
                        Dim sLineCaption As String = GetUpdateLineCaption("Line1")
                        Dim ToolTip As RibbonToolTip = GetRibbonToolTip()
                        ToolTip.Title = oResManager.GetString("CustomConnTitle") & sLineCaption
                        ToolTip.Content = oResManager.GetString("CustomConnContent") & sLineCaption & "."
                        Dim ribPMoreButton As New RibbonMenuButton
                        ribPMoreButton.Id = "AC9E0AC2-4D96-47B9-9FF2-D1C98A6457A1"
                        ribPMoreButton.Text = oResManager.GetString("MoreConn")  'Need Localized string
                        ribPMoreButton.KeyTip = "M"
                        ribPMoreButton.Orientation = Orientation.Horizontal
                        ribPMoreButton.Size = RibbonItemSize.Standard
                        ribPMoreButton.Image = LoadImage("Line1")
                        ribPMoreButton.ShowText = True
                        ribPMoreButton.ShowImage = False
                        ribPMoreButton.ToolTip = ToolTip
                        ribPMoreButton.ResizeStyle = RibbonItemResizeStyles.NoResize
                        ribPMoreButton.ListButtonStyle = RibbonListButtonStyle.List
                        ribPMoreButton.CommandHandler = New AdskCommandHandlerArx()

                        Try
                            If oConnData.ConnectionTypes.Count > 0 Then
                                ' The menu lists connection types from index 6 onward; indexes 0
                                ' to 5 are not added to it. Key tips are L plus the index minus 4,
                                ' so index 6 gives L2 and index 7 gives L3. All items share the
                                ' CustomLine command parameter and Tag and differ only by Id,
                                ' which is the internal name, plus image and caption.
                                For j = 6 To oConnData.ConnectionTypes.Count - 1

                                    Dim itemText As String = oConnData.ConnectionTypes(j).ConnectionTypeName
                                    Dim CommandParameter As String = oConnData.ConnectionTypes(j).InternalName

                                    sLineCaption = GetUpdateLineCaption(itemText)
                                    ToolTip = GetRibbonToolTip()
                                    ToolTip.Title = oResManager.GetString("CustomConnTitle") & sLineCaption
                                    ToolTip.Content = oResManager.GetString("CustomConnContent") & sLineCaption & "."
                                    Dim ChildButton As New RibbonMenuItem()
                                    ChildButton.Id = CommandParameter
                                    ChildButton.Text = sLineCaption
                                    ChildButton.KeyTip = "L" + CStr(j - 4)
                                    ChildButton.CommandParameter = "CustomLine "
                                    ChildButton.Size = RibbonItemSize.Standard
                                    ChildButton.Image = LoadImage(CommandParameter)
                                    ChildButton.ShowText = False
                                    ChildButton.ShowImage = True
                                    ChildButton.ToolTip = oResManager.GetString("CustomConnContent") & sLineCaption & "."
                                    ChildButton.Tag = "CustomLine"
                                    ChildButton.CommandHandler = New AdskCommandHandlerArx()
                                    ribPMoreButton.Items.Add(ChildButton)
                                Next

                                oConnData = Nothing
                            End If

                        Catch ex As System.Exception
                            log("custom exception " & ex.Message)
                        End Try
                        oRibRowPanel.Items.Add(ribPMoreButton)
                    End If
                ElseIf TypeOf oRibItem Is RibbonButton Then
                    Dim oRibBtn As RibbonButton = oRibItem

                    ' The Auto Connect button is recognised by its localized two-line caption,
                    ' Auto and Connect joined by a newline, compared after trimming.
                    If oRibBtn.Text.Trim = oResManager.GetString("Auto") & Environment.NewLine & oResManager.GetString("Connect") Then
                        ' DrgSetting can be Nothing when no document was open during setup; it is
                        ' then read from the active document.
                        If DrgSetting Is Nothing Then
                            DrgSetting = CUtility.ReadData(Application.DocumentManager.MdiActiveDocument)
                        End If
                        IsmanualConn = DrgSetting.IsManualConnection

                        oRibBtn.IsChecked = GetAutoConnectChecked()

                        ' The handler is replaced with AdskCommandHandlerChangeSettings, so clicks
                        ' on this button go to that handler instead of the one set in the CUIX.
                        oRibBtn.CommandHandler = New AdskCommandHandlerChangeSettings()
                    End If
                End If
            Next
        Catch ex As System.Exception
            MsgBox("System.Exception: " + ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Maps a localized display name to the fixed internal name used for images, comparing
    ''' case-insensitively. Reservoir gives Tank, Control gives Control, and Pressure, Drain,
    ''' Suction and Working map to themselves. Any other name falls back to Pressure, so an unknown
    ''' connection gets the pressure-line image. An exception returns Nothing.
    ''' </summary>
    Private Function GenerateInternalNameIfBlank(ByVal Name As String) As String
        Try

            If (Name.ToUpperInvariant.Equals(oResManager.GetString("Reservoir").ToUpperInvariant)) Then
                Return "Tank"
            ElseIf (Name.ToUpperInvariant.Equals(oResManager.GetString("Pressure").ToUpperInvariant)) Then
                Return "Pressure"
            ElseIf (Name.ToUpperInvariant.Equals(oResManager.GetString("Control").ToUpperInvariant)) Then
                Return "Control"
            ElseIf (Name.ToUpperInvariant.Equals(oResManager.GetString("Drain").ToUpperInvariant)) Then
                Return "Drain"
            ElseIf (Name.ToUpperInvariant.Equals(oResManager.GetString("Suction").ToUpperInvariant)) Then
                Return "Suction"
            ElseIf (Name.ToUpperInvariant.Equals(oResManager.GetString("Working").ToUpperInvariant)) Then
                Return "Working"
            Else
                Return "Pressure"
            End If
        Catch

        End Try
    End Function
    ''' <summary>
    ''' Busy-waits for interval milliseconds while pumping the Windows Forms message queue with
    ''' DoEvents. The UI keeps processing messages during the pause, and events can re-enter this
    ''' class from inside the loop.
    ''' </summary>
    Private Sub wait(ByVal interval As Integer)
        Try
            Dim sw As New Stopwatch
            sw.Start()
            Do While sw.ElapsedMilliseconds < interval
                System.Windows.Forms.Application.DoEvents()
            Loop
            sw.Stop()
        Catch ex As System.Exception

        End Try
    End Sub
    ''' <summary>
    ''' Decides the Auto Connect button's checked state from IsmanualConn, where 0 means checked.
    ''' For any other value with a document open, it turns ORTHOMODE off in that drawing and returns
    ''' False, the Function's default, since no Return is reached. With no document it re-reads the
    ''' settings through ReadData(Nothing), stores the value in IsmanualConn and returns True only
    ''' for 0.
    ''' </summary>
    Private Function GetAutoConnectChecked() As Boolean

        Try
            If IsmanualConn = 0 Then
                Return True
            Else
                If (Application.DocumentManager.MdiActiveDocument IsNot Nothing) Then
                    Application.DocumentManager.MdiActiveDocument.Database.Orthomode = False
                Else
                    Dim DrgSetting As Settings = CUtility.ReadData(Nothing)
                    IsmanualConn = DrgSetting.IsManualConnection
                    If IsmanualConn = 0 Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        Catch ex As System.Exception
            Return False
        End Try
    End Function


#End Region

    ''' <summary>
    ''' Every caller gets its own tooltip object with help disabled, so setting Title and Content
    ''' for one button never changes another.
    ''' </summary>
    Private Function GetRibbonToolTip() As RibbonToolTip
        Dim RibBtnToolTip As New RibbonToolTip

        RibBtnToolTip.IsHelpEnabled = False
        Return RibBtnToolTip
    End Function

    ''' <summary>
    ''' Returns a WPF image for a ribbon item name. NoImage gives the denied-cross bitmap. Names
    ''' containing a connection word get a drawn, coloured connection icon, two names map to
    ''' embedded bitmaps, and all others go through GetImage's table. The image is saved to a
    ''' MemoryStream, which becomes the BitmapImage's source. Any exception falls back to
    ''' GetDefaultConnectionLineImage.
    ''' </summary>
    Private Function LoadImage(ByVal ImageName As String) As System.Windows.Media.Imaging.BitmapImage
        log("Load Image " & ImageName)
        Dim bmpImg As New System.Windows.Media.Imaging.BitmapImage
        Try

            Dim ms As New MemoryStream
            If ImageName = "NoImage" Then
                Dim objImg As Bitmap = My.Resources.Denied_Cross
                objImg.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
            Else
                ' Matching is by substring, in English and in the localized form, so any name
                ' containing one of these words is drawn as a connection icon rather than looked
                ' up in GetImage. Example: Line1 contains Line and takes this path.
                If (ImageName.Contains("Line") Or ImageName.Contains("Pressure") Or ImageName.Contains("Tank") Or ImageName.Contains("Suction") Or ImageName.Contains("Pilot") Or ImageName.Contains("Drain") Or ImageName.Contains("Working") Or ImageName.Contains(oResManager.GetString("Line")) Or ImageName.Contains(oResManager.GetString("Pressure")) Or ImageName.Contains(oResManager.GetString("Tank")) Or ImageName.Contains(oResManager.GetString("Suction")) Or ImageName.Contains(oResManager.GetString("Pilot")) Or ImageName.Contains(oResManager.GetString("Drain")) Or ImageName.Contains(oResManager.GetString("Working"))) Then
                    Dim pic As Bitmap = GetConnectionButtonImage(ImageName)
                    log("Before pic.save")
                    pic.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
                    log("After pic.save")

                ElseIf (ImageName.Equals("singletext_32")) Then
                    Dim objImg As Bitmap = My.Resources.singletext_32
                    objImg.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
                ElseIf (ImageName.Equals("_1_match_32")) Then
                    Dim objImg As Bitmap = My.Resources._1_match_32
                    objImg.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
                Else
                    ' A name that is not in GetImage's table still yields an image, because
                    ' GetImage's final Else returns the HyDraw icon.
                    Dim pic As Icon = GetImage(ImageName)
                    pic.Save(ms)
                End If


            End If
            If ms Is Nothing Then
                log("ms is nothing")
            End If
            log("Before BmpImage")

            bmpImg.BeginInit()
            bmpImg.StreamSource = ms
            bmpImg.EndInit()
            Return bmpImg
        Catch ex As System.Exception
            log("LoadImage " & ex.ToString)
        End Try
        Return GetDefaultConnectionLineImage(ImageName)
    End Function

    ''' <summary>
    ''' Fallback image used when LoadImage fails. It gives the pressure-line bitmap by default and
    ''' the tank-line bitmap when the name contains localized Reservoir, Suction, Drain or Pilot. A
    ''' name containing Working gets the pilot-line bitmap. If this also fails, the error is logged
    ''' and an uninitialised BitmapImage is returned.
    ''' </summary>
    Private Function GetDefaultConnectionLineImage(ByVal ImageName As String) As System.Windows.Media.Imaging.BitmapImage
        Dim bmpImg As New System.Windows.Media.Imaging.BitmapImage
        Try

            Dim pic As Bitmap = My.Resources.PressureLine

            If ImageName.Contains(oResManager.GetString("Reservoir")) Or ImageName.Contains(oResManager.GetString("Suction")) Or ImageName.Contains(oResManager.GetString("Drain")) Or ImageName.Contains(oResManager.GetString("Pilot")) Then
                pic = My.Resources.TankLine
            ElseIf ImageName.Contains(oResManager.GetString("Working")) Then
                pic = My.Resources.PilotLine
            End If

            Dim ms As New MemoryStream
            pic.Save(ms, System.Drawing.Imaging.ImageFormat.Png)

            bmpImg.BeginInit()
            bmpImg.StreamSource = ms
            bmpImg.EndInit()

        Catch ex As System.Exception
            log(ex.ToString)
        End Try
        Return bmpImg
    End Function
    ''' <summary>
    ''' Name-to-icon table for ribbon and toolbar images, matched exactly and case-sensitively.
    ''' Several names share an icon, for example HyDraw, HyDraw_LI and QMSettings, or CADText and
    ''' LargeCADText. Every name not listed returns the same icon as HyDraw.
    ''' </summary>
    Public Function GetImage(ByVal imageName As String) As System.Drawing.Icon
        Try
            If imageName = "HyDraw" Then
                Return My.Resources.HyDrawCAD2017_32
            ElseIf imageName = "HyDraw_16" Then
                Return My.Resources.HyDrawCAD2017_16
            ElseIf imageName = "HyDraw_LI" Then
                Return My.Resources.HyDrawCAD2017_32
            ElseIf imageName = "Refresh" Then
                Return My.Resources.Refresh_Properties_16_n_i32
            ElseIf imageName = "ShowHideProp" Then
                Return My.Resources.Show_Hide_Properties_16_n_i32
            ElseIf imageName = "ShowHideProp32" Then
                Return My.Resources.Show_Hide_Properties_32_n_i32
            ElseIf imageName = "StackSymbols_16" Then
                Return My.Resources.Stack_16_n_i32
            ElseIf imageName = "StackSymbols" Then
                Return My.Resources.Stack_32_n_i32
            ElseIf imageName = "Insert" Then
                Return My.Resources.Insert_From_Library_32_n_i32
            ElseIf imageName = "Insert_16" Then
                Return My.Resources.Insert_From_Library_16_n_i32
            ElseIf imageName = "RequestQuotes" Then
                Return My.Resources.Request_Manifold_Quote_32_n_i32
            ElseIf imageName = "Insert_PartList" Then
                Return My.Resources.Insert_From_Part_List_16_n_i32
            ElseIf imageName = "Settings" Then
                Return My.Resources.Options_32_n_i32
            ElseIf imageName = "Settings_16" Then
                Return My.Resources.Options_16_n_i32
            ElseIf imageName = "Envelop_16" Then
                Return My.Resources.Insert__Envelope_16_n_i322
            ElseIf imageName = "Envelop" Then
                Return My.Resources.Insert__Envelope_32_n_i32
            ElseIf imageName = "FlipRight" Then
                Return My.Resources.Rotate_Clockwise_16_n_i32
            ElseIf imageName = "FlipLeft" Then
                Return My.Resources.Rotate_Counter_Clockwise_16_n_i32
            ElseIf imageName = "FlipHorizontal" Then
                Return My.Resources.Flip_Horizontal_16_n_i32
            ElseIf imageName = "FlipVertical" Then
                Return My.Resources.Flip_Vertical_16_n_i32
            ElseIf imageName = "AlignPorts" Then
                Return My.Resources.Align_Symbol_Ports_16_n_i32
            ElseIf imageName = "AlignSymbols" Then
                Return My.Resources.Align_Symbols_Left_16_n_i32
            ElseIf imageName = "AlignSystemPortName" Then
                Return My.Resources.Align_External_Port_Names_16_n_i32
            ElseIf imageName = "InsertTerminator" Then
                Return My.Resources.Insert_Terminator_16_n_i32
            ElseIf imageName = "InsertConnctionPoint" Then
                Return My.Resources.Insert_a_Connection_Point_16_n_i32
            ElseIf imageName = "EditProperty" Then
                Return My.Resources.Edit_Properties_32_n_i32
            ElseIf imageName = "EditProperty_16" Then
                Return My.Resources.Edit_Properties_16_n_i32
            ElseIf imageName = "EditPortName" Then
                Return My.Resources.Edit_Symbol_Port_16_n_i32
            ElseIf imageName = "ShowHidePortName" Then
                Return My.Resources.Show_Hide_Port_Name_16_n_i32
            ElseIf imageName = "PurgePrice" Then
                Return My.Resources.Purge_Price_Data_16_n_i32
            ElseIf imageName = "CopyProp" Then
                Return My.Resources.Copy_Properties_16_n_i32
            ElseIf imageName = "InsertBalloon" Then
                Return My.Resources.Recreate_Balloon_16_n_i32
            ElseIf imageName = "InsertBalloonNo" Then
                Return My.Resources.Reassign_Item_ID_16_n_i32
            ElseIf imageName = "MDTools" Then
                Return My.Resources.Export_to_MDTools_32_n_i32
            ElseIf imageName = "MDTools_16" Then
                Return My.Resources.Export_to_MDTools_16_n_i32
            ElseIf imageName = "ChangeText" Then
                Return My.Resources.Change_Text_Height_32_n_i32
            ElseIf imageName = "ChangeText_16" Then
                Return My.Resources.Change_Text_Height_16_n_i32
            ElseIf imageName = "CostEstimation" Then
                Return My.Resources.estimatemanifoldcost
            ElseIf imageName = "CollatelinkedDocs_32" Then
                Return My.Resources.Collate_Document_32_n_i32
            ElseIf imageName = "CollatelinkedDocs_16" Then
                Return My.Resources.Collate_Document_16_n_i32
            ElseIf imageName = "CollateCAD" Then
                Return My.Resources.Collate_CAD_Files_32_n_i32
            ElseIf imageName = "CollateCAD_16" Then
                Return My.Resources.Collate_CAD_Files_16_n_i32
            ElseIf imageName = "CreatePartList" Then
                Return My.Resources.Parts_List_16_n_i32
            ElseIf imageName = "CreatePartList32" Then
                Return My.Resources.Parts_List_32_n_i32
            ElseIf imageName = "CreatePortList" Then
                Return My.Resources.Port_List_32_n_i32
            ElseIf imageName = "CreatePortList_16" Then
                Return My.Resources.Port_List_16_n_i32
            ElseIf imageName = "CreateNetList" Then
                Return My.Resources.Net_List_16_n_i32
            ElseIf imageName = "EditinPlace" Then
                Return My.Resources.Edit_Symbol_16_n_i32
            ElseIf imageName = "Help" Then
                Return My.Resources.Help
            ElseIf imageName = "ChekPointerTools" Then
                Return My.Resources.Check_Image
            ElseIf imageName = "RelocateSymbol" Then
                Return My.Resources.Move_Symbol_32_n_i32
            ElseIf imageName = "RelocateSymbol_16" Then
                Return My.Resources.Move_Symbol_16_n_i32
            ElseIf imageName = "PurgeProperty" Then
                Return My.Resources.Purge_Properties_16_n_i32
            ElseIf imageName = "RotateText" Then
                Return My.Resources.Rotate_Text_32_n_i32
            ElseIf imageName = "RotateText_16" Then
                Return My.Resources.Rotate_Text_16_n_i32
            ElseIf imageName = "CADText" Then
                Return My.Resources.Text
            ElseIf imageName = "LargeCADText" Then
                Return My.Resources.Text
            ElseIf imageName = "QMHome" Then
                Return My.Resources.Go_to_16_n_i32
            ElseIf imageName = "eFASTHome" Then
                Return My.Resources.Goto_eFASTManifolds_b
            ElseIf imageName = "QMConnectionSettings" Then
                Return My.Resources.Internet_Settings_32_n_i32
            ElseIf imageName = "QMConnectionSettings_16" Then
                Return My.Resources.Internet_Settings_16_n_i32
            ElseIf imageName = "PurgeQmData" Then
                Return My.Resources.Purge_Data_16_n_i32
            ElseIf imageName = "SubmitToQM" Then
                Return My.Resources.Submit_Circuit_32_n_i32
            ElseIf imageName = "SubmitToQM_16" Then
                Return My.Resources.Submit_Circuit_16_n_i32
            ElseIf imageName = "QMCheckDesign" Then
                Return My.Resources.Check_Design_Status_16_n_i32
            ElseIf imageName = "StretchConn" Then
                Return My.Resources.Stretch_Connection_32_n_i32
            ElseIf imageName = "StretchConn_16" Then
                Return My.Resources.Stretch_Connection_16
            ElseIf imageName = "AutoConnect" Then
                Return My.Resources.Auto_Connect_32_n_i32
            ElseIf imageName = "AutoConnect_16" Then
                Return My.Resources.Auto_Connect_16_n_i32
            ElseIf imageName = "DeleteSymbol_16" Then
                Return My.Resources.Delete_Symbol_16_n_i32
            ElseIf imageName = "DeleteSymbol" Then
                Return My.Resources.DeleteSymbol
            ElseIf imageName = "MatchConProp" Then
                Return My.Resources.Match_Connection_Properties_32_n_i32
            ElseIf imageName = "MatchConProp_16" Then
                Return My.Resources.Match_Connection_Properties_16
            ElseIf imageName = "DataAcessSettings" Then
                Return My.Resources.Data_Access_Settings_32_n_i32
            ElseIf imageName = "DataAcessSettings_16" Then
                Return My.Resources.Data_Access_Settings_16_n_i32
            ElseIf imageName = "FPTSubscriptionInfo" Then
                Return My.Resources.Subscription_Information_16_n_i32
            ElseIf imageName = "DataLibrary" Then
                Return My.Resources.Component_Data_Available_16_n_i32
            ElseIf imageName = "TermsOfUsage" Then
                Return My.Resources.Terms_of_Usage_16_n_i32
            ElseIf imageName = "ContactInfo" Then
                Return My.Resources.Contact_Info_16_n_i32
            ElseIf imageName = "CheckStatus" Then
                Return My.Resources.Check_Design_Status_16_n_i32
            ElseIf imageName = "SolenoidList" Then
                Return My.Resources.Create_Solenoid_Actuation_Chart_16_n_i32
            ElseIf imageName = "SolenoidInfo" Then
                Return My.Resources.Edit_Solenoid_Info_32_n_i32
            ElseIf imageName = "SolenoidInfo_16" Then
                Return My.Resources.Edit_Solenoid_Info_16_n_i32
            ElseIf imageName = "UpdateProp" Then
                Return My.Resources.Update_Property_List_16_n_i32
            ElseIf imageName = "Help_2D" Then
                Return My.Resources.AutoCAD_Help_16_n_i32
            ElseIf imageName = "Help_CD" Then
                Return My.Resources.HyDraw_User_Manual_16_n_i32
            ElseIf imageName = "AddNewDispProp_16" Then
                Return My.Resources.Add_New_Properties_16_n_i32
            ElseIf imageName = "AddNewDispProp" Then
                Return My.Resources.Add_New_Properties_32_n_i32
            ElseIf imageName = "UnitConveter" Then
                Return My.Resources.Unit_Converter
            ElseIf imageName = "ERP_Interface_16_n_i32" Then
                Return My.Resources.ERPInterface
            ElseIf imageName = "ERPInterface32" Then
                Return My.Resources.ERPInterface32
            ElseIf imageName = "DesignNoteList" Then
                Return My.Resources.DesignNoteList
            ElseIf imageName = "DesignNoteShow" Then
                Return My.Resources.DesignNote_Hide
            ElseIf imageName = "InsertGaugePort" Then
                Return My.Resources.Insert_GaugePort
            ElseIf imageName = "InsertGaugePort_16" Then
                Return My.Resources.Insert_Gauge_Port_16_n_i32
            ElseIf imageName = "HosesList" Then
                Return My.Resources.Hose_List
            ElseIf imageName = "HosesList_16" Then
                Return My.Resources.Create_Hose_List_16_n_i32
            ElseIf imageName = "ReassignHoseID" Then
                Return My.Resources.Reassign_Hose_ID
            ElseIf imageName = "InsertTitleBlock" Then
                Return My.Resources.Insert_Title_Block_32_n_i32
            ElseIf imageName = "InsertTitleBlock_16" Then
                Return My.Resources.Insert_Title_Block_16_n_i32
            ElseIf imageName = "EditTitleBlock" Then
                Return My.Resources.Edit_Title_Properties_32_n_i32
            ElseIf imageName = "EditTitleBlock_16" Then
                Return My.Resources.Edit_Title_Properties_16_n_i32
            ElseIf imageName = "joinConnection_16" Then
                Return My.Resources.Merge_Connection_Line_16_n_i32
            ElseIf imageName = "joinConnection" Then
                Return My.Resources.Merge_Connection_Line_32_n_i32
            ElseIf imageName = "ConvertToHyDraw" Then
                Return My.Resources.Convert_to_HyDraw_32
            ElseIf imageName = "ConvertToHyDraw_16" Then
                Return My.Resources.Convert_to_HyDraw16
            ElseIf imageName = "QMSettings" Then
                Return My.Resources.HyDrawCAD2017_32
            ElseIf imageName = "HyDrawSchematicCheck_16" Then
                Return My.Resources.Schematic_Check_161
            ElseIf imageName = "HyDrawSchematicCheck_32" Then
                Return My.Resources.Schematic_Check___32
            ElseIf imageName = "UpdateDrawing_32" Then
                Return My.Resources.Update_Drawing_32
            ElseIf imageName = "UpdateDrawing_16" Then
                Return My.Resources.Update_Drawing_16
            ElseIf imageName = "InsertAOrificeDisc_32" Then
                Return My.Resources.Insert_Orifice_Disc_32
            ElseIf imageName = "InsertAOrificeDisc_16" Then
                Return My.Resources.Insert_Orifice_Disc_16
            ElseIf imageName = "HyDrawInsertJumpingReferance_16" Then
                Return My.Resources.Insert_Jumping_Reference
            ElseIf imageName = "FindJumpingReference" Then
                Return My.Resources.Find_Jumping_Reference
            ElseIf imageName = "EditJumpingReference" Then
                Return My.Resources.Edit_Jumping_Reference
            ElseIf imageName = "AddDisplayFormatLibrary" Then
                Return My.Resources.AddDisplayFormatLibrary_32_24_16
            ElseIf imageName = "AddSolenoidIDLibrary" Then
                Return My.Resources.AddSolenoidIDLibrary_32_24_16
            ElseIf imageName = "ISOBuildingBlocks" Then
                Return My.Resources.ISO_32
            ElseIf imageName = "Add_Symbol_Port_Library" Then
                Return My.Resources.Insert_Symbol_Port_32
            ElseIf imageName = "Edit_Symbol_Port" Then
                Return My.Resources.Edit_Symbol_Port_32
            ElseIf imageName = "InsPoint" Then
                Return My.Resources.Insertion_point_32
            ElseIf imageName = "Fluid" Then
                Return My.Resources.Fluid_Line_32
            ElseIf imageName = "DashedFluid" Then
                Return My.Resources.Dashed_Fluid_Line_32
            ElseIf imageName = "Universal" Then
                Return My.Resources.Universal_Line_32
            ElseIf imageName = "EnvelopeRibbon" Then
                Return My.Resources.Envelope_32
            Else
                Return My.Resources.HyDrawCAD2017_32
            End If
        Catch ex As System.Exception

        End Try
    End Function

    ''' <summary>
    ''' Builds the resource name from the first manifest resource name plus a dot and ImageName, so
    ''' the result depends on which name the assembly lists first. GetManifestResourceStream returns
    ''' Nothing for an unknown name, and an assembly without resources makes names(0) throw.
    ''' </summary>
    Protected Shared Function GetEmbeddedResourceStream(ByVal ImageName As String) As Stream

        Dim assembly As System.Reflection.Assembly
        assembly = System.Reflection.Assembly.GetExecutingAssembly()

        Dim names() As String
        names = assembly.GetManifestResourceNames()
        Return assembly.GetManifestResourceStream(names(0) + "." + ImageName)

    End Function
#End Region


#Region "Methods to change Connection Line Images"



    ''' <summary>
    ''' Draws a connection icon for a connection name. GetLineColor returns the OLE colour and
    ''' reports whether the pattern is dashed, which picks the dashed or the solid base icon; the
    ''' bitmap is then passed through ScaleImage. A colour of -1 leaves pic as Nothing before
    ''' ScaleImage. On an exception the Function returns Nothing, and LoadImage's Save call then
    ''' throws into LoadImage's fallback.
    ''' </summary>
    Private Function GetConnectionButtonImage(ByVal ButtonName As String) As Bitmap
        Try
            Dim pic As Bitmap = Nothing
            Dim ColorNumber As Integer
            Dim IsDash As Boolean = False
            ColorNumber = GetLineColor(ButtonName, IsDash)
            log("ColorNumber " & ColorNumber)
            If ColorNumber <> -1 Then
                If IsDash Then
                    log("IsDashLine")
                    pic = GetButtonImageforDASH(ColorNumber)
                Else
                    pic = GetButtonImage(ColorNumber)
                End If
            End If
            pic = ScaleImage(pic)
            Return pic
        Catch ex As System.Exception
            log("GetConButImage " & ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns the display name configured for a connection type. Example: for Line1 it returns the
    ''' ConnectionTypeName stored for Line1. It returns Line1 unchanged when the settings cannot be
    ''' loaded or the lookup throws.
    ''' </summary>
    Private Function GetUpdateLineCaption(ByVal LineName As String) As String
        Dim Result As String
        Try
            ''Reading from xml 
            ''Assigning to ribbonAt proper places

            Dim oUtil As ConnectionConfig = New ConnectionConfig
            Dim oConnData As Connections = oUtil.ConnectionLines
            Dim LineType As ConnectionType

            If oConnData Is Nothing Then
                Return LineName
            End If
            LineType = oConnData.ConnectionType(LineName)
            Result = LineType.ConnectionTypeName.ToString
        Catch ex As System.Exception
            Result = LineName
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Returns the OLE colour number for a connection and sets IsDashLine. The type is looked up by
    ''' the given name and, if that throws, by its internal name. ByLayer colours and patterns are
    ''' resolved from the connection's layer. The colour text is then parsed, and any pattern other
    ''' than Continuous counts as dashed. An exception anywhere returns the colour value reached so
    ''' far.
    ''' </summary>
    Private Function GetLineColor(ByVal LineName As String, ByRef IsDashLine As Boolean) As Integer
        ' 255 is 0x0000FF. OLE colours keep red in the lowest byte, so this default turns into
        ' pure red under ColorTranslator.FromOle.
        Dim ColorNumber As Integer = 255
        Try
            log("GetLineColor " & LineName)
            Dim LineColor As String
            Dim LinePattern As String
            IsDashLine = False
            ''Reading from xml 
            ''Assigning to ribbonAt proper places
            Dim oUtil As ConnectionConfig = New ConnectionConfig
            Dim oConnData As Connections = oUtil.ConnectionLines
            If oConnData Is Nothing Then
                LineColor = CStr(-1)
            Else
                Try
                    LineColor = oConnData.ConnectionType(LineName).ConnectionLineColor
                    LinePattern = oConnData.ConnectionType(LineName).LinePattern
                Catch ex As System.Exception
                    ' Second attempt: the name is treated as a display name and translated to its
                    ' internal name. LineName is replaced, so the ByLayer lookups below use the
                    ' same key.
                    Dim intrName As String = oConnData.InternalNameByName(LineName)
                    LineName = intrName
                    LinePattern = oConnData.ConnectionType(LineName).LinePattern
                    LineColor = oConnData.ConnectionType(intrName).ConnectionLineColor
                End Try
            End If

            log("GetLineColor LineColor " & LineColor)
            If LineColor.ToUpperInvariant = "ByLayer".ToUpperInvariant Then
                LineColor = CStr(GetColorByLayerFromLayersXData(oConnData.ConnectionType(LineName).Layer))
            End If
            ' GetLinePatternByLayer returns an empty string when no document is open. That is not
            ' CONTINUOUS, so the line is then treated as dashed.
            If LinePattern.ToUpperInvariant = "BYLAYER" Then
                LinePattern = GetLinePatternByLayer(oConnData.ConnectionType(LineName).Layer)
            End If

            ' Integer.TryParse sets ColorNumber to 0 when the text is not a number, so a
            ' non-numeric colour draws black. A numeric text such as 16711680 (0xFF0000) gives
            ' blue under OLE's byte order.
            Integer.TryParse(LineColor, ColorNumber)
            ' The comparison ignores case: Continuous and CONTINUOUS are solid, while any other
            ' linetype name marks the line dashed.
            If LinePattern.ToUpperInvariant <> "CONTINUOUS" Then
                IsDashLine = True
            End If

        Catch ex As System.Exception
            log(ex.Message)
        End Try
        Return ColorNumber
    End Function
    ''' <summary>
    ''' Returns the OLE colour of the named layer in the active drawing, matching the name
    ''' case-insensitively, and returns red when no document is open. A missing layer is created
    ''' with default properties in the same transaction, and its colour is returned. An error inside
    ''' the transaction aborts it and returns the colour reached so far. An error outside the
    ''' transaction makes the Function return 0.
    ''' </summary>
    Private Function GetColorByLayer(ByVal LayerName As String) As Integer
        Try
            Dim LayerColor As System.Drawing.Color = System.Drawing.Color.Red
            If Application.DocumentManager.MdiActiveDocument Is Nothing Then
                Return ColorTranslator.ToOle(LayerColor)
            End If


            Dim isLayerPresent As Boolean = False

            Dim db As Autodesk.AutoCAD.DatabaseServices.Database
            asdoc = Application.DocumentManager.MdiActiveDocument
            db = asdoc.Database
            Dim trans As Transaction = db.TransactionManager.StartTransaction()
            Dim layerTable As LayerTable
            Dim layerTblRecord As LayerTableRecord
            Try

                layerTable = DirectCast(trans.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)

                For Each layerId As ObjectId In layerTable
                    layerTblRecord = DirectCast(trans.GetObject(layerId, OpenMode.ForRead), LayerTableRecord)
                    If layerTblRecord.Name.ToUpperInvariant = LayerName.ToUpperInvariant Then
                        ' Color.ColorValue gives the layer colour as a System.Drawing.Color, which
                        ' ColorTranslator.ToOle later packs into an integer.
                        LayerColor = layerTblRecord.Color.ColorValue
                        isLayerPresent = True
                        Exit For
                    End If
                Next
                If isLayerPresent = False Then
                    ' UpgradeOpen switches the layer table from read to write mode, so the new
                    ' layer record can be added.
                    layerTable.UpgradeOpen()

                    layerTblRecord = New LayerTableRecord()
                    layerTblRecord.Name = LayerName
                    LayerColor = layerTblRecord.Color.ColorValue
                    layerTable.Add(layerTblRecord)
                    trans.AddNewlyCreatedDBObject(layerTblRecord, True)
                End If
                trans.Commit()
            Catch ex As System.Exception
                trans.Abort()

            Finally
                trans.Dispose()
            End Try

            Return ColorTranslator.ToOle(LayerColor)
        Catch ex As System.Exception

        End Try
    End Function
    ''' <summary>
    ''' Returns the linetype name of the named layer, matched case-insensitively and read through an
    ''' open-close transaction. Continuous is returned when the layer is not found or the read
    ''' fails, and an empty string when no document is open.
    ''' </summary>
    Private Function GetLinePatternByLayer(ByVal LayerName As String) As String
        Dim LayerColor As System.Drawing.Color = System.Drawing.Color.Red
        If Application.DocumentManager.MdiActiveDocument Is Nothing Then
            Return String.Empty
        End If
        Dim strLineType As String = "Continuous"

        Dim layerTable As LayerTable
        Dim layerTblRecord As LayerTableRecord
        Dim db As Autodesk.AutoCAD.DatabaseServices.Database
        asdoc = Application.DocumentManager.MdiActiveDocument
        db = asdoc.Database
        Dim trans As Transaction = db.TransactionManager.StartOpenCloseTransaction()
        Try
            layerTable = DirectCast(trans.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)

            For Each layerId As ObjectId In layerTable
                layerTblRecord = DirectCast(trans.GetObject(layerId, OpenMode.ForRead), LayerTableRecord)

                If layerTblRecord.Name.ToUpperInvariant = LayerName.ToUpperInvariant Then
                    Dim LineType As LinetypeTableRecord = DirectCast(trans.GetObject(layerTblRecord.LinetypeObjectId, OpenMode.ForRead), LinetypeTableRecord)
                    strLineType = LineType.Name
                    Exit For
                End If
            Next

            trans.Commit()
        Catch ex As System.Exception
            trans.Abort()

        Finally
            trans.Dispose()
        End Try

        Return strLineType
    End Function
    ''' <summary>
    ''' Loads Line.ico from the add-in's folder, copies it to a Bitmap and paints a solid bar in the
    ''' given OLE colour. The 18-by-8 rectangle starting at x −1, y 10 covers columns 0 to 16 and
    ''' rows 10 to 17 of the image. A missing or unreadable file is logged and the Function returns
    ''' Nothing.
    ''' </summary>
    Private Function GetButtonImage(ByVal ColorNumber As Integer) As Bitmap
        Try
            Dim newrec As Rectangle
            newrec = New Rectangle()
            Dim img As System.Drawing.Image = Nothing


            Dim ImagePath As String = My.Application.Info.DirectoryPath + "\Line.ico"
            img = System.Drawing.Image.FromFile(ImagePath)
            img.HorizontalResolution.Equals(256)
            img.VerticalResolution.Equals(256)
            Dim bmp As New Bitmap(img)
            Dim br As New SolidBrush(ColorTranslator.FromOle(ColorNumber))
            Dim g As Graphics = Graphics.FromImage(bmp)
            g.FillRectangle(br, -1, 10, 18, 8)
            g.Save()

            Return bmp
        Catch ex As System.Exception
            log("GetButtonImage " & ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Same drawing as GetButtonImage, but on Line-Dash.ico. It is used when the connection's
    ''' pattern is not Continuous, and it returns Nothing on failure without logging.
    ''' </summary>
    Private Function GetButtonImageforDASH(ByVal ColorNumber As Integer) As Bitmap
        Try
            Dim newrec As Rectangle
            newrec = New Rectangle()
            Dim img As System.Drawing.Image = Nothing


            Dim ImagePath As String = My.Application.Info.DirectoryPath + "\Line-Dash.ico"
            img = System.Drawing.Image.FromFile(ImagePath)
            img.HorizontalResolution.Equals(256)
            img.VerticalResolution.Equals(256)
            Dim bmp As New Bitmap(img)
            Dim br As New SolidBrush(ColorTranslator.FromOle(ColorNumber))
            Dim g As Graphics = Graphics.FromImage(bmp)
            g.FillRectangle(br, -1, 10, 18, 8)
            g.Save()

            Return bmp
        Catch ex As System.Exception

        End Try
    End Function

    ''' <summary>
    ''' Paints the same colour bar on Line.ico and converts the bitmap to an Icon through GetHicon.
    ''' It returns Nothing on failure.
    ''' </summary>
    Private Function GetLineIcon(ByVal ColorNumber As Integer) As System.Drawing.Icon
        Try
            Dim img As System.Drawing.Image = Nothing
            Dim ImagePath As String = My.Application.Info.DirectoryPath + "\Line.ico"
            img = System.Drawing.Image.FromFile(ImagePath)
            img.HorizontalResolution.Equals(256)
            img.VerticalResolution.Equals(256)
            Dim bmp As New Bitmap(img)
            Dim br As New SolidBrush(ColorTranslator.FromOle(ColorNumber))
            Dim g As Graphics = Graphics.FromImage(bmp)
            g.FillRectangle(br, -1, 10, 18, 8)
            g.Save()

            Dim oIco As Icon = Icon.FromHandle(bmp.GetHicon())

            Return oIco
        Catch ex As System.Exception

        End Try
    End Function
#End Region

    ''' <summary>
    ''' Records that the user has reached the ribbon, which stops the layout handler from
    ''' reselecting the session's start tab on later passes.
    ''' </summary>
    Private Sub ribCntrl_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles ribCntrl.MouseEnter
        LoadComplete = True
    End Sub
#Region "Load License Timer"
    ''' <summary>
    ''' Shared check run before licensed actions; it returns True only when CheckLicenseOnCommandRun
    ''' succeeds. CLSLicenseCheck has to exist. Any exception, including one from a Nothing checker,
    ''' is shown in a message box and returns False.
    ''' </summary>
    Public Shared Function LicenseCheck() As Boolean

        Try
            Dim ErrorMessage As String = String.Empty
            If CLSLicenseCheck.CheckLicenseOnCommandRun(ErrorMessage) = False Then
                Return False
            End If
            Return True


        Catch ex As System.Exception
            MsgBox(ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Renewal tick. System.Timers.Timer raises Elapsed on a thread-pool thread, so this runs off
    ''' AutoCAD's main thread. Each tick replaces CLSLicenseCheck with a new CLicenseCheck and runs
    ''' CheckLicenseInHyDraw for the current licence type. Exceptions are swallowed here.
    ''' </summary>
    Private Shared Sub oTimer_Elapsed(sender As Object, e As ElapsedEventArgs) Handles oTimer.Elapsed
        Try

            ''Sometimes the CLSLicenseCheck variable became Nothing and caused an unhandled exception
            If (CLSLicenseCheck IsNot Nothing) Then
                CLSLicenseCheck = Nothing
            End If
            CLSLicenseCheck = New CLicenseCheck()
            If CLSLicenseCheck.CheckLicenseInHyDraw(ClsCommonLicensing.oLicenseType) = True Then

            End If


        Catch ex As System.Exception

        End Try

    End Sub

    ''' <summary>
    ''' Borrow length in minutes; 300 minutes is five hours. AutoResetTimer derives the renewal
    ''' period from it.
    ''' </summary>
    Friend Const BorrowIntervalInMinutes As Integer = 300 ''At HyDraw Load time ,it will checkout license for 5 Hours (It is in Min) 
    ''' <summary>
    ''' Creates and starts a repeating timer whose period is 20 % of the borrow length less 10
    ''' seconds, in milliseconds. Example: 300 minutes gives (300 × 60 − 10) × 1000 × 0.2 =
    ''' 3,598,000 ms, about 59.97 minutes, so the licence is renewed roughly five times within one
    ''' borrow period. Because oTimer is a WithEvents field, passing it ByRef copies the new timer
    ''' back through the field's setter, which attaches oTimer_Elapsed.
    ''' </summary>
    Private Sub AutoResetTimer(ByRef ParamTimer As System.Timers.Timer, ByVal BorroIntervalInMin As Integer)
        ParamTimer = New System.Timers.Timer((BorroIntervalInMin * 60 - 10) * 1000 * 0.2)
        ParamTimer.AutoReset = True
        ParamTimer.Start()
    End Sub
    ''' <summary>
    ''' Checks out or confirms the licence at start-up and decides whether the renewal timer runs.
    ''' It disposes any earlier timer and defaults to StopTimer. It then tries, in order, an already
    ''' borrowed licence (timer on) and a borrowed SA licence (returned and re-borrowed, validation
    ''' message shown, no timer). Next it tries an existing licence, and failing that a fresh
    ''' checkout; in both cases the timer runs unless the model is MachineLocked. AutoResetTimer
    ''' starts the timer only for RestartTimer.
    ''' </summary>
    Private Function GetLicenseNSetTimer(ByVal servername As String) As Boolean

        Dim IsExpDateAvail As DateTime = DateTime.MinValue
        Dim strValidationMessage As String = Nothing
        Try
            Dim isLicenseBorrowed As Boolean = False
            Dim isSABorrowed As Boolean = False
            CLSLicenseCheck = New CLicenseCheck()

            If oTimer IsNot Nothing Then
                oTimer.Dispose()
                oTimer = Nothing
            End If
            ClsCommonLicensing.oTimerOptions = ClsCommonLicensing.TimerOptions.StopTimer
            If CLSLicenseCheck.CheckIfLicenseIsBorrowed(ClsCommonLicensing.oLicenseType) Then
                ClsCommonLicensing.oTimerOptions = ClsCommonLicensing.TimerOptions.RestartTimer
            Else
                If CLSLicenseCheck.CheckIfSALicenseIsBorrowed(ClsCommonLicensing.oLicenseType, IsExpDateAvail, strValidationMessage) Then
                    CLSLicenseCheck.ReturnAndBorrowSALicense(ClsCommonLicensing.oLicenseType, IsExpDateAvail, isLicenseBorrowed, isSABorrowed)
                    CLSLicenseCheck.ShowValidationMesageForSALicense(IsExpDateAvail, strValidationMessage)
                Else
                    If CLSLicenseCheck.CheckIfLicenseIsAlreadyExists(ClsCommonLicensing.oLicenseType) Then
                        If ClsCommonLicensing.oLicenseType <> ClsCommonLicensing.ClientLicensingModel.MachineLocked Then
                            ClsCommonLicensing.oTimerOptions = ClsCommonLicensing.TimerOptions.RestartTimer
                        End If
                    Else
                        Dim NewLicenseExist As Boolean = CLSLicenseCheck.CheckLicenseInHyDraw(ClsCommonLicensing.oLicenseType)
                        If NewLicenseExist Then
                            If ClsCommonLicensing.oLicenseType <> ClsCommonLicensing.ClientLicensingModel.MachineLocked Then
                                ClsCommonLicensing.oTimerOptions = ClsCommonLicensing.TimerOptions.RestartTimer
                            End If
                        End If
                    End If
                End If
            End If
            log("oLicenseType " & ClsCommonLicensing.oLicenseType.ToString)
            If ClsCommonLicensing.oTimerOptions = ClsCommonLicensing.TimerOptions.RestartTimer Then
                AutoResetTimer(oTimer, BorrowIntervalInMinutes)
            End If

        Catch ex As System.Exception
            log("SetTimer " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Returns the licence at shutdown only for the NetworkLocal model and only when it is not
    ''' borrowed, so a borrowed licence stays checked out. If returning fails, the method returns
    ''' False and keeps CLSLicenseCheck. In every other case, including exceptions and other
    ''' licensing models, it clears the checker and returns True.
    ''' </summary>
    Public Function ReleaseLicense() As Boolean
        Try
            If (ClsCommonLicensing.oLicenseType = ClsCommonLicensing.ClientLicensingModel.NetworkLocal) Then
                If CLSLicenseCheck.CheckIfLicenseIsBorrowed(ClsCommonLicensing.oLicenseType) = False Then
                    If CLSLicenseCheck.ReturnLicnese(ClsCommonLicensing.oLicenseType, True) = True Then

                        CLSLicenseCheck = Nothing
                    Else
                        Return False
                    End If
                End If
            End If
        Catch ex As System.Exception
        End Try
        CLSLicenseCheck = Nothing
        Return True
    End Function

#End Region

End Class
