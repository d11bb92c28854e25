Imports System
Imports System.Data.SqlClient
Imports System.Configuration

Imports HyDrawSystem
Imports HyDrawCAD2022_Utility

''' <summary>
''' Builds a model lookup address and strips unit suffixes from values. The constructor copies
''' the model code, base model and manufacturer from a ModelData. GetUrl then substitutes those
''' values, plus the symbol passed in, into a template read from configuration. RemoveUnit does
''' not use that state.
''' </summary>
Public Class ManufacturerDataInterface

    Private SymbolName As String
    Private Manufacturer As String
    Private ModelCode, ModelFamily As String
    Private oCompdata As ModelData
    Private SymbolComp As ModelData

    Public Function GetUrl(ByVal SymbolName As String) As String
        ' Opens the configuration of the assembly that holds this code, not the host
        ' application, and takes the template from the connection string named
        ' HyDrawModelCodeConfig.
        Dim Config As Configuration = ConfigurationManager.OpenExeConfiguration(Reflection.Assembly.GetExecutingAssembly.Location)
        Dim connectionString As String = Config.ConnectionStrings.ConnectionStrings("HyDrawModelCodeConfig").ConnectionString
        ' Each bracketed token is replaced wherever it appears; a token absent from the
        ' template leaves it unchanged.
        connectionString = connectionString.Replace("[SYMBOL]", SymbolName)
        connectionString = connectionString.Replace("[MANUFACTURER]", Manufacturer)
        connectionString = connectionString.Replace("[MODELCODE]", ModelCode)
        connectionString = connectionString.Replace("[MODELFAMILY]", ModelFamily)
        Return connectionString
    End Function

    Public Sub New(ByVal SymbComp As ModelData)
        SymbolComp = SymbComp
        ModelCode = SymbolComp.Item("ModelCode").Value
        ModelFamily = SymbolComp.Item("BaseModel").Value
        Manufacturer = SymbolComp.Item("Manufacturer").Value
    End Sub

    Public Function RemoveUnit(ByVal Value As String) As String

        Dim aCulture As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("en-US")
        If Value = "" Then
            Return String.Empty
        Else
            Dim RetValue As String = Value
            Dim ValueLen As Integer = Value.Length
            ' Example: "210 bar" uppercases to "210 BAR", so the last three characters are
            ' removed at index 4, leaving "210 ", which the trim turns into "210".
            If Value.ToUpper(aCulture).EndsWith("BAR") Or Value.ToUpper(aCulture).EndsWith("PSI") Then
                Dim i As Integer = ValueLen - 3
                RetValue = Value.Remove(i, 3)
            ElseIf Value.ToUpper(aCulture).EndsWith("GPM") Or Value.ToUpper(aCulture).EndsWith("LPM") Then
                Dim i As Integer = ValueLen - 3
                RetValue = Value.Remove(i, 3)
            ElseIf Value.ToUpper.EndsWith("NM") Then
                Dim i As Integer = ValueLen - 2
                RetValue = Value.Remove(i, 2)
            End If
            ' When no listed suffix matches, the value is given back as it is.
            Return RetValue.Trim
        End If

    End Function


End Class
