Imports System.Windows.Forms
Imports System.Data.OleDb
Imports HyDrawCAD_DataInterface
Imports VestLocalization

''' <summary>
''' Shows thumbnails for the symbol rows passed to the constructor and hands the chosen symbol name
''' back through SelectedDrawingName. SetResourceManager must run before any instance is built,
''' because the constructor localizes the controls through the shared manager. On Load,
''' PopulateLinkedSumbols resolves each row's library database and Symbols folder. SetImageListSize
''' then fixes the cell size before FillImageList adds one cropped or placeholder thumbnail and one
''' ListView item per symbol, so image indexes line up. RemoveWhiteSpaceFromImage finds its crop box
''' with four GetNonWhitePixel scans.
''' </summary>
Public Class FSelectSymbol
    ''' <summary>
    ''' Symbol name returned to the caller: Insert sets it from the selected item's Tag, Cancel
    ''' empties it, and it stays Nothing if neither runs.
    ''' </summary>
    Private DrawingName As String
    Private oUtility As New HyDrawCAD2022_Utility.CUtility
    Private allSymbolTable As DataTable
    Private modelCode As String
    ''' <summary>
    ''' Shared by every instance and must be set through SetResourceManager before the constructor
    ''' runs, since the constructor uses it straight away.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager

    Public Function SelectedDrawingName() As String
        SelectedDrawingName = DrawingName
    End Function

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New(ByVal tempTable As DataTable, ByVal mCode As String, ByVal IsSearchByModelCode As Boolean)
        
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        allSymbolTable = tempTable
        modelCode = mCode

        ' For part-number searches the default caption is replaced by the localized text, and Load
        ' still appends mCode to whichever caption is set.
        If IsSearchByModelCode = False Then
            GroupLineModelCode.Caption = resManager.GetString("LinkedSymbolsForPartNumber")
        End If

    End Sub

    Private Sub ButInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButInsert.Click

        If ListViewSymbol.SelectedItems.Count > 0 Then
            DrawingName = ListViewSymbol.SelectedItems(0).Tag.ToString
        End If

        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    ''' <summary>
    ''' Escape also reaches this handler because the form's CancelButton is this button, and the
    ''' handler sets DialogResult to Cancel before closing.
    ''' </summary>
    Private Sub ButCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButCancel.Click
        DrawingName = String.Empty
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub FSelectSymbol_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.GroupLineModelCode.Caption += modelCode
        PopulateLinkedSumbols(allSymbolTable)
    End Sub

    ''' <summary>
    ''' Maps each distinct symbol name to a folder under its library's Symbols directory, then
    ''' passes that map to the sizing and filling steps.
    ''' </summary>
    Private Sub PopulateLinkedSumbols(ByVal allLinkedSymbols As DataTable)
        Dim ImageListImage As New ImageList
        Dim linkedSymbol As String
        Dim libraryID As Integer
        Dim linkedSymbolDetailTable As DataTable
        Dim dbName As String
        Dim dbPath As String
        Dim linkedSymbolFolderName As String = String.Empty
        Dim symbolFilePath As String
        Dim linkedSymbols As New Dictionary(Of String, String)
        Dim linkedSymbolLibraryDetailTable As DataTable

        ListViewSymbol.Items.Clear()
        ImageListImage.ColorDepth = ColorDepth.Depth32Bit

        Dim oUtility As New HyDrawCAD2022_Utility.CUtility
        Dim oSymbolLibraryDataSetting As New HyDrawCAD_DataInterface.HyDrawGenData

        For i = 0 To allLinkedSymbols.Rows.Count - 1
            linkedSymbol = allLinkedSymbols.Rows(i)("SymbolName").ToString
            ' A LibraryID of 0 falls back to the ID of the library named "Hydraulic Symbols".
            libraryID = Integer.Parse(allLinkedSymbols.Rows(i)("LibraryID"))
            If libraryID = 0 Then
                libraryID = oSymbolLibraryDataSetting.GetLibraryID("Hydraulic Symbols")
            End If

            ' If that lookup also gives 0, the method returns at once: later rows are skipped, no
            ' list is built and Insert stays disabled.
            If libraryID = 0 Then Return

            linkedSymbolLibraryDetailTable = oSymbolLibraryDataSetting.GetLibraryDetail(libraryID)

            dbName = linkedSymbolLibraryDetailTable.Rows(0)("DatabaseName")
            dbPath = linkedSymbolLibraryDetailTable.Rows(0)("SymbolLibraryPath")

            Dim databasePath As String = String.Empty
            Dim symbolFolderPath As String = String.Empty

            ' Subsystem libraries sit under SubSystemDataPath; others sit under SymbolLibraryPath
            ' plus the library's folder, so folder Hyd and database S.mdb give
            ' SymbolLibraryPath\Hyd\MenuData\S.mdb.
            If linkedSymbolLibraryDetailTable.Rows(0)("IsSubSystem") = True Then
                databasePath = oUtility.SubSystemDataPath & "\MenuData\" & dbName
                symbolFolderPath = oUtility.SubSystemDataPath & "\Symbols"
            Else
                databasePath = oUtility.SymbolLibraryPath & "\" & dbPath & "\MenuData\" & dbName
                symbolFolderPath = oUtility.SymbolLibraryPath & "\" & dbPath & "\Symbols"
            End If

            Dim oSymbolLibraryData As New SymbolLibraryData(databasePath)
            linkedSymbolDetailTable = oSymbolLibraryData.GetSymbolDetailsByDrawingName(linkedSymbol)
            oSymbolLibraryData.Dispose()
            oSymbolLibraryData = Nothing

            If IsNothing(linkedSymbolDetailTable) = False Then
                ' The last row whose Path can be read wins; rows that throw are ignored, and if
                ' none can be read the folder name stays empty.
                linkedSymbolFolderName = String.Empty
                For k = 0 To linkedSymbolDetailTable.Rows.Count - 1
                    Try
                        linkedSymbolFolderName = linkedSymbolDetailTable.Rows(k)("Path")
                    Catch ex As Exception
                    End Try
                Next

                ' SetImageListSize and FillImageList treat this value as a folder and append "\"
                ' plus the symbol name and ".gif" to reach the image file.
                symbolFilePath = symbolFolderPath & "\" & linkedSymbolFolderName & "\" & linkedSymbolFolderName & "gif"

                If linkedSymbols.ContainsKey(linkedSymbol) = False Then
                    linkedSymbols.Add(linkedSymbol, symbolFilePath)
                End If
            End If
        Next

        ' With no entries there is nothing to pick, so the form closes itself during Load.
        If linkedSymbols.Count = 0 Then
            Close()
        Else
            ' Sizing must come first, because FillImageList draws every bitmap at the ImageList's
            ' final ImageSize.
            SetImageListSize(linkedSymbols, ImageListImage)
            Call FillImageList(linkedSymbols, ImageListImage)
            ListViewSymbol.LargeImageList = ImageListImage
            If ListViewSymbol.Items.Count > 0 Then
                ListViewSymbol.Items(0).Selected = True
                ButInsert.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Width and height are each set separately to the largest cropped size found, at least 48 and
    ''' at most 256; missing files leave them unchanged. Images of 30x120 and 300x40 give a 256x120
    ''' cell.
    ''' </summary>
    Private Sub SetImageListSize(ByVal linkedSymbols As Dictionary(Of String, String), ByRef ImageListImage As ImageList)
        Dim imgX As Integer = 48
        Dim imgY As Integer = 48

        Dim Width As Integer = 0
        Dim Height As Integer = 0

        For Each kvp As KeyValuePair(Of String, String) In linkedSymbols
            If System.IO.File.Exists(kvp.Value & "\" & kvp.Key & ".gif") Then

                Dim fs As New System.IO.FileStream(kvp.Value & "\" & kvp.Key & ".gif", IO.FileMode.Open, IO.FileAccess.Read)
                Dim sourceImage As Image = Image.FromStream(fs)
                Dim myImage As Bitmap = RemoveWhiteSpaceFromImage(sourceImage)
                sourceImage.Dispose()
                ' The stream is closed only after the image has been copied into a new Bitmap,
                ' because an image from Image.FromStream needs its stream while its pixels are
                ' read.
                fs.Close()
                fs.Dispose()

                Width = myImage.Width
                Height = myImage.Height
                myImage.Dispose()
                If Width > 256 Then
                    Width = 256
                End If
                If Height > 256 Then
                    Height = 256
                End If
                If Width > imgX Then
                    imgX = Width
                End If
                If Height > imgY Then
                    imgY = Height
                End If
            End If
        Next
        ImageListImage.ImageSize = New Size(imgX, imgY)
    End Sub

    ''' <summary>
    ''' A single loop adds exactly one image and one item per entry, so cnt is both the image's
    ''' position and the item's ImageIndex, and Tag carries the name that Insert returns.
    ''' </summary>
    Private Sub FillImageList(ByVal linkedSymbols As Dictionary(Of String, String), ByRef ImageListImage As ImageList)
        Dim fs As System.IO.FileStream
        Dim oImage As Image
        Dim bm As Bitmap
        Dim grfx As Graphics
        Dim ratio As Double
        Dim oItem As ListViewItem
        Dim cnt As Integer = 0

        For Each kvp As KeyValuePair(Of String, String) In linkedSymbols
            If System.IO.File.Exists(kvp.Value & "\" & kvp.Key & ".gif") Then
                fs = New System.IO.FileStream(kvp.Value & "\" & kvp.Key & ".gif", IO.FileMode.Open, IO.FileAccess.Read)
                Dim sourceImage As Image = Image.FromStream(fs)
                oImage = RemoveWhiteSpaceFromImage(sourceImage)
                sourceImage.Dispose()
                fs.Close()
                fs.Dispose()

                bm = New Bitmap(ImageListImage.ImageSize.Width, ImageListImage.ImageSize.Height)
                grfx = Graphics.FromImage(bm)
                ' An image that fits is drawn full size at the top left. A larger one is scaled by
                ' the smaller of the two cell ratios, so a 300x40 image in a 256x120 cell uses
                ' ratio 256/300 and is drawn 255x33.
                If (oImage.Width <= ImageListImage.ImageSize.Width And oImage.Height <= ImageListImage.ImageSize.Height) Then
                    grfx.DrawImage(oImage, 0, 0)
                Else 'resize
                    ratio = ImageListImage.ImageSize.Width / oImage.Width
                    If ratio > (ImageListImage.ImageSize.Height / oImage.Height) Then
                        ratio = ImageListImage.ImageSize.Height / oImage.Height
                    End If
                    grfx.DrawImage(oImage, 0, 0, CInt(oImage.Width * ratio) - 1, CInt(oImage.Height * ratio) - 1)
                End If
                grfx.Dispose()
                ImageListImage.Images.Add(bm)
                oImage.Dispose()

                oItem = New ListViewItem("", cnt)
                oItem.Tag = kvp.Key
                oItem.Text = String.Empty
                ListViewSymbol.Items.Add(oItem)
            Else
                ' A missing file still gives a selectable item: the MissingSymbol resource is
                ' drawn unscaled at the top left, and the Tag keeps the symbol name.
                oImage = My.Resources.MissingSymbol
                bm = New Bitmap(ImageListImage.ImageSize.Width, ImageListImage.ImageSize.Height)
                grfx = Graphics.FromImage(bm)
                grfx.DrawImage(oImage, 0, 0)
                grfx.Dispose()
                ImageListImage.Images.Add(bm)

                oItem = New ListViewItem("", cnt)
                oItem.Tag = kvp.Key
                oItem.Text = String.Empty
                ListViewSymbol.Items.Add(oItem)
            End If
            cnt = cnt + 1
        Next
    End Sub

    ''' <summary>
    ''' iTopLeft holds the top edge from scan 1 and iLeft the left edge from scan 2. iTop is the
    ''' exclusive bottom from scan 3 and iRight the exclusive right from scan 4. Content in rows 3-5
    ''' and columns 2-6 gives the rectangle (1, 2, 6, 4).
    ''' </summary>
    Private Function RemoveWhiteSpaceFromImage(ByVal myImage As Image) As Bitmap
        Dim myBitmap As New Bitmap(myImage)
        Dim iTop As Integer = GetNonWhitePixel(myBitmap, 3)
        Dim iLeft As Integer = GetNonWhitePixel(myBitmap, 2)
        Dim iTopLeft As Integer = GetNonWhitePixel(myBitmap, 1)
        Dim iRight As Integer = GetNonWhitePixel(myBitmap, 4)
        ' An all-white image makes every scan return 0, which gives an empty rectangle; if Clone
        ' throws, the uncropped copy is returned.
        Try
            Dim myRectangle As New Rectangle(iLeft, iTopLeft, iRight - iLeft, iTop - iTopLeft)
            Dim croppedBitmap As Bitmap = myBitmap.Clone(myRectangle, myBitmap.PixelFormat)
            myBitmap.Dispose()
            Return croppedBitmap
        Catch exp As Exception
            Return myBitmap
        End Try
    End Function

    ''' <summary>
    ''' Type 1 scans rows top-down, 2 columns left to right, 3 rows bottom-up and 4 columns right to
    ''' left. Types 1 and 2 return one before the first hit, floored at 0; types 3 and 4 return one
    ''' past it. No hit, or any other type, returns 0.
    ''' </summary>
    Public Function GetNonWhitePixel(ByVal objBmp As Bitmap, ByVal iPixelType As Integer) As Integer
        Dim clrPixelColor As System.Drawing.Color
        Dim iRow, iColumn As Integer

        Select Case iPixelType
            Case 1
                For iRow = 0 To objBmp.Height - 1
                    For iColumn = 0 To objBmp.Width - 1
                        clrPixelColor = objBmp.GetPixel(iColumn, iRow)
                        ' Each Hex part has one or two digits, so only 255 in all three channels
                        ' makes FFFFFF. Alpha is ignored, and near-white values such as FE count
                        ' as content.
                        If Hex(clrPixelColor.R) & Hex(clrPixelColor.G) & Hex(clrPixelColor.B) <> "FFFFFF" Then
                            If iRow = 0 Then
                                Return iRow
                            Else
                                Return iRow - 1
                            End If
                        End If
                    Next iColumn
                Next iRow
            Case 2
                For iColumn = 0 To objBmp.Width - 1
                    For iRow = 0 To objBmp.Height - 1
                        clrPixelColor = objBmp.GetPixel(iColumn, iRow)
                        If Hex(clrPixelColor.R) & Hex(clrPixelColor.G) & Hex(clrPixelColor.B) <> "FFFFFF" Then
                            If iColumn = 0 Then
                                Return iColumn
                            Else
                                Return iColumn - 1
                            End If

                        End If
                    Next iRow
                Next iColumn
            Case 3
                For iRow = objBmp.Height - 1 To 0 Step -1
                    For iColumn = 0 To objBmp.Width - 1
                        clrPixelColor = objBmp.GetPixel(iColumn, iRow)
                        If Hex(clrPixelColor.R) & Hex(clrPixelColor.G) & Hex(clrPixelColor.B) <> "FFFFFF" Then
                            If iRow = objBmp.Height - 1 Then
                                Return objBmp.Height
                            Else
                                Return iRow + 1
                            End If
                        End If
                    Next iColumn
                Next iRow
            Case 4
                For iColumn = objBmp.Width - 1 To 0 Step -1
                    For iRow = 0 To objBmp.Height - 1
                        clrPixelColor = objBmp.GetPixel(iColumn, iRow)
                        If Hex(clrPixelColor.R) & Hex(clrPixelColor.G) & Hex(clrPixelColor.B) <> "FFFFFF" Then
                            If iColumn = objBmp.Width - 1 Then
                                Return objBmp.Width
                            Else
                                Return iColumn + 1
                            End If

                        End If
                    Next iRow
                Next iColumn
        End Select
        Return 0
    End Function

    Private Sub FSelectSymbol_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        HyDrawCAD2022_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class
