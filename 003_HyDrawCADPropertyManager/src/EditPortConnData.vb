Imports HyDrawSystem
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports HyDrawSystem.Utilities
Imports HyDrawCAD2022_Utility
Imports HyDrawCAD_InsertSymbol
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2022_LicenseCheck
Imports VestLocalization

''' <summary>
''' Holds the picked symbol, its design data and the active document. Load lists the symbol's ports,
''' a selection change copies port values into the boxes, the Validating handlers copy edits back to
''' the selected Port objects, and OK writes every listed port's flow and pressure as extended data
''' on its PORT_NAME attribute.
''' </summary>
Public Class EditPortConnData

    Dim LengthUnits As String
    Dim oObject As Object
    ''' <summary>
    ''' Block name, compared in upper case, that marks a nested port block inside the symbol's block
    ''' definition.
    ''' </summary>
    Const SymbolPortBlockName As String = "PORT"
    ''' <summary>
    ''' Attribute tag, compared in upper case, of the attribute that holds the port name and
    ''' receives the extended data.
    ''' </summary>
    Const SymbolPortNameTag As String = "PORT_NAME"
    ''' <summary>
    ''' Registered application name for the extended data: two string values, flow first and
    ''' pressure second, in the order SavePortData writes them and PopulatePortName reads them.
    ''' </summary>
    Const PortOpPramAppName As String = "PortOpParams"
    Dim mvarSymbolShape As BlockReference
    Dim oSymProp As SymbolProperty
    ''' <summary>
    ''' Set from the constructor argument; CalculateVelocity uses it to choose its constant.
    ''' </summary>
    Dim CurntUnitType As EnumUnitType = EnumUnitType.ImperialUnit
    Dim IsPortSymbol As Boolean = False
    Dim mvarDesignData As HyDrawSystem.DesignData
    ''' <summary>
    ''' True while listPorts_SelectedIndexChanged fills the controls from the ports, so
    ''' ChkConnSize_CheckedChanged does not copy the checkbox state back while it is being set.
    ''' </summary>
    Dim PopulatingData As Boolean = False
    ''' <summary>
    ''' Set in Load. Every lock and transaction in this class goes through it, so the database
    ''' methods need Load to have run first.
    ''' </summary>
    Dim acDoc As Document
    Private Shared resManager As VestLocalization.ResManager
    ''' <summary>
    ''' Internal names of the ports already listed, so a port shared by several nested blocks
    ''' appears only once.
    ''' </summary>
    Dim hash As New HashSet(Of String)

    ''' <summary>
    ''' Must run before any instance is built, because the constructor and the messages use this
    ''' shared manager.
    ''' </summary>
    Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)

        resManager = oResourceManager
    End Sub
    ''' <summary>
    ''' CompObject is late bound and must expose DesignData. PortShape must be a BlockReference,
    ''' because its definition is searched for port blocks.
    ''' </summary>
    Sub New(ByRef CompObject As Object, ByVal PortShape As Entity, ByVal UnitType As EnumUnitType)

        ' This call is required by the designer.
        Me.InitializeComponent()

        CurntUnitType = UnitType
        oObject = CompObject
        mvarSymbolShape = PortShape
        mvarDesignData = CompObject.DesignData

        ' Applies localized texts to the controls and caption, which InitializeComponent must
        ' already have created.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

    End Sub

    ''' <summary>
    ''' Data is saved before Close. The caller sees OK through the button's DialogResult.
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        SavePortData()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Walks the definition of the picked symbol and builds one Port from the first PORT_NAME
    ''' attribute of each nested PORT block. It returns False, after a message, when no port was
    ''' listed.
    ''' </summary>
    Private Function PopulatePortName() As Boolean
        Dim CDataBase As Database = acDoc.Database

        Using oTrans As Transaction = CDataBase.TransactionManager.StartTransaction()
            Try
                ' The symbol is reopened by its ObjectId inside this transaction, so a stale open
                ' state on mvarSymbolShape does not matter.
                Dim oPortSym As BlockReference = oTrans.GetObject(mvarSymbolShape.ObjectId, OpenMode.ForRead)
                Dim oBlockTableRecord As BlockTableRecord = oTrans.GetObject(oPortSym.BlockTableRecord, OpenMode.ForRead)

                For Each cObjectId As ObjectId In oBlockTableRecord

                    Dim cDBObject As DBObject = oTrans.GetObject(cObjectId, OpenMode.ForRead)

                    'Add the BlockReference object
                    If TypeOf cDBObject Is BlockReference Then

                        Dim oEntPortBlock As BlockReference = CType(cDBObject, BlockReference)

                        If (oEntPortBlock.Name.ToUpperInvariant = SymbolPortBlockName) Then

                            Dim oDualPortIds As New Collection
                            Dim AttCol As AttributeCollection = oEntPortBlock.AttributeCollection()
                            For Each attId As ObjectId In AttCol
                                Dim cAttrRef As AttributeReference = oTrans.GetObject(attId, OpenMode.ForRead)
                                If (cAttrRef.Tag.ToUpperInvariant = SymbolPortNameTag) Then

                                    Dim strPortName As String = String.Empty
                                    Dim strPortInternalName As String = String.Empty

                                    ' Fills the internal name used for de-duplication. If it stays
                                    ' blank, the port is left out of the list.
                                    GetPortNameOfShape(oTrans, cAttrRef, strPortName, strPortInternalName)


                                    ' The sorted list shows the port by its attribute text.
                                    ' SavePortData later finds the attribute again by matching
                                    ' this same name.
                                    Dim port As New Port(cAttrRef.TextString)
                                    port.PortNameShape = oEntPortBlock

                                    ' Only string values (code 1000) are read, so the 1001
                                    ' application-name entry is skipped. The first string becomes
                                    ' flow and every later one pressure, e.g. the buffer
                                    ' {PortOpParams, "10", "200"} gives flow 10 and pressure 200.
                                    Dim oResultBuffer As ResultBuffer = cAttrRef.GetXDataForApplication(PortOpPramAppName)

                                    If Not oResultBuffer Is Nothing Then
                                        Dim i As Integer = 0
                                        For Each oTypedValue As TypedValue In oResultBuffer
                                            If (oTypedValue.TypeCode = 1000) Then
                                                If (i = 0) Then
                                                    port.MaxFlow = oTypedValue.Value
                                                Else
                                                    port.MaxPressure = oTypedValue.Value
                                                End If
                                                i = i + 1
                                            End If
                                        Next
                                    Else
                                        ' With no stored data, the symbol's DesignFlow and
                                        ' DesignPressure properties, when they exist, give the
                                        ' starting values.
                                        If (mvarDesignData.PropertyExists("DesignFlow")) Then
                                            port.MaxFlow = mvarDesignData("DesignFlow").Value
                                        End If
                                        If (mvarDesignData.PropertyExists("DesignPressure")) Then
                                            port.MaxPressure = mvarDesignData("DesignPressure").Value
                                        End If
                                    End If

                                    'DO not add if port internal name is empty
                                    If Not (strPortInternalName = String.Empty) Then
                                        'Do not add if port already added and shared with other device
                                        If Not hash.Contains(strPortInternalName) Then
                                            listPorts.Items.Add(port)
                                            hash.Add(strPortInternalName)
                                        End If
                                    End If

                                    port = Nothing

                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Next
                ' On any exception the read-only transaction is aborted and the ports added so far
                ' stay listed. The count check below then decides the result.
                oTrans.Commit()
            Catch ex As Exception
                oTrans.Abort()
            End Try
        End Using

        ' An empty list makes Load close the dialog.
        If listPorts.Items.Count = 0 Then
            MsgBox(resManager.GetString("NoPortInTheSelectedSymbol"), MsgBoxStyle.OkOnly, Me.Text)
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Copies the trimmed text to every selected port. A blank box passes and clears the value on
    ''' all of them. Non-numeric text returns without changing any port, and e.Cancel is never set,
    ''' so focus still moves.
    ''' </summary>
    Private Sub TxtMaxFlow_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TxtMaxFlow.Validating
        If TxtMaxFlow.Text.Trim = "" Then
        ElseIf Not IsNumeric(TxtMaxFlow.Text.Trim) Then
            Return
        End If

        Dim iCnt As Integer = 0
        For iCnt = 0 To (listPorts.SelectedItems.Count - 1)
            ' SelectedItems holds Object, so MaxFlow is set late bound, and it receives the text
            ' as a string.
            listPorts.SelectedItems(iCnt).MaxFlow = TxtMaxFlow.Text.Trim
        Next
    End Sub

    ''' <summary>
    ''' Same rules as the flow box: blank clears pressure on all selected ports, and non-numeric
    ''' text changes nothing.
    ''' </summary>
    Private Sub txtPressure_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TxtPressure.Validating
        If TxtPressure.Text.Trim = "" Then
        ElseIf Not IsNumeric(TxtPressure.Text.Trim) Then
            Return
        End If

        Dim iCnt As Integer = 0
        For iCnt = 0 To (listPorts.SelectedItems.Count - 1)
            listPorts.SelectedItems(iCnt).MaxPressure = TxtPressure.Text.Trim
        Next
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' With one port selected, its values fill the boxes. With several, each box shows the value
    ''' they share or is blanked where any differ, e.g. flows 10, 10, 12 give an empty flow box. The
    ''' checkbox is cleared when the ports' visibility differs.
    ''' </summary>
    Private Sub listPorts_SelectedIndexChanged(sender As Object, e As EventArgs) Handles listPorts.SelectedIndexChanged
        PopulatingData = True
        Dim iCnt As Integer = 0
        If Not listPorts.SelectedItem Is Nothing Then
            If listPorts.SelectedItems.Count = 1 Then
                Dim oPort As Port = listPorts.SelectedItem
                TxtMaxFlow.Text = oPort.MaxFlow
                TxtPressure.Text = oPort.MaxPressure
                TxtConnSize.Text = oPort.ConnectionSize
                ChkConnSize.Checked = oPort.IsConnectionSizeVisible
            Else
                TxtMaxFlow.Text = listPorts.SelectedItems(0).MaxFlow

                For iCnt = 0 To (listPorts.SelectedItems.Count - 1)
                    ' Values are compared with the box text, so the loop's first pass, on item 0,
                    ' always matches.
                    If TxtMaxFlow.Text <> listPorts.SelectedItems(iCnt).MaxFlow Then
                        TxtMaxFlow.Text = String.Empty
                        Exit For
                    End If
                Next

                TxtPressure.Text = listPorts.SelectedItems(0).MaxPressure
                For iCnt = 0 To (listPorts.SelectedItems.Count - 1)
                    If TxtPressure.Text <> listPorts.SelectedItems(iCnt).MaxPressure Then
                        TxtPressure.Text = String.Empty
                        Exit For
                    End If
                Next

                TxtConnSize.Text = listPorts.SelectedItems(0).ConnectionSize
                For iCnt = 0 To (listPorts.SelectedItems.Count - 1)
                    If TxtConnSize.Text <> listPorts.SelectedItems(iCnt).ConnectionSize Then
                        TxtConnSize.Text = String.Empty
                        Exit For
                    End If
                Next

                ChkConnSize.Checked = listPorts.SelectedItems(0).IsConnectionSizeVisible
                For iCnt = 0 To (listPorts.SelectedItems.Count - 1)
                    If ChkConnSize.Checked <> listPorts.SelectedItems(iCnt).IsConnectionSizeVisible Then
                        ChkConnSize.Checked = False
                        Exit For
                    End If
                Next

            End If

            ' Any selection enables editing. Clearing the selection empties and disables the
            ' inputs, so nothing can be typed without a target port.
            TxtMaxFlow.Enabled = True
            TxtPressure.Enabled = True
            TxtConnSize.Enabled = True
            ChkConnSize.Enabled = True
        Else

            TxtMaxFlow.Text = String.Empty
            TxtPressure.Text = String.Empty
            TxtConnSize.Text = String.Empty
            ChkConnSize.Checked = False

            TxtMaxFlow.Enabled = False
            TxtPressure.Enabled = False
            TxtConnSize.Enabled = False
            ChkConnSize.Enabled = False
        End If


        PopulatingData = False
    End Sub

    ''' <summary>
    ''' Writes the flow and pressure of every listed port, selected or not, to the PORT_NAME
    ''' attribute whose text equals the port name.
    ''' </summary>
    Private Sub SavePortData()

        Dim oSet As Settings = CUtility.ReadData(Application.DocumentManager.MdiActiveDocument)
        Dim strDisplayTextSize As String = oSet.DisplayTextSizeWithUnitString

        ' The drawing is changed from a form, so the document lock is held around the whole loop.
        Using oLocker As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using oTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try

                    For Each oPort As Port In listPorts.Items
                        Dim PortNameShape As Entity = oPort.PortNameShape
                        ' Each Port keeps its nested PORT block from PopulatePortName, and that
                        ' block is reopened here by ObjectId in the new transaction.
                        Dim oPortSym As BlockReference = oTrans.GetObject(PortNameShape.ObjectId, OpenMode.ForRead)


                        If (oPortSym.Name.ToUpperInvariant = SymbolPortBlockName) Then

                            Dim oDualPortIds As New Collection
                            Dim AttCol As AttributeCollection = oPortSym.AttributeCollection()
                            For Each attId As ObjectId In AttCol
                                Dim cAttrRef As AttributeReference = oTrans.GetObject(attId, OpenMode.ForRead)
                                If (cAttrRef.Tag.ToUpperInvariant = SymbolPortNameTag) Then
                                    ' The list keeps no attribute id, so the name match is what
                                    ' ties the Port to its attribute again.
                                    If (oPort.PortName = cAttrRef.TextString) Then
                                        oPortSym.UpgradeOpen()
                                        ' The buffer holds the application name (1001), then flow
                                        ' and then pressure as strings (1000). PopulatePortName
                                        ' relies on this order when it reads the values back.
                                        Dim oResultBuffer As New ResultBuffer()
                                        With oResultBuffer
                                            .Add(New TypedValue(1001, PortOpPramAppName))
                                            .Add(New TypedValue(1000, oPort.MaxFlow))
                                            .Add(New TypedValue(1000, oPort.MaxPressure))
                                            ' AddXData opens its own lock and transaction while
                                            ' these outer ones are still open.
                                            AddXData(cAttrRef.ObjectId, oResultBuffer)
                                        End With
                                    End If
                                End If
                            Next
                        End If

                    Next

                    ' Any exception ends in Abort here, and the user gets no message.
                    oTrans.Commit()
                Catch ex As Exception
                    oTrans.Abort()
                End Try
            End Using
        End Using

        oSet = Nothing

    End Sub

    ''' <summary>
    ''' Registers the application name first, because AutoCAD rejects XData under an application
    ''' that is not registered. It then opens the entity for write and replaces its XData with
    ''' BufferIn.
    ''' </summary>
    Sub AddXData(ByVal EntityID As ObjectId, ByVal BufferIn As ResultBuffer)

        AddXDataApp()
        Using oLocker As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using oTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try
                    Dim dbObj As Entity = oTrans.GetObject(EntityID, OpenMode.ForWrite)

                    dbObj.XData = BufferIn

                    oTrans.Commit()
                Catch ex As Exception
                    oTrans.Abort()
                End Try
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Adds a RegAppTable record for PortOpParams on the first call. Later calls find the record
    ''' and commit without change.
    ''' </summary>
    Sub AddXDataApp()

        Using oLocker As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using oTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try
                    ' Check if the regapp is in the database
                    Dim oRegAppTbl As RegAppTable
                    ' ObjectId.GetObject opens the table in the top transaction, which is the one
                    ' started just above.
                    oRegAppTbl = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)

                    If Not oRegAppTbl.Has(PortOpPramAppName) Then

                        Dim rata As RegAppTableRecord = New RegAppTableRecord()
                        rata.Name = PortOpPramAppName
                        oRegAppTbl.Add(rata)
                        oTrans.AddNewlyCreatedDBObject(rata, True)

                    End If

                    oTrans.Commit()
                Catch ex As Exception
                    oTrans.Abort()
                End Try
            End Using
        End Using

    End Sub

    Private Sub EditPortConnData_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        oSymProp = Nothing

    End Sub

    ''' <summary>
    ''' Order matters here. acDoc must be set before PopulatePortName locks and reads through it.
    ''' When no port is listed the form closes at once, before the unit labels are filled.
    ''' </summary>
    Private Sub EditPortConnData_Load(sender As Object, e As EventArgs) Handles Me.Load

        acDoc = Application.DocumentManager.MdiActiveDocument
        oSymProp = New SymbolProperty(Application.DocumentManager.MdiActiveDocument)
        If (oSymProp.IsPortSymbol(mvarSymbolShape)) Then
            IsPortSymbol = True
        Else
            IsPortSymbol = False
        End If

        If (PopulatePortName() = False) Then
            Me.Close()
            Exit Sub
        End If

        Dim oSet As Settings = CUtility.ReadData(Application.DocumentManager.MdiActiveDocument)

        Dim oHyUnit As New HyDrawUnits(Application.DocumentManager.MdiActiveDocument, False)

        Dim DepUnit As String
        Dim PresUnit As String
        ' The drawing's unit setting picks each category's imperial or metric primary unit.
        ' DepUnit receives the pressure unit and PresUnit the flow unit.
        If (oSet.DrawingUnit = Settings.EnumUnitType.ImperialUnit) Then
            DepUnit = oHyUnit.Categories.UnitByInternalName("Pressure").PrimaryUnitImperial
            PresUnit = oHyUnit.Categories.UnitByInternalName("Flow").PrimaryUnitImperial
        Else
            DepUnit = oHyUnit.Categories.UnitByInternalName("Pressure").PrimaryUnitMetric
            PresUnit = oHyUnit.Categories.UnitByInternalName("Flow").PrimaryUnitMetric
        End If

        Dim PUnitName As String
        Dim FUnitName As String

        ' If either lookup throws, the exception is swallowed and the label set from that name
        ' shows no text.
        Try
            PUnitName = oHyUnit.Categories.UnitByInternalName("Pressure").UnitByInternalName(DepUnit).DisplayName
            FUnitName = oHyUnit.Categories.UnitByInternalName("Flow").UnitByInternalName(PresUnit).DisplayName
        Catch ex As Exception

        End Try

        oHyUnit = Nothing

        LblFlowUnit.Text = FUnitName
        LblPressureUnit.Text = PUnitName

        oSet = Nothing

    End Sub

    ''' <summary>
    ''' Copies the checkbox state to every selected port, unless PopulatingData shows the change
    ''' came from listPorts_SelectedIndexChanged.
    ''' </summary>
    Private Sub ChkConnSize_CheckedChanged(sender As Object, e As EventArgs)
        If (PopulatingData = True) Then
            Return
        End If
        Dim iCnt As Integer = 0
        For iCnt = 0 To (listPorts.SelectedItems.Count - 1)
            listPorts.SelectedItems(iCnt).IsConnectionSizeVisible = ChkConnSize.Checked
        Next
    End Sub

    ''' <summary>
    ''' Appends a new DBText holding PropValue to model space, at (Xoff, Yoff) with the given
    ''' height, centered horizontally. Its rotation is picked from a label side: TOP or BOTTOM sets
    ''' 90 and LEFT or RIGHT sets 0. Any exception, whether during creation or before it, ends
    ''' silently in the outer Catch.
    ''' </summary>
    Private Sub AddOrUpdateDisplayText(ByVal CPoint As Port, ByVal UnitType As Settings.EnumUnitType, ByVal PortNameShape As Entity,
                                        ByVal TextSize As Double, ByVal isVisible As Boolean, ByVal PropValue As String)


        ' The name is built from the localized ConnSize prefix followed by the port name.
        Dim CTextName As String = resManager.GetString("ConnSize") & CPoint.PortName

        Dim Rotation As Double
        Dim Xoff As Double
        Dim Yoff As Double
        Dim Offset As Double
        Dim oppoLabelPos As String

        Try

            Offset = 0
            If (CurntUnitType = EnumUnitType.ImperialUnit) Then
                Offset = 0.02
            Else
                Offset = 0.5
            End If

            Offset = 0
            If (oppoLabelPos.ToUpperInvariant = "TOP") Then
                Rotation = "90"
            ElseIf (oppoLabelPos.ToUpperInvariant = "BOTTOM") Then
                Rotation = "90"
            ElseIf (oppoLabelPos.ToUpperInvariant = "RIGHT") Then
                Rotation = "0"
            ElseIf (oppoLabelPos.ToUpperInvariant = "LEFT") Then
                Rotation = "0"
            End If


            Using oDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Using oTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()

                    Dim oBlockTable As BlockTable = oTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

                    Dim oBlockTableRecord As BlockTableRecord = oTrans.GetObject(oBlockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    Try
                        Dim dbtext As DBText
                        dbtext = New DBText
                        dbtext.SetDatabaseDefaults()

                        Dim oPosition As Point3d = New Point3d(Xoff, Yoff, 0)

                        dbtext.Position = oPosition
                        dbtext.Height = TextSize
                        dbtext.TextString = PropValue
                        dbtext.Rotation = Rotation
                        dbtext.HorizontalMode = TextHorizontalMode.TextCenter

                        oBlockTableRecord.AppendEntity(dbtext)

                        oTrans.AddNewlyCreatedDBObject(dbtext, True)
                        oTrans.Commit()

                    Catch ex As Exception
                        oTrans.Abort()
                    End Try
                End Using
            End Using
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Returns a constant times Flow divided by the square of the second argument, which callers
    ''' pass as the connection diameter, rounded to two places. Imperial: flow 10 and diameter 0.5
    ''' give 0.408498*10/0.25 = 16.34. Metric: flow 10 and diameter 10 give 21.22291*10/100 = 2.12.
    ''' </summary>
    Private Function CalculateVelocity(ByVal Flow As Double, ByVal Velocity As Double, ByVal unitType As EnumUnitType) As Double
        If (unitType = EnumUnitType.ImperialUnit) Then

            Return Math.Round((0.408498 * Flow / (Velocity * Velocity)), 2)

        Else
            Return Math.Round((21.22291 * Flow / (Velocity * Velocity)), 2)
        End If
    End Function
    ''' <summary>
    ''' Shared by the flow and pressure boxes. Text that is not blank and not numeric turns red.
    ''' Otherwise the colour resets, and a change in the flow box recomputes velocity from the flow
    ''' and TxtConnSize.
    ''' </summary>
    Private Sub TxtPressure_TextChanged(sender As Object, e As EventArgs) Handles TxtPressure.TextChanged, TxtMaxFlow.TextChanged
        If (Not IsNumeric(sender.text) And (sender.text.trim <> String.Empty)) Then
            sender.ForeColor = Color.Red
        Else
            sender.ForeColor = SystemColors.WindowText
            If (sender Is TxtConnSize Or sender Is TxtMaxFlow) Then

                Dim flow As Double = 0
                Double.TryParse(TxtMaxFlow.Text, flow)
                Dim PipeDia As Double = 0
                Double.TryParse(TxtConnSize.Text, PipeDia)
                ' A zero, negative, blank or unparsable flow or diameter leaves velocity empty, so
                ' the division in CalculateVelocity never sees a zero diameter.
                If flow > 0 And PipeDia > 0 Then
                    txtVelocity.Text = CalculateVelocity(flow, PipeDia, CurntUnitType)
                Else
                    txtVelocity.Text = String.Empty
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Placement runs once the form is shown, so its final size and position are known.
    ''' </summary>
    Private Sub EditPortConnData_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' Reads the attribute's DualPortName extended data. The first string is the internal name and
    ''' the second the port number, and a real (1040) picks the display form: 2 gives name(number),
    ''' 0 the upper-case name, 1 the upper-case number, e.g. P, 1 and 2 give P(1). Without that data
    ''' both outputs take the attribute text.
    ''' </summary>
    Sub GetPortNameOfShape(ByVal oTrans As Transaction, ByVal oattref As AttributeReference, ByRef oPortName As String, ByRef oPortInternalName As String)

        Using oLocker As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            Try
                ' Opens the attribute for write in the caller's transaction while this lock is
                ' held.
                oattref.UpgradeOpen()
                Dim oResultBuffer As ResultBuffer = oattref.GetXDataForApplication("DualPortName")

                If Not oResultBuffer Is Nothing Then
                    Dim PortNo As String
                    Dim PortInternalName As String
                    Dim PortSize As Double
                    Dim i As Integer = 0
                    For Each oTypedValue As TypedValue In oResultBuffer
                        If (oTypedValue.TypeCode = 1000) Then
                            If (i = 0) Then
                                PortInternalName = oTypedValue.Value
                            Else
                                PortNo = oTypedValue.Value
                            End If
                            i = i + 1
                        End If
                        If (oTypedValue.TypeCode = 1040) Then
                            PortSize = oTypedValue.Value
                        End If
                    Next

                    ' Other sizes leave oPortName as passed in, but the internal name is still
                    ' returned.
                    If (PortSize = 2) Then
                        oPortName = PortInternalName & "(" & PortNo & ")"
                    ElseIf (PortSize = 0) Then
                        oPortName = PortInternalName.ToUpperInvariant
                    ElseIf (PortSize = 1) Then
                        oPortName = PortNo.ToUpperInvariant
                    End If

                    oPortInternalName = PortInternalName
                Else
                    oPortName = oattref.TextString
                    oPortInternalName = oattref.TextString
                End If
            Catch ex As Exception

            End Try
        End Using

    End Sub

End Class
