' Builds an HTML video element for a page header that refers to a WebM clip and a WebP poster by
' file name only, with the directory dropped, so the page is expected to sit in the same folder as
' both files. Each name is first percent-escaped for '%' and '#' and then escaped for use inside
' an HTML attribute. Width and height are formatted with the invariant culture, so the digits do
' not depend on the user's locale.
Imports System.Globalization
Imports System.Text

Namespace Services

Public NotInheritable Class HtmlSnippetGenerator

    Private Sub New()
    End Sub

    Public Shared Function GenerateHeaderVideoHtml(webmFilePath As String, posterWebpFilePath As String, width As Integer, height As Integer) As String
        ' URL escaping runs before HTML escaping. For example, "a#b&c.webm" becomes
        ' "a%23b&amp;c.webm".
        Dim safeWebmFileName As String = HtmlEscapeAttribute(EscapeUrlSpecialChars(System.IO.Path.GetFileName(webmFilePath)))
        Dim safePosterFileName As String = HtmlEscapeAttribute(EscapeUrlSpecialChars(System.IO.Path.GetFileName(posterWebpFilePath)))

        Dim builder As New System.Text.StringBuilder()
        builder.AppendFormat(
            CultureInfo.InvariantCulture,
            "<video autoplay muted loop playsinline preload=""metadata"" poster=""{0}"" width=""{1}"" height=""{2}"" style=""width:100%;height:auto;object-fit:cover;display:block;"">",
            safePosterFileName,
            width,
            height)
        builder.AppendLine()
        builder.AppendFormat(
            CultureInfo.InvariantCulture,
            "  <source src=""{0}"" type=""video/webm"">",
            safeWebmFileName)
        builder.AppendLine()
        builder.Append("</video>")
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' '%' is replaced before '#', so the "%23" produced for '#' is not escaped again into "%2523";
    ''' a null or empty name yields an empty string.
    ''' </summary>
    Private Shared Function EscapeUrlSpecialChars(fileName As String) As String
        If System.String.IsNullOrEmpty(fileName) Then
            Return System.String.Empty
        End If

        Return fileName.Replace("%", "%25").Replace("#", "%23")
    End Function

    ''' <summary>
    ''' '&amp;' is replaced first, or the '&amp;' inside "&amp;quot;", "&amp;lt;" and "&amp;gt;"
    ''' would itself be escaped again; null or empty input returns an empty attribute value.
    ''' </summary>
    Private Shared Function HtmlEscapeAttribute(raw As String) As String
        If System.String.IsNullOrEmpty(raw) Then
            Return System.String.Empty
        End If

        Return raw.Replace("&", "&amp;").Replace("""", "&quot;").Replace("<", "&lt;").Replace(">", "&gt;")
    End Function

End Class

End Namespace
