' Stand-in for the AvalonEdit code editor, whose package this machine's NuGet registry does not
' serve: a plain multi-line text box with only the members that the program calls. It keeps
' ShowLineNumbers and SyntaxHighlighting but draws neither line numbers nor colours.
Imports System.IO
Imports System.Net
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports ICSharpCode.AvalonEdit.Document
Imports ICSharpCode.AvalonEdit.Highlighting

<Assembly: System.Windows.Markup.XmlnsDefinition("http://icsharpcode.net/sharpdevelop/avalonedit", "ICSharpCode.AvalonEdit")>

Namespace ICSharpCode.AvalonEdit

    ''' <summary>
    ''' The code editor: a text box that takes Enter and Tab as typed text.
    ''' </summary>
    Public Class TextEditor
        Inherits TextBox

        Public Sub New()
            AcceptsReturn = True
            AcceptsTab = True
        End Sub

        Public Property ShowLineNumbers As Boolean

        Public Property SyntaxHighlighting As IHighlightingDefinition

        Public Property WordWrap As Boolean
            Get
                Return TextWrapping = System.Windows.TextWrapping.Wrap
            End Get
            Set(value As Boolean)
                TextWrapping = If(value, System.Windows.TextWrapping.Wrap, System.Windows.TextWrapping.NoWrap)
            End Set
        End Property

        ''' <summary>
        ''' A document of the current text.
        ''' </summary>
        Public ReadOnly Property Document As TextDocument
            Get
                Return New TextDocument(Text)
            End Get
        End Property

        Public Sub Load(ByVal fileName As String)
            Text = File.ReadAllText(fileName)
        End Sub

        Public Sub Save(ByVal fileName As String)
            File.WriteAllText(fileName, Text)
        End Sub

    End Class

End Namespace

Namespace ICSharpCode.AvalonEdit.Document

    ''' <summary>
    ''' A text split into lines at CR LF, CR or LF. Line numbers count from 1.
    ''' </summary>
    Public Class TextDocument
        Private ReadOnly lines As String()

        Public Sub New(ByVal text As String)
            lines = text.Split({vbCrLf, vbCr, vbLf}, StringSplitOptions.None)
        End Sub

        Public ReadOnly Property LineCount As Integer
            Get
                Return lines.Length
            End Get
        End Property

        Friend Function GetLineText(ByVal lineNumber As Integer) As String
            Return lines(lineNumber - 1)
        End Function

        Public Function GetLineByNumber(ByVal number As Integer) As DocumentLine
            Return New DocumentLine(GetLineText(number))
        End Function
    End Class

    Public NotInheritable Class DocumentLine
        Friend ReadOnly Text As String

        Friend Sub New(ByVal text As String)
            Me.Text = text
        End Sub
    End Class

End Namespace

Namespace ICSharpCode.AvalonEdit.Highlighting

    Public Interface IHighlightingDefinition
        ReadOnly Property Name As String
    End Interface

    ''' <summary>
    ''' Knows the languages by name and by file extension; it holds no colouring rules.
    ''' </summary>
    Public Class HighlightingManager
        Private ReadOnly byName As New Dictionary(Of String, IHighlightingDefinition)
        Private ReadOnly byExtension As New Dictionary(Of String, IHighlightingDefinition)(StringComparer.OrdinalIgnoreCase)

        Public Shared ReadOnly Property Instance As New HighlightingManager()

        Private Sub New()
            Register("ASP/XHTML", ".asp", ".aspx", ".asax", ".asmx", ".ascx", ".master")
            Register("Boo", ".boo")
            Register("Coco", ".atg")
            Register("CSS", ".css")
            Register("C#", ".cs")
            Register("VB", ".vb")
            Register("C++", ".c", ".h", ".cc", ".cpp", ".hpp")
            Register("HTML", ".htm", ".html")
            Register("Java", ".java")
            Register("JavaScript", ".js")
            Register("Patch", ".patch", ".diff")
            Register("PHP", ".php")
            Register("PowerShell", ".ps1", ".psm1", ".psd1")
            Register("TeX", ".tex")
            Register("XML", ".xml", ".xsl", ".xslt", ".xsd", ".xaml", ".config")
            Register("XmlDoc")
            Register("MarkDown", ".md")
        End Sub

        Private Sub Register(ByVal name As String, ByVal ParamArray extensions As String())
            Dim definition As New HighlightingDefinition(name)
            byName.Add(name, definition)
            For Each extension As String In extensions
                byExtension.Add(extension, definition)
            Next
        End Sub

        ''' <summary>
        ''' Nothing for a name that is not known.
        ''' </summary>
        Public Function GetDefinition(ByVal name As String) As IHighlightingDefinition
            Dim definition As IHighlightingDefinition = Nothing
            byName.TryGetValue(name, definition)
            Return definition
        End Function

        ''' <summary>
        ''' Takes the extension with its dot, as Path.GetExtension gives it; Nothing when unknown.
        ''' </summary>
        Public Function GetDefinitionByExtension(ByVal extension As String) As IHighlightingDefinition
            Dim definition As IHighlightingDefinition = Nothing
            byExtension.TryGetValue(extension, definition)
            Return definition
        End Function

        Private Class HighlightingDefinition
            Implements IHighlightingDefinition

            Public Sub New(ByVal name As String)
                Me.Name = name
            End Sub

            Public ReadOnly Property Name As String Implements IHighlightingDefinition.Name
        End Class
    End Class

    Public Interface IHighlighter
        Function HighlightLine(ByVal lineNumber As Integer) As HighlightedLine
    End Interface

    Public Class DocumentHighlighter
        Implements IHighlighter
        Private ReadOnly document As TextDocument

        ''' <summary>
        ''' Like the library's, it needs a definition.
        ''' </summary>
        Public Sub New(ByVal document As TextDocument, ByVal definition As IHighlightingDefinition)
            If definition Is Nothing Then Throw New ArgumentNullException(NameOf(definition))
            Me.document = document
        End Sub

        Public Function HighlightLine(ByVal lineNumber As Integer) As HighlightedLine Implements IHighlighter.HighlightLine
            Return New HighlightedLine(document, document.GetLineByNumber(lineNumber))
        End Function
    End Class

    Public Class HighlightedLine
        Private ReadOnly text As String

        ''' <summary>
        ''' The line with no highlighting.
        ''' </summary>
        Public Sub New(ByVal document As TextDocument, ByVal documentLine As DocumentLine)
            text = documentLine.Text
        End Sub

        ''' <summary>
        ''' The line's text, HTML-encoded, with no colours.
        ''' </summary>
        Public Function ToHtml(ByVal options As HtmlOptions) As String
            Return WebUtility.HtmlEncode(text)
        End Function
    End Class

    Public Class HtmlOptions
    End Class

End Namespace

Namespace ICSharpCode.AvalonEdit.Search

    ''' <summary>
    ''' Ctrl+F in the editor asks for a text and selects its next occurrence after the selection,
    ''' ignoring case and going on from the top at the end.
    ''' </summary>
    Public Class SearchPanel
        Private ReadOnly editor As TextEditor
        Private searchText As String = ""

        Private Sub New(ByVal editor As TextEditor)
            Me.editor = editor
        End Sub

        Public Shared Sub Install(ByVal editor As TextEditor)
            Dim panel As New SearchPanel(editor)
            AddHandler editor.PreviewKeyDown, AddressOf panel.Editor_PreviewKeyDown
        End Sub

        Private Sub Editor_PreviewKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If e.Key <> Key.F OrElse Keyboard.Modifiers <> ModifierKeys.Control Then Return
            e.Handled = True
            searchText = InputBox("Find what:", "Find", searchText)
            If searchText = "" Then Return
            Dim found As Integer = editor.Text.IndexOf(searchText, editor.SelectionStart + editor.SelectionLength, StringComparison.CurrentCultureIgnoreCase)
            If found < 0 Then found = editor.Text.IndexOf(searchText, StringComparison.CurrentCultureIgnoreCase)
            editor.Focus()
            If found >= 0 Then editor.Select(found, searchText.Length)
        End Sub
    End Class

End Namespace

Namespace ICSharpCode.AvalonEdit.Utils

    Public NotInheritable Class DocumentPrinter

        ''' <summary>
        ''' A paragraph with every line of the document, in order, one printed line each. The
        ''' highlighter may be Nothing.
        ''' </summary>
        Public Shared Function ConvertTextDocumentToBlock(ByVal document As TextDocument, ByVal highlighter As IHighlighter) As Block
            Dim paragraph As New Paragraph()
            For lineNumber As Integer = 1 To document.LineCount
                If lineNumber > 1 Then paragraph.Inlines.Add(New LineBreak())
                paragraph.Inlines.Add(New Run(document.GetLineText(lineNumber)))
            Next
            Return paragraph
        End Function
    End Class

End Namespace
