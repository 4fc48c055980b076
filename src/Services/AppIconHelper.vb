Namespace Services
    ''' <summary>
    ''' アプリ自身のアイコン（実行ファイルに埋め込まれたもの）を読み込み、フォームやロゴへ適用する。
    ''' </summary>
    Public NotInheritable Class AppIconHelper
        Private Sub New()
        End Sub

        ''' <summary>The icon of the program's own exe, or Nothing when it has none or cannot be read.</summary>
        Public Shared Function LoadAppIcon() As Icon
            Try
                Return Icon.ExtractAssociatedIcon(Reflection.Assembly.GetExecutingAssembly().Location)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Sub ApplyFormIcon(form As Form)
            Dim appIcon As Icon = LoadAppIcon()
            If appIcon IsNot Nothing Then form.Icon = appIcon
        End Sub

        ''' <summary>The app icon drawn at size x size pixels, or Nothing when there is no icon.</summary>
        Public Shared Function LoadAppLogoBitmap(size As Integer) As Bitmap
            Using appIcon As Icon = LoadAppIcon()
                If appIcon Is Nothing Then Return Nothing
                Using source As Bitmap = appIcon.ToBitmap()
                    Return New Bitmap(source, size, size)
                End Using
            End Using
        End Function
    End Class
End Namespace
