Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors

Namespace Services
    ''' <summary>
    ''' UI 用 SVG アイコンを提供する。アイコンはキーごとに番号入りの簡素なプレースホルダー図形。
    ''' </summary>
    Public NotInheritable Class SvgIconProvider
        Private Shared ReadOnly Cache As New Dictionary(Of SvgIconKey, SvgImage)()

        Private Sub New()
        End Sub

        Public Shared Function GetIcon(key As SvgIconKey) As SvgImage
            SyncLock Cache
                Dim icon As SvgImage = Nothing
                If Not Cache.TryGetValue(key, icon) Then
                    icon = New SvgImage(String.Format(Globalization.CultureInfo.InvariantCulture,
                        "<svg xmlns=""http://www.w3.org/2000/svg"" viewBox=""0 0 32 32""><rect x=""2"" y=""2"" width=""28"" height=""28"" rx=""4"" fill=""#2B5B9E""/><text x=""16"" y=""21"" font-size=""12"" text-anchor=""middle"" fill=""#FFFFFF"">{0}</text></svg>",
                        CInt(key)))
                    Cache(key) = icon
                End If
                Return icon
            End SyncLock
        End Function

        Public Shared Sub ApplyToBarItem(item As BarItem, key As SvgIconKey, size As Integer)
            item.ImageOptions.SvgImage = GetIcon(key)
            item.ImageOptions.SvgImageSize = New Size(size, size)
        End Sub

        Public Shared Sub ApplyToButton(button As SimpleButton, key As SvgIconKey, size As Integer)
            button.ImageOptions.SvgImage = GetIcon(key)
            button.ImageOptions.SvgImageSize = New Size(size, size)
        End Sub
    End Class
End Namespace
