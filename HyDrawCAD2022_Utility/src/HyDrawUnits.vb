Imports System.Data.Odbc
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices

''' <summary>
''' The unit categories of the data database (HyDrawData.db in DataPath) as a drawing uses them:
''' per category its default (primary) unit in each unit system, the other system's unit as the
''' alternate one, and its units by internal name. Read when made.
''' </summary>
Public Class HyDrawUnits

    Public ReadOnly Property Categories As New Units

    ''' <summary>
    ''' The units for the drawing oDocument (the callers pass the active one; it must be open).
    ''' bOption: every caller passes False; it selects nothing here.
    ''' </summary>
    Public Sub New(ByVal oDocument As Document, ByVal bOption As Boolean)
        If oDocument Is Nothing Then Throw New ArgumentNullException(NameOf(oDocument))
        ' Opened by a data class of part 002 (beside this library, which lies below it), as every
        ' data call is: a missing database is made from its scripts.
        Dim oType As Type = Reflection.Assembly.LoadFrom(Path.Combine(Path.GetDirectoryName(GetType(HyDrawUnits).Assembly.Location), "HyDrawDataManagerForApp.dll")).GetType("HyDrawDataManagerForApp.HyDrawGenData")
        Using oData As IDisposable = Activator.CreateInstance(oType, New CUtility().DataPath, New CUtility(), 0)
            Dim oConn As OdbcConnection = oType.GetField("oConn").GetValue(oData)
            Dim oUnits As New DataTable
            Using oAdapter As New OdbcDataAdapter("SELECT UnitCategoryID, InternalName, DisplayName FROM Unit", oConn)
                oAdapter.Fill(oUnits)
            End Using
            Using oCommand As New OdbcCommand("SELECT c.UnitCategoryID, c.InternalName, m.InternalName, i.InternalName FROM UnitCategory c " &
                                              "JOIN Unit m ON m.UnitID = c.UnitIDMetric JOIN Unit i ON i.UnitID = c.UnitIDImperial", oConn)
                Using oReader As OdbcDataReader = oCommand.ExecuteReader()
                    While oReader.Read()
                        Dim oCategory As New UnitCategory With {.ID = oReader.GetInt32(0), .InternalName = oReader.GetString(1),
                            .PrimaryUnitMetric = oReader.GetString(2), .PrimaryUnitImperial = oReader.GetString(3),
                            .AlternateUnitMetric = oReader.GetString(3), .AlternateUnitImperial = oReader.GetString(2)}
                        For Each oRow As DataRow In oUnits.Select("UnitCategoryID = " & oCategory.ID)
                            oCategory.Units.Add(New Unit With {.InternalName = CStr(oRow("InternalName")), .DisplayName = CStr(oRow("DisplayName"))})
                        Next
                        Categories.Add(oCategory)
                    End While
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The unit categories, found by ID.
    ''' </summary>
    Public Class Units

        Private ReadOnly oCategories As New Dictionary(Of Integer, UnitCategory)

        Friend Sub Add(ByVal oCategory As UnitCategory)
            oCategories(oCategory.ID) = oCategory
        End Sub

        ''' <summary>
        ''' The category of that ID, or Nothing.
        ''' </summary>
        Default Public ReadOnly Property UnitCategory(ByVal ID As Integer) As UnitCategory
            Get
                Dim oCategory As UnitCategory = Nothing
                oCategories.TryGetValue(ID, oCategory)
                Return oCategory
            End Get
        End Property

        Public Function UnitCategoryExistByID(ByVal ID As Integer) As Boolean
            Return oCategories.ContainsKey(ID)
        End Function

    End Class

    ''' <summary>
    ''' A unit category; the units are named by their internal names.
    ''' </summary>
    Public Class UnitCategory
        Public Property ID As Integer
        Public Property InternalName As String
        Public Property PrimaryUnitMetric As String
        Public Property PrimaryUnitImperial As String
        Public Property AlternateUnitMetric As String
        Public Property AlternateUnitImperial As String
        Friend ReadOnly Units As New List(Of Unit)

        ''' <summary>
        ''' The category's unit of that internal name, or Nothing.
        ''' </summary>
        Public Function UnitByInternalName(ByVal InternalName As String) As Unit
            Return Units.FirstOrDefault(Function(u) String.Equals(u.InternalName, InternalName, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class Unit
        Public Property InternalName As String
        Public Property DisplayName As String
    End Class

End Class
