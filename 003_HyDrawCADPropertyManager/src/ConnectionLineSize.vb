Imports HyDrawSystem
Imports System.Security.Cryptography
Imports VestLocalization
Imports System.Data
Imports VESTDataGridViewAutoFilter
Imports System.Xml
Imports HyDrawCAD2022_Utility
Imports System.ComponentModel
''' <summary>
''' Sizes a hydraulic connection line and writes the chosen library item back to the drawing. The
''' constructor fixes the connection, unit system and starting line kind. Load fills the unit
''' labels, prefills flow and pressure, and selects the line kind, which loads the property
''' templates and the library table. Each later edit to flow, velocity or pressure reruns
''' PopulateNominalSize, which derives a required inner diameter, filters and sorts library rows by
''' computed velocity and rated pressure, binds them and preselects the closest row. OK copies the
''' form values and the selected row into the connection, then stores them as XML in chunked xrecord
''' data on the line and its matching line inside one transaction.
''' </summary>
Public Class ConnectionLineSize
    Dim SaveDataToShape As Boolean = False
    Private mvrConnection As Connection
    Dim OpropGrid As Object
    ''' <summary>
    ''' Defaults to Imperial but the constructor always replaces it; it chooses the primary units,
    ''' the formula constants and the units of the library query.
    ''' </summary>
    Private CurntUnitType As Utilities.EnumUnitType = Utilities.EnumUnitType.Imperial
    ''' <summary>
    ''' Created first thing in Load and disposed in FormClosed, so it is valid only while the form
    ''' is open.
    ''' </summary>
    Private mvarConnectionLineData As HyDrawCAD_DataInterface.ConnectionLineData

    'To save from AutoCAD Properties Manager 
    Dim oSettings As HyDrawCAD2022_Utility.Settings
    ''' <summary>
    ''' Serves both as the resource key for the localized pipe caption and as the unlocalized
    ''' line-kind key passed to the library.
    ''' </summary>
    Const mvarPipe As String = "Pipe"
    Dim isPipe As Boolean = True
    ''' <summary>
    ''' Shared by all instances and assigned only through SetResourceManager.
    ''' </summary>
    Shared resManager As VestLocalization.ResManager
    ''' <summary>
    ''' Stays False until Load finishes, so the text-changed handlers skip the library search while
    ''' Load itself fills the text boxes.
    ''' </summary>
    Dim oIsLoad As Boolean = False
    ''' <summary>
    ''' Application type passed in by the caller and handed unchanged to the XML builder and to the
    ''' internal-property reader in OK.
    ''' </summary>
    Dim Application As String = String.Empty
    ''' <summary>
    ''' Holds the line kind the constructor chose, which may be a localized caption; once the combo
    ''' selection changes, SetLineTypeFromIndex replaces it with the key Pipe, Tube or Hose.
    ''' </summary>
    Dim oLineType As String = String.Empty
    ''' <summary>
    ''' Connection type read from the symbol in the constructor; OK uses it to look up the
    ''' connection's internal name and to build the XML.
    ''' </summary>
    Dim oConnectionType As String = String.Empty
    ''' <summary>
    ''' Model and design property templates for the selected line kind, refreshed on every combo
    ''' change; OK fills them from the form and the grid and adds them back to the connection.
    ''' </summary>
    Dim oModelData As HyDrawSystem.Properties = Nothing
    Dim oDesignData As HyDrawSystem.Properties = Nothing
    ''' <summary>
    ''' Evaluated when the instance is constructed, so OK writes to the document that was active
    ''' then, not whichever document is active when OK is pressed.
    ''' </summary>
    Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
    ''' <summary>
    ''' Key of the extension-dictionary entry and of the xdata application; the same name is the
    ''' first value of every buffer built by GetBufferFromString.
    ''' </summary>
    Public Const ConXdataAppName As String = "VESTHyDraw"
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' ByRef is not used to reassign anything; the form keeps this same Connection object and
    ''' changes its design, model and symbol data in OK.
    ''' </summary>
    Sub New(ByRef oConnection As Connection, ByVal UnitType As HyDrawCAD2022_Utility.Settings.EnumUnitType, ByVal AppType As String, ByVal ConnType As String)
        ' This call is required by the designer.
        InitializeComponent()
        CurntUnitType = UnitType
        mvrConnection = oConnection
        ' Needs resManager to be set already; while it is still Nothing this call throws and the
        ' form cannot be built.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        Application = AppType

        ' Connections with a Version internal property take their type from the symbol type and
        ' their line kind from ConnType, then from the saved ConnectorType setting, then from the
        ' localized pipe caption. All other connections take the type from the physical connection
        ' and always start as pipe.
        If mvrConnection.InternalProperties.PropertyExists("Version") Then
            oConnectionType = mvrConnection.Symbol.SymbolType.Value
            If ConnType <> "" Then
                oLineType = ConnType
            Else
                If My.Settings.ConnectorType <> "" Then
                    oLineType = My.Settings.ConnectorType
                Else
                    oLineType = resManager.GetString(mvarPipe)
                End If
            End If
        Else
            oConnectionType = mvrConnection.Symbol.PhysicalConnection.Value
            oLineType = resManager.GetString(mvarPipe)
        End If

    End Sub

    ''' <summary>
    ''' Releases the library interface however the form closes, by OK or Cancel; the null check and
    ''' the reset to Nothing stop a second close from disposing it twice.
    ''' </summary>
    Private Sub ConnectionLineSize_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If IsNothing(mvarConnectionLineData) = False Then
            mvarConnectionLineData.Dispose()
            mvarConnectionLineData = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The order of steps matters. The library interface must exist before the header and combo
    ''' code query it, and oIsLoad is set last so that the text assignments made here start no
    ''' search before the combo selection has loaded the data.
    ''' </summary>
    Private Sub ConnectionLineSize_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mvarConnectionLineData = New HyDrawCAD_DataInterface.ConnectionLineData
        Dim oUnit As HyDrawCAD2022_Utility.HyDrawUnits
        Dim PresUnit As String, FlowUnit As String, ExistingVelocityUnit As String
        Dim PreUnit As String
        Dim FloUnit As String
        Dim LenUnit As String
        Dim PresUnitString As String
        Dim FlowUnitString As String
        Dim LenUnitString As String

        ' A failure leaves oSettings as Nothing; the velocity handler then returns early and the
        ' velocity box stays empty.
        Try
            oSettings = HyDrawCAD2022_Utility.CUtility.ReadData(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)
        Catch ex As Exception
        End Try
        ' Setting either radio raises CheckedChanged, which fills the velocity box from the
        ' settings when they were read.
        If My.Settings.LastUsedPressureLine = True Then
            RadPressureLine.Checked = True
        Else
            RadReturnLine.Checked = True
        End If
        ' Records the connection's current model property names, so the first library query has a
        ' column list before the combo selection replaces it.
        If oLineType <> "" Then
            PopulateDGVColumns(mvrConnection.ModelData)
        End If

        ' Any failure in the nested velocity-unit lookup is swallowed; the empty result then falls
        ' back to ft/s or m/s below.
        oUnit = New HyDrawCAD2022_Utility.HyDrawUnits(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, False)
        ExistingVelocityUnit = String.Empty
        Try
            If oUnit.Categories.UnitCategoryExist("Velocity") = True Then
                'Need to show CAD unit string, so added this method
                If CurntUnitType = Utilities.EnumUnitType.Imperial Then
                    ExistingVelocityUnit = oUnit.Categories.UnitByInternalName("Velocity").UnitByInternalName(oUnit.Categories.UnitByInternalName("Velocity").PrimaryUnitImperial).DisplayName
                Else
                    ExistingVelocityUnit = oUnit.Categories.UnitByInternalName("Velocity").UnitByInternalName(oUnit.Categories.UnitByInternalName("Velocity").PrimaryUnitMetric).DisplayName
                End If
            End If
        Catch ex As Exception
        End Try
        If ExistingVelocityUnit = String.Empty Then
            If CurntUnitType = Utilities.EnumUnitType.Imperial Then
                ExistingVelocityUnit = "ft/s"
            Else
                ExistingVelocityUnit = "m/s"
            End If
        End If

        lblvelocity.Text = lblvelocity.Text & " {" & ExistingVelocityUnit & "}"
        ' Adds the unit to a grid column keyed by the localized Velocity name, but only when such
        ' a column is present at this point.
        If Me.DGVSearchResults.Columns.Contains(resManager.GetString("Velocity")) = True Then
            Me.DGVSearchResults.Columns(resManager.GetString("Velocity")).HeaderText = Me.DGVSearchResults.Columns(resManager.GetString("Velocity")).HeaderText & " {" & ExistingVelocityUnit & "}"
        End If

        If CurntUnitType = Utilities.EnumUnitType.Imperial Then
            PresUnit = oUnit.Categories.UnitByInternalName("Pressure").PrimaryUnitImperial
            FlowUnit = oUnit.Categories.UnitByInternalName("Flow").PrimaryUnitImperial
            ' ExistingVelocityUnit is reused here to hold the internal name of the primary length
            ' unit, which the next block turns into a display name for the inner-diameter label.
            ExistingVelocityUnit = oUnit.Categories.UnitByInternalName("Length").PrimaryUnitImperial
        Else
            PresUnit = oUnit.Categories.UnitByInternalName("Pressure").PrimaryUnitMetric
            FlowUnit = oUnit.Categories.UnitByInternalName("Flow").PrimaryUnitMetric
            ExistingVelocityUnit = oUnit.Categories.UnitByInternalName("Length").PrimaryUnitMetric
        End If
        ' If any lookup throws, the remaining display names stay Nothing; in Visual Basic Nothing
        ' compares equal to String.Empty, so the matching label keeps its plain text.
        Try
            PreUnit = oUnit.Categories.UnitByInternalName("Pressure").UnitByInternalName(PresUnit).DisplayName
            FloUnit = oUnit.Categories.UnitByInternalName("Flow").UnitByInternalName(FlowUnit).DisplayName
            LenUnit = oUnit.Categories.UnitByInternalName("Length").UnitByInternalName(ExistingVelocityUnit).DisplayName
        Catch ex As Exception
        End Try
        oUnit = Nothing

        If FloUnit <> String.Empty Then lblFlow.Text = lblFlow.Text & " {" & FloUnit & "}"
        If LenUnit <> String.Empty Then lblID.Text = lblID.Text & " {" & LenUnit & "}"
        If PreUnit <> String.Empty Then lblPressure.Text = lblPressure.Text & " {" & PreUnit & "}"
        ' The grid may still have no columns here, and then the loop inside does nothing.
        Call AddUnitStringToColumnHeaderText()

        Try

            ' Replaces the designer items with localized captions in the order pipe, tube, hose;
            ' SetLineTypeFromIndex relies on that order to map the selected index back to a
            ' library key.
            Me.cmbLineType.Items.Clear()
            Me.cmbLineType.Items.Add(resManager.GetString(mvarPipe))
            Me.cmbLineType.Items.Add(resManager.GetString("Tube"))
            Me.cmbLineType.Items.Add(resManager.GetString("Hose"))
        Catch ex As Exception
        End Try

        ' Prefills flow and pressure from the connection's existing design data; oIsLoad is still
        ' False, so no search runs yet.
        If Me.mvrConnection.DesignData.PropertyExists("DesignFlow") Then
            TxtFlow.Text = mvrConnection.DesignData("DesignFlow").Value
        End If
        If Me.mvrConnection.DesignData.PropertyExists("DesignPressure") Then
            TxtPressure.Text = mvrConnection.DesignData("DesignPressure").Value
        End If

        ' Called directly because setting a radio to the state it already has raises no event, and
        ' the velocity box would otherwise stay empty.
        RadPressureLine_CheckedChanged(Nothing, Nothing)
        ' On a drop-down list, assigning Text selects the matching item, which raises
        ' SelectedIndexChanged and loads the templates and the library table; if no item matches,
        ' no selection is made and nothing is loaded.
        cmbLineType.Text = oLineType
        oIsLoad = True
    End Sub
    ''' <summary>
    ''' Looks up each grid column's name as an internal name in the category table and appends that
    ''' category's primary display unit in braces. A column with no matching row gets category 0,
    ''' for which GetUnit returns an empty string, so its header is left alone. For example, a
    ''' column named OD whose category resolves to the display unit U ends up as 'OD {U}', or as its
    ''' own header text followed by ' {U}' when a header was already set.
    ''' </summary>
    Private Sub AddUnitStringToColumnHeaderText()
        Dim dTable As DataTable
        dTable = mvarConnectionLineData.GetUnitCategorywithInternalName()

        For IntCounter As Integer = 0 To Me.DGVSearchResults.ColumnCount - 1
            Try
                Dim LabelString As String
                Dim UnitString As String
                Dim oTempRow As DataRow()
                Dim category As Integer
                LabelString = Me.DGVSearchResults.Columns(IntCounter).Name
                ' Single quotes are doubled so a name that contains one cannot break the
                ' DataTable.Select filter expression.
                oTempRow = dTable.Select("InternalName='" & LabelString.Replace("'", "''") & "'")
                If oTempRow.Length > 0 Then
                    category = oTempRow(0)("UnitCategory")
                Else
                    category = 0
                End If
                UnitString = GetUnit(category, True, CurntUnitType)

                ' An empty header is first filled with the column name, so the unit suffix is
                ' never appended to nothing.
                If LabelString <> String.Empty And Me.DGVSearchResults.Columns(IntCounter).HeaderText = "" Then
                    Me.DGVSearchResults.Columns(IntCounter).HeaderText = LabelString
                End If

                If UnitString <> String.Empty Then
                    Me.DGVSearchResults.Columns(IntCounter).HeaderText = Me.DGVSearchResults.Columns(IntCounter).HeaderText & " {" & UnitString.Trim & "}"
                    ' For the inner-diameter column, the label above the read-only box is rebuilt
                    ' with the same unit so the two agree.
                    If Me.DGVSearchResults.Columns(IntCounter).Name = resManager.GetString("InnerDiameter") Then
                        Me.lblID.Text = resManager.GetString("InnerDiameter") & "{" & UnitString.Trim & "}"
                    End If
                End If
            Catch ex As Exception
            End Try
        Next
    End Sub


    ''' <summary>
    ''' Returns the display name of the primary or alternate unit of a category for the given unit
    ''' system. Category IDs of zero or less return an empty string without touching the unit
    ''' tables, and a failed name lookup also leaves the result empty. Each call builds a new unit
    ''' table for the active document.
    ''' </summary>
    Function GetUnit(ByVal CategoryID As Integer, ByVal IsPrimaryUnit As Boolean, ByVal UnitType As Utilities.EnumUnitType) As String
        If CategoryID > 0 Then

            Dim oUnit As HyDrawCAD2022_Utility.HyDrawUnits

            Dim oUnitCategory As HyDrawCAD2022_Utility.HyDrawUnits.UnitCategory

            Dim PrimaryUnit As String
            Dim SecondaryUnit As String
            Dim PrimaryDislpayUnit As String = String.Empty
            Dim SecondaryDislpayUnit As String = String.Empty
            oUnit = New HyDrawCAD2022_Utility.HyDrawUnits(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, False)
            oUnitCategory = oUnit.Categories.UnitCategory(CategoryID)
            If UnitType = Utilities.EnumUnitType.Imperial Then
                PrimaryUnit = oUnitCategory.PrimaryUnitImperial
                SecondaryUnit = oUnitCategory.AlternateUnitImperial
            Else
                PrimaryUnit = oUnitCategory.PrimaryUnitMetric
                SecondaryUnit = oUnitCategory.AlternateUnitMetric
            End If
            Dim oUnitClass As New HyDraw_UnitConverter.HyDrawUnit

            Try
                PrimaryDislpayUnit = oUnitCategory.UnitByInternalName(PrimaryUnit).DisplayName
                SecondaryDislpayUnit = oUnitCategory.UnitByInternalName(SecondaryUnit).DisplayName
            Catch ex As Exception
            End Try
            oUnitClass = Nothing
            If IsPrimaryUnit Then Return PrimaryDislpayUnit
            Return SecondaryDislpayUnit
        Else
            Return String.Empty
        End If
    End Function
    ''' <summary>
    ''' Changes nothing on the drawing unless a grid row is current; the grid's CurrentCellChanged
    ''' handler also disables OK whenever there is none.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        If Me.DGVSearchResults.CurrentRow Is Nothing Then
            Dim strString As String
            strString = resManager.GetString("SelectA") & "Pipe."
            If isPipe = False Then
                strString = resManager.GetString("SelectAPipe")
            End If
            MsgBox(strString, MsgBoxStyle.OkOnly, Me.Text)
        Else
            ' The connection's design data is rebuilt from the template of the selected line kind.
            ' Only DesignFlow, DesignVelocity and DesignPressure take form values, and an empty
            ' box keeps the template's value.
            mvrConnection.DesignData.Clear()
            For Each DesignSpec As HyDrawSystem.PropertySpec In oDesignData
                If DesignSpec.InternalName = "DesignFlow" Then
                    If TxtFlow.Text <> "" Then
                        DesignSpec.Value = TxtFlow.Text
                    End If
                ElseIf DesignSpec.InternalName = "DesignVelocity" Then
                    If TxtVelocity.Text <> "" Then
                        DesignSpec.Value = TxtVelocity.Text
                    End If

                ElseIf DesignSpec.InternalName = "DesignPressure" Then
                    If TxtPressure.Text <> "" Then
                        DesignSpec.Value = TxtPressure.Text
                    End If

                End If
                mvrConnection.DesignData.AddProperty(DesignSpec)
            Next


            ' Model data is rebuilt the same way. LineType takes the combo text, and any property
            ' with a same-named grid column takes that cell from the current row. A DBNull cell,
            ' or a property with no column, keeps the template value.
            mvrConnection.ModelData.Clear()
            Dim intRow As Integer = Me.DGVSearchResults.CurrentRow.Index
            Dim value As Object = New Object
            For Each ModelSpec As HyDrawSystem.PropertySpec In oModelData
                If ModelSpec.InternalName = "LineType" Then
                    ModelSpec.Value = cmbLineType.Text.Trim
                Else
                    If Me.DGVSearchResults.Columns.Contains(ModelSpec.InternalName) = True Then
                        value = Me.DGVSearchResults.Rows(intRow).Cells(ModelSpec.InternalName).Value
                        If Not IsDBNull(value) Then
                            ModelSpec.Value = value.ToString
                        End If
                    End If
                End If

                mvrConnection.ModelData.AddProperty(ModelSpec)
            Next
            Dim oCompProp As New HyDrawCAD_Connections.ConnectionProperties(acDoc)
            Dim SymbProp As New HyDrawCAD_InsertSymbol.SymbolProperty(acDoc)
            Dim DisplayTextSize As Double = oSettings.DisplayTextSize


            ' Resolves the connection type to the library's internal name, which the XML builder
            ' needs along with the type itself.
            Dim internalname As String = mvarConnectionLineData.GetConnectionInternalName(oConnectionType)
            ' Every drawing change below happens inside this one transaction. Any exception aborts
            ' all of it; the error is shown and the dialog stays open.
            Dim oDBTransaction As Autodesk.AutoCAD.DatabaseServices.Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try

                Dim strID As String = mvrConnection.Symbol.ShapeID
                ' The handle is resolved in a short transaction of its own; because the result is
                ' assigned to a Polyline, a non-polyline entity throws here and aborts the update.
                Dim oEnt As Autodesk.AutoCAD.DatabaseServices.Polyline = GetEntityFromHandle(strID)

                Dim ItemID As String = oCompProp.GetPropValue(oDBTransaction, oEnt, "ItemID", "InternalProperties")
                Dim lineType As String = oCompProp.GetPropValue(oDBTransaction, oEnt, "ConnectorType", "InternalProperties")
                ' The XML carries both templates, the unit system, the connection and the line
                ' kind. Once the combo has changed, oLineType holds the unlocalized key, so it is
                ' translated here.
                Dim xmlstr As String = oCompProp.GetXmlString(oConnectionType, internalname, Application, oModelData, oDesignData, CurntUnitType, mvrConnection, resManager.GetString(oLineType), ItemID, lineType)
                ' Packs the XML into the chunked buffer that AddXRecordData stores;
                ' GetStrFromBuffer turns such a buffer back into the string.
                Dim resBuffer As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = GetBufferFromString(xmlstr, ConXdataAppName)
                ' Without a Version entry, the internal properties are replaced by those parsed
                ' from the new XML, and the symbol type and physical connection are then taken
                ' from them. With a Version entry, only the physical connection is set to the
                ' combo text.
                If mvrConnection.InternalProperties.PropertyExists("Version") = False Then
                    Dim xmldoc As New XmlDocument
                    xmldoc.LoadXml(xmlstr)
                    Dim DisplayLegendString As String = String.Empty
                    ' Looks only at the children of the document's first node and stops at the
                    ' first InternalProperties element; if there is none, the internal properties
                    ' stay as they were.
                    If xmldoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                        For intCounter As Integer = 0 To xmldoc.ChildNodes.Item(0).ChildNodes.Count - 1
                            If xmldoc.ChildNodes.Item(0).ChildNodes.Item(intCounter).Name = "InternalProperties" Then
                                mvrConnection.InternalProperties = oCompProp.GetInternalPropertyDataFromXMLNode(xmldoc.ChildNodes.Item(0).ChildNodes.Item(intCounter), Application, DisplayLegendString)
                                Exit For
                            End If
                        Next
                    End If

                    ' These two lookups need the parsed internal properties to contain Connection
                    ' and ConnectionType.
                    mvrConnection.Symbol.SymbolType = mvrConnection.InternalProperties("Connection")
                    mvrConnection.Symbol.PhysicalConnection = mvrConnection.InternalProperties("ConnectionType")
                Else
                    If mvrConnection.Symbol.PhysicalConnection.Value <> cmbLineType.Text.Trim Then
                        mvrConnection.Symbol.PhysicalConnection.Value = cmbLineType.Text.Trim
                    End If
                End If
                ' Writes the buffer to the line's extension dictionary, replacing an existing
                ' entry or creating a new one.
                AddXRecordData(oDBTransaction, oEnt, resBuffer)

                'save the xdata on the matching expander line too
                Dim oMatchingLine As Autodesk.AutoCAD.DatabaseServices.Polyline
                ' The matching line gets an identical copy of the buffer so both lines carry the
                ' same data, and its system is refreshed separately.
                oMatchingLine = HyDrawCAD_Connections.ConnectionProperties.FindMatchingHandle(oEnt.ObjectId)
                If oMatchingLine.ObjectId.IsNull = False Then
                    AddXRecordData(oDBTransaction, oMatchingLine, resBuffer)
                    Call HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(oMatchingLine.ObjectId)
                End If

                ' Display properties are cleared first and rebuilt only when display data was
                ' loaded for the line kind; without that data the connection ends up with none.
                mvrConnection.Symbol.DisplayProperties.Clear()
                Dim strTextString As String = String.Empty

                If IsNothing(oDisplayData) = False Then
                    ' A local instance that shadows the field of the same name is created for
                    ' SaveDisplayProperties and disposed right after, leaving the form's own
                    ' instance untouched.
                    Dim mvarConnectionLineData As New HyDrawCAD_DataInterface.ConnectionLineData
                    oCompProp.SaveDisplayProperties(oEnt, oLineType, mvarConnectionLineData)
                    ' Column 1 of each display-data row holds the property name; its text is shown
                    ' or hidden on the entity according to IsPropertyVisible.
                    For intDisplay As Integer = 0 To oDisplayData.Rows.Count - 1
                        Dim AttPropertyVisible As Boolean
                        AttPropertyVisible = oCompProp.IsPropertyVisible(oEnt, oDisplayData.Rows(intDisplay)(1))
                        oCompProp.ShowHideDisplayText(oEnt, oDisplayData.Rows(intDisplay)(1).ToString, AttPropertyVisible)
                    Next
                    mvarConnectionLineData.Dispose()
                    mvarConnectionLineData = Nothing
                    ' The entity's display properties are read back after the show and hide pass,
                    ' so the connection holds what is now on the drawing.
                    Dim oDisplayProp As HyDrawSystem.DisplayProperties = oCompProp.ReadDisplayProperties(oEnt)
                    Dim oProp As HyDrawSystem.DisplayPropertySpec
                    For Each oProp In oDisplayProp
                        mvrConnection.Symbol.DisplayProperties.Add(oProp)
                    Next
                    oDisplayProp = Nothing
                    oProp = Nothing
                End If
                HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(oEnt.ObjectId)
                oDBTransaction.Commit()
            Catch ex As Exception
                oDBTransaction.Abort()
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Text)
                Exit Sub
            Finally
                oDBTransaction.Dispose()
                oCompProp = Nothing
                SymbProp = Nothing

            End Try

            ' Runs once the drawing is updated: the last-used line and connector type are saved and
            ' the dialog closes with OK.
            If RadPressureLine.Checked = True Then
                My.Settings.LastUsedPressureLine = True
            Else
                My.Settings.LastUsedPressureLine = False
            End If
            ' The combo text saved here is what the next constructor picks up when no connector
            ' type is passed in.
            My.Settings.ConnectorType = cmbLineType.Text
            Me.DialogResult = Windows.Forms.DialogResult.OK

            My.Settings.Save()
            Me.Close()


        End If


    End Sub


    ''' <summary>
    ''' Returns the data of the entity's ConXdataAppName xrecord, or Nothing when the entity has no
    ''' extension dictionary, the entry is missing or anything else fails. The caller's transaction
    ''' must be open.
    ''' </summary>
    Private Function GetXRecordData(ByVal Trans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal oEntity As Autodesk.AutoCAD.DatabaseServices.Entity) As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        Try
            Dim oDict As Autodesk.AutoCAD.DatabaseServices.DBDictionary
            If oEntity.ExtensionDictionary.IsNull Then Return Nothing


            oDict = Trans.GetObject(oEntity.ExtensionDictionary, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            Try
                Dim DataID As Autodesk.AutoCAD.DatabaseServices.ObjectId = oDict.GetAt(ConXdataAppName)
                Dim xrecOut As Autodesk.AutoCAD.DatabaseServices.Xrecord = Trans.GetObject(DataID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                Return xrecOut.Data
            Catch ex As Exception
                Return Nothing
            End Try
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Decodes as UTF-8, the same encoding GetBufferFromString uses.
    ''' </summary>
    Private Function ByteArrayToStr(ByVal dBytes() As Byte) As String
        Dim UTF As New System.Text.UTF8Encoding()
        ByteArrayToStr = UTF.GetString(dBytes)
    End Function
    ''' <summary>
    ''' Rebuilds the string from a buffer made by GetBufferFromString. The application-name value is
    ''' skipped, the binary chunks (type code 1004) are appended in order, and the joined bytes are
    ''' decoded. A Nothing buffer, or one without binary chunks, gives an empty string. For example,
    ''' chunks of 127, 127 and 46 bytes grow FullByte to 127, then 254 and finally 300 bytes.
    ''' </summary>
    Friend Function GetStrFromBuffer(ByVal myResBuffer As Autodesk.AutoCAD.DatabaseServices.ResultBuffer) As String
        If IsNothing(myResBuffer) = True Then
            Return String.Empty
        End If
        Dim oByte() As Byte
        Dim FullByte() As Byte
        Dim icounter As Integer = 1
        Dim currentOffset As Integer
        Dim newOffset As Integer
        Dim strProp As String
        strProp = String.Empty
        Dim oEnum As Autodesk.AutoCAD.DatabaseServices.ResultBufferEnumerator = myResBuffer.GetEnumerator()
        While (oEnum.MoveNext())
            Dim oTyped As Autodesk.AutoCAD.DatabaseServices.TypedValue = oEnum.Current()
            Try
                If oTyped.TypeCode = 1004 Then
                    oByte = oTyped.Value
                    ' icounter only marks the first chunk, which starts at offset 0 because
                    ' FullByte is still Nothing and has no length to read.
                    If icounter = 1 Then
                        currentOffset = 0
                        icounter = 2
                    Else
                        currentOffset = FullByte.Length
                        icounter = icounter + 1
                    End If
                    newOffset = currentOffset + oByte.Length - 1
                    ' ReDim takes the upper bound, hence the minus one; Preserve keeps the bytes
                    ' already copied.
                    ReDim Preserve FullByte(newOffset)
                    oByte.CopyTo(FullByte, currentOffset)
                End If
            Catch ex As Exception
            End Try
        End While
        If IsNothing(FullByte) = False Then
            strProp = ByteArrayToStr(FullByte)
        End If
        Return strProp
    End Function
    ''' <summary>
    ''' Reads the entity's xdata, not its xrecord, for ConXdataAppName, parses it as XML and returns
    ''' the Text attribute of the first DisplayText element, matching the attribute name without
    ''' regard to case. Missing xdata, no DisplayText element, no such attribute or any parse error
    ''' all give an empty string.
    ''' </summary>
    Friend Function GetDisplayTextHandle(ByVal acEnt As Autodesk.AutoCAD.DatabaseServices.Polyline) As String
        Dim resBuffer As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        Try
            Dim SearchPropertyName As String = "Text"
            resBuffer = acEnt.GetXDataForApplication(ConXdataAppName)
            If IsNothing(resBuffer) = False Then
                Dim XmlValue As String = GetStrFromBuffer(resBuffer)
                Dim xdoc As XDocument = XDocument.Parse(XmlValue)
                Dim DisplayTextEle As XElement = (From el In xdoc.Descendants("DisplayText") Select el).ElementAtOrDefault(0)
                If IsNothing(DisplayTextEle) = True Then
                    Return String.Empty
                End If
                For Each Att As XAttribute In DisplayTextEle.Attributes

                    If Att.Name.LocalName.ToUpperInvariant = SearchPropertyName.ToUpperInvariant Then
                        Return Att.Value
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function
    ''' <summary>
    ''' A blank handle gives a null ObjectId straight away; an unparsable or unknown handle also
    ''' comes back as a null ObjectId because the exception is caught.
    ''' </summary>
    Friend Function GetObjectIDFromHandle(ByVal ObjectHandle As String) As Autodesk.AutoCAD.DatabaseServices.ObjectId
        If ObjectHandle.Trim = String.Empty Then
            Return New Autodesk.AutoCAD.DatabaseServices.ObjectId
        End If
        Dim objID As Autodesk.AutoCAD.DatabaseServices.ObjectId
        Dim Ierror As Integer

        Try

            objID = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, New Autodesk.AutoCAD.DatabaseServices.Handle(ObjectHandle), Ierror)
        Catch ex As Exception
            objID = New Autodesk.AutoCAD.DatabaseServices.ObjectId
        End Try
        Return objID

    End Function
    ''' <summary>
    ''' Opens the entity for read in a transaction of its own and commits it; on any failure, such
    ''' as an unknown handle, it aborts and returns Nothing.
    ''' </summary>
    Private Function GetEntityFromHandle(ByVal EntityHandleValue As String) As Autodesk.AutoCAD.DatabaseServices.Entity
        Dim NewEntityObjId As Autodesk.AutoCAD.DatabaseServices.ObjectId
        Dim ierror As Integer
        NewEntityObjId = acDoc.Database.GetObjectId(False, New Autodesk.AutoCAD.DatabaseServices.Handle(EntityHandleValue), ierror)
        Dim acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction
        acTrans = acDoc.Database.TransactionManager.StartTransaction
        Try
            Dim ent As Autodesk.AutoCAD.DatabaseServices.Entity

            ent = acTrans.GetObject(NewEntityObjId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

            acTrans.Commit()

            Return ent
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Shared, so it can be called without a form instance. The caller's transaction must be open,
    ''' since a new xrecord is added to it. The entity is upgraded to write only when an extension
    ''' dictionary has to be created, then downgraded again. GetAt throwing for a missing key is
    ''' what sends control to the branch that creates the xrecord; any other failure is swallowed,
    ''' so the caller cannot tell whether the write happened.
    ''' </summary>
    Friend Shared Sub AddXRecordData(ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal acEntity As Autodesk.AutoCAD.DatabaseServices.Entity, ByVal BufferIn As Autodesk.AutoCAD.DatabaseServices.ResultBuffer)
        Try
            Dim acDicT As Autodesk.AutoCAD.DatabaseServices.DBDictionary

            If acEntity.ExtensionDictionary.IsNull = True Then
                acEntity.UpgradeOpen()
                acEntity.CreateExtensionDictionary()
                acEntity.DowngradeOpen()
            End If

            acDicT = acTrans.GetObject(acEntity.ExtensionDictionary, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            Dim resBuffer As Autodesk.AutoCAD.DatabaseServices.Xrecord
            Try
                ' An existing entry is overwritten in place, so pressing OK again keeps a single
                ' xrecord instead of adding more.
                Dim DataID As Autodesk.AutoCAD.DatabaseServices.ObjectId = acDicT.GetAt(ConXdataAppName)
                resBuffer = acTrans.GetObject(DataID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                resBuffer.UpgradeOpen()
                resBuffer.Data = BufferIn
                resBuffer.DowngradeOpen()
            Catch ex As Exception
                resBuffer = New Autodesk.AutoCAD.DatabaseServices.Xrecord
                resBuffer.Data = BufferIn
                acDicT.UpgradeOpen()
                acDicT.SetAt(ConXdataAppName, resBuffer)
                acDicT.DowngradeOpen()
                acTrans.AddNewlyCreatedDBObject(resBuffer, True)
            End Try

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Splits the UTF-8 bytes into binary chunks of at most 127 bytes behind a leading
    ''' application-name value (code 1001). Visual Basic's / gives a fractional bound that the For
    ''' loop rounds, and the intAddVal checks stop an extra pass from adding an empty chunk. For 300
    ''' bytes the bound is 299 / 127 ≈ 2.35, rounded to 2, so three passes add 127, 127 and 46
    ''' bytes. An empty string adds no chunk at all.
    ''' </summary>
    Friend Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As Autodesk.AutoCAD.DatabaseServices.ResultBuffer

        Dim rBuffer As New Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        rBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, AppName))
        Dim UTF As New System.Text.UTF8Encoding()
        Dim oTempByte() As Byte
        Dim code() As Byte
        ReDim code(126)
        Dim intAddVal As Integer = 0

        oTempByte = UTF.GetBytes(Str)

        For i As Integer = 0 To ((oTempByte.Length - 1) / 127)
            If intAddVal < oTempByte.Length - 127 Then
                Array.Copy(oTempByte, intAddVal, code, 0, 127)
                rBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1004, code))
                intAddVal = intAddVal + 127
            Else
                If intAddVal < oTempByte.Length Then
                    Dim bSizeLeftVal As Integer = oTempByte.Length - intAddVal
                    ReDim code(bSizeLeftVal - 1)
                    Array.Copy(oTempByte, intAddVal, code, 0, bSizeLeftVal)
                    rBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1004, code))
                    intAddVal = intAddVal + 127
                End If
            End If
        Next

        Return rBuffer
    End Function

    ''' <summary>
    ''' Handles both radios. Each change puts the pressure-line or return-line velocity from the
    ''' settings into the velocity box, whose TextChanged then reruns the search once Load is done.
    ''' Without settings the box is left as it was.
    ''' </summary>
    Private Sub RadPressureLine_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadPressureLine.CheckedChanged, RadReturnLine.CheckedChanged
        If IsNothing(oSettings) Then Return
        If RadPressureLine.Checked = True Then
            TxtVelocity.Text = oSettings.PressureLineVelocity
        Else
            TxtVelocity.Text = oSettings.ReturnLineVelocity
        End If
    End Sub
    ''' <summary>
    ''' Maps the combo index to the library key: 0 is pipe, 1 is tube, and any other index,
    ''' including -1 for no selection, is hose.
    ''' </summary>
    Private Sub SetLineTypeFromIndex(ByVal Index As Integer)
        If Index = 0 Then
            oLineType = mvarPipe
        ElseIf Index = 1 Then
            oLineType = "Tube"
        Else
            oLineType = "Hose"

        End If
    End Sub

    ''' <summary>
    ''' Display-property rows for the selected line kind, which OK uses to show or hide text on the
    ''' entity.
    ''' </summary>
    Private oDisplayData As DataTable
    ''' <summary>
    ''' Internal names of the model properties, passed to SelectPipeOrTube as the columns to fetch.
    ''' </summary>
    Dim oPropererties() As String
    ''' <summary>
    ''' Library rows for the selected line kind. PopulateNominalSize adds CurRowTPID and Velocity
    ''' columns to it in place and rewrites their values on each run.
    ''' </summary>
    Private ResultTable As DataTable = Nothing
    Private VelocityUnit As String = ""
    ''' <summary>
    ''' On each line-kind change the grid is cleared, the three property templates are fetched for
    ''' the new kind, the column list is rebuilt, the whole library table for that kind is loaded,
    ''' and the search runs against the current form values. A failed query leaves the previous
    ''' ResultTable in place.
    ''' </summary>
    Private Sub cmbLineType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLineType.SelectedIndexChanged
        ' The caption is the localized name followed by an s, so Hose becomes Hoses.
        GroupLine2.Caption = cmbLineType.Text & "s"
        lblResultStatus.Text = resManager.GetString("ThereIsNo") & " " & cmbLineType.Text & " " & resManager.GetString("DataInLibraryToDisplay")
        SetLineTypeFromIndex(cmbLineType.SelectedIndex)
        Try
            If oLineType <> "" Then
                Me.DGVSearchResults.Columns.Clear()
                oModelData = mvarConnectionLineData.GetModelPropertiesForPhysicalConnectionChanged(CurntUnitType, oLineType)
                oDesignData = mvarConnectionLineData.GetDesignPropertiesForPhysicalConnectionChanged(CurntUnitType, oLineType)
                oDisplayData = mvarConnectionLineData.GetDisplayPropertiesForPhysicalConnectionChanged(oLineType)
                PopulateDGVColumns(oModelData)

                Try
                    If (cmbLineType.Text <> "") Then
                        ResultTable = mvarConnectionLineData.SelectPipeOrTube(oLineType, "", CurntUnitType, oPropererties)
                    End If
                Catch ex As Exception
                End Try
                PopulateNominalSize()
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Integer and NUMBER properties both become Double columns, so fractional sizes sort and
    ''' compare as numbers; check boxes become Boolean and everything else becomes String.
    ''' </summary>
    Private Sub SetColumnType(ByRef oColumn As DataGridViewTextBoxColumn, ByVal DataType As HyDrawSystem.PropertySpec.EnumDataType)
        If DataType = HyDrawSystem.PropertySpec.EnumDataType.Integer Or DataType = HyDrawSystem.PropertySpec.EnumDataType.NUMBER Then
            oColumn.ValueType = GetType(Double)
        ElseIf DataType = HyDrawSystem.PropertySpec.EnumDataType.YesNoCheckBox Then
            oColumn.ValueType = GetType(Boolean)
        Else
            oColumn.ValueType = GetType(String)
        End If
    End Sub
    ''' <summary>
    ''' Same mapping as the overload above, returned as a Type instead of being applied to a column.
    ''' </summary>
    Private Function SetColumnType(ByVal DataType As HyDrawSystem.PropertySpec.EnumDataType) As Type
        If DataType = HyDrawSystem.PropertySpec.EnumDataType.Integer Or DataType = HyDrawSystem.PropertySpec.EnumDataType.NUMBER Then
            Return GetType(Double)
        ElseIf DataType = HyDrawSystem.PropertySpec.EnumDataType.YesNoCheckBox Then
            Return GetType(Boolean)
        Else
            Return GetType(String)
        End If

    End Function
    ''' <summary>
    ''' Records only the internal names of the model properties into oPropererties; the grid's
    ''' columns come from the table bound in PopulateNominalSize. An empty property list gives an
    ''' empty array.
    ''' </summary>
    Private Sub PopulateDGVColumns(ByVal ModelData As HyDrawSystem.Properties)
        ReDim oPropererties(ModelData.Count - 1)
        For intCounter As Integer = 0 To ModelData.Count - 1
            oPropererties(intCounter) = ModelData(intCounter).InternalName
        Next

    End Sub
    ''' <summary>
    ''' Builds explicit grid columns: a hidden integer LineID, one typed column per model property
    ''' headed by its display name, and a trailing Double Velocity column, then sizes all columns to
    ''' their cells.
    ''' </summary>
    Private Sub PopulateDGVColumns1(ByVal ModelData As HyDrawSystem.Properties)

        Dim DGVIdColumn As New DataGridViewTextBoxColumn
        DGVIdColumn.Name = "LineID"
        DGVIdColumn.HeaderText = "Line ID"
        DGVIdColumn.ValueType = GetType(Integer)
        DGVIdColumn.Tag = DGVIdColumn.Name
        DGVIdColumn.Visible = False

        ReDim oPropererties(ModelData.Count - 1)
        Me.DGVSearchResults.Columns.Add(DGVIdColumn)
        Dim DGVDisplayColumn As DataGridViewTextBoxColumn
        For IntCounter As Integer = 0 To ModelData.Count - 1
            DGVDisplayColumn = New DataGridViewTextBoxColumn
            DGVDisplayColumn.Name = ModelData(IntCounter).InternalName
            DGVDisplayColumn.HeaderText = ModelData(IntCounter).Name
            DGVDisplayColumn.Tag = ModelData(IntCounter).InternalName
            DGVDisplayColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            SetColumnType(DGVDisplayColumn, ModelData.Item(IntCounter).Datatype)
            Me.DGVSearchResults.Columns.Add(DGVDisplayColumn)
            oPropererties(IntCounter) = ModelData(IntCounter).InternalName
        Next

        'For the velocity column 
        Dim DGVVelocityColumn As DataGridViewTextBoxColumn
        DGVVelocityColumn = New DataGridViewTextBoxColumn
        DGVVelocityColumn.Name = "Velocity"
        DGVVelocityColumn.HeaderText = "Velocity"
        DGVVelocityColumn.Tag = DGVVelocityColumn.Name
        DGVVelocityColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        DGVVelocityColumn.ValueType = GetType(Double)
        Me.DGVSearchResults.Columns.Add(DGVVelocityColumn)

        Me.DGVSearchResults.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
    End Sub
    ''' <summary>
    ''' Runs after binding to turn raw column names into headers for the user. LineID and CurRowTPID
    ''' are hidden first; if either is absent the lookup yields Nothing and the exception skips
    ''' every remaining step. Velocity and each model-property column get an auto-filter header cell
    ''' and are sized to their cells, and the model columns are put in template order.
    ''' </summary>
    Private Sub ChangeColumnNameToDisplayName(ByVal oModelData As HyDrawSystem.Properties)
        Try
            Dim ColumnName As String = String.Empty
            Dim DisplayName As String = String.Empty
            Dim oColumn As DataGridViewColumn

            'step 1. Make the LineID and CurRowTPID columns invisible
            oColumn = Me.DGVSearchResults.Columns("LineID")
            oColumn.Visible = False
            oColumn = Me.DGVSearchResults.Columns("CurRowTPID")
            oColumn.Visible = False

            'step 2. Add display name 
            If Me.DGVSearchResults.Columns.Contains("Velocity") = True Then
                oColumn = Me.DGVSearchResults.Columns("Velocity")
                oColumn.HeaderCell = New VESTDataGridViewAutoFilter.DataGridViewAutoFilterColumnHeaderCell(oColumn.HeaderCell)
                oColumn.Name = "Velocity"
                ' Reuses the velocity label, which already carries the unit in braces.
                oColumn.HeaderText = Me.lblvelocity.Text
                oColumn.Tag = oColumn.Name
                oColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            End If
            For intCounter As Integer = 0 To oModelData.Count - 1
                ColumnName = oModelData(intCounter).InternalName
                DisplayName = oModelData(intCounter).Name
                If Me.DGVSearchResults.Columns.Contains(ColumnName) = True Then
                    oColumn = Me.DGVSearchResults.Columns(ColumnName)
                    oColumn.HeaderCell = New VESTDataGridViewAutoFilter.DataGridViewAutoFilterColumnHeaderCell(oColumn.HeaderCell)
                    oColumn.DisplayIndex = intCounter
                    oColumn.HeaderText = DisplayName
                    oColumn.Tag = ColumnName
                    oColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                End If
            Next
            Me.DGVSearchResults.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Reruns the library search for the current form values. It derives the required inner
    ''' diameter, computes each library row's inner diameter and velocity, keeps rows whose velocity
    ''' is within 25 percent of the entered velocity and whose rated pressure meets the entered
    ''' pressure, then sorts and binds them and preselects a row. When no row qualifies, or flow is
    ''' not positive so no row is tested, the whole table is shown unfiltered and no row is
    ''' preselected.
    ''' </summary>
    Private Sub PopulateNominalSize()


        Dim IDValue As Double

        Dim Velocity As Double = 0.0
        Double.TryParse(Me.TxtVelocity.Text.Trim, Velocity)
        Dim oFlowValue As Double = 0.0
        Double.TryParse(Me.TxtFlow.Text.Trim, oFlowValue)
        ' The required diameter is shown only when both flow and velocity are positive, which also
        ' keeps CalculateID from dividing by zero. For Imperial flow 10 and velocity 4 the box
        ' shows 1.011.
        If oFlowValue > 0 And Velocity > 0 Then

            IDValue = CalculateID(oFlowValue, Velocity, CurntUnitType)
            txtID.Text = IDValue
        Else
            txtID.Text = String.Empty
        End If
        Dim InEntredPressure As Double = 0.0
        Double.TryParse(Me.TxtPressure.Text.Trim, InEntredPressure)

        Dim EnteredFlow As Double = 0.0
        ' EnteredFlow is read from the pressure box and is the least rated pressure a row must
        ' have; a blank box leaves it at 0, so any non-negative rated pressure passes.
        If Me.TxtPressure.Text.Trim <> "" Then
            Double.TryParse(Me.TxtPressure.Text.Trim, EnteredFlow)
        End If
        Dim oUnit As HyDrawCAD2022_Utility.HyDrawUnits
        Dim PresUnit As String
        oUnit = New HyDrawCAD2022_Utility.HyDrawUnits(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, False)
        If CurntUnitType = Utilities.EnumUnitType.Imperial Then
            PresUnit = oUnit.Categories.UnitByInternalName("Pressure").PrimaryUnitImperial
        Else
            PresUnit = oUnit.Categories.UnitByInternalName("Pressure").PrimaryUnitMetric

        End If

        Dim CalculateVelocityValue As Double = 0
        Dim intTemp As Integer = -1

        ' Unbinding first means the grid never keeps rows from the previous run, even when the new
        ' table is empty or missing.
        Me.DGVSearchResults.DataSource = Nothing

        If IsNothing(ResultTable) = False Then
            If ResultTable.Rows.Count > 0 Then
                Me.lblResultStatus.Visible = False
                Dim dCounter As Integer = 0
                Dim ResultGridView As DataTable
                ' Clone copies only the schema. The CurRowTPID and Velocity columns are added to
                ' both tables together, so the copied ItemArray values line up column by column.
                ResultGridView = ResultTable.Clone
                For Each RowCollection As DataRow In ResultTable.Rows

                    Dim TubePipeID As Double = 0.0
                    Dim RatedPressure As Double = 0.0
                    ' The row's inner diameter comes from the ID column when there is one. A
                    ' DBNull ID is looked up by LineID when the TableNameID table exists, and
                    ' otherwise stays 0.
                    If ResultTable.Columns.Contains("ID") = True Then
                        If IsDBNull(ResultTable.Rows(dCounter).Item("ID")) = False Then
                            Double.TryParse(ResultTable.Rows(dCounter).Item("ID"), TubePipeID)
                        ElseIf mvarConnectionLineData.CheckIfTableExists("TableNameID") = True Then

                            TubePipeID = mvarConnectionLineData.GetValueOfOtherProperties("ID", RowCollection("LineID"))
                        End If
                    Else
                        'get the ID value if ID property is not found in datatable
                        Dim OuterDiameter As Double = 0.0
                        Dim WallThickness As Double = 0.0
                        If ResultTable.Columns.Contains("OD") = True Then
                            Double.TryParse(ResultTable.Rows(dCounter).Item("OD"), OuterDiameter)
                        End If
                        If ResultTable.Columns.Contains("WallThickness") = True Then
                            Double.TryParse(ResultTable.Rows(dCounter).Item("WallThickness"), WallThickness)
                        End If
                        TubePipeID = OuterDiameter - 2 * WallThickness
                    End If

                    ' Each column is added only once per table, so repeated runs reuse it and
                    ' overwrite the values.
                    If ResultTable.Columns.Contains("CurRowTPID") = False Then
                        ResultTable.Columns.Add("CurRowTPID")
                        ResultGridView.Columns.Add("CurRowTPID")

                    End If
                    ' The computed diameter is stored in the source row so that the ItemArray
                    ' copied below includes it; SelectRowFromTable reads it back from the grid.
                    ResultTable.Rows(dCounter)("CurRowTPID") = TubePipeID
                    RatedPressure = RowCollection("RatedPressure")
                    ' With flow 0 or blank no row is copied, which forces the unfiltered fallback
                    ' below.
                    If oFlowValue > 0 Then

                        If ResultTable.Columns.Contains("Velocity") = False Then
                            ResultTable.Columns.Add("Velocity", GetType(Double))
                            ResultGridView.Columns.Add("Velocity", GetType(Double))
                        End If

                        'The function to calculate Velocity value 
                        CalculateVelocityValue = CalculateVelocity(oFlowValue, TubePipeID, CurntUnitType)
                        ' Velocity is also written into the row before its ItemArray is copied, so
                        ' the grid shows it.
                        ResultTable.Rows(dCounter)("Velocity") = CalculateVelocityValue
                        If CalculateVelocityValue > 0 Then


                            ' Keeps rows whose velocity is from 75 to 125 percent of the entered
                            ' velocity, for example 3 to 5 when 4 is entered. With velocity blank
                            ' or 0 the window shrinks to 0 to 0, so no row with a positive
                            ' velocity passes.
                            If CalculateVelocityValue >= (Velocity * 0.75) And CalculateVelocityValue <= (Velocity * 1.25) And RatedPressure >= EnteredFlow Then
                                ResultGridView.Rows.Add(RowCollection.ItemArray)
                            End If
                        Else

                            ' A row with diameter 0 gets velocity 0 and is kept on rated pressure
                            ' alone.
                            If RatedPressure >= EnteredFlow Then
                                ResultGridView.Rows.Add(RowCollection.ItemArray)
                            End If

                        End If
                    End If
                    dCounter = dCounter + 1

                Next
                Dim FilteredSearch As Boolean = True
                ' FilteredSearch False tells SelectRowFromTable to leave the grid without a
                ' current row, so OK stays disabled until the user picks one.
                If ResultGridView.Rows.Count = 0 Then
                    ' Copy, unlike the Clone above, keeps the data, so the fallback shows every
                    ' library row with the columns computed above.
                    ResultGridView = ResultTable.Copy
                    FilteredSearch = False
                End If
                Dim dv As DataView = ResultGridView.DefaultView
                Dim sort As String = ""
                ' With a Velocity and an ID column the sort string is 'ID ASC,RatedPressure ASC';
                ' otherwise the rows sort by rated pressure only.
                If ResultGridView.Columns.Contains("Velocity") And ResultGridView.Columns.Contains("ID") Then
                    sort = "ID ASC,"
                End If
                sort = sort & "RatedPressure ASC"
                dv.Sort = sort
                ' ToTable makes a new table in the sorted order, so the bound rows appear in the
                ' grid in that order.
                Dim sortedDT As DataTable = dv.ToTable()

                Dim bs = New BindingSource(sortedDT, Nothing)
                DGVSearchResults.DataSource = bs

                ' Must run after binding, because the columns it renames exist only once the table
                ' is bound.
                ChangeColumnNameToDisplayName(oModelData)

                ' IDValue is 0 when no diameter was derived, and then SelectRowFromTable tests no
                ' row.
                SelectRowFromTable(IDValue, InEntredPressure, FilteredSearch)
            Else
                ' Shows the label that says there is no data when the library has no rows for this
                ' line kind; the outer branch does the same when no table was loaded.
                Me.lblResultStatus.Visible = True
            End If

        Else

            Me.lblResultStatus.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Walks the grid rows in sorted order and stops testing once a match is fixed. An exact
    ''' CurRowTPID match wins at once. Otherwise a row inside the tolerance window is chosen; when a
    ''' pressure is entered, only rows rated at or above it count, and the smallest excess over the
    ''' entered pressure wins, with an excess of 0 ending the search. Each chosen row also resets
    ''' the window to its diameter minus the required one.
    ''' </summary>
    Private Sub SelectRowFromTable(ByVal RequiredID As Double, ByVal oEnterPressure As Double, ByVal SearchFiltered As Boolean)
        If SearchFiltered Then
            Dim FoundMatching As Boolean = False
            ' For a required diameter of 1.011 the first window is 101.1, wide enough that the
            ' first qualifying row is accepted.
            Dim oTolerance As Double = RequiredID * 100
            Dim oRatepresDiff As Integer = 99999
            Dim ID As Double = 0.0
            Dim RatedPressure As Double = 0.0
            Dim SelectedRow As Integer = -1
            Dim intCounter As Integer = 0
            For Each ModelGridRow As DataGridViewRow In Me.DGVSearchResults.Rows
                If RequiredID > 0 And FoundMatching = False Then
                    ID = ModelGridRow.Cells("CurRowTPID").Value
                    RatedPressure = ModelGridRow.Cells("RatedPressure").Value
                    If ID.Equals(RequiredID) = True Then
                        SelectedRow = intCounter
                        FoundMatching = True
                    ElseIf System.Math.Abs(ID - RequiredID) <= oTolerance Then
                        If Me.TxtPressure.Text.Trim <> "" Then
                            If RatedPressure >= oEnterPressure Then
                                'select the nearest pressure 
                                'Select the nearest ID 

                                If oRatepresDiff > (RatedPressure - oEnterPressure) Then
                                    ' oRatepresDiff starts at 99999 so that the first qualifying
                                    ' row always sets it; it is an Integer, so the excess is
                                    ' rounded when stored.
                                    oRatepresDiff = RatedPressure - oEnterPressure
                                    If oRatepresDiff = 0 Then
                                        SelectedRow = intCounter
                                        FoundMatching = True
                                    Else
                                        oTolerance = ID - RequiredID
                                        SelectedRow = intCounter
                                    End If

                                End If

                            End If
                        Else
                            oTolerance = ID - RequiredID
                            SelectedRow = intCounter
                        End If

                    End If

                End If

                intCounter = intCounter + 1


            Next
            If SelectedRow > -1 Then
                ' Setting the current cell makes this row the CurrentRow that OK reads, and raises
                ' CurrentCellChanged, which enables OK.
                Me.DGVSearchResults.CurrentCell = Me.DGVSearchResults.Rows(SelectedRow).Cells(3)
            Else
                'If search is not successful
                Me.DGVSearchResults.CurrentCell = Nothing
                ' With no match, both the current cell and the selection are cleared, which leaves
                ' OK disabled.
                Me.DGVSearchResults.ClearSelection()
            End If
        Else
            Me.DGVSearchResults.CurrentCell = Nothing
            Me.DGVSearchResults.ClearSelection()
        End If


    End Sub
    ''' <summary>
    ''' Copies every grid row and column into a new DataTable with the grid's column names and value
    ''' types, and rebinds the grid to it. Any failure, such as a value that does not fit its column
    ''' type, leaves the grid as it was.
    ''' </summary>
    Private Sub GetDataTableFromDataGrid()
        Try
            Dim dt As New DataTable()
            For Each column As DataGridViewColumn In Me.DGVSearchResults.Columns
                dt.Columns.Add(column.Name, column.ValueType)
            Next
            For Each row As DataGridViewRow In Me.DGVSearchResults.Rows
                Dim dRow As DataRow = dt.NewRow()
                For i As Integer = 0 To row.Cells.Count - 1
                    dRow(i) = row.Cells(i).Value
                Next
                dt.Rows.Add(dRow)
            Next

            Dim bs = New BindingSource(dt, Nothing)
            DGVSearchResults.DataSource = bs
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Sorts the pair with CustomComparator and reports whether the first string was moved behind
    ''' the second. Equal strings give False. If the comparator puts b before a, then the call with
    ''' a and b returns True.
    ''' </summary>
    Function IsGreaterInPosition(ByVal StringToComapre As String, ByVal StringComapreWith As String) As Boolean
        Dim IsGreater As Boolean = False
        Dim arr As String() = New String(1) {}

        arr(0) = StringToComapre
        arr(1) = StringComapreWith

        Array.Sort(arr, New CustomComparator())

        If arr(0) = StringToComapre Then
            IsGreater = False
        Else
            IsGreater = True
        End If
        Return IsGreater
    End Function
    ''' <summary>
    ''' An exchange sort done directly on the grid cells. Each row is compared with every row below
    ''' it by the chosen column's text, and when the upper row sorts later, all cell values of the
    ''' two rows are swapped column by column. Null cells compare as empty strings, and the upper
    ''' row's values are carried down as strings. Time grows with the square of the row count.
    ''' </summary>
    Public Sub SortRowsAscending(ByVal columnIndex As Integer)
        Dim RowCount As Integer = Me.DGVSearchResults.RowCount
        For index As Integer = 0 To RowCount - 1
            For innerLoop As Integer = index + 1 To RowCount - 1

                Dim str1 As String
                Dim str2 As String
                Try
                    str1 = Me.DGVSearchResults.Rows(index).Cells(columnIndex).Value.ToString
                Catch ex As Exception
                    str1 = String.Empty
                End Try

                Try
                    str2 = Me.DGVSearchResults.Rows(innerLoop).Cells(columnIndex).Value.ToString
                Catch ex As Exception
                    str2 = String.Empty
                End Try

                'Sorting condition changes here
                If IsGreaterInPosition(str1, str2) Then
                    Dim str12 As String = String.Empty
                    Dim bReadOnly As Boolean = False
                    For colCount As Integer = 0 To Me.DGVSearchResults.Columns.Count - 1
                        If Not (Me.DGVSearchResults.Rows(index).Cells(colCount).Value Is Nothing) Then
                            str12 = Me.DGVSearchResults.Rows(index).Cells(colCount).Value.ToString
                            bReadOnly = Me.DGVSearchResults.Rows(index).Cells(colCount).ReadOnly
                        Else
                            str12 = String.Empty
                            bReadOnly = True
                        End If
                        Me.DGVSearchResults.Rows(index).Cells(colCount).Value = Me.DGVSearchResults.Rows(innerLoop).Cells(colCount).Value
                        Me.DGVSearchResults.Rows(innerLoop).Cells(colCount).Value = str12
                    Next

                End If

            Next
        Next

    End Sub

    ''' <summary>
    ''' Mirror of SortRowsAscending that swaps whenever the upper row does not sort later. That
    ''' includes equal keys, so rows with equal values are swapped on each such comparison.
    ''' </summary>
    Public Sub SortRowDescending(ByVal columnIndex As Integer)

        Dim RowCount As Integer = Me.DGVSearchResults.RowCount

        For index As Integer = 0 To RowCount - 1
            For innerLoop As Integer = index + 1 To RowCount - 1

                Dim str1 As String
                Dim str2 As String
                Try
                    str1 = Me.DGVSearchResults.Rows(index).Cells(columnIndex).Value.ToString
                Catch ex As Exception
                    str1 = String.Empty
                End Try

                Try
                    str2 = Me.DGVSearchResults.Rows(innerLoop).Cells(columnIndex).Value.ToString
                Catch ex As Exception
                    str2 = String.Empty
                End Try
                If Not IsGreaterInPosition(str1, str2) Then
                    Dim str12 As String = String.Empty
                    For colCount As Integer = 0 To Me.DGVSearchResults.Columns.Count - 1
                        If Not (Me.DGVSearchResults.Rows(index).Cells(colCount).Value Is Nothing) Then
                            str12 = Me.DGVSearchResults.Rows(index).Cells(colCount).Value.ToString
                        Else
                            str12 = String.Empty
                        End If
                        Me.DGVSearchResults.Rows(index).Cells(colCount).Value = Me.DGVSearchResults.Rows(innerLoop).Cells(colCount).Value
                        Me.DGVSearchResults.Rows(innerLoop).Cells(colCount).Value = str12
                    Next
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Converts Ovalue1 from the database unit into the primary pressure unit of the current unit
    ''' system, using the unit category that DataObject reports for Prop1. DataObject is late-bound,
    ''' so a missing GetPropertyUnitCategoryID fails only at run time.
    ''' </summary>
    Private Sub GetConvertedValue(ByVal DataObject As Object, ByRef Ovalue1 As String, ByRef Ovalue2 As String, ByRef Ovalue3 As String, ByVal Prop1 As String, ByVal Prop2 As String, ByVal Prop3 As String)


        Dim oUnit As HyDrawCAD2022_Utility.HyDrawUnits
        Dim Punit As String
        oUnit = New HyDrawCAD2022_Utility.HyDrawUnits(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, False)
        If CurntUnitType = Utilities.EnumUnitType.Imperial Then
            Punit = oUnit.Categories.UnitByInternalName("Pressure").PrimaryUnitImperial
        Else
            Punit = oUnit.Categories.UnitByInternalName("Pressure").PrimaryUnitMetric

        End If


        Dim cuCateg As Integer = DataObject.GetPropertyUnitCategoryID(Prop1)
        Dim oGenData As HyDrawCAD_DataInterface.HyDrawGenData

        oGenData = New HyDrawCAD_DataInterface.HyDrawGenData
        Ovalue1 = oGenData.GetConvertedValueFromDBUnit(Ovalue1, Punit, cuCateg)
        If IsNothing(oGenData) = False Then
            oGenData.Dispose()
            oGenData = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Warns about non-numeric flow and cancels, so focus stays in the box and OK does not write
    ''' the text.
    ''' </summary>
    Private Sub TxtFlow_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TxtFlow.Validating
        If TxtFlow.Text <> String.Empty Then
            If IsNumeric(TxtFlow.Text) = False Then
                MsgBox(resManager.GetString("EnterNumericValueForFlow"), MsgBoxStyle.OkOnly, Me.Text)
                e.Cancel = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same check for the pressure box.
    ''' </summary>
    Private Sub txtPressure_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TxtPressure.Validating
        If TxtPressure.Text <> String.Empty Then
            If IsNumeric(TxtPressure.Text) = False Then
                MsgBox(resManager.GetString("EnterNumericValueForFlow"), MsgBoxStyle.OkOnly, Me.Text)
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The designer gives this button the Cancel dialog result and makes it the form's
    ''' CancelButton, so both Escape and the button close the form without touching the connection.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Returns 0 for a diameter of 0 instead of dividing by zero. Imperial results round to one
    ''' decimal and metric to two: Imperial flow 10 and ID 1 gives 0.408498 × 10 / 1 = 4.08498,
    ''' returned as 4.1; metric flow 100 and ID 20 gives 21.22291 × 100 / 400 = 5.3057, returned as
    ''' 5.31.
    ''' </summary>
    Private Function CalculateVelocity(ByVal Flow As Double, ByVal ID As Double, ByVal unitType As HyDrawCAD2022_Utility.Settings.EnumUnitType) As Double
        If ID = 0 Then Return 0
        If unitType = HyDrawCAD2022_Utility.Settings.EnumUnitType.Imperial Then
            Return Math.Round(0.408498 * Flow / (ID * ID), 1)
        Else
            Return Math.Round(21.22291 * Flow / (ID * ID), 2)
        End If
    End Function
    ''' <summary>
    ''' Inverse of CalculateVelocity with the same constants, solved for the diameter; callers must
    ''' pass a positive velocity. Imperial results round to three decimals and metric to one:
    ''' Imperial flow 10 and velocity 4 gives √1.021245 ≈ 1.0106, returned as 1.011; metric flow 100
    ''' and velocity 5 gives √424.4582 ≈ 20.60, returned as 20.6.
    ''' </summary>
    Private Function CalculateID(ByVal Flow As Double, ByVal Velocity As Double, ByVal unitType As HyDrawCAD2022_Utility.Settings.EnumUnitType) As Double
        If unitType = HyDrawCAD2022_Utility.Settings.EnumUnitType.Imperial Then
            Return Math.Round(Math.Sqrt(0.408498 * Flow / Velocity), 3)
        Else
            Return Math.Round(Math.Sqrt(21.22291 * Flow / Velocity), 1)
        End If
    End Function

    ''' <summary>
    ''' Saves the user settings and, once Load is done, reruns the search.
    ''' </summary>
    Private Sub ComboNominalSize_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        My.Settings.Save()
        If oIsLoad = True Then PopulateNominalSize()
    End Sub

    ''' <summary>
    ''' Handles the flow, velocity and pressure boxes. After Load every keystroke reruns the whole
    ''' search and rebinds the grid, and during Load the oIsLoad guard suppresses it.
    ''' </summary>
    Private Sub TxtFlow_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtFlow.TextChanged, TxtVelocity.TextChanged, TxtPressure.TextChanged
        If oIsLoad = True Then PopulateNominalSize()
    End Sub

    ''' <summary>
    ''' Keeps OK enabled only while a grid row is current, the same condition that OK_Button_Click
    ''' checks.
    ''' </summary>
    Private Sub DGVSearchResults_CurrentCellChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DGVSearchResults.CurrentCellChanged
        If Me.DGVSearchResults.CurrentRow Is Nothing Then
            OK_Button.Enabled = False
        Else
            OK_Button.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Repositions the form once it is visible, after the designer's CenterParent placement.
    ''' </summary>
    Private Sub ConnectionLineSize_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Call HyDrawCAD2022_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub


    ''' <summary>
    ''' Column index and direction of the last header-click sort; they are kept between clicks so
    ''' that a repeated click can flip the direction.
    ''' </summary>
    Dim newSortColumn As Integer
    Dim newColumnDirection As ListSortDirection = ListSortDirection.Ascending

    ''' <summary>
    ''' Clicking the same sortable column again flips the direction, while clicking another column
    ''' keeps the current direction. For example, clicking column 2 twice sorts it ascending and
    ''' then descending, and a following click on column 4 also sorts descending. Because the stored
    ''' column starts at 0, the very first click on column 0 sorts descending.
    ''' </summary>
    Private Sub DGVSearchResults_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
        If Me.DGVSearchResults.Columns(e.ColumnIndex).SortMode <> DataGridViewColumnSortMode.NotSortable Then
            If e.ColumnIndex = newSortColumn Then
                If newColumnDirection = ListSortDirection.Ascending Then
                    newColumnDirection = ListSortDirection.Descending
                Else
                    newColumnDirection = ListSortDirection.Ascending
                End If
            End If
            newSortColumn = e.ColumnIndex
            Select Case newColumnDirection
                Case ListSortDirection.Ascending
                    SortRowsAscending(newSortColumn)
                Case ListSortDirection.Descending
                    SortRowDescending(newSortColumn)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Alt+Down or Alt+Up opens the auto-filter list of the current cell's column when that column
    ''' has an auto-filter header; setting Handled stops the grid from also handling the key.
    ''' </summary>
    Private Sub DGVSearchResults_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles DGVSearchResults.KeyDown
        If e.Alt AndAlso (e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Up) Then
            Dim headerCell As VESTDataGridViewAutoFilter.DataGridViewAutoFilterColumnHeaderCell =
                TryCast(DGVSearchResults.CurrentCell.OwningColumn.HeaderCell,
                        VESTDataGridViewAutoFilter.DataGridViewAutoFilterColumnHeaderCell)

            If headerCell IsNot Nothing Then
                headerCell.ShowDropDownList()

                e.Handled = True
            End If
        End If
    End Sub

End Class
