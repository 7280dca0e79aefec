' Modal dialog that collects one Source_TB action for MainWindow.InsertCode. It holds the action
' in cb2 (0 insert, 1 update, 2 delete), plus author, description, type and code, and for update
' or delete an existing entry picked in cb3. On load it fills cb3 with every stored description,
' sorted, and keeps the matching IDs in IDArray at the same indexes. Picking an entry loads its
' row into the fields and sets SelectedID. The OK handler returns True only once its checks pass,
' and the caller then reads the controls and SelectedID directly.
Imports ICSharpCode.AvalonEdit
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.ComponentModel
Imports System.IO
Imports ICSharpCode.AvalonEdit.Highlighting


Public Class Submit_Code
    ''' <summary>
    ''' Both flags start False and become True only in the type and action SelectionChanged
    ''' handlers. Button_Click needs both to be True.
    ''' </summary>
    Dim CheckIfSourceTypeWasClicked, CheckSubmitType As Boolean
    ''' <summary>
    ''' ID of the row loaded through cb3; it stays 0 until an entry is picked. It is Public so
    ''' InsertCode can read it after the dialog closes.
    ''' </summary>
    Public SelectedID As Integer

    ''' <summary>
    ''' IDs kept parallel to cb3.Items. Entry i of each comes from the same row, so
    ''' cb3.SelectedIndex indexes this list.
    ''' </summary>
    Dim IDArray As New ArrayList


    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)

        ' The code text itself is not checked. The two flags become True only through the
        ' SelectionChanged handlers. Update and Delete need an existing entry loaded through cb3.
        If tbAuthor.Text = "" Or tbDescription.Text = "" Or CheckIfSourceTypeWasClicked = False Or CheckSubmitType = False Or (cb2.SelectedIndex > 0 And SelectedID = 0) Then
            MsgBox("all fields must be filled out", MsgBoxStyle.Exclamation)
        Else
            ' Setting DialogResult closes the dialog and makes ShowDialog return True to
            ' InsertCode.
            Me.DialogResult = True
        End If


    End Sub

    Private Sub cbSourceTybe_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbSourceTybe.SelectionChanged

        ' Window_Loaded restores the saved type index, which fires this handler unless that index
        ' is -1. So the type normally already counts as chosen when the dialog opens.
        CheckIfSourceTypeWasClicked = True
        
         ' Same index-to-definition table as MainWindow's handler, without the label.
         If cbSourceTybe.SelectedIndex = 0 Then
            tbCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("ASP/XHTML")
        ElseIf cbSourceTybe.SelectedIndex = 1 Then
            tbCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("Boo")
        ElseIf cbSourceTybe.SelectedIndex = 2 Then
            tbCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("Coco")
        ElseIf cbSourceTybe.SelectedIndex = 3 Then
            tbCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("CSS")
        ElseIf cbSourceTybe.SelectedIndex = 4 Then
            tbCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("C#")
        ElseIf cbSourceTybe.SelectedIndex = 5 Then
            tbCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("VB")
        ElseIf cbSourceTybe.SelectedIndex = 6 Then
            tbCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("C++")
        ElseIf cbSourceTybe.SelectedIndex = 7 Then
            tbCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("HTML")
        ElseIf cbSourceTybe.SelectedIndex = 8 Then
            tbCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("Java")
        ElseIf cbSourceTybe.SelectedIndex = 9 Then
            tbCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("JavaScript")
        ElseIf cbSourceTybe.SelectedIndex = 10 Then
            tbCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("Patch")
        ElseIf cbSourceTybe.SelectedIndex = 11 Then
            tbCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("PHP")
        ElseIf cbSourceTybe.SelectedIndex = 12 Then
            tbCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("PowerShell")
        ElseIf cbSourceTybe.SelectedIndex = 13 Then
            tbCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("TeX")
        ElseIf cbSourceTybe.SelectedIndex = 14 Then
            tbCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("XML")
        ElseIf cbSourceTybe.SelectedIndex = 15 Then
            tbCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("XmlDoc")
        ElseIf cbSourceTybe.SelectedIndex = 16 Then
            tbCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("MarkDown")

        End If

    End Sub
    ''' <summary>
    ''' Runs whether the dialog closes through OK or is cancelled, so the author and type are
    ''' remembered even when nothing is submitted. LastSourceType is the same setting MainWindow
    ''' restores at start.
    ''' </summary>
    Private Sub Window_Closing(sender As Object, e As CancelEventArgs)

        My.Settings.LastAuthor = tbAuthor.Text
        My.Settings.LastSourceType = cbSourceTybe.SelectedIndex
        My.Settings.Save()


    End Sub
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Try
            If My.Settings.LineNumbers = True Then
                tbCode.ShowLineNumbers = True
            Else
                tbCode.ShowLineNumbers = False
            End If
            tbAuthor.Text = My.Settings.LastAuthor
            ' Setting the saved type here fires cbSourceTybe_SelectionChanged, as described there.
            cbSourceTybe.SelectedIndex = My.Settings.LastSourceType
            IDArray.Clear()


            Using cnx As New OleDbConnection(SoftwareSettings.DataConnection)
                cnx.Open()

                ' order by 2 sorts by the second column, Description, so cb3 lists the entries in
                ' description order.
                Dim cmd As New OleDbCommand("Select * from Source_TB order by 2", cnx)
                Dim dr As OleDbDataReader = cmd.ExecuteReader

                While dr.Read()

                    ' Both lists grow in the same loop, which keeps their indexes aligned.
                    ' Duplicate descriptions stay apart because each keeps its own ID.
                    IDArray.Add(dr.Item(0))
                    cb3.Items.Add(dr.Item(1))

                End While
                dr.Close()
                cnx.Close()
                cnx.Dispose()
                cmd.Dispose()
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub cb3_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cb3.SelectionChanged

        Try
            tbCode.Text = ""
            Using cnx As New OleDbConnection(SoftwareSettings.DataConnection)
                cnx.Open()
                ' The placeholders are positional, so the Description value must be added before
                ' the ID value.
                Dim cmd As New OleDbCommand("Select * from Source_TB Where Description = ? and ID=?", cnx)
                cmd.Parameters.AddWithValue("@Description", cb3.SelectedItem)
                cmd.Parameters.AddWithValue("@ID", IDArray(cb3.SelectedIndex))
                Dim dr As OleDbDataReader = cmd.ExecuteReader

                While dr.Read()
                    SelectedID = dr.Item(0)
                    tbDescription.Text = dr.Item(1)
                    ' The stored code is compressed, so UnZip restores the text.
                    tbCode.Text = SoftwareSettings.UnZip(dr.Item(2))
                    ' Converts the stored code back to a combo index: SourceType 6 selects index
                    ' 5, VB. DateStamp is not loaded, and an update stamps today's date anyway.
                    cbSourceTybe.SelectedIndex = dr.Item(3) - 1
                    tbAuthor.Text = dr.Item(4)
                
                End While
                dr.Close()
                cnx.Close()
                cnx.Dispose()
                cmd.Dispose()
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub cb2_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cb2.SelectionChanged
        ' Any selection counts as choosing the action for Button_Click's check.
        CheckSubmitType = True
        ' Update and delete need an existing entry, so only they show the cb3 picker.
        If cb2.SelectedIndex = 1 Or cb2.SelectedIndex = 2 Then
            lb1.Visibility = Windows.Visibility.Visible
            cb3.Visibility = Windows.Visibility.Visible
        Else
            lb1.Visibility = Windows.Visibility.Hidden
            cb3.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    Private Sub Button_Click_2(sender As Object, e As RoutedEventArgs)
        tbCode.Paste()
    End Sub

    Private Sub Button_Click_3(sender As Object, e As RoutedEventArgs)
        tbCode.Cut()
    End Sub

    Private Sub Button_Click_4(sender As Object, e As RoutedEventArgs)
        tbCode.Undo()
    End Sub

    Private Sub Button_Click_5(sender As Object, e As RoutedEventArgs)
        tbCode.Redo()
    End Sub

    Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)
        tbCode.Copy()
    End Sub

    Private Sub Button_Click_6(sender As Object, e As RoutedEventArgs)
        tbCode.SelectAll()
    End Sub

    Private Sub Button_Click_7(sender As Object, e As RoutedEventArgs)
        ' Loads a disk file into the dialog's editor and picks the type from its extension, using
        ' the same case-sensitive table as MainWindow.
        Dim openFileDlg As New Microsoft.Win32.OpenFileDialog()
        ' Shares LoadDefaultExt with MainWindow's open dialog, so both start on the last filter
        ' used.
        openFileDlg.FilterIndex = My.Settings.LoadDefaultExt
        openFileDlg.Filter = "Source Files (*.vb)|*.vb|(*.cs)|*.cs|(*.css)|*.css|(*.html)|*.html|(*.php)|*.php|(*.xml)|*.xml|(*.jave)|*.java|(*.asp)|*.asp|All files (*.*)|*.*"
        Dim result? As Boolean = openFileDlg.ShowDialog()

        ' Process open file dialog box results 
        If result = True Then
            ' Open document 
            Dim filename As String = openFileDlg.FileName
            tbCode.Load(filename)
            If (Path.GetExtension(filename) = ".asp") Then
                cbSourceTybe.SelectedIndex = 0

            ElseIf (Path.GetExtension(filename) = ".aspx") Then
                cbSourceTybe.SelectedIndex = 0

            ElseIf (Path.GetExtension(filename) = ".css") Then
                cbSourceTybe.SelectedIndex = 3

            ElseIf (Path.GetExtension(filename) = ".cs") Then
                cbSourceTybe.SelectedIndex = 4

            ElseIf (Path.GetExtension(filename) = ".vb") Then
                cbSourceTybe.SelectedIndex = 5

            ElseIf (Path.GetExtension(filename) = ".html") Then
                cbSourceTybe.SelectedIndex = 7

            ElseIf (Path.GetExtension(filename) = ".java") Then
                cbSourceTybe.SelectedIndex = 8

            ElseIf (Path.GetExtension(filename) = ".php") Then
                cbSourceTybe.SelectedIndex = 11

            ElseIf (Path.GetExtension(filename) = ".xml") Then
                cbSourceTybe.SelectedIndex = 14

            Else
                ' Other extensions get highlighting from the extension lookup, and the type combo
                ' keeps its previous selection.
                tbCode.SyntaxHighlighting = ICSharpCode.AvalonEdit.Highlighting.HighlightingManager.Instance.GetDefinitionByExtension(Path.GetExtension(filename))

            End If

        End If

        ' Saved even when the dialog was cancelled.
        My.Settings.LoadDefaultExt = openFileDlg.FilterIndex

    End Sub

    ''' <summary>
    ''' Toggles the shared LineNumbers setting. MainWindow's editor reads it only at its own load,
    ''' and its toggle button flips from whatever value is stored.
    ''' </summary>
    Private Sub Button_Click_8(sender As Object, e As RoutedEventArgs)
        If My.Settings.LineNumbers = True Then
            tbCode.ShowLineNumbers = False
            My.Settings.LineNumbers = False
        Else
            tbCode.ShowLineNumbers = True
            My.Settings.LineNumbers = True
        End If
        My.Settings.Save()
    End Sub

  
End Class
