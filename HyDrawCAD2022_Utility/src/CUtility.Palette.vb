Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' What the property palette asks of the utility besides the settings: screen scaling, the right
''' to write to the library, the numbers last used per medium code and per component code, the
''' ISO prefix, the product version and the parts of a file path.
''' </summary>
Partial Public Class CUtility

    ''' <summary>
    ''' A size given for 96 dots per inch, scaled to the screen resolution of the form (the
    ''' screen's when there is no form).
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Integer, ByVal oForm As Control) As Integer
        Dim dDpi As Single = 96
        Try
            Using oGraphics As Drawing.Graphics = If(oForm Is Nothing, Drawing.Graphics.FromHwnd(IntPtr.Zero), oForm.CreateGraphics())
                dDpi = oGraphics.DpiX
            End Using
        Catch ex As Exception
        End Try
        Return CInt(Math.Round(Value * dDpi / 96))
    End Function

    ''' <summary>
    ''' True when the library's data folder may be written (made when missing); otherwise, unless
    ''' bSilent is given as True, a message says so.
    ''' </summary>
    Public Function CheckDataWritePermission(Optional ByVal bSilent As Boolean = True) As Boolean
        Try
            Directory.CreateDirectory(DataPath)
            Dim sProbe As String = Path.Combine(DataPath, "~write.tmp")
            File.WriteAllText(sProbe, String.Empty)
            File.Delete(sProbe)
            Return True
        Catch ex As Exception
            If Not bSilent Then MessageBox.Show("You do not have permission to write to the library (" & DataPath & ").", "HyDraw CAD", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Records the item ID just given to that symbol, so that GetNewItemID continues after it.
    ''' </summary>
    Public Shared Sub SaveLastItemIDUsed(ByVal SymbolID As ObjectId, ByVal itemID As String, ByVal oDocument As Document)
        SaveLastItemIDUsed(itemID, oDocument)
    End Sub

    Public Shared Sub SaveISOPrefix(ByVal Prefix As String, ByVal oDocument As Document)
        Dim oSettings As Settings = ReadData(oDocument)
        oSettings.ISOPrefix = Prefix
        SaveData(oSettings, oDocument)
    End Sub

    ''' <summary>
    ''' The item ID after the one given ("7" gives "8", "P12" gives "P13"; "" gives "1").
    ''' </summary>
    Public Shared Function GetNewItemID(ByVal LastID As String) As String
        Return NextID(LastID, "1")
    End Function

    ''' <summary>
    ''' The next number of a medium code's own series (kept in the drawing).
    ''' </summary>
    Public Shared Function GetNewItemIDMediumCode(ByVal oDocument As Document, ByVal MediumCode As String) As String
        Return NextID(ReadCounter(oDocument, "M:" & MediumCode), "1")
    End Function

    Public Shared Sub SaveLastItemIDUsedWithMediumCode(ByVal ItemID As String, ByVal oDocument As Document, ByVal MediumCode As String)
        SaveCounter(oDocument, "M:" & MediumCode, ItemID)
    End Sub

    ''' <summary>
    ''' The next number of the series of a component type and code (kept in the drawing).
    ''' </summary>
    Public Shared Function GetNewItemIDComponentCode(ByVal oDocument As Document, ByVal ComponentType As String, ByVal ComponentCode As String) As String
        Return NextID(ReadCounter(oDocument, "C:" & ComponentType & ":" & ComponentCode), ReadData(oDocument).CompItemIDStartWith)
    End Function

    Public Shared Sub SaveLastComponentCodeItemIDUsed(ByVal oDocument As Document, ByVal ComponentType As String, ByVal ComponentCode As String, ByVal ItemID As String)
        SaveCounter(oDocument, "C:" & ComponentType & ":" & ComponentCode, ItemID)
    End Sub

    Private Shared Function ReadCounter(ByVal oDocument As Document, ByVal sKey As String) As String
        Dim sEntry As String = ReadData(oDocument).LastIDsBySeries.FirstOrDefault(Function(s) s.StartsWith(sKey & "="))
        Return If(sEntry Is Nothing, String.Empty, sEntry.Substring(sKey.Length + 1))
    End Function

    Private Shared Sub SaveCounter(ByVal oDocument As Document, ByVal sKey As String, ByVal sValue As String)
        Dim oSettings As Settings = ReadData(oDocument)
        oSettings.LastIDsBySeries.RemoveAll(Function(s) s.StartsWith(sKey & "="))
        oSettings.LastIDsBySeries.Add(sKey & "=" & sValue)
        SaveData(oSettings, oDocument)
    End Sub

    ''' <summary>
    ''' The program's version (of this assembly).
    ''' </summary>
    Public ReadOnly Property ProductVersion As String
        Get
            Return GetType(CUtility).Assembly.GetName().Version.ToString()
        End Get
    End Property

    ''' <summary>
    ''' The file name of a path (either separator), and its folder.
    ''' </summary>
    Public Function GetFileName(ByVal FilePath As String) As String
        Return Path.GetFileName(FilePath.Replace("\"c, Path.DirectorySeparatorChar))
    End Function

    Public Function GetFolderPath(ByVal FilePath As String) As String
        Return Path.GetDirectoryName(FilePath.Replace("\"c, Path.DirectorySeparatorChar))
    End Function

End Class

Partial Public Class Settings
    ''' <summary>
    ''' The numbers last used in the series of medium codes and component codes ("key=number").
    ''' </summary>
    Public Property LastIDsBySeries As New List(Of String)
End Class

Partial Public Class HyDrawUnits
    Partial Public Class Units
        ''' <summary>
        ''' The category of that internal name, or Nothing.
        ''' </summary>
        Public Function UnitByInternalName(ByVal InternalName As String) As UnitCategory
            Return oCategories.Values.FirstOrDefault(Function(c) String.Equals(c.InternalName, InternalName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function UnitCategoryExist(ByVal InternalName As String) As Boolean
            Return UnitByInternalName(InternalName) IsNot Nothing
        End Function
    End Class
End Class
