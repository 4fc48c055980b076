' The About dialog, which shows the product name, version, logo and credits, and links to external
' pages. The constructor fills the labels, loads the logo and the window icon, and sets the button
' icons. Load places the dialog relative to its owner. The logo bitmap is released when the form
' closes, and the icon when it is disposed. Both link buttons go through OpenUrl.
Imports System.Globalization
Imports System.Reflection
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports WebHeaderVideoOptimizer.Services

''' <summary>
''' バージョン情報ダイアログフォーム。
''' ロゴ・バージョン・概要・クレジット表示と、各外部ページを開く導線を持つ。
''' </summary>
Public Class AboutForm
    Inherits DevExpress.XtraEditors.XtraForm

    Private _logoBitmap As Bitmap = Nothing
    Private _appIcon As Icon = Nothing

    Public Sub New()
        InitializeComponent()

        ' アプリアイコンの取得と適用
        _appIcon = AppIconHelper.LoadAppIcon()
        If _appIcon IsNot Nothing Then Me.Icon = _appIcon

        ' 製品名とバージョンの設定
        lblProductName.Text = UiPalette.AppOfficialName
        Dim ver As Version = Assembly.GetExecutingAssembly().GetName().Version
        If ver IsNot Nothing Then
            lblVersion.Text = String.Format(CultureInfo.InvariantCulture, "バージョン {0}.{1}.{2}", ver.Major, ver.Minor, ver.Build)
        End If

        ' ロゴ画像の取得と適用
        _logoBitmap = AppIconHelper.LoadAppLogoBitmap(48)
        ' If no 48-pixel bitmap is returned, the logo falls back to the SVG at the same 48x48
        ' size, with full colorization.
        If _logoBitmap IsNot Nothing Then
            picLogo.Image = _logoBitmap
        Else
            picLogo.SvgImage = SvgIconProvider.GetIcon(SvgIconKey.AppLogo)
            picLogo.SvgImageSize = New Size(48, 48)
            picLogo.SvgImageColorizationMode = SvgImageColorizationMode.Full
        End If

        SvgIconProvider.ApplyToButton(btnCheckUpdate, SvgIconKey.CheckUpdate, 16)
        SvgIconProvider.ApplyToButton(btnOfficialSite, SvgIconKey.OfficialSite, 16)
    End Sub

    Private Sub AboutForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FormLocationHelper.ApplyChildFormLocation(Me, Me.Owner)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Only the bitmap path owns a resource here. The image is detached before Dispose so the
        ' picture box never holds a disposed bitmap.
        If _logoBitmap IsNot Nothing Then
            picLogo.Image = Nothing
            _logoBitmap.Dispose()
            _logoBitmap = Nothing
        End If
    End Sub

    ''' <summary>
    ''' アイコンを安全な時点で解放し、GDI ハンドルの残留を防ぐ。
    ''' </summary>
    Private Sub AboutForm_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        If _appIcon IsNot Nothing Then
            _appIcon.Dispose()
            _appIcon = Nothing
        End If
    End Sub

    ''' <summary>
    ''' 最新版を確認: WELDALIA フリーソフト配布ページを開く。
    ''' </summary>
    Private Sub btnCheckUpdate_Click(sender As Object, e As EventArgs) Handles btnCheckUpdate.Click
        OpenUrl("https://weldalia-web.example/freesoft/")
    End Sub

    ''' <summary>
    ''' WELDALIA公式サイトを開く: WELDALIA 公式サイトを開く。
    ''' </summary>
    Private Sub btnOfficialSite_Click(sender As Object, e As EventArgs) Handles btnOfficialSite.Click
        OpenUrl("https://weldalia-web.example/")
    End Sub

    ''' <summary>
    ''' 既定のブラウザで URL を開く。失敗時はユーザー向けメッセージを表示する。
    ''' </summary>
    Private Sub OpenUrl(url As String)
        Try
            ' With UseShellExecute set to True, the shell opens the URL with its default handler
            ' instead of treating it as an executable path. Using disposes the returned Process,
            ' and Using also tolerates a Nothing result.
            Dim psi As New ProcessStartInfo(url) With {.UseShellExecute = True}
            Using Process.Start(psi)
            End Using
        Catch ex As Exception
            ' On any launch failure, the URL is shown after a blank line so the user can copy it
            ' by hand.
            XtraMessageBox.Show(Me,
                "既定のブラウザでページを開けませんでした。" & Environment.NewLine &
                "ブラウザのアドレスバーに以下のURLを入力してアクセスしてください。" & Environment.NewLine &
                Environment.NewLine & url,
                "ブラウザ起動エラー",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

End Class
