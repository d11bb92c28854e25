''' <summary>
''' Globals of the library manager that the data manager reads: the SQL Server instance that holds
''' the libraries' databases, and the program's utility object.
''' </summary>
Public Module Globals

    Public SQLServerName As String = String.Empty

    Public outility As New HyDrawCAD2022_Utility.CUtility

End Module
