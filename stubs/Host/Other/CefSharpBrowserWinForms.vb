' Stand-in for the host's embedded browser control (CefSharpBrowserControls.CefSharpBrowserWinForms): shows the text
' of the HTML document it is given.
Imports System.Text.RegularExpressions

Namespace CefSharpBrowserControls
    Public Class CefSharpBrowserWinForms
        Inherits UserControl

        Private m_Text As TextBox
        Private m_DocumentText As String = ""

        Public Event DocumentCompleted As WebBrowserDocumentCompletedEventHandler

        Public Sub New()
            m_Text = New TextBox()
            m_Text.Multiline = True
            m_Text.ReadOnly = True
            m_Text.BorderStyle = BorderStyle.None
            m_Text.BackColor = SystemColors.Info
            m_Text.Dock = DockStyle.Fill
            Me.Controls.Add(m_Text)
        End Sub

        ''' <summary>The HTML document; the stand-in shows its text and then raises DocumentCompleted.</summary>
        Public Property DocumentText As String
            Get
                Return m_DocumentText
            End Get
            Set(value As String)
                m_DocumentText = If(value, "")
                m_Text.Text = HtmlToText(m_DocumentText)
                RaiseEvent DocumentCompleted(Me, New WebBrowserDocumentCompletedEventArgs(New Uri("about:blank")))
            End Set
        End Property

        Public Property ScrollBarsEnabled As Boolean
            Get
                Return m_Text.ScrollBars <> ScrollBars.None
            End Get
            Set(value As Boolean)
                m_Text.ScrollBars = If(value, ScrollBars.Vertical, ScrollBars.None)
            End Set
        End Property

        Public Property ScriptErrorsSuppressed As Boolean

        ''' <summary>Rows and paragraphs become lines (a paragraph ending a cell only ends the cell), cells are separated by blanks, tags are dropped.</summary>
        Private Shared Function HtmlToText(html As String) As String
            Dim s As String = Regex.Replace(html, "<(head|script|style)[^>]*>.*?</\1>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            s = Regex.Replace(s, "[\r\n]+", " ")
            s = Regex.Replace(s, "</p>\s*</td>", "</td>", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "<(br|/tr|/p|/div|/h\d)[^>]*>", vbCrLf, RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "</t[dh]>", " ", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "<[^>]*>", "")
            s = System.Net.WebUtility.HtmlDecode(s)
            s = Regex.Replace(s, "[ \t]+", " ")
            s = Regex.Replace(s, " *\r\n *", vbCrLf)
            Return s.Trim()
        End Function
    End Class
End Namespace
