Imports Autodesk.Windows
Imports HyDrawCAD2022_Utility
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' Command handler of the ribbon buttons built in code: a click sends the button's
''' CommandParameter (the command name, with its trailing space or without) to the active drawing.
''' </summary>
Public Class AdskCommandHandler
    Implements System.Windows.Input.ICommand

    Public Event CanExecuteChanged As EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged

    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
        Return True
    End Function

    Public Overridable Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
        Dim oItem As RibbonCommandItem = TryCast(parameter, RibbonCommandItem)
        If oItem Is Nothing OrElse oItem.CommandParameter Is Nothing Then Exit Sub
        Dim oDoc = Application.DocumentManager.MdiActiveDocument
        If oDoc Is Nothing Then Exit Sub
        oDoc.SendStringToExecute(CStr(oItem.CommandParameter), True, False, True)
    End Sub

End Class

''' <summary>
''' Command handler of the line buttons (the Draw panel and the connection row's More menu): like
''' AdskCommandHandler, after cancelling a running command; a More item (its Tag CustomLine) answers
''' the command's first prompt with its Id, the connection type's internal name.
''' </summary>
Public Class AdskCommandHandlerArx
    Inherits AdskCommandHandler

    Public Overrides Sub Execute(ByVal parameter As Object)
        Dim oItem As RibbonCommandItem = TryCast(parameter, RibbonCommandItem)
        If oItem Is Nothing OrElse oItem.CommandParameter Is Nothing Then Exit Sub
        Dim oDoc = Application.DocumentManager.MdiActiveDocument
        If oDoc Is Nothing Then Exit Sub
        Dim sCommand As String = ChrW(3) & ChrW(3) & CStr(oItem.CommandParameter)
        If "CustomLine".Equals(oItem.Tag) Then sCommand &= oItem.Id & " "
        oDoc.SendStringToExecute(sCommand, True, False, True)
    End Sub

End Class

''' <summary>
''' Command handler of the Auto Connect button: a click switches the active drawing between
''' automatic and manual connection (its IsManualConnection setting, 0 automatic) and checks the
''' button while connection is automatic.
''' </summary>
Public Class AdskCommandHandlerChangeSettings
    Inherits AdskCommandHandler

    Public Overrides Sub Execute(ByVal parameter As Object)
        Dim oDoc = Application.DocumentManager.MdiActiveDocument
        If oDoc Is Nothing Then Exit Sub
        Dim oSettings As Settings = CUtility.ReadData(oDoc)
        oSettings.IsManualConnection = If(oSettings.IsManualConnection = 0, 1, 0)
        Using oDoc.LockDocument()
            CUtility.SaveData(oSettings, oDoc)
        End Using
        Dim oButton As RibbonButton = TryCast(parameter, RibbonButton)
        If oButton IsNot Nothing Then oButton.IsChecked = (oSettings.IsManualConnection = 0)
    End Sub

End Class
