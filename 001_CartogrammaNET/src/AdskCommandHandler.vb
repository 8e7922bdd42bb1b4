' Turns a ribbon button click into an AutoCAD command: Execute reads the command text from the
' clicked RibbonButton's CommandParameter, ignores any other parameter, and CanExecute keeps every
' button enabled.
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports System.Windows.Input
Imports Autodesk.Windows
Public Class AdskCommandHandler
    Implements ICommand
    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements ICommand.CanExecute
        Return True
    End Function

    Public Event CanExecuteChanged(ByVal sender As Object, ByVal e As EventArgs) Implements ICommand.CanExecuteChanged

    Public Sub Execute(ByVal parameter As Object) Implements ICommand.Execute
        Dim lbutton As RibbonButton = TryCast(parameter, RibbonButton)
        If (lbutton IsNot Nothing) Then
            Dim cmd As String = CType(lbutton.CommandParameter, String)
            ' Queues the text on the active drawing's command line, activating that document and
            ' echoing the input.
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(cmd, True, False, True)
        End If
    End Sub
End Class
