' Searches the Source_TB table through OLE DB and lists the matching rows; picking a row stores
' its ID and description in public fields and sets DialogResult, which closes a window shown as a
' dialog. Radio buttons choose the search: description text, author text, an exact date, or a full
' scan whose compressed code column is unzipped and searched in memory. Both the search and the
' list-all handler rebuild a three-column DataTable and bind it to the list view. The search text
' is restored from settings on load and saved on close.
Imports System.Data.OleDb
Imports System.IO.Compression
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input

Class Search

    ''' <summary>
    ''' Set when a row is selected, for the caller to read afterwards: SR takes the Description
    ''' column and SRID the ID, both as strings.
    ''' </summary>
    Public SR As String
    Public SRID As String
    ''' <summary>
    ''' Rebuilt on every search with columns ID, Description and SourceType, which the list view's
    ''' items index by position.
    ''' </summary>
    Dim dt As DataTable

    Private Sub lvSearchR_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lvSearchR.SelectionChanged
        ' With no value path, SelectedValue is the selected row view of dt, so index 0 is ID and
        ' index 1 is Description.
        SRID = lvSearchR.SelectedValue(0)
        SR = lvSearchR.SelectedValue(1)
        DialogResult = True
    End Sub

    Private Sub tbSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles tbSearch.KeyDown
        On Error Resume Next
        If e.Key = Key.Enter Then
            SearchCode()
        End If
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        SearchCode()
    End Sub

    Private Sub SearchCode()
        Try
            dt = New DataTable
            dt.Columns.Add("ID", GetType(Integer))
            dt.Columns.Add("Description", GetType(String))
            dt.Columns.Add("SourceType", GetType(String))

            ' This is the default query, and rb1 sets the same text again; the % on both sides of
            ' the search text lets LIKE match it anywhere in the column.
            Dim Query As String = "Select * from Source_TB Where Description LIKE ? order by Description"
            Dim QueryValue As Object = "%" & tbSearch.Text & "%"
            ' The checks run in order, so if more than one button were checked, the last matching
            ' one decides the query.
            If rb1.IsChecked = True Then Query = "Select * from Source_TB Where Description LIKE ? order by Description"
            If rb2.IsChecked = True Then
                Query = "Select * from Source_TB order by Description"
                ' The full scan sends no parameter, because filtering happens on the unzipped code
                ' inside the read loop.
                QueryValue = Nothing
            End If
            ' The author search reuses the %text% value set above.
            If rb3.IsChecked = True Then Query = "Select * from Source_TB Where Authors LIKE ? order by Authors"
            If rb4.IsChecked = True Then
                Query = "Select * from Source_TB Where DateStamp = ? order by DateStamp"
                ' CDate throws on text that is not a date, and the Catch below reports it;
                ' DateStamp must equal the parsed value exactly to match.
                QueryValue = CDate(tbSearch.Text)
            End If
            Dim c As Integer = 0
            Using oleDBConn As New OleDbConnection(DataConnection)
                oleDBConn.Open()
                Dim oleDBcmd As New OleDbCommand(Query, oleDBConn)
                ' OLE DB binds parameters by position, so the "?" name is only a placeholder.
                If QueryValue IsNot Nothing Then oleDBcmd.Parameters.AddWithValue("?", QueryValue)
                Dim IDR As OleDbDataReader = oleDBcmd.ExecuteReader()
                While IDR.Read = True
                    ' Every column is read by position: 0 is the ID, 1 the description, 2 the
                    ' compressed code and 3 the type code.
                    If rb2.IsChecked = True Then

                        ' Column 2 must hold a string in UnZip's format, and lowercasing both
                        ' sides makes the test case-insensitive, so searching "sub" finds code
                        ' containing "Sub" or "SUB".
                        Dim UnZippedCode As String = UnZip(IDR.Item(2)).ToLower
                        If UnZippedCode.Contains(tbSearch.Text.ToLower) Then
                            c += 1
                            ' Only the ID, the description and the translated type go into the
                            ' table; the code itself is not kept.
                            dt.Rows.Add(IDR.Item(0), IDR.Item(1), GetSourceString(IDR.Item(3)))
                        End If
                    Else
                        c += 1
                        dt.Rows.Add(IDR.Item(0), IDR.Item(1), GetSourceString(IDR.Item(3)))
                    End If
                End While
                IDR.Close()
                oleDBConn.Close()
                oleDBConn.Dispose()
                oleDBcmd.Dispose()
            End Using
            ' c counts the rows added, so three matches display "3 Results".
            lbResults.Content = c & " Results"
            lvSearchR.DataContext = dt
            ' A Binding with no path binds ItemsSource to the DataContext itself, which is the
            ' table just filled.
            lvSearchR.SetBinding(ListView.ItemsSourceProperty, New Binding)
            dt.Dispose()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Lists every row with no filter, sorted by the second column, and fills the same table layout
    ''' as SearchCode.
    ''' </summary>
    Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)
        Try
            dt = New DataTable
            dt.Columns.Add("ID", GetType(Integer))
            dt.Columns.Add("Description", GetType(String))
            dt.Columns.Add("SourceType", GetType(String))
            Dim Query As String = "Select * from Source_TB order by 2"
            Dim c As Integer = 0
            Using oleDBConn As New OleDbConnection(DataConnection)
                oleDBConn.Open()
                Dim oleDBcmd As New OleDbCommand(Query, oleDBConn)
                Dim IDR As OleDbDataReader = oleDBcmd.ExecuteReader()
                While IDR.Read = True
                    c += 1
                    dt.Rows.Add(IDR.Item(0), IDR.Item(1), GetSourceString(IDR.Item(3)))
                End While
                IDR.Close()
                oleDBConn.Close()
                oleDBConn.Dispose()
                oleDBcmd.Dispose()
            End Using
            lbResults.Content = c & " Results"
            lvSearchR.DataContext = dt
            lvSearchR.SetBinding(ListView.ItemsSourceProperty, New Binding)
            dt.Dispose()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Window_Closing(sender As Object, e As CancelEventArgs)
        ' LastSearch carries the search text between sessions, and Save writes it out so
        ' Window_Loaded can restore it.
        My.Settings.LastSearch = tbSearch.Text
        My.Settings.Save()
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        tbSearch.Text = My.Settings.LastSearch
    End Sub

    ''' <summary>
    ''' Turns the integer type code from column 3 into a language label; any code outside 1 to 17
    ''' gives an empty string, and 6, for example, gives "VB.NET".
    ''' </summary>
    Private Function GetSourceString(ByVal SourceT As Integer) As String
        If SourceT = 1 Then
            Return "ASP/XHTML"
        ElseIf SourceT = 2 Then
            Return "Boo"
        ElseIf SourceT = 3 Then
            Return "Coco"
        ElseIf SourceT = 4 Then
            Return "CSS"
        ElseIf SourceT = 5 Then
            Return "C#"
        ElseIf SourceT = 6 Then
            Return "VB.NET"
        ElseIf SourceT = 7 Then
            Return "C++"
        ElseIf SourceT = 8 Then
            Return "HTML"
        ElseIf SourceT = 9 Then
            Return "Java"
        ElseIf SourceT = 10 Then
            Return "JavaScript"
        ElseIf SourceT = 11 Then
            Return "Patch"
        ElseIf SourceT = 12 Then
            Return "PHP"
        ElseIf SourceT = 13 Then
            Return "PowerShell"
        ElseIf SourceT = 14 Then
            Return "TeX"
        ElseIf SourceT = 15 Then
            Return "XML"
        ElseIf SourceT = 16 Then
            Return "XmlDoc"
        ElseIf SourceT = 17 Then
            Return "MarkDown"
        Else
            Return ""
        End If
    End Function

End Class
