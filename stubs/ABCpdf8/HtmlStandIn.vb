' Plain stand-in for ABCpdf's HTML renderers (MSHtml and the Gecko engine), which are not rebuilt here.
' It does not render HTML: it turns a page into its text, with the tags dropped, the entities decoded,
' and the line breaks and spaces of <pre> kept, and Doc lays that text out in Rect at FontSize.
Imports System.Text.RegularExpressions

Namespace WebSupergoo.ABCpdf8

    Friend Module HtmlStandIn

        ''' <summary>
        ''' The page's text as lines. Outside pre, white space folds to one space and block tags
        ''' (br, p, div, headings, list items, table rows) break the line.
        ''' </summary>
        Friend Function ToLines(html As String) As List(Of String)
            html = Regex.Replace(html, "<(script|style|head)\b.*?</\1\s*>", "", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim text As New Text.StringBuilder
            For Each part As String In Regex.Split(html, "(<pre\b[^>]*>.*?</pre\s*>)", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
                If Regex.IsMatch(part, "^<pre\b", RegexOptions.IgnoreCase) Then
                    text.Append(vbLf & Regex.Replace(part, "<[^>]*>", "") & vbLf)
                Else
                    part = Regex.Replace(part, "\s+", " ")
                    part = Regex.Replace(part, "<(br|/?p|/?div|/?h[1-6]|/?li|/?tr|/?table|/?ul|/?ol)\b[^>]*>", vbLf, RegexOptions.IgnoreCase)
                    text.Append(Regex.Replace(part, "<[^>]*>", ""))
                End If
            Next
            Dim decoded As String = Net.WebUtility.HtmlDecode(text.ToString.Replace(vbCr, ""))
            Return New List(Of String)(decoded.Trim(ChrW(10)).Split(ChrW(10)))
        End Function

    End Module

End Namespace
