' Stand-in for DevExpress.XtraLayout: the LayoutControl places each item's control in the item's
' bounds and paints the group frames, group captions and item texts of its Root group around them.
Imports DevExpress.Utils

Namespace DevExpress.XtraLayout.Utils
    Public Structure Padding
        Public Left As Integer
        Public Right As Integer
        Public Top As Integer
        Public Bottom As Integer

        Public Sub New(left As Integer, right As Integer, top As Integer, bottom As Integer)
            Me.Left = left : Me.Right = right : Me.Top = top : Me.Bottom = bottom
        End Sub
    End Structure
End Namespace

Namespace DevExpress.XtraLayout
    Public Enum TextAlignMode
        AlignInGroups
        AlignInLayoutControl
        CustomSize
        AutoSize
    End Enum

    Public Enum SizeConstraintsType
        [Default]
        SupportHorzAlignment
        Custom
    End Enum

    Public Class OptionsItemText
        Public Property TextAlignMode As TextAlignMode
    End Class

    Public Class BaseLayoutItem
        Inherits Component
        Implements ISupportInitialize

        Public Property Name As String
        Public Property Location As Point
        Public Property Size As Size
        Public Property Text As String = ""
        Public Property TextVisible As Boolean = True
        Public Property TextSize As Size
        Public Property TextLocation As Locations = Locations.Default
        Public Property AllowHotTrack As Boolean = True
        Public Property MinSize As Size
        Public Property MaxSize As Size
        Public Property SizeConstraintsType As SizeConstraintsType
        Public Property Padding As New Utils.Padding(2, 2, 2, 2)

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class LayoutControlItem
        Inherits BaseLayoutItem
        Public Property Control As Control
    End Class

    Public Class EmptySpaceItem
        Inherits BaseLayoutItem

        Public Sub New()
            TextVisible = False
        End Sub
    End Class

    Public Class LayoutControlGroup
        Inherits BaseLayoutItem

        Public ReadOnly Property Items As New List(Of BaseLayoutItem)()
        Public ReadOnly Property AppearanceGroup As New AppearanceObject()
        Public Property EnableIndentsWithoutBorders As DefaultBoolean = DefaultBoolean.Default
        Public Property GroupBordersVisible As Boolean = True
    End Class

    Public Class LayoutControl
        Inherits Control
        Implements ISupportInitialize

        ''' <summary>Offset of a framed group's items from its corner: the caption above, the frame around.</summary>
        Private Shared ReadOnly GroupContentOffset As New Point(10, 26)
        Private _root As LayoutControlGroup
        ''' <summary>
        ''' Stored but never read here: each label is measured on its own, so the controls of
        ''' neighbouring items do not line up as they do under DevExpress text alignment modes.
        ''' </summary>
        Public ReadOnly Property OptionsItemText As New OptionsItemText()
        Public Property ToolTipController As ToolTipController

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
        End Sub

        Public Property Root As LayoutControlGroup
            Get
                Return _root
            End Get
            Set(value As LayoutControlGroup)
                _root = value : Invalidate()
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If _root IsNot Nothing Then ArrangeGroup(_root, Point.Empty)
            Invalidate()
        End Sub

        ''' <summary>Where a group's items start: inside its frame, below the caption, or inside its padding.</summary>
        Private Shared Function ContentOrigin(group As LayoutControlGroup, origin As Point) As Point
            Dim corner As New Point(origin.X + group.Location.X, origin.Y + group.Location.Y)
            If group.GroupBordersVisible Then Return corner + New Size(GroupContentOffset)
            Return New Point(corner.X + group.Padding.Left, corner.Y + group.Padding.Top)
        End Function

        ''' <summary>Gives each item's control the item's bounds less its padding and, where the item's
        ''' text shows, less that text above or beside it (where PaintItemText draws it).</summary>
        Private Sub ArrangeGroup(group As LayoutControlGroup, origin As Point)
            Dim content = ContentOrigin(group, origin)
            For Each item In group.Items
                Dim subGroup = TryCast(item, LayoutControlGroup)
                Dim controlItem = TryCast(item, LayoutControlItem)
                If subGroup IsNot Nothing Then
                    ArrangeGroup(subGroup, content)
                ElseIf controlItem?.Control IsNot Nothing Then
                    ' Items keep exactly the Location and Size they were given, and MinSize,
                    ' MaxSize and SizeConstraintsType are never applied, unlike DevExpress, which
                    ' fits items to the control's size and to those constraints.
                    Dim cell As New Rectangle(content + New Size(item.Location), item.Size)
                    Dim left As Integer = cell.Left + item.Padding.Left
                    Dim top As Integer = cell.Top + item.Padding.Top
                    If item.TextVisible AndAlso item.Text.Length > 0 Then
                        Dim textSize = TextRenderer.MeasureText(item.Text, Font)
                        ' Only Top moves the control down; Left, Right, Bottom and Default all put
                        ' the text to the left of the control here, whereas DevExpress places the
                        ' text on the right or below for Right and Bottom.
                        If item.TextLocation = Locations.Top Then top += textSize.Height + 2 Else left += textSize.Width + 4
                    End If
                    controlItem.Control.Bounds = Rectangle.FromLTRB(left, top, cell.Right - item.Padding.Right, cell.Bottom - item.Padding.Bottom)
                End If
            Next
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If _root IsNot Nothing Then PaintGroup(e.Graphics, _root, Point.Empty)
        End Sub

        Private Sub PaintGroup(g As Graphics, group As LayoutControlGroup, origin As Point)
            Dim bounds As New Rectangle(origin.X + group.Location.X, origin.Y + group.Location.Y, group.Size.Width, group.Size.Height)
            Dim content = ContentOrigin(group, origin)
            If group.GroupBordersVisible Then
                Dim captionFont As Font = group.AppearanceGroup.GetFont(Font)
                Dim captionHeight As Integer = TextRenderer.MeasureText("Ag", captionFont).Height
                Dim frame As New Rectangle(bounds.X + 2, bounds.Y + 2 + captionHeight \ 2, bounds.Width - 5, bounds.Height - 5 - captionHeight \ 2)
                ControlPaint.DrawBorder(g, frame, SystemColors.ControlDark, ButtonBorderStyle.Solid)
                If group.TextVisible AndAlso group.Text.Length > 0 Then
                    Dim captionSize = TextRenderer.MeasureText(group.Text, captionFont)
                    Dim captionArea As New Rectangle(bounds.X + 8, bounds.Y + 2, captionSize.Width, captionSize.Height)
                    g.FillRectangle(SystemBrushes.Control, captionArea)
                    TextRenderer.DrawText(g, group.Text, captionFont, captionArea.Location, group.AppearanceGroup.GetForeColor(ForeColor))
                End If
            End If
            For Each item In group.Items
                Dim subGroup = TryCast(item, LayoutControlGroup)
                If subGroup IsNot Nothing Then
                    PaintGroup(g, subGroup, content)
                Else
                    PaintItemText(g, TryCast(item, LayoutControlItem), content)
                End If
            Next
        End Sub

        Private Sub PaintItemText(g As Graphics, item As LayoutControlItem, origin As Point)
            If item Is Nothing OrElse item.Control Is Nothing OrElse Not item.TextVisible OrElse String.IsNullOrEmpty(item.Text) Then Return
            Dim textSize = TextRenderer.MeasureText(item.Text, Font)
            Dim x As Integer = origin.X + item.Location.X + item.Padding.Left
            Dim control As Rectangle = item.Control.Bounds
            Dim y As Integer
            If item.TextLocation = Locations.Top Then
                y = control.Top - textSize.Height - 2
            Else
                y = control.Top + (control.Height - textSize.Height) \ 2
            End If
            TextRenderer.DrawText(g, item.Text, Font, New Point(x, y), ForeColor)
        End Sub
    End Class
End Namespace
