Imports System.IO
Imports VestResourceManager
Imports HyDrawCAD_DataInterface.GeometryData
Imports WinApi = Microsoft.WindowsAPICodePack.Shell
Imports HyDrawSystem
Imports VestLocalization
Imports HyDrawCAD2022_Utility

''' <summary>
''' Lets the user pick one library CAD file. Load fills the category list. Each change to the
''' category or the file name text re-queries GeometryData and rebinds the grid. Entering a row
''' draws a preview. OK builds the LinkedDocument that callers read through SelectedCADFile.
''' </summary>
Public Class fLinkCADFile

    ''' <summary>
    ''' Created in Load and disposed in the Disposed handler. The grid query and the web-folder test
    ''' in OK both depend on Load having run first.
    ''' </summary>
    Private dataGeometry As HyDrawCAD_DataInterface.GeometryData 'To hold CAD file data related to library
    Dim oSymbolType As String
    Private imageLeftPos As Double
    Private imageTopPos As Double
    Private imageWidthLen As Double
    Private imageHeightLen As Double

    'Private properties
    Dim DIALOGBOXCAPTION As String 'To store the caption of the dialog box 

    'set the resource manager for form
    Private Shared resManager As VestLocalization.ResManager

    Private SelectedLnkdDoc As LinkedDocument

    ''' <summary>
    ''' Must be called before any instance is constructed, because New calls resManager. The value
    ''' is shared by every instance of the form.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Returns Nothing until OK succeeds with a selected row, so callers should check the dialog
    ''' result before reading it.
    ''' </summary>
    Public ReadOnly Property SelectedCADFile() As LinkedDocument
        Get
            Return SelectedLnkdDoc
        End Get
    End Property

    'code to close the form
    Private Sub CmdCancel_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles butCancel.Click
        ' butCancel also carries DialogResult Cancel in the designer, so ShowDialog returns Cancel
        ' and SelectedLnkdDoc is left unset.
        Close()
    End Sub

    Private Sub CmdOK_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles butOK.Click
        Dim folderPath As String
        Dim folderName As String
        Dim bIsWebFolder As Boolean

        'Check if user has selected a file
        If DGVSearchResults.SelectedRows.Count = 0 Then
            ' A fresh grid binding has its first row deselected in PopulateGeometryData, so this
            ' message appears unless the user clicks a row.
            MsgBox(resManager.GetString("SelectFile"), MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If

        SelectedLnkdDoc = New LinkedDocument
        ' Cells are read by column name, so the table from GetGeometry must contain FileName,
        ' CategoryName, FolderName and FolderPath columns.
        SelectedLnkdDoc.FileName = DGVSearchResults.SelectedRows(0).Cells("FileName").Value
        SelectedLnkdDoc.Description = DGVSearchResults.SelectedRows(0).Cells("CategoryName").Value

        'Get file path and folder path
        folderName = DGVSearchResults.SelectedRows(0).Cells("FolderName").Value
        folderPath = DGVSearchResults.SelectedRows(0).Cells("FolderPath").Value

        SelectedLnkdDoc.FolderPath = folderPath & "\" & folderName
        ' Chooses the separator. Local folders are joined with a backslash and web folders with a
        ' forward slash, and no separator is doubled when folderName already starts with one.
        bIsWebFolder = dataGeometry.isWebFolder(folderPath)

        If bIsWebFolder = False Then
            ' Example: folderPath "C:\Lib" with folderName "Pumps" gives "C:\Lib\Pumps", and with
            ' "\Pumps" it also gives "C:\Lib\Pumps".
            If folderName.StartsWith("\") = False Then
                SelectedLnkdDoc.FolderPath = folderPath & "\" & folderName
            Else
                SelectedLnkdDoc.FolderPath = folderPath & folderName
            End If
        Else
            ' Example: folderPath "lib" with folderName "pumps" gives "lib/pumps", and with
            ' "/pumps" it gives the same result.
            If folderName.StartsWith("/") = False Then
                SelectedLnkdDoc.FolderPath = folderPath & "/" & folderName
            Else
                SelectedLnkdDoc.FolderPath = folderPath & folderName
            End If
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub fLinkCADFile_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) _
                                        Handles Me.Disposed
        ' The form can be disposed without ever being loaded, in which case dataGeometry is still
        ' Nothing.
        If dataGeometry IsNot Nothing Then
            dataGeometry.Dispose()
            dataGeometry = Nothing
        End If
    End Sub

    Private Sub FInsertGeometry_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) _
                                        Handles MyBase.Load

        Dim i As Integer
        Dim cadCategories As DataTable

        Me.Text = resManager.GetString("SelectCADFile")
        dataGeometry = New HyDrawCAD_DataInterface.GeometryData
        cmbCategory.Items.Add(resManager.GetString("AllCategories"))

        ' Read by the column name "CategoryName", while populateCategories reads column index 0 of
        ' the same table.
        cadCategories = dataGeometry.GetCategories
        For i = 0 To cadCategories.Rows.Count - 1 Step 1
            cmbCategory.Items.Add(cadCategories.Rows(i).Item("CategoryName"))
        Next
        ' Setting the index raises SelectedIndexChanged, which runs the first grid query, so
        ' dataGeometry must already be assigned above.
        cmbCategory.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Rebuilds the category list and then tries to reselect the category that was chosen before.
    ''' Any exception from that restore is swallowed.
    ''' </summary>
    Private Sub populateCategories()
        Dim i As Integer
        Dim cadCategories As DataTable
        Dim strPrevSelCat As String

        cadCategories = dataGeometry.GetCategories
        strPrevSelCat = cmbCategory.Text

        cmbCategory.Items.Clear()
        cmbCategory.Items.Add(resManager.GetString("AllCategories"))

        For i = 0 To cadCategories.Rows.Count - 1 Step 1
            cmbCategory.Items.Add(cadCategories.Rows(i).Item(0))
        Next

        If strPrevSelCat <> String.Empty Then
            Try
                cmbCategory.Text = strPrevSelCat
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub PopulateGeometryData()

        Dim strCategories As String
        Dim bindCadFiles As BindingSource
        Dim cadfiles As DataTable

        strCategories = String.Empty
        ' Index 0 is the all-categories entry, so an empty string is passed to mean no category
        ' filter.
        If (cmbCategory.SelectedIndex > 0) Then
            strCategories = cmbCategory.Text
        End If
        ' Unbinding first leaves the grid empty when the query returns Nothing or no rows, instead
        ' of showing stale results.
        DGVSearchResults.DataSource = Nothing

        cadfiles = dataGeometry.GetGeometry(strCategories, TxtfilterFileName.Text)

        If Not cadfiles Is Nothing Then
            If cadfiles.Rows.Count > 0 Then
                bindCadFiles = New BindingSource(cadfiles, Nothing)
                DGVSearchResults.DataSource = bindCadFiles
                For col As Integer = 0 To DGVSearchResults.ColumnCount - 1 Step 1
                    ' Header text comes from a resource key made of the column name plus "ColCad",
                    ' for example "FileName" becomes "FileNameColCad".
                    DGVSearchResults.Columns(col).HeaderText = resManager.GetString(DGVSearchResults.Columns(col).Name & "ColCad")
                    DGVSearchResults.Columns(col).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                Next
                ' Moves the third bound column to the last display position, which requires the
                ' table to have at least three columns.
                DGVSearchResults.Columns(2).DisplayIndex = DGVSearchResults.ColumnCount - 1
                lblResultStatus.Visible = False
            Else
                lblResultStatus.Visible = True
            End If
            cadfiles = Nothing
        End If

        If DGVSearchResults.RowCount > 0 Then
            ' Clears the default selection of the first row, so OK demands an explicit choice from
            ' the user.
            DGVSearchResults.Rows(0).Selected = False
        End If
        DGVSearchResults.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

    End Sub

    ''' <summary>
    ''' Builds folderPath\folderName\fileName, always with backslashes, for example "C:\Lib",
    ''' "Pumps", "p1.dwg" gives "C:\Lib\Pumps\p1.dwg". Nothing is drawn if the file is missing.
    ''' </summary>
    Private Sub DGVSearchResults_RowEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DGVSearchResults.RowEnter
        Dim filename As String
        Dim foldername As String
        Dim folderpath As String

        filename = DGVSearchResults.Rows(e.RowIndex).Cells("FileName").Value
        foldername = DGVSearchResults.Rows(e.RowIndex).Cells("FolderName").Value
        folderpath = DGVSearchResults.Rows(e.RowIndex).Cells("FolderPath").Value
        Image1.Image = Nothing
        If Image1.BackgroundImage IsNot Nothing Then
            Dim oldImage As Image = Image1.BackgroundImage
            Image1.BackgroundImage = Nothing
            oldImage.Dispose()
        End If

        If filename = String.Empty Then
            Exit Sub
        End If

        filename = folderpath & "\" & foldername & "\" & filename
        If File.Exists(filename) = False Then
            Exit Sub
        End If

        ' The test is a substring match anywhere in the path. Inventor part and assembly files go
        ' through Apprentice, and everything else uses the shell thumbnail.
        If filename.Contains(".ipt") Or filename.Contains(".iam") Then
            ShowPreviewWinAPI_IPT(filename, Image1)
        Else
            ShowPreviewWinAPI(filename, Image1)
        End If


    End Sub


    ''' <summary>
    ''' Opens the file with Apprentice, reads the Thumbnail property from the summary property set,
    ''' converts it to an Image and scales it to the box size. Every failure is silently ignored, so
    ''' the preview stays blank.
    ''' </summary>
    Private Sub ShowPreviewWinAPI_IPT(ByVal strFileName As String, ByRef oPictureBox As PictureBox)

        Try

            Dim IpartServerCom As New Inventor.ApprenticeServerComponent
            Dim ipartServerImp As Inventor.ApprenticeServerDocument

            ipartServerImp = IpartServerCom.Open(strFileName)

            Dim ipartsPropSets As Inventor.PropertySets = ipartServerImp.PropertySets

            Dim onePageProps As Inventor.PropertySet = ipartsPropSets.Item("Inventor Summary Information")
            Dim thumbnailprop As Inventor.Property = onePageProps.Item("Thumbnail")

            Dim IM As Inventor.IPictureDisp = thumbnailprop.Value

            Dim asdImage As Image = Microsoft.VisualBasic.Compatibility.VB6.Support.IPictureDispToImage(IM)
            oPictureBox.BackgroundImage = asdImage.GetThumbnailImage(oPictureBox.Width, oPictureBox.Height, Nothing, Nothing)
            oPictureBox.BackgroundImageLayout = ImageLayout.Zoom
            oPictureBox.Refresh()

        Catch ex As Exception

        End Try

    End Sub


    Private Sub ShowPreviewWinAPI(ByVal strFileName As String, ByRef oPictureBox As PictureBox)

        Dim pictureImage As WinApi.ShellFile = Nothing
        Try
            Dim bmpNew As Bitmap

            pictureImage = WinApi.ShellFile.FromFilePath(strFileName)
            bmpNew = pictureImage.Thumbnail.ExtraLargeBitmap
            ' The pixel at (2,2) is taken as the background colour and made transparent, so the
            ' thumbnail blends into the box.
            bmpNew.MakeTransparent(bmpNew.GetPixel(2, 2))
            Dim oldBackground As Image = oPictureBox.BackgroundImage
            oPictureBox.BackgroundImage = bmpNew
            If oldBackground IsNot Nothing Then oldBackground.Dispose()
            oPictureBox.BackgroundImageLayout = ImageLayout.Zoom
            oPictureBox.Refresh()
            bmpNew = Nothing

            pictureImage.Dispose()
            pictureImage = Nothing

        Catch ex As Exception
            ' Unlike the Inventor path, a shell thumbnail failure is reported to the user in a
            ' message box.
            MsgBox(ex.Message)
        Finally
            If pictureImage IsNot Nothing Then pictureImage.Dispose()
        End Try

    End Sub


    Private Sub DGVComponentDataSearchResults_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGVSearchResults.Sorted

    End Sub

    Private Sub cmbCategory_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCategory.SelectedIndexChanged
        PopulateGeometryData()
    End Sub

    ''' <summary>
    ''' Each keystroke re-runs the full query and rebinds the grid.
    ''' </summary>
    Private Sub TxtfilterFileName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtfilterFileName.TextChanged
        PopulateGeometryData()
    End Sub

    Public Sub New()

        Me.InitializeComponent()
        ' Relies on SetResourceManager having been called first, because resManager is Shared and
        ' starts as Nothing.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

    End Sub

    Private Sub fLinkCADFile_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Runs on Shown, after the CenterParent start position has already been applied.
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    Private Sub lblResultStatus_Click(sender As Object, e As EventArgs) Handles lblResultStatus.Click

    End Sub
End Class
