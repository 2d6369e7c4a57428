' Shows text written in a small inline markup as a centered RichTextBox document. Setting
' CustomText runs the changed callback, which replaces Document with the one built by
' GetCustomDocument.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents

Public Class RichTextBoxWithHyperlink
    Inherits RichTextBox

    ''' <summary>
    ''' The default is an empty string, and the validate callback rejects Nothing, so
    ''' GetCustomDocument never receives null.
    ''' </summary>
    Public Shared ReadOnly CustomTextProperty As DependencyProperty =
        DependencyProperty.Register("CustomText", GetType(String),
            GetType(RichTextBoxWithHyperlink), New PropertyMetadata("",
            New PropertyChangedCallback(AddressOf CustomTextChangedCallback)),
            New ValidateValueCallback(AddressOf CustomTextValidateCallback))

    Public Sub New()

    End Sub

    Private Shared Sub CustomTextChangedCallback(ByVal obj As DependencyObject,
                                                 ByVal e As DependencyPropertyChangedEventArgs)
        TryCast(obj, RichTextBoxWithHyperlink).Document =
            GetCustomDocument(TryCast(e.NewValue, String))
    End Sub

    Private Shared Function CustomTextValidateCallback(ByVal value As Object) As Boolean
        Return (value IsNot Nothing)
    End Function

    Public Property CustomText() As String
        Get
            Return DirectCast(GetValue(CustomTextProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(CustomTextProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Splits on single spaces and appends a space after every token, the last one included. Tokens
    ''' cannot contain spaces, so "#space#" inside link and bold tokens stands for one.
    ''' </summary>
    Private Shared Function GetCustomDocument(ByVal Text As String) As FlowDocument
        Dim document As New FlowDocument()
        Dim paragph As New Paragraph()
        paragph.Margin = New Thickness(0)
        Dim separators As String() = {"#url#"}
        Dim TextArray As String() = Nothing
        For Each s As String In Text.Split(" ").ToList()
            If s.StartsWith("#link#") Then
                ' The format is #link#shown text#url#target. Without "#url#", the shown text also
                ' becomes the URI. For example, "#link#Read#space#more#url#" followed by an
                ' address shows "Read more" and navigates to that address.
                Dim LinkText As String = s.Substring(6, s.Length - 6)
                LinkText = LinkText.Replace("#link#", "")
                LinkText = LinkText.Replace("#space#", " ")
                TextArray = LinkText.Split(separators, StringSplitOptions.None)
                LinkText = TextArray(0)
                Dim HyperlinkText As String = LinkText
                If TextArray.Length > 1 Then
                    HyperlinkText = TextArray(1)
                End If
                Dim FirstLink As New Hyperlink()
                FirstLink.IsEnabled = True
                FirstLink.Inlines.Add(LinkText)
                FirstLink.NavigateUri = New Uri(HyperlinkText)
                ' Clicking passes the URI to Process.Start, which opens it with the system's
                ' default handler.
                AddHandler FirstLink.RequestNavigate, Function(sender, args) Process.Start(args.Uri.ToString())
                paragph.Inlines.Add(FirstLink)
            ElseIf s.StartsWith("#bold#") Then
                Dim NewText As String = s.Substring(6, s.Length - 6)
                NewText = NewText.Replace("#bold#", "")
                NewText = NewText.Replace("#space#", " ")
                Dim newRun As New Run(NewText)
                newRun.FontFamily = New System.Windows.Media.FontFamily("Segoe UI")
                Dim firstOneBold As New Bold(newRun)
                paragph.Inlines.Add(firstOneBold)
            ElseIf s.StartsWith("#break#") Then
                ' "#break#word" adds a line break and then "word", which may be empty.
                Dim NewText As String = s.Substring(7, s.Length - 7)
                Dim NewLineBreak As New LineBreak()
                paragph.Inlines.Add(NewLineBreak)
                paragph.Inlines.Add(NewText)
            Else
                paragph.Inlines.Add(s)
            End If
            paragph.Inlines.Add(" ")
        Next
        document.Blocks.Add(paragph)
        document.TextAlignment = TextAlignment.Center
        Return document
    End Function

End Class
