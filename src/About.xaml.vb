' Handles the about window: one button closes it, a double-click on one label shows contact
' details in an information message box, and a double-click on another label hands a web address
' to the shell to open.
Imports System.Data.OleDb
Imports System.Windows.Xps
Imports System.IO.Packaging
Imports System.Windows.Markup
Imports System.Windows
Imports System.Windows.Input

Class About

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    Private Sub Label_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        MsgBox("Jane Doe" & vbNewLine & "Company: Sample Apps" & vbNewLine & "Email: jane.doe@sampleapps.example", MsgBoxStyle.Information)
    End Sub

    Private Sub Label_MouseDoubleClick_1(sender As Object, e As MouseButtonEventArgs)
        System.Diagnostics.Process.Start("http://www.sampleapps.example")
    End Sub
End Class
