' Main window of a code snippet store that keeps entries in an Access table and edits them in an
' AvalonEdit editor. Text reaches the editor mainly from a database row picked in the Search
' dialog (GetCode), from a disk file (Button_Click_10) or from typing. It is stored through
' InsertCode and the Submit_Code dialog, written to disk by SaveToFile, or printed.
' SourceFileInUse and FileHasEdit are the shared state: edits are tracked only while a disk file
' path is held. GetCode, New, Open and Home offer to save a modified file before they reset both.
' A type's combo index is always its stored SourceType code minus one.
Imports System.Data.OleDb
Imports System.IO
Imports Microsoft.Win32
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports ICSharpCode.AvalonEdit
Imports ICSharpCode.AvalonEdit.Document
Imports ICSharpCode.AvalonEdit.Highlighting


''' <summary>
''' Interaction logic for MainWindow.xaml
''' </summary>
Partial Public Class MainWindow
    ''' <summary>
    ''' Path of the disk file the editor text came from. It is empty when the text was typed,
    ''' cleared or loaded from the database. SaveToFile branches on it.
    ''' </summary>
    Dim SourceFileInUse As String
    ''' <summary>
    ''' True once the text has changed after a disk file was loaded. TextCode_TextChanged sets it
    ''' only while SourceFileInUse is non-empty, so text loaded from the database never triggers an
    ''' unsaved-changes prompt.
    ''' </summary>
    Dim FileHasEdit As Boolean = False
    ''' <summary>
    ''' Set by the caller before InsertCode. True pre-fills Submit_Code with the editor's text and
    ''' type; False opens the dialog blank.
    ''' </summary>
    Dim MainCodeViewSubmit As Boolean = False
    ''' <summary>
    ''' Restores persisted settings, shows the HTML home page in Source1 and, as the last step,
    ''' creates the database file if it is missing.
    ''' </summary>
    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        'Load user lasted saved options
        If My.Settings.LineNumbers = True Then
            Me.TextCode.ShowLineNumbers = True
        Else
            Me.TextCode.ShowLineNumbers = False
        End If
        ' Adds AvalonEdit's find panel to the editor. Installing it once at load covers the
        ' window's whole life.
        ICSharpCode.AvalonEdit.Search.SearchPanel.Install(TextCode)
        ' Must run before the four assignments below, because it rewrites the stored position they
        ' read.
        MoveIntoView()
        Me.Top = My.Settings.MainWindowTop
        Me.Left = My.Settings.MainWindowLeft
        Me.Height = My.Settings.MainWindowHeight
        Me.Width = My.Settings.MainWindowWidth
        Me.WindowState = My.Settings.MainWindowState
        'Set Source type combobox
        Me.cbSourceTybe.SelectedIndex = My.Settings.LastSourceType

        'Load Home page
        Source1.NavigateToString(SoftwareSettings.HomePage)
        Source1.Visibility = Windows.Visibility.Visible
        ' Only COM errors are caught inside CreateAccessDatabase, so any other failure there
        ' escapes this handler.
        CreateAccessDatabase()

    End Sub
    ''' <summary>
    ''' Runs when the window closes, including through the exit menu. It offers to save a modified
    ''' disk file and then persists the window geometry and state. The prompt has no Cancel and
    ''' e.Cancel is never set, so the close always goes ahead.
    ''' </summary>
    Private Sub Window_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim OpenStatusResponse As MsgBoxResult

        'check for unsaved files
        If FileHasEdit = True And SourceFileInUse <> "" Then
            OpenStatusResponse = MsgBox("Do you want to save the changes to this file?", MsgBoxStyle.YesNo, Nothing)
            If OpenStatusResponse = MsgBoxResult.Yes Then
                ' A path is held here, so SaveToFile takes its overwrite branch and asks once more
                ' before writing.
                SaveToFile() 'Calls Save to file() function 
            End If
        End If

        'Save User data
        My.Settings.MainWindowTop = Me.Top
        My.Settings.MainWindowLeft = Me.Left
        My.Settings.MainWindowHeight = Me.Height
        My.Settings.MainWindowWidth = Me.Width
        My.Settings.MainWindowState = Me.WindowState
        ' Save writes every changed setting, including values set elsewhere without their own
        ' Save, such as LastSourceType and SaveDefaultExt.
        My.Settings.Save()

    End Sub
    ''' <summary>
    ''' Clamps the stored position before Window_Loaded applies it. When more than half the window
    ''' would fall past the bottom or right edge, the window is moved to sit against that edge.
    ''' Example: top 900 and height 400 on a 1080-high screen give 900 + 200 = 1100 &gt; 1080, so
    ''' top becomes 1080 - 400 = 680.
    ''' </summary>
    Sub MoveIntoView()
        'check to see if window pops up outside of screen
        If My.Settings.MainWindowTop + (My.Settings.MainWindowHeight / 2) > SystemParameters.VirtualScreenHeight Then
            My.Settings.MainWindowTop = SystemParameters.VirtualScreenHeight - My.Settings.MainWindowHeight
        End If

        If My.Settings.MainWindowLeft + (My.Settings.MainWindowWidth / 2) > SystemParameters.VirtualScreenWidth Then
            My.Settings.MainWindowLeft = SystemParameters.VirtualScreenWidth - My.Settings.MainWindowWidth
        End If

        'kick it just a little inside if it is halfway off the top or left side 
        If My.Settings.MainWindowTop < 0 Then
            My.Settings.MainWindowTop = 0
        End If

        If My.Settings.MainWindowLeft < 0 Then
            My.Settings.MainWindowLeft = 0
        End If
    End Sub

    ''' <summary>
    ''' Menu route to the submit dialog, opened blank.
    ''' </summary>
    Private Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)
        MainCodeViewSubmit = False
        InsertCode()

    End Sub
    ''' <summary>
    ''' Menu route that loads a stored entry into the editor.
    ''' </summary>
    Private Sub MenuItem_Click_1(sender As Object, e As RoutedEventArgs)
        GetCode()

    End Sub
    ''' <summary>
    ''' Toolbar route that submits the editor's current text and type.
    ''' </summary>
    Private Sub Button_Click_9(sender As Object, e As RoutedEventArgs)
        MainCodeViewSubmit = True
        InsertCode()
    End Sub

    ''' <summary>
    ''' Loads one stored entry into the editor. It offers to save a modified disk file, lets the
    ''' user pick an entry in the Search dialog and reads that row by its ID. It then shows the
    ''' editor and toolbar in place of the home page.
    ''' </summary>
    Private Sub GetCode()

        Try
            Dim Results As MsgBoxResult

            'check for unsaved files
            If FileHasEdit = True And SourceFileInUse <> "" Then
                Results = MsgBox("Do you want to save the changes to this file?", MsgBoxStyle.YesNo, Nothing)
                If Results = MsgBoxResult.Yes Then
                    SaveToFile() 'Calls Save to file() function 
                End If
            End If

            ' The dialog's SRID property supplies the ID bound to the query below.
            Dim sourcefinding As New Search()

            ' A False result returns before any database work, leaving the editor untouched.
            If sourcefinding.ShowDialog = False Then Return
            Using OpenDatabase As OleDbConnection = New  _
                       OleDbConnection(SoftwareSettings.DataConnection)

                ' The Using block closes the connection even when the read throws.
                OpenDatabase.Open()    'open the database

                ' ID is the table's primary key, so at most one row matches. With no match the
                ' loop body never runs and the editor keeps its text.
                Dim TableCommand As OleDbCommand = New  _
                      OleDbCommand("Select * from Source_TB Where ID = @ID", OpenDatabase)
                TableCommand.Parameters.Add( _
                                    New OleDbParameter("@ID", OleDbType.Integer)).Value = sourcefinding.SRID

                Dim TableReader As OleDbDataReader = TableCommand.ExecuteReader 'setup a datareader to read the data

                While TableReader.Read  'step through the records one at a time 
                    ' Column ordinals follow the CREATE TABLE in CreateAccessDatabase: 1
                    ' Description, 2 SourceData, 3 SourceType code, 4 Authors, 5 DateStamp.
                    ' SourceData holds what InsertCode wrote through SoftwareSettings.Zip, so it
                    ' goes through UnZip before display.
                    Dim tempstring As String = SoftwareSettings.UnZip(TableReader.Item(2))
                    ' The editor is cleared first, so a SourceType code outside 1 to 17 leaves it
                    ' empty instead of showing the previous text.
                    TextCode.Text = ""
                    ' Each branch maps stored code n to combo index n - 1. For example, code 6
                    ' selects index 5, VB. When the index changes, cbSourceTybe_SelectionChanged
                    ' applies the matching highlighting before the text is set.
                    If TableReader.Item(3) = 1 Then
                        'ASP/XHTML
                        Me.cbSourceTybe.SelectedIndex = 0
                        Me.TextCode.Text = tempstring
                    ElseIf TableReader.Item(3) = 2 Then
                        'Boo
                        Me.cbSourceTybe.SelectedIndex = 1
                        Me.TextCode.Text = tempstring
                    ElseIf TableReader.Item(3) = 3 Then
                        'Coco
                        Me.cbSourceTybe.SelectedIndex = 2
                        Me.TextCode.Text = tempstring
                    ElseIf TableReader.Item(3) = 4 Then
                        'CSS
                        Me.cbSourceTybe.SelectedIndex = 3
                        Me.TextCode.Text = tempstring
                    ElseIf TableReader.Item(3) = 5 Then
                        'C#
                        Me.cbSourceTybe.SelectedIndex = 4
                        Me.TextCode.Text = tempstring
                    ElseIf TableReader.Item(3) = 6 Then
                        'VB
                        Me.cbSourceTybe.SelectedIndex = 5
                        Me.TextCode.Text = tempstring
                    ElseIf TableReader.Item(3) = 7 Then
                        'C++
                        Me.cbSourceTybe.SelectedIndex = 6
                        Me.TextCode.Text = tempstring
                    ElseIf TableReader.Item(3) = 8 Then
                        'HTML
                        Me.cbSourceTybe.SelectedIndex = 7
                        Me.TextCode.Text = tempstring
                    ElseIf TableReader.Item(3) = 9 Then
                        'Java
                        Me.cbSourceTybe.SelectedIndex = 8
                        Me.TextCode.Text = tempstring
                    ElseIf TableReader.Item(3) = 10 Then
                        'JavaScript
                        Me.cbSourceTybe.SelectedIndex = 9
                        Me.TextCode.Text = tempstring
                    ElseIf TableReader.Item(3) = 11 Then
                        'Patch
                        Me.cbSourceTybe.SelectedIndex = 10
                        Me.TextCode.Text = tempstring
                    ElseIf TableReader.Item(3) = 12 Then
                        'PHP
                        Me.cbSourceTybe.SelectedIndex = 11
                        Me.TextCode.Text = tempstring
                    ElseIf TableReader.Item(3) = 13 Then
                        'PowerShell
                        Me.cbSourceTybe.SelectedIndex = 12
                        Me.TextCode.Text = tempstring
                    ElseIf TableReader.Item(3) = 14 Then
                        'TEX
                        Me.cbSourceTybe.SelectedIndex = 13
                        Me.TextCode.Text = tempstring
                    ElseIf TableReader.Item(3) = 15 Then
                        'XML
                        Me.cbSourceTybe.SelectedIndex = 14
                        Me.TextCode.Text = tempstring
                    ElseIf TableReader.Item(3) = 16 Then
                        'XMLDoc
                        Me.cbSourceTybe.SelectedIndex = 15
                        Me.TextCode.Text = tempstring
                    ElseIf TableReader.Item(3) = 17 Then
                        'MarkDown
                        Me.cbSourceTybe.SelectedIndex = 16
                        Me.TextCode.Text = tempstring
                    End If

                    ' The row values are converted to text implicitly. A DBNull in these columns
                    ' raises an exception, which the Catch below reports.
                    tbDescription.Text = TableReader.Item(1)
                    tbAuthor.Text = TableReader.Item(4)
                    tbDate.Text = TableReader.Item(5)
                    Source1.Visibility = Windows.Visibility.Hidden
                    TextCode.Visibility = Windows.Visibility.Visible
                    ' The editor and toolbar are shown as a pair. MenuItem_Click_7 and
                    ' MenuItem_Click_2 use their visibility to tell which view is active.
                    toolBar.Visibility = Windows.Visibility.Visible

                End While
                TableReader.Close()   'close the reader
                OpenDatabase.Close()  'close the database 
                OpenDatabase.Dispose()
                TableCommand.Dispose()
            End Using
            ' Reset after the load because assigning TextCode.Text above fired TextChanged while
            ' an earlier file path could still be set, which would mark the database text as
            ' edited.
            SourceFileInUse = ""
            FileHasEdit = False

        Catch ex As Exception
            ' Any failure, such as a missing database or provider, is shown as the full exception
            ' text.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try


    End Sub


    ''' <summary>
    ''' Opens Submit_Code and, when it returns True, applies the chosen action to Source_TB. cb2
    ''' index 0 inserts a new row, 1 updates and 2 deletes the entry whose ID the dialog exposes in
    ''' SelectedID.
    ''' </summary>
    Private Sub InsertCode()

        Try
            Dim Submitcodeform As New Submit_Code()
            Dim iSource As Integer
            ' Csetup the target for the insert 
            If MainCodeViewSubmit = True Then
                ' Only the toolbar route copies the editor's text and type index into the dialog
                ' before it opens.
                Submitcodeform.tbCode.Text = Me.TextCode.Text
                Submitcodeform.cbSourceTybe.SelectedIndex = Me.cbSourceTybe.SelectedIndex
            End If
            If Submitcodeform.ShowDialog = True Then
                ' Converts the dialog's combo index to the stored SourceType code, index + 1. For
                ' example, index 4, C#, is stored as 5. An index outside 0 to 16 leaves iSource at
                ' its default 0.
                If Submitcodeform.cbSourceTybe.SelectedIndex = 0 Then
                    'ASP/XHTML
                    iSource = 1
                ElseIf Submitcodeform.cbSourceTybe.SelectedIndex = 1 Then
                    'Boo
                    iSource = 2
                ElseIf Submitcodeform.cbSourceTybe.SelectedIndex = 2 Then
                    'Coco
                    iSource = 3
                ElseIf Submitcodeform.cbSourceTybe.SelectedIndex = 3 Then
                    'CSS
                    iSource = 4
                ElseIf Submitcodeform.cbSourceTybe.SelectedIndex = 4 Then
                    'C#
                    iSource = 5
                ElseIf Submitcodeform.cbSourceTybe.SelectedIndex = 5 Then
                    'VB
                    iSource = 6
                ElseIf Submitcodeform.cbSourceTybe.SelectedIndex = 6 Then
                    'C++
                    iSource = 7
                ElseIf Submitcodeform.cbSourceTybe.SelectedIndex = 7 Then
                    'HTML
                    iSource = 8
                ElseIf Submitcodeform.cbSourceTybe.SelectedIndex = 8 Then
                    'Java
                    iSource = 9
                ElseIf Submitcodeform.cbSourceTybe.SelectedIndex = 9 Then
                    'JavaScript
                    iSource = 10
                ElseIf Submitcodeform.cbSourceTybe.SelectedIndex = 10 Then
                    'Patch
                    iSource = 11
                ElseIf Submitcodeform.cbSourceTybe.SelectedIndex = 11 Then
                    'PHP
                    iSource = 12
                ElseIf Submitcodeform.cbSourceTybe.SelectedIndex = 12 Then
                    'PowerShell
                    iSource = 13
                ElseIf Submitcodeform.cbSourceTybe.SelectedIndex = 13 Then
                    'TEX
                    iSource = 14
                ElseIf Submitcodeform.cbSourceTybe.SelectedIndex = 14 Then
                    'XML
                    iSource = 15
                ElseIf Submitcodeform.cbSourceTybe.SelectedIndex = 15 Then
                    'XMLDoc
                    iSource = 16
                ElseIf Submitcodeform.cbSourceTybe.SelectedIndex = 16 Then
                    'MarkDown
                    iSource = 17
                End If

                ' The text comes from the dialog, not the main editor, so any edits made inside
                ' the dialog are what gets stored.
                Dim source As String = Submitcodeform.tbCode.Text

                ' cb2 index 0 inserts a new row. ID is a COUNTER column, so the database assigns
                ' it.
                If Submitcodeform.cb2.SelectedIndex = 0 Then

                    Dim strSQL As String
                    strSQL = "insert into Source_TB(Description,SourceData,SourceType,Authors,DateStamp) values (@Description,@SourceData,@SourceType,@Authors,@DateStamp)"

                    Dim conn As OleDb.OleDbConnection
                    Dim comm As OleDb.OleDbCommand


                    conn = New OleDb.OleDbConnection( _
                            SoftwareSettings.DataConnection)
                    comm = New OleDb.OleDbCommand(strSQL, conn)
                    ' OleDb binds these parameters by position, not by name, so the Add order must
                    ' match the placeholder order in strSQL.
                    comm.Parameters.Add( _
                                        New OleDb.OleDbParameter("@Description", OleDbType.Char)).Value = Submitcodeform.tbDescription.Text
                    ' The code is compressed through SoftwareSettings.Zip before storage; GetCode
                    ' and Submit_Code pass it through UnZip when reading.
                    comm.Parameters.Add( _
                                        New OleDb.OleDbParameter("@SourceData", OleDbType.Char)).Value = SoftwareSettings.Zip(source)
                    comm.Parameters.Add( _
                                       New OleDb.OleDbParameter("@SourceType", OleDbType.Integer)).Value = iSource
                    comm.Parameters.Add( _
                                       New OleDb.OleDbParameter("@Authors", OleDbType.Char)).Value = Submitcodeform.tbAuthor.Text
                    ' Today carries the current date with a zero time of day.
                    comm.Parameters.Add( _
                                       New OleDb.OleDbParameter("@DateStamp", OleDbType.Date)).Value = Today


                    ' The Using block closes the connection whether the insert finishes or throws.
                    ' A failure skips the confirmation message and reaches the Catch.
                    Using conn
                        conn.Open()
                        comm.ExecuteNonQuery()
                    End Using
                    conn.Close()
                    conn.Dispose()


                    comm.Dispose()
                    MsgBox("Code saved to database.", MsgBoxStyle.Information, Nothing)

                End If

                ' cb2 index 1 rewrites every column of the existing row, including DateStamp,
                ' which becomes today's date. Submit_Code returns True for this action only once
                ' SelectedID is non-zero.
                If Submitcodeform.cb2.SelectedIndex = 1 Then


                    Dim strSQL As String
                    ' The target row is the one loaded into the dialog through cb3, identified by
                    ' its SelectedID.
                    strSQL = "UPDATE Source_TB SET Description = @Description, SourceData = @SourceData, SourceType = @SourceType, Authors = @Authors, DateStamp = @DateStamp Where ID =" & Submitcodeform.SelectedID

                    Dim conn As OleDb.OleDbConnection
                    Dim comm As OleDb.OleDbCommand


                    conn = New OleDb.OleDbConnection( _
                           SoftwareSettings.DataConnection)
                    comm = New OleDb.OleDbCommand(strSQL, conn)
                    ' The parameters are added in the order their placeholders appear in the SET
                    ' list, as positional binding requires.
                    comm.Parameters.Add( _
                                        New OleDb.OleDbParameter("@Description", OleDbType.Char)).Value = Submitcodeform.tbDescription.Text
                    comm.Parameters.Add( _
                                        New OleDb.OleDbParameter("@SourceData", OleDbType.Char)).Value = SoftwareSettings.Zip(source)
                    comm.Parameters.Add( _
                                       New OleDb.OleDbParameter("@SourceType", OleDbType.Integer)).Value = iSource
                    comm.Parameters.Add( _
                                       New OleDb.OleDbParameter("@Authors", OleDbType.Char)).Value = Submitcodeform.tbAuthor.Text
                    comm.Parameters.Add( _
                                       New OleDb.OleDbParameter("@DateStamp", OleDbType.Date)).Value = Today

                    Using conn
                        conn.Open()
                        comm.ExecuteNonQuery()
                    End Using
                    conn.Close()
                    conn.Dispose()
                    comm.Dispose()
                    MsgBox("Code Updated.", MsgBoxStyle.Information, Nothing)
                End If

                ' cb2 index 2 deletes the row by ID. The description, code and type are not used,
                ' although the dialog still required author, description and type to be filled in.
                If Submitcodeform.cb2.SelectedIndex = 2 Then
                    Dim conn As New OleDb.OleDbConnection( _
                           SoftwareSettings.DataConnection)

                    Dim comm As New OleDb.OleDbCommand
                    comm.Connection = conn
                    comm.CommandText = "DELETE FROM Source_TB WHERE ID=" & Submitcodeform.SelectedID
                    Using conn
                        conn.Open()
                        comm.ExecuteNonQuery()
                    End Using
                    conn.Close()
                    conn.Dispose()
                    comm.Dispose()
                    MsgBox("Code deleted from database", MsgBoxStyle.Information, Nothing)

                End If

            End If

        Catch ex As Exception
            ' Errors from any of the three actions end up here. A failed action shows no success
            ' message.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Shown without blocking, so the editor stays usable while help is open.
    ''' </summary>
    Private Sub MenuItem_Click_9(sender As Object, e As RoutedEventArgs)
        Dim helpwindow As New Help()
        helpwindow.Show()

    End Sub
    ''' <summary>
    ''' Marks edits only for text that came from a disk file. Programmatic changes to the text also
    ''' land here, which is why the loaders reset FileHasEdit afterward.
    ''' </summary>
    Private Sub TextCode_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextCode.TextChanged
        If SourceFileInUse <> "" Then
            FileHasEdit = True
        End If
    End Sub
    ''' <summary>
    ''' New document: offers to save a modified disk file, then clears the editor and forgets the
    ''' file path.
    ''' </summary>
    Private Sub Button_Click_12(sender As Object, e As RoutedEventArgs)
        'New Document
        Dim Results As MsgBoxResult


        'check for unsaved files
        If FileHasEdit = True And SourceFileInUse <> "" Then

            Results = MsgBox("Do you want to save the changes to this file?", MsgBoxStyle.YesNo, Nothing)
            If Results = MsgBoxResult.Yes Then

                'check to see if previous file needs to be saved
                SaveToFile()

            End If
            ' Clearing the text fires TextChanged while SourceFileInUse still holds the old path.
            ' FileHasEdit is therefore reset only after the path is cleared.
            TextCode.Text = ""

            SourceFileInUse = ""
            FileHasEdit = False

        Else
            TextCode.Text = ""
            SourceFileInUse = ""
            FileHasEdit = False
        End If

    End Sub

    ''' <summary>
    ''' Opens the current disk file in the program the shell associates with its extension. With no
    ''' file in use, nothing happens.
    ''' </summary>
    Private Sub Button_Click_11(sender As Object, e As RoutedEventArgs)
        'Open file externally can only stop it from opening
        Try

            If SourceFileInUse <> "" Then
                If FileHasEdit = True And SourceFileInUse <> "" Then
                    Dim Results As MsgBoxResult
                    Results = MsgBox("The file has not been saved do you want to the changes?", MsgBoxStyle.YesNo, Nothing)
                    If Results = MsgBoxResult.Yes Then

                        ' Writes the editor text straight over the file, without SaveToFile's
                        ' second confirmation, so the external program opens the edited version.
                        Using sw As StreamWriter = New StreamWriter(SourceFileInUse)
                            sw.Write(TextCode.Text)
                        End Using
                        Process.Start(SourceFileInUse)
                        FileHasEdit = False
                    End If

                Else
                    Process.Start(SourceFileInUse)
                End If

            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Asks before handing the contact page address to the shell, which opens it in the default
    ''' browser.
    ''' </summary>
    Private Sub MenuItem_Click_8(sender As Object, e As RoutedEventArgs)
        Dim Results As MsgBoxResult
        Results = MsgBox("This will send you to codeshelf.example contact page, do you want to continue?", MsgBoxStyle.YesNo, Nothing)
        If Results = MsgBoxResult.Yes Then Process.Start("http://codeshelf.example/contact.html")

    End Sub
    ''' <summary>
    ''' Shows an empty editor only when both the editor and the toolbar are hidden, as after startup
    ''' or the Home menu. Otherwise the current text is kept.
    ''' </summary>
    Private Sub MenuItem_Click_7(sender As Object, e As RoutedEventArgs)
        'Open Text Editor
        If TextCode.Visibility <> Windows.Visibility.Visible And toolBar.Visibility <> Windows.Visibility.Visible Then
            Source1.Visibility = Windows.Visibility.Hidden
            TextCode.Visibility = Windows.Visibility.Visible
            toolBar.Visibility = Windows.Visibility.Visible
            TextCode.Text = ""
            SourceFileInUse = ""
            FileHasEdit = False
        Else

            MsgBox("The editor is already open.", MsgBoxStyle.Information, Nothing)

        End If
    End Sub

    ''' <summary>
    ''' Asks for an address and opens a mailto link with the entry description as subject. The code
    ''' itself is not put in the link; it goes on the clipboard for the user to paste into the
    ''' message.
    ''' </summary>
    Private Sub SendEmail()
        Dim Message As String = "Enter email address."
        Dim Title As String = "Send Code"
        ' Set a default value for the input box.
        Dim DefaultResponse As String = ""
        Dim UserEmail As String = InputBox(Message, Title, DefaultResponse)
        ' If the user selects Cancel, the InputBox function 
        ' returns a zero-length string.
        If UserEmail <> "" Then
            Dim sb As New Text.StringBuilder

            sb.Append("mailto:" & UserEmail.Trim)
            ' EscapeDataString percent-encodes the subject, so spaces and ampersands cannot break
            ' the query string.
            sb.Append("?subject=" & Uri.EscapeDataString(tbDescription.Text.Trim))

            TextCode.SelectAll()
            ' Copy acts on the selection, which SelectAll has just made the whole text.
            TextCode.Copy()
            ' Process.Start hands the mailto link to the default mail program.
            System.Diagnostics.Process.Start(sb.ToString())


        End If
    End Sub

    ''' <summary>
    ''' Opens a clicked hyperlink in the default browser. Marking the event handled stops further
    ''' handling of the navigation request.
    ''' </summary>
    Public Sub Hyperlink_RequestNavigate(ByVal sender As Object, ByVal e As System.Windows.Navigation.RequestNavigateEventArgs)
        Dim psi As New ProcessStartInfo
        psi.FileName = e.Uri.AbsoluteUri
        Process.Start(psi)

        e.Handled = True
    End Sub

    ''' <summary>
    ''' Toggles line numbers in the editor and persists the choice. Submit_Code reads the same
    ''' setting when it loads.
    ''' </summary>
    Private Sub Button_Click_4(sender As Object, e As RoutedEventArgs)
        'Show Line Numbers
        If My.Settings.LineNumbers = True Then
            Me.TextCode.ShowLineNumbers = False
            My.Settings.LineNumbers = False
        Else
            Me.TextCode.ShowLineNumbers = True
            My.Settings.LineNumbers = True
        End If
        My.Settings.Save()
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        TextCode.SelectAll()
    End Sub

    Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)
        TextCode.Copy()
    End Sub

    Private Sub Button_Click_5(sender As Object, e As RoutedEventArgs)
        TextCode.Paste()
    End Sub

    Private Sub Button_Click_6(sender As Object, e As RoutedEventArgs)
        TextCode.Cut()
    End Sub

    Private Sub Button_Click_7(sender As Object, e As RoutedEventArgs)
        TextCode.Undo()
    End Sub

    Private Sub Button_Click_8(sender As Object, e As RoutedEventArgs)
        TextCode.Redo()
    End Sub

    ''' <summary>
    ''' Home: offers to save a modified disk file, clears the editor and file state, then swaps the
    ''' editor and toolbar for the home page.
    ''' </summary>
    Private Sub MenuItem_Click_2(sender As Object, e As RoutedEventArgs)
        Dim Results As MsgBoxResult

        'check for unsaved files
        If FileHasEdit = True And SourceFileInUse <> "" Then

            Results = MsgBox("Do you want to save the changes to this file?", MsgBoxStyle.YesNo, Nothing)
            If Results = MsgBoxResult.Yes Then

                'check to see if previous file needs to be saved
                SaveToFile()

            End If
            TextCode.Text = ""

            SourceFileInUse = ""
            FileHasEdit = False

        Else
            TextCode.Text = ""
            SourceFileInUse = ""
            FileHasEdit = False
        End If

        'change to home page
        Source1.NavigateToString(SoftwareSettings.HomePage)
        ' Hiding the editor here is what lets MenuItem_Click_7 open it again.
        Source1.Visibility = Windows.Visibility.Visible
        TextCode.Visibility = Windows.Visibility.Hidden
        toolBar.Visibility = Windows.Visibility.Hidden
        SourceFileInUse = ""
    End Sub

    ''' <summary>
    ''' Close runs Window_Closing, which asks about unsaved edits and stores the window position and
    ''' size; End then stops the process, other open windows included.
    ''' </summary>
    Private Sub MenuItem_Click_3(sender As Object, e As RoutedEventArgs)
        Me.Close()
        End
    End Sub

    ''' <summary>
    ''' Opens a non-blocking About window showing the assembly version. Topmost keeps it above other
    ''' windows.
    ''' </summary>
    Private Sub MenuItem_Click_4(sender As Object, e As RoutedEventArgs)
        'Show license info
        Dim aboutform As New About()
        aboutform.lbVersion.Content = My.Application.Info.Version.ToString()
        aboutform.Topmost = True
        aboutform.Show()


    End Sub

    ''' <summary>
    ''' Creates HSSourceDB.accdb with the Source_TB table when the file is missing; otherwise does
    ''' nothing.
    ''' </summary>
    Sub CreateAccessDatabase()
        Try
            Try  'check for Access file
                ' Both this check and the relative Data Source below resolve against the process's
                ' current directory, which can differ from the program folder.
                If Not System.IO.File.Exists(System.Environment.CurrentDirectory & "\HSSourceDB.accdb") Then
                    ' ADOX creates the empty database file through the ACE OLE DB provider. A
                    ' provider failure arrives as a COMException and is shown below.
                    Dim cata As New ADOX.Catalog()
                    cata.Create("Provider=Microsoft.ACE.OLEDB.12.0;" & _
                     "Data Source=HSSourceDB.accdb")
                    cata = Nothing
                    'create table
                    Dim conn As OleDb.OleDbConnection
                    Dim comm As OleDb.OleDbCommand
                    ' The table is created through SoftwareSettings.DataConnection, so that string
                    ' has to name the file just created.
                    conn = New OleDb.OleDbConnection(SoftwareSettings.DataConnection)
                    conn.Open()
                    comm = New OleDb.OleDbCommand("", conn)
                    ' The column order fixes the ordinals read elsewhere with Item(n): 0 ID, 1
                    ' Description, 2 SourceData, 3 SourceType, 4 Authors, 5 DateStamp. MEMO lets
                    ' SourceData exceed the 255-character limit of TEXT.
                    comm.CommandText = _
                     "CREATE TABLE " & "Source_TB" & " (" _
                    & "ID" & " " & "COUNTER" & " " & "Primary Key, " _
                    & "Description" & " " & "TEXT(255)" & ", " _
                    & "SourceData" & " " & "MEMO" & ", " _
                    & "SourceType" & " " & "NUMBER" & ", " _
                    & "Authors" & " " & "TEXT(255)" & ", " _
                    & "DateStamp" & " " & "Date" & ");"
                    comm.ExecuteNonQuery()
                    conn.Close()
                    conn.Dispose()
                    comm.Dispose()

                End If
            Catch ex As System.Runtime.InteropServices.COMException
                ' Only COM errors are caught here. An OleDbException from CREATE TABLE leaves this
                ' method and Window_Loaded.
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The toolbar and menu Save both go through SaveToFile.
    ''' </summary>
    Private Sub Button_Click_2(sender As Object, e As RoutedEventArgs)
        SaveToFile()
    End Sub
    Private Sub MenuItem_Click_5(sender As Object, e As RoutedEventArgs)
        SaveToFile()
    End Sub

    ''' <summary>
    ''' Saves the editor text. With no disk file in use it asks for a path in the Save dialog;
    ''' otherwise it confirms and overwrites SourceFileInUse.
    ''' </summary>
    Private Sub SaveToFile()

        Try
            ' In practice this branch is chosen by SourceFileInUse alone. FileHasEdit is set only
            ' while a path is held, and each place that clears the path also clears the flag. So a
            ' held path with no edits still takes the overwrite branch.
            If FileHasEdit = False And SourceFileInUse = "" Then

                Dim saveFileDialog1 As New Microsoft.Win32.SaveFileDialog()

                'save last used extension form user settings.
                saveFileDialog1.FilterIndex = My.Settings.SaveDefaultExt

                ' FilterIndex is 1-based and counts the nine description and pattern pairs, so 1
                ' is *.vb and 9 is All files.
                saveFileDialog1.Filter = "Source Files (*.vb)|*.vb|(*.cs)|*.cs|(*.css)|*.css|(*.html)|*.html|(*.php)|*.php|(*.xml)|*.xml|(*.jave)|*.java|(*.asp)|*.asp|All files (*.*)|*.*"

                If (saveFileDialog1.ShowDialog() = True) Then
                    ' The chosen path is not stored in SourceFileInUse, so the editor stays in the
                    ' no-file state and the next save asks for a path again.
                    TextCode.Save(saveFileDialog1.FileName)
                End If
                ' Stored even when the dialog is cancelled. It reaches the settings file at the
                ' next Settings.Save.
                My.Settings.SaveDefaultExt = saveFileDialog1.FilterIndex

            Else
                'Save to current OpenFile
                Dim Results As MsgBoxResult
                Results = MsgBox("This will save all changes to the open file do want to continue?", MsgBoxStyle.YesNo, Nothing)
                ' On No, both the file and FileHasEdit stay unchanged.
                If Results = MsgBoxResult.Yes Then
                    Using sw As StreamWriter = New StreamWriter(SourceFileInUse)
                        sw.Write(TextCode.Text)
                    End Using
                    FileHasEdit = False
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub MenuItem_Click_6(sender As Object, e As RoutedEventArgs)
        Me.PrintUsingDocumentCondensed(TextCode.Text, "OBTARIX Code Inventory")
    End Sub

    ''' <summary>
    ''' Source For Print Function
    ''' </summary>
    Private Sub PrintUsingDocumentCondensed(ByVal text As String, Optional ByVal printCaption As String = "")
        Try
            Dim highlighting As IHighlightingDefinition = Me.TextCode.SyntaxHighlighting
            Dim highlighter As IHighlighter = If(highlighting Is Nothing, Nothing, New DocumentHighlighter(Me.TextCode.Document, highlighting))
            ' Prints the editor's document using whatever highlighting is currently selected, or
            ' plain when the type has none.
            Dim flowDocument = New FlowDocument(Utils.DocumentPrinter.ConvertTextDocumentToBlock(Me.TextCode.Document, highlighter))
            ' Adds 100 device-independent units of padding on each side of every page.
            flowDocument.PagePadding = New Thickness(100)
            Dim dlg = New PrintDialog()
            ' Nothing prints unless the user confirms the dialog. printCaption becomes the job's
            ' name in the print queue.
            If dlg.ShowDialog() = True Then
                dlg.PrintDocument(DirectCast(flowDocument, IDocumentPaginatorSource).DocumentPaginator, printCaption)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub Button_Click_3(sender As Object, e As RoutedEventArgs)
        PrintUsingDocumentCondensed(TextCode.Text, "OBTARIX Code Inventory")
    End Sub


    ''' <summary>
    ''' Writes the editor text as an HTML fragment with highlighting, ending each line with
    ''' &lt;br&gt;. When line numbers are on, the lines go inside a two-column table. No html, head
    ''' or body elements are added.
    ''' </summary>
    Private Sub HTML_Export()
        Try
            Dim saveFileDialog1 As New Microsoft.Win32.SaveFileDialog()

            saveFileDialog1.DefaultExt = ".html"

            saveFileDialog1.Filter = "Source Files (*.html)|*.html"

            Dim result As Nullable(Of Boolean) = saveFileDialog1.ShowDialog()

            If (result = True) Then

                Dim fileName As String = saveFileDialog1.FileName

                Dim bodyStr As String = ""
                ' make a table for the code
                If My.Settings.LineNumbers = True Then
                    bodyStr = "<table width=100%>"
                End If

                ' A separate TextDocument copy is highlighted, so the editor's own document is not
                ' touched.
                Dim document As New TextDocument(TextCode.Text)

                Dim highlighting As IHighlightingDefinition = Me.TextCode.SyntaxHighlighting
                Dim highlighter As IHighlighter = If(highlighting Is Nothing, Nothing, New DocumentHighlighter(document, highlighting))
                Dim lineCount As Integer = document.LineCount
                ' HighlightLine takes 1-based line numbers, hence 1 To LineCount. With no highlighter
                ' a line is exported plain.
                For lineNumber As Integer = 1 To lineCount
                    Dim highlightedLine As HighlightedLine = If(highlighter Is Nothing, New HighlightedLine(document, document.GetLineByNumber(lineNumber)), highlighter.HighlightLine(lineNumber))

                    If My.Settings.LineNumbers = True Then
                        bodyStr = bodyStr & "<tr><td width=30>" & lineNumber & "</td><td>" & highlightedLine.ToHtml(New HtmlOptions()) & "<br></td></tr>"
                    Else
                        ' Without line numbers, each line is just its HTML followed by <br>.
                        bodyStr = bodyStr & highlightedLine.ToHtml(New HtmlOptions()) & "<br>"
                    End If

                Next
                If My.Settings.LineNumbers = True Then
                    bodyStr = bodyStr & "</table>"
                End If
                ' Open the file to write to.
                Using sw As StreamWriter = New StreamWriter(fileName)
                    ' StreamWriter replaces any existing file at the chosen path.
                    sw.Write(bodyStr)
                End Using

            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the highlighting and the visible type label in step with the combo. Each index names
    ''' one AvalonEdit highlighting definition, in the same order GetCode, InsertCode and
    ''' Submit_Code use. The index is remembered in LastSourceType for the next start.
    ''' </summary>
    Private Sub cbSourceTybe_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbSourceTybe.SelectionChanged
        If cbSourceTybe.SelectedIndex = 0 Then
            Me.TextCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("ASP/XHTML")
            Me.tbSourceType.Text = "ASP/XHTML"
        ElseIf cbSourceTybe.SelectedIndex = 1 Then
            Me.TextCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("Boo")
            Me.tbSourceType.Text = "Boo"
        ElseIf cbSourceTybe.SelectedIndex = 2 Then
            Me.TextCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("Coco")
            Me.tbSourceType.Text = "Coco"
        ElseIf cbSourceTybe.SelectedIndex = 3 Then
            Me.TextCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("CSS")
            Me.tbSourceType.Text = "CSS"
        ElseIf cbSourceTybe.SelectedIndex = 4 Then
            Me.TextCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("C#")
            Me.tbSourceType.Text = "C#"
        ElseIf cbSourceTybe.SelectedIndex = 5 Then
            Me.TextCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("VB")
            ' The label reads VB.NET, while the definition name is VB.
            Me.tbSourceType.Text = "VB.NET"
        ElseIf cbSourceTybe.SelectedIndex = 6 Then
            Me.TextCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("C++")
            Me.tbSourceType.Text = "C++"
        ElseIf cbSourceTybe.SelectedIndex = 7 Then
            Me.TextCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("HTML")
            Me.tbSourceType.Text = "HTML"
        ElseIf cbSourceTybe.SelectedIndex = 8 Then
            Me.TextCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("Java")
            Me.tbSourceType.Text = "Java"
        ElseIf cbSourceTybe.SelectedIndex = 9 Then
            Me.TextCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("JavaScript")
            Me.tbSourceType.Text = "JavaScript"
        ElseIf cbSourceTybe.SelectedIndex = 10 Then
            Me.TextCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("Patch")
            Me.tbSourceType.Text = "Patch"
        ElseIf cbSourceTybe.SelectedIndex = 11 Then
            Me.TextCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("PHP")
            Me.tbSourceType.Text = "PHP"
        ElseIf cbSourceTybe.SelectedIndex = 12 Then
            Me.TextCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("PowerShell")
            Me.tbSourceType.Text = "PowerShell"
        ElseIf cbSourceTybe.SelectedIndex = 13 Then
            Me.TextCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("TeX")
            Me.tbSourceType.Text = "TeX"
        ElseIf cbSourceTybe.SelectedIndex = 14 Then
            Me.TextCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("XML")
            Me.tbSourceType.Text = "XML"
        ElseIf cbSourceTybe.SelectedIndex = 15 Then
            Me.TextCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("XmlDoc")
            Me.tbSourceType.Text = "XmlDoc"
        ElseIf cbSourceTybe.SelectedIndex = 16 Then
            Me.TextCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinition("MarkDown")
            Me.tbSourceType.Text = "MarkDown"
        End If
        ' Written to disk only when a later Settings.Save runs, such as on window close or a
        ' line-number toggle.
        My.Settings.LastSourceType = cbSourceTybe.SelectedIndex

    End Sub

    ''' <summary>
    ''' Opens a disk file into the editor, picks the type from its extension and makes it the file
    ''' in use.
    ''' </summary>
    Private Sub Button_Click_10(sender As Object, e As RoutedEventArgs)

        Try
            Dim openFileDialog1 As New Microsoft.Win32.OpenFileDialog()


            'Load last used extension from user settings
            openFileDialog1.FilterIndex = My.Settings.LoadDefaultExt


            openFileDialog1.Filter = "Source Files (*.vb)|*.vb|(*.cs)|*.cs|(*.css)|*.css|(*.html)|*.html|(*.php)|*.php|(*.xml)|*.xml|(*.jave)|*.java|(*.asp)|*.asp|All files (*.*)|*.*"

            Dim result As Nullable(Of Boolean) = openFileDialog1.ShowDialog()


            ' A cancelled dialog changes nothing except the remembered filter index below.
            If (result = True) Then
                Dim fileName As String = openFileDialog1.FileName
                'check for unsaved files
                If FileHasEdit = True And SourceFileInUse <> "" Then
                    ' The check runs after the new path is chosen but before loading, so
                    ' SaveToFile still writes the previous file.
                    If MsgBox("Do you want to save the changes to this file?", MsgBoxStyle.YesNo, Nothing) = MsgBoxResult.Yes Then SaveToFile()
                End If
                ' Loading fires TextChanged while the old path is still set, so FileHasEdit is
                ' reset at the end.
                TextCode.Load(fileName)
                'Set Source Type when opening file
                Dim extension As String = IO.Path.GetExtension(fileName)
                ' The comparison is case-sensitive, so .VB or .Html skip these branches and fall
                ' through to the extension lookup.
                If extension = ".asp" Then
                    cbSourceTybe.SelectedIndex = 0
                ElseIf extension = ".aspx" Then
                    cbSourceTybe.SelectedIndex = 0
                ElseIf extension = ".css" Then
                    cbSourceTybe.SelectedIndex = 3
                ElseIf extension = ".cs" Then
                    cbSourceTybe.SelectedIndex = 4
                ElseIf extension = ".vb" Then
                    cbSourceTybe.SelectedIndex = 5
                ElseIf extension = ".html" Then
                    cbSourceTybe.SelectedIndex = 7
                ElseIf extension = ".java" Then
                    cbSourceTybe.SelectedIndex = 8
                ElseIf extension = ".php" Then
                    cbSourceTybe.SelectedIndex = 11
                ElseIf extension = ".xml" Then
                    cbSourceTybe.SelectedIndex = 14
                Else
                    ' For other extensions, AvalonEdit picks a definition by extension. The combo
                    ' and label keep their previous type.
                    TextCode.SyntaxHighlighting = HighlightingManager.Instance.GetDefinitionByExtension(extension)
                End If

                SourceFileInUse = fileName
                FileHasEdit = False
            End If
            ' The remembered filter index is shared with Submit_Code's open dialog.
            My.Settings.LoadDefaultExt = openFileDialog1.FilterIndex

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Compares the running assembly version with version text published at a fixed address and
    ''' offers to download the update archive.
    ''' </summary>
    Private Sub CheckForUpdate()
        'Check for Update

        Dim currentVersionNumber As String = My.Application.Info.Version.ToString()

        Dim newVersionDownloadLink As String = "https://codeshelf.example/Downloads/OBTARIX%20Code%20Inventory.zip" 'Link where to download a new version.
        Dim versionInfoLink As String = "https://codeshelf.example/Downloads/HSCI_fileinfo.txt" 'Link where to get version info.

        checkfornewversion(currentVersionNumber, newVersionDownloadLink, versionInfoLink)

    End Sub

    Private Sub checkfornewversion(ByRef currentVersion As String, ByRef newVersionDownloadLink As String, ByRef versionInfoLink As String)
        Try

            Dim newVersionNumber As String
            ' The WebClient and the reader are both disposed when the block ends.
            Using wclient As New System.Net.WebClient, reader As New System.IO.StreamReader(wclient.OpenRead(versionInfoLink))
                newVersionNumber = reader.ReadToEnd
            End Using

            If newVersionNumber <> currentVersion And newVersionNumber <> "" Then
                Dim info As MsgBoxResult
                info = MsgBox("New version available: " + newVersionNumber + vbNewLine + "Do you wish to download it?", MsgBoxStyle.YesNo, Nothing)
                If info = MsgBoxResult.Yes Then
                    Dim saveFileDialog1 As New Microsoft.Win32.SaveFileDialog()
                    saveFileDialog1.Title = "Download OBTARIX Code Inventory Update"
                    saveFileDialog1.FileName = "OBTARIX Code Inventory"
                    saveFileDialog1.FilterIndex = 0
                    saveFileDialog1.Filter = "ZIP File (*.zip)|*.zip"
                    If (saveFileDialog1.ShowDialog() = True) Then
                        ' With showUI True, a progress dialog is shown. 5000 is the connection
                        ' timeout in milliseconds, and the last True overwrites an existing file.
                        My.Computer.Network.DownloadFile(newVersionDownloadLink, saveFileDialog1.FileName, Nothing, Nothing, True, 5000, True)
                    End If

                    Return
                End If

            Else
                MsgBox("No new updates found." + vbNewLine + vbNewLine + "Current Version: " + currentVersion, MsgBoxStyle.Information, Nothing)
            End If
        Catch ex As Exception
            ' Network and file errors from the check or the download are shown as the full
            ' exception text.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return
        End Try
    End Sub

End Class
