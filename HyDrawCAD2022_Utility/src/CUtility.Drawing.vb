Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' The drawing settings kept in the drawing, and the item IDs drawn from them. The settings are
''' the XML of a Settings object in the Xrecord "HyDrawSettings" of the drawing's named objects
''' dictionary, as UTF-8 bytes in binary chunks (group code 1004) of at most 127 bytes.
''' </summary>
Partial Public Class CUtility

    Private Const SettingsRecordName As String = "HyDrawSettings"

    ''' <summary>
    ''' The settings of the drawing (with no drawing given, of the active one); the defaults for no
    ''' drawing. A drawing that keeps none gets the defaults with the unit system of its insertion
    ''' units (INSUNITS): imperial for inches, metric otherwise.
    ''' </summary>
    Public Shared Function ReadData(Optional ByVal oDocument As Document = Nothing) As Settings
        If oDocument Is Nothing Then oDocument = getCurrentDocument()
        If oDocument Is Nothing Then Return New Settings
        Using acTrans As Transaction = oDocument.Database.TransactionManager.StartTransaction()
            Dim oNod As DBDictionary = acTrans.GetObject(oDocument.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
            If Not oNod.Contains(SettingsRecordName) Then
                Dim oDefaults As New Settings
                If oDocument.Database.Insunits = UnitsValue.Inches Then oDefaults.DrawingUnit = Settings.EnumUnitType.Imperial
                Return oDefaults
            End If
            Dim oRecord As Xrecord = acTrans.GetObject(oNod.GetAt(SettingsRecordName), OpenMode.ForRead)
            Dim oBytes As New List(Of Byte)
            For Each oValue As TypedValue In oRecord.Data
                If oValue.TypeCode = DxfCode.BinaryChunk Then oBytes.AddRange(CType(oValue.Value, Byte()))
            Next
            acTrans.Commit()
            Using oReader As New StringReader(Encoding.UTF8.GetString(oBytes.ToArray()))
                Return CType(New XmlSerializer(GetType(Settings)).Deserialize(oReader), Settings)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Stores the settings in the drawing, replacing those kept before.
    ''' </summary>
    Public Shared Sub SaveData(ByVal oSettings As Settings, ByVal oDocument As Document)
        SaveData(oSettings, oDocument.Database)
    End Sub

    ''' <summary>
    ''' Stores the settings in a drawing database (one with no document too).
    ''' </summary>
    Public Shared Sub SaveData(ByVal oSettings As Settings, ByVal oDatabase As Database)
        Dim sXml As New StringBuilder
        Using oWriter As New StringWriter(sXml)
            Call New XmlSerializer(GetType(Settings)).Serialize(oWriter, oSettings)
        End Using
        Dim oBytes As Byte() = Encoding.UTF8.GetBytes(sXml.ToString())
        Dim oBuffer As New ResultBuffer
        For iStart As Integer = 0 To oBytes.Length - 1 Step 127
            Dim oChunk(Math.Min(127, oBytes.Length - iStart) - 1) As Byte
            Array.Copy(oBytes, iStart, oChunk, 0, oChunk.Length)
            oBuffer.Add(New TypedValue(DxfCode.BinaryChunk, oChunk))
        Next
        Using acTrans As Transaction = oDatabase.TransactionManager.StartTransaction()
            Dim oNod As DBDictionary = acTrans.GetObject(oDatabase.NamedObjectsDictionaryId, OpenMode.ForWrite)
            If oNod.Contains(SettingsRecordName) Then
                Dim oRecord As Xrecord = acTrans.GetObject(oNod.GetAt(SettingsRecordName), OpenMode.ForWrite)
                oRecord.Data = oBuffer
            Else
                Dim oRecord As New Xrecord With {.Data = oBuffer}
                oNod.SetAt(SettingsRecordName, oRecord)
                acTrans.AddNewlyCreatedDBObject(oRecord, True)
            End If
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' The next item ID of the Sequential style: the last one used with its number raised by one
    ''' ("7" gives "8", "P12" gives "P13"), or the drawing's start value when none was used yet.
    ''' </summary>
    Public Shared Function GetNewItemID(ByVal oDocument As Document) As String
        Dim oSettings As Settings = ReadData(oDocument)
        Return NextID(oSettings.LastItemIDUsed, oSettings.CompItemIDStartWith)
    End Function

    ''' <summary>
    ''' The next hose ID: the hose prefix and the number after the last hose ID used, or the hose
    ''' start value.
    ''' </summary>
    Public Shared Function GetNewHoseID(ByVal oDocument As Document) As String
        Dim oSettings As Settings = ReadData(oDocument)
        Dim sLast As String = oSettings.LastHoseIDUsed
        If sLast.StartsWith(oSettings.HoseItemIDPrefix) Then sLast = sLast.Substring(oSettings.HoseItemIDPrefix.Length)
        Return oSettings.HoseItemIDPrefix & NextID(sLast, oSettings.HoseItemIDStartWith)
    End Function

    Private Shared Function NextID(ByVal lastID As String, ByVal startWith As String) As String
        Dim iDigits As Integer = lastID.Length
        While iDigits > 0 AndAlso Char.IsDigit(lastID(iDigits - 1))
            iDigits -= 1
        End While
        If lastID = String.Empty OrElse iDigits = lastID.Length Then Return startWith
        Return lastID.Substring(0, iDigits) & (CLng(lastID.Substring(iDigits)) + 1).ToString()
    End Function

    ''' <summary>
    ''' Records the item ID just given, so that GetNewItemID continues after it.
    ''' </summary>
    Public Shared Sub SaveLastItemIDUsed(ByVal itemID As String, ByVal oDocument As Document)
        Dim oSettings As Settings = ReadData(oDocument)
        oSettings.LastItemIDUsed = itemID
        SaveData(oSettings, oDocument)
    End Sub

    ''' <summary>
    ''' The ISO prefix of the drawing (the part before the number in the ISO naming style).
    ''' </summary>
    Public Shared Function GetISOPrefix(ByVal oDocument As Document) As String
        Return ReadData(oDocument).ISOPrefix
    End Function

    ''' <summary>
    ''' The balloon type of that name (any case); None for any other text.
    ''' </summary>
    Public Shared Function GetBalloonTypeIndex(ByVal balloonTypeString As String) As Settings.EnumBalloonType
        Dim eType As Settings.EnumBalloonType
        If [Enum].TryParse(balloonTypeString, True, eType) Then Return eType
        Return Settings.EnumBalloonType.None
    End Function

End Class
