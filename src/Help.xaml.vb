' Builds the help window's content in code once it has loaded. It makes a centered bold heading
' paragraph and a list of tip paragraphs, puts both in a light gray flow document, and shows that
' document in a reader.
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Controls

Class Help

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Dim pOne As New Paragraph
        pOne.TextAlignment = TextAlignment.Center
        pOne.Inlines.Add(New Bold(New Run("OBTARIX Code Inventory Tips")))
        pOne.Inlines.Add(New LineBreak)
        pOne.Inlines.Add(New LineBreak)
        pOne.Inlines.Add(New Run("This is a list of tips to help you use OBTARIX Code Inventory."))

        ' This is the flow-document List block, not a collection; each tip goes in as its own
        ' ListItem so it gets its own list marker.
        Dim l As New List()

        Dim p1 As New Paragraph(New Run("To search the main code editor put your cursor in the code editor then use Ctrl+F this will show a search box in the top right of the code editor."))
        ' The 6-unit top and bottom padding spaces the tips apart, and each tip paragraph repeats
        ' the same value.
        p1.Padding = New Thickness(0, 6, 0, 6)
        Dim p2 As New Paragraph(New Run("To add your code samples click the Submit Your Code Button then click new in the Submit type drop down box."))
        p2.Padding = New Thickness(0, 6, 0, 6)
        Dim p3 As New Paragraph(New Run("To search your code samples click the Search button then you can select the type of search."))
        p3.Padding = New Thickness(0, 6, 0, 6)
        Dim p4 As New Paragraph(New Run("If you want to update your code samples click the Submit Your Code Button then click update in the Submit type drop down box."))
        p4.Padding = New Thickness(0, 6, 0, 6)
        Dim p5 As New Paragraph(New Run("To delete code samples click the Submit Your Code Button then click delete in the Submit type drop down box."))
        p5.Padding = New Thickness(0, 6, 0, 6)
        Dim p6 As New Paragraph(New Run("All tool bar buttons have tooltip text, just hold your cursor over the button to see it's function."))
        p6.Padding = New Thickness(0, 6, 0, 6)

        l.ListItems.Add(New ListItem(p1))
        l.ListItems.Add(New ListItem(p2))
        l.ListItems.Add(New ListItem(p3))
        l.ListItems.Add(New ListItem(p4))
        l.ListItems.Add(New ListItem(p5))
        l.ListItems.Add(New ListItem(p6))

        ' Block order sets reading order, so the heading is added before the list.
        Dim fd As New FlowDocument
        fd.Background = Brushes.LightGray
        fd.Blocks.Add(pOne)
        fd.Blocks.Add(l)

        Dim v As New FlowDocumentReader
        fd.PagePadding = New Thickness(20)
        v.Document = fd
        ' Assigning Content replaces whatever the window's markup placed there, so the reader
        ' becomes the only thing shown.
        Me.Content = v
    End Sub
End Class
