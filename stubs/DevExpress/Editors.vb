' Stand-in for DevExpress.XtraEditors: the form, message box and editors that the program uses,
' each built on the matching Windows Forms control.
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.Utils
    Public Enum SvgImageColorizationMode
        [Default]
        None
        CommonPalette
        Full
    End Enum
End Namespace

Namespace DevExpress.XtraEditors.Controls
    Public Enum BorderStyles
        [Default]
        NoBorder
        Simple
        Flat
        HotFlat
        UltraFlat
        Style3D
        Office2003
    End Enum

    Public Enum ButtonPredefines
        Ellipsis
        Combo
        Glyph
    End Enum

    Public Enum TextEditStyles
        Standard
        DisableTextEditor
        HideTextEditor
    End Enum

    Public Enum PictureSizeMode
        Clip
        Stretch
        Zoom
        Squeeze
    End Enum

    Public Class EditorButton
        Public ReadOnly Property Kind As ButtonPredefines

        Public Sub New(kind As ButtonPredefines)
            Me.Kind = kind
        End Sub
    End Class

    Public Class EditorButtonCollection
        Inherits List(Of EditorButton)
    End Class

    ''' <summary>Raised before an editor shows its edit menu; emptying Menu.Items shows none.</summary>
    Public Class BeforeShowMenuEventArgs
        Inherits EventArgs
        Public ReadOnly Property Menu As DXSubMenuItem
        Public ReadOnly Property Location As Point

        Public Sub New(menu As DXSubMenuItem, location As Point)
            Me.Menu = menu
            Me.Location = location
        End Sub
    End Class

    Public Delegate Sub BeforeShowMenuEventHandler(sender As Object, e As BeforeShowMenuEventArgs)
End Namespace

Namespace DevExpress.XtraEditors.Repository
    ''' <summary>The settings of an editor; changes are handed to the editor that owns them.</summary>
    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        Private _readOnly As Boolean
        Friend Owner As BaseEdit
        Public ReadOnly Property Appearance As New AppearanceObject()
        Public ReadOnly Property Buttons As New EditorButtonCollection()
        Public Property Name As String
        ''' <summary>
        ''' Only PictureEdit reads this, drawing a border for every value but NoBorder. The other
        ''' editors here ignore it, unlike DevExpress, whose editors draw the chosen border style.
        ''' </summary>
        Public Property BorderStyle As BorderStyles

        Public Sub New()
            AddHandler Appearance.Changed, Sub() Owner?.OnPropertiesChanged()
        End Sub

        Public Property [ReadOnly] As Boolean
            Get
                Return _readOnly
            End Get
            Set(value As Boolean)
                _readOnly = value
                Owner?.OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>
        ''' BeginInit does nothing in this stub. Only ReadOnly, an Appearance change, SpinEdit's
        ''' MaxValue and EndInit pass a change on to the owning editor. Any other setting, such as
        ''' NullValuePrompt, Caption or TextEditStyle, shows only after one of those runs. In
        ''' DevExpress, a repository item passes each property change to its editor.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Owner?.OnPropertiesChanged()
        End Sub
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem
        Public Property NullValuePrompt As String = ""
        ''' <summary>
        ''' Ignored in this stub: TextEdit shows the prompt whenever the text is empty and the box
        ''' is unfocused. In DevExpress the prompt shows for a null value, and for an empty string
        ''' only when this is True.
        ''' </summary>
        Public Property NullValuePromptShowForEmptyValue As Boolean
        Public Event BeforeShowMenu As BeforeShowMenuEventHandler

        Friend Sub RaiseBeforeShowMenu(sender As Object, e As BeforeShowMenuEventArgs)
            RaiseEvent BeforeShowMenu(sender, e)
        End Sub
    End Class

    Public Class RepositoryItemMemoEdit
        Inherits RepositoryItemTextEdit
        Public Property ScrollBars As ScrollBars = ScrollBars.Vertical
        Public Property WordWrap As Boolean = True
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItemTextEdit
        Public Property TextEditStyle As TextEditStyles

        Public ReadOnly Property Items As ComboBox.ObjectCollection
            Get
                Return DirectCast(Owner, ComboBoxEdit).Combo.Items
            End Get
        End Property
    End Class

    Public Class RepositoryItemSpinEdit
        Inherits RepositoryItemTextEdit
        Public ReadOnly Property DisplayFormat As New FormatInfo()
        Public ReadOnly Property EditFormat As New FormatInfo()
        Public Property Increment As Decimal = 1D
        Public Property IsFloatValue As Boolean
        Public Property MinValue As Decimal
        Private _maxValue As Decimal

        ''' <summary>The largest value; a change is handed to the editor, which clamps its value to it.</summary>
        Public Property MaxValue As Decimal
            Get
                Return _maxValue
            End Get
            Set(value As Decimal)
                _maxValue = value
                Owner?.OnPropertiesChanged()
            End Set
        End Property
    End Class

    Public Class RepositoryItemTrackBar
        Inherits RepositoryItem
        Public Property Minimum As Integer = 0
        Public Property Maximum As Integer = 10
        Public Property TickFrequency As Integer = 1
        ''' <summary>
        ''' Ignored in this stub. DevExpress shows a tooltip with the current value while the thumb
        ''' is dragged.
        ''' </summary>
        Public Property ShowValueToolTip As Boolean
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem
        Public Property Caption As String = ""
    End Class

    Public Class RepositoryItemPictureEdit
        Inherits RepositoryItem
        Public Property SizeMode As PictureSizeMode = PictureSizeMode.Clip
        ''' <summary>
        ''' ShowMenu and NullText are never read here, so PictureEdit has no context menu and draws
        ''' no text when it has no image. In DevExpress, ShowMenu gives the image menu and NullText
        ''' is drawn in an empty editor.
        ''' </summary>
        Public Property ShowMenu As Boolean = True
        Public Property NullText As String = ""
        Public Property AllowFocused As Boolean = True
    End Class

    Public Class RepositoryItemProgressBar
        Inherits RepositoryItem
        Public Property Minimum As Integer = 0
        Public Property Maximum As Integer = 100
        Public Property PercentView As Boolean = True
        Public Property ShowTitle As Boolean
    End Class
End Namespace

Namespace DevExpress.XtraEditors
    Public Enum LabelAutoSizeMode
        [Default]
        None
        Horizontal
        Vertical
    End Enum

    Public Class XtraForm
        Inherits Form

        ''' <summary>Called when the form's DPI changes (never raised by Mono's Windows Forms).</summary>
        Protected Overridable Sub OnDpiChanged(e As DpiChangedEventArgs)
        End Sub
    End Class

    Public NotInheritable Class XtraMessageBox
        Private Sub New()
        End Sub

        Public Shared Function Show(owner As IWin32Window, text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            ' Shows the plain system message box. DevExpress's XtraMessageBox draws its own
            ' skinned dialog.
            Return MessageBox.Show(owner, text, caption, buttons, icon)
        End Function
    End Class

    ''' <summary>Common base: the tooltip title and text shown through a ToolTipController. A Panel,
    ''' since Mono does not re-dock the children of a plain Control when docking resizes it.</summary>
    Public Class BaseControl
        Inherits Panel

        Private _toolTip As String = ""
        Private _toolTipTitle As String = ""
        Private _toolTipController As ToolTipController
        ''' <summary>
        ''' Ignored in this stub. In DevExpress, a style controller lends its appearance and border
        ''' settings to the controls that reference it.
        ''' </summary>
        Public Property StyleController As Object

        ''' <summary>The current size, as for a plain Control (a Panel would measure its children).</summary>
        Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
            Return Size
        End Function

        Public Property ToolTip As String
            Get
                Return _toolTip
            End Get
            Set(value As String)
                _toolTip = value : ApplyToolTip()
            End Set
        End Property

        Public Property ToolTipTitle As String
            Get
                Return _toolTipTitle
            End Get
            Set(value As String)
                _toolTipTitle = value : ApplyToolTip()
            End Set
        End Property

        Public Property ToolTipController As ToolTipController
            Get
                Return _toolTipController
            End Get
            Set(value As ToolTipController)
                _toolTipController = value : ApplyToolTip()
            End Set
        End Property

        Private Sub ApplyToolTip()
            If _toolTipController IsNot Nothing AndAlso Not String.IsNullOrEmpty(_toolTip) Then
                _toolTipController.SetToolTip(Me, _toolTipTitle, _toolTip)
            End If
        End Sub
    End Class

    Public MustInherit Class BaseEdit
        Inherits BaseControl

        Public Event EditValueChanged As EventHandler
        Public Property AutoSizeInLayoutControl As Boolean
        Public MustOverride Property EditValue As Object

        Protected Sub OnEditValueChanged()
            RaiseEvent EditValueChanged(Me, EventArgs.Empty)
        End Sub

        Friend Overridable Sub OnPropertiesChanged()
        End Sub

        Protected Sub Attach(properties As RepositoryItem)
            properties.Owner = Me
        End Sub
    End Class

    ''' <summary>A TextBox with a null-value prompt and an edit menu that BeforeShowMenu can empty.</summary>
    Public Class TextEdit
        Inherits BaseEdit

        Friend ReadOnly Box As New TextBox()
        Private ReadOnly _prompt As New Label()
        Private ReadOnly _properties As RepositoryItemTextEdit

        Public Sub New()
            Me.New(New RepositoryItemTextEdit())
        End Sub

        Protected Sub New(properties As RepositoryItemTextEdit)
            _properties = properties
            Attach(properties)
            Box.Dock = DockStyle.Fill
            _prompt.ForeColor = SystemColors.GrayText
            _prompt.BackColor = SystemColors.Window
            _prompt.Location = New Point(3, 3)
            _prompt.AutoSize = True
            AddHandler _prompt.Click, Sub() Box.Focus()
            Box.Controls.Add(_prompt)
            Controls.Add(Box)
            Size = New Size(100, 22)
            Dim menuStrip As New ContextMenuStrip()
            AddHandler menuStrip.Opening, AddressOf EditMenu_Opening
            ' Mono's TextBox has a built-in ContextMenu that would be shown instead.
            Box.ContextMenu = Nothing
            Box.ContextMenuStrip = menuStrip
            AddHandler Box.TextChanged, Sub(s, e)
                                            UpdatePrompt()
                                            OnTextChanged(e)
                                            OnEditValueChanged()
                                        End Sub
            AddHandler Box.GotFocus, Sub() UpdatePrompt()
            AddHandler Box.LostFocus, Sub() UpdatePrompt()
        End Sub

        Public ReadOnly Property Properties As RepositoryItemTextEdit
            Get
                Return _properties
            End Get
        End Property

        Public Overrides Property Text As String
            Get
                Return Box.Text
            End Get
            Set(value As String)
                Box.Text = value
            End Set
        End Property

        Public Overrides Property EditValue As Object
            Get
                Return Box.Text
            End Get
            Set(value As Object)
                Box.Text = If(value Is Nothing, "", value.ToString())
            End Set
        End Property

        Public Property SelectionStart As Integer
            Get
                Return Box.SelectionStart
            End Get
            Set(value As Integer)
                Box.SelectionStart = value
            End Set
        End Property

        Public Property SelectionLength As Integer
            Get
                Return Box.SelectionLength
            End Get
            Set(value As Integer)
                Box.SelectionLength = value
            End Set
        End Property

        Public ReadOnly Property SelectedText As String
            Get
                Return Box.SelectedText
            End Get
        End Property

        Public Sub SelectAll()
            Box.SelectAll()
        End Sub

        Public Sub ScrollToCaret()
            Box.ScrollToCaret()
        End Sub

        Public Shadows Function Focus() As Boolean
            Return Box.Focus()
        End Function

        Friend Overrides Sub OnPropertiesChanged()
            Box.ReadOnly = _properties.ReadOnly
            ' Only the font is taken from Appearance here; its back and fore colours never reach
            ' the TextBox. DevExpress editors paint with the appearance colours as well.
            Dim editFont As Font = _properties.Appearance.GetFont(Font)
            If Not editFont.Equals(Box.Font) Then Box.Font = editFont
            _prompt.Font = Box.Font
            UpdatePrompt()
        End Sub

        Private Sub UpdatePrompt()
            _prompt.Text = _properties.NullValuePrompt
            _prompt.Visible = Box.Text.Length = 0 AndAlso Not String.IsNullOrEmpty(_properties.NullValuePrompt) AndAlso Not Box.Focused
        End Sub

        Private Sub EditMenu_Opening(sender As Object, e As CancelEventArgs)
            Dim strip = DirectCast(sender, ContextMenuStrip)
            Dim menu As New DXSubMenuItem("")
            menu.Items.Add(New DXMenuItem("切り取り", Sub() Box.Cut()) With {.Enabled = Not Box.ReadOnly AndAlso Box.SelectionLength > 0})
            menu.Items.Add(New DXMenuItem("コピー", Sub() Box.Copy()) With {.Enabled = Box.SelectionLength > 0})
            menu.Items.Add(New DXMenuItem("貼り付け", Sub() Box.Paste()) With {.Enabled = Not Box.ReadOnly})
            menu.Items.Add(New DXMenuItem("すべて選択", Sub() Box.SelectAll()))
            _properties.RaiseBeforeShowMenu(Me, New BeforeShowMenuEventArgs(menu, Box.PointToClient(Control.MousePosition)))
            strip.Items.Clear()
            For Each item In menu.Items
                Dim menuItem = item
                Dim stripItem = strip.Items.Add(menuItem.Caption, Nothing, Sub() menuItem.PerformClick())
                stripItem.Enabled = menuItem.Enabled
            Next
            e.Cancel = strip.Items.Count = 0
        End Sub
    End Class

    Public Class MemoEdit
        Inherits TextEdit

        Public Sub New()
            MyBase.New(New RepositoryItemMemoEdit())
            Box.Multiline = True
            Box.ScrollBars = ScrollBars.Vertical
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemMemoEdit
            Get
                Return DirectCast(MyBase.Properties, RepositoryItemMemoEdit)
            End Get
        End Property

        Friend Overrides Sub OnPropertiesChanged()
            MyBase.OnPropertiesChanged()
            Box.ScrollBars = Properties.ScrollBars
            Box.WordWrap = Properties.WordWrap
        End Sub
    End Class

    Public Class ComboBoxEdit
        Inherits BaseEdit

        Friend ReadOnly Combo As New ComboBox()
        Public ReadOnly Property Properties As New RepositoryItemComboBox()
        Public Event SelectedIndexChanged As EventHandler

        Public Sub New()
            Attach(Properties)
            Combo.Dock = DockStyle.Fill
            Controls.Add(Combo)
            Size = New Size(100, 22)
            AddHandler Combo.SelectedIndexChanged, Sub(s, e)
                                                       RaiseEvent SelectedIndexChanged(Me, e)
                                                       OnEditValueChanged()
                                                   End Sub
        End Sub

        Public Property SelectedIndex As Integer
            Get
                Return Combo.SelectedIndex
            End Get
            Set(value As Integer)
                Combo.SelectedIndex = value
            End Set
        End Property

        Public Overrides Property EditValue As Object
            Get
                Return Combo.SelectedItem
            End Get
            Set(value As Object)
                Combo.SelectedItem = value
            End Set
        End Property

        Friend Overrides Sub OnPropertiesChanged()
            Combo.DropDownStyle = If(Properties.TextEditStyle = TextEditStyles.Standard, ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList)
            Combo.Enabled = Not Properties.ReadOnly
            Combo.Font = Properties.Appearance.GetFont(Font)
        End Sub
    End Class

    ''' <summary>A NumericUpDown whose decimals follow the edit format ("0.00" gives two).</summary>
    Public Class SpinEdit
        Inherits BaseEdit

        Private ReadOnly _spin As New SpinBox()
        Public ReadOnly Property Properties As New RepositoryItemSpinEdit()

        ''' <summary>Mono's NumericUpDown leaves ChangingText set when the text it writes is the one
        ''' already shown, and then takes the next typed change for its own; it is cleared here.</summary>
        Private Class SpinBox
            Inherits NumericUpDown

            Protected Overrides Sub UpdateEditText()
                MyBase.UpdateEditText()
                ChangingText = False
            End Sub
        End Class

        Public Sub New()
            Attach(Properties)
            _spin.Minimum = Decimal.MinValue
            _spin.Maximum = Decimal.MaxValue
            _spin.Dock = DockStyle.Fill
            Controls.Add(_spin)
            Size = New Size(100, 22)
            AddHandler _spin.ValueChanged, Sub() OnEditValueChanged()
        End Sub

        Public Property Value As Decimal
            Get
                Return _spin.Value
            End Get
            Set(value As Decimal)
                _spin.Value = Math.Max(_spin.Minimum, Math.Min(_spin.Maximum, value))
            End Set
        End Property

        Public Overrides Property EditValue As Object
            Get
                Return _spin.Value
            End Get
            Set(value As Object)
                Me.Value = Convert.ToDecimal(value)
            End Set
        End Property

        Friend Overrides Sub OnPropertiesChanged()
            If Properties.MinValue <> 0D OrElse Properties.MaxValue <> 0D Then
                _spin.Minimum = Properties.MinValue
                _spin.Maximum = Properties.MaxValue
            End If
            _spin.Increment = Properties.Increment
            ' Only EditFormat is read here, and only for its decimal places. DisplayFormat is
            ' ignored. In DevExpress, DisplayFormat formats the shown text while the editor is not
            ' being edited.
            Dim format As String = If(Properties.EditFormat.FormatString, "")
            Dim dot As Integer = format.IndexOf("."c)
            _spin.DecimalPlaces = If(Properties.IsFloatValue AndAlso dot >= 0, format.Length - dot - 1, 0)
            _spin.ReadOnly = Properties.ReadOnly
            _spin.Font = Properties.Appearance.GetFont(Font)
        End Sub
    End Class

    Public Class TrackBarControl
        Inherits BaseEdit
        Implements ISupportInitialize

        Private ReadOnly _track As New TrackBar()
        Private _value As Integer
        Private _applying As Boolean
        Public ReadOnly Property Properties As New RepositoryItemTrackBar()

        Public Sub New()
            Attach(Properties)
            _track.Dock = DockStyle.Fill
            _track.AutoSize = False
            Controls.Add(_track)
            Size = New Size(100, 32)
            AddHandler _track.ValueChanged, Sub()
                                                If _applying Then Return
                                                _value = _track.Value
                                                OnEditValueChanged()
                                            End Sub
        End Sub

        Public Property Value As Integer
            Get
                Return _value
            End Get
            Set(value As Integer)
                If _value = value Then Return
                _value = value
                ApplyValue()
                OnEditValueChanged()
            End Set
        End Property

        Public Overrides Property EditValue As Object
            Get
                Return _value
            End Get
            Set(value As Object)
                Me.Value = Convert.ToInt32(value)
            End Set
        End Property

        Private Sub ApplyValue()
            _applying = True
            Try
                _track.Minimum = Properties.Minimum
                _track.Maximum = Properties.Maximum
                _track.TickFrequency = Properties.TickFrequency
                _track.Value = Math.Max(_track.Minimum, Math.Min(_track.Maximum, _value))
            Finally
                _applying = False
            End Try
        End Sub

        Friend Overrides Sub OnPropertiesChanged()
            ApplyValue()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ApplyValue()
        End Sub
    End Class

    Public Class CheckEdit
        Inherits BaseEdit

        Private ReadOnly _check As New CheckBox()
        Public ReadOnly Property Properties As New RepositoryItemCheckEdit()
        Public Event CheckedChanged As EventHandler

        Public Sub New()
            Attach(Properties)
            _check.Dock = DockStyle.Fill
            Controls.Add(_check)
            Size = New Size(100, 20)
            AddHandler _check.CheckedChanged, Sub(s, e)
                                                  RaiseEvent CheckedChanged(Me, e)
                                                  OnEditValueChanged()
                                              End Sub
        End Sub

        Public Property Checked As Boolean
            Get
                Return _check.Checked
            End Get
            Set(value As Boolean)
                _check.Checked = value
            End Set
        End Property

        Public Overrides Property EditValue As Object
            Get
                Return _check.Checked
            End Get
            Set(value As Object)
                _check.Checked = Convert.ToBoolean(value)
            End Set
        End Property

        Friend Overrides Sub OnPropertiesChanged()
            _check.Text = Properties.Caption
            _check.Font = Properties.Appearance.GetFont(Font)
            _check.Enabled = Not Properties.ReadOnly
        End Sub
    End Class

    ''' <summary>Draws its image (zoomed or squeezed) over its back colour, then raises Paint.</summary>
    Public Class PictureEdit
        Inherits BaseEdit

        Private _image As Image
        Public ReadOnly Property Properties As New RepositoryItemPictureEdit()
        ''' <summary>
        ''' SvgImage, SvgImageSize and SvgImageColorizationMode are never drawn here; OnPaint paints
        ''' only Image. DevExpress's PictureEdit displays the SVG image.
        ''' </summary>
        Public Property SvgImage As SvgImage
        Public Property SvgImageSize As Size
        Public Property SvgImageColorizationMode As SvgImageColorizationMode

        Public Sub New()
            Attach(Properties)
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
        End Sub

        Public Property Image As Image
            Get
                Return _image
            End Get
            Set(value As Image)
                _image = value
                Invalidate()
            End Set
        End Property

        Public Overrides Property EditValue As Object
            Get
                Return _image
            End Get
            Set(value As Object)
                Image = TryCast(value, Image)
            End Set
        End Property

        Friend Overrides Sub OnPropertiesChanged()
            If Properties.Appearance.Options.UseBackColor Then BackColor = Properties.Appearance.BackColor
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim area As Rectangle = ClientRectangle
            If _image IsNot Nothing AndAlso area.Width > 0 AndAlso area.Height > 0 Then
                e.Graphics.DrawImage(_image, ImageBounds(area, _image.Size))
            End If
            If Properties.BorderStyle <> BorderStyles.NoBorder Then
                ControlPaint.DrawBorder(e.Graphics, area, SystemColors.ControlDark, ButtonBorderStyle.Solid)
            End If
            MyBase.OnPaint(e)
        End Sub

        Private Function ImageBounds(area As Rectangle, imageSize As Size) As Rectangle
            Select Case Properties.SizeMode
                Case PictureSizeMode.Stretch
                    Return area
                Case PictureSizeMode.Zoom, PictureSizeMode.Squeeze
                    Dim scale As Double = Math.Min(area.Width / CDbl(imageSize.Width), area.Height / CDbl(imageSize.Height))
                    If Properties.SizeMode = PictureSizeMode.Squeeze Then scale = Math.Min(1.0R, scale)
                    Dim w As Integer = CInt(imageSize.Width * scale)
                    Dim h As Integer = CInt(imageSize.Height * scale)
                    Return New Rectangle(area.X + (area.Width - w) \ 2, area.Y + (area.Height - h) \ 2, w, h)
                Case Else
                    Return New Rectangle(area.Location, imageSize)
            End Select
        End Function
    End Class

    ''' <summary>A label that paints its appearance colours, border and wrapped text itself.</summary>
    Public Class LabelControl
        Inherits BaseControl

        Private _autoSizeMode As LabelAutoSizeMode = LabelAutoSizeMode.Default
        Private _borderStyle As BorderStyles = BorderStyles.Default
        Public ReadOnly Property Appearance As New AppearanceObject()

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
            BackColor = Color.Transparent
            AddHandler Appearance.Changed, Sub()
                                               FitSize()
                                               Invalidate()
                                           End Sub
        End Sub

        Public Shadows Property AutoSizeMode As LabelAutoSizeMode
            Get
                Return _autoSizeMode
            End Get
            Set(value As LabelAutoSizeMode)
                _autoSizeMode = value : FitSize()
            End Set
        End Property

        Public Shadows Property BorderStyle As BorderStyles
            Get
                Return _borderStyle
            End Get
            Set(value As BorderStyles)
                _borderStyle = value : Invalidate()
            End Set
        End Property

        Private ReadOnly Property Wraps As Boolean
            Get
                Return Appearance.TextOptions.WordWrap = WordWrap.Wrap OrElse (_autoSizeMode = LabelAutoSizeMode.Vertical AndAlso Appearance.TextOptions.WordWrap = WordWrap.Default)
            End Get
        End Property

        Private ReadOnly Property TextFlags As TextFormatFlags
            Get
                Return If(Wraps, TextFormatFlags.WordBreak, TextFormatFlags.SingleLine) Or TextFormatFlags.NoPrefix
            End Get
        End Property

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            FitSize()
            Invalidate()
        End Sub

        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            FitSize()
        End Sub

        Protected Overrides Sub OnSizeChanged(e As EventArgs)
            MyBase.OnSizeChanged(e)
            If _autoSizeMode = LabelAutoSizeMode.Vertical Then FitSize()
        End Sub

        Private Sub FitSize()
            If _autoSizeMode = LabelAutoSizeMode.None Then Return
            Dim font As Font = Appearance.GetFont(Me.Font)
            Dim pad As Padding = Padding
            If _autoSizeMode = LabelAutoSizeMode.Vertical Then
                Dim textSize = TextRenderer.MeasureText(Text, font, New Size(Math.Max(1, Width - pad.Horizontal), Integer.MaxValue), TextFlags)
                Dim wanted As Integer = textSize.Height + pad.Vertical
                If Height <> wanted Then Height = wanted
            Else
                Dim textSize = TextRenderer.MeasureText(Text, font, Size.Empty, TextFlags)
                Size = New Size(textSize.Width + pad.Horizontal, textSize.Height + pad.Vertical)
            End If
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim area As Rectangle = ClientRectangle
            Dim back As Color = Appearance.GetBackColor(Color.Empty)
            If Not back.IsEmpty Then
                Using brush As New SolidBrush(back)
                    e.Graphics.FillRectangle(brush, area)
                End Using
            End If
            If _borderStyle = BorderStyles.Simple OrElse _borderStyle = BorderStyles.Flat OrElse _borderStyle = BorderStyles.Style3D Then
                ControlPaint.DrawBorder(e.Graphics, area, Appearance.GetBorderColor(SystemColors.ControlDark), ButtonBorderStyle.Solid)
            End If
            ' The text runs down to the bottom edge in whole lines (TextBoxControl): Japanese text in the
            ' fallback fonts here takes taller lines than the designer's font, so a last line that fits
            ' the label may need its bottom padding.
            Dim textArea As New Rectangle(area.X + Padding.Left, area.Y + Padding.Top, area.Width - Padding.Horizontal, area.Height - Padding.Top)
            Dim fore As Color = If(Enabled, Appearance.GetForeColor(ForeColor), SystemColors.GrayText)
            TextRenderer.DrawText(e.Graphics, Text, Appearance.GetFont(Font), textArea, fore, TextFlags Or TextFormatFlags.TextBoxControl)
            MyBase.OnPaint(e)
        End Sub
    End Class

    Public Class SimpleButton
        Inherits Button

        Private _toolTip As String = ""
        Private _toolTipTitle As String = ""
        Private _toolTipController As ToolTipController
        Public ReadOnly Property Appearance As New AppearanceObject()
        Public ReadOnly Property ImageOptions As New ImageOptions()

        Public Sub New()
            AddHandler Appearance.Changed, Sub() Font = Appearance.GetFont(Font)
        End Sub

        Public Property ToolTip As String
            Get
                Return _toolTip
            End Get
            Set(value As String)
                _toolTip = value : ApplyToolTip()
            End Set
        End Property

        Public Property ToolTipTitle As String
            Get
                Return _toolTipTitle
            End Get
            Set(value As String)
                _toolTipTitle = value : ApplyToolTip()
            End Set
        End Property

        Public Property ToolTipController As ToolTipController
            Get
                Return _toolTipController
            End Get
            Set(value As ToolTipController)
                _toolTipController = value : ApplyToolTip()
            End Set
        End Property

        Private Sub ApplyToolTip()
            If _toolTipController IsNot Nothing AndAlso Not String.IsNullOrEmpty(_toolTip) Then
                _toolTipController.SetToolTip(Me, _toolTipTitle, _toolTip)
            End If
        End Sub
    End Class

    Public Class ImageOptions
        ''' <summary>
        ''' Nothing here reads these, so SimpleButton never shows the SVG image. DevExpress's
        ''' SimpleButton draws it.
        ''' </summary>
        Public Property SvgImage As SvgImage
        Public Property SvgImageSize As Size
    End Class

    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize

        Private _borderStyle As BorderStyles = BorderStyles.Default

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw, True)
        End Sub

        Public Shadows Property BorderStyle As BorderStyles
            Get
                Return _borderStyle
            End Get
            Set(value As BorderStyles)
                _borderStyle = value : Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If _borderStyle <> BorderStyles.NoBorder Then
                ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
            End If
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class SeparatorControl
        Inherits Control
        Implements ISupportInitialize

        Private _lineColor As Color = SystemColors.ControlDark

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor, True)
            BackColor = Color.Transparent
        End Sub

        Public Property LineColor As Color
            Get
                Return _lineColor
            End Get
            Set(value As Color)
                _lineColor = value : Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Using pen As New Pen(_lineColor)
                Dim y As Integer = Height \ 2
                e.Graphics.DrawLine(pen, 0, y, Width, y)
            End Using
            MyBase.OnPaint(e)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A progress bar that draws its own fill and, with ShowTitle, the percentage.</summary>
    Public Class ProgressBarControl
        Inherits BaseControl

        Private _position As Integer
        Public ReadOnly Property Properties As RepositoryItemProgressBar

        Public Sub New()
            Me.New(New RepositoryItemProgressBar())
        End Sub

        Public Sub New(properties As RepositoryItemProgressBar)
            Me.Properties = properties
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
            Size = New Size(100, 18)
        End Sub

        Public Property Position As Integer
            Get
                Return _position
            End Get
            Set(value As Integer)
                _position = value : Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim area As Rectangle = ClientRectangle
            e.Graphics.FillRectangle(SystemBrushes.Window, area)
            Dim range As Integer = Math.Max(1, Properties.Maximum - Properties.Minimum)
            Dim fraction As Double = Math.Max(0.0R, Math.Min(1.0R, (_position - Properties.Minimum) / CDbl(range)))
            Dim fill As New Rectangle(area.X, area.Y, CInt(area.Width * fraction), area.Height)
            e.Graphics.FillRectangle(SystemBrushes.Highlight, fill)
            ControlPaint.DrawBorder(e.Graphics, area, SystemColors.ControlDark, ButtonBorderStyle.Solid)
            If Properties.ShowTitle Then
                Dim title As String = If(Properties.PercentView, CInt(fraction * 100).ToString() & "%", _position.ToString())
                TextRenderer.DrawText(e.Graphics, title, Font, area, ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            End If
            MyBase.OnPaint(e)
        End Sub
    End Class
End Namespace
