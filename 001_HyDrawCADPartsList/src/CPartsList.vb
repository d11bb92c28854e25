Imports System.Globalization

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports System.IO
Imports VestLocalization
Imports HyDrawCAD2022_LicenseCheck

Imports HyDrawCAD2022_Utility.Settings
Imports HyDrawCAD_CommonFunction
Imports HyDrawControls

''' <summary>
''' Holds the add-in's AutoCAD commands. Both dialog commands run the licence check before touching
''' the drawing; the update-table command goes straight to the drawing.
''' </summary>
Public Class PartsList
    ''' <summary>
    ''' Passed to both dialogs through their SetResourceManager calls, so the forms read localized
    ''' strings from the same manager that supplies this class's message box text.
    ''' </summary>
    Private oResManager As New ResManager
    ''' <summary>
    ''' Runs as the HyDrawPartsList command: licence check, active drawing, symbol selection, then a
    ''' modeless parts-list window built from the selected ids.
    ''' </summary>
    <CommandMethod("HyDrawPartsList")> Public Sub CreatePartList()
        Dim oCommandLicChk As New CLicenseCheck
        Dim szAcadMessage As String = String.Empty
        ' A failed check ends the command before anything in the drawing is touched; the checker
        ' is released on both branches.
        If oCommandLicChk.CheckLicenseOnCommandRun(szAcadMessage) = False Then
            oCommandLicChk = Nothing
            Exit Sub

        Else
            oCommandLicChk = Nothing
        End If

        ' Without an active drawing there is nothing to select from, so the command ends quietly.
        Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        If acDoc Is Nothing Then Exit Sub


        Dim oCollSymbols As ObjectIdCollection = Nothing

        ' SelectSymbols fills oCollSymbols by reference. A False result ends the command silently,
        ' while a True result with zero ids is reported to the user below.
        If CCommand.SelectSymbols(acDoc, oCollSymbols, True) = False Then
            Exit Sub
        End If

        ' A selection that returns no ids gets a message whose text and title come from the
        ' resource manager.
        If oCollSymbols.Count = 0 Then
            '---Informing user that no Symbol has been selected --
            MsgBox(oResManager.GetString("NoSymbolSelected"), MsgBoxStyle.OkOnly, oResManager.GetString("CreatePartsList"))
            Exit Sub
        End If
        ' The resource manager is handed over before GetInstance, so the form already has its
        ' strings when it is built from the ids.
        FPartsList.SetResourceManager(oResManager)
        Dim frmPartsList As FPartsList = FPartsList.GetInstance(oCollSymbols)
        ' When GetInstance yields no form, nothing is shown and the command ends without a
        ' message.
        If frmPartsList Is Nothing Then Exit Sub
        ' Modeless display returns control to AutoCAD at once, so the command finishes while the
        ' window stays open; clearing the local reference does not close it.
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(frmPartsList)
        frmPartsList = Nothing

    End Sub

    ''' <summary>
    ''' Runs as HyDrawInsertSymbolPartsList with the same licence and active-drawing checks as the
    ''' parts-list command, but with no selection; it only opens the insert-from-BOM window.
    ''' </summary>
    <CommandMethod("HyDrawInsertSymbolPartsList")> Public Sub InsertFromPartList()
        Dim oCommandLicChk As New CLicenseCheck
        Dim szAcadMessage As String = String.Empty
        If oCommandLicChk.CheckLicenseOnCommandRun(szAcadMessage) = False Then
            oCommandLicChk = Nothing
            Exit Sub

        Else
            oCommandLicChk = Nothing
        End If
        Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        If acDoc Is Nothing Then Exit Sub

        ' Same order as the parts-list command: resources first, then the instance, and nothing is
        ' shown if no instance comes back.
        fInsertfromBOM.SetResourceManager(oResManager)
        Dim foForm As fInsertfromBOM = fInsertfromBOM.GetInstance
        If foForm Is Nothing Then Exit Sub
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(foForm)
        foForm = Nothing
    End Sub

    ''' <summary>
    ''' Runs as the IUU command. It places one reference of the UpdateTable block at the origin of
    ''' model space, and loads the definition from UpdateTable.dwg beside the add-in assembly when
    ''' the drawing does not hold it yet.
    ''' </summary>
    <CommandMethod("IUU")> Public Sub InsertTermininator()
        Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim acBlkName As String = "UpdateTable"
        ' The folder of the running add-in, so the block file must sit next to the assembly.
        Dim BlkPath As String = My.Application.Info.DirectoryPath

        BlkPath &= "\UpdateTable.dwg"
        ' The file is checked even when the drawing already defines the block, so a missing file
        ' stops the command in every case.
        If File.Exists(BlkPath) = False Then
            MsgBox("Terminator symbol doesn't exist in the library.", MsgBoxStyle.OkOnly, "Insert Terminator")
            Exit Sub
        End If
        Dim acCurDb As Database = acDoc.Database
        Dim tr As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        ' Writing to model space needs the document locked. The lock and the transaction are both
        ' released in the outer Finally, whether the insert succeeds or fails.
        Dim adoclock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Try
                ' Open the Block table for read
                Dim acBlkTbl As BlockTable
                acBlkTbl = tr.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
                Dim acBlkTblRec As BlockTableRecord
                ' Model space is opened for write because the new reference is appended to it.
                acBlkTblRec = tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                Dim objId As ObjectId
                ' An existing UpdateTable definition is reused, so repeated runs add references
                ' without copying the file again.
                If acBlkTbl.Has(acBlkName) Then
                    Dim ef As BlockTableRecord = tr.GetObject(acBlkTbl(acBlkName), _
                                                    OpenMode.ForRead)
                    objId = ef.Id
                Else
                    ' A side database with no default objects and no document, used only to read
                    ' the file.
                    Dim acSourceDb As New Database(False, True)
                    acSourceDb.ReadDwgFile(BlkPath, System.IO.FileShare.Read, True, "")
                    ' Insert copies the whole file into this drawing as a new block definition and
                    ' returns its id. The side database can be disposed right after, because the
                    ' definition now lives in acCurDb.
                    objId = acDoc.Database.Insert( _
                          String.Empty, acSourceDb, True)
                    acSourceDb.Dispose()
                    Dim br As BlockTableRecord = tr.GetObject(objId, _
                                                              OpenMode.ForWrite)
                    ' Naming the definition UpdateTable is what lets the Has check find it on the
                    ' next run.
                    br.Name = acBlkName
                    br.Dispose()
                End If
                ' The reference gets default scale and rotation. It must be appended and
                ' registered with the transaction before Commit, or it does not end up in the
                ' drawing.
                Dim acBlkRef As New BlockReference(New Point3d(0, 0, 0), objId)
                acBlkTblRec.AppendEntity(acBlkRef)
                tr.AddNewlyCreatedDBObject(acBlkRef, True)
                tr.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(ex.Message)
                tr.Abort()
            End Try
        Finally
            adoclock.Dispose()
            tr.Dispose()
        End Try
    End Sub

End Class

''' <summary>
''' Root of the list-settings XML: a single Lists element holding every named list and its formats.
''' </summary>
<Serializable(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThrough(), System.ComponentModel.DesignerCategoryAttribute("code"), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class ListSettings

    ''' <summary>
    ''' Created up front so a new ListSettings always has a Lists object to add formats to.
    ''' </summary>
    Private itemsField As Lists = New Lists

    <System.Xml.Serialization.XmlElementAttribute("Lists", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Lists() As Lists
        Get
            Return itemsField
        End Get
        Set(ByVal value As Lists)
            itemsField = value
        End Set
    End Property
End Class

''' <summary>
''' Container for the named lists; each ListFormats is written as a List element.
''' </summary>
<Serializable(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThrough(), System.ComponentModel.DesignerCategoryAttribute("code"), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class Lists
    Private itemsLists() As ListFormats
    <System.Xml.Serialization.XmlElementAttribute("List", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Formats() As ListFormats()
        Get
            Return itemsLists
        End Get
        Set(ByVal value As ListFormats())
            itemsLists = value
        End Set
    End Property
    ''' <summary>
    ''' Looks a list up by ListName, ignoring case. The getter returns the first match, or Nothing
    ''' when no name matches. The setter replaces every matching entry, so duplicate names all get
    ''' the new value.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Formats(ByVal oListName As String) As ListFormats
        Get
            Dim i As Integer
            If itemsLists Is Nothing Then Return Nothing
            For i = 0 To itemsLists.Length - 1
                If itemsLists(i).ListName.ToUpperInvariant = oListName.ToUpperInvariant Then
                    Return itemsLists(i)
                End If
            Next
        End Get
        Set(ByVal value As ListFormats)
            Dim i As Integer
            For i = 0 To itemsLists.Length - 1
                If itemsLists(i).ListName.ToUpperInvariant = oListName.ToUpperInvariant Then
                    itemsLists(i) = value
                End If
            Next
        End Set
    End Property



    ''' <summary>
    ''' The list of that name (see Formats(name)), as the forms look it up: Lists("PartsList").
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Default Public ReadOnly Property Item(ByVal oListName As String) As ListFormats
        Get
            Return Formats(oListName)
        End Get
    End Property

    ''' <summary>
    ''' Grows the array by one and puts the new list last; the first call creates a one-slot array.
    ''' Example: with 3 lists, ReDim to upper bound 3 gives 4 slots and Format lands at index 3.
    ''' </summary>
    Friend Sub AddFormats(ByVal Format As ListFormats)
        If itemsLists Is Nothing Then
            ReDim Preserve itemsLists(0)
            itemsLists(0) = Format
        Else
            ReDim Preserve itemsLists(itemsLists.Length)
            itemsLists(itemsLists.Length - 1) = Format
        End If
    End Sub

End Class

''' <summary>
''' One named list with its column formats and the name of the format used by default.
''' </summary>
<Serializable(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThrough(), System.ComponentModel.DesignerCategoryAttribute("code"), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class ListFormats
    Private formatField() As Formats
    ''' <summary>
    ''' mvarLists backs ListName and mvarDefaultFormat backs DefaultFormat.
    ''' </summary>
    Private mvarDefaultFormat, mvarLists As String

    <System.Xml.Serialization.XmlElementAttribute("Format", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Format() As Formats()
        Get
            Return Me.formatField
        End Get
        Set(ByVal value As Formats())
            Me.formatField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("ListName")> _
    Public Property ListName() As String
        Get
            Return Me.mvarLists
        End Get
        Set(ByVal value As String)
            Me.mvarLists = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("DefaultFormat")> _
    Public Property DefaultFormat() As String
        Get
            Return Me.mvarDefaultFormat
        End Get
        Set(ByVal value As String)
            Me.mvarDefaultFormat = value
        End Set
    End Property
    ''' <summary>
    ''' Appends in the same way as AddFormats. The first format added becomes DefaultFormat, and
    ''' later additions leave DefaultFormat unchanged.
    ''' </summary>
    Friend Sub AddFormat(ByVal Format As Formats)
        If formatField Is Nothing Then
            ReDim Preserve formatField(0)
            formatField(0) = Format
            Me.mvarDefaultFormat = Format.Name
        Else
            ReDim Preserve formatField(formatField.Length)
            formatField(formatField.Length - 1) = Format
        End If
    End Sub

End Class

''' <summary>
''' One output format of a list: its columns, plus heading, text size, sort order, case, template
''' and start cell settings written as XML attributes.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class Formats
    Private columnsField() As Columns
    Private nameField As String
    Private mvrHeaderunit, mvrUpperCase As Boolean
    ''' <summary>
    ''' Text sizes, start row and start column are kept as strings exactly as they appear in the
    ''' XML; this class does no parsing of them.
    ''' </summary>
    Private mvrTextSizeInch, mvrTextSizeMM, mvrHeading As String
    Private mvrAscending As Boolean
    Private mvrTemplatepath, mvrStartRow, mvrStartColumn As String

    ''' <summary>
    ''' Serialized as a Columns element that wraps one Column element per entry.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlArrayItemAttribute("Column", GetType(Columns), IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Columns() As Columns()
        Get
            Return Me.columnsField
        End Get
        Set(ByVal value As Columns())
            Me.columnsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("Name")> _
    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("HeaderUnit")> _
    Public Property HeaderUnit() As Boolean
        Get
            Return Me.mvrHeaderunit
        End Get
        Set(ByVal Value As Boolean)
            mvrHeaderunit = Value
        End Set
    End Property
    <System.Xml.Serialization.XmlAttributeAttribute("UpperCase")> _
    Public Property UpperCase() As Boolean
        Get
            Return Me.mvrUpperCase
        End Get
        Set(ByVal Value As Boolean)
            mvrUpperCase = Value
        End Set
    End Property
    <System.Xml.Serialization.XmlAttributeAttribute("TextSizeInch")> _
    Public Property TextSizeInch() As String
        Get
            Return Me.mvrTextSizeInch
        End Get
        Set(ByVal Value As String)
            mvrTextSizeInch = Value
        End Set
    End Property
    <System.Xml.Serialization.XmlAttributeAttribute("TextSizeMM")> _
    Public Property TextSizeMM() As String
        Get
            Return Me.mvrTextSizeMM
        End Get
        Set(ByVal Value As String)
            mvrTextSizeMM = Value
        End Set
    End Property
    <System.Xml.Serialization.XmlAttributeAttribute("Heading")> _
    Public Property Heading() As String
        Get
            Return Me.mvrHeading
        End Get
        Set(ByVal Value As String)
            mvrHeading = Value
        End Set
    End Property
    <System.Xml.Serialization.XmlAttributeAttribute("Ascending")> _
    Public Property Ascending() As Boolean
        Get
            Return Me.mvrAscending
        End Get
        Set(ByVal Value As Boolean)
            mvrAscending = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("TemplatePath")> _
    Public Property TemplatePath() As String
        Get
            Return Me.mvrTemplatepath
        End Get
        Set(ByVal Value As String)
            mvrTemplatepath = Value
        End Set
    End Property
    <System.Xml.Serialization.XmlAttributeAttribute("StartRow")> _
    Public Property StartRow() As String
        Get
            Return Me.mvrStartRow
        End Get
        Set(ByVal Value As String)
            mvrStartRow = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("StartColumn")> _
    Public Property StartColumn() As String
        Get
            Return Me.mvrStartColumn
        End Get
        Set(ByVal Value As String)
            mvrStartColumn = Value
        End Set
    End Property

    ''' <summary>
    ''' Grows the column array by one and stores oCol in the new last slot; the first call creates a
    ''' one-slot array. i is read before ReDim, so it holds the old length, which is the new last
    ''' index. Example: with 5 columns, i = 5, the array grows to 6 and oCol lands at index 5.
    ''' </summary>
    Public Sub AddColumn(ByVal oCol As Columns)
        Dim i As Integer
        If columnsField Is Nothing Then
            ReDim Preserve columnsField(0)
            columnsField(0) = oCol
            Exit Sub
        End If
        i = columnsField.Length
        ReDim Preserve columnsField(columnsField.Length)
        columnsField(i) = oCol
    End Sub

    ''' <summary>
    ''' Removes the column at quantityIndex by shifting later entries one place left, then dropping
    ''' the last slot. Example: with 5 columns and index 1, entries 2 to 4 move to 1 to 3, and ReDim
    ''' to upper bound 3 leaves 4 columns.
    ''' </summary>
    Public Sub RemoveColumn(ByVal quantityIndex As Integer)
        Dim i As Integer = columnsField.Length
        For i = quantityIndex To columnsField.Length - 2
            columnsField(i) = columnsField(i + 1)
        Next
        ReDim Preserve columnsField(columnsField.Length - 2)
    End Sub

End Class

''' <summary>
''' One column of a format: display name, internal property name, alignment and width in both inches
''' and millimetres.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class Columns
    Private mvrItemID, mvrQuan, mvrname, mvrInternalName, mvrcolAlignment As String
    Private mvarIsDesignProperty As Boolean = False
    ''' <summary>
    ''' A width of 0 or less counts as not set; GetWidthinCurrentUnit then falls back to the other
    ''' unit or to a default.
    ''' </summary>
    Private mvrcolWidthIN, mvrcolWidthMM As Double

    <System.Xml.Serialization.XmlAttributeAttribute()> Public Property IsDesignProperty() As Boolean
        Get
            Return Me.mvarIsDesignProperty
        End Get
        Set(ByVal value As Boolean)
            Me.mvarIsDesignProperty = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> Public Property Name() As String
        Get
            Return Me.mvrname
        End Get
        Set(ByVal value As String)
            Me.mvrname = value
        End Set
    End Property
    <System.Xml.Serialization.XmlAttributeAttribute()> Public Property InternalName() As String
        Get
            Return Me.mvrInternalName
        End Get
        Set(ByVal value As String)
            Me.mvrInternalName = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property ColAlignment() As String
        Get
            Return Me.mvrcolAlignment
        End Get
        Set(ByVal value As String)
            Me.mvrcolAlignment = value
        End Set
    End Property

    ''' <summary>
    ''' Turns the alignment text into a code, ignoring case: LEFT gives "0", CENTER "1" and RIGHT
    ''' "2", and any other text, or none, also gives "0". Because the property type is String, the
    ''' integer codes come back as text.
    ''' </summary>
    Public ReadOnly Property IntColAlignment() As String
        Get
            Dim culture As CultureInfo
            culture = New CultureInfo("en-US")
            If (mvrcolAlignment Is Nothing OrElse mvrcolAlignment.ToUpper(culture) = "LEFT") Then
                Return CInt(0)
            ElseIf (mvrcolAlignment.ToUpper(culture) = "CENTER") Then
                Return CInt(1)
            ElseIf (mvrcolAlignment.ToUpper(culture) = "RIGHT") Then
                Return CInt(2)
            Else
                Return CInt(0)
            End If

        End Get
    End Property


    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property ColWidthIN() As Double
        Get
            Return Me.mvrcolWidthIN

        End Get
        Set(ByVal value As Double)
            Me.mvrcolWidthIN = value

        End Set

    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property ColWidthMM() As Double
        Get
            Return Me.mvrcolWidthMM

        End Get
        Set(ByVal value As Double)
            Me.mvrcolWidthMM = value

        End Set

    End Property

    ''' <summary>
    ''' Returns the stored width for the requested unit. When only the other unit is set, it
    ''' converts from that one; otherwise it returns a default of 1.5 for inches or 40 for
    ''' millimetres.
    ''' </summary>
    Public Function GetWidthinCurrentUnit(ByVal CurrentUnit As EnumUnitType) As Double
        '**** Purpose : Give the width of  a column as per the current unit given
        If CurrentUnit = EnumUnitType.enInch Then
            If (mvrcolWidthIN > 0) Then
                Return mvrcolWidthIN
            Else
                If mvrcolWidthMM > 0 Then
                    ' Example: no inch width and 50 mm gives 50 / 25.4 = 1.9685, rounded to 1.97
                    ' inches.
                    Return Math.Round(mvrcolWidthMM / 25.4, 2)
                Else
                    Return 1.5
                End If
            End If

        Else
            If mvrcolWidthMM > 0 Then
                Return mvrcolWidthMM
            Else
                If mvrcolWidthIN > 0 Then
                    ' Example: no mm width and 2 inches gives 2 * 25.4 = 50.8 mm, rounded to one
                    ' place.
                    Return Math.Round(mvrcolWidthIN * 25.4, 1)
                Else
                    Return 40
                End If
            End If

        End If

    End Function
    ''' <summary>
    ''' Writes only the width of the given unit; the other unit's width keeps its old value and is
    ''' still returned for that unit. Any unit other than enInch writes the millimetre width.
    ''' </summary>
    Public Function SetWidthInCurrentUnit(ByVal CurrentUnit As EnumUnitType, ByVal Value As Double) As Double
        '***** Purpose: Set the Column Width of only the current unit
        If CurrentUnit = EnumUnitType.enInch Then
            mvrcolWidthIN = Value  ' no need to convert value

        Else
            Try
                If Value.ToString = "" Then
                    mvrcolWidthMM = 25.4
                Else
                    mvrcolWidthMM = Value
                End If

            Catch ex As System.Exception
            End Try


        End If

    End Function

End Class
