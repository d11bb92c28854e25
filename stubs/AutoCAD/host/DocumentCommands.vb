' The host's commands on blocks and layers that the plug-in's handlers wait for: EXPLODE, -BEDIT,
' BCLOSE and -LAYER, prompting like the host on the typed input and changing the database in
' transactions (so the database raises its object events), between the start program's
' CommandWillStart and CommandEnded.

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Partial Friend NotInheritable Class EditCommands

    ''' <summary>EXPLODE: the selected block references become their parts in their space; the references are erased.</summary>
    Private Shared Sub Explode(ByVal oDoc As Document)
        Dim ids = SelectObjects(oDoc.Editor)
        Dim iDone As Integer = 0
        Using oTr = oDoc.Database.TransactionManager.StartTransaction()
            For Each id In ids
                Dim oRef = TryCast(oTr.GetObject(id, OpenMode.ForRead), BlockReference)
                If oRef Is Nothing OrElse TypeOf oRef Is Table Then Continue For
                oTr.GetObject(oRef.OwnerId, OpenMode.ForWrite)
                oRef.ExplodeToOwnerSpace()
                oRef.UpgradeOpen()
                oRef.Erase()
                iDone += 1
            Next
            oTr.Commit()
        End Using
        If iDone < ids.Length Then Console.Write(Environment.NewLine & (ids.Length - iDone) & " were not able to be exploded.")
    End Sub

    ''' <summary>-BEDIT [block]: opens the block editor on the block (its name follows or is asked for).</summary>
    Private Shared Sub BlockEdit(ByVal oDoc As Document, ByVal sBlock As String)
        If CShort(Application.GetSystemVariable("BLOCKEDITOR")) <> 0 Then
            Console.Write(Environment.NewLine & "** Command not allowed in Block Editor **")
            Return
        End If
        If sBlock = "" Then sBlock = Ask("Enter block name: ")
        oDoc.OpenBlockEditor(sBlock)
        Console.Write(Environment.NewLine & "Block Editor: " & sBlock)
    End Sub

    ''' <summary>BCLOSE: closes the block editor (its edits were made in the block itself).</summary>
    Private Shared Sub BlockClose(ByVal oDoc As Document)
        If CShort(Application.GetSystemVariable("BLOCKEDITOR")) = 0 Then
            Console.Write(Environment.NewLine & "** Command only allowed in Block Editor **")
            Return
        End If
        oDoc.CloseBlockEditor()
    End Sub

    ''' <summary>
    ''' -LAYER: options until Enter: New (layer names, comma separated), Color (a colour number, then
    ''' the layer names) and Ltype (a loaded linetype, then the layer names).
    ''' </summary>
    Private Shared Sub Layer(ByVal oDoc As Document)
        Dim oDb = oDoc.Database
        While True
            Dim sOption = Ask("Enter an option [New/Color/Ltype]: ").ToUpperInvariant()
            If sOption = "" Then Return
            Using oTr = oDb.TransactionManager.StartTransaction()
                Dim oLayers = CType(oTr.GetObject(oDb.LayerTableId, OpenMode.ForRead), LayerTable)
                If "NEW".StartsWith(sOption) Then
                    For Each sName In Names(Ask("Enter name list for new layer(s): "))
                        If oLayers.Has(sName) Then Continue For
                        oLayers.UpgradeOpen()
                        Dim oLayer As New LayerTableRecord With {.Name = sName}
                        oLayers.Add(oLayer)
                        oTr.AddNewlyCreatedDBObject(oLayer, True)
                    Next
                ElseIf "COLOR".StartsWith(sOption) Then
                    Dim iColour As Short = CShort(AskNumber("New color: ", 7))
                    For Each oLayer In Layers(oTr, oLayers, Ask("Enter name list of layer(s) for color " & iColour & ": "))
                        oLayer.Color = Color.FromColorIndex(ColorMethod.ByAci, iColour)
                    Next
                ElseIf "LTYPE".StartsWith(sOption) Then
                    Dim sType = Ask("Enter a loaded linetype name <Continuous>: ")
                    If sType = "" Then sType = "Continuous"
                    Dim oTypes = CType(oTr.GetObject(oDb.LinetypeTableId, OpenMode.ForRead), LinetypeTable)
                    If Not oTypes.Has(sType) Then
                        Console.Write(Environment.NewLine & "Linetype " & sType & " not found.")
                    Else
                        For Each oLayer In Layers(oTr, oLayers, Ask("Enter name list of layer(s) for linetype """ & sType & """: "))
                            oLayer.LinetypeObjectId = oTypes(sType)
                        Next
                    End If
                Else
                    Console.Write(Environment.NewLine & "Invalid option keyword.")
                End If
                oTr.Commit()
            End Using
        End While
    End Sub

    Private Shared Function Names(ByVal sList As String) As IEnumerable(Of String)
        Return sList.Split(","c).Select(Function(n) n.Trim()).Where(Function(n) n <> "")
    End Function

    ''' <summary>The named layers of the drawing, open for write.</summary>
    Private Shared Function Layers(ByVal oTr As Transaction, ByVal oLayers As LayerTable, ByVal sList As String) As List(Of LayerTableRecord)
        Dim oFound As New List(Of LayerTableRecord)
        For Each sName In Names(sList)
            If oLayers.Has(sName) Then
                oFound.Add(CType(oTr.GetObject(oLayers(sName), OpenMode.ForWrite), LayerTableRecord))
            Else
                Console.Write(Environment.NewLine & "Cannot find layer """ & sName & """.")
            End If
        Next
        Return oFound
    End Function

End Class
