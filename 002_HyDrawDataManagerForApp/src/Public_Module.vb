Option Strict Off
Option Explicit On

Imports System
Imports System.Data.OleDb
Imports System.Data
Imports System.DateTime
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows.Forms
Imports System.Windows.Forms.VisualStyles
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Menu
Imports VB = Microsoft.VisualBasic
Imports VestLocalization
Imports HyDrawUtilities

Public Module Public_Module
    ''' <summary>
    ''' Supplies the localized message text for the missing-database warning.
    ''' </summary>
    Private resManager As ResManager = New ResManager()

    Public IsLoginFailMsgShownSubSys As Boolean = False

    ''' <summary>
    ''' Converts the first column of the first row to Boolean, so any non-zero value gives True; an
    ''' empty result or any error gives False. The connection is always closed and disposed, so the
    ''' caller cannot reuse it.
    ''' </summary>
    Public Function RunExecuteScalar(ByVal query As String, ByVal oConn As OleDbConnection) As Boolean
        Try
            Dim oCommand As New OleDbCommand(query, oConn)
            Dim result As Boolean = CBool(oCommand.ExecuteScalar())
            Return result
        Catch
            Return False
        Finally
            oConn.Close()
            oConn.Dispose()
            oConn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Opens a connection to SQLServerName with the given credentials and looks the name up in
    ''' sys.databases; RunExecuteScalar closes that connection.
    ''' </summary>
    Public Function CheckDBExistence(ByVal dbName As String, ByVal plainTextUserName As String, ByVal plainTextPwd As String) As Boolean
        Try

            Dim sSql As String
            Dim sConn As String
            Dim oConn As OleDbConnection
            sConn = "Provider= MSOLEDBSQL; Data Source=" & SQLServerName & "; User id=" & plainTextUserName & "; Password=" & plainTextPwd & ";"
            oConn = New OleDbConnection(sConn)
            oConn.Open()
            ' Doubling single quotes keeps the name inside the literal, so O'Hara becomes
            ' 'O''Hara'.
            sSql = "SELECT database_id FROM sys.databases WHERE Name = '" & Replace(dbName, "'", "''") & "'"
            If RunExecuteScalar(sSql, oConn) = False Then
                ' The warning appears only when the query runs but finds no matching database.
                MsgBox(dbName & " " & resManager.GetString("DoesNotExist") & " " & resManager.GetString("PleaseChooseACorrectDatabase"), , "HyDraw Library Manager " & outility.ReleaseYear)
                Return False
            End If
            Return True
        Catch
            Return False
        End Try
    End Function

End Module
